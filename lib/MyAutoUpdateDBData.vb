Imports System.Data.SqlClient
Imports MyDBTools

Namespace MyAutoUpdateDBData

    Public Class EnumClass
        Public Enum SqlDMLType
            Insert = 1
            Update = 2
            Add = Insert
            Upd = Update
        End Enum
    End Class

    ''' <summary>
    ''' What the data classes share: writing a table's rows to the database table named by its TableName.
    ''' </summary>
    Public Class AutoUpdateDB

        ''' <summary>
        ''' Inserts each row, or updates it by its key (aceYear, aceNo, and acdNo where the table has it), with
        ''' parameters; in the transaction given, or in one of its own.
        ''' </summary>
        Public Shared Sub AutoUpdateDataToDBSrv(ByVal parDT As DataTable, ByVal parType As EnumClass.SqlDMLType,
                                                ByVal parCmd As SqlCommand, ByVal parCn As SqlConnection, ByVal parTrans As SqlTransaction)
            Dim names As New List(Of String), sets As New List(Of String), keys As New List(Of String)
            For Each col As DataColumn In parDT.Columns
                Dim strPar As String = col.ColumnName & "=@p" & col.Ordinal
                names.Add(col.ColumnName)
                If Array.IndexOf({"aceyear", "aceno", "acdno"}, col.ColumnName.ToLower) >= 0 Then keys.Add(strPar) Else sets.Add(strPar)
            Next
            Dim strSql As String = If(parType = EnumClass.SqlDMLType.Insert,
                                      "INSERT INTO " & parDT.TableName & " (" & String.Join(", ", names) & ") VALUES (@p" &
                                      String.Join(", @p", Enumerable.Range(0, names.Count)) & ")",
                                      "UPDATE " & parDT.TableName & " SET " & String.Join(", ", sets) & " WHERE " & String.Join(" AND ", keys))
            Dim isNew As Boolean = DBSQLTool.CheckConnection(parCmd, parTrans, parCn)
            Try
                parCmd.CommandText = strSql
                For Each dr As DataRow In parDT.Rows
                    If dr.RowState = DataRowState.Deleted Then Continue For
                    parCmd.Parameters.Clear()
                    For Each col As DataColumn In parDT.Columns
                        parCmd.Parameters.AddWithValue("@p" & col.Ordinal, dr(col))
                    Next
                    parCmd.ExecuteNonQuery()
                Next
                If isNew Then parTrans.Commit()
            Catch ex As Exception
                If isNew Then parTrans.Rollback()
                Throw
            Finally
                If isNew Then DBSQLTool.CloseCn(parCn, parCmd, parTrans)
            End Try
        End Sub

    End Class

End Namespace
