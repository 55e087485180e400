' Admin page that lists cover page files and edits, for each file, which users it is assigned to
' and whether it is the default. The main grid lists files, and the EditPanel callback loads one
' file into the editor along with a grid of all users. The EditStatusPanel callback saves by
' deleting every row stored under the old file name and inserting one row per selected user. The
' grid's "del" callback removes the selected files. The aDT and aRow fields are shared scratch
' state that several methods overwrite.
Imports FlShared
Imports QuaroRel
Imports FlWeb
Imports DevExpress.Web.ASPxCallbackPanel
Imports DevExpress.Web.ASPxClasses
Imports DevExpress.Web.ASPxEditors
Imports DevExpress.Web.ASPxGridView
Imports DevExpress.Web.ASPxPopupControl
Imports System.Web.UI.WebControls
Imports System.Data

Public Class Coverpages
    Inherits System.Web.UI.Page

    Private aConfigDB As New FlShared.ConfigDB
    Private aDT As DataTable
    Private aRow As DataRow
    ''' <summary>
    ''' Each row pairs a file name with one user oid, so a single file spans as many rows as it has
    ''' users.
    ''' </summary>
    Private aTable As String = "fl_coverpage"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' Runs on every request, including callbacks, before any data is shown or changed.
            LoginMgr.CheckAdminCurUser(Session, Response, IsCallback)

            Localizer.AddDelPrompt(Embed)

            ' Only the first GET binds the grid here; later grid callbacks rebind it through
            ' DataGridView_AfterPerformCallback.
            If Not IsPostBack And Not IsCallback Then
                Display()
            End If
        Catch ex As Exception
            UtilDevex.ShowEx(DataGridView, ex)
        End Try
    End Sub

    Sub Display()
        Try
            UtilDevex.PopulateGridView(DataGridView, aConfigDB.GetCoverpage, "filename")
        Catch ex As Exception
            UtilDevex.ShowEx(DataGridView, ex)
        End Try
    End Sub

    Sub DisplayRecord(ByVal inFileName As String)
        Try
            IsDefault.Checked = False
            ' A parameter of "-1" opens a blank form for a new cover page, and OldFileName stays
            ' empty for the save step.
            If inFileName = "-1" Then
                OldFileName.Value = ""
                FileName.Text = ""
            Else
                OldFileName.Value = inFileName ' save fileName as it may change
                FileName.Text = inFileName
            End If

            Dim inDT As DataTable = aConfigDB.GetDTSort("fl_user", "username")
            UtilDevex.PopulateGridView(SelectGridView, inDT, "oid")

            ' User selections are restored only when at least one user exists; otherwise saving is
            ' hidden.
            If inDT.Rows.Count > 0 Then
                SelectGridView.Selection.UnselectAll()

                aDT = aConfigDB.GetKeyStrDT(aTable, "filename", inFileName)
                For Each aRow In aDT.Rows
                    SelectGridView.Selection.SetSelectionByKey(aRow("useroid"), True)
                    ' A null isdefault counts as false, and any single true row checks the box for
                    ' the whole file.
                    If Not IsDBNull(aRow("isdefault")) AndAlso CBool(aRow("isdefault")) Then
                        IsDefault.Checked = True
                    End If
                Next
            Else
                EditStatus.Text = Resources.MainResource.NoDataReturned
                SaveButton.Visible = False
            End If
        Catch ex As Exception
            UtilDevex.ShowEx(EditStatus, ex, Resources.MainResource.ErrorColon)
            SaveButton.Visible = False
        End Try
    End Sub

    Sub DisplayUsers()
        UtilDevex.PopulateGridView(SelectGridView, aConfigDB.GetDTSort("fl_user", "username"), "oid")
    End Sub

    Sub SaveRecord()
        Dim aKey As String

        Try
            ' The client reads cpClose after the callback, so an exception before the end leaves
            ' it empty.
            CType(EditStatusPanel.JSProperties, Dictionary(Of String, Object))("cpClose") = "" ' assume failure

            ' Every row under the old name is removed first, so a rename or a deselected user
            ' takes effect once the rows below are rebuilt.
            aConfigDB.DeleteList(aTable, "filename", UtilCommon.Quoted(OldFileName.Value), "")

            If IsDefault.Checked Then
                ' Clears the flag on every file so that the file being saved is the only default.
                aConfigDB.ExecSQL("UPDATE fl_coverpage SET isdefault = 0")
            End If

            ' Builds one row per selected user with the same file name and flag; for example,
            ' three selected users give three rows.
            aDT = aConfigDB.GetEmptyDT(aTable, "oid")
            For Each aKey In SelectGridView.GetSelectedFieldValues("oid")
                aRow = aDT.NewRow
                aRow("filename") = UtilCommon.FixNull(FileName.Text)
                aRow("isdefault") = IsDefault.Checked
                aRow("useroid") = aKey
                aDT.Rows.Add(aRow)
            Next aKey

            ' Even with no user selected, one row is kept so the file stays listed.
            If aDT.Rows.Count = 0 Then
                aRow = aDT.NewRow
                aRow("filename") = UtilCommon.FixNull(FileName.Text)
                aRow("isdefault") = IsDefault.Checked
                aRow("useroid") = -1  ' NULL oid does not fill non-null DB field
                aDT.Rows.Add(aRow)
            End If

            aConfigDB.UpdateDT(aDT)

            CType(EditStatusPanel.JSProperties, Dictionary(Of String, Object))("cpClose") = "1" ' indicate success
        Catch ex As Exception
            UtilDevex.ShowEx(EditStatus, ex, Resources.MainResource.ErrorColon)
        End Try
    End Sub

    Protected Sub EditPanel_Callback(source As Object, e As CallbackEventArgsBase) Handles EditPanel.Callback
        DisplayRecord(e.Parameter)
    End Sub

    Protected Sub EditStatusPanel_Callback(source As Object, e As CallbackEventArgsBase) Handles EditStatusPanel.Callback
        ' "clear" only empties the status text; any other parameter triggers a save.
        If e.Parameter = "clear" Then
            UtilDevex.ClearText(EditStatus)
        Else
            SaveRecord()
        End If
    End Sub

    Private Sub SelectGridView_AfterPerformCallback(sender As Object, e As ASPxGridViewAfterPerformCallbackEventArgs) Handles SelectGridView.AfterPerformCallback
        DisplayUsers() ' doesn't get called, so call it
    End Sub

    Private Sub DataGridView_AfterPerformCallback(sender As Object, e As ASPxGridViewAfterPerformCallbackEventArgs) Handles DataGridView.AfterPerformCallback
        ' Display otherwise runs only on the first load, so the grid is rebound after each of its
        ' callbacks.
        Display()
    End Sub

    Private Sub DataGridView_CustomCallback(sender As Object, e As ASPxGridViewCustomCallbackEventArgs) Handles DataGridView.CustomCallback
        If e.Parameters = "del" Then
            ' Deletes all rows, and so every user assignment, for each selected file name, then
            ' clears the selection.
            aConfigDB.DeleteList(aTable, "filename", UtilDevex.GetGridSelectedKeyStr(DataGridView, "filename", True), "")
            DataGridView.Selection.UnselectAll()
        End If
    End Sub
    Private Sub DataGridView_AutoFilterCellEditorInitialize(sender As Object, e As ASPxGridViewEditorEventArgs) Handles DataGridView.AutoFilterCellEditorInitialize
        ' The isdefault filter offers a blank entry to clear the filter, plus Y and N mapped to
        ' the column's own checked and unchecked values with a matching value type.
        Select Case e.Column.FieldName
            Case "isdefault"
                Dim combo As ASPxComboBox = CType(e.Editor, ASPxComboBox)
                combo.Items.Clear()
                Dim column As GridViewDataCheckColumn = CType(e.Column, GridViewDataCheckColumn)
                combo.ValueType = column.PropertiesCheckEdit.ValueType
                combo.Items.Add(String.Empty, "")
                combo.Items.Add(Resources.MainResource.Y, column.PropertiesCheckEdit.ValueChecked)
                combo.Items.Add(Resources.MainResource.N, column.PropertiesCheckEdit.ValueUnchecked)
                combo.DropDownWidth = 40
        End Select
    End Sub
End Class
