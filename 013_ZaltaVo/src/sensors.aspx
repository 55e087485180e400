<%@ Page Inherits="ZaltaVo.Sensors" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>ElleVia - Scan Folders</title></head>
<body>
    <form id="form1" runat="server">
        <dx:ASPxLabel ID="ASPxLabel1" runat="server" Text="Scan Folders" Font-Bold="true" />
        <dx:ASPxTabControl ID="ASPxTabControl1" runat="server">
            <dx:ASPxLabel ID="ASPxLabel4" runat="server" Text="Scan folders" /> | <a href="ScanFolderAvail.aspx">Availability</a>
        </dx:ASPxTabControl>
        <dx:ASPxGridView ID="DataGridView" runat="server" KeyFieldName="oid">
            <Columns>
                <dx:GridViewCommandColumn ShowDeleteButton="true" />
                <dx:GridViewDataTextColumn FieldName="sensorname" Caption="Name" />
                <dx:GridViewDataTextColumn FieldName="statusactive" Caption="Active" />
                <dx:GridViewDataTextColumn FieldName="srcfolder" Caption="Folder" />
                <dx:GridViewDataTextColumn FieldName="srcextension" Caption="Files" />
                <dx:GridViewDataTextColumn FieldName="destrecipientemail" Caption="Mail To" />
            </Columns>
        </dx:ASPxGridView>
    </form>
</body>
</html>
