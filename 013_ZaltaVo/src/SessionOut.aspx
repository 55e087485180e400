<%@ Page Inherits="ZaltaVo.SessionOut" %>
<!DOCTYPE html>
<html>
<head><title>ElleVia</title></head>
<body>
    <form id="form1" runat="server">
        <p>Your session has ended. <a href="Login.aspx" target="_top">Log in</a> again.</p>
    </form>
</body>
</html>
