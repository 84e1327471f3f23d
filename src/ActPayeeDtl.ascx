<%@ Control Language="C#" AutoEventWireup="false" Inherits="UI.ActPayee.UC.UCActPayeeDtl" %>
<input type="hidden" id="savescrollpos" runat="server" />
<input type="hidden" id="ctl_SessionID" runat="server" />
<%-- ctl_Edit calls openDtlEdit(line number), which the host page gives to open the line editor. --%>
<asp:GridView ID="GV_actPayeeDtl" runat="server" AutoGenerateColumns="false">
    <Columns>
        <asp:TemplateField HeaderText="刪除"><ItemTemplate><asp:CheckBox ID="ctl_Del" runat="server" /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField HeaderText="修改"><ItemTemplate>
            <asp:HyperLink ID="ctl_Edit" runat="server" Text="修改" NavigateUrl='<%# "javascript:openDtlEdit(" + Eval("acdNo") + ");" %>' />
        </ItemTemplate></asp:TemplateField>
        <asp:TemplateField HeaderText="項次"><ItemTemplate>
            <asp:Label ID="ctl_AceYear" runat="server" Visible="false" Text='<%# Eval("aceYear") %>' />
            <asp:Label ID="ctl_AceNo" runat="server" Visible="false" Text='<%# Eval("aceNo") %>' />
            <asp:Label ID="ctl_AcdNo" runat="server" Text='<%# Eval("acdNo") %>' />
        </ItemTemplate></asp:TemplateField>
        <asp:TemplateField HeaderText="員工"><ItemTemplate><%# Eval("acnEmpCode") %> <%# Eval("acnEmpName") %></ItemTemplate></asp:TemplateField>
        <asp:TemplateField HeaderText="部門"><ItemTemplate><%# Eval("acnDepName") %></ItemTemplate></asp:TemplateField>
        <asp:TemplateField HeaderText="銀行"><ItemTemplate><%# Eval("acnBankName") %></ItemTemplate></asp:TemplateField>
        <asp:TemplateField HeaderText="帳號"><ItemTemplate><%# Eval("acnDepositorNo") %></ItemTemplate></asp:TemplateField>
        <asp:TemplateField HeaderText="金額"><ItemTemplate><%# Eval("acnMoney") %></ItemTemplate></asp:TemplateField>
        <asp:TemplateField HeaderText="計畫"><ItemTemplate><%# Eval("acvPlanName") %></ItemTemplate></asp:TemplateField>
        <asp:TemplateField HeaderText="用途別"><ItemTemplate><%# Eval("acvOutlayName") %></ItemTemplate></asp:TemplateField>
        <asp:TemplateField HeaderText="退件"><ItemTemplate>
            <asp:CheckBox ID="ctl_AcnRejectFlag" runat="server" Checked='<%# Eval("acnRejectFlag").ToString() == "1" %>' />
            <asp:TextBox ID="ctl_AcnRejectMemo" runat="server" Text='<%# Eval("acnRejectMemo") %>' />
        </ItemTemplate></asp:TemplateField>
    </Columns>
</asp:GridView>
