Imports MyDBTools

Namespace ToolsFun

    Public Class MsDbFun

        ''' <summary>
        ''' The year's highest number in a table plus the step (the step alone for a year with no rows).
        ''' parUnused is taken for the callers' form and not used.
        ''' </summary>
        Public Shared Function GetDbTableYearInc(ByVal parTable As String, ByVal parYearField As String, ByVal parYear As Integer,
                                                 ByVal parNoField As String, ByVal parStep As Integer,
                                                 Optional ByVal parUnused As Boolean = False) As Integer
            Dim vPara As New DBBaseTool.ParameterCollection
            vPara.Add(DBSQLTool.GetSqlParameter("@parYear", parYear, SqlDbType.Int))
            Dim dt As DataTable = DBSQLTool.GetDBTable("SELECT MAX(" & parNoField & ") FROM " & parTable &
                                                       " WHERE " & parYearField & "=@parYear", vPara)
            Return If(IsDBNull(dt.Rows(0)(0)), 0, CInt(dt.Rows(0)(0))) + parStep
        End Function

    End Class

End Namespace
