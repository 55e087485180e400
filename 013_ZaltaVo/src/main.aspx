<%@ Page Inherits="ZaltaVo.MainPage" %>
<!DOCTYPE html>
<html>
<head><title>Fluid SMS Gateway 2.0</title></head>
<body>
    <form id="form1" runat="server">
        <dx:ASPxSplitter ID="ASPxSplitter1" runat="server">
            <dx:ASPxLabel ID="ASPxLabel1" runat="server" Text="Fluid SMS Gateway 2.0" Font-Bold="true" />
            <dx:ASPxNavBar ID="ASPxNavBar1" runat="server" />
            <dx:ASPxLabel ID="ASPxLabel3" runat="server" />
            <dx:ASPxLabel ID="ASPxLabel4" runat="server" />
        </dx:ASPxSplitter>
    </form>
</body>
</html>
