<%@ Control Language="C#" AutoEventWireup="false" Inherits="UI.ActPayee.UC.UCActPayeeDtlEdit" %>
<table>
    <tr>
        <td>年度</td><td><asp:TextBox ID="ctl_AceYear" runat="server" Columns="4" /></td>
        <td>批號</td><td><asp:TextBox ID="ctl_AceNo" runat="server" Columns="6" /></td>
        <td>項次</td><td><asp:TextBox ID="ctl_AcdNo" runat="server" Columns="4" /></td>
    </tr>
    <tr>
        <td>員工代碼</td>
        <td><asp:TextBox ID="ctl_AcnEmpCode" runat="server" Columns="10" /><asp:Button ID="btnSearch" runat="server" Text="查詢" /></td>
        <td>姓名</td><td><asp:TextBox ID="ctl_AcnEmpName" runat="server" /></td>
        <td>部門</td><td><asp:DropDownList ID="ctl_AcnDepCode" runat="server" /></td>
    </tr>
    <tr>
        <td>總行代碼</td><td><asp:TextBox ID="ctl_AcnBankCode" runat="server" Columns="4" /></td>
        <td>分行代碼</td><td><asp:TextBox ID="ctl_AcnBranchCode" runat="server" Columns="5" /></td>
        <td>銀行名稱</td><td><asp:TextBox ID="ctl_AcnBankName" runat="server" /></td>
    </tr>
    <tr>
        <td>帳號</td><td><asp:TextBox ID="ctl_AcnDepositorNo" runat="server" /></td>
        <td>戶名</td><td><asp:TextBox ID="ctl_AcnDepositor" runat="server" /><asp:Image ID="Image1" runat="server" AlternateText="" /></td>
        <td>身分證號</td><td><asp:TextBox ID="ctl_AcnPayID" runat="server" Columns="10" /></td>
    </tr>
    <tr>
        <td>電子信箱</td><td><asp:TextBox ID="ctl_acnEMail" runat="server" /></td>
        <td>金額</td><td><asp:TextBox ID="ctl_AcnMoney" runat="server" Columns="10" /></td>
        <td>付款對象種類</td><td><asp:DropDownList ID="ctl_AcnPayKind" runat="server" /></td>
    </tr>
    <tr>
        <td>業務計畫</td><td><asp:DropDownList ID="ctl_AcvPlanCode" runat="server" /></td>
        <td>用途別科目</td><td><asp:DropDownList ID="ctl_AcvOutlayCode" runat="server" /></td>
        <td>人員種類</td><td><asp:DropDownList ID="ctl_AcnSubKind" runat="server" /></td>
    </tr>
    <tr>
        <td>備註</td><td colspan="5"><asp:TextBox ID="ctl_AcnMemo" runat="server" Columns="60" /></td>
    </tr>
</table>
<input type="hidden" id="ctl_AcnPayCode" runat="server" />
<input type="hidden" id="ctl_acnInputSourFlag" runat="server" />
<asp:Button ID="BtnSave" runat="server" Text="存檔" />
<asp:Button ID="BtnSaveAndAdd" runat="server" Text="存檔並新增" />
