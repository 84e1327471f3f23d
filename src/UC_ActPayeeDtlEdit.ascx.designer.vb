Partial Public Class UCActPayeeDtlEdit

    '''<summary>
    '''ctl_AceYear 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''移動宣告欄位檔案的內容到設計工具欄檔案。
    '''</remarks>
    Protected WithEvents ctl_AceYear As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_AceNo 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''移動宣告欄位檔案的內容到設計工具欄檔案。
    '''</remarks>
    Protected WithEvents ctl_AceNo As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_AcdNo 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''移動宣告欄位檔案的內容到設計工具欄檔案。
    '''</remarks>
    Protected WithEvents ctl_AcdNo As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_AcnEmpCode 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''移動宣告欄位檔案的內容到設計工具欄檔案。
    '''</remarks>
    Protected WithEvents ctl_AcnEmpCode As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''btnSearch 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''移動宣告欄位檔案的內容到設計工具欄檔案。
    '''</remarks>
    Protected WithEvents btnSearch As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''ctl_AcnEmpName 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''移動宣告欄位檔案的內容到設計工具欄檔案。
    '''</remarks>
    Protected WithEvents ctl_AcnEmpName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_AcnDepCode 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''移動宣告欄位檔案的內容到設計工具欄檔案。
    '''</remarks>
    Protected WithEvents ctl_AcnDepCode As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ctl_acnEMail 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''移動宣告欄位檔案的內容到設計工具欄檔案。
    '''</remarks>
    Protected WithEvents ctl_acnEMail As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_AcnBankCode 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''移動宣告欄位檔案的內容到設計工具欄檔案。
    '''</remarks>
    Protected WithEvents ctl_AcnBankCode As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_AcnBranchCode 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''移動宣告欄位檔案的內容到設計工具欄檔案。
    '''</remarks>
    Protected WithEvents ctl_AcnBranchCode As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_AcnDepositorNo 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''移動宣告欄位檔案的內容到設計工具欄檔案。
    '''</remarks>
    Protected WithEvents ctl_AcnDepositorNo As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_AcnBankName 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''移動宣告欄位檔案的內容到設計工具欄檔案。
    '''</remarks>
    Protected WithEvents ctl_AcnBankName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_AcnPayID 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''移動宣告欄位檔案的內容到設計工具欄檔案。
    '''</remarks>
    Protected WithEvents ctl_AcnPayID As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Image1 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''移動宣告欄位檔案的內容到設計工具欄檔案。
    '''</remarks>
    Protected WithEvents Image1 As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''ctl_AcnDepositor 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''移動宣告欄位檔案的內容到設計工具欄檔案。
    '''</remarks>
    Protected WithEvents ctl_AcnDepositor As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_AcnMoney 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''移動宣告欄位檔案的內容到設計工具欄檔案。
    '''</remarks>
    Protected WithEvents ctl_AcnMoney As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_AcnPayCode 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''移動宣告欄位檔案的內容到設計工具欄檔案。
    '''</remarks>
    Protected WithEvents ctl_AcnPayCode As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''ctl_AcvPlanCode 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''移動宣告欄位檔案的內容到設計工具欄檔案。
    '''</remarks>
    Protected WithEvents ctl_AcvPlanCode As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ctl_AcvOutlayCode 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''移動宣告欄位檔案的內容到設計工具欄檔案。
    '''</remarks>
    Protected WithEvents ctl_AcvOutlayCode As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ctl_AcnSubKind 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''移動宣告欄位檔案的內容到設計工具欄檔案。
    '''</remarks>
    Protected WithEvents ctl_AcnSubKind As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ctl_AcnPayKind 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''移動宣告欄位檔案的內容到設計工具欄檔案。
    '''</remarks>
    Protected WithEvents ctl_AcnPayKind As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ctl_AcnMemo 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''移動宣告欄位檔案的內容到設計工具欄檔案。
    '''</remarks>
    Protected WithEvents ctl_AcnMemo As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''BtnSave 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''移動宣告欄位檔案的內容到設計工具欄檔案。
    '''</remarks>
    Protected WithEvents BtnSave As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''BtnSaveAndAdd 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''移動宣告欄位檔案的內容到設計工具欄檔案。
    '''</remarks>
    Protected WithEvents BtnSaveAndAdd As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''ctl_acnInputSourFlag 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''移動宣告欄位檔案的內容到設計工具欄檔案。
    '''</remarks>
    Protected WithEvents ctl_acnInputSourFlag As Global.System.Web.UI.HtmlControls.HtmlInputHidden
End Class
