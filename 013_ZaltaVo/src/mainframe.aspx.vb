''' <summary>
''' Sets the page title on load, and runs the current-user check only if that step throws.
''' </summary>
Public Class _MainFrame
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            Page.Title = "ElleVia"
        Catch ex As Exception
            LoginMgr.CheckCurUser(Session, Response, IsCallback)
        End Try
    End Sub
End Class
