' Provides an admin page that lists, adds, edits, deletes and reorders incoming filters in a
' DevExpress grid backed by FiltersMgr. Inserts and updates both go through ProcessFilterData,
' which reads the edit-form template controls into a Hashtable for UpdateFilter; an empty oid
' marks a new filter. Edit-form controls are found again in the HtmlEditFormCreated and UserCombo
' init handlers and kept in page fields, because the template is rebuilt on each request. The
' Session("Loaded") flag makes sure the form is filled from the grid row only once per edit.
' Display and CancelRowEditing clear that flag.
Imports System
Imports System.ServiceProcess
Imports System.Data
Imports System.Collections
Imports DevExpress.XtraSpellChecker
Imports DevExpress.Web.ASPxEditors
Imports DevExpress.Web.ASPxGridView
Imports System.Web.UI
Imports DevExpress.Web
Imports FlWeb

Partial Class IncomingFilters
    Inherits System.Web.UI.Page
    'db objects
    Private aMgr As New FiltersMgr
    Private aMailServerInfoMgr As New MailServerInfoMgr
    Private aMailServerInfo As New ServerInfo
    Private aMailServerInfoList As Collection
    Private aTransmissionMgr As New TransmissionOptionMgr
    Private aUserMgr As New UserMgr
    Private aNewMailList As Collection
    Private aModemMgr As New ModemMgr
    Private aModemProfile As ModemProfile
    Private aModemList As Collection
    Private aDT As DataTable
    Private aRow As DataRow

    ' Web Objects
    Private MainPanel As DevExpress.Web.ASPxPanel.ASPxPanel
    Private filterControl As ASPxFilterControl
    Private nameEdit As ASPxTextBox
    Private descEdit As ASPxTextBox
    Private UserCombo As ASPxComboBox
    Private TransLBox As ASPxListBox


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' When web sessions are on, only a logged-in user whose role is "Admin" may stay; anyone
        ' else is redirected.
        If UtilConstants.WEB_SESSION Then
            aSessionUser = Session("User")
            If aSessionUser Is Nothing Then Response.Redirect("Out.aspx")
            If Not aSessionUser.UserRole.Equals("Admin") Then Response.Redirect("Out.aspx")
        End If

        ' The grid is bound only on first load here; after that, each save or callback rebinds it
        ' through Display.
        If Not Page.IsPostBack Then
            Display()
        End If
    End Sub

    Private Sub Display()
        Try
            aDT = aMgr.GetAllFilters
            DataGridView.DataSource = aDT
            DataGridView.KeyFieldName = "oid"
            DataGridView.DataBind()
            ' Clearing the flag lets the next edit form that opens be filled from its grid row.
            Session("Loaded") = Nothing
        Catch ex As Exception
            ShowEx(Status, ex)
        End Try

    End Sub
    '' Data Update
    Protected Sub DataGridView_RowUpdating(ByVal sender As Object, ByVal e As DevExpress.Web.Data.ASPxDataUpdatingEventArgs) Handles DataGridView.RowUpdating
        Try
            'Grab all the values and place into hash 
            ProcessFilterData(True)
            ' The filter is already saved through the manager, so the grid's own update is
            ' cancelled, the form is closed and the grid is rebound to show the stored data.
            e.Cancel = True
            DataGridView.CancelEdit()
            Display()
        Catch ex As Exception
            ShowEx(Status, ex)
        End Try
    End Sub
    ' Data Insertion
    Protected Sub DataGridView_RowInserting(ByVal sender As Object, ByVal e As DevExpress.Web.Data.ASPxDataInsertingEventArgs) Handles DataGridView.RowInserting
        Try
            'Grab all the values and place into hash 
            ProcessFilterData(False)
            ' This differs from updating only in passing False, so the hash carries an empty oid.
            e.Cancel = True
            DataGridView.CancelEdit()
            Display()
        Catch ex As Exception
            ShowEx(Status, ex)
        End Try
    End Sub
    Private Sub DataGridView_CustomCallback(ByVal sender As Object, ByVal e As ASPxGridViewCustomCallbackEventArgs) Handles DataGridView.CustomCallback
        If e.Parameters = "del" Then
            aMgr.RemoveFilter(UtilDevex.GetGridSelectedKeyStr(DataGridView))
        ElseIf e.Parameters = "up" Then
            aRow = aMgr.GetFilter(UtilDevex.GetGridSelectedKeyStr(DataGridView))
            ' Priority moves by 1.5 rather than 1 so the row lands between its neighbours instead
            ' of on one. For example, with priorities 1, 2 and 3, moving the third row up gives
            ' 1.5, which sorts between 1 and 2.
            aMgr.UpdateFilterPriority(CDbl(aRow("FilterPriority") - 1.5), CStr(aRow("oid")))
        ElseIf e.Parameters = "down" Then
            aRow = aMgr.GetFilter(UtilDevex.GetGridSelectedKeyStr(DataGridView))
            aMgr.UpdateFilterPriority(CDbl(aRow("FilterPriority") + 1.5), CStr(aRow("oid")))
        End If
    End Sub
    ''' <summary>
    ''' Runs after every custom callback, so deletions and priority changes show at once.
    ''' </summary>
    Private Sub DataGridView_AfterPerformCallback(ByVal sender As Object, ByVal e As ASPxGridViewAfterPerformCallbackEventArgs) Handles DataGridView.AfterPerformCallback
        Display()
    End Sub

    Protected Sub ProcessFilterData(ByVal updating As Boolean)
        Dim aHash As New Hashtable
        If updating Then
            ' On update, the key comes from the row currently open in the edit form.
            aHash("oid") = CStr(DataGridView.GetRowValues(DataGridView.EditingRowVisibleIndex, "oid"))
        Else
            aHash("oid") = ""
        End If
        aHash("Name") = nameEdit.Text
        aHash("Description") = descEdit.Text
        aHash("Filter") = filterControl.FilterExpression

        'Put all the selected items to give to DB function
        Dim aValues As String = ""
        ' Builds a comma-separated list of the selected transmission values. For example,
        ' selecting items 4 and 7 gives "4,7", and selecting nothing gives "".
        For Each item As ListEditItem In TransLBox.SelectedItems
            If aValues = "" Then
                aValues = CStr(item.Value)
            Else
                aValues = aValues & ("," & item.Value)
            End If
        Next
        aHash("TransmissionOid") = aValues
        ' Needs a selected user; the combo defaults to index 0 for new rows.
        aHash("UserOid") = CInt(UserCombo.SelectedItem.Value)
        aMgr.UpdateFilter(aHash)
    End Sub


    Protected Sub UserCombo_Init(ByVal sender As Object, ByVal e As EventArgs)
        ' Resolves the template controls inside the edit form's MainPanel, then fills the user
        ' combo from fl_user sorted by userid and the list box with transmission group names keyed
        ' by oid.
        MainPanel = TryCast(Me.DataGridView.FindEditFormTemplateControl("MainPanel"), DevExpress.Web.ASPxPanel.ASPxPanel)
        TransLBox = TryCast(MainPanel.FindControl("TransLBox"), ASPxListBox)
        UserCombo = TryCast(MainPanel.FindControl("UserCombo"), ASPxComboBox)
        aDT = aTransmissionMgr.GetTransmissionList
        UserCombo = TryCast(MainPanel.FindControl("UserCombo"), ASPxComboBox)
        aDT = aUserMgr.GetDTSort("fl_user", "userid")
        FlWeb.UtilDevex.PopulateCombo(UserCombo, aDT, "userid", "oid")

        'Grab all the transmission groups
        aDT = aTransmissionMgr.GetTransmissionList
        For Each transRow As DataRow In aDT.Rows
            TransLBox.Items.Add(CStr(transRow("TransmissionGpName")), transRow("oid"))
        Next
    End Sub
    Protected Sub DataGridView_EditFormCreated(ByVal sender As Object, ByVal e As ASPxGridViewEditFormEventArgs) Handles DataGridView.HtmlEditFormCreated
        Try
            'Get the instances of object for Edit Forum
            MainPanel = TryCast(DataGridView.FindEditFormTemplateControl("MainPanel"), DevExpress.Web.ASPxPanel.ASPxPanel)
            filterControl = TryCast(MainPanel.FindControl("ASPxFilterControl1"), ASPxFilterControl)
            nameEdit = TryCast(MainPanel.FindControl("nameEdit"), ASPxTextBox)
            descEdit = TryCast(MainPanel.FindControl("descEdit"), ASPxTextBox)
            TransLBox = TryCast(MainPanel.FindControl("TransLBox"), ASPxListBox)
            UserCombo = TryCast(MainPanel.FindControl("UserCombo"), ASPxComboBox)

            'Set values into the edit form
            If Session("Loaded") Is Nothing Then
                If DataGridView.EditingRowVisibleIndex > -1 Then
                    nameEdit.Text = CStr(DataGridView.GetRowValues(DataGridView.EditingRowVisibleIndex, "Name"))
                    descEdit.Text = CStr(DataGridView.GetRowValues(DataGridView.EditingRowVisibleIndex, "Description"))
                    filterControl.FilterExpression = CStr(DataGridView.GetRowValues(DataGridView.EditingRowVisibleIndex, "Filter"))
                    UserCombo.Text = CStr(DataGridView.GetRowValues(DataGridView.EditingRowVisibleIndex, "userid"))
                    ' The stored value is a comma list of oids. Each trimmed part selects the list
                    ' item with the same trimmed value, so "4, 7" selects items 4 and 7.
                    Dim sArray As Array = Split(CStr(DataGridView.GetRowValues(DataGridView.EditingRowVisibleIndex, "TransmissionOid")), ",")
                    Dim i As Integer
                    For i = 0 To UBound(sArray)
                        For Each item As ListEditItem In TransLBox.Items
                            If Trim(CStr(item.Value)) = Trim(sArray(i)) Then item.Selected = True
                        Next
                    Next
                Else
                    ' A visible index of -1 means a new row, so the first user is preselected.
                    UserCombo.SelectedIndex = 0
                End If

                Session("Loaded") = True
            End If
        Catch ex As Exception
            ShowEx(Status, ex)
        End Try
    End Sub
    Protected Sub DataGridView_CancelRowEditing(ByVal sender As Object, ByVal e As DevExpress.Web.Data.ASPxStartRowEditingEventArgs) Handles DataGridView.CancelRowEditing
        ' Clearing the flag lets the next opened form be filled again from its row.
        Session("Loaded") = Nothing
    End Sub

End Class
