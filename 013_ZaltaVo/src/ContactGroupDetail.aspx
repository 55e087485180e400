<%@ Page Inherits="ZaltaVo.ContactGroupDetail" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>ElleVia - Distribution List</title></head>
<body>
    <form id="form1" runat="server">
        <img id="IMG1" runat="server" alt="" />
        <dx:ASPxLabel ID="ASPxLabelMain" runat="server" Text="Distribution List" Font-Bold="true" />
        <asp:Image ID="Image1" runat="server" AlternateText="Add contacts" onclick="SelectPopup.Show(); SelectGridView.PerformCallback('');" />
        <asp:Image ID="Image2" runat="server" AlternateText="Remove" onclick="if (confirm(Embed.Get('DelPrompt'))) DataGridView.PerformCallback('del');" />
        <asp:ImageButton ID="ExportButton" runat="server" AlternateText="Export CSV" />
        <dx:ASPxGridViewExporter ID="DataGridViewExporter" runat="server" GridViewID="DataGridView" />
        <dx:ASPxLabel ID="ASPxLabel1" runat="server" Text="Name" />
        <asp:HiddenField ID="OID" runat="server" />
        <dx:ASPxHiddenField ID="Embed" runat="server" />
        <dx:ASPxTextBox ID="GroupName" runat="server" />
        <dx:ASPxGridView ID="DataGridView" runat="server" KeyFieldName="oid">
            <Columns>
                <dx:GridViewCommandColumn ShowSelectCheckbox="true" />
                <dx:GridViewDataTextColumn FieldName="fullname" Caption="Name" />
                <dx:GridViewDataTextColumn FieldName="firstname" Caption="First Name" Visible="false" />
                <dx:GridViewDataTextColumn FieldName="lastname" Caption="Last Name" Visible="false" />
                <dx:GridViewDataTextColumn FieldName="company" Caption="Company" />
                <dx:GridViewDataTextColumn FieldName="faxno" Caption="Fax no." />
                <dx:GridViewDataTextColumn FieldName="email" Caption="E-mail" />
                <dx:GridViewDataTextColumn Caption="Details"><DataItemTemplate><a href="javascript:EditPopup.Show(); EditPanel.PerformCallback('<%# Eval("oid") %>')">View</a></DataItemTemplate></dx:GridViewDataTextColumn>
            </Columns>
        </dx:ASPxGridView>
        <dx:ASPxButton ID="SaveButton" runat="server" Text="Save" OnClientClick="StatusPanel.PerformCallback('save'); return false;" />
        <dx:ASPxButton ID="ASPxButton1" runat="server" Text="Done" OnClientClick="StatusPanel.PerformCallback('done'); return false;" />
        <asp:Label ID="SaveAfterModifyLabel" runat="server" Text="Save after adding or removing contacts." />
        <dx:ASPxCallbackPanel ID="StatusPanel" runat="server">
            <asp:Label ID="Status" runat="server" EnableViewState="false" />
        </dx:ASPxCallbackPanel>
        <dx:ASPxPopupControl ID="SelectPopup" runat="server" HeaderText="Add Contacts">
            <dx:ASPxGridView ID="SelectGridView" runat="server" KeyFieldName="oid">
                <Columns>
                    <dx:GridViewCommandColumn ShowSelectCheckbox="true" />
                    <dx:GridViewDataTextColumn FieldName="fullname" Caption="Name" />
                    <dx:GridViewDataTextColumn FieldName="company" Caption="Company" />
                    <dx:GridViewDataTextColumn FieldName="faxno" Caption="Fax no." />
                </Columns>
            </dx:ASPxGridView>
            <dx:ASPxButton ID="SelectButton" runat="server" Text="Add" OnClientClick="SelectPopup.Hide(); DataGridView.PerformCallback('sel'); return false;" />
            <dx:ASPxButton ID="ImportCancelButton" runat="server" Text="Cancel" OnClientClick="SelectPopup.Hide(); return false;" />
        </dx:ASPxPopupControl>
        <dx:ASPxPopupControl ID="EditPopup" runat="server" HeaderText="Contact">
            <dx:ASPxCallbackPanel ID="EditPanel" runat="server">
                <table id="ContactTable" runat="server">
                        <tr id="Tr1" runat="server"><td id="Td1" runat="server"><asp:Label ID="FirstNameLabel" runat="server" Text="First name" /></td><td id="Td2" runat="server"><dx:ASPxTextBox ID="FirstName" runat="server" /></td></tr>
                        <tr id="Tr2" runat="server"><td id="Td3" runat="server"><asp:Label ID="LastNameLabel" runat="server" Text="Last name" /></td><td id="Td4" runat="server"><dx:ASPxTextBox ID="LastName" runat="server" /></td></tr>
                        <tr id="Tr3" runat="server"><td id="Td5" runat="server"><asp:Label ID="CompanyLabel" runat="server" Text="Company" /></td><td id="Td6" runat="server"><dx:ASPxTextBox ID="Company" runat="server" /></td></tr>
                        <tr id="Tr4" runat="server"><td id="Td7" runat="server"><asp:Label ID="DepartmentLabel" runat="server" Text="Department" /></td><td id="Td8" runat="server"><dx:ASPxTextBox ID="Department" runat="server" /></td></tr>
                        <tr id="Tr5" runat="server"><td id="Td9" runat="server"><asp:Label ID="TelNoLabel" runat="server" Text="Tel no." /></td><td id="Td10" runat="server"><dx:ASPxTextBox ID="TelNo" runat="server" /></td></tr>
                        <tr id="Tr6" runat="server"><td id="Td11" runat="server"><asp:Label ID="FaxNoLabel" runat="server" Text="Fax no." /></td><td id="Td12" runat="server"><dx:ASPxTextBox ID="FaxNo" runat="server" /></td></tr>
                        <tr id="Tr7" runat="server"><td id="Td13" runat="server"><asp:Label ID="MobileNoLabel" runat="server" Text="Mobile no." /></td><td id="Td14" runat="server"><dx:ASPxTextBox ID="MobileNo" runat="server" /></td></tr>
                        <tr id="Tr8" runat="server"><td id="Td15" runat="server"><asp:Label ID="EmailLabel" runat="server" Text="E-mail" /></td><td id="Td16" runat="server"><dx:ASPxTextBox ID="Email" runat="server" /></td></tr>
                        <tr id="Tr9" runat="server"><td id="Td17" runat="server"><asp:Label ID="CommentsLabel" runat="server" Text="Comments" /></td><td id="Td18" runat="server"><dx:ASPxTextBox ID="Comments" runat="server" /></td></tr>
                        <tr id="Tr10" runat="server"><td id="Td19" runat="server" colspan="2"><dx:ASPxButton ID="CancelButton" runat="server" Text="Close" OnClientClick="EditPopup.Hide(); return false;" /></td></tr>
                </table>
            </dx:ASPxCallbackPanel>
            <dx:ASPxCallbackPanel ID="EditStatusPanel" runat="server">
                <asp:Label ID="EditStatus" runat="server" EnableViewState="false" />
            </dx:ASPxCallbackPanel>
        </dx:ASPxPopupControl>
    </form>
</body>
</html>
