Imports DB.ActPayee.DAT.DAL
Imports MyAutoUpdateDBData
Imports MyDBTools

''' <summary>
''' Points the data classes at the SQL Server stand-in that .ci/run starts, and writes test batches through them.
''' </summary>
Public Module TestDb

    ''' <summary>
    ''' The port defaults to 14330 when ACTPAYEE_TDS_PORT is unset; the connection string is set on
    ''' the shared DBSQLTool, and each helper here calls Connect first so it does not depend on the
    ''' order in which tests run.
    ''' </summary>
    Public Sub Connect()
        Dim strPort As String = If(Environment.GetEnvironmentVariable("ACTPAYEE_TDS_PORT"), "14330")
        DBSQLTool.ConnectionString = "Data Source=127.0.0.1," & strPort & ";Initial Catalog=actpayee;User ID=sa;Password=standin;"
    End Sub

    ''' <summary>
    ''' The SQL text is run as given, with no parameters.
    ''' </summary>
    Public Function Rows(ByVal parSql As String) As DataTable
        Connect()
        Return DBSQLTool.GetDBTable(parSql)
    End Function

    ''' <summary>
    ''' A batch with the word number given and lines of the money given (line numbers from 1).
    ''' </summary>
    Public Sub SeedBatch(ByVal parYear As Integer, ByVal parNo As Integer, ByVal parWordNum As String, ParamArray parMoney() As Integer)
        ' The header and its lines go in as two separate inserts with no shared transaction; an
        ' empty parMoney writes the header only.
        Connect()
        Dim dtMain As DataTable = ActPayeeMain.GetEmptyDT
        dtMain.Rows.Add(dtMain.NewRow)
        dtMain.Rows(0)("aceYear") = parYear
        dtMain.Rows(0)("aceNo") = parNo
        dtMain.Rows(0)("aceWordNum") = parWordNum
        dtMain.Rows(0)("aceKind") = "E"
        dtMain.Rows(0)("aceMemo") = "batch " & parNo
        ActPayeeMain.AutoUpdateDataToDBSrv(dtMain, EnumClass.SqlDMLType.Insert, Nothing, Nothing, Nothing)
        Dim dtDtl As DataTable = ActPayeeDtl.GetEmptyDT
        For i As Integer = 0 To parMoney.Length - 1
            Dim dr As DataRow = dtDtl.NewRow
            dr("aceYear") = parYear
            dr("aceNo") = parNo
            dr("acdNo") = i + 1
            dr("acnEmpCode") = "A001"
            dr("acnEmpName") = "王小明"
            dr("acvOutlayYear") = parYear
            dr("acvPlanCode") = "P01"
            dr("acvOutlayCode") = "A01"
            dr("acnMoney") = parMoney(i)
            dtDtl.Rows.Add(dr)
        Next
        ActPayeeDtl.AutoUpdateDataToDBSrv(dtDtl, EnumClass.SqlDMLType.Insert, Nothing, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' All five tables are cleared for the year; mixBatchNo keeps its year in mbnYear, and the year
    ''' goes in as a parameter, while the table names come from the fixed list.
    ''' </summary>
    Public Sub ClearYear(ByVal parYear As Integer)
        Connect()
        For Each strTable As String In {"actPayeeMain", "actPayeeDtl", "ZTempActPayeeDtl", "ZTempActPayeeDtlSelect", "mixBatchNo"}
            Dim vPara As New DBBaseTool.ParameterCollection
            vPara.Add(DBSQLTool.GetSqlParameter("@y", parYear, SqlDbType.Int))
            DBSQLTool.ExecSql("DELETE FROM " & strTable & " WHERE " & If(strTable = "mixBatchNo", "mbnYear", "aceYear") & "=@y", vPara)
        Next
    End Sub

End Module
