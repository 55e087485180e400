' Shows printers stored in the fl_printer table in one grid. A second grid offers printers
' installed on the web server that are not yet stored, so they can be imported. Display and
' DisplayImport refill each grid after its callbacks, so deletions and imports appear on the next
' round trip. A grid custom callback with parameter del deletes rows. A callback panel inserts the
' selected names and reports success to the client through cpClose.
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

Partial Public Class Printers
    Inherits System.Web.UI.Page

    Private aConfigDB As New FlShared.ConfigDB
    Private aDT As DataTable
    Private aRow As DataRow
    ''' <summary>
    ''' Table name shared by every read, delete and insert on this page.
    ''' </summary>
    Private aTable As String = "fl_printer"


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            LoginMgr.CheckAdminCurUser(Session, Response, IsCallback)
            Localizer.AddDelPrompt(Embed)

            ' Binds the grid only on the first plain request; on callbacks it is refilled by
            ' AfterPerformCallback instead.
            If Not IsPostBack And Not IsCallback Then
                Display()
            End If

        Catch ex As Exception
            UtilDevex.ShowEx(DataGridView, ex)
        End Try
    End Sub

    Public Sub Display()
        Try
            UtilDevex.PopulateGridView(DataGridView, aConfigDB.GetDTSort(aTable, "printername"), "oid")
        Catch ex As Exception
            UtilDevex.ShowEx(DataGridView, ex)
        End Try
    End Sub

    Private Sub DataGridView_AfterPerformCallback(ByVal sender As Object, ByVal e As DevExpress.Web.ASPxGridView.ASPxGridViewAfterPerformCallbackEventArgs) Handles DataGridView.AfterPerformCallback
        Display()
    End Sub


    Private Sub DataGridView_CustomCallback(ByVal sender As Object, ByVal e As DevExpress.Web.ASPxGridView.ASPxGridViewCustomCallbackEventArgs) Handles DataGridView.CustomCallback
        Dim lUserRow As DataRow = CType(Session("User"), DataRow)

        ' Deletes the rows whose selected oid keys are joined into one string by
        ' GetGridSelectedKeyStr, then clears the selection before the grid is refilled.
        If e.Parameters = "del" Then
            aConfigDB.DeleteList(aTable, "oid", UtilDevex.GetGridSelectedKeyStr(DataGridView), "")
            DataGridView.Selection.UnselectAll()
        End If
    End Sub

    Public Sub DisplayImport()
        Dim lDT As DataTable
        Dim lPrinterName As String

        Try
            lDT = New DataTable
            aDT = aConfigDB.GetDTSort(aTable, "printername")

            lDT.Columns.Add("printername")
            For Each lPrinterName In System.Drawing.Printing.PrinterSettings.InstalledPrinters
                ' Keeps only printers with no stored row of the same name; the name is quoted
                ' before it goes into the Select filter, so each installed printer already in the
                ' table is skipped.
                If aDT.Select("printername = " & UtilCommon.Quoted(lPrinterName)).Length = 0 Then
                    aRow = lDT.NewRow
                    aRow("printername") = lPrinterName
                    lDT.Rows.Add(aRow)
                End If
            Next

            ' With no new printers the grid is not bound and instead shows the no-data text as its
            ' empty-row message.
            If lDT.Rows.Count > 0 Then
                UtilDevex.PopulateGridView(ImportGridView, lDT, "printername")
            Else
                ImportGridView.SettingsText.EmptyDataRow = ZaltaVo.Resources.MainResource.NoDataReturned
            End If
        Catch ex As Exception
            UtilDevex.ShowEx(ImportGridView, ex)
        End Try
    End Sub

    Private Sub ImportGridView_AfterPerformCallback(ByVal sender As Object, ByVal e As DevExpress.Web.ASPxGridView.ASPxGridViewAfterPerformCallbackEventArgs) Handles ImportGridView.AfterPerformCallback
        DisplayImport()
    End Sub

    Protected Sub ImportStatusPanel_Callback(source As Object, e As DevExpress.Web.ASPxClasses.CallbackEventArgsBase) Handles ImportStatusPanel.Callback
        Dim lPrinterName As String

        ' The clear parameter only empties the status text; any other parameter imports the rows
        ' selected in the import grid.
        If e.Parameter = "clear" Then
            UtilDevex.ClearText(ImportStatus)
        Else
            ' cpClose is reset to empty on every import callback and set to 1 only after rows were
            ' saved, so the client can tell whether anything was written.
            ImportStatusPanel.JSProperties("cpClose") = ""
            If ImportGridView.GetSelectedFieldValues("printername") IsNot Nothing Then
                If ImportGridView.GetSelectedFieldValues("printername").Count > 0 Then
                    ' Starts from an empty table with the config table's layout, adds one row per
                    ' selected name and saves them all in a single UpdateDT call.
                    aDT = aConfigDB.GetEmptyDT(aTable, "oid")

                    For Each lPrinterName In ImportGridView.GetSelectedFieldValues("printername")
                        aRow = aDT.NewRow
                        aRow("printername") = lPrinterName
                        aRow.EndEdit()
                        aDT.Rows.Add(aRow)
                    Next

                    aConfigDB.UpdateDT(aDT)
                    ImportStatusPanel.JSProperties("cpClose") = "1"
                End If
            End If
        End If
    End Sub

End Class
