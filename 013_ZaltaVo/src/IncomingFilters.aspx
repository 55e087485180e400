<%@ Page Inherits="ZaltaVo.IncomingFilters" %>
<!DOCTYPE html>
<html>
<head><title>Incoming Filters</title></head>
<body>
    <form id="form1" runat="server">
        <h3>Incoming Filters</h3>
        <dx:ASPxHyperLink ID="HelpLink" runat="server" Text="Help" NavigateUrl="javascript:HelpPopup.Show()" />
        <dx:ASPxButtonEdit ID="ASPxButtonEdit1" runat="server" Visible="false" />
        <dx:ASPxGridView ID="DataGridView" runat="server" KeyFieldName="oid">
            <Columns>
                <dx:GridViewCommandColumn ShowSelectCheckbox="true" ShowNewButton="true" ShowEditButton="true" />
                <dx:GridViewDataTextColumn FieldName="FilterPriority" Caption="Priority" />
                <dx:GridViewDataTextColumn FieldName="Name" />
                <dx:GridViewDataTextColumn FieldName="Description" />
                <dx:GridViewDataTextColumn FieldName="Filter" />
                <dx:GridViewDataTextColumn FieldName="TransmissionOid" Caption="Transmission options" />
                <dx:GridViewDataTextColumn FieldName="userid" Caption="Sent as user" />
            </Columns>
            <Templates>
                <EditForm>
                    <dx:ASPxPanel ID="MainPanel" runat="server">
                        Name <dx:ASPxTextBox ID="nameEdit" runat="server" />
                        Description <dx:ASPxTextBox ID="descEdit" runat="server" /><br />
                        Filter (condition on IncomingNumber, Message, ModemLine) <dx:ASPxFilterControl ID="ASPxFilterControl1" runat="server" Width="400" /><br />
                        Transmission options <dx:ASPxListBox ID="TransLBox" runat="server" SelectionMode="Multiple" />
                        Sent as user <dx:ASPxComboBox ID="UserCombo" runat="server" OnInit="UserCombo_Init" />
                    </dx:ASPxPanel>
                </EditForm>
            </Templates>
        </dx:ASPxGridView>
        <input type="button" value="Delete selected" onclick="DataGridView.PerformCallback('del')" />
        <input type="button" value="Up" onclick="DataGridView.PerformCallback('up')" />
        <input type="button" value="Down" onclick="DataGridView.PerformCallback('down')" />
        <asp:Label ID="Status" runat="server" />
        <dx:ASPxPopupControl ID="HelpPopup" runat="server" ClientInstanceName="HelpPopup" HeaderText="Help">A received SMS goes to the transmission options of the first filter, by priority, whose condition it meets.</dx:ASPxPopupControl>
    </form>
</body>
</html>
