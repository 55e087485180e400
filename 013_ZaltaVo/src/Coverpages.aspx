<%@ Page Inherits="ZaltaVo.Coverpages" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>ElleVia - Cover Pages</title></head>
<body>
    <form id="form1" runat="server">
        <dx:ASPxLabel ID="ASPxLabel1" runat="server" Text="Cover Pages" Font-Bold="true" />
        <asp:Image ID="Image1" runat="server" AlternateText="New" onclick="EditPopup.Show(); EditPanel.PerformCallback('-1');" />
        <asp:Image ID="Image2" runat="server" AlternateText="Delete" onclick="if (confirm(Embed.Get('DelPrompt'))) DataGridView.PerformCallback('del');" />
        <a href="ShowFile.aspx?src=coverpage">Cover page template</a>
        <dx:ASPxGridView ID="DataGridView" runat="server" KeyFieldName="filename">
            <Columns>
                <dx:GridViewCommandColumn ShowSelectCheckbox="true" />
                <dx:GridViewDataTextColumn FieldName="filename" Caption="File Name" />
                <dx:GridViewDataCheckColumn FieldName="isdefault" Caption="Default" />
                <dx:GridViewDataTextColumn FieldName="users" Caption="Users" />
                <dx:GridViewDataTextColumn Caption="Edit"><DataItemTemplate><a href="javascript:EditPopup.Show(); EditPanel.PerformCallback(<%# HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(Convert.ToString(Eval("filename")), true)) %>)">Edit</a></DataItemTemplate></dx:GridViewDataTextColumn>
            </Columns>
        </dx:ASPxGridView>
        <dx:ASPxPopupControl ID="EditPopup" runat="server" HeaderText="Cover Page">
            <dx:PopupControlContentControl ID="PopupControlContentControl1" runat="server">
                <dx:ASPxCallbackPanel ID="EditPanel" runat="server">
                    <dx:ASPxLabel ID="LineLabel" runat="server" Text="File name" />
                    <dx:ASPxTextBox ID="FileName" runat="server" />
                    <dx:ASPxLabel ID="ASPxLabel2" runat="server" Text="Default" />
                    <dx:ASPxCheckBox ID="IsDefault" runat="server" />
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
                <asp:HiddenField ID="OldFileName" runat="server" />
            </dx:PopupControlContentControl>
        </dx:ASPxPopupControl>
        <dx:ASPxHiddenField ID="Embed" runat="server" />
    </form>
    <script>if (EditStatusPanel.cpClose == '1') { EditPopup.Hide(); DataGridView.PerformCallback(''); }</script>
</body>
</html>
