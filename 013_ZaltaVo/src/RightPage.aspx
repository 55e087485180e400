<%@ Page Inherits="ZaltaVo.RightPage" %>
<!DOCTYPE html>
<html>
<head><title>ElleVia</title></head>
<body>
    <form id="form1" runat="server"></form>
</body>
</html>
