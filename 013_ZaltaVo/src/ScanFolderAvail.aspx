<%@ Page Inherits="ZaltaVo.ScanFolderAvail" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <title>ElleVia - Scan Folder Availability</title>
    <script>
        function boxes(test) { return Array.prototype.filter.call(document.getElementsByName('chkboxes'), test); }
        function CheckAll(box) { boxes(function () { return true; }).forEach(function (b) { b.checked = box.checked; }); }
        function CheckRowAll(box) { boxes(function (b) { return b.value.split('_')[0] == box.id; }).forEach(function (b) { b.checked = box.checked; }); }
        function CheckColAll(box) { boxes(function (b) { return b.value.split('_')[1] == box.id; }).forEach(function (b) { b.checked = box.checked; }); }
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <dx:ASPxLabel ID="ASPxLabel1" runat="server" Text="Scan Folder Availability" Font-Bold="true" />
        <dx:ASPxTabControl ID="ASPxTabControl2" runat="server"><a href="sensors.aspx">Scan folders</a> | Availability</dx:ASPxTabControl>
        <dx:ASPxTabControl ID="ASPxTabControl3" runat="server">
            <dx:ASPxLabel ID="ASPxLabel16" runat="server" Text="Hours in which the scan folder is swept" />
        </dx:ASPxTabControl>
        <asp:HiddenField ID="OID" runat="server" />
        <dx:ASPxGridView ID="DataGridView" runat="server" />
        <dx:ASPxButton ID="SaveButton" runat="server" Text="Save" OnClientClick="EditStatusPanel.PerformCallback('save'); return false;" />
        <asp:Label ID="RestartLabel" runat="server" Text="Changes take effect when the ElleVia Attendant restarts." />
        <dx:ASPxCallbackPanel ID="EditStatusPanel" runat="server">
            <asp:Label ID="EditStatus" runat="server" />
        </dx:ASPxCallbackPanel>
    </form>
    <script>if (EditStatusPanel.cpClose == '1') DataGridView.PerformCallback('');</script>
</body>
</html>
