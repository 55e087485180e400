<%@ Page Inherits="ZaltaVo.Test" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Test</title></head>
<body><form id="form1" runat="server"></form></body>
</html>
