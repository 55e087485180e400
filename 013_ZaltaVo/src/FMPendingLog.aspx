<%@ Page Inherits="ZaltaVo.FMPendingLog" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>ElleVia - Pending Faxes</title></head>
<body>
    <form id="form1" runat="server">
        <dx:ASPxLabel ID="ASPxLabel1" runat="server" Text="Pending Faxes" Font-Bold="true" />
        <dx:ASPxTimer ID="LiveTimer" runat="server" />
        <dx:ASPxTabControl ID="MainTab" runat="server">
            <asp:Image ID="Image1" runat="server" AlternateText="Cancel faxes" onclick="if (confirm(Embed.Get('CancelFaxPrompt'))) DataGridView.PerformCallback('del');" />
            <asp:Image ID="Image2" runat="server" AlternateText="Refresh" onclick="DataGridView.PerformCallback('reloop');" />
        </dx:ASPxTabControl>
        <dx:ASPxLabel ID="ASPxLabel2" runat="server" Text="From" />
        <dx:ASPxDateEdit ID="DateFrom" runat="server" onchange="DataGridView.PerformCallback('');" />
        <dx:ASPxLabel ID="ASPxLabel3" runat="server" Text="To" />
        <dx:ASPxDateEdit ID="DateTo" runat="server" onchange="DataGridView.PerformCallback('');" />
        <dx:ASPxGridView ID="DataGridView" runat="server" KeyFieldName="FaxId">
            <Columns>
                <dx:GridViewCommandColumn ShowSelectCheckbox="true" />
                <dx:GridViewDataTextColumn FieldName="FaxId" Caption="Fax ID" />
                <dx:GridViewDataTextColumn FieldName="SendDateTime" Caption="Send Time" />
                <dx:GridViewDataTextColumn FieldName="FaxNumber" Caption="Fax Number" />
                <dx:GridViewDataTextColumn FieldName="Name" Caption="Name" />
                <dx:GridViewDataTextColumn FieldName="Company" Caption="Company" />
                <dx:GridViewDataTextColumn FieldName="Subject" Caption="Subject" />
                <dx:GridViewDataTextColumn FieldName="Status" Caption="Status" />
                <dx:GridViewDataTextColumn FieldName="Pages" Caption="Pages" />
                <dx:GridViewDataTextColumn FieldName="Retries" Caption="Retries" />
                <dx:GridViewDataTextColumn FieldName="Port" Caption="Port" />
            </Columns>
        </dx:ASPxGridView>
        <dx:ASPxHiddenField ID="Embed" runat="server" />
    </form>
    <script>
        // Each poll ('') redraws the grid until the code-behind sends cpClose "1" (its TimeLimit is over); Refresh starts again.
        if (DataGridView.cpClose != '1') setTimeout(function () { DataGridView.PerformCallback(''); }, 2000);
    </script>
</body>
</html>
