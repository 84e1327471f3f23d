Imports System.Configuration
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Namespace MyWebTools

    ''' <summary>
    ''' Reads and writes controls by id below a control, the grid's rows included, ignoring the id's case. A
    ''' control that is not there is passed over.
    ''' </summary>
    Public Class ObjCtrlTool

        Public Shared Function FindCtrl(ByVal parParent As Control, ByVal parID As String) As Control
            For Each ctl As Control In parParent.Controls
                If String.Equals(ctl.ID, parID, StringComparison.OrdinalIgnoreCase) Then Return ctl
                Dim found As Control = FindCtrl(ctl, parID)
                If found IsNot Nothing Then Return found
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Text for text boxes and labels, Checked for check boxes, the selected value for lists, Value for hidden
        ''' inputs; Nothing when the control is not there.
        ''' </summary>
        Public Shared Function GetCtrlVal(ByVal parParent As Control, ByVal parID As String) As Object
            Return CtrlValue(FindCtrl(parParent, parID))
        End Function

        Friend Shared Function CtrlValue(ByVal parCtl As Control) As Object
            If TypeOf parCtl Is CheckBox Then Return CType(parCtl, CheckBox).Checked
            If TypeOf parCtl Is ListControl Then Return CType(parCtl, ListControl).SelectedValue
            If TypeOf parCtl Is ITextControl Then Return CType(parCtl, ITextControl).Text
            If TypeOf parCtl Is HtmlInputControl Then Return CType(parCtl, HtmlInputControl).Value
            If TypeOf parCtl Is HiddenField Then Return CType(parCtl, HiddenField).Value
            Return Nothing
        End Function

        ''' <summary>
        ''' Sets what GetCtrlVal reads. A list value that the list lacks selects nothing.
        ''' </summary>
        Public Shared Sub SetCtrlVal(ByVal parParent As Control, ByVal parID As String, ByVal parValue As Object)
            Dim ctl As Control = FindCtrl(parParent, parID)
            Dim strValue As String = If(parValue Is Nothing OrElse IsDBNull(parValue), "", parValue.ToString)
            If TypeOf ctl Is CheckBox Then
                CType(ctl, CheckBox).Checked = (strValue = "1" OrElse strValue.ToLower = "true")
            ElseIf TypeOf ctl Is ListControl Then
                Dim lst As ListControl = CType(ctl, ListControl)
                lst.ClearSelection()
                Dim item As ListItem = lst.Items.FindByValue(strValue)
                If item IsNot Nothing Then item.Selected = True
            ElseIf TypeOf ctl Is ITextControl Then
                CType(ctl, ITextControl).Text = strValue
            ElseIf TypeOf ctl Is HtmlInputControl Then
                CType(ctl, HtmlInputControl).Value = strValue
            ElseIf TypeOf ctl Is HiddenField Then
                CType(ctl, HiddenField).Value = strValue
            End If
        End Sub

        Public Shared Sub SetCtrlEnabled(ByVal parParent As Control, ByVal parID As String, ByVal parEnabled As Boolean)
            Dim ctl As Control = FindCtrl(parParent, parID)
            If TypeOf ctl Is WebControl Then
                CType(ctl, WebControl).Enabled = parEnabled
            ElseIf TypeOf ctl Is HtmlControl Then
                CType(ctl, HtmlControl).Disabled = Not parEnabled
            End If
        End Sub

    End Class

    Public Class GridViewTool

        ''' <summary>
        ''' A grid bound to no rows still shows its header.
        ''' </summary>
        Public Shared Sub EmptyGridShowHeader(ByVal parGrid As GridView)
            If parGrid.Rows.Count = 0 AndAlso Not parGrid.ShowHeaderWhenEmpty Then
                parGrid.ShowHeaderWhenEmpty = True
                parGrid.DataBind()
            End If
        End Sub

    End Class

    Public Class DDLTools

        ''' <summary>
        ''' Fills a list from a table's Code and Name columns. The longer form puts first an item with the text
        ''' given and an empty value; its last three arguments are taken for the callers' form and not used.
        ''' </summary>
        Public Shared Sub BindData(ByVal parDDL As ListControl, ByVal parDT As DataTable, Optional ByVal parFirstText As String = Nothing,
                                   Optional ByVal parUnused1 As Object = Nothing, Optional ByVal parUnused2 As Boolean = False,
                                   Optional ByVal parUnused3 As Boolean = False)
            parDDL.DataValueField = parDT.Columns("Code").ColumnName
            parDDL.DataTextField = parDT.Columns("Name").ColumnName
            parDDL.DataSource = parDT
            parDDL.DataBind()
            If parFirstText IsNot Nothing Then parDDL.Items.Insert(0, New ListItem(parFirstText, ""))
        End Sub

    End Class

    Public Class ConfigTool

        Public Shared Function GetAppSettingVal(ByVal parName As String) As String
            Return ConfigurationManager.AppSettings(parName)
        End Function

    End Class

End Namespace
