<%@ Page Inherits="ZaltaVo.InLog" %>
<!DOCTYPE html>
<html>
<head><title>Incoming SMS</title></head>
<body>
    <form id="form1" runat="server">
        <h3>Incoming SMS</h3>
        <dx:ASPxHyperLink ID="HelpLink" runat="server" Text="Help" NavigateUrl="javascript:HelpPopup.Show()" />
        <dx:ASPxButtonEdit ID="ASPxButtonEdit1" runat="server" Visible="false" />
        <dx:ASPxButton ID="ExportCSVButton" runat="server" Text="Export CSV" />
        <dx:ASPxButton ID="ExportPDFButton" runat="server" Text="Export PDF" />
        <dx:ASPxCheckBox ID="CSVAllCheck" runat="server" Text="All rows" />
        <dx:ASPxGridView ID="DataGridView" runat="server" KeyFieldName="oid">
            <Columns>
                <dx:GridViewCommandColumn ShowSelectCheckbox="true" ShowDeleteButton="true" />
                <dx:GridViewDataTextColumn FieldName="MessageDate" Caption="Received" />
                <dx:GridViewDataTextColumn FieldName="IncomingNumber" Caption="From" />
                <dx:GridViewDataTextColumn FieldName="Message" />
                <dx:GridViewDataTextColumn FieldName="ModemLine" Caption="Modem" />
                <dx:GridViewDataTextColumn FieldName="Status" />
                <dx:GridViewDataTextColumn FieldName="FilterExpression" Caption="Filter" />
                <dx:GridViewDataTextColumn FieldName="RoutedAction" Caption="Routed to" />
            </Columns>
        </dx:ASPxGridView>
        <input type="button" value="Delete selected" onclick="DataGridView.PerformCallback('del')" />
        <asp:Label ID="Status" runat="server" />
        <dx:ASPxGridViewExporter ID="GridViewExporter" runat="server" GridViewID="DataGridView" FileName="IncomingSMS" />
        <dx:ASPxPopupControl ID="HelpPopup" runat="server" ClientInstanceName="HelpPopup" HeaderText="Help">SMS received by the modems.</dx:ASPxPopupControl>
    </form>
</body>
</html>
