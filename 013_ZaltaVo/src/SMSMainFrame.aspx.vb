' Sets the page title on each load of the main frame.
Imports System.Web.UI

Public Class MainFrame
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Page.Title = "Fluid SMS Gateway 2.0"
    End Sub

End Class
