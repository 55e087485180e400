' Trims the navigation bar on each load once LoginMgr has checked the current user. It uses the
' user DataRow and license Hashtable stored in session under User and LicenseInfo. Every removal
' is by index, so it depends on the bar's fixed group order.
Imports FlShared
Imports QuaroRel
Imports FlWeb
Imports ObleTo

Imports DevExpress.Web.ASPxGridView
Imports DevExpress.Web.ASPxEditors
Imports DevExpress.Web.ASPxCallbackPanel
Imports DevExpress.Web.ASPxPopupControl
Imports DevExpress.Web.ASPxClasses
Imports DevExpress.Web.ASPxNavBar

Imports System.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class Menu
    Inherits System.Web.UI.Page

    Private aUserRow As DataRow
    Private aLicenseInfo As Hashtable

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim lShow As Boolean

        '******** Session- & Security-Management ********
        LoginMgr.CheckCurUser(Session, Response, IsCallback)

        aUserRow = CType(Session("User"), DataRow)
        aLicenseInfo = CType(Session("LicenseInfo"), Hashtable)

        ' Without the canproceed flag, four removals at index 0 drop the first four groups, so the
        ' original fifth group becomes index 0 and then loses its first two items.
        If Not aLicenseInfo.Item("canproceed") Then
            Navbar.Groups.RemoveAt(0)
            Navbar.Groups.RemoveAt(0)
            Navbar.Groups.RemoveAt(0)
            Navbar.Groups.RemoveAt(0)
            Navbar.Groups(0).Items.RemoveAt(0)
            Navbar.Groups(0).Items.RemoveAt(0)
        Else
            lShow = (aUserRow("usertype") = "AD")
            If lShow Then
                Navbar.Groups(4).Items.RemoveAt(1)
            End If

            ' Indexes shift after each removal. RemoveAt(0) drops the original first group, then
            ' RemoveAt(1) twice drops the original third and fourth, leaving the original second
            ' group at index 0 to be expanded.
            lShow = (aUserRow("userrole") = "Normal" Or aUserRow("userrole") = "Supervisor")
            If lShow Then
                Navbar.Groups.RemoveAt(0)
                Navbar.Groups.RemoveAt(1)
                Navbar.Groups.RemoveAt(1)

                Navbar.Groups(0).Expanded = True
            Else
            End If
        End If
    End Sub

End Class
