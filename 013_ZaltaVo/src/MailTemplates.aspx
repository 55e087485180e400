<%@ Page Inherits="ZaltaVo.MailTemplates" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>ElleVia - Mail Templates</title></head>
<body>
    <form id="form1" runat="server">
        <dx:ASPxLabel ID="ASPxLabel1" runat="server" Text="Mail Templates" Font-Bold="true" />
        <dx:ASPxTabControl ID="MainTab" runat="server">
            <a href="MailTemplates.aspx?type=0">Fax received</a> | <a href="MailTemplates.aspx?type=1">Fax sent</a> | <a href="MailTemplates.aspx?type=2">Fax failed</a>
        </dx:ASPxTabControl>
        <asp:Image ID="Image1" runat="server" AlternateText="New" onclick="EditPopup.Show(); EditPanel.PerformCallback('-1');" />
        <asp:Image ID="Image2" runat="server" AlternateText="Delete" onclick="if (confirm(Embed.Get('DelPrompt'))) DataGridView.PerformCallback('del');" />
        <asp:Image ID="Image3" runat="server" AlternateText="Use built-in template" onclick="if (confirm(Embed.Get('UseIntTemplatePrompt'))) DataGridView.PerformCallback('useinttemplate');" />
        <dx:ASPxGridView ID="DataGridView" runat="server" KeyFieldName="oid">
            <Columns>
                <dx:GridViewCommandColumn ShowSelectCheckbox="true" />
                <dx:GridViewDataTextColumn FieldName="linedesc" Caption="Line" />
                <dx:GridViewDataTextColumn FieldName="subject" Caption="Subject" />
                <dx:GridViewDataTextColumn FieldName="content" Caption="Content" />
                <dx:GridViewDataTextColumn Caption="Edit"><DataItemTemplate><a href="javascript:EditPopup.Show(); EditPanel.PerformCallback('<%# Eval("oid") %>')">Edit</a></DataItemTemplate></dx:GridViewDataTextColumn>
            </Columns>
        </dx:ASPxGridView>
        <dx:ASPxPopupControl ID="EditPopup" runat="server" HeaderText="Mail Template">
            <dx:PopupControlContentControl ID="PopupControlContentControl1" runat="server">
                <dx:ASPxCallbackPanel ID="EditPanel" runat="server">
                    <table>
                        <tr><td><dx:ASPxLabel ID="LineLabel" runat="server" Text="Line" /></td><td><dx:ASPxComboBox ID="Line" runat="server" /></td></tr>
                        <tr><td><dx:ASPxLabel ID="ASPxLabel8" runat="server" Text="Subject" /></td><td><dx:ASPxTextBox ID="Subject" runat="server" Width="400" /></td></tr>
                        <tr><td><dx:ASPxLabel ID="ASPxLabel9" runat="server" Text="Content" /></td><td><dx:ASPxMemo ID="Content" runat="server" Rows="8" Columns="60" /></td></tr>
                    </table>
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
