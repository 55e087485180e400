<%@ Page Inherits="ZaltaVo.LoginMode" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>ElleVia - Login Mode</title></head>
<body>
    <form id="form1" runat="server">
        <dx:ASPxLabel ID="ASPxLabel1" runat="server" Text="Login Mode" Font-Bold="true" />
        <dx:ASPxTabControl ID="ASPxTabControl1" runat="server">
            <p><dx:ASPxCheckBox ID="EnableLDAP" runat="server" Text="Users in the LDAP directory may log in too" /></p>
            <asp:HiddenField ID="OID" runat="server" />
            <asp:HiddenField ID="LDAPOID" runat="server" />
            <p><dx:ASPxLabel ID="ASPxLabel2" runat="server" Text="LDAP server (host:port/base DN)" /> <dx:ASPxTextBox ID="DomainName" runat="server" Width="300" /></p>
            <dx:ASPxCallbackPanel ID="PasswordPanel" runat="server">
                <span id="passwordspan" runat="server">
                    <dx:ASPxLabel ID="ASPxLabel11" runat="server" Text="User ID" /> <dx:ASPxTextBox ID="UserID" runat="server" Width="300" />
                    <dx:ASPxLabel ID="ASPxLabel12" runat="server" Text="Password" /> <dx:ASPxTextBox ID="UserPassword" runat="server" Password="true" />
                </span>
                <dx:ASPxImage ID="ShowPassword" runat="server" AlternateText="Change user and password" onclick="PasswordPanel.PerformCallback('password');" />
                <asp:HiddenField ID="PasswordFlag" runat="server" Value="1" />
            </dx:ASPxCallbackPanel>
        </dx:ASPxTabControl>
        <dx:ASPxButton ID="SaveButton" runat="server" Text="Save" OnClientClick="StatusPanel.PerformCallback('save'); return false;" />
        <dx:ASPxCallbackPanel ID="StatusPanel" runat="server">
            <asp:Label ID="Status" runat="server" EnableViewState="false" />
        </dx:ASPxCallbackPanel>
    </form>
</body>
</html>
