Imports ZaltaVo.localhost

Partial Public Class ConsumeLog
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Admin check on the current user before any log data is fetched.
        LoginMgr.CheckAdminCurUser(Session, Response, IsCallback)
        Dim service As New Service1
        Dim ds As DataSet = service.getFluidLogDataSet()
        Dim table As DataTable = ds.Tables(0)
        Dim row As DataRow
        For Each row In table.Rows
             ' Each recipient is HTML-encoded and written straight to the response, with nothing
             ' placed between entries.
             Response.Write(Server.HtmlEncode(Convert.ToString(row.Item("recipient"))))
        Next
    End Sub

End Class
