<%@ Page Inherits="ZaltaVo.ManageUser" %>
<!DOCTYPE html>
<html>
<head><title>Users</title></head>
<body>
    <form id="form1" runat="server">
        <h3>Users</h3>
        <dx:ASPxHyperLink ID="HelpLink" runat="server" Text="Help" NavigateUrl="javascript:HelpPopup.Show()" />
        <dx:ASPxButtonEdit ID="ASPxButtonEdit1" runat="server" Visible="false" />
        <dx:ASPxGridView ID="DataGridView" runat="server" KeyFieldName="oid">
            <Columns>
                <dx:GridViewCommandColumn ShowSelectCheckbox="true" ShowNewButton="true" ShowEditButton="true" ShowDeleteButton="true" />
                <dx:GridViewDataTextColumn FieldName="oid" Caption="ID" />
                <dx:GridViewDataTextColumn FieldName="userid" Caption="User ID" />
                <dx:GridViewDataTextColumn FieldName="pwd" Caption="Password" />
                <dx:GridViewDataTextColumn FieldName="username" Caption="Name" />
                <dx:GridViewDataTextColumn FieldName="email" Caption="E-mail" />
                <dx:GridViewDataTextColumn FieldName="userrole" Caption="Role (Admin, Normal)" />
                <dx:GridViewDataComboBoxColumn FieldName="transmissionOid" Caption="Transmission option" />
                <dx:GridViewDataTextColumn FieldName="TransmissionGpName" Caption="Group" />
                <dx:GridViewDataTextColumn FieldName="avail_credit" Caption="Available credit" />
                <dx:GridViewDataTextColumn FieldName="used_credit" Caption="Used credit" />
                <dx:GridViewDataCheckColumn FieldName="bound_credit" Caption="Bound to credit" />
            </Columns>
        </dx:ASPxGridView>
        <input type="button" value="Delete selected" onclick="DataGridView.PerformCallback('del')" />
        <a href="javascript:ASPxPopupControl1.Show()">Change password of the row in edit</a>
        <asp:Label ID="Status" runat="server" />
        <dx:ASPxPopupControl ID="ASPxPopupControl1" runat="server" ClientInstanceName="ASPxPopupControl1" HeaderText="Change password">
            <dx:PopupControlContentControl ID="Popupcontrolcontentcontrol1" runat="server">
                New password <dx:ASPxTextBox ID="npsw" runat="server" Password="true" />
                Confirm <dx:ASPxTextBox ID="cnpsw" runat="server" Password="true" />
                <dx:ASPxButton ID="confirmButton" runat="server" Text="OK" />
            </dx:PopupControlContentControl>
        </dx:ASPxPopupControl>
        <dx:ASPxPopupControl ID="HelpPopup" runat="server" ClientInstanceName="HelpPopup" HeaderText="Help">Users of the SMS gateway, up to the number the licence allows.</dx:ASPxPopupControl>
    </form>
</body>
</html>
