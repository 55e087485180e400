<%@ Page Inherits="ZaltaVo.LicensedUsers" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>ElleVia - Licensed Users</title></head>
<body>
    <form id="form1" runat="server">
        <dx:ASPxLabel ID="ASPxLabel1" runat="server" Text="Licensed Users" Font-Bold="true" />
        <dx:ASPxPageControl ID="MainPageControl" runat="server" />
        <asp:Label ID="Status" runat="server" />
    </form>
</body>
</html>
