<%@ Page Inherits="ZaltaVo.Dashboard" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>ElleVia - Dashboard</title></head>
<body>
    <form id="form1" runat="server">
        <dx:ASPxRoundPanel ID="MainPanel" runat="server">
            <dx:ASPxLabel ID="ASPxLabel1" runat="server" Text="Dashboard" Font-Bold="true" />
            <dx:ASPxTimer ID="LiveTimer" runat="server" />
            <table>
                <tr><td><dx:ASPxLabel ID="ASPxLabel2" runat="server" Text="Faxes received today" /></td><td><dx:ASPxGaugeControl ID="RcvGauge" runat="server" /></td></tr>
                <tr><td><dx:ASPxLabel ID="ASPxLabel5" runat="server" Text="Faxes sent today" /></td><td><dx:ASPxGaugeControl ID="SentGauge" runat="server" /></td></tr>
            </table>
            <dx:ASPxCallbackPanel ID="StatusPanel" runat="server">
                <table>
                    <tr><td><dx:ASPxLabel ID="ASPxLabel3" runat="server" Text="ElleVia" /></td>
                        <td><dx:ASPxGaugeControl ID="FFGauge" runat="server" /></td>
                        <td><dx:ASPxLabel ID="FFStatus" runat="server" /></td>
                        <td id="FFStart" runat="server"><asp:Image ID="img1" runat="server" AlternateText="Start" onclick="StatusPanel.PerformCallback('startff');" /></td>
                        <td id="FFStop" runat="server"><asp:Image ID="img2" runat="server" AlternateText="Stop" onclick="StatusPanel.PerformCallback('stopff');" /></td>
                        <td id="FFReStart" runat="server"><asp:Image ID="img3" runat="server" AlternateText="Restart" onclick="StatusPanel.PerformCallback('restartff');" /></td></tr>
                    <tr><td><dx:ASPxLabel ID="ASPxLabel4" runat="server" Text="ElleVia Attendant" /></td>
                        <td><dx:ASPxGaugeControl ID="FFAttGauge" runat="server" /></td>
                        <td><dx:ASPxLabel ID="FFAttStatus" runat="server" /></td>
                        <td id="FFAttStart" runat="server"><asp:Image ID="img4" runat="server" AlternateText="Start" onclick="StatusPanel.PerformCallback('startffatt');" /></td>
                        <td id="FFAttStop" runat="server"><asp:Image ID="img5" runat="server" AlternateText="Stop" onclick="StatusPanel.PerformCallback('stopffatt');" /></td>
                        <td id="FFAttRestart" runat="server"><asp:Image ID="img6" runat="server" AlternateText="Restart" onclick="StatusPanel.PerformCallback('restartffatt');" /></td></tr>
                </table>
                <dx:ASPxLabel ID="FFActionStatus" runat="server" />
            </dx:ASPxCallbackPanel>
            <a href="javascript:StatusPanel.PerformCallback('')">Refresh</a>
        </dx:ASPxRoundPanel>
    </form>
    <script>
        // After Start, Stop or Restart (cpClose "0") each poll ('') redraws, until the code-behind sends cpClose "1".
        if (StatusPanel.cpClose != '1') setTimeout(function () { StatusPanel.PerformCallback(''); }, 2000);
    </script>
</body>
</html>
