<%@ Page Inherits="ZaltaVo.FMReceiveOptions" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>ElleVia - Receive Options</title></head>
<body>
    <form id="form1" runat="server">
        <dx:ASPxLabel ID="ASPxLabel5" runat="server" Text="Receive Options" Font-Bold="true" />
        <dx:ASPxTabControl ID="MainTab" runat="server">
            <dx:ASPxLabel ID="ASPxLabel6" runat="server" Text="Received faxes" />
            <asp:HiddenField ID="OID" runat="server" />
            <table>
                <tr><td><dx:ASPxLabel ID="ASPxLabel8" runat="server" Text="File type" /></td>
                    <td><dx:ASPxComboBox ID="RcvOkFileType" runat="server">
                        <Items><dx:ListEditItem Text="TIFF" Value="0" /><dx:ListEditItem Text="TIFF (G4)" Value="1" /><dx:ListEditItem Text="PDF" Value="2" /></Items>
                    </dx:ASPxComboBox></td></tr>
                <tr><td><dx:ASPxLabel ID="ASPxLabel18" runat="server" Text="File name" /></td><td><dx:ASPxTextBox ID="RcvOkFileName" runat="server" Width="300" /></td></tr>
                <tr><td></td><td><dx:ASPxLabel ID="ASPxLabel10" runat="server" Text="Codes: {id} the fax id, {yyyyMMdd_HHmmss} or any other date format" /></td></tr>
                <tr><td><dx:ASPxLabel ID="ASPxLabel26" runat="server" Text="Notice" /></td>
                    <td><dx:ASPxLabel ID="ASPxLabel12" runat="server" Text="E-mail the routed users:" />
                        <dx:ASPxComboBox ID="NoticeReceived" runat="server">
                            <Items><dx:ListEditItem Text="No" Value="0" /><dx:ListEditItem Text="Yes" Value="1" /><dx:ListEditItem Text="Yes, with the fax attached" Value="2" /></Items>
                        </dx:ASPxComboBox></td></tr>
                <tr><td><dx:ASPxCheckBox ID="RcvOkDel" runat="server" Text="Delete after" /></td>
                    <td><dx:ASPxTextBox ID="RcvOkDelDay" runat="server" Width="40" /> <dx:ASPxLabel ID="ASPxLabel3" runat="server" Text="days" />
                        <dx:ASPxTextBox ID="RcvOkDelHour" runat="server" Width="40" /> <dx:ASPxLabel ID="ASPxLabel1" runat="server" Text="hours" />
                        <dx:ASPxTextBox ID="RcvOkDelMin" runat="server" Width="40" /> <dx:ASPxLabel ID="ASPxLabel2" runat="server" Text="minutes" /></td></tr>
            </table>
        </dx:ASPxTabControl>
        <dx:ASPxButton ID="SaveButton" runat="server" Text="Save" OnClientClick="StatusPanel.PerformCallback('save'); return false;" />
        <asp:Label ID="RestartLabel" runat="server" Text="Changes take effect when the fax service restarts." />
        <dx:ASPxCallbackPanel ID="StatusPanel" runat="server">
            <asp:Label ID="Status" runat="server" EnableViewState="false" />
        </dx:ASPxCallbackPanel>
    </form>
</body>
</html>
