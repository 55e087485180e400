<%@ Page Inherits="ZaltaVo.FaxDevices" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>ElleVia - Fax Devices</title></head>
<body>
    <form id="form1" runat="server">
        <dx:ASPxLabel ID="ASPxLabel1" runat="server" Text="Fax Devices" Font-Bold="true" />
        <dx:ASPxTimer ID="LiveTimer" runat="server" />
        <asp:Image ID="Image3" runat="server" AlternateText="Auto-detect" onclick="if (confirm(Embed.Get('AutoDetectFaxDevicesPrompt'))) DetectStatusPanel.PerformCallback('detect');" />
        <a href="javascript:if (confirm('Delete the selected fax devices?')) DataGridView.PerformCallback('del');">Delete</a>
        <dx:ASPxGridView ID="DataGridView" runat="server" KeyFieldName="oid">
            <Columns>
                <dx:GridViewCommandColumn ShowSelectCheckbox="true" />
                <dx:GridViewDataTextColumn FieldName="line" Caption="Line" />
                <dx:GridViewDataTextColumn FieldName="port" Caption="Port" />
                <dx:GridViewDataCheckColumn FieldName="send" Caption="Send" />
                <dx:GridViewDataCheckColumn FieldName="receive" Caption="Receive" />
                <dx:GridViewDataCheckColumn FieldName="class1" Caption="Class 1" />
                <dx:GridViewDataCheckColumn FieldName="class10" Caption="Class 1.0" />
                <dx:GridViewDataCheckColumn FieldName="class2" Caption="Class 2" />
                <dx:GridViewDataCheckColumn FieldName="class20" Caption="Class 2.0" />
                <dx:GridViewDataCheckColumn FieldName="class21" Caption="Class 2.1" />
                <dx:GridViewDataTextColumn FieldName="init" Caption="Init String" />
                <dx:GridViewDataTextColumn Caption="Edit"><DataItemTemplate><a href="javascript:EditPopup.Show(); EditPanel.PerformCallback('<%# Eval("oid") %>')">Edit</a></DataItemTemplate></dx:GridViewDataTextColumn>
            </Columns>
        </dx:ASPxGridView>
        <asp:Label ID="RestartLabel" runat="server" Text="Changes take effect when the fax service restarts." />
        <dx:ASPxCallbackPanel ID="DetectStatusPanel" runat="server">
            <asp:Label ID="DetectStatus" runat="server" EnableViewState="false" />
        </dx:ASPxCallbackPanel>
        <dx:ASPxPopupControl ID="EditPopup" runat="server" HeaderText="Fax Device">
            <dx:PopupControlContentControl ID="PopupControlContentControl1" runat="server">
                <dx:ASPxCallbackPanel ID="EditPanel" runat="server">
                    <dx:ASPxPageControl ID="ASPxPageControl1" runat="server">
                        <table>
                            <tr><td><dx:ASPxLabel ID="PortLabel" runat="server" Text="Port" /></td><td><dx:ASPxLabel ID="Port" runat="server" /></td></tr>
                            <tr><td><dx:ASPxLabel ID="ClassLabel" runat="server" Text="Class" /></td>
                                <td><dx:ASPxCheckBox ID="Class1" runat="server" Text="1" /> <dx:ASPxCheckBox ID="Class10" runat="server" Text="1.0" /> <dx:ASPxCheckBox ID="Class2" runat="server" Text="2" />
                                    <dx:ASPxCheckBox ID="Class20" runat="server" Text="2.0" /> <dx:ASPxCheckBox ID="Class21" runat="server" Text="2.1" /></td></tr>
                            <tr><td><dx:ASPxLabel ID="InitLabel" runat="server" Text="Init string" /></td><td><dx:ASPxTextBox ID="InitStr" runat="server" /></td></tr>
                            <tr><td><dx:ASPxLabel ID="ModeLabel" runat="server" Text="Mode" /></td>
                                <td><dx:ASPxCheckBox ID="Send" runat="server" Text="Send" /> <dx:ASPxCheckBox ID="Receive" runat="server" Text="Receive" /></td></tr>
                            <tr><td><dx:ASPxCheckBox ID="BackupSend" runat="server" Text="Back up sent faxes to" /></td><td><dx:ASPxTextBox ID="BackupSendPath" runat="server" /></td></tr>
                            <tr><td><dx:ASPxCheckBox ID="PrintSend" runat="server" Text="Print sent faxes on" /></td><td><dx:ASPxComboBox ID="PrintSendPrinterList" runat="server" /></td></tr>
                            <tr><td><dx:ASPxCheckBox ID="BackupReceive" runat="server" Text="Back up received faxes to" /></td><td><dx:ASPxTextBox ID="BackupReceivePath" runat="server" /></td></tr>
                            <tr><td><dx:ASPxCheckBox ID="PrintReceive" runat="server" Text="Print received faxes on" /></td><td><dx:ASPxComboBox ID="PrintReceivePrinterList" runat="server" /></td></tr>
                        </table>
                    </dx:ASPxPageControl>
                    <dx:ASPxButton ID="SaveButton" runat="server" Text="Save" OnClientClick="EditStatusPanel.PerformCallback('save'); return false;" />
                    <dx:ASPxButton ID="CancelButton" runat="server" Text="Cancel" OnClientClick="EditPopup.Hide(); return false;" />
                </dx:ASPxCallbackPanel>
                <dx:ASPxCallbackPanel ID="EditStatusPanel" runat="server">
                    <asp:Label ID="EditStatus" runat="server" EnableViewState="false" />
                </dx:ASPxCallbackPanel>
                <asp:HiddenField ID="PortNo" runat="server" />
            </dx:PopupControlContentControl>
        </dx:ASPxPopupControl>
        <dx:ASPxHiddenField ID="Embed" runat="server" />
    </form>
    <script>
        if (EditStatusPanel.cpClose == '1' || DetectStatusPanel.cpClose == '1') { EditPopup.Hide(); DataGridView.PerformCallback(''); }
        else if (DetectStatusPanel.cpClose == '0') setTimeout(function () { DetectStatusPanel.PerformCallback(''); }, 1000);
    </script>
</body>
</html>
