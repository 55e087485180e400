<%@ Page Inherits="ZaltaVo.ShowImportSample" %>
