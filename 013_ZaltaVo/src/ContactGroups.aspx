<%@ Page Inherits="ZaltaVo.ContactGroups" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>ElleVia - Contact Groups</title></head>
<body>
    <form id="form1" runat="server">
        <dx:ASPxLabel ID="ASPxLabelMain" runat="server" Text="Contact Groups" Font-Bold="true" />
        <dx:ASPxTabControl ID="ASPxTabControl1" runat="server">
            <asp:Image ID="Image1" runat="server" AlternateText="New" onclick="EditPopup.Show(); EditPanel.PerformCallback('-1');" />
            <asp:Image ID="Image2" runat="server" AlternateText="Delete" onclick="if (confirm('Delete the selected groups?')) DataGridView.PerformCallback('del');" />
        </dx:ASPxTabControl>
        <dx:ASPxGridView ID="DataGridView" runat="server" KeyFieldName="oid">
            <Columns>
                <dx:GridViewCommandColumn ShowSelectCheckbox="true" ShowDeleteButton="true" />
                <dx:GridViewDataTextColumn FieldName="groupname" Caption="Group" />
                <dx:GridViewDataTextColumn Caption="Edit"><DataItemTemplate><a href="javascript:EditPopup.Show(); EditPanel.PerformCallback('<%# Eval("oid") %>')">Edit</a></DataItemTemplate></dx:GridViewDataTextColumn>
            </Columns>
        </dx:ASPxGridView>
        <dx:ASPxPopupControl ID="EditPopup" runat="server" HeaderText="Contact Group">
            <dx:PopupControlContentControl ID="PopupControlContentControl1" runat="server">
                <dx:ASPxCallbackPanel ID="EditPanel" runat="server">
                    Group name <dx:ASPxTextBox ID="GroupName" runat="server" />
                    <dx:ASPxButton ID="SaveButton" runat="server" Text="Save" OnClientClick="EditStatusPanel.PerformCallback('save'); return false;" />
                    <dx:ASPxButton ID="ASPxButton1" runat="server" Text="Cancel" OnClientClick="EditPopup.Hide(); return false;" />
                </dx:ASPxCallbackPanel>
                <dx:ASPxCallbackPanel ID="EditStatusPanel" runat="server">
                    <asp:Label ID="EditStatus" runat="server" EnableViewState="false" />
                </dx:ASPxCallbackPanel>
                <asp:HiddenField ID="OID" runat="server" />
            </dx:PopupControlContentControl>
        </dx:ASPxPopupControl>
    </form>
    <script>if (EditStatusPanel.cpClose == '1') { EditPopup.Hide(); DataGridView.PerformCallback(''); }</script>
</body>
</html>
