Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports MyAutoDataCollection.CollectByAttributes
Imports MyExtensionsTools
Imports MyWebTools
Imports Xunit

Public Class ToolsTests

    ''' <summary>
    ''' Each control sits in its own cell of a data row, so the lookups must search nested children,
    ''' not only the holder's direct controls.
    ''' </summary>
    Private Shared Function GridRow(ParamArray parControls() As Control) As GridViewRow
        Dim row As New GridViewRow(0, 0, DataControlRowType.DataRow, DataControlRowState.Normal)
        For Each ctl As Control In parControls
            Dim cell As New TableCell
            cell.Controls.Add(ctl)
            row.Cells.Add(cell)
        Next
        Return row
    End Function

    <Fact>
    Public Sub ObjCtrlTool_FindsControlsInAGridRowWhateverTheirSpelling()
        Dim holder As New Panel
        holder.Controls.Add(GridRow(New CheckBox With {.ID = "ctl_AcnRejectFlag"}, New Label With {.ID = "ctl_AcdNo", .Text = "3"}))

        ObjCtrlTool.SetCtrlVal(holder, "ctl_acnRejectFlag", "1")
        Assert.Equal(True, ObjCtrlTool.GetCtrlVal(holder, "ctl_AcnRejectFlag"))
        Assert.Equal("3", ObjCtrlTool.GetCtrlVal(holder, "CTL_ACDNO"))
        ObjCtrlTool.SetCtrlEnabled(holder, "ctl_acnrejectflag", False)
        Assert.False(CType(ObjCtrlTool.FindCtrl(holder, "ctl_AcnRejectFlag"), CheckBox).Enabled)

        ' A control that is not there is passed over.
        ObjCtrlTool.SetCtrlVal(holder, "ctl_Missing", "x")
        ObjCtrlTool.SetCtrlEnabled(holder, "ctl_Missing", False)
        ' Reading a control that is not there gives Nothing.
        Assert.Null(ObjCtrlTool.GetCtrlVal(holder, "ctl_Missing"))
    End Sub

    <Fact>
    Public Sub ObjCtrlTool_ListValueTheListLacksSelectsNothing()
        Dim ddl As New DropDownList With {.ID = "ctl_AcnDepCode"}
        ddl.Items.Add(New ListItem("", ""))
        ddl.Items.Add(New ListItem("總務處", "D01"))
        ddl.Items.Add(New ListItem("會計室", "D02"))
        Dim holder As New Panel
        holder.Controls.Add(ddl)

        ' D02 is selected and read back; after setting D99, which the list lacks, the read gives
        ' an empty string instead of the earlier D02.
        ObjCtrlTool.SetCtrlVal(holder, "ctl_AcnDepCode", "D02")
        Assert.Equal("D02", ObjCtrlTool.GetCtrlVal(holder, "ctl_AcnDepCode"))
        ObjCtrlTool.SetCtrlVal(holder, "ctl_AcnDepCode", "D99")
        Assert.Equal("", ObjCtrlTool.GetCtrlVal(holder, "ctl_AcnDepCode"))
    End Sub

    <Fact>
    Public Sub SingleData_CollectDataGivesAnEmptyTableItsRow()
        ' Columns are matched to the box ids after the ctl_ prefix, whatever their case
        ' (ctl_AceYear fills aceYear).
        Dim dt As New DataTable("actPayeeMain")
        dt.Columns.Add("aceYear", GetType(Integer))
        dt.Columns.Add("aceMoney", GetType(Decimal))
        dt.Columns.Add("aceMemo", GetType(String))
        Dim holder As New Panel
        holder.Controls.Add(New TextBox With {.ID = "ctl_AceYear", .Text = "2026"})
        holder.Controls.Add(New TextBox With {.ID = "ctl_AceMoney", .Text = ""})
        holder.Controls.Add(New TextBox With {.ID = "ctl_AceMemo", .Text = ""})

        ' The empty table gets a new row; "2026" becomes the Integer 2026, the empty box becomes
        ' DBNull for the Decimal column but stays "" for the String column.
        SingleData.CollectData(holder, dt)

        Assert.Equal(1, dt.Rows.Count)
        Assert.Equal(2026, dt.Rows(0)("aceYear"))
        Assert.Equal(DBNull.Value, dt.Rows(0)("aceMoney"))
        Assert.Equal("", dt.Rows(0)("aceMemo"))
    End Sub

    <Fact>
    Public Sub ExtenNum_NumberFormatBothWays()
        ' Formatting adds thousands separators and unformatting removes them; "12a" gives 0 rather
        ' than an error, and "True" gives "1".
        Assert.Equal("1,234,567", "1234567".ToMyNumberFormat)
        Assert.Equal("1234567", "1,234,567".ToMyNumberNonFormat)
        Assert.Equal(0, "12a".ToMyInteger)
        Assert.Equal("1", ExtenBoolean.ToMyBooleanToString("True"))
    End Sub

End Class
