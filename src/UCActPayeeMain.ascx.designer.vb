Partial Public Class UCActPayeeMain

    '''<summary>
    '''ctl_AceYear 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改為將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents ctl_AceYear As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_AceWordNum 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改為將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents ctl_AceWordNum As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_AceDataCnt 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改為將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents ctl_AceDataCnt As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_AceMoney 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改為將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents ctl_AceMoney As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_AceKind 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改為將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents ctl_AceKind As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ctl_AceSDate 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改為將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents ctl_AceSDate As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_AceEDate 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改為將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents ctl_AceEDate As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_AceMemo 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改為將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents ctl_AceMemo As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_AceTransferFlag 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改為將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents ctl_AceTransferFlag As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_AceNo 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改為將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents ctl_AceNo As Global.System.Web.UI.WebControls.TextBox
End Class
