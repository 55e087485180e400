' Sends a logged-in user on to License.aspx when the session license info does not allow
' proceeding, otherwise to DashBoard.aspx for the Admin role or FMInLog.aspx for others.
Imports System.Collections
Imports System.Data

Partial Public Class RightPage
	Inherits System.Web.UI.Page

    Dim aLicenseInfo As Hashtable

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        LoginMgr.CheckCurUser(Session, Response, IsCallback)

        aLicenseInfo = Session("LicenseInfo")
        ' The license check comes first, so an unlicensed admin still lands on License.aspx.
        If Not aLicenseInfo("canproceed") Then
            Response.Redirect("License.aspx")
            Exit Sub
        End If

        Dim aUserRow As DataRow = Session("User")
        If aUserRow("userrole") = "Admin" Then
            Response.Redirect("DashBoard.aspx")
        Else
            Response.Redirect("FMInLog.aspx")
        End If
    End Sub

End Class
