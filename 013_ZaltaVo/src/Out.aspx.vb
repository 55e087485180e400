''' <summary>Logging out: ends the session and goes to the login page.</summary>
Public Class Out
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Session.Abandon()
        Response.Redirect(FlShared.LoginPg)
    End Sub

End Class
