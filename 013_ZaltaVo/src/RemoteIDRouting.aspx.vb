' Lets an admin list remote IDs and assign each one to a set of users, storing one
' fl_routingremoteid row per remote ID and user oid pair. The main grid lists the routings. An
' edit panel callback loads all users into a selection grid and ticks those already linked to the
' chosen remote ID. A status panel callback saves by deleting the rows for the ID as originally
' loaded and inserting rows for the current selection. Each grid is rebound after its own
' callbacks.
Imports System.Data
Imports System.Data.OleDb
Imports DevExpress.Web.ASPxGridView
Imports QuaroRel.UtilCommon
Imports FlShared.ConfigDB
Imports FlWeb.UtilDevex
Partial Public Class RemoteIDRouting
	Inherits System.Web.UI.Page

    Dim aConfigDB As New FlShared.ConfigDB
    Dim aDT As DataTable
    Dim aRow As DataRow
    ''' <summary>
    ''' Each row pairs a remoteid with a useroid, so one remote ID spans as many rows as it has
    ''' assigned users.
    ''' </summary>
    Dim aTable As String = "fl_routingremoteid"


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' The admin check runs on every request, callbacks included, before any data is
            ' loaded.
            LoginMgr.CheckAdminCurUser(Session, Response, IsCallback)
            Localizer.AddDelPrompt(Embed)
            ' The main grid is filled here only on the first GET; on callbacks it is rebound
            ' through the AfterPerformCallback handlers.
            If IsPostBack = False And IsCallback = False Then
                Me.Display()
            End If
        Catch ex As Exception
            ShowEx(DataGridView, ex)
        End Try
    End Sub

    Sub Display()
        Try
            PopulateGridView(DataGridView, aConfigDB.GetRemoteIDRouting, "remoteid")
        Catch ex As Exception
            ShowEx(DataGridView, ex)
        End Try
    End Sub

    Sub DisplayRecord(ByVal inRemoteID As String)
        Dim aDTUser As DataTable
        Dim aRemoteID As String
        Try
            aDTUser = aConfigDB.GetDTSort("fl_user", "username")
            PopulateGridView(SelectGridView, aDTUser, "oid")
            ' With no users there is nothing to assign, so the save button is hidden instead of
            ' showing an empty selection.
            If aDTUser.Rows.Count > 0 Then
                SelectGridView.Selection.UnselectAll()
                aDT = aConfigDB.GetKeyStrDT(aTable, "remoteid", inRemoteID)
                For Each aRow In aDT.Rows
                    SelectGridView.Selection.SetSelectionByKey(aRow("useroid"), True)
                Next
                ' The trimmed ID is kept in OrigRemoteID so SaveRecord can remove the rows under
                ' the loaded value even if the text box is edited.
                aRemoteID = Trim(inRemoteID)
                RemoteID.Text = aRemoteID
                OrigRemoteID.Value = aRemoteID
            Else
                EditStatus.Text = Resources.MainResource.NoDataReturned
                SaveButton.Visible = False
            End If
        Catch ex As Exception
            FlWeb.UtilDevex.ShowEx(EditStatus, ex, Resources.MainResource.ErrorColon)
            SaveButton.Visible = False
        End Try
    End Sub

    Sub DisplayUsers()
        PopulateGridView(SelectGridView, aConfigDB.GetDTSort("fl_user", "username"), "oid")
    End Sub

    Sub SaveRecord()
        Dim aUserOid As String
        Try
            ' cpClose is cleared first and set to 1 only after the update succeeds, so an
            ' exception leaves it empty.
            EditStatusPanel.JSProperties("cpClose") = ""

            ' This is empty for a new entry, so nothing is deleted. Otherwise the rows are rebuilt
            ' from the selection: ID A with users 1 and 2, changed to users 2 and 3, ends with
            ' rows A-2 and A-3.
            If Not OrigRemoteID.Value = "" Then
                aConfigDB.DeleteList(aTable, "remoteid", Quoted(OrigRemoteID.Value), "")
            End If

            ' This table is fetched for an empty key and serves as the target for the new rows
            ' that UpdateDT writes back.
            aDT = aConfigDB.GetKeyStrDT(aTable, "remoteid", "")
            For Each aUserOid In SelectGridView.GetSelectedFieldValues(New String() {"oid"})
                aRow = aDT.NewRow
                aRow("remoteid") = Trim(RemoteID.Text)
                aRow("useroid") = aUserOid
                aDT.Rows.Add(aRow)
            Next
            aConfigDB.UpdateDT(aDT)
            EditStatusPanel.JSProperties("cpClose") = "1"
        Catch ex As Exception
            FlWeb.UtilDevex.ShowEx(EditStatus, ex, Resources.MainResource.ErrorColon)
        End Try
    End Sub

    Protected Sub EditPanel_Callback(source As Object, e As DevExpress.Web.ASPxClasses.CallbackEventArgsBase) Handles EditPanel.Callback
        DisplayRecord(e.Parameter)
    End Sub

    Protected Sub EditStatusPanel_Callback(source As Object, e As DevExpress.Web.ASPxClasses.CallbackEventArgsBase) Handles EditStatusPanel.Callback
        ' A "clear" parameter only resets the status text; any other value saves.
        If e.Parameter = "clear" Then
            ClearText(EditStatus)
            Exit Sub
        End If
        SaveRecord()
    End Sub

    Private Sub SelectGridView_AfterPerformCallback(sender As Object, e As DevExpress.Web.ASPxGridView.ASPxGridViewAfterPerformCallbackEventArgs) Handles SelectGridView.AfterPerformCallback
        DisplayUsers()
    End Sub

    Private Sub DataGridView_AfterPerformCallback(sender As Object, e As DevExpress.Web.ASPxGridView.ASPxGridViewAfterPerformCallbackEventArgs) Handles DataGridView.AfterPerformCallback
        Call Display
    End Sub

    Private Sub DataGridView_CustomCallback(sender As Object, e As DevExpress.Web.ASPxGridView.ASPxGridViewCustomCallbackEventArgs) Handles DataGridView.CustomCallback
        ' Deletes every routing row for the remote IDs selected in the main grid, then clears that
        ' selection.
        If e.Parameters = "del" Then
            aConfigDB.DeleteList(aTable, "remoteid", GetGridSelectedKeyStr(DataGridView, "remoteid", True), "")
            Me.DataGridView.Selection.UnselectAll()
        End If
    End Sub

End Class
