<%@ Page Inherits="ZaltaVo.DatabaseSettings" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Log Database</title></head>
<body>
    <form id="form1" runat="server">
        <h3>Log Database</h3>
        <dx:ASPxHyperLink ID="HelpLink" runat="server" Text="Help" NavigateUrl="javascript:HelpPopup.Show()" />
        <table>
            <tr><td id="TDCurDBText" runat="server">Current database</td><td id="TDCurDBType" runat="server"></td></tr>
            <tr><td>Server or file</td><td id="TDCurSvr" runat="server"></td></tr>
            <tr><td id="TDCurAuthLabel" runat="server">Authentication</td><td id="TDCurAuthField" runat="server"></td></tr>
            <tr><td id="TDCurUser" runat="server">User</td><td id="TDCurUserNameField" runat="server"></td></tr>
        </table>
        <table>
            <tr><td colspan="2"><asp:RadioButton ID="AccessRadio" runat="server" GroupName="DBType" AutoPostBack="true" Text="Microsoft Access" />
                <asp:RadioButton ID="SQLRadio" runat="server" GroupName="DBType" AutoPostBack="true" Text="Microsoft SQL Server" /></td></tr>
            <tr><td id="TDDBText" runat="server"></td><td><asp:TextBox ID="DBPath" runat="server" Width="400" /> <input id="AccessFile" runat="server" type="file" /></td></tr>
            <tr><td id="TDAuth" runat="server" colspan="2"><asp:RadioButton ID="WinAuthRadio" runat="server" GroupName="Auth" Checked="true" AutoPostBack="true" Text="Windows" />
                <asp:RadioButton ID="SQLAuthRadio" runat="server" GroupName="Auth" AutoPostBack="true" Text="SQL Server" /></td></tr>
            <tr><td id="TDUserName" runat="server">User name</td><td id="TDUserNameField" runat="server"><asp:TextBox ID="SQLUserID" runat="server" /></td></tr>
            <tr><td id="TDPwdLabel" runat="server">Password</td><td id="TDPwdField" runat="server"><asp:TextBox ID="SQLPassword" runat="server" /></td></tr>
            <tr><td id="TDFileBackUpLabel" runat="server">Back up every (days)</td><td id="TDBackupDaysRow" runat="server"><asp:TextBox ID="BackupDaysText" runat="server" Width="50" />
                <asp:Label ID="Label1" runat="server" /> <asp:Button ID="BackupBtn" runat="server" Text="Back up now" /></td></tr>
        </table>
        <asp:Button ID="SaveButton" runat="server" Text="Save" />
        <asp:Button ID="TestBtn" runat="server" Text="Test connection" />
        <asp:Label ID="Status" runat="server" />
        <dx:ASPxPopupControl ID="HelpPopup" runat="server" ClientInstanceName="HelpPopup" HeaderText="Help">Where the SMS log (sent and received messages) is kept.</dx:ASPxPopupControl>
    </form>
</body>
</html>
