<%@ Page Inherits="ZaltaVo.Services" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>ElleVia - Services</title></head>
<body>
    <form id="form1" runat="server">
        <dx:ASPxLabel ID="ASPxLabel5" runat="server" Text="Services" Font-Bold="true" />
        <dx:ASPxTimer ID="LiveTimer" runat="server" />
        <asp:Image ID="Image2" runat="server" AlternateText="Start" onclick="DataGridView.PerformCallback('startsvc');" />
        <asp:Image ID="Image1" runat="server" AlternateText="Stop" onclick="DataGridView.PerformCallback('stopsvc');" />
        <asp:Image ID="Image3" runat="server" AlternateText="Restart" onclick="DataGridView.PerformCallback('stopstartsvc');" />
        <asp:Image ID="Image4" runat="server" AlternateText="Refresh" onclick="DataGridView.PerformCallback('reloop');" />
        <dx:ASPxGridView ID="DataGridView" runat="server" KeyFieldName="oid">
            <Columns>
                <dx:GridViewCommandColumn ShowSelectCheckbox="true" />
                <dx:GridViewDataTextColumn FieldName="displayname" Caption="Service" />
                <dx:GridViewDataTextColumn FieldName="status" Caption="Status" />
                <dx:GridViewDataTextColumn FieldName="startname" Caption="Log On As" />
                <dx:GridViewDataTextColumn Caption="Log On"><DataItemTemplate><a href="javascript:EditPopup.Show(); EditPanel.PerformCallback('<%# Eval("oid") %>')">Change</a></DataItemTemplate></dx:GridViewDataTextColumn>
            </Columns>
        </dx:ASPxGridView>
        <dx:ASPxCallbackPanel ID="StatusPanel" runat="server">
            <asp:Label ID="Status" runat="server" />
        </dx:ASPxCallbackPanel>
        <dx:ASPxPopupControl ID="EditPopup" runat="server" HeaderText="Log On">
            <dx:PopupControlContentControl ID="PopupControlContentControl1" runat="server">
                <dx:ASPxCallbackPanel ID="EditPanel" runat="server">
                    <table>
                        <tr><td><dx:ASPxLabel ID="DisplayNameLabel" runat="server" Text="Service" /></td><td><dx:ASPxLabel ID="DisplayName" runat="server" /></td></tr>
                        <tr><td><dx:ASPxLabel ID="LogonLabel" runat="server" Text="Log on as" /></td>
                            <td><dx:ASPxRadioButton ID="RadioLocalSystem" runat="server" GroupName="Logon" Checked="true" /> <dx:ASPxLabel ID="ASPxLabel3" runat="server" Text="Local System account" /></td></tr>
                        <tr><td></td><td><dx:ASPxRadioButton ID="RadioAccount" runat="server" GroupName="Logon" /> <dx:ASPxLabel ID="ASPxLabel2" runat="server" Text="This account" />
                            <dx:ASPxTextBox ID="AccountName" runat="server" /></td></tr>
                        <tr><td><dx:ASPxLabel ID="ASPxLabel1" runat="server" Text="Password" /></td><td><dx:ASPxTextBox ID="AccountPassword" runat="server" Password="true" /></td></tr>
                    </table>
                    <dx:ASPxButton ID="SaveButton" runat="server" Text="Save" OnClientClick="EditStatusPanel.PerformCallback('save'); return false;" />
                    <dx:ASPxButton ID="ASPxButton1" runat="server" Text="Cancel" OnClientClick="EditPopup.Hide(); EditStatusPanel.PerformCallback('clear'); return false;" />
                    <dx:ASPxLabel ID="SaveLogonTextLabel" runat="server" Text="The new logon takes effect when the service restarts." />
                </dx:ASPxCallbackPanel>
                <dx:ASPxCallbackPanel ID="EditStatusPanel" runat="server">
                    <asp:Label ID="EditStatus" runat="server" />
                </dx:ASPxCallbackPanel>
                <asp:HiddenField ID="OID" runat="server" />
            </dx:PopupControlContentControl>
        </dx:ASPxPopupControl>
    </form>
    <script>
        // The code-behind's refresh loop: each poll ('') redraws the grid until it sends cpClose "1" (two minutes after
        // the page's window or the last action began). A poll waits while the logon popup is open; Save closes it.
        function poll() { if (document.getElementById('EditPopup').style.display == 'none') DataGridView.PerformCallback(''); else setTimeout(poll, 2000); }
        if (EditStatusPanel.cpClose == '1') { EditPopup.Hide(); DataGridView.PerformCallback(''); }
        else if (DataGridView.cpClose != '1') setTimeout(poll, 2000);
    </script>
</body>
</html>
