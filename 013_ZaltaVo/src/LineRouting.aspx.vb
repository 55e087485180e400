' Lets an administrator choose which users are routed to each numbered line, stored as
' line/useroid rows in fl_routingline. On first load the line combo is filled from the session's
' license limit and the main grid lists existing routings keyed by line. The EditPanel callback
' loads all users into the selection grid and ticks those assigned to the requested line. The
' EditStatusPanel callback either clears the status text or saves. Saving replaces that line's
' rows with one row per ticked user.
Imports DevExpress.Web
Imports FlWeb.UtilDevex
Imports DevExpress.Web.ASPxGridView

Public Class LineRouting
    Inherits System.Web.UI.Page
    Dim aConfigDB As New FlShared.ConfigDB
    ''' <summary>
    ''' Working table and row shared by DisplayRecord and SaveRecord; each method reassigns them
    ''' before use.
    ''' </summary>
    Dim aDT As DataTable
    Dim aRow As DataRow
    Dim aTable As String = "fl_routingline"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            LoginMgr.CheckAdminCurUser(Session, Response, Me.IsCallback)
            Localizer.AddDelPrompt(Embed) 'Make sure delete prompt is localized correctly
            If Not Me.IsPostBack And Not Me.IsCallback Then 'First time loading
                If Session("LicenseInfo") IsNot Nothing Then
                    ' Combo items get values "1" through maxline, so item index is always the line
                    ' number minus one. If LicenseInfo is absent, the combo stays empty.
                    Dim aLineCount As Integer = Session("LicenseInfo")("maxline")
                    For aIdx As Integer = 1 To aLineCount
                        Line.Items.Add(Resources.MainResource.Line & aIdx.ToString, aIdx.ToString)
                    Next
                End If
                Display()
            End If
        Catch ex As Exception
            ShowEx(DataGridView, ex)
        End Try
    End Sub

    Public Sub Display()
        Try
            PopulateGridView(DataGridView, aConfigDB.GetLineRouting, "line")
        Catch ex As Exception
            ShowEx(DataGridView, ex)
        End Try
    End Sub

    Public Sub DisplayRecord(ByVal inLine As Long)
        Try
            Dim aUserDT As DataTable = aConfigDB.GetDTSort("fl_user", "username")
            PopulateGridView(SelectGridView, aUserDT, "oid")
            If aUserDT.Rows.Count > 0 Then
                SelectGridView.Selection.UnselectAll()
                ' A parameter of -1 means a new routing. Any other value is an existing line
                ' number.
                If inLine > -1 Then 'Edit existing
                    aDT = aConfigDB.GetKeyDT(aTable, "line", inLine)
                    For Each aRow In aDT.Rows
                        SelectGridView.Selection.SetSelectionByKey(aRow("useroid"), True)
                    Next
                    Line.SelectedIndex = inLine - 1
                Else 'Insert new
                    Line.SelectedIndex = 0
                End If
            Else
                EditStatus.Text = Resources.MainResource.NoDataReturned
                SaveButton.Visible = False
            End If
        Catch ex As Exception
            FlWeb.UtilDevex.ShowEx(EditStatus, ex, Resources.MainResource.ErrorColon)
            SaveButton.Visible = False
        End Try
    End Sub

    Public Sub DisplayUsers()
        PopulateGridView(SelectGridView, aConfigDB.GetDTSort("fl_user", "username"), "oid")
    End Sub

    Public Sub SaveRecord()
        Try
            ' Cleared first so a failed save leaves cpClose empty for the client. It becomes "1"
            ' only after UpdateDT succeeds.
            EditStatusPanel.JSProperties("cpClose") = ""
            Dim aUserOID As String
            ' Existing rows for the line are deleted before the ticked users are inserted, so the
            ' routing is replaced rather than merged. Ticking nobody leaves the line with no rows.
            aConfigDB.DeleteList(aTable, "line", Line.Value.ToString, "")
            aDT = aConfigDB.GetEmptyDT(aTable, "line")
            For Each aUserOID In SelectGridView.GetSelectedFieldValues("oid")
                aRow = aDT.NewRow
                aRow("line") = Line.Value
                aRow("useroid") = aUserOID
                aDT.Rows.Add(aRow)
            Next
            aConfigDB.UpdateDT(aDT)
            EditStatusPanel.JSProperties("cpClose") = "1"
        Catch ex As Exception
            FlWeb.UtilDevex.ShowEx(EditStatus, ex, Resources.MainResource.ErrorColon)
        End Try
    End Sub

    Protected Sub EditPanel_Callback(ByVal source As Object, ByVal e As DevExpress.Web.ASPxClasses.CallbackEventArgsBase) Handles EditPanel.Callback
        DisplayRecord(e.Parameter)
    End Sub

    Protected Sub EditStatusPanel_Callback(ByVal source As Object, ByVal e As DevExpress.Web.ASPxClasses.CallbackEventArgsBase) Handles EditStatusPanel.Callback
        ' "clear" only resets the status label. Any other parameter triggers a save.
        If e.Parameter = "clear" Then
            ClearText(EditStatus)
        Else
            SaveRecord()
        End If
    End Sub

    ''' <summary>
    ''' Reloads users sorted by username after every selection-grid callback.
    ''' </summary>
    Private Sub SelectGridView_AfterPerformCallback(ByVal sender As Object, ByVal e As ASPxGridViewAfterPerformCallbackEventArgs) Handles SelectGridView.AfterPerformCallback
        DisplayUsers()
    End Sub

    Private Sub DataGridView_AfterPerformCallback(ByVal sender As Object, ByVal e As ASPxGridViewAfterPerformCallbackEventArgs) Handles DataGridView.AfterPerformCallback
        Display()
    End Sub

    Private Sub DataGridView_CustomCallback(ByVal sender As Object, ByVal e As ASPxGridViewCustomCallbackEventArgs) Handles DataGridView.CustomCallback
        ' Deletes the routing rows of every line selected in the main grid, then clears the
        ' selection.
        If e.Parameters = "del" Then
            aConfigDB.DeleteList(aTable, "line", GetGridSelectedKeyStr(DataGridView, "line", False), "")
            DataGridView.Selection.UnselectAll()
        End If
    End Sub
End Class
