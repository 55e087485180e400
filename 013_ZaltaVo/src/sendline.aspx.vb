' Admin page that assigns users to numbered send lines, storing one row per line and user pair in
' the fl_sendline table. Page_Load checks admin access, fills the Line dropdown from the licensed
' line count and binds the grid of lines. Client callbacks drive the rest: EditPanel loads the
' user grid and marks the users already on the chosen line, EditStatusPanel clears the status or
' saves, and the line grid's custom callback deletes lines. Each grid is rebound after its
' callback.
Imports FlShared
Imports FlWeb

Public Class SendLine
    Inherits System.Web.UI.Page
    Private aConfigDB As New FlShared.ConfigDB
    Private aDT As DataTable
    Private aRow As DataRow
    Private aTable As String = "fl_sendline"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            LoginMgr.CheckAdminCurUser(Session, Response, IsCallback)
            Localizer.AddDelPrompt(Embed)
            If (Not IsPostBack And Not IsCallback) Then
                If Session("LicenseInfo") IsNot Nothing Then
                    ' Items run from 1 to maxline, each valued by its number and labelled with the
                    ' Line resource text plus that number. With maxline 0, or no license info in
                    ' the session, the list stays empty.
                    Dim maxline As Integer = Session("LicenseInfo")("maxline")
                    For ind As Integer = 1 To maxline
                        Line.Items.Add(Resources.MainResource.Line + ind.ToString, ind.ToString)
                    Next
                End If
                Display()
            End If
        Catch ex As Exception
            UtilDevex.ShowEx(DataGridView, ex)
        End Try
    End Sub

    Public Sub Display()
        Try
            UtilDevex.PopulateGridView(DataGridView, aConfigDB.GetSendLine, "line")
        Catch ex As Exception
            UtilDevex.ShowEx(DataGridView, ex)
        End Try
    End Sub

    Public Sub DisplayRecord(inLine As Long)
        Try
            Dim aDT As DataTable = aConfigDB.GetDTSort("fl_user", "username")
            UtilDevex.PopulateGridView(SelectGridView, aDT, "oid")
            ' With no users there is nothing to assign, so saving is hidden.
            If aDT.Rows.Count > 0 Then
                SelectGridView.Selection.UnselectAll()
                ' An inLine of -1 or less means a new assignment, so no user is marked and the
                ' first line is chosen.
                If inLine > -1 Then
                    aDT = aConfigDB.GetKeyDT(aTable, "line", CStr(inLine))
                    For Each aRow As DataRow In aDT.Rows
                        SelectGridView.Selection.SetSelectionByKey(aRow.Item("useroid"), True)
                    Next
                    Line.SelectedIndex = inLine - 1
                Else
                    Line.SelectedIndex = 0
                End If
            Else
                EditStatus.Text = Resources.MainResource.NoDataReturned
                SaveButton.Visible = False
            End If
        Catch ex As Exception
            UtilDevex.ShowEx(EditStatus, ex, Resources.MainResource.ErrorColon)
            SaveButton.Visible = False
        End Try
    End Sub

    Public Sub DisplayUsers()
        UtilDevex.PopulateGridView(SelectGridView, aConfigDB.GetDTSort("fl_user", "username"), "oid")
    End Sub

    ''' <summary>
    ''' The line's assignments are replaced: its old rows are deleted, then one row per selected
    ''' user is added and written in one UpdateDT call. cpClose is set to "1" only after the write
    ''' succeeds.
    ''' </summary>
    Public Sub SaveRecord()
        Try
            EditStatusPanel.JSProperties.Item("cpClose") = ""
            ' If no user is selected, the line ends up with no rows.
            aConfigDB.DeleteList(aTable, "line", Line.Value.ToString, "")
            aDT = aConfigDB.GetEmptyDT(aTable, "line")
            Dim userOID As String
            For Each userOID In SelectGridView.GetSelectedFieldValues("oid")
                aRow = aDT.NewRow()
                aRow("line") = Line.Value
                aRow("useroid") = userOID
                aDT.Rows.Add(aRow)
            Next
            aConfigDB.UpdateDT(aDT)
            EditStatusPanel.JSProperties.Item("cpClose") = "1"
        Catch ex As Exception
            UtilDevex.ShowEx(EditStatus, ex, Resources.MainResource.ErrorColon)
        End Try

    End Sub

    Protected Sub EditPanel_Callback(ByVal source As Object, ByVal e As DevExpress.Web.ASPxClasses.CallbackEventArgsBase) Handles EditPanel.Callback
        DisplayRecord(e.Parameter)
    End Sub

    Protected Sub EditStatusPanel_Callback(ByVal source As Object, ByVal e As DevExpress.Web.ASPxClasses.CallbackEventArgsBase) Handles EditStatusPanel.Callback
        ' Only "clear" resets the status text. Any other parameter saves.
        If e.Parameter = "clear" Then
            UtilDevex.ClearText(EditStatus)
        Else
            SaveRecord()
        End If
    End Sub

    Private Sub SelectGridView_AfterPerformCallback(sender As Object, e As DevExpress.Web.ASPxGridView.ASPxGridViewAfterPerformCallbackEventArgs) Handles SelectGridView.AfterPerformCallback
        DisplayUsers()
    End Sub

    Private Sub DataGridView_AfterPerformCallback(sender As Object, e As DevExpress.Web.ASPxGridView.ASPxGridViewAfterPerformCallbackEventArgs) Handles DataGridView.AfterPerformCallback
        Display()
    End Sub

    Private Sub DataGridView_CustomCallback(sender As Object, e As DevExpress.Web.ASPxGridView.ASPxGridViewCustomCallbackEventArgs) Handles DataGridView.CustomCallback
        ' Rows for every selected line are deleted. The selection is then cleared so the rebind
        ' does not keep keys that no longer exist.
        If e.Parameters = "del" Then
            aConfigDB.DeleteList(aTable, "line", UtilDevex.GetGridSelectedKeyStr(DataGridView, "line", False), "")
            DataGridView.Selection.UnselectAll()
        End If
    End Sub

End Class
