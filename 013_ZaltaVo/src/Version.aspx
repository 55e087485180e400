<%@ Page Inherits="ZaltaVo.Version" %>
<!DOCTYPE html>
<html>
<head><title>ElleVia - Version</title></head>
<body>
    <form id="form1" runat="server">
        <dx:ASPxLabel ID="ASPxLabel5" runat="server" Text="About" Font-Bold="true" />
        <dx:ASPxRoundPanel ID="ASPxRoundPanel1" runat="server">
            <table>
                <tr><td><dx:ASPxLabel ID="ASPxLabel2" runat="server" Text="Product" /></td><td><dx:ASPxLabel ID="ProductNameLabel" runat="server" /></td></tr>
                <tr><td><dx:ASPxLabel ID="ASPxLabel1" runat="server" Text="Company" /></td><td><dx:ASPxLabel ID="CompanyNameLabel" runat="server" /></td></tr>
                <tr><td><dx:ASPxLabel ID="ASPxLabel3" runat="server" Text="Web site" /></td><td><dx:ASPxLabel ID="CompanyURLLabel" runat="server" /></td></tr>
                <tr><td><dx:ASPxLabel ID="ASPxLabel4" runat="server" Text="Version" /></td><td><dx:ASPxLabel ID="ProductVersionLabel" runat="server" /></td></tr>
                <tr><td><dx:ASPxLabel ID="ASPxLabel6" runat="server" Text="Build" /></td><td><dx:ASPxLabel ID="ProductBuildLabel" runat="server" /></td></tr>
            </table>
        </dx:ASPxRoundPanel>
        <asp:Label ID="Status" runat="server" />
    </form>
</body>
</html>
