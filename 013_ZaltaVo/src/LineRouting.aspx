<%@ Page Inherits="ZaltaVo.LineRouting" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>ElleVia - Line Routing</title></head>
<body>
    <form id="form1" runat="server">
        <dx:ASPxLabel ID="ASPxLabel1" runat="server" Text="Line Routing" Font-Bold="true" />
        <dx:ASPxTabControl ID="ASPxTabControl1" runat="server">
            <asp:Image ID="Image1" runat="server" AlternateText="New" onclick="EditPopup.Show(); EditPanel.PerformCallback('-1');" />
            <asp:Image ID="Image2" runat="server" AlternateText="Delete" onclick="if (confirm(Embed.Get('DelPrompt'))) DataGridView.PerformCallback('del');" />
        </dx:ASPxTabControl>
        <dx:ASPxGridView ID="DataGridView" runat="server" KeyFieldName="line">
            <Columns>
                <dx:GridViewCommandColumn ShowSelectCheckbox="true" />
                <dx:GridViewDataTextColumn FieldName="linedesc" Caption="Line" />
                <dx:GridViewDataTextColumn FieldName="users" Caption="Users" />
                <dx:GridViewDataTextColumn Caption="Edit"><DataItemTemplate><a href="javascript:EditPopup.Show(); EditPanel.PerformCallback('<%# Eval("line") %>')">Edit</a></DataItemTemplate></dx:GridViewDataTextColumn>
            </Columns>
        </dx:ASPxGridView>
        <dx:ASPxPopupControl ID="EditPopup" runat="server" HeaderText="Line Routing">
            <dx:ASPxCallbackPanel ID="EditPanel" runat="server">
                <asp:Label ID="LineLabel" runat="server" Text="Line" />
                <dx:ASPxComboBox ID="Line" runat="server" />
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
        </dx:ASPxPopupControl>
        <dx:ASPxHiddenField ID="Embed" runat="server" />
    </form>
    <script>if (EditStatusPanel.cpClose == '1') { EditPopup.Hide(); DataGridView.PerformCallback(''); }</script>
</body>
</html>
