<%@ Page Inherits="ZaltaVo.ShowDocUpload" %>
<!DOCTYPE html>
<html>
<body>
    <form id="form1" runat="server"></form>
</body>
</html>
