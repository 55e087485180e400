<%@ Page Inherits="ZaltaVo.Menu" %>
<!DOCTYPE html>
<html>
<head><title>ElleVia</title></head>
<body>
    <form id="form1" runat="server">
        <dx:ASPxNavBar ID="Navbar" runat="server" Target="RightFrame">
            <Groups>
                <dx:NavBarGroup Text="Server">
                    <Items>
                        <dx:NavBarItem Text="Dashboard" NavigateUrl="DashBoard.aspx" />
                        <dx:NavBarItem Text="Services" NavigateUrl="Services.aspx" />
                        <dx:NavBarItem Text="Line Monitor" NavigateUrl="FMMonitor.aspx" />
                    </Items>
                </dx:NavBarGroup>
                <dx:NavBarGroup Text="Faxes">
                    <Items>
                        <dx:NavBarItem Text="Send Fax" NavigateUrl="FMSendFax.aspx" />
                        <dx:NavBarItem Text="Received Faxes" NavigateUrl="FMInLog.aspx" />
                        <dx:NavBarItem Text="Sent Faxes" NavigateUrl="FMOutOkLog.aspx" />
                        <dx:NavBarItem Text="Failed Faxes" NavigateUrl="FMOutFailLog.aspx" />
                        <dx:NavBarItem Text="Pending Faxes" NavigateUrl="FMPendingLog.aspx" />
                        <dx:NavBarItem Text="Sending Faxes" NavigateUrl="FMSendingLog.aspx" />
                    </Items>
                </dx:NavBarGroup>
                <dx:NavBarGroup Text="Fax Server">
                    <Items>
                        <dx:NavBarItem Text="Fax Devices" NavigateUrl="FaxDevices.aspx" />
                        <dx:NavBarItem Text="Receive Options" NavigateUrl="FMReceiveOptions.aspx" />
                        <dx:NavBarItem Text="Line Routing" NavigateUrl="LineRouting.aspx" />
                        <dx:NavBarItem Text="Remote ID Routing" NavigateUrl="RemoteIDRouting.aspx" />
                        <dx:NavBarItem Text="Default Routing" NavigateUrl="Default_Routing.aspx" />
                        <dx:NavBarItem Text="Send Lines" NavigateUrl="sendline.aspx" />
                        <dx:NavBarItem Text="Cover Pages" NavigateUrl="Coverpages.aspx" />
                        <dx:NavBarItem Text="Mail Templates" NavigateUrl="MailTemplates.aspx?type=0" />
                        <dx:NavBarItem Text="Document Conversion" NavigateUrl="DocConversion.aspx" />
                        <dx:NavBarItem Text="Printers" NavigateUrl="Printers.aspx" />
                    </Items>
                </dx:NavBarGroup>
                <dx:NavBarGroup Text="Users and Contacts">
                    <Items>
                        <dx:NavBarItem Text="Login Mode" NavigateUrl="LoginMode.aspx" />
                        <dx:NavBarItem Text="Licensed Users" NavigateUrl="LicensedUsers.aspx" />
                        <dx:NavBarItem Text="Contact Groups" NavigateUrl="ContactGroups.aspx" />
                        <dx:NavBarItem Text="Scan Folders" NavigateUrl="sensors.aspx" />
                    </Items>
                </dx:NavBarGroup>
                <dx:NavBarGroup Text="General">
                    <Items>
                        <dx:NavBarItem Text="Distribution List" NavigateUrl="ContactGroupDetail.aspx" />
                        <dx:NavBarItem Text="Export Contacts" NavigateUrl="ExportRecords.aspx?src=contacts" />
                        <dx:NavBarItem Text="Licence" NavigateUrl="License.aspx" />
                        <dx:NavBarItem Text="Version" NavigateUrl="Version.aspx" />
                    </Items>
                </dx:NavBarGroup>
            </Groups>
        </dx:ASPxNavBar>
    </form>
</body>
</html>
