<%@ Page Inherits="ZaltaVo.sendmsg" %>
