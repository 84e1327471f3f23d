<%@ Page Language="C#" AutoEventWireup="false" Inherits="Example.ActPayeePage" %>
<%@ Register Src="UCActPayeeMain.ascx" TagPrefix="uc" TagName="Main" %>
<%@ Register Src="ActPayeeDtl.ascx" TagPrefix="uc" TagName="Dtl" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" /><title>受款人撥款批次</title>
    <script type="text/javascript">
        // Opens the line editor (line 0: a new line); when its window closes, the page posts back to show the lines.
        function openDtlEdit(acdNo) {
            var win = window.open(dtlEditUrl + '&acdNo=' + acdNo + '&PageAction=' + (acdNo ? 'Edit' : 'Add'), 'dtlEdit');
            var timer = setInterval(function () {
                if (win.closed) { clearInterval(timer); document.forms[0].submit(); }
            }, 500);
        }
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <asp:Button ID="btnAdd" runat="server" Text="新增" />
        <asp:Button ID="btnEdit" runat="server" Text="修改" />
        <asp:Button ID="btnReject" runat="server" Text="退件" />
        <asp:Button ID="btnSave" runat="server" Text="存檔" />
        <asp:Button ID="btnDelete" runat="server" Text="刪除" />
        <asp:Button ID="btnCancel" runat="server" Text="取消" />
        <input type="button" id="btnNewLine" runat="server" value="新增明細" onclick="openDtlEdit(0)" />
        <uc:Main ID="ucMain" runat="server" />
        <uc:Dtl ID="ucDtl" runat="server" />
    </form>
</body>
</html>
