<%@ Page Inherits="ZaltaVo.Top" %>
<!DOCTYPE html>
<html>
<head><title>ElleVia</title></head>
<body>
    <form id="form1" runat="server">
        <asp:Label ID="NameLabel" runat="server" Text="ElleVia" Font-Bold="true" />
        <a href="Out.aspx" target="_top" style="float:right">Log out</a>
    </form>
</body>
</html>
