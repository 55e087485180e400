<%@ Page Inherits="ZaltaVo.ConfigureSMTPDomain" %>
<!DOCTYPE html>
<html>
<head><title>SMTP Domains</title></head>
<body>
    <form id="form1" runat="server">
        <h3>SMTP Domains</h3>
        <dx:ASPxHyperLink ID="HelpLink" runat="server" Text="Help" NavigateUrl="javascript:HelpPopup.Show()" />
        <h4>SMS domains</h4>
        <asp:TextBox ID="SMSTBox" runat="server" />
        <asp:RegularExpressionValidator ID="RegularExpressionValidator1" runat="server" ControlToValidate="SMSTBox" ValidationExpression="[\w\-\.]+\.[a-zA-Z]{2,5}" ErrorMessage="Enter a domain such as sms.example.com." />
        <asp:Button ID="AddSMSBtn" runat="server" Text="Add" />
        <asp:Button ID="UpdateSMSBtn" runat="server" Text="Update" />
        <asp:Button ID="RemoveSMSBtn" runat="server" Text="Remove" CausesValidation="false" /><br />
        <asp:ListBox ID="SMSLBox" runat="server" AutoPostBack="true" Rows="5" Width="300" />
        <h4 id="CAPTION1" runat="server">Unprocessed SMTP domains</h4>
        <asp:TextBox ID="EmailTBox" runat="server" />
        <asp:RegularExpressionValidator ID="RegularExpressionValidator2" runat="server" ControlToValidate="EmailTBox" ValidationExpression="[\w\-\.]+\.[a-zA-Z]{2,5}" ErrorMessage="Enter a domain such as example.com." />
        <asp:Button ID="AddEmailBtn" runat="server" Text="Add" />
        <asp:Button ID="UpdateEmailBtn" runat="server" Text="Update" />
        <asp:Button ID="RemoveEmailBtn" runat="server" Text="Remove" CausesValidation="false" /><br />
        <asp:ListBox ID="EmailLBox" runat="server" Rows="5" Width="300" /><br />
        <asp:Label ID="Status" runat="server" />
        <dx:ASPxPopupControl ID="HelpPopup" runat="server" ClientInstanceName="HelpPopup" HeaderText="Help">Mail to a number at an SMS domain is sent as SMS; mail for the other domains is left unprocessed.</dx:ASPxPopupControl>
    </form>
</body>
</html>
