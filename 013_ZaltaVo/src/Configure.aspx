<%@ Page Inherits="ZaltaVo.SystemConfiguration" %>
<!DOCTYPE html>
<html>
<head><title>System Settings</title></head>
<body>
    <form id="form1" runat="server">
        <h3>System Settings</h3>
        <dx:ASPxHyperLink ID="HelpLink" runat="server" Text="Help" NavigateUrl="javascript:HelpPopup.Show()" />
        <dx:ASPxPageControl ID="ASPxPageControl1" runat="server">
            <table>
                <tr><td><asp:CheckBox ID="UseIntSMTPCBox" runat="server" Text="Use internal SMTP server" /></td></tr>
                <tr><td>SMTP port <asp:TextBox ID="SmtpPortTBox" runat="server" />
                    <asp:RequiredFieldValidator ID="RequiredFieldValidator4" runat="server" ControlToValidate="SmtpPortTBox" ErrorMessage="Enter the SMTP port." />
                    <asp:RegularExpressionValidator ID="RegularExpressionValidator4" runat="server" ControlToValidate="SmtpPortTBox" ValidationExpression="\d+" ErrorMessage="The SMTP port is a number." />
                    <asp:CompareValidator ID="CompareValidator4" runat="server" ControlToValidate="SmtpPortTBox" Type="Integer" Operator="LessThanEqual" ValueToCompare="65535" ErrorMessage="The SMTP port is at most 65535." /></td></tr>
                <tr><td><asp:CheckBox ID="NeedAuthCBox" runat="server" Text="SMTP needs authentication" /></td></tr>
                <tr><td><asp:CheckBox ID="SmtpRemDupSenderCBox" runat="server" Text="Remove duplicate senders" /></td></tr>
                <tr><td><asp:CheckBox ID="UsePOP3CBox" runat="server" Text="Use POP3 server" /></td></tr>
                <tr><td>POP3 port <asp:TextBox ID="Pop3PortTBox" runat="server" />
                    <asp:RequiredFieldValidator ID="RequiredFieldValidator5" runat="server" ControlToValidate="Pop3PortTBox" ErrorMessage="Enter the POP3 port." />
                    <asp:RegularExpressionValidator ID="RegularExpressionValidator5" runat="server" ControlToValidate="Pop3PortTBox" ValidationExpression="\d+" ErrorMessage="The POP3 port is a number." />
                    <asp:CompareValidator ID="CompareValidator5" runat="server" ControlToValidate="Pop3PortTBox" Type="Integer" Operator="LessThanEqual" ValueToCompare="65535" ErrorMessage="The POP3 port is at most 65535." /></td></tr>
                <tr><td>Message processing interval (ms) <asp:TextBox ID="ProcMsgTimingTBox" runat="server" />
                    <asp:RequiredFieldValidator ID="RequiredFieldValidator3" runat="server" ControlToValidate="ProcMsgTimingTBox" ErrorMessage="Enter the interval." />
                    <asp:RegularExpressionValidator ID="RegularExpressionValidator2" runat="server" ControlToValidate="ProcMsgTimingTBox" ValidationExpression="\d+" ErrorMessage="The interval is a number." />
                    <asp:CompareValidator ID="CompareValidator1" runat="server" ControlToValidate="ProcMsgTimingTBox" Type="Integer" Operator="GreaterThan" ValueToCompare="0" ErrorMessage="The interval is above 0." /></td></tr>
                <tr><td>POP3 polling interval (ms) <asp:TextBox ID="Pop3TimingTBox" runat="server" />
                    <asp:RequiredFieldValidator ID="RequiredFieldValidator6" runat="server" ControlToValidate="Pop3TimingTBox" ErrorMessage="Enter the interval." />
                    <asp:RegularExpressionValidator ID="RegularExpressionValidator6" runat="server" ControlToValidate="Pop3TimingTBox" ValidationExpression="\d+" ErrorMessage="The interval is a number." />
                    <asp:CompareValidator ID="CompareValidator3" runat="server" ControlToValidate="Pop3TimingTBox" Type="Integer" Operator="GreaterThan" ValueToCompare="0" ErrorMessage="The interval is above 0." /></td></tr>
                <tr><td>Default e-mail <asp:TextBox ID="DefaultEmailTBox" runat="server" />
                    <asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="DefaultEmailTBox" ErrorMessage="Enter the default e-mail." />
                    <asp:RegularExpressionValidator ID="RegularExpressionValidator1" runat="server" ControlToValidate="DefaultEmailTBox" ValidationExpression="\S+@\S+\.\S+" ErrorMessage="Enter a valid e-mail address." /></td></tr>
                <tr><td><asp:CheckBox ID="DebugCBox" runat="server" Text="Debug log" /></td></tr>
            </table>
        </dx:ASPxPageControl>
        <asp:Button ID="SaveConfigBtn" runat="server" Text="Save" />
        <asp:Label ID="Status" runat="server" />
        <dx:ASPxPopupControl ID="HelpPopup" runat="server" ClientInstanceName="HelpPopup" HeaderText="Help">Settings of the SMS gateway services.</dx:ASPxPopupControl>
    </form>
</body>
</html>
