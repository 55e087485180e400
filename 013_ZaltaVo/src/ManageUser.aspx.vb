Imports DevExpress.Web.ASPxGridView
Imports DevExpress.Web.Data


Imports QuaroRel
Imports ObleTo
Imports FlWeb

Partial Public Class ManageUser
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' One manager serves every user read and write on this page, including deletes, updates,
    ''' inserts and the licence row count.
    ''' </summary>
    Dim aMgr As New UserMgr
    Dim aTransmissionOptionMgr As New TransmissionOptionMgr
    ''' <summary>
    ''' aDT is a shared scratch table: Display fills it with all users, and the cell editor
    ''' initializer later overwrites it with the transmission list.
    ''' </summary>
    Dim aDT As DataTable
    Dim aRow As DataRow
    ''' <summary>
    ''' aEditUser holds the user being built by InsertData or changed by UpdateData before it goes
    ''' back to the manager.
    ''' </summary>
    Dim aEditUser As User
    Dim aUser As User

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' When WEB_SESSION is on, a request with no session user, or with a role other than
            ' "Admin", is redirected to Out.aspx before the grid is bound.
            aSessionUser = Session("User")
            If (WEB_SESSION) Then
                If (aSessionUser Is Nothing) Then
                    Response.Redirect("Out.aspx")
                End If
                If Not (aSessionUser.UserRole.Equals("Admin")) Then Response.Redirect("Out.aspx")
            End If
            ' The grid is bound here only on the first load; after that, each grid event rebinds
            ' itself through Display.
            If Not Page.IsPostBack Then
                Display()
            End If
        Catch ex As Exception
            ShowEx(Status, ex)
        End Try
    End Sub

    Protected Sub Display()

        Try
            ' Clearing the stored password means UpdateData takes the grid's "pwd" value until
            ' confirmButton_Click stores a new one.
            Session("password") = Nothing
            aDT = aMgr.GetAllUsers

            DataGridView.DataSource = aDT
            ' Setting "oid" as the key field keys each grid row by its oid column.
            DataGridView.KeyFieldName = "oid"

            DataGridView.DataBind()

        Catch ex As Exception
            ShowEx(Status, ex)
        End Try
    End Sub

    ''' <summary>
    ''' The delete is done by hand. Setting e.Cancel to True stops the grid from running its own
    ''' delete, CancelEdit leaves edit mode, and Display rebinds so the removed row disappears.
    ''' </summary>
    Protected Sub DataGridView_RowDeleting(ByVal sender As Object, ByVal e As DevExpress.Web.Data.ASPxDataDeletingEventArgs) Handles DataGridView.RowDeleting
        DeleteData(e)
        e.Cancel = True
        DataGridView.CancelEdit()
        Display()
    End Sub

    Protected Sub DeleteData(ByVal e As DevExpress.Web.Data.ASPxDataDeletingEventArgs)

        Try
            ' The session user is passed along with the row's oid on each delete.
            aMgr.DeleteUser(e.Values("oid"), aSessionUser)
        Catch ex As Exception
            ShowEx(Status, ex)
        End Try

    End Sub

    Protected Sub DataGridView_RowUpdating(ByVal sender As Object, ByVal e As DevExpress.Web.Data.ASPxDataUpdatingEventArgs) Handles DataGridView.RowUpdating
        Try
            UpdateData(e)
            e.Cancel = True
            DataGridView.CancelEdit()
            Display()
        Catch ex As Exception
            ShowEx(Status, ex)
        End Try
    End Sub

    Protected Sub UpdateData(ByVal e As DevExpress.Web.Data.ASPxDataUpdatingEventArgs)

        Dim aHt As Hashtable
        Try
            ' The stored user is loaded first and the grid's new values are laid over it, so any
            ' field not set here keeps its stored value.
            aEditUser = aMgr.GetUser(e.NewValues("oid"))
            aEditUser.UserID = e.NewValues("userid")
            ' With no confirmed password, the grid's pwd value is used. With one, it applies only
            ' if its "oid" entry equals the current editing visible index. For example, a password
            ' confirmed while row 2 was being edited is applied when row 2 is saved; otherwise the
            ' loaded password stays.
            If Session("password") Is Nothing Then
                aEditUser.Password = e.NewValues("pwd")
            Else
                aHt = CType(Session("password"), Hashtable)
                If (aHt("oid") = DataGridView.EditingRowVisibleIndex) Then
                    aEditUser.Password = aHt("password")
                End If
            End If
            aEditUser.UserName = e.NewValues("username")
            aEditUser.Email = e.NewValues("email")
            aEditUser.UserRole = e.NewValues("userrole")
            ' If a value can't be converted, an exception is raised and ShowEx reports it, so
            ' UpdateLocalUser is skipped.
            aEditUser.TransmissionOid = CLng(e.NewValues("transmissionOid"))
            aEditUser.AvailCredit = CInt(e.NewValues("avail_credit"))
            aEditUser.UsedCredit = CInt(e.NewValues("used_credit"))
            aEditUser.BoundCredit = CBool(e.NewValues("bound_credit"))
            aMgr.UpdateLocalUser(aEditUser)
        Catch ex As Exception
            ShowEx(Status, ex)
        End Try
    End Sub

    Protected Sub UserGridView_CellEditorInitialize(ByVal sender As Object, ByVal e As DevExpress.Web.ASPxGridView.ASPxGridViewEditorEventArgs) Handles DataGridView.CellEditorInitialize
        ' Only the transmissionOid combo is rebuilt. Clear prevents duplicate items, and each item
        ' shows TransmissionGpName with Oid as its value, which is the value that CLng later
        ' reads.
        If e.Column.FieldName = "transmissionOid" Then
            Dim editor As DevExpress.Web.ASPxEditors.ASPxComboBox = CType(e.Editor, DevExpress.Web.ASPxEditors.ASPxComboBox)
            editor.Items.Clear()
            aDT = aTransmissionOptionMgr.GetTransmissionList
            For Each aRow In aDT.Rows
                editor.Items.Add(aRow("TransmissionGpName"), aRow("Oid"))
            Next
        End If
    End Sub

    Private Sub DataGridView_CustomCallback(ByVal sender As Object, ByVal e As DevExpress.Web.ASPxGridView.ASPxGridViewCustomCallbackEventArgs) Handles DataGridView.CustomCallback
        'Implement command structure for the passed parameter                
        If e.Parameters = "del" Then
            ' The client sends the "del" parameter to delete the selected rows by their key
            ' string; AfterPerformCallback then rebinds the grid.
            aMgr.DeleteUser(UtilDevex.GetGridSelectedKeyStr(DataGridView), aSessionUser)
        End If
    End Sub

    Private Sub DataGridView_AfterPerformCallback(ByVal sender As Object, ByVal e As DevExpress.Web.ASPxGridView.ASPxGridViewAfterPerformCallbackEventArgs) Handles DataGridView.AfterPerformCallback
        Display()
    End Sub

    Protected Sub DataGridView_RowInserting(ByVal sender As Object, ByVal e As DevExpress.Web.Data.ASPxDataInsertingEventArgs) Handles DataGridView.RowInserting
        Try
            InsertData(e)
            e.Cancel = True
            DataGridView.CancelEdit()
            Display()
        Catch ex As Exception
            ShowEx(Status, ex)
        End Try
    End Sub

    ''' <summary>
    ''' The checks run in order: licence limit, password length, then a duplicate user ID. Each
    ''' early Return only sets Status, and RowInserting still cancels the insert and rebinds.
    ''' </summary>
    Protected Sub InsertData(ByVal e As DevExpress.Web.Data.ASPxDataInsertingEventArgs)
        Try
            If IsUserLimitExceeded() Then
                Status.Text = "Error: License User Exceeded!"
                Return
            End If
            Dim pwd As String = e.NewValues("pwd")
            ' A missing password, or one such as "abc12" (5 characters), is rejected; "abc123"
            ' passes.
            If pwd Is Nothing OrElse pwd.Length < 6 Then
                Status.Text = "Error: Password less than 6 symbols"
                Return
            End If
            aEditUser = New User
            aEditUser.UserID = e.NewValues("userid")
            aEditUser.Password = e.NewValues("pwd")
            aEditUser.UserName = e.NewValues("username")
            aEditUser.Email = e.NewValues("email")
            aEditUser.UserRole = e.NewValues("userrole")
            aEditUser.TransmissionOid = CLng(e.NewValues("transmissionOid"))
            aEditUser.AvailCredit = CInt(e.NewValues("avail_credit"))
            aEditUser.UsedCredit = CInt(e.NewValues("used_credit"))
            aEditUser.BoundCredit = CBool(e.NewValues("bound_credit"))
            If (aMgr.NotDupUserIDNew(aEditUser)) Then
                aMgr.AddLocalUser(aEditUser)
            Else
                Status.Text = "Error: User ID already exists"
            End If
        Catch ex As Exception
            ShowEx(Status, ex)
        End Try
    End Sub

    ''' <summary>
    ''' The limit compares the current user rows with "maxuser". With 10 rows and a maxuser of 10,
    ''' 10 &gt;= 10 is true, so the next insert is blocked.
    ''' </summary>
    Protected Function IsUserLimitExceeded() As Boolean
        Dim aUsersDT As DataTable = aMgr.GetUsers
        Dim aHt As Hashtable
        Dim aLicmgr As New LicenseInfoMgr
        aHt = aLicmgr.GetLicenseInfo()
        If aUsersDT.Rows.Count >= CInt(aHt.Item("maxuser")) Then
            Return True
        Else
            Return False
        End If
    End Function

    Protected Sub confirmButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles confirmButton.Click
        Dim aHt As Hashtable = New Hashtable
        ' The editing row's visible index and the new password from cnpsw are kept in the session
        ' for UpdateData to use on the next update, and then the popup is hidden.
        aHt.Add("oid", DataGridView.EditingRowVisibleIndex)
        aHt.Add("password", cnpsw.Text) ' Change password.
        Session("password") = aHt
        ASPxPopupControl1.ShowOnPageLoad = False
    End Sub

End Class
