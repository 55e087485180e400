<%@ Page Inherits="ZaltaVo.FMSendSMS" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Send SMS</title></head>
<body>
    <form id="form1" runat="server">
        <dx:ASPxLabel ID="ASPxLabel6" runat="server" Text="Send SMS" Font-Bold="true" />
        <dx:ASPxTabControl ID="ASPxTabControl1" runat="server"><a href="Out.aspx">Log out</a></dx:ASPxTabControl>
        <dx:ASPxRoundPanel ID="ASPxRoundPanel1" runat="server">
            <table>
                <tr><td><dx:ASPxLabel ID="ASPxLabel2" runat="server" Text="Mobile numbers" /></td>
                    <td><dx:ASPxTextBox ID="Nos" runat="server" Width="300" /> <dx:ASPxLabel ID="ASPxLabel9" runat="server" Text="separated by ;" /></td></tr>
                <tr><td><dx:ASPxLabel ID="ASPxLabel10" runat="server" Text="Group" /></td><td><dx:ASPxComboBox ID="MainGroupList" runat="server" /></td></tr>
                <tr><td><dx:ASPxLabel ID="ASPxLabel1" runat="server" Text="Contacts" /></td>
                    <td><dx:ASPxButton ID="DisplayPopupButton" runat="server" Text="Select..." OnClientClick="SelectPopup.Show(); SelectGridView.PerformCallback(''); return false;" />
                        <dx:ASPxButton ID="ClearSelectedButton" runat="server" Text="Clear" OnClientClick="DisplayPanel.PerformCallback('clear'); return false;" />
                        <dx:ASPxCallbackPanel ID="DisplayPanel" runat="server">
                            <dx:ASPxGridView ID="DisplayGridView" runat="server">
                                <Columns>
                                    <dx:GridViewDataTextColumn FieldName="firstname" Caption="First name" />
                                    <dx:GridViewDataTextColumn FieldName="lastname" Caption="Last name" />
                                    <dx:GridViewDataTextColumn FieldName="mobileno" Caption="Mobile" />
                                </Columns>
                            </dx:ASPxGridView>
                        </dx:ASPxCallbackPanel></td></tr>
                <tr><td><dx:ASPxLabel ID="ASPxLabel4" runat="server" Text="Message" /></td><td><dx:ASPxMemo ID="Content" runat="server" Rows="5" Columns="50" /></td></tr>
                <tr><td><dx:ASPxLabel ID="ASPxLabel7" runat="server" Text="From" /></td><td><dx:ASPxLabel ID="SenderEmail" runat="server" /></td></tr>
            </table>
            <dx:ASPxButton ID="SendButton" runat="server" Text="Send" OnClientClick="StatusPanel.PerformCallback('send'); return false;" />
            <dx:ASPxCallbackPanel ID="StatusPanel" runat="server"><asp:Label ID="Status" runat="server" /></dx:ASPxCallbackPanel>
        </dx:ASPxRoundPanel>
        <dx:ASPxPopupControl ID="SelectPopup" runat="server" ClientInstanceName="SelectPopup" HeaderText="Select contacts">
            <dx:PopupControlContentControl ID="PopupControlContentControl1" runat="server">
                <dx:ASPxLabel ID="ASPxLabel8" runat="server" Text="Group" />
                <dx:ASPxComboBox ID="ContactGroupList" runat="server" onchange="SelectGridView.PerformCallback('')" />
                <dx:ASPxGridView ID="SelectGridView" runat="server" KeyFieldName="oid">
                    <Columns>
                        <dx:GridViewCommandColumn ShowSelectCheckbox="true" />
                        <dx:GridViewDataTextColumn FieldName="firstname" Caption="First name" />
                        <dx:GridViewDataTextColumn FieldName="lastname" Caption="Last name" />
                        <dx:GridViewDataTextColumn FieldName="company" Caption="Company" />
                        <dx:GridViewDataTextColumn FieldName="mobileno" Caption="Mobile" />
                    </Columns>
                </dx:ASPxGridView>
                <dx:ASPxButton ID="SelectButton" runat="server" Text="Select" OnClientClick="SelectPopup.Hide(); DisplayPanel.PerformCallback('sel'); return false;" />
                <dx:ASPxButton ID="ImportCancelButton" runat="server" Text="Cancel" OnClientClick="SelectPopup.Hide(); return false;" />
            </dx:PopupControlContentControl>
        </dx:ASPxPopupControl>
    </form>
</body>
</html>
