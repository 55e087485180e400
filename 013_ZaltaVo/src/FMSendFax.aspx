<%@ Page Inherits="ZaltaVo.FMSendFax" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>ElleVia - Send Fax</title></head>
<body>
    <form id="form1" runat="server">
        <dx:ASPxLabel ID="ASPxLabel6" runat="server" Text="Send Fax" Font-Bold="true" />
        <table>
            <tr><td><dx:ASPxLabel ID="ASPxLabel2" runat="server" Text="Fax numbers" /></td>
                <td><dx:ASPxTextBox ID="Nos" runat="server" Width="300" /> <dx:ASPxLabel ID="ASPxLabel9" runat="server" Text="(separate with ;)" /></td></tr>
            <tr><td><dx:ASPxLabel ID="ASPxLabel1" runat="server" Text="Contacts" /></td>
                <td><asp:Image ID="Image1" runat="server" AlternateText="Add contacts" onclick="SelectPopup.Show(); SelectGridView.PerformCallback('');" />
                    <asp:Image ID="Image2" runat="server" AlternateText="Remove selected" onclick="DataGridView.PerformCallback('del');" />
                    <dx:ASPxCallbackPanel ID="DisplayPanel" runat="server">
                        <dx:ASPxGridView ID="DataGridView" runat="server" KeyFieldName="oid">
                            <Columns>
                                <dx:GridViewCommandColumn ShowSelectCheckbox="true" />
                                <dx:GridViewDataTextColumn FieldName="fullname" Caption="Name" />
                                <dx:GridViewDataTextColumn FieldName="faxno" Caption="Fax Number" />
                                <dx:GridViewDataTextColumn FieldName="company" Caption="Company" />
                            </Columns>
                        </dx:ASPxGridView>
                    </dx:ASPxCallbackPanel></td></tr>
            <tr><td><dx:ASPxLabel ID="ASPxLabel3" runat="server" Text="Subject" /></td><td><dx:ASPxTextBox ID="Subject" runat="server" Width="300" /></td></tr>
            <tr><td><dx:ASPxLabel ID="ASPxLabel4" runat="server" Text="Cover page text" /></td><td><dx:ASPxMemo ID="Content" runat="server" Rows="6" Columns="60" /></td></tr>
            <tr id="filestaticrow" runat="server"><td><dx:ASPxLabel ID="ASPxLabel11" runat="server" Text="File" /></td><td><dx:ASPxHyperLink ID="FromClientFileLink" runat="server" /></td></tr>
            <tr id="filebrowserow" runat="server"><td><dx:ASPxLabel ID="ASPxLabel5" runat="server" Text="File" /></td><td><dx:ASPxUploadControl ID="AttachmentFile" runat="server" /></td></tr>
            <tr><td><dx:ASPxCheckBox ID="Schedule" runat="server" Text="Send on" /></td><td><dx:ASPxDateEdit ID="ScheduleDate" runat="server" /></td></tr>
            <tr><td><dx:ASPxLabel ID="ASPxLabel7" runat="server" Text="Sender" /></td><td><dx:ASPxLabel ID="SenderEmail" runat="server" /></td></tr>
        </table>
        <dx:ASPxButton ID="SendButton" runat="server" Text="Send" OnClientClick="var f = document.getElementById('AttachmentFile'); if (f && f.value) window.AttachmentFile.Upload(); else StatusPanel.PerformCallback('send'); return false;" />
        <dx:ASPxHiddenField ID="Embed" runat="server" />
        <dx:ASPxCallbackPanel ID="StatusPanel" runat="server">
            <asp:Label ID="Status" runat="server" />
        </dx:ASPxCallbackPanel>
        <dx:ASPxPopupControl ID="SelectPopup" runat="server" HeaderText="Contacts">
            <dx:ASPxLabel ID="ASPxLabel8" runat="server" Text="Contacts of" />
            <dx:ASPxComboBox ID="ContactGroupList" runat="server" SelectedIndex="0" onchange="SelectGridView.PerformCallback('');">
                <Items><dx:ListEditItem Text="All users" Value="0" /><dx:ListEditItem Text="Personal Distribution List" Value="1" /></Items>
            </dx:ASPxComboBox>
            <dx:ASPxGridView ID="SelectGridView" runat="server" KeyFieldName="oid">
                <Columns>
                    <dx:GridViewCommandColumn ShowSelectCheckbox="true" />
                    <dx:GridViewDataTextColumn FieldName="fullname" Caption="Name" />
                    <dx:GridViewDataTextColumn FieldName="faxno" Caption="Fax Number" />
                    <dx:GridViewDataTextColumn FieldName="company" Caption="Company" />
                    <dx:GridViewDataCheckColumn FieldName="isgroup" Caption="Group" />
                </Columns>
            </dx:ASPxGridView>
            <dx:ASPxButton ID="SelectButton" runat="server" Text="Add" OnClientClick="SelectPopup.Hide(); DataGridView.PerformCallback('sel'); return false;" />
            <dx:ASPxButton ID="ImportCancelButton" runat="server" Text="Cancel" OnClientClick="SelectPopup.Hide(); return false;" />
        </dx:ASPxPopupControl>
    </form>
</body>
</html>
