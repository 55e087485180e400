<%@ Page Inherits="ZaltaVo.ReceiveUpload" ValidateRequest="false" %>
<!DOCTYPE html>
<html>
<body>
    <form id="form1" runat="server"></form>
</body>
</html>
