<%@ Page Inherits="ZaltaVo.MainFrame" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Fluid SMS Gateway 2.0</title></head>
<body style="margin:0">
    <iframe name="TopFrame" src="Top.aspx" style="width:100%;height:40px;border:0"></iframe>
    <div style="float:left;width:200px">
        <a href="FMSendSMS.aspx" target="RightFrame">Send SMS</a><br />
        <a href="InLog.aspx" target="RightFrame">Incoming SMS</a><br />
        <a href="ManageUser.aspx" target="RightFrame">Users</a><br />
        <a href="TransmissionOption1.aspx" target="RightFrame">Transmission Options</a><br />
        <a href="IncomingFilters.aspx" target="RightFrame">Incoming Filters</a><br />
        <a href="Configure.aspx" target="RightFrame">System Settings</a><br />
        <a href="ConfigureSMTPDomain.aspx" target="RightFrame">SMTP Domains</a><br />
        <a href="MailADServerSettings.aspx" target="RightFrame">SMTP Mail Servers</a><br />
        <a href="POP3ServerSettings.aspx" target="RightFrame">POP3 Mail Servers</a><br />
        <a href="DatabaseSettings.aspx" target="RightFrame">Log Database</a><br />
        <a href="ShowImportSample.aspx">Import Sample</a>
    </div>
    <iframe name="RightFrame" src="Configure.aspx" style="width:calc(100% - 210px);height:90vh;border:0"></iframe>
</body>
</html>
