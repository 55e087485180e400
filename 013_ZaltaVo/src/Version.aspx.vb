Imports FlWeb

Public Class Version
    Inherits System.Web.UI.Page

    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents ASPxLabel5 As Global.DevExpress.Web.ASPxEditors.ASPxLabel
    Protected WithEvents ASPxRoundPanel1 As Global.DevExpress.Web.ASPxRoundPanel.ASPxRoundPanel
    Protected WithEvents ASPxLabel2 As Global.DevExpress.Web.ASPxEditors.ASPxLabel
    Protected WithEvents ProductNameLabel As Global.DevExpress.Web.ASPxEditors.ASPxLabel
    Protected WithEvents ASPxLabel1 As Global.DevExpress.Web.ASPxEditors.ASPxLabel
    Protected WithEvents CompanyNameLabel As Global.DevExpress.Web.ASPxEditors.ASPxLabel
    Protected WithEvents ASPxLabel3 As Global.DevExpress.Web.ASPxEditors.ASPxLabel
    Protected WithEvents CompanyURLLabel As Global.DevExpress.Web.ASPxEditors.ASPxLabel
    Protected WithEvents ASPxLabel4 As Global.DevExpress.Web.ASPxEditors.ASPxLabel
    Protected WithEvents ProductVersionLabel As Global.DevExpress.Web.ASPxEditors.ASPxLabel
    Protected WithEvents ASPxLabel6 As Global.DevExpress.Web.ASPxEditors.ASPxLabel
    Protected WithEvents ProductBuildLabel As Global.DevExpress.Web.ASPxEditors.ASPxLabel
    ''' <summary>
    ''' Status is where the Catch block below reports errors.
    ''' </summary>
    Protected WithEvents Status As Global.System.Web.UI.WebControls.Label

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' The login check runs first. If anything in the Try throws, the remaining labels keep
            ' their markup text and the error appears in Status.
            LoginMgr.CheckCurUser(Session, Response, IsCallback)
            ' The product details are hard-coded literals rather than read from the assembly, so
            ' they must be edited here whenever the release changes.
            ProductNameLabel.Text = "ElleVia"
            CompanyNameLabel.Text = "Sample Vendor Company"
            CompanyURLLabel.Text = "http://www.vendor.example"
            ProductVersionLabel.Text = "2.1"
            ProductBuildLabel.Text = "20110325"
        Catch ex As Exception
            ' ShowEx receives the Status label, the exception and the ErrorColon resource text.
            UtilDevex.ShowEx(Status, ex, Resources.MainResource.ErrorColon)
        End Try
    End Sub

End Class
