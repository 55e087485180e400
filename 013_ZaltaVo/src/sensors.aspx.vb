' Admin page that lists fl_scanfolder rows sorted by sensor name in a grid keyed on oid. Page_Load
' checks admin access and binds on first load, and each grid callback rebinds. Deletes go straight
' to the table by OID.
Imports FlShared
Imports FlWeb

Public Class Sensors
    Inherits System.Web.UI.Page
    Private aConfigDB As New FlShared.ConfigDB
    Private aDT As DataTable
    Private aRow As DataRow
    Private aTable As String = "fl_scanfolder"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            LoginMgr.CheckAdminCurUser(Session, Response, IsCallback)
            If Not IsPostBack And Not IsCallback Then
                Display()
            End If
        Catch ex As Exception
            UtilDevex.ShowEx(DataGridView, ex)
        End Try
    End Sub

    Public Sub Display()
        Try
            UtilDevex.PopulateGridView(DataGridView, aConfigDB.GetDTSort(aTable, "sensorname"), "oid")
        Catch ex As Exception
            UtilDevex.ShowEx(DataGridView, ex)
        End Try
    End Sub

    Private Sub DataGridView_AfterPerformCallback(sender As Object, e As DevExpress.Web.ASPxGridView.ASPxGridViewAfterPerformCallbackEventArgs) Handles DataGridView.AfterPerformCallback
        Display()
    End Sub

    Private Sub DataGridView_RowDeleting(sender As Object, e As DevExpress.Web.Data.ASPxDataDeletingEventArgs) Handles DataGridView.RowDeleting
        aConfigDB.DeleteListByOID(aTable, e.Keys(0).ToString)
        ' Cancelling stops the grid from running its own delete after the row is already removed,
        ' and the rebind after the callback shows the current table.
        e.Cancel = True
    End Sub

End Class
