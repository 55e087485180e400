<%@ Page Inherits="ZaltaVo.FMInLog" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>ElleVia - Received Faxes</title></head>
<body>
    <form id="form1" runat="server">
        <dx:ASPxLabel ID="ASPxLabel1" runat="server" Text="Received Faxes" Font-Bold="true" />
        <dx:ASPxTabControl ID="MainTab" runat="server">
            <asp:Image ID="DelButton" runat="server" AlternateText="Delete" onclick="if (confirm(Embed.Get('DelPrompt'))) DataGridView.PerformCallback('del');" />
            <asp:Image ID="ConvButton" runat="server" AlternateText="Convert to PDF" onclick="if (confirm(Embed.Get('ConvertPDFPrompt'))) DataGridView.PerformCallback('convpdf');" />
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
                <dx:GridViewDataTextColumn Caption="File"><DataItemTemplate><%# ZaltaVo.UtilWeb.DocHtml(Eval("oid").ToString(), "rcv") %></DataItemTemplate></dx:GridViewDataTextColumn>
                <dx:GridViewDataTextColumn FieldName="logdate" Caption="Date" />
                <dx:GridViewDataTextColumn FieldName="remoteid" Caption="Remote ID" />
                <dx:GridViewDataTextColumn FieldName="totalpages" Caption="Pages" />
                <dx:GridViewDataTextColumn FieldName="duration" Caption="Duration" />
                <dx:GridViewDataTextColumn FieldName="line" Caption="Line" />
                <dx:GridViewDataTextColumn FieldName="recipients" Caption="Recipients" />
                <dx:GridViewDataTextColumn FieldName="status" Caption="Status" />
            </Columns>
        </dx:ASPxGridView>
        <dx:ASPxHiddenField ID="Embed" runat="server" />
    </form>
</body>
</html>
