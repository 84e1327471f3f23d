Imports System.Data.SqlClient
Imports MyDBTools

Namespace DB.MixBatch.DAT

    ''' <summary>
    ''' Batch word numbers: one counter a year (mixBatchNo), drawn in the caller's transaction.
    ''' </summary>
    Public Class MixBatchFun

        ''' <summary>
        ''' The year's next word number, five digits; with parIsDraw the counter moves on to it.
        ''' </summary>
        Public Shared Function GetNewMixBatchNo(ByVal parYear As Integer, ByVal parIsDraw As Boolean,
                                                ByVal parCn As SqlConnection, ByVal parTrans As SqlTransaction) As String
            Dim vPara As New DBBaseTool.ParameterCollection
            vPara.Add(DBSQLTool.GetSqlParameter("@parYear", parYear, SqlDbType.Int))
            Dim dt As DataTable = DBSQLTool.GetDBTable("SELECT mbnLastNo FROM mixBatchNo WHERE mbnYear=@parYear", vPara, parTrans)
            Dim intNo As Integer = If(dt.Rows.Count = 0, 0, CInt(dt.Rows(0)(0))) + 1
            If parIsDraw Then
                vPara = New DBBaseTool.ParameterCollection
                vPara.Add(DBSQLTool.GetSqlParameter("@parYear", parYear, SqlDbType.Int))
                vPara.Add(DBSQLTool.GetSqlParameter("@parNo", intNo, SqlDbType.Int))
                DBSQLTool.ExecSql(If(dt.Rows.Count = 0, "INSERT INTO mixBatchNo (mbnYear, mbnLastNo) VALUES (@parYear, @parNo)",
                                                        "UPDATE mixBatchNo SET mbnLastNo=@parNo WHERE mbnYear=@parYear"), vPara, parTrans)
            End If
            Return intNo.ToString("00000")
        End Function

        ''' <summary>
        ''' Whether no other batch of the year holds the word number (parExcludeSelf leaves this batch out);
        ''' with parIsThrow a word number in use throws instead.
        ''' </summary>
        Public Shared Function ChkAceWordNum(ByVal parWordNum As String, ByVal parYear As Integer, ByVal parAceNo As Integer,
                                             ByVal parIsThrow As Boolean, ByVal parExcludeSelf As Boolean,
                                             ByVal parCn As SqlConnection, ByVal parTrans As SqlTransaction) As Boolean
            Dim vPara As New DBBaseTool.ParameterCollection
            vPara.Add(DBSQLTool.GetSqlParameter("@parYear", parYear, SqlDbType.Int))
            vPara.Add(DBSQLTool.GetSqlParameter("@parWordNum", parWordNum, SqlDbType.VarChar))
            vPara.Add(DBSQLTool.GetSqlParameter("@parAceNo", If(parExcludeSelf, parAceNo, 0), SqlDbType.Int))
            Dim dt As DataTable = DBSQLTool.GetDBTable("SELECT aceNo FROM actPayeeMain WHERE aceYear=@parYear AND aceWordNum=@parWordNum" &
                                                       " AND aceNo<>@parAceNo", vPara, parTrans)
            If dt.Rows.Count > 0 AndAlso parIsThrow Then
                Throw New Exception("字號 " & parWordNum & " 已用於 " & parYear & " 年第 " & dt.Rows(0)(0) & " 批。")
            End If
            Return dt.Rows.Count = 0
        End Function

    End Class

End Namespace

Namespace DB.BaseSql.DAT

    Public Class BaseFun

        ''' <summary>
        ''' The cutoff of the basic data for a working month: codes stopped on or before its first day are left out.
        ''' </summary>
        Public Shared Function GetBasicDataStopDate(ByVal parYear As Integer, ByVal parMonth As Integer) As String
            Return MyDateTools.DateTool.GetMonthStarDate(parYear, parMonth)
        End Function

    End Class

End Namespace

Namespace DB.LSBAct.DAT

    ''' <summary>
    ''' Plans (codPlan) and outlays (codOutlay) of a code year, as Code and Name lists.
    ''' </summary>
    Public Class BaseCodeDT

        ''' <summary>
        ''' Plans in use: Code is "year" + separator + plan code, Name the code and the name. parWhere is a
        ''' condition added as given; the arguments named unused are taken for the callers' form and not used.
        ''' </summary>
        Public Shared Function GetDepPlanDT(ByVal parSelectField As String, ByVal parYear As Integer, ByVal parUnused1 As Object,
                                            ByVal parUnused2 As Object, ByVal parStopDate As String, ByVal parUnused3 As Object,
                                            ByVal parSeparator As String, ByVal parUnused4 As Boolean, ByVal parUnused5 As Integer,
                                            ByVal parWhere As String, ByVal parOrder As String, ByVal parUnused6 As Boolean,
                                            ByVal parUnused7 As Boolean) As DataTable
            If parSelectField Is Nothing Then
                parSelectField = " LTRIM(STR(A.codCodeVer))+@parSeparator+A.plnPlanCode as Code, A.plnPlanCode+' '+A.plnPlanName as Name "
            End If
            Return CodeList(parSelectField, "codPlan A", "plnStopDate", parYear, parStopDate, parSeparator,
                            If(Trim(parWhere & "") = "", "", " AND " & parWhere), If(parOrder, "A.plnPlanCode"))
        End Function

        ''' <summary>
        ''' Outlays in use, with the fields given; parWhere is appended as given.
        ''' </summary>
        Public Shared Function GetDepPlanOutlayDT(ByVal parSelectField As String, ByVal parYear As Integer, ByVal parUnused1 As Object,
                                                  ByVal parUnused2 As Object, ByVal parUnused3 As Object, ByVal parStopDate As String,
                                                  ByVal parUnused4 As Object, ByVal parSeparator As String, ByVal parUnused5 As Boolean,
                                                  ByVal parUnused6 As Integer, ByVal parWhere As String, ByVal parOrder As String) As DataTable
            Return CodeList(parSelectField, "codOutlay A", "oulStopDate", parYear, parStopDate, parSeparator, parWhere, If(parOrder, "1"))
        End Function

        Private Shared Function CodeList(ByVal parSelectField As String, ByVal parFrom As String, ByVal parStopField As String,
                                         ByVal parYear As Integer, ByVal parStopDate As String, ByVal parSeparator As String,
                                         ByVal parWhere As String, ByVal parOrder As String) As DataTable
            Dim vPara As New DBBaseTool.ParameterCollection
            vPara.Add(DBSQLTool.GetSqlParameter("@parYear", parYear, SqlDbType.Int))
            vPara.Add(DBSQLTool.GetSqlParameter("@parStopDate", parStopDate, SqlDbType.VarChar))
            If parSelectField.Contains("@parSeparator") Then vPara.Add(DBSQLTool.GetSqlParameter("@parSeparator", parSeparator, SqlDbType.VarChar))
            Return DBSQLTool.GetDBTable("SELECT " & parSelectField & " FROM " & parFrom & " WHERE A.codCodeVer=@parYear AND (A." & parStopField &
                                        " IS NULL OR A." & parStopField & ">@parStopDate)" & parWhere & " ORDER BY " & parOrder, vPara)
        End Function

    End Class

End Namespace

Namespace BL.SetDLLData.Biz

    Public Class codDepartName

        ''' <summary>
        ''' Fills a list with the departments; parAddBlank puts an empty item first.
        ''' </summary>
        Public Shared Sub LoadDDLDepName(ByVal parDDL As System.Web.UI.WebControls.ListControl, ByVal parAddBlank As Boolean)
            MyWebTools.DDLTools.BindData(parDDL, MyDBTools.DBSQLTool.GetDBTable("SELECT depCode AS Code, depName AS Name FROM codDepart ORDER BY depCode"),
                                         If(parAddBlank, "", Nothing))
        End Sub

    End Class

    Public Class basPayKindName

        ''' <summary>
        ''' Fills a list with the payee kinds of payment; parAddBlank puts an empty item first.
        ''' </summary>
        Public Shared Sub LoadDDLPayKind(ByVal parDDL As System.Web.UI.WebControls.ListControl, ByVal parAddBlank As Boolean)
            MyWebTools.DDLTools.BindData(parDDL, MyDBTools.DBSQLTool.GetDBTable("SELECT pkdCode AS Code, pkdName AS Name FROM codPayKind ORDER BY pkdCode"),
                                         If(parAddBlank, "", Nothing))
        End Sub

    End Class

End Namespace
