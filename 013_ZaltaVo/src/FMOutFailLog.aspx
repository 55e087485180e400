<%@ Page Inherits="ZaltaVo.FMOutFailLog" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>ElleVia - Failed Faxes</title></head>
<body>
    <form id="form1" runat="server">
        <dx:ASPxLabel ID="ASPxLabel1" runat="server" Text="Failed Faxes" Font-Bold="true" />
        <dx:ASPxTabControl ID="MainTab" runat="server">
            <asp:Image ID="DelButton" runat="server" AlternateText="Delete" onclick="if (confirm(Embed.Get('DelPrompt'))) DataGridView.PerformCallback('del');" />
            <asp:Image ID="ConvButton" runat="server" AlternateText="Convert to PDF" onclick="if (confirm(Embed.Get('ConvertPDFPrompt'))) DataGridView.PerformCallback('convpdf');" />
            <asp:Image ID="Image3" runat="server" AlternateText="Resend" onclick="EditPopup.Show();" />
            <asp:ImageButton ID="ExportButton" runat="server" AlternateText="Export to CSV" />
            <dx:ASPxGridViewExporter ID="DataGridViewExporter" runat="server" GridViewID="DataGridView" />
        </dx:ASPxTabControl>
        <dx:ASPxLabel ID="ASPxLabel2" runat="server" Text="From" />
        <dx:ASPxDateEdit ID="DateFrom" runat="server" onchange="DataGridView.PerformCallback('');" />
        <dx:ASPxLabel ID="ASPxLabel3" runat="server" Text="To" />
        <dx:ASPxDateEdit ID="DateTo" runat="server" onchange="DataGridView.PerformCallback('');" />
        <dx:ASPxGridView ID="DataGridView" runat="server" KeyFieldName="oid">
            <Columns>
                <dx:GridViewCommandColumn ShowSelectCheckbox="true" />
                <dx:GridViewDataTextColumn Caption="File"><DataItemTemplate><%# ZaltaVo.UtilWeb.DocHtml(Eval("oid").ToString(), "send") %></DataItemTemplate></dx:GridViewDataTextColumn>
                <dx:GridViewDataTextColumn FieldName="logdate" Caption="Date" />
                <dx:GridViewDataTextColumn FieldName="faxnumber" Caption="Fax Number" />
                <dx:GridViewDataTextColumn FieldName="recipientname" Caption="Recipient" />
                <dx:GridViewDataTextColumn FieldName="senderemail" Caption="Sender" />
                <dx:GridViewDataTextColumn FieldName="subject" Caption="Subject" />
                <dx:GridViewDataTextColumn FieldName="totalpages" Caption="Pages" />
                <dx:GridViewDataTextColumn FieldName="pagessent" Caption="Pages Sent" />
                <dx:GridViewDataTextColumn FieldName="duration" Caption="Duration" />
                <dx:GridViewDataTextColumn FieldName="line" Caption="Line" />
                <dx:GridViewDataTextColumn FieldName="retries" Caption="Retries" />
                <dx:GridViewDataTextColumn FieldName="info" Caption="Info" />
            </Columns>
        </dx:ASPxGridView>
        <dx:ASPxPopupControl ID="EditPopup" runat="server" HeaderText="Resend the selected faxes">
            <dx:ASPxCallbackPanel ID="EditPanel" runat="server">
                <dx:ASPxLabel ID="ASPxLabel4" runat="server" Text="Fax numbers" />
                <dx:ASPxTextBox ID="Nos" runat="server" Width="300" />
                <dx:ASPxLabel ID="ASPxLabel9" runat="server" Text="(separate with ;)" />
                <dx:ASPxButton ID="SaveButton" runat="server" Text="Send" OnClientClick="EditStatusPanel.PerformCallback('save'); return false;" />
                <dx:ASPxButton ID="CancelButton" runat="server" Text="Cancel" OnClientClick="EditPopup.Hide(); return false;" />
            </dx:ASPxCallbackPanel>
        </dx:ASPxPopupControl>
        <dx:ASPxCallbackPanel ID="EditStatusPanel" runat="server">
            <asp:Label ID="EditStatus" runat="server" />
        </dx:ASPxCallbackPanel>
        <asp:HiddenField ID="OID" runat="server" />
        <dx:ASPxHiddenField ID="Embed" runat="server" />
    </form>
    <script>if (EditStatusPanel.cpClose == '1') { EditPopup.Hide(); DataGridView.PerformCallback(''); }</script>
</body>
</html>
