<%@ Page Inherits="ZaltaVo.LoginTasks" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Login</title></head>
<body>
    <form id="form1" runat="server">
        <span id="statusSpan" runat="server"><asp:Label ID="Status" runat="server" /></span>
    </form>
</body>
</html>
