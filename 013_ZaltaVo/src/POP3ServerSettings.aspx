<%@ Page Inherits="ZaltaVo.POP3ServerSettings" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>POP3 Mail Servers</title></head>
<body>
    <form id="form1" runat="server">
        <h3>POP3 Mail Servers</h3>
        <dx:ASPxHyperLink ID="HelpLink" runat="server" Text="Help" NavigateUrl="javascript:HelpPopup.Show()" />
        <dx:ASPxPanel ID="ASPxPanel1" runat="server">
            <table>
                <tr><td>Profile</td><td><asp:DropDownList ID="ProfileNameDList" runat="server" AutoPostBack="true" CausesValidation="false" /></td></tr>
                <tr><td>Profile name</td><td><asp:TextBox ID="ProfileNameText" runat="server" />
                    <asp:RequiredFieldValidator ID="RequiredFieldValidator3" runat="server" ControlToValidate="ProfileNameText" ErrorMessage="Enter a profile name." /></td></tr>
                <tr><td>POP3 server</td><td><asp:TextBox ID="MailServer" runat="server" />
                    <asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="MailServer" ErrorMessage="Enter the server." /></td></tr>
                <tr><td>Port</td><td><asp:TextBox ID="MailPort" runat="server" />
                    <asp:RequiredFieldValidator ID="RequiredFieldValidator2" runat="server" ControlToValidate="MailPort" ErrorMessage="Enter the port." />
                    <asp:RegularExpressionValidator ID="RegularExpressionValidator1" runat="server" ControlToValidate="MailPort" ValidationExpression="\d+" ErrorMessage="The port is a number." /></td></tr>
                <tr><td>User ID</td><td><asp:TextBox ID="MailUserID" runat="server" /></td></tr>
                <tr><td>Password</td><td><asp:TextBox ID="MailPassword" runat="server" TextMode="Password" /></td></tr>
                <tr><td></td><td><asp:CheckBox ID="EnableSSLCheck" runat="server" Text="SSL" /> <asp:CheckBox ID="ActiveCBox" runat="server" Text="Active" /></td></tr>
            </table>
            <asp:Button ID="AddBtn" runat="server" Text="Add" />
            <asp:Button ID="UpdateBtn" runat="server" Text="Update" />
            <asp:Button ID="DelBtn" runat="server" Text="Delete" CausesValidation="false" />
            <asp:Button ID="TestServerBtn" runat="server" Text="Test connection" CausesValidation="false" />
        </dx:ASPxPanel>
        <asp:Label ID="Status" runat="server" />
        <dx:ASPxPopupControl ID="HelpPopup" runat="server" ClientInstanceName="HelpPopup" HeaderText="Help">Mailboxes the gateway polls; each mail is sent as SMS.</dx:ASPxPopupControl>
    </form>
</body>
</html>
