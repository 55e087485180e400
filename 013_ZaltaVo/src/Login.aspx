<%@ Page Inherits="ZaltaVo.Login" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>ElleVia - Login</title>
    <script type="text/javascript">if (top != self) top.location.href = self.location.href;</script>
</head>
<body>
    <form id="form1" runat="server">
        <h3>ElleVia</h3>
        <table>
            <tr><td>User ID</td><td><asp:TextBox ID="UserID" runat="server" /></td></tr>
            <tr><td>Password</td><td><asp:TextBox ID="Password" runat="server" TextMode="Password" /></td></tr>
            <tr><td></td><td><asp:CheckBox ID="SmsGateway" runat="server" Text="Fluid SMS Gateway" /></td></tr>
            <tr><td></td><td><asp:Button ID="LoginButton" runat="server" Text="Log in" /></td></tr>
        </table>
        <asp:Label ID="Status" runat="server" />
    </form>
</body>
</html>
