<%@ Page Language="C#" AutoEventWireup="false" Inherits="Example.DtlEditPage" %>
<%@ Register Src="UC_ActPayeeDtlEdit.ascx" TagPrefix="uc" TagName="DtlEdit" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>撥款明細</title></head>
<body>
    <form id="form1" runat="server">
        <uc:DtlEdit ID="ucDtlEdit" runat="server" />
    </form>
</body>
</html>
