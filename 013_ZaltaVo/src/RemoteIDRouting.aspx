<%@ Page Inherits="ZaltaVo.RemoteIDRouting" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>ElleVia - Remote ID Routing</title></head>
<body>
    <form id="form1" runat="server">
        <dx:ASPxLabel ID="ASPxLabel1" runat="server" Text="Remote ID Routing" Font-Bold="true" />
        <dx:ASPxTabControl ID="ASPxTabControl1" runat="server">
            <asp:Image ID="Image1" runat="server" AlternateText="New" onclick="EditPopup.Show(); EditPanel.PerformCallback('');" />
            <asp:Image ID="Image2" runat="server" AlternateText="Delete" onclick="if (confirm(Embed.Get('DelPrompt'))) DataGridView.PerformCallback('del');" />
        </dx:ASPxTabControl>
        <dx:ASPxGridView ID="DataGridView" runat="server" KeyFieldName="remoteid">
            <Columns>
                <dx:GridViewCommandColumn ShowSelectCheckbox="true" />
                <dx:GridViewDataTextColumn FieldName="remoteid" Caption="Remote ID" />
                <dx:GridViewDataTextColumn FieldName="users" Caption="Users" />
                <dx:GridViewDataTextColumn Caption="Edit"><DataItemTemplate><a href="javascript:EditPopup.Show(); EditPanel.PerformCallback(<%# HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(Convert.ToString(Eval("remoteid")), true)) %>)">Edit</a></DataItemTemplate></dx:GridViewDataTextColumn>
            </Columns>
        </dx:ASPxGridView>
        <dx:ASPxPopupControl ID="EditPopup" runat="server" HeaderText="Remote ID Routing">
            <dx:PopupControlContentControl ID="PopupControlContentControl1" runat="server">
                <dx:ASPxCallbackPanel ID="EditPanel" runat="server">
                    <asp:Label ID="RemoteIDLabel" runat="server" Text="Remote ID" />
                    <dx:ASPxTextBox ID="RemoteID" runat="server" />
                    <dx:ASPxGridView ID="SelectGridView" runat="server" KeyFieldName="oid">
                        <Columns>
                            <dx:GridViewCommandColumn ShowSelectCheckbox="true" />
                            <dx:GridViewDataTextColumn FieldName="username" Caption="User" />
                            <dx:GridViewDataTextColumn FieldName="email" Caption="E-mail" />
                        </Columns>
                    </dx:ASPxGridView>
                    <dx:ASPxButton ID="SaveButton" runat="server" Text="Save" OnClientClick="EditStatusPanel.PerformCallback('save'); return false;" />
                    <dx:ASPxButton ID="CancelButton" runat="server" Text="Cancel" OnClientClick="EditPopup.Hide(); return false;" />
                </dx:ASPxCallbackPanel>
                <dx:ASPxCallbackPanel ID="EditStatusPanel" runat="server">
                    <asp:Label ID="EditStatus" runat="server" EnableViewState="false" />
                </dx:ASPxCallbackPanel>
                <asp:HiddenField ID="OrigRemoteID" runat="server" />
            </dx:PopupControlContentControl>
        </dx:ASPxPopupControl>
        <dx:ASPxHiddenField ID="Embed" runat="server" />
    </form>
    <script>if (EditStatusPanel.cpClose == '1') { EditPopup.Hide(); DataGridView.PerformCallback(''); }</script>
</body>
</html>
