<%@ Page AutoEventWireup="false" Inherits="Inventory_DocumentTemplateApplyToShop" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <title>กำหนดสาขาของเอกสาร</title>
    <script type="text/javascript">
        // The header box chks_11 checks and unchecks every row box chks_12.
        document.addEventListener('click', function (e) {
            if (e.target.id !== 'chks_11') return;
            var boxes = document.querySelectorAll('input.chks_12');
            for (var i = 0; i < boxes.length; i++) boxes[i].checked = e.target.checked;
        });
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <div id="ShowShop" runat="server"></div>
        <asp:Button ID="btnupdate" runat="server" Text="ปรับปรุงข้อมูล" />
        <asp:Button ID="btnclose" runat="server" Text="ปิด" OnClientClick="window.close(); return false;" />
        <asp:Label ID="msgError" runat="server" ForeColor="Red"></asp:Label>
    </form>
</body>
</html>
