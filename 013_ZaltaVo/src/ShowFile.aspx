<%@ Page Inherits="ZaltaVo.ShowFile" %>
<!DOCTYPE html>
<html>
<head><title>ElleVia - File</title></head>
<body>
    <form id="form1" runat="server"></form>
</body>
</html>
