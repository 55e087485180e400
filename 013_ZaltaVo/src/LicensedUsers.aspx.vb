Imports DevExpress.Web.ASPxEditors
Imports FlShared
Imports ObleTo
Imports FlWeb
Imports ZaltaVo.Resources

Public Class LicensedUsers
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' Only admin users may stay on this page; the check also runs on callbacks, and any
            ' exception is shown in the Status label.
            LoginMgr.CheckAdminCurUser(Session, Response, Page.IsCallback)
        Catch ex As Exception
            UtilDevex.ShowEx(Status, ex, MainResource.ErrorColon)
        End Try
    End Sub

End Class
