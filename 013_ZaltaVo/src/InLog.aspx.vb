Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports DevExpress.Web.ASPxEditors
Imports DevExpress.Web.Data
Imports DevExpress.Web.ASPxGridView
Imports ZaltaVo.UtilWeb
Imports System.Web.HttpServerUtility
Imports ZaltaVo.UtilConstants

Partial Public Class InLog
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Serves both the single-row delete and the bulk delete, so both paths go through DeleteSMSIn;
    ''' aDT holds the table from the most recent GetSMSIn call.
    ''' </summary>
    Private aMgr As New LogMgr
    Private aDT As DataTable
    ''' <summary>
    ''' The grid is rebound on every request, postbacks included, so it has its data source before
    ''' the delete, callback and export handlers run.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If WEB_SESSION Then
            aSessionUser = Session("User")
            If aSessionUser Is Nothing Then Response.Redirect("Out.aspx")
        End If
        Try
            Display()
        Catch ex As Exception
            ShowEx(Status, ex)
        End Try
    End Sub
    ''' <summary>
    ''' KeyFieldName "oid" makes the grid's row keys the oid column, which e.Values("oid") and the
    ''' selected-key helper in the callback depend on.
    ''' </summary>
    Private Sub Display()
        Try
            aDT = aMgr.GetSMSIn()
            DataGridView.DataSource = aDT
            DataGridView.KeyFieldName = "oid"
            DataGridView.DataBind()
        Catch ex As Exception
            ShowEx(Status, ex)
        End Try
    End Sub
    ''' <summary>
    ''' The manager has already removed the row, so e.Cancel stops the grid from deleting from its
    ''' own bound DataTable. CancelEdit leaves edit mode, and Display reloads so the row disappears.
    ''' </summary>
    Protected Sub DataGridView_RowDeleting(sender As Object, e As DevExpress.Web.Data.ASPxDataDeletingEventArgs) Handles DataGridView.RowDeleting

        DeleteData(e)
        e.Cancel = True
        DataGridView.CancelEdit()
        Display()

    End Sub
    Protected Sub DeleteData(e As DevExpress.Web.Data.ASPxDataDeletingEventArgs)
        Try
            aMgr.DeleteSMSIn(e.Values("oid"))
        Catch ex As Exception
            ShowEx(Status, ex)
        End Try

    End Sub
    ''' <summary>
    ''' Only the "del" parameter acts: the selected rows' keys, joined into one string by
    ''' GetGridSelectedKeyStr, go to DeleteSMSIn, and any other parameter is ignored.
    ''' </summary>
    Private Sub DataGridView_CustomCallback(sender As Object, e As DevExpress.Web.ASPxGridView.ASPxGridViewCustomCallbackEventArgs) Handles DataGridView.CustomCallback
        If e.Parameters = "del" Then
            aMgr.DeleteSMSIn(FlWeb.UtilDevex.GetGridSelectedKeyStr(DataGridView))
        End If
    End Sub

    ''' <summary>
    ''' Rebinding after each callback lets the grid the client receives reflect a bulk delete.
    ''' </summary>
    Private Sub DataGridView_AfterPerformCallback(sender As Object, e As DevExpress.Web.ASPxGridView.ASPxGridViewAfterPerformCallbackEventArgs) Handles DataGridView.AfterPerformCallback
        Display()
    End Sub

    Protected Sub ASPxButtonEdit1_TextChanged(sender As Object, e As EventArgs) Handles ASPxButtonEdit1.TextChanged

    End Sub


    ''' <summary>
    ''' Display runs before writing so the exporter's grid has rows. When CSVAllCheck is ticked the
    ''' export row type is set to All.
    ''' </summary>
    Protected Sub ExportCSVButton_Click(sender As Object, e As EventArgs) Handles ExportCSVButton.Click
        If CSVAllCheck.Value Then GridViewExporter.ExportedRowType = DevExpress.Web.ASPxGridView.Export.GridViewExportedRowType.All
        Display()
        GridViewExporter.WriteCsvToResponse()
    End Sub

    Protected Sub ExportPDFButton_Click(sender As Object, e As EventArgs) Handles ExportPDFButton.Click
        ' The PDF export reads the same CSVAllCheck box as the CSV export.
        If CSVAllCheck.Value Then GridViewExporter.ExportedRowType = DevExpress.Web.ASPxGridView.Export.GridViewExportedRowType.All
        Display()
        GridViewExporter.WritePdfToResponse()
    End Sub
End Class
