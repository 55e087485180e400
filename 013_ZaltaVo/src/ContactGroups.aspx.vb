' Imports support a page for listing, renaming and deleting contact groups stored in the
' fl_contactgroup table. The grid is filled with all groups sorted by group name on the first
' plain request and again after every grid callback. An edit panel callback loads one group by oid
' into the OID and GroupName fields, and a status panel callback writes the trimmed name back. The
' shared aRow and aDT fields carry the record between loading and saving within one request.
Imports FlShared.ConfigDB
Imports DevExpress.Web.ASPxGridView
Imports DevExpress.Web.ASPxDataView
Imports DevExpress.Web.Data
Imports DevExpress.Web.ASPxEditors
Imports DevExpress.Web.ASPxCallbackPanel
Imports DevExpress.Web.ASPxPopupControl
Imports DevExpress.Web.ASPxClasses
Imports QuaroRel.UtilCommon

Imports FlWeb.UtilDevex

Public Class ContactGroups
    Inherits System.Web.UI.Page

    Private aConfigDB As New FlShared.ConfigDB
    Private aDT As DataTable
    Private aRow As DataRow
    Private aTable As String = "fl_contactgroup"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' Runs on every request, callbacks included, so each handler below executes only after
            ' this user check.
            LoginMgr.CheckAdminCurUser(Session, Response, IsCallback)

            ' Binding happens only on the first plain request. Grid callbacks rebind in
            ' DataGridView_AfterPerformCallback instead.
            If Not IsPostBack And Not IsCallback Then
                Display()
            End If

        Catch ex As Exception
            ShowEx(DataGridView, ex)
        End Try
    End Sub

    Public Sub Display()
        'We always display all groups here
        Try
            PopulateGridView(DataGridView, aConfigDB.GetDTSort(aTable, "groupname"), "oid")
        Catch ex As Exception
            ShowEx(DataGridView, ex)
        End Try

    End Sub

    Sub DisplayRecord(ByVal inOID As Long)
        'Sometimes there is no record (new user)

        Try
            aRow = aConfigDB.GetRowByOID(aTable, inOID)

            ' A missing row hides the Save button, so no save can be sent for an oid that does not
            ' exist.
            If Not aRow Is Nothing Then
                OID.Value = CStr(aRow("oid"))
                GroupName.Text = FixNull(aRow("groupname"))

            Else
                EditStatus.Text = Resources.MainResource.NoDataReturned
                SaveButton.Visible = False
            End If
        Catch ex As Exception
            FlWeb.UtilDevex.ShowEx(EditStatus, ex, Resources.MainResource.ErrorColon)
            SaveButton.Visible = False
        End Try
    End Sub

    Public Sub SaveRecord()

        Try
            ' Reset first so the client only sees "1" after a successful update. A duplicate name,
            ' a missing row or an exception all leave it empty.
            EditStatusPanel.JSProperties("cpClose") = ""
            ' The record's own oid is excluded, so saving an unchanged name passes the check. The
            ' name is trimmed both here and when it is stored.
            If aConfigDB.IsNotDuplicated(aTable, "groupname", Trim(GroupName.Text), "oid", OID.Value) Then

                aDT = aConfigDB.GetDTByOID(aTable, OID.Value)

                ' There is no insert branch: only an existing row is updated, and an unknown oid
                ' only reports NoDataReturned.
                If aDT.Rows.Count > 0 Then
                    'update
                    aRow = aDT.Rows(0)
                    aRow.BeginEdit()

                    aRow("groupname") = Trim(GroupName.Text)
                    aRow.EndEdit()
                    aConfigDB.UpdateDT(aDT)
                    EditStatusPanel.JSProperties("cpClose") = "1"
                Else
                    EditStatus.Text = Resources.MainResource.NoDataReturned
                End If
            Else
                EditStatus.Text = "Error: Group name already in use"
            End If

        Catch ex As Exception
            FlWeb.UtilDevex.ShowEx(EditStatus, ex, Resources.MainResource.ErrorColon)

        End Try
    End Sub

    Protected Sub EditPanel_Callback(ByVal source As Object, ByVal e As CallbackEventArgsBase) Handles EditPanel.Callback

        DisplayRecord(CLng(e.Parameter))

    End Sub
    Protected Sub EditStatusPanel_Callback(ByVal source As Object, ByVal e As CallbackEventArgsBase) Handles EditStatusPanel.Callback
        ' Any parameter other than "clear" triggers a save.
        If e.Parameter = "clear" Then
            ClearText(EditStatus)

        Else
            SaveRecord()
        End If
    End Sub

    Private Sub DataGridView_AfterPerformCallback(sender As Object, e As ASPxGridViewAfterPerformCallbackEventArgs) Handles DataGridView.AfterPerformCallback
        Display()
    End Sub

    Private Sub DataGridView_CustomCallback(sender As Object, e As ASPxGridViewCustomCallbackEventArgs) Handles DataGridView.CustomCallback
        If e.Parameters = "del" Then
            'for button deletion

            aConfigDB.DeleteListByOID(aTable, GetGridSelectedKeyStr(DataGridView))
            ' Clearing the selection keeps already deleted keys from being sent again in a later
            ' deletion.
            DataGridView.Selection.UnselectAll()

        End If

    End Sub

    Private Sub DataGridView_RowDeleting(sender As Object, e As ASPxDataDeletingEventArgs) Handles DataGridView.RowDeleting
        ' Only the first key is used, matching the single oid key column given to
        ' PopulateGridView.
        aConfigDB.DeleteListByOID(aTable, e.Keys(0).ToString())

        'deletion above already took care. cancel built in since we didnt do it with binding source
        e.Cancel = True

    End Sub

End Class
