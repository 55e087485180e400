<%@ Page Inherits="ZaltaVo.TransmissionOption1" %>
<!DOCTYPE html>
<html>
<head><title>Transmission Options</title></head>
<body>
    <form id="form1" runat="server">
        <h3>Transmission Options</h3>
        <dx:ASPxHyperLink ID="HelpLink" runat="server" Text="Help" NavigateUrl="javascript:HelpPopup.Show()" />
        <p>Group <dx:ASPxComboBox ID="TransmissionGrpNameList" runat="server" onchange="ASPxCallbackPanel1.PerformCallback('display')" />
            <input type="button" value="Add" onclick="TransmissionGrpNamePopup.Show(); ASPxCallbackPanel2.PerformCallback('Add')" />
            <input type="button" value="Rename" onclick="TransmissionGrpNamePopup.Show(); ASPxCallbackPanel2.PerformCallback('Edit')" />
            <input type="button" value="Delete" onclick="window.TransmissionGrpNameList.PerformCallback(window.TransmissionGrpNameList.GetValue())" />
            <asp:Button ID="UpdateGroupOptionsBtn" runat="server" Text="Save options" />
            <asp:Label ID="Status" runat="server" /></p>
        <dx:ASPxCallbackPanel ID="ASPxCallbackPanel1" runat="server">
            <dx:ASPxPageControl ID="TransPageControl" runat="server">
                <table id="Table2" runat="server">
                    <tr><td><asp:CheckBox ID="IsDefaultCBox" runat="server" Text="Default group" /></td><td></td></tr>
                    <tr><td><asp:CheckBox ID="SendSMSCBox" runat="server" Text="Send SMS" /></td><td></td></tr>
                    <tr><td><asp:CheckBox ID="SendEmailCBox" runat="server" Text="Send e-mail through" /></td><td><asp:DropDownList ID="SendEmailMSvrDList" runat="server" /></td></tr>
                    <tr><td><asp:CheckBox ID="RouteUserCBox" runat="server" Text="Route to users" /> <asp:LinkButton ID="EditUsersBtn" runat="server" Text="Users..." /></td><td><asp:DropDownList ID="RouteUserMSvrDList" runat="server" /></td></tr>
                    <tr><td><asp:CheckBox ID="SuccessTransReportCBox" runat="server" Text="Report success through" /></td><td><asp:DropDownList ID="SuccessTransReportMSvrDList" runat="server" /></td></tr>
                    <tr><td><asp:CheckBox ID="MessageSettingsCBox" runat="server" Text="Body text" /> <asp:LinkButton ID="MsgSettingsBtn" runat="server" Text="Settings..." /></td><td></td></tr>
                    <tr><td><asp:CheckBox ID="SubjectSettingsCBox" runat="server" Text="Subject text" /> <asp:LinkButton ID="SubjSettingsBtn" runat="server" Text="Settings..." /></td><td></td></tr>
                    <tr><td><asp:CheckBox ID="RecipientNumberCBox" runat="server" Text="Recipient number" /> <asp:LinkButton ID="RecipientSettingsBtn" runat="server" Text="Settings..." /></td><td></td></tr>
                    <tr><td><asp:CheckBox ID="ReplaceWordsCBox" runat="server" Text="Replace words" /> <asp:LinkButton ID="ReplaceMsgBtn" runat="server" Text="Words..." /></td><td></td></tr>
                    <tr><td><asp:RadioButton ID="SendBodyTextOnlyRadio" runat="server" GroupName="BodyText" Checked="true" Text="Send body text only" /></td>
                        <td><asp:RadioButton ID="SendSubjectBodyTextRadio" runat="server" GroupName="BodyText" Text="Send subject and body text" /></td></tr>
                    <tr><td>Retries on failure</td><td><asp:ListBox ID="FailureRetriesLBox" runat="server" Rows="1">
                        <asp:ListItem Value="0" /><asp:ListItem Value="1" /><asp:ListItem Value="2" /><asp:ListItem Value="3" /><asp:ListItem Value="4" /><asp:ListItem Value="5" /></asp:ListBox>
                        every <asp:TextBox ID="RetryHourTBox" runat="server" Width="40" /> h <asp:TextBox ID="RetryMinTBox" runat="server" Width="40" /> min
                        <asp:RegularExpressionValidator ID="RetryHourRegExpValidator" runat="server" ControlToValidate="RetryHourTBox" ValidationExpression="\d*" ErrorMessage="Hours are a number." />
                        <asp:RegularExpressionValidator ID="RetryMinRegExpValidator" runat="server" ControlToValidate="RetryMinTBox" ValidationExpression="\d*" ErrorMessage="Minutes are a number." /></td></tr>
                    <tr><td><asp:CheckBox ID="SendFailToServerCBox" runat="server" Text="Send failures to" /></td><td><asp:DropDownList ID="SendFailToServerMSvrDList" runat="server" /></td></tr>
                    <tr><td><asp:CheckBox ID="FailureTransReportCBox" runat="server" Text="Report failure through" /></td><td><asp:DropDownList ID="FailureTransReportMSvrDList" runat="server" /></td></tr>
                    <tr><td><asp:CheckBox ID="AutoDeleteCBox" runat="server" Text="Delete sent messages after" /></td>
                        <td><asp:TextBox ID="AutoDeleteHourTBox" runat="server" Width="40" /> h <asp:TextBox ID="AutoDeleteMinTBox" runat="server" Width="40" /> min
                        <asp:RegularExpressionValidator ID="RegularExpressionValidator1" runat="server" ControlToValidate="AutoDeleteHourTBox" ValidationExpression="\d*" ErrorMessage="Hours are a number." />
                        <asp:RegularExpressionValidator ID="RegularExpressionValidator2" runat="server" ControlToValidate="AutoDeleteMinTBox" ValidationExpression="\d*" ErrorMessage="Minutes are a number." /></td></tr>
                    <tr><td>Modem</td><td><asp:RadioButton ID="ModPriorityRadio" runat="server" GroupName="Modem" Checked="true" Text="By priority" />
                        <asp:RadioButton ID="ModRotateRadio" runat="server" GroupName="Modem" Text="In rotation" />
                        <asp:RadioButton ID="ModDesignateRadio" runat="server" GroupName="Modem" Text="This modem:" /> <asp:DropDownList ID="ModList" runat="server" /></td></tr>
                </table>
            </dx:ASPxPageControl>
        </dx:ASPxCallbackPanel>
        <dx:ASPxPopupControl ID="TransmissionGrpNamePopup" runat="server" ClientInstanceName="TransmissionGrpNamePopup" HeaderText="Group name">
            <dx:ASPxCallbackPanel ID="ASPxCallbackPanel2" runat="server">
                <dx:ASPxHiddenField ID="ASPxHiddenField1" runat="server" />
                <asp:TextBox ID="TransOptionGpTBox" runat="server" />
                <asp:LinkButton ID="UpdateBtn" runat="server" Text="OK" /> <asp:LinkButton ID="CancelBtn" runat="server" Text="Cancel" />
                <asp:Label ID="PopupError" runat="server" />
            </dx:ASPxCallbackPanel>
        </dx:ASPxPopupControl>
        <dx:ASPxPopupControl ID="BodyPopup" runat="server">
            <dx:ASPxCallbackPanel ID="ASPxCallbackPanel3" runat="server">
                Insert tag <dx:ASPxComboBox ID="TagsComboBox" runat="server" onchange="document.getElementById('BodyMemo').value += this.options[this.selectedIndex].text" /><br />
                <dx:ASPxMemo ID="BodyMemo" runat="server" Rows="5" Columns="60" /><br />
                <asp:LinkButton ID="UpdateMsgBtn" runat="server" Text="OK" /> <asp:LinkButton ID="CancelTextBtn" runat="server" Text="Cancel" />
                <asp:Label ID="PopUpTextError" runat="server" />
            </dx:ASPxCallbackPanel>
        </dx:ASPxPopupControl>
        <dx:ASPxPopupControl ID="ReplacePopup" runat="server" ClientInstanceName="ReplacePopup">
            <dx:ASPxCallbackPanel ID="ASPxCallbackPanel4" runat="server">
                In <dx:ASPxComboBox ID="TagsCombo2" runat="server" onchange="DataGridView.PerformCallback('display')" />
                <dx:ASPxButtonEdit ID="ASPxButtonEdit1" runat="server" Visible="false" />
                <dx:ASPxGridView ID="DataGridView" runat="server" KeyFieldName="oid">
                    <Columns>
                        <dx:GridViewCommandColumn ShowSelectCheckbox="true" ShowNewButton="true" ShowEditButton="true" />
                        <dx:GridViewDataTextColumn FieldName="InitialWord" Caption="Word" />
                        <dx:GridViewDataTextColumn FieldName="ReplacedWord" Caption="Replaced by" />
                    </Columns>
                </dx:ASPxGridView>
                <input type="button" value="Delete selected" onclick="DataGridView.PerformCallback('del')" />
                <input type="button" value="Close" onclick="ReplacePopup.Hide()" />
            </dx:ASPxCallbackPanel>
        </dx:ASPxPopupControl>
        <dx:ASPxPopupControl ID="RoutingUsersPopup" runat="server" HeaderText="Route to users">
            <dx:ASPxCallbackPanel ID="ASPxCallbackPanel5" runat="server">
                <dx:ASPxComboBox ID="UsersCombo" runat="server" />
                <input type="button" value="Add" onclick="var c=document.getElementById('UsersCombo'); window.UsersListBox.AddItem(c.options[c.selectedIndex].text, window.UsersCombo.GetValue())" />
                <dx:ASPxListBox ID="UsersListBox" runat="server" size="4" />
                <input type="button" value="Remove" onclick="window.UsersListBox.RemoveItem(window.UsersListBox.GetSelectedIndex())" />
                <asp:LinkButton ID="UpdateUsersBtn" runat="server" Text="OK" /> <asp:LinkButton ID="CancelUsersBtn" runat="server" Text="Cancel" />
                <asp:Label ID="Label1" runat="server" />
            </dx:ASPxCallbackPanel>
        </dx:ASPxPopupControl>
        <dx:ASPxPopupControl ID="HelpPopup" runat="server" ClientInstanceName="HelpPopup" HeaderText="Help">How the messages of the users of a group are sent and reported.</dx:ASPxPopupControl>
    </form>
</body>
</html>
