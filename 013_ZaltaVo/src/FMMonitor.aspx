<%@ Page Inherits="ZaltaVo.FMMonitor" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>ElleVia - Line Monitor</title></head>
<body>
    <form id="form1" runat="server">
        <dx:ASPxLabel ID="ASPxLabel1" runat="server" Text="Line Monitor" Font-Bold="true" />
        <dx:ASPxTimer ID="LiveTimer" runat="server" />
        <asp:Image ID="Image2" runat="server" AlternateText="Refresh" onclick="DataGridView.PerformCallback('reloop');" />
        <dx:ASPxGridView ID="DataGridView" runat="server" KeyFieldName="port">
            <Columns>
                <dx:GridViewDataTextColumn FieldName="line" Caption="Line" />
                <dx:GridViewDataTextColumn FieldName="port" Caption="Port" />
                <dx:GridViewDataTextColumn FieldName="status" Caption="Status" />
                <dx:GridViewDataTextColumn FieldName="percent" Caption="Percent" />
                <dx:GridViewDataTextColumn FieldName="pagesent" Caption="Page" />
                <dx:GridViewDataTextColumn FieldName="speed" Caption="Speed" />
                <dx:GridViewDataTextColumn FieldName="faxno" Caption="Fax Number" />
                <dx:GridViewDataTextColumn FieldName="remoteid" Caption="Remote ID" />
            </Columns>
        </dx:ASPxGridView>
        <dx:ASPxCallbackPanel ID="StatusPanel" runat="server">
            <asp:Label ID="Status" runat="server" />
        </dx:ASPxCallbackPanel>
    </form>
    <script>
        // Each poll ('') redraws the grid until the code-behind sends cpClose "1" (its TimeLimit is over); Refresh starts again.
        if (DataGridView.cpClose != '1') setTimeout(function () { DataGridView.PerformCallback(''); }, 2000);
    </script>
</body>
</html>
