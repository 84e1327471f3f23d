Imports System.Data.SqlClient
Imports DB.ActPayee.DAT
Imports DB.ActPayee.DAT.DAL
Imports DB.MixBatch.DAT
Imports MyAutoUpdateDBData
Imports MyDBTools
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The data classes through the SQL Server stand-in, as the controls call them.
''' </summary>
Public Class DataTests

    ''' <summary>
    ''' One connection and transaction, opened by CheckConnection and passed to every call below,
    ''' ties the number draws, the header insert and the duplicate check together, so each sees the
    ''' others' uncommitted rows until the rollback at the end.
    ''' </summary>
    <Fact>
    Public Sub HeaderInsert_WordNumberDrawnInTheTransactionAndCheckedAgainstOtherBatches()
        ' Year 2091 is cleared, so the first draw below is expected to give 00001, even though
        ' batch 1 holds 00002 in actPayeeMain; the draw does not follow the header table's
        ' numbers.
        ClearYear(2091)
        SeedBatch(2091, 1, "00002")
        Dim cn As SqlConnection = Nothing, cmd As SqlCommand = Nothing, trans As SqlTransaction = Nothing
        ' CheckConnection fills the three ByRef variables; they must be passed on unchanged so
        ' that every later call joins this transaction.
        DBSQLTool.CheckConnection(cmd, trans, cn)
        Dim strWord As String = MixBatchFun.GetNewMixBatchNo(2091, True, cn, trans)
        Assert.Equal("00001", strWord)
        ' 00001 passes for batch 2 because no batch of 2091 holds it yet.
        Assert.True(MixBatchFun.ChkAceWordNum(strWord, 2091, 2, True, True, cn, trans))
        ' The second draw is expected to be 00002, the number batch 1 was seeded with; the message
        ' checked below shows it.
        strWord = MixBatchFun.GetNewMixBatchNo(2091, True, cn, trans)
        Dim dt As DataTable = ActPayeeMain.GetEmptyDT
        dt.Rows.Add(dt.NewRow)
        dt.Rows(0)("aceYear") = 2091
        dt.Rows(0)("aceNo") = 2
        dt.Rows(0)("aceWordNum") = strWord
        ' The open cmd, cn and trans put this insert in the transaction that is rolled back below,
        ' unlike SeedBatch, which passes Nothing for all three.
        ActPayeeMain.AutoUpdateDataToDBSrv(dt, EnumClass.SqlDMLType.Insert, cmd, cn, trans)
        ' Batch 1 holds 00002 already; the batch's own row does not count.
        Dim ex As Exception = Assert.ThrowsAny(Of Exception)(Sub() MixBatchFun.ChkAceWordNum(strWord, 2091, 2, True, True, cn, trans))
        ' The error message names the clashing number.
        Assert.Contains("00002", ex.Message)
        ' The rollback must come before CloseCn; it undoes the header insert and both draws, which
        ' the two reads below check through new connections.
        trans.Rollback()
        DBSQLTool.CloseCn(cn, cmd, trans)

        ' Only batch 2 is read, because batch 1 was committed by SeedBatch and stays.
        Assert.Equal(0, ActPayeeMain.GetSelectDT(2091, 2).Rows.Count)
        Assert.Equal(0, Rows("SELECT * FROM mixBatchNo WHERE mbnYear=2091").Rows.Count)
    End Sub

    ''' <summary>
    ''' With no rows the result is the step itself (0 + 1 = 1); with batches 4 and 7 it is 7 + 1 =
    ''' 8, so gaps such as 5 and 6 are not reused.
    ''' </summary>
    <Fact>
    Public Sub GetDbTableYearInc_GivesTheYearsHighestNumberPlusTheStep()
        ClearYear(2092)
        Connect()
        Assert.Equal(1, ToolsFun.MsDbFun.GetDbTableYearInc("actPayeeMain", "aceYear", 2092, "aceNo", 1, False))
        SeedBatch(2092, 4, "00001")
        SeedBatch(2092, 7, "00002")
        Assert.Equal(8, ToolsFun.MsDbFun.GetDbTableYearInc("actPayeeMain", "aceYear", 2092, "aceNo", 1, False))
    End Sub

    <Fact>
    Public Sub Lines_SelectedAndDeletedByBatch()
        ClearYear(2093)
        SeedBatch(2093, 1, "00001", 100, 200, 300)
        SeedBatch(2093, 2, "00002", 400)

        ' The 0 line number is passed together with the order clause " acdNo Desc ", so all three
        ' lines of batch 1 come back, highest first; blank arguments keep their defaults.
        Dim dt As DataTable = ActPayeeDtl.GetSelectDT(2093, 1, 0, , , " acdNo Desc ")
        Assert.Equal({3, 2, 1}, dt.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("acdNo"))).ToArray)
        ' aceYear comes back typed as Integer, not as text.
        Assert.Equal(GetType(Integer), dt.Columns("aceYear").DataType)
        ' A batch number of 0 filters on the year only, giving batch 1's three lines plus batch
        ' 2's one, four in all.
        Assert.Equal(4, ActPayeeDtl.GetSelectDT(2093, 0).Rows.Count)
        ' A batch number of -1 matches nothing instead of acting like 0.
        Assert.Equal(0, ActPayeeDtl.GetSelectDT(2093, -1).Rows.Count)
        ' The fifth argument is an extra condition beginning with And; " And 1=2" empties the
        ' result.
        Assert.Equal(0, ActPayeeDtl.GetSelectDT(2093, 1, 0, , " And 1=2").Rows.Count)

        ' With Nothing for the connection objects, the delete runs on its own; batch 2's line must
        ' survive it.
        ActPayeeDtl.DeleteData(2093, 1, Nothing, Nothing, Nothing)
        Assert.Equal(0, ActPayeeDtl.GetSelectDT(2093, 1).Rows.Count)
        Assert.Equal(1, ActPayeeDtl.GetSelectDT(2093, 2).Rows.Count)
    End Sub

    <Fact>
    Public Sub TempTables_NextLineNumberAndRemovingOneLineFromEach()
        ClearYear(2094)
        SeedBatch(2094, 1, "00001", 100, 200)
        Dim dt As DataTable = ActPayeeDtl.GetSelectDT(2094, 1)
        For Each strTable As String In {"ZTempActPayeeDtl", "ZTempActPayeeDtlSelect"}
            dt.TableName = strTable
            ActPayeeDtl.AutoUpdateDataToDBSrv(dt, EnumClass.SqlDMLType.Insert, Nothing, Nothing, Nothing)
        Next
        ' The copy keeps both rows; setting the second row's acdNo to 5 makes the in-memory
        ' maximum 5 while the temp table's maximum stays 2.
        Dim dtSession As DataTable = dt.Copy
        dtSession.Rows(1)("acdNo") = 5
        ' The result 6 is the session maximum 5 plus 1; with the empty Clone below, the 3 comes
        ' from the temp table's maximum 2 plus 1, so the larger of the two maxima is used.
        Assert.Equal(6, actPayeeFun.GetNewMaxAcdNoInEditStatus(dtSession, "ZTempActPayeeDtl"))
        Assert.Equal(3, actPayeeFun.GetNewMaxAcdNoInEditStatus(dtSession.Clone, "ZTempActPayeeDtl"))

        Dim cn As SqlConnection = Nothing, cmd As SqlCommand = Nothing, trans As SqlTransaction = Nothing
        DBSQLTool.CheckConnection(cmd, trans, cn)
        actPayeeDtlTemp.RemoveData("ZTempActPayeeDtl", 2094, 1, 2, cn, trans)
        actPayeeDtlTemp.DeleteSelectData("ZTempActPayeeDtl", 2094, 1, 1, cn, trans)
        ' Commit is needed before the checks, because they read through connections of their own.
        trans.Commit()
        DBSQLTool.CloseCn(cn, cmd, trans)

        Assert.Equal("1", Rows("SELECT acdNo FROM ZTempActPayeeDtl WHERE aceYear=2094").Rows(0)(0).ToString)
        Dim dtSelect As DataTable = actPayeeDtlTemp.GetSelectDT("ZTempActPayeeDtl", 2094, 0, 0, Nothing, Nothing, " aceYear, aceNo, acdNo ")
        Assert.Equal(1, dtSelect.Rows.Count)
        Assert.Equal(2, dtSelect.Rows(0)("acdNo"))
    End Sub

    <Fact>
    Public Sub PayeeLookup_GivesTheChineseNamedColumnsForACode()
        ' An unknown code gives zero rows rather than an error; the column names of the function's
        ' result are bracketed because they are not plain identifiers.
        Connect()
        ' The statement of btnSearch, as it stands.
        Dim vCmdText As String = " Select  " & vbCrLf & "       *  " & vbCrLf & "   From dbo.fn_GetBasPayNameAndBankDataDT() " & vbCrLf _
                                 & "       Where 1=1 And [受款人代碼]=@parPayCode " & vbCrLf
        Dim vPara As New DBBaseTool.ParameterCollection()
        vPara.Add(DBSQLTool.GetSqlParameter("@parPayCode", "A001", SqlDbType.VarChar))
        Dim dt As DataTable = DBSQLTool.GetDBTable(vCmdText, vPara)
        Assert.Equal("王小明", dt.Rows(0)("受款人名"))
        Assert.Equal("臺灣銀行營業部", dt.Rows(0)("銀行名稱"))

        vPara = New DBBaseTool.ParameterCollection()
        vPara.Add(DBSQLTool.GetSqlParameter("@parPayCode", "Z999", SqlDbType.VarChar))
        Assert.Equal(0, DBSQLTool.GetDBTable(vCmdText, vPara).Rows.Count)
    End Sub

    <Fact>
    Public Sub OutlayList_GivesYearAndCodeValues()
        Connect()
        ' The select fields of the line editor, as they stand.
        Dim selectField As String = " DISTINCT  LTRIM(STR(A.codCodeVer))+':'+A.oulOutlayCode as Code, " _
                                    & "A.oulOutlayCode+ '   '+ A.oulOutlayName as Name "
        ' The select fields build Code as version, ':' and code (2030 and A01 give "2030:A01"),
        ' and Name as code, three spaces and name; the Like 'A%' condition leaves one row.
        Dim dt As DataTable = DB.LSBAct.DAT.BaseCodeDT.GetDepPlanOutlayDT(selectField, 2030, Nothing, Nothing, Nothing, "2030/01/01",
                                                                          Nothing, ":", False, 1, " And (oulOutlayCode Like 'A%')", Nothing)
        Assert.Equal(1, dt.Rows.Count)
        Assert.Equal("2030:A01", dt.Rows(0)("Code"))
        Assert.Equal("A01   人事費", dt.Rows(0)("Name"))
    End Sub

End Class
