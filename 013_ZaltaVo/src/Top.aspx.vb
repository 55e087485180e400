' Shows the session user's name in NameLabel, and redirects to Out.aspx when the session holds no
' user.
Imports ObleTo

Partial Class Top
    Inherits System.Web.UI.Page

    Private aUser As User

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If UtilConstants.WEB_SESSION Then
            aUser = CType(Session.Item("User"), User)
            If aUser Is Nothing Then
                Response.Redirect("Out.aspx")
            End If
            ' This runs only when WEB_SESSION is set. Otherwise the label keeps its markup text.
            NameLabel.Text = "User: " & aUser.UserName
        End If

    End Sub
End Class
