<%@ Control Language="C#" AutoEventWireup="false" Inherits="UI.ActPayee.UC.UCActPayeeMain" %>
<table>
    <tr>
        <td>年度</td><td><asp:TextBox ID="ctl_AceYear" runat="server" Columns="4" /></td>
        <td>批號</td><td><asp:TextBox ID="ctl_AceNo" runat="server" Columns="6" /></td>
        <td>字號</td><td><asp:TextBox ID="ctl_AceWordNum" runat="server" Columns="8" /></td>
    </tr>
    <tr>
        <td>筆數</td><td><asp:TextBox ID="ctl_AceDataCnt" runat="server" Columns="4" /></td>
        <td>金額</td><td><asp:TextBox ID="ctl_AceMoney" runat="server" Columns="12" /></td>
        <td>受款人類別</td><td><asp:DropDownList ID="ctl_AceKind" runat="server" /></td>
    </tr>
    <tr>
        <td>起日</td><td><asp:TextBox ID="ctl_AceSDate" runat="server" Columns="10" /></td>
        <td>迄日</td><td><asp:TextBox ID="ctl_AceEDate" runat="server" Columns="10" /></td>
        <td>轉帳</td><td><asp:TextBox ID="ctl_AceTransferFlag" runat="server" Columns="2" /></td>
    </tr>
    <tr>
        <td>備註</td><td colspan="5"><asp:TextBox ID="ctl_AceMemo" runat="server" Columns="60" /></td>
    </tr>
</table>
