<%@ Page Inherits="ZaltaVo.ShowDocument" %>
<!DOCTYPE html>
<html>
<body>
    <form id="form1" runat="server"></form>
</body>
</html>
