<%@ Page Inherits="ZaltaVo.DefaultRouting" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>ElleVia - Default Routing</title></head>
<body>
    <form id="form1" runat="server">
        <dx:ASPxLabel ID="ASPxLabel1" runat="server" Text="Default Routing" Font-Bold="true" />
        <dx:ASPxTabControl ID="ASPxTabControl1" runat="server">
            <asp:Image ID="Image2" runat="server" AlternateText="Clear" onclick="if (confirm(Embed.Get('DelPrompt'))) DataGridView.PerformCallback('del');" />
        </dx:ASPxTabControl>
        <dx:ASPxGridView ID="DataGridView" runat="server" KeyFieldName="pos">
            <Columns>
                <dx:GridViewCommandColumn ShowSelectCheckbox="true" />
                <dx:GridViewDataTextColumn FieldName="desc" Caption="Faxes" />
                <dx:GridViewDataTextColumn FieldName="users" Caption="Users" />
                <dx:GridViewDataTextColumn Caption="Edit"><DataItemTemplate><a href="javascript:EditPopup.Show(); EditPanel.PerformCallback('<%# Eval("pos") %>')">Edit</a></DataItemTemplate></dx:GridViewDataTextColumn>
            </Columns>
        </dx:ASPxGridView>
        <dx:ASPxPopupControl ID="EditPopup" runat="server" HeaderText="Default Routing">
            <dx:PopupControlContentControl ID="PopupControlContentControl1" runat="server">
                <dx:ASPxCallbackPanel ID="EditPanel" runat="server">
                    <asp:Label ID="DescriptionLabel" runat="server" Text="Faxes" />
                    <dx:ASPxLabel ID="Desc" runat="server" />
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
                <asp:HiddenField ID="OID" runat="server" />
            </dx:PopupControlContentControl>
        </dx:ASPxPopupControl>
        <dx:ASPxHiddenField ID="Embed" runat="server" />
    </form>
    <script>if (EditStatusPanel.cpClose == '1') { EditPopup.Hide(); DataGridView.PerformCallback(''); }</script>
</body>
</html>
