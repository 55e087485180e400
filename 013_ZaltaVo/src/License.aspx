<%@ Page Inherits="ZaltaVo.License" %>
<!DOCTYPE html>
<html>
<head><title>ElleVia - Licence</title></head>
<body>
    <form id="form1" runat="server">
        <dx:ASPxLabel ID="ASPxLabel5" runat="server" Text="Licence" Font-Bold="true" />
        <asp:HiddenField ID="OID" runat="server" />
        <table id="LicenseEntryTable" runat="server">
            <tr>
                <td><dx:ASPxLabel ID="ASPxLabel2" runat="server" Text="Licence key" /></td>
                <td><dx:ASPxTextBox ID="LicenseKey" runat="server" Width="300" /></td>
            </tr>
        </table>
        <dx:ASPxCallbackPanel ID="LicensePanel" runat="server">
            <table>
                <tr><td><dx:ASPxLabel ID="ASPxLabel3" runat="server" Text="Status" /></td><td><dx:ASPxLabel ID="LicenseStatusLabel" runat="server" /></td></tr>
                <tr><td><dx:ASPxLabel ID="ASPxLabel6" runat="server" Text="Maximum users" /></td><td><dx:ASPxLabel ID="MaxUserLabel" runat="server" /></td></tr>
                <tr><td><dx:ASPxLabel ID="ASPxLabel7" runat="server" Text="Users" /></td><td><dx:ASPxLabel ID="UserCountLabel" runat="server" /></td></tr>
                <tr><td><dx:ASPxLabel ID="ASPxLabel1" runat="server" Text="Maximum lines" /></td><td><dx:ASPxLabel ID="MaxLineLabel" runat="server" /></td></tr>
            </table>
        </dx:ASPxCallbackPanel>
        <dx:ASPxButton ID="SaveButton" runat="server" Text="Save" OnClientClick="StatusPanel.PerformCallback('save'); return false;" />
        <dx:ASPxButton ID="TrialButton" runat="server" Text="Start 30-day trial" Visible="false" OnClientClick="StatusPanel.PerformCallback('trial'); return false;" />
        <dx:ASPxCallbackPanel ID="StatusPanel" runat="server">
            <asp:Label ID="Status" runat="server" />
        </dx:ASPxCallbackPanel>
    </form>
</body>
</html>
