Option Strict On
Option Explicit On


Partial Public Class UCActPayeeDtl

    '''<summary>
    '''savescrollpos control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents savescrollpos As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''GV_actPayeeDtl control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents GV_actPayeeDtl As Global.System.Web.UI.WebControls.GridView

    '''<summary>
    '''ctl_SessionID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ctl_SessionID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
End Class
