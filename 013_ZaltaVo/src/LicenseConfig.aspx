<%@ Page Inherits="ZaltaVo.LicenseConfig" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Licence</title></head>
<body>
    <form id="form1" runat="server">
        <h3><asp:Label ID="TitleLabel" runat="server" /></h3>
        <table>
            <tr><td>Licence key</td><td><asp:TextBox ID="LicenseKey" runat="server" Width="300" /></td></tr>
            <tr><td>Licence type</td><td><asp:Label ID="LicenseTypeLabel" runat="server" /></td></tr>
            <tr><td>Status</td><td><asp:Label ID="LicenseStatusLabel" runat="server" /></td></tr>
            <tr><td>Lines</td><td><asp:Label ID="LicenseLineLabel" runat="server" /></td></tr>
            <tr><td>Users</td><td><asp:Label ID="LicenseLimitLabel" runat="server" /></td></tr>
        </table>
        <asp:Button ID="SaveButton" runat="server" Text="Save" />
        <asp:Button ID="EvalButton" runat="server" />
        <p><asp:Label ID="Status" runat="server" /></p>
    </form>
</body>
</html>
