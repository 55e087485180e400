<%@ Page Inherits="ZaltaVo.MailADServerSettings" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>SMTP Mail Servers</title></head>
<body>
    <form id="form1" runat="server">
        <h3>SMTP Mail Servers</h3>
        <dx:ASPxHyperLink ID="HelpLink" runat="server" Text="Help" NavigateUrl="javascript:HelpPopup.Show()" />
        <dx:ASPxPageControl ID="ASPxPageControl1" runat="server">
            <table>
                <tr><td>Profile</td><td><asp:DropDownList ID="ProfileNameDList" runat="server" AutoPostBack="true" CausesValidation="false" /></td></tr>
                <tr><td>Profile name</td><td><asp:TextBox ID="ProfileNameText" runat="server" />
                    <asp:RequiredFieldValidator ID="RequiredFieldValidator3" runat="server" ControlToValidate="ProfileNameText" ValidationGroup="Profile" ErrorMessage="Enter a profile name." /></td></tr>
                <tr><td>SMTP server</td><td><asp:TextBox ID="MailServer" runat="server" />
                    <asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="MailServer" ValidationGroup="Profile" ErrorMessage="Enter the server." /></td></tr>
                <tr><td>Port</td><td><asp:TextBox ID="MailPort" runat="server" />
                    <asp:RequiredFieldValidator ID="RequiredFieldValidator2" runat="server" ControlToValidate="MailPort" ValidationGroup="Profile" ErrorMessage="Enter the port." />
                    <asp:RegularExpressionValidator ID="RegularExpressionValidator1" runat="server" ControlToValidate="MailPort" ValidationGroup="Profile" ValidationExpression="\d+" ErrorMessage="The port is a number." /></td></tr>
                <tr><td>User ID</td><td><asp:TextBox ID="MailUserID" runat="server" /></td></tr>
                <tr><td>Password</td><td><asp:TextBox ID="MailPassword" runat="server" TextMode="Password" /></td></tr>
                <tr><td></td><td><asp:CheckBox ID="EnableSSLCheck" runat="server" Text="SSL" /></td></tr>
            </table>
            <asp:Button ID="AddBtn" runat="server" Text="Add" ValidationGroup="Profile" />
            <asp:Button ID="UpdateBtn" runat="server" Text="Update" ValidationGroup="Profile" />
            <asp:Button ID="DelBtn" runat="server" Text="Delete" CausesValidation="false" />
            <h4>Test e-mail</h4>
            <table>
                <tr><td>From</td><td><asp:TextBox ID="FrEmailText" runat="server" />
                    <asp:RegularExpressionValidator ID="RegularExpressionValidator2" runat="server" ControlToValidate="FrEmailText" ValidationExpression="\S+@\S+\.\S+" ErrorMessage="Enter a valid e-mail address." /></td></tr>
                <tr><td>To</td><td><asp:TextBox ID="ToEmailText" runat="server" />
                    <asp:RegularExpressionValidator ID="RegularExpressionValidator3" runat="server" ControlToValidate="ToEmailText" ValidationExpression="\S+@\S+\.\S+" ErrorMessage="Enter a valid e-mail address." /></td></tr>
            </table>
            <asp:Button ID="TestEmailBtn" runat="server" Text="Send test e-mail" />
        </dx:ASPxPageControl>
        <asp:Label ID="Status" runat="server" />
        <dx:ASPxPopupControl ID="HelpPopup" runat="server" ClientInstanceName="HelpPopup" HeaderText="Help">Mail servers the gateway sends its reports and routed messages through.</dx:ASPxPopupControl>
    </form>
</body>
</html>
