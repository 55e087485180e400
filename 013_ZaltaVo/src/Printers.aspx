<%@ Page Inherits="ZaltaVo.Printers" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>ElleVia - Printers</title></head>
<body>
    <form id="form1" runat="server">
        <dx:ASPxLabel ID="ASPxLabel1" runat="server" Text="Printers" Font-Bold="true" />
        <asp:Image ID="Image1" runat="server" AlternateText="Import" onclick="ImportPopup.Show(); ImportGridView.PerformCallback('');" />
        <asp:Image ID="Image2" runat="server" AlternateText="Delete" onclick="if (confirm(Embed.Get('DelPrompt'))) DataGridView.PerformCallback('del');" />
        <dx:ASPxGridView ID="DataGridView" runat="server" KeyFieldName="oid">
            <Columns>
                <dx:GridViewCommandColumn ShowSelectCheckbox="true" />
                <dx:GridViewDataTextColumn FieldName="printername" Caption="Printer" />
            </Columns>
        </dx:ASPxGridView>
        <dx:ASPxPopupControl ID="ImportPopup" runat="server" HeaderText="Installed Printers">
            <dx:ASPxGridView ID="ImportGridView" runat="server" KeyFieldName="printername">
                <Columns>
                    <dx:GridViewCommandColumn ShowSelectCheckbox="true" />
                    <dx:GridViewDataTextColumn FieldName="printername" Caption="Printer" />
                </Columns>
            </dx:ASPxGridView>
            <dx:ASPxButton ID="ImportButton" runat="server" Text="Import" OnClientClick="ImportStatusPanel.PerformCallback('import'); return false;" />
            <dx:ASPxButton ID="ImportCancelButton" runat="server" Text="Cancel" OnClientClick="ImportPopup.Hide(); return false;" />
            <dx:ASPxCallbackPanel ID="ImportStatusPanel" runat="server">
                <asp:Label ID="ImportStatus" runat="server" EnableViewState="false" />
            </dx:ASPxCallbackPanel>
        </dx:ASPxPopupControl>
        <dx:ASPxHiddenField ID="Embed" runat="server" />
    </form>
    <script>if (ImportStatusPanel.cpClose == '1') { ImportPopup.Hide(); DataGridView.PerformCallback(''); }</script>
</body>
</html>
