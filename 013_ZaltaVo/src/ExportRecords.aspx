<%@ Page Inherits="ZaltaVo.ExportRecords" %>
<!DOCTYPE html>
<html>
<head><title>ElleVia - Export</title></head>
<body>
    <form id="form1" runat="server"></form>
</body>
</html>
