Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' The jobs of GUIDE.md through the example pages, as a user does them.
''' </summary>
Public Class PageTests

    ''' <summary>
    ''' Read once per test run; new batches on the pages take the current year, so every test seeds,
    ''' clears and queries year Y.
    ''' </summary>
    Private Shared ReadOnly Y As Integer = Today.Year

    ''' <summary>
    ''' Each call makes a new PageClient with its own cookie container, so each main page is a
    ''' separate session.
    ''' </summary>
    Private Shared Function OpenMain(ByVal parQuery As String) As PageClient
        Dim main As New PageClient
        main.Open("ActPayee.aspx?" & parQuery)
        Return main
    End Function

    ''' <summary>
    ''' The line editor's window, opened from the main page as its new-line button or a line's edit link does.
    ''' </summary>
    Private Shared Function OpenEditor(ByVal parMain As PageClient, ByVal parAcdNo As Integer) As PageClient
        ' Window shares the main page's HttpClient and cookies, so the editor works in the same
        ' session as the main page that opened it.
        Dim edit As PageClient = parMain.Window
        ' The editor's address is read from the main page's script variable dtlEditUrl; acdNo 0
        ' opens it in Add mode, and any other value opens that line in Edit mode.
        edit.Open(Regex.Match(parMain.Html, "dtlEditUrl = '([^']*)'").Groups(1).Value & "&acdNo=" & parAcdNo &
                  "&PageAction=" & If(parAcdNo = 0, "Add", "Edit"))
        Return edit
    End Function

    Private Shared Function Lines(ByVal parNo As Integer) As DataTable
        ' ORDER BY acdNo lets callers compare lines by position.
        Return Rows("SELECT * FROM actPayeeDtl WHERE aceYear=" & Y & " AND aceNo=" & parNo & " ORDER BY acdNo")
    End Function

    <Fact>
    Public Sub KindList_HoldsThePageKindAndNothingWithoutIt()
        ' With aceKind=E the kind list offers only E; without it the list has no options at all.
        Assert.Equal({"E"}, OpenMain("aceKind=E").Options("ctl_AceKind"))
        Assert.Empty(OpenMain("").Options("ctl_AceKind"))
    End Sub

    <Fact>
    Public Sub ViewBatch_FillsAndLocksTheHeaderAndListsTheLines()
        ClearYear(Y)
        ' The money is seeded as 300, 100, 200, so the pattern below proves that the grid follows
        ' line number, not amount.
        SeedBatch(Y, 1, "00001", 300, 100, 200)
        SeedBatch(Y, 2, "00002")

        Dim main As PageClient = OpenMain("aceKind=E&aceNo=1")
        Assert.Equal("00001", main.Field("ctl_AceWordNum"))
        ' The disabled memo is checked through its tag, because Load leaves disabled inputs out of
        ' Fields.
        Assert.Contains("value=""batch 1""", main.Tag("ctl_AceMemo"))
        Assert.True(main.IsDisabled("ctl_AceMemo"))
        Assert.Equal(3, main.Names("ctl_Del").Length)
        ' (?s) lets .* cross line breaks, so the pairs 1/300, 2/100 and 3/200 must appear in that
        ' order anywhere in the page.
        Assert.Matches("(?s)>1<.*>300<.*>2<.*>100<.*>3<.*>200<", main.Html)

        ' Batch 99 does not exist and batch 2 has no lines; in both cases the grid's heading row
        ' is still drawn.
        main = OpenMain("aceKind=E&aceNo=99")
        Assert.Equal("", main.Field("ctl_AceWordNum") & "")
        Assert.Contains("項次</th>", main.Html)
        main = OpenMain("aceKind=E&aceNo=2")
        Assert.Equal("00002", main.Field("ctl_AceWordNum"))
        Assert.Contains("項次</th>", main.Html)
    End Sub

    <Fact>
    Public Sub NewBatch_WithTwoLinesFromTheEditor_IsSaved()
        ClearYear(Y)
        ' Batch 4 makes the new batch number 5 (highest plus 1), while its word number 90000 does
        ' not affect the new batch's 00001 checked after saving.
        SeedBatch(Y, 4, "90000")
        Dim main As PageClient = OpenMain("aceKind=E")
        main.Post("btnAdd")
        Assert.Equal(Y.ToString, main.Field("ctl_AceYear"))
        Assert.Equal("5", main.Field("ctl_AceNo"))
        Assert.Equal("E", main.Field("ctl_AceKind"))
        ' The dates default to the first and last day of the current month in year Y; the escaped
        ' slash keeps "/" whatever the culture.
        Assert.Equal(New Date(Y, Today.Month, 1).ToString("yyyy\/MM\/dd"), main.Field("ctl_AceSDate"))
        Assert.Equal(New Date(Y, Today.Month, Date.DaysInMonth(Y, Today.Month)).ToString("yyyy\/MM\/dd"), main.Field("ctl_AceEDate"))
        main.Field("ctl_AceMemo") = "十二月加班費"

        Dim edit As PageClient = OpenEditor(main, 0)
        ' Each list starts with an empty option, and plan and outlay values carry the year prefix.
        Assert.Equal({"", Y & ":P01"}, edit.Options("ctl_AcvPlanCode"))
        Assert.Equal({"", Y & ":A01", Y & ":B01"}, edit.Options("ctl_AcvOutlayCode"))
        Assert.Equal({"", "E1", "E2"}, edit.Options("ctl_AcnSubKind"))
        Assert.Equal({"", "D01", "D02", "D03"}, edit.Options("ctl_AcnDepCode"))
        Assert.Equal({"", "1", "2", "3"}, edit.Options("ctl_AcnPayKind"))

        edit.Field("ctl_AcnEmpCode") = "A001"
        ' btnSearch fills the payee's name, department, pay kind, bank and contact fields from the
        ' code alone.
        edit.Post("btnSearch")
        Assert.Equal("王小明", edit.Field("ctl_AcnEmpName"))
        Assert.Equal("D01", edit.Field("ctl_AcnDepCode"))
        Assert.Equal("1", edit.Field("ctl_AcnPayKind"))
        Assert.Equal("A001", edit.Field("ctl_AcnPayCode"))
        Assert.Equal("0012", edit.Field("ctl_AcnBranchCode"))
        Assert.Equal("臺灣銀行營業部", edit.Field("ctl_AcnBankName"))
        Assert.Equal("001234567890", edit.Field("ctl_AcnDepositorNo"))
        Assert.Equal("A123456789", edit.Field("ctl_AcnPayID"))
        Assert.Equal("ming@example.com", edit.Field("ctl_acnEMail"))
        edit.Field("ctl_AcnMoney") = "1200"
        edit.Field("ctl_AcvPlanCode") = Y & ":P01"
        edit.Field("ctl_AcvOutlayCode") = Y & ":A01"
        edit.Field("ctl_AcnSubKind") = "E1"
        edit.Field("ctl_AcnMemo") = "加班"
        ' BtnSaveAndAdd saves the line and clears the payee fields, but keeps department, plan,
        ' outlay, sub kind and memo, so the second line needs only a new code and money.
        edit.Post("BtnSaveAndAdd")
        Assert.Contains("alert('存檔完成。')", edit.Html)
        Assert.Equal("", edit.Field("ctl_AcnEmpName"))
        Assert.Equal({"D01", Y & ":P01", Y & ":A01", "E1", "加班"},
                     {edit.Field("ctl_AcnDepCode"), edit.Field("ctl_AcvPlanCode"), edit.Field("ctl_AcvOutlayCode"),
                      edit.Field("ctl_AcnSubKind"), edit.Field("ctl_AcnMemo")})

        edit.Field("ctl_AcnEmpCode") = "A002"
        edit.Post("btnSearch")
        edit.Field("ctl_AcnMoney") = "800"
        ' BtnSave saves the second line with the kept fields and closes the window through a
        ' script.
        edit.Post("BtnSave")
        Assert.Contains("window.close();", edit.Html)

        ' A plain postback makes the main page show the lines the editor added.
        main.Post()
        Assert.Contains("陳美麗", main.Html)
        Assert.Contains("王小明", main.Html)
        ' After saving, the header's count is 2 and its money is 1200 + 800 = 2000, both taken
        ' from the lines.
        main.Post("btnSave")

        Dim header As DataTable = Rows("SELECT * FROM actPayeeMain WHERE aceYear=" & Y & " AND aceNo=5")
        Assert.Equal("00001", header.Rows(0)("aceWordNum"))
        Assert.Equal(2, header.Rows(0)("aceDataCnt"))
        Assert.Equal(2000D, header.Rows(0)("aceMoney"))
        Assert.Equal("十二月加班費", header.Rows(0)("aceMemo"))
        Dim dt As DataTable = Lines(5)
        Assert.Equal({"王小明", "陳美麗"}, dt.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("acnEmpName"))).ToArray)
        Assert.Equal({1, 2}, dt.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("acdNo"))).ToArray)
        Assert.Equal("1", dt.Rows(0)("acnInputSourFlag"))
        ' The plan, outlay and sub kind names were never typed; they are filled from the codes
        ' when the batch is saved.
        Assert.Equal("行政業務", dt.Rows(0)("acvPlanName"))
        Assert.Equal("人事費", dt.Rows(0)("acvOutlayName"))
        Assert.Equal("專任人員", dt.Rows(1)("acnSubKindName"))
        Assert.True(main.IsDisabled("ctl_AceMemo"))
    End Sub

    <Fact>
    Public Sub NewBatch_WithAWordNumberInUse_LeavesNoRow()
        ClearYear(Y)
        SeedBatch(Y, 1, "00001")
        Dim main As PageClient = OpenMain("aceKind=E")
        main.Post("btnAdd")
        main.Post("btnSave")
        Assert.Contains("alert('字號 00001", main.Html)
        Assert.Equal(0, Rows("SELECT * FROM actPayeeMain WHERE aceYear=" & Y & " AND aceNo=2").Rows.Count)
        Assert.Equal(0, Rows("SELECT * FROM mixBatchNo WHERE mbnYear=" & Y).Rows.Count)
    End Sub

    <Fact>
    Public Sub EditBatch_ChangesALineDeletesAnotherAndSaves()
        ClearYear(Y)
        SeedBatch(Y, 1, "00001", 100, 200, 300)
        Dim main As PageClient = OpenMain("aceKind=E&aceNo=1")
        main.Post("btnEdit")
        Assert.False(main.IsDisabled("ctl_AceMemo"))
        main.Field("ctl_AceMemo") = "改過"

        Dim edit As PageClient = OpenEditor(main, 2)
        Assert.Equal("200", edit.Field("ctl_AcnMoney"))
        Assert.Equal(Y & ":P01", edit.Field("ctl_AcvPlanCode"))
        Assert.Equal(Y & ":A01", edit.Field("ctl_AcvOutlayCode"))
        edit.Field("ctl_AcnMoney") = "250"
        edit.Post("BtnSave")
        Assert.Contains("window.close();", edit.Html)

        main.Post()
        Assert.Contains(">250<", main.Html)
        main.Fields(main.Names("ctl_Del")(2)) = "on"
        main.Post()
        Assert.Equal(2, main.Names("ctl_Del").Length)
        Assert.Equal(0, Rows("SELECT * FROM ZTempActPayeeDtl WHERE acdNo=3").Rows.Count)
        Assert.Equal(0, Rows("SELECT * FROM ZTempActPayeeDtlSelect WHERE acdNo=3").Rows.Count)
        main.Post("btnSave")

        Dim dt As DataTable = Lines(1)
        Assert.Equal({100D, 250D}, dt.Rows.Cast(Of DataRow).Select(Function(r) CDec(r("acnMoney"))).ToArray)
        Dim header As DataTable = Rows("SELECT * FROM actPayeeMain WHERE aceYear=" & Y & " AND aceNo=1")
        Assert.Equal({"改過", "tester", "2", "350"}, {header.Rows(0)("aceMemo"), header.Rows(0)("aceModifyUser"),
                                                     header.Rows(0)("aceDataCnt").ToString, header.Rows(0)("aceMoney").ToString})
        ' StartsWith checks the date part only, since the stored value carries the time after it.
        Assert.StartsWith(Now.ToString("yyyy\/MM\/dd"), CStr(header.Rows(0)("aceModifyDTime")))
    End Sub

    <Fact>
    Public Sub Cancel_LocksTheHeaderAndBringsBackTheSavedLines()
        ClearYear(Y)
        SeedBatch(Y, 1, "00001", 100, 200)
        Dim main As PageClient = OpenMain("aceKind=E&aceNo=1")
        main.Post("btnEdit")
        ' The deleted line leaves only the grid and the session; btnCancel brings the saved lines
        ' back from actPayeeDtl, which never changed.
        main.Fields(main.Names("ctl_Del")(0)) = "on"
        main.Post()
        Assert.Equal(1, main.Names("ctl_Del").Length)
        main.Post("btnCancel")
        Assert.Equal(2, main.Names("ctl_Del").Length)
        Assert.True(main.IsDisabled("ctl_AceMemo"))
        Assert.Equal(2, Lines(1).Rows.Count)
    End Sub

    <Fact>
    Public Sub Reject_OnlyTheRejectBoxesAreOpenAndTheirValuesAreSaved()
        ClearYear(Y)
        SeedBatch(Y, 1, "00001", 100, 200)
        Dim main As PageClient = OpenMain("aceKind=E&aceNo=1")
        ' In reject mode the delete boxes are locked and the reject boxes open; after saving, only
        ' the first line is flagged "1" and the second keeps "0".
        main.Post("btnReject")
        Assert.True(main.IsDisabled("ctl_Del"))
        Assert.False(main.IsDisabled("ctl_AcnRejectFlag"))
        main.Fields(main.Names("ctl_AcnRejectFlag")(0)) = "on"
        main.Fields(main.Names("ctl_AcnRejectMemo")(0)) = "帳號錯誤"
        main.Post("btnSave")

        Dim dt As DataTable = Lines(1)
        Assert.Equal({"1", "帳號錯誤", "0"}, {dt.Rows(0)("acnRejectFlag"), dt.Rows(0)("acnRejectMemo"), dt.Rows(1)("acnRejectFlag")})
    End Sub

    <Fact>
    Public Sub Delete_RemovesTheHeaderAndItsLines()
        ClearYear(Y)
        SeedBatch(Y, 1, "00001", 100, 200)
        SeedBatch(Y, 2, "00002", 300)
        Dim main As PageClient = OpenMain("aceKind=E&aceNo=1")
        ' Only batch 1's header and lines go; batch 2 keeps its line, and the form's word number
        ' is blank afterwards.
        main.Post("btnDelete")
        Assert.Equal(0, Rows("SELECT * FROM actPayeeMain WHERE aceYear=" & Y & " AND aceNo=1").Rows.Count)
        Assert.Equal(0, Lines(1).Rows.Count)
        Assert.Equal(1, Lines(2).Rows.Count)
        Assert.Equal("", main.Field("ctl_AceWordNum") & "")
    End Sub

    <Fact>
    Public Sub PayeeLookup_UnknownCodeShowsAMessageAndBlankCodeDoesNothing()
        Dim main As PageClient = OpenMain("aceKind=E")
        Dim edit As PageClient = OpenEditor(main, 0)
        edit.Field("ctl_AcnEmpName") = "原值"
        edit.Field("ctl_AcnEmpCode") = "Z999"
        edit.Post("btnSearch")
        Assert.Contains("alert('找不指定員工代碼的相關銀行資訊。')", edit.Html)
        Assert.Equal("原值", edit.Field("ctl_AcnEmpName"))
        edit.Field("ctl_AcnEmpCode") = " "
        edit.Post("btnSearch")
        Assert.DoesNotContain("alert(", edit.Html)
        Assert.Equal("原值", edit.Field("ctl_AcnEmpName"))
    End Sub

End Class
