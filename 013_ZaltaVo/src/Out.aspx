<%@ Page Inherits="ZaltaVo.Out" %>
