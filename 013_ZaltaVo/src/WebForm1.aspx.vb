''' <summary>
''' Entry page whose load sends every request on to pages/Login.aspx.
''' </summary>
Public Class WebForm1
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Response.Redirect("pages/Login.aspx")
    End Sub

End Class
