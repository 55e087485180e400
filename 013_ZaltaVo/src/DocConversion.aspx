<%@ Page Inherits="ZaltaVo.DocConversion" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>ElleVia - Document Conversion</title></head>
<body>
    <form id="form1" runat="server">
        <dx:ASPxLabel ID="ASPxLabelMain" runat="server" Text="Document Conversion" Font-Bold="true" />
        <asp:Image ID="Image1" runat="server" AlternateText="New" onclick="EditPopup.Show(); EditPanel.PerformCallback('-1');" />
        <asp:Image ID="Image2" runat="server" AlternateText="Delete" onclick="if (confirm(Embed.Get('DelPrompt'))) DataGridView.PerformCallback('del');" />
        <dx:ASPxGridView ID="DataGridView" runat="server" KeyFieldName="oid">
            <Columns>
                <dx:GridViewCommandColumn ShowSelectCheckbox="true" ShowDeleteButton="true" />
                <dx:GridViewDataTextColumn FieldName="fileext" Caption="File Extension" />
                <dx:GridViewDataTextColumn FieldName="fileaction" Caption="Action" />
                <dx:GridViewDataTextColumn Caption="Edit"><DataItemTemplate><a href="javascript:EditPopup.Show(); EditPanel.PerformCallback('<%# Eval("oid") %>')">Edit</a></DataItemTemplate></dx:GridViewDataTextColumn>
            </Columns>
        </dx:ASPxGridView>
        <asp:Label ID="DescLabel1" runat="server" Text="Attachments of other types are converted as the fax engine allows." />
        <p>
            <dx:ASPxLabel ID="ASPxLabel3" runat="server" Text="HTML conversion" />
            <asp:HiddenField ID="HtmlConvertOID" runat="server" />
            <dx:ASPxComboBox ID="ConvertType" runat="server">
                <Items><dx:ListEditItem Text="Fax engine" Value="0" /><dx:ListEditItem Text="Print through the FF Int printer" Value="1" /></Items>
            </dx:ASPxComboBox>
            <asp:Label ID="Label2" runat="server" Text="for HTML mail bodies and attachments" />
            <dx:ASPxButton ID="ASPxButton3" runat="server" Text="Save" OnClientClick="StatusPanel.PerformCallback('save'); return false;" />
        </p>
        <asp:Label ID="RestartLabel" runat="server" Text="Changes take effect when the fax service restarts." />
        <dx:ASPxCallbackPanel ID="StatusPanel" runat="server">
            <asp:Label ID="Status" runat="server" EnableViewState="false" />
        </dx:ASPxCallbackPanel>
        <dx:ASPxPopupControl ID="EditPopup" runat="server" HeaderText="Conversion Rule">
            <dx:PopupControlContentControl ID="PopupControlContentControl1" runat="server">
                <dx:ASPxCallbackPanel ID="EditPanel" runat="server">
                    <asp:Label ID="FileExtLabel" runat="server" Text="File extension" />
                    <dx:ASPxTextBox ID="FileExt" runat="server" />
                    <asp:Label ID="ActionLabel" runat="server" Text="Action" />
                    <dx:ASPxComboBox ID="ActionList" runat="server">
                        <Items><dx:ListEditItem Text="Ignore" Value="0" /><dx:ListEditItem Text="Allow" Value="1" /><dx:ListEditItem Text="Block" Value="2" /></Items>
                    </dx:ASPxComboBox>
                    <dx:ASPxButton ID="SaveButton" runat="server" Text="Save" OnClientClick="EditStatusPanel.PerformCallback('save'); return false;" />
                    <dx:ASPxButton ID="ASPxButton1" runat="server" Text="Cancel" OnClientClick="EditPopup.Hide(); return false;" />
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
