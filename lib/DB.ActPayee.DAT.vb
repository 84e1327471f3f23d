Imports System.Data.SqlClient
Imports MyDBTools

Namespace DB.ActPayee.DAT.DAL

    ''' <summary>
    ''' Batch headers (actPayeeMain). A year or number of 0 means any.
    ''' </summary>
    Public Class ActPayeeMain
        Inherits MyAutoUpdateDBData.AutoUpdateDB

        Public Shared Function GetSelectDT(ByVal parAceYear As Integer, ByVal parAceNo As Integer) As DataTable
            Return ActPayeeDtl.SelectRows("actPayeeMain", parAceYear, parAceNo, 0, Nothing, "aceYear, aceNo")
        End Function

        Public Shared Function GetEmptyDT() As DataTable
            Return GetSelectDT(0, -1)
        End Function

        ''' <summary>
        ''' Deletes the batch's header; the user and time are taken for the callers' form and not stored.
        ''' </summary>
        Public Shared Sub DeleteData(ByVal parAceYear As Integer, ByVal parAceNo As Integer, ByVal parUser As String, ByVal parTime As String,
                                     ByVal parCmd As SqlCommand, ByVal parCn As SqlConnection, ByVal parTrans As SqlTransaction)
            ActPayeeDtl.DeleteRows("actPayeeMain", parAceYear, parAceNo, 0, parTrans)
        End Sub

    End Class

    ''' <summary>
    ''' Batch lines (actPayeeDtl). A year, number or line of 0 means any.
    ''' </summary>
    Public Class ActPayeeDtl
        Inherits MyAutoUpdateDBData.AutoUpdateDB

        Public Shared ReadOnly Property TableName As String
            Get
                Return "actPayeeDtl"
            End Get
        End Property

        ''' <summary>
        ''' The lines; parWhere is appended to the conditions as given, parOrder orders them (by year, number
        ''' and line when empty). parSelectField is taken for the callers' form and not used.
        ''' </summary>
        Public Shared Function GetSelectDT(ByVal parAceYear As Integer, ByVal parAceNo As Integer, Optional ByVal parAcdNo As Integer = 0,
                                           Optional ByVal parSelectField As String = Nothing, Optional ByVal parWhere As String = Nothing,
                                           Optional ByVal parOrder As String = Nothing) As DataTable
            Return SelectRows(TableName, parAceYear, parAceNo, parAcdNo, parWhere, parOrder)
        End Function

        Public Shared Function GetEmptyDT() As DataTable
            Return GetSelectDT(0, -1)
        End Function

        Public Shared Sub DeleteData(ByVal parAceYear As Integer, ByVal parAceNo As Integer,
                                     ByVal parCmd As SqlCommand, ByVal parCn As SqlConnection, ByVal parTrans As SqlTransaction)
            DeleteRows(TableName, parAceYear, parAceNo, 0, parTrans)
        End Sub

        Friend Shared Function SelectRows(ByVal parTable As String, ByVal parAceYear As Integer, ByVal parAceNo As Integer, ByVal parAcdNo As Integer,
                                          ByVal parWhere As String, ByVal parOrder As String) As DataTable
            Dim vPara As New DBBaseTool.ParameterCollection
            Dim strSql As String = "SELECT * FROM " & parTable & KeyWhere(vPara, parAceYear, parAceNo, parAcdNo) & parWhere &
                                   " ORDER BY " & If(Trim(parOrder & "") = "", "aceYear, aceNo, acdNo", parOrder)
            Dim dt As DataTable = DBSQLTool.GetDBTable(strSql, vPara)
            dt.TableName = parTable
            Return dt
        End Function

        Friend Shared Function DeleteRows(ByVal parTable As String, ByVal parAceYear As Integer, ByVal parAceNo As Integer, ByVal parAcdNo As Integer,
                                          ByVal parTrans As SqlTransaction) As Integer
            Dim vPara As New DBBaseTool.ParameterCollection
            Return DBSQLTool.ExecSql("DELETE FROM " & parTable & KeyWhere(vPara, parAceYear, parAceNo, parAcdNo), vPara, parTrans)
        End Function

        Private Shared Function KeyWhere(ByVal parParams As DBBaseTool.ParameterCollection, ByVal parAceYear As Integer,
                                         ByVal parAceNo As Integer, ByVal parAcdNo As Integer) As String
            Dim strWhere As String = " WHERE 1=1"
            If parAceYear <> 0 Then
                strWhere &= " AND aceYear=@aceYear"
                parParams.Add(DBSQLTool.GetSqlParameter("@aceYear", parAceYear, SqlDbType.Int))
            End If
            If parAceNo <> 0 Then
                strWhere &= " AND aceNo=@aceNo"
                parParams.Add(DBSQLTool.GetSqlParameter("@aceNo", parAceNo, SqlDbType.Int))
            End If
            If parAcdNo <> 0 Then
                strWhere &= " AND acdNo=@acdNo"
                parParams.Add(DBSQLTool.GetSqlParameter("@acdNo", parAcdNo, SqlDbType.Int))
            End If
            Return strWhere
        End Function

    End Class

    Public Class CodActPayeeKind

        ''' <summary>
        ''' The payee kinds as Code and Name; parWhere is appended to the conditions as given. The other
        ''' arguments are taken for the callers' form and not used.
        ''' </summary>
        Public Shared Function GetSelectDataForDDL(Optional ByVal parUnused1 As Object = Nothing, Optional ByVal parUnused2 As Object = Nothing,
                                                   Optional ByVal parWhere As String = Nothing, Optional ByVal parUnused4 As Object = Nothing,
                                                   Optional ByVal parUnused5 As Object = Nothing, Optional ByVal parUnused6 As Object = Nothing,
                                                   Optional ByVal parUnused7 As Object = Nothing, Optional ByVal parUnused8 As Object = Nothing) As DataTable
            Return DBSQLTool.GetDBTable("SELECT pekCode AS Code, pekName AS Name FROM codActPayeeKind WHERE 1=1 " & parWhere &
                                        " ORDER BY pekCode")
        End Function

    End Class

End Namespace

Namespace DB.ActPayee.DAT

    ''' <summary>
    ''' The working tables of the lines being edited: a table and the one named after it with "Select".
    ''' </summary>
    Public Class actPayeeDtlTemp

        ''' <summary>
        ''' The lines of the "Select" table; the arguments after parOrder are taken for the callers' form and not used.
        ''' </summary>
        Public Shared Function GetSelectDT(ByVal parTableName As String, ByVal parAceYear As Integer, ByVal parAceNo As Integer,
                                           ByVal parAcdNo As Integer, Optional ByVal parSelectField As String = Nothing,
                                           Optional ByVal parWhere As String = Nothing, Optional ByVal parOrder As String = Nothing,
                                           Optional ByVal parUnused1 As Object = Nothing, Optional ByVal parUnused2 As Object = Nothing,
                                           Optional ByVal parUnused3 As Object = Nothing, Optional ByVal parUnused4 As Object = Nothing) As DataTable
            Return DAL.ActPayeeDtl.SelectRows(parTableName & "Select", parAceYear, parAceNo, parAcdNo, parWhere, parOrder)
        End Function

        Public Shared Sub RemoveData(ByVal parTableName As String, ByVal parAceYear As Integer, ByVal parAceNo As Integer, ByVal parAcdNo As Integer,
                                     ByVal parCn As SqlConnection, ByVal parTrans As SqlTransaction)
            DAL.ActPayeeDtl.DeleteRows(parTableName, parAceYear, parAceNo, parAcdNo, parTrans)
        End Sub

        Public Shared Sub DeleteSelectData(ByVal parTableName As String, ByVal parAceYear As Integer, ByVal parAceNo As Integer, ByVal parAcdNo As Integer,
                                           ByVal parCn As SqlConnection, ByVal parTrans As SqlTransaction)
            DAL.ActPayeeDtl.DeleteRows(parTableName & "Select", parAceYear, parAceNo, parAcdNo, parTrans)
        End Sub

    End Class

    Public Class actPayeeFun

        ''' <summary>
        ''' The highest line number in the session list and in the "Select" table, plus one.
        ''' </summary>
        Public Shared Function GetNewMaxAcdNoInEditStatus(ByVal parDT As DataTable, ByVal parTableName As String) As Integer
            Dim intMax As Integer = 0
            For Each dr As DataRow In parDT.Rows
                If dr.RowState <> DataRowState.Deleted AndAlso Not IsDBNull(dr("acdNo")) Then intMax = Math.Max(intMax, CInt(dr("acdNo")))
            Next
            Dim dt As DataTable = DBSQLTool.GetDBTable("SELECT MAX(acdNo) FROM " & parTableName & "Select")
            If Not IsDBNull(dt.Rows(0)(0)) Then intMax = Math.Max(intMax, CInt(dt.Rows(0)(0)))
            Return intMax + 1
        End Function

    End Class

End Namespace
