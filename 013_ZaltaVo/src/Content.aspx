<%@ Page Inherits="ZaltaVo.Content" %>
<!DOCTYPE html>
<html>
<head><title>ElleVia</title></head>
<body>
    <form id="form1" runat="server"></form>
</body>
</html>
