Imports MyCoreTools

''' <summary>
''' The line editor's window: hands the control what its query string says.
''' </summary>
Public Class DtlEditPage
    Inherits System.Web.UI.Page

    Protected WithEvents ucDtlEdit As UI.ActPayee.UC.UCActPayeeDtlEdit

    Private Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Dim box As New ParamsBox
        box.Add(Request.QueryString)
        ucDtlEdit.PageParamsBox = box
        ' Any value other than exactly "Edit", including none, opens the editor to add a line.
        ucDtlEdit.PageAction = If(box("PageAction") = "Edit", EnumFun.PageAction.Edit, EnumFun.PageAction.Add)
        ucDtlEdit.AceYear = CInt(box("aceYear"))
        ucDtlEdit.AceNo = CInt(box("aceNo"))
        ucDtlEdit.AcdNo = CInt(box("acdNo"))
        ' The host passes its session key here. It sends no TableName, so that value is Nothing
        ' and the control uses its default working table.
        ucDtlEdit.SessionID = box("SessionID")
        ucDtlEdit.TableName = box("TableName")
    End Sub

End Class
