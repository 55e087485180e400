' An admin page lists file-extension conversion rules in a grid, edits one rule at a time in
' callback panels, and stores one HTML conversion setting. Page_Load checks admin rights on every
' request, and Display binds the grid and loads the conversion setting only on the first GET.
' After that, DataGridView_AfterPerformCallback rebinds the grid on each grid callback. The two
' status panels share one pattern: a "clear" parameter wipes the status text and any other
' parameter saves. DisplayRecord fills the hidden OID field, which SaveRecord later uses to find
' the row to update.
Imports QuaroRel, FlShared
Imports FlWeb
Imports System.Data
Imports DevExpress.Web
Imports DevExpress

Imports DevExpress.Web.Data

Public Class DocConversion
    Inherits System.Web.UI.Page

    Dim aConfigDB As New FlShared.ConfigDB
    Dim aDT As DataTable
    Dim aRow As DataRow

    Dim aTable As String = "fl_conversion"
    ''' <summary>
    ''' The row whose oid equals DEFAULT_DOC_OID (1) always shows the first action in the editor,
    ''' whatever fileaction it stores.
    ''' </summary>
    Const COL_OID As String = "oid", COL_FILEEXT As String = "fileext", DEFAULT_DOC_OID As Long = 1
    ''' <summary>
    ''' Only the first row of this table is read, so it works as a single settings record.
    ''' </summary>
    Dim aHTMLConvertTable As String = "fl_htmlconvert"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            LoginMgr.CheckAdminCurUser(Session, Response, IsCallback)

            Localizer.AddDelPrompt(Embed)

            If Not IsPostBack And Not IsCallback Then
                Display()
            End If

        Catch ex As Exception
            UtilDevex.ShowEx(DataGridView, ex)
        End Try
    End Sub

    Sub Display()
        Try
            UtilDevex.PopulateGridView(DataGridView, aConfigDB.GetDTSort(aTable, "fileext"), "oid")

            ' The value -1 stays in place when the table has no rows, so SaveHtmlConvertRecord
            ' finds nothing to update.
            HtmlConvertOID.Value = "-1"

            aRow = aConfigDB.GetFirstRow(aHTMLConvertTable)

            If aRow IsNot Nothing Then
                HtmlConvertOID.Value = aRow.Item("oid")

                ' A null or empty converttype selects the first item. Otherwise the stored number
                ' is used directly as the index, so a stored 2 selects the third item.
                If FixNull(aRow.Item("converttype")) = "" Then
                    ConvertType.SelectedIndex = 0
                Else
                    ConvertType.SelectedIndex = aRow.Item("converttype")
                End If
            End If

        Catch ex As Exception
            UtilDevex.ShowEx(DataGridView, ex)
        End Try
    End Sub

    Sub DisplayRecord(ByVal inOID As Long)
        Try
            aRow = aConfigDB.GetRowByOID(aTable, inOID)

            If aRow IsNot Nothing Then
                OID.Value = aRow.Item(COL_OID)
                FileExt.Text = FixNull(aRow.Item(COL_FILEEXT))

                If inOID = DEFAULT_DOC_OID Then
                    ActionList.SelectedIndex = 0
                Else
                    Dim aItems As DevExpress.Web.ASPxEditors.ListEditItem
                    ' Items are matched on fileaction. If no item matches, the list keeps its
                    ' current selection.
                    For Each aItems In ActionList.Items
                        If aItems.Value = aRow.Item("fileaction") Then
                            ActionList.SelectedItem = aItems
                            Exit For
                        End If
                    Next
                End If

            Else
                EditStatus.text = Resources.MainResource.NoDataReturned
                SaveButton.Visible = False
                ActionList.SelectedIndex = 0
            End If

        Catch ex As Exception
            UtilDevex.ShowEx(EditStatus, ex, Resources.MainResource.ErrorColon)
            SaveButton.Visible = False
        End Try
    End Sub

    Sub SaveRecord()
        Try
            ' cpClose is cleared first, so the client closes the editor only when execution
            ' reaches the line that sets it to "1". That happens even when no row was found for
            ' the OID.
            EditStatusPanel.JSProperties.Item("cpClose") = ""

            ' The duplicate check skips the row being edited. For example, saving oid 5 with an
            ' extension that only oid 5 already uses still passes.
            If (aConfigDB.IsNotDuplicated(aTable, COL_FILEEXT, Trim(FileExt.Text), COL_OID, OID.Value)) Then
                aDT = aConfigDB.GetDTByOID(aTable, OID.Value)

                If aDT.Rows.Count > 0 Then
                    aRow = aDT.Rows(0)

                    aRow.BeginEdit()
                    ' The extension is trimmed and stored in upper case.
                    aRow.Item(COL_FILEEXT) = Trim(CStr(FileExt.Text)).ToUpper
                    aRow.Item("fileaction") = ActionList.Value
                    aRow.EndEdit()

                    aConfigDB.UpdateDT(aDT)
                End If

                EditStatusPanel.JSProperties.Item("cpClose") = "1"

            Else
                ' cpClose stays empty here, so the edit dialog remains open and shows this
                ' message.
                EditStatus.text = "Error: File extension already in use"
            End If

        Catch ex As Exception
            UtilDevex.ShowEx(EditStatus, ex, Resources.MainResource.ErrorColon)
        End Try
    End Sub

    Protected Sub EditPanel_Callback(ByVal source As Object, ByVal e As DevExpress.Web.ASPxClasses.CallbackEventArgsBase) Handles EditPanel.Callback
        ' The callback parameter is the oid of the row to edit. A value that is not numeric makes
        ' CLng throw, and this handler does not catch that.
        DisplayRecord(CLng(e.Parameter))
    End Sub

    Protected Sub EditStatusPanel_Callback(ByVal source As Object, ByVal e As DevExpress.Web.ASPxClasses.CallbackEventArgsBase) Handles EditStatusPanel.Callback
        If e.Parameter = "clear" Then
            UtilDevex.ClearText(EditStatus)
        Else
            SaveRecord()
        End If
    End Sub

    Private Sub DataGridView_AfterPerformCallback(ByVal sender As Object, ByVal e As DevExpress.Web.ASPxGridView.ASPxGridViewAfterPerformCallbackEventArgs) Handles DataGridView.AfterPerformCallback
        ' The page does not rebind on callbacks, so the grid is repopulated after each one.
        Display()
    End Sub

    Private Sub DataGridView_CustomCallback(ByVal sender As Object, ByVal e As DevExpress.Web.ASPxGridView.ASPxGridViewCustomCallbackEventArgs) Handles DataGridView.CustomCallback
        If e.Parameters = "del" Then
            ' A "del" parameter deletes every selected key in one call, then clears the selection
            ' so the deleted keys are not reused.
            aConfigDB.DeleteListByOID(aTable, UtilDevex.GetGridSelectedKeyStr(DataGridView))
            DataGridView.Selection.UnselectAll()
        End If
    End Sub

    Private Sub DataGridView_RowDeleting(sender As Object, e As ASPxDataDeletingEventArgs) Handles DataGridView.RowDeleting
        aConfigDB.DeleteListByOID(aTable, e.Keys(0).ToString)
        ' The row has already been deleted through ConfigDB, so cancelling stops the grid from
        ' running its own delete.
        e.Cancel = True
    End Sub

    Private Sub DataGridView_CustomColumnDisplayText(sender As Object, e As DevExpress.Web.ASPxGridView.ASPxGridViewColumnDisplayTextEventArgs) Handles DataGridView.CustomColumnDisplayText
        If e.Column.FieldName = "fileaction" Then
            ' Stored values 0, 1 and 2 show as Ignore, Allow and Block. Any other value keeps its
            ' default text.
            Select Case e.Value
                Case 0
                    e.DisplayText = Resources.MainResource.Ignore
                Case 1
                    e.DisplayText = Resources.MainResource.Allow
                Case 2
                    e.DisplayText = Resources.MainResource.Block
            End Select
        End If
    End Sub

    Protected Sub StatusPanel_Callback(ByVal source As Object, ByVal e As DevExpress.Web.ASPxClasses.CallbackEventArgsBase) Handles StatusPanel.Callback
        If e.Parameter = "clear" Then
            UtilDevex.ClearText(Status)
        Else
            SaveHtmlConvertRecord()
        End If
    End Sub

    Sub SaveHtmlConvertRecord()
        Try
            ' HtmlConvertOID was set by Display on the first page load.
            aDT = aConfigDB.GetDTByOID(aHTMLConvertTable, HtmlConvertOID.Value)

            If aDT.Rows.Count > 0 Then
                aRow = aDT.Rows(0)

                aRow.BeginEdit()
                aRow.Item("converttype") = ConvertType.Value
                aRow.EndEdit()

                aConfigDB.UpdateDT(aDT)
                Status.Text = Resources.MainResource.DataSaved
            Else
                Status.Text = Resources.MainResource.NoDataReturned
            End If

        Catch ex As Exception
            UtilDevex.ShowEx(Status, ex, Resources.MainResource.ErrorColon)
        End Try
    End Sub

End Class
