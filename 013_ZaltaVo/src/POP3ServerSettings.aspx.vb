Imports FluidPOP3
Imports System.Web.UI

Public Class POP3ServerSettings
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Loaded from the session on postbacks and rebound by Display; the click handlers search it by
    ''' the dropdown's selected Oid.
    ''' </summary>
    Private aUser As User
    Private aMailServerInfoList As Collection
    Private aMailServerInfoMgr As MailServerInfoMgr
    ''' <summary>
    ''' Shared working record: the For Each loops use this field as their loop variable, so after a
    ''' match it holds the chosen profile, and PopulateMailServerInfo writes into whatever it holds
    ''' at that moment.
    ''' </summary>
    Private aMailServerInfo As ServerInfo

    Private Const POP_SUCCESS As String = "POP3 Server Connects Successfully."
    Private Const POP_FAILURE As String = "POP3 Server Connects Failure."
    Private Const MAIL_PROFILE_ADDED As String = "Mail Profile Added."
    Private Const MAIL_PROFILE_UPDATED As String = "Mail Profile Updated."
    Private Const MAIL_PROFILE_DELETED As String = "Mail Profile Deleted."
    Private Const MAIL_PROFILE_REFRESHED As String = "Mail Profile Refreshed."
    Private Const DEFAULT_PROFILE_CANNOT_DELETE As String = "The default Profile Cannot be Deleted."
    Private Const DEFAULT_PROFILE As String = "DEFAULT PROFILE"
    Private Const ERR_SAME_PNAME As String = "Same Profile Name."

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' Role checks run only when session mode is on; a missing user or any role other than
            ' "Admin" is sent to Out.aspx.
            If UtilConstants.WEB_SESSION Then
                UtilCommon.aSessionUser = Session("User")
                If UtilCommon.aSessionUser Is Nothing Then
                    Response.Redirect("Out.aspx")
                End If
                If Not UtilCommon.aSessionUser.UserRole.Equals("Admin") Then
                    Response.Redirect("Out.aspx")
                End If
            End If

            ' The manager is rebuilt on every request because the page instance does not outlive
            ' the request; the click handlers depend on it being set here.
            aMailServerInfoMgr = New MailServerInfoMgr()
            ' Only the first request binds the form; postbacks leave the fields as posted so the
            ' click handlers can read them.
            If Not Page.IsPostBack Then
                Display("")
            End If
        Catch ex As Exception
            UtilWeb.ShowEx(Status, ex)
        End Try
    End Sub

    Public Sub Display(ByVal statusTxt As String)
        Try
            ' The selection is captured before DataBind replaces the items, so an update or
            ' refresh can restore the same profile afterwards.
            Dim selectedServertSOID As String = ""

            If UtilCommon.FixNull(ProfileNameDList.SelectedValue) <> "" Then
                selectedServertSOID = Me.ProfileNameDList.SelectedValue
            End If

            ' Type 2 is the same server type that PopulateMailServerInfo stamps on saved profiles;
            ' the list is cached in the session so postback handlers match against what the
            ' dropdown shows.
            aMailServerInfoList = aMailServerInfoMgr.GetServerInfoList(2, False)
            Session("aMailServerInfoList") = aMailServerInfoList
            ProfileNameDList.DataSource = aMailServerInfoList
            ProfileNameDList.DataTextField = "ProfileName"
            ProfileNameDList.DataValueField = "Oid"
            ProfileNameDList.DataBind()

            ' The status text picks the selection: after an add, the last bound item; after an
            ' update or refresh, the earlier Oid; after a delete or first load, the first item if
            ' any exist.
            Select Case statusTxt
                Case MAIL_PROFILE_ADDED
                    ProfileNameDList.SelectedIndex = ProfileNameDList.Items.Count - 1
                Case MAIL_PROFILE_UPDATED, MAIL_PROFILE_REFRESHED
                    ProfileNameDList.SelectedValue = selectedServertSOID
                Case MAIL_PROFILE_DELETED, ""
                    If aMailServerInfoList.Count > 0 Then
                        ProfileNameDList.SelectedIndex = 0
                    End If
            End Select
            
            ' Fills the text boxes from whichever profile's Oid matches the selected value; when
            ' nothing matches, the boxes keep their current contents.
            For Each aMailServerInfo In aMailServerInfoList
                If CType(aMailServerInfo.OID, String) = ProfileNameDList.SelectedValue Then
                    PopulateFields(aMailServerInfo)
                End If
            Next

            ' With no profiles bound, nothing was matched above, so the boxes are blanked
            ' explicitly.
            If aMailServerInfoList.Count = 0 Then
                ProfileNameText.Text = ""
                MailServer.Text = ""
                MailPort.Text = ""
                MailUserID.Text = ""
                MailPassword.Text = ""
            End If

            Status.Text = statusTxt
        Catch ex As Exception
            UtilWeb.ShowEx(Status, ex)
        End Try

    End Sub

    Protected Sub PopulateFields(ByVal aMailServerInfo As ServerInfo)
        ProfileNameText.Text = UtilCommon.FixNull(aMailServerInfo.ProfileName)
        MailServer.Text = UtilCommon.FixNull(aMailServerInfo.Server)
        MailPort.Text = UtilCommon.FixNull(aMailServerInfo.Port)
        MailUserID.Text = UtilCommon.FixNull(aMailServerInfo.UserID)
        MailPassword.Text = UtilCommon.FixNull(aMailServerInfo.Password)
        ' Setting the value attribute as well as Text keeps the stored password in the rendered
        ' field if the box is in password mode, since that mode does not render Text.
        MailPassword.Attributes("value") = UtilCommon.FixNull(aMailServerInfo.Password)

        ' EnableSSL is stored as an integer flag, where 1 means checked and any other value means
        ' unchecked.
        If aMailServerInfo.EnableSSL = 1 Then
            EnableSSLCheck.Checked = True
        Else
            EnableSSLCheck.Checked = False
        End If

        ActiveCBox.Checked = aMailServerInfo.Active

    End Sub

    Protected Sub TestServerBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TestServerBtn.Click
        Try
            aMailServerInfoList = Session("aMailServerInfoList")

            Dim newPop3Mgr As New Pop3Mgr()
            Dim result As String = ""
            Dim connected As Boolean

            For Each aMailServerInfo In aMailServerInfoList
                If CType(aMailServerInfo.OID, String) = ProfileNameDList.SelectedValue Then
                    ' CInt on the stored port throws on non-numeric text, and the Catch shows that
                    ' error in Status.
                    connected = newPop3Mgr.ConnectPOP3Svr(aMailServerInfo.Server, CInt(aMailServerInfo.Port), aMailServerInfo.UserID, aMailServerInfo.Password, False)
                    If connected = True Then
                        Status.Text = POP_SUCCESS
                    Else
                        ' The trimmed session log is HTML-encoded because it is placed next to a
                        ' literal "<br>" in the same label.
                        Status.Text = POP_FAILURE + "<br>" + Server.HtmlEncode(ProcessPOP3Log(newPop3Mgr.SessionLog))
                    End If


                End If
            Next

        Catch ex As Exception
            UtilWeb.ShowEx(Status, ex)
        End Try
    End Sub

    ''' <summary>
    ''' For a log such as "+OK ready -ERR bad login", this returns "-ERR bad login"; a log without
    ''' "-ERR" comes back whole.
    ''' </summary>
    Public Function ProcessPOP3Log(ByVal log As String) As String
        If log.Contains("-ERR") Then
            Return log.Substring(log.IndexOf("-ERR"))
        End If

        Return log
    End Function

    ''' <summary>
    ''' The caller must first set aMailServerInfo, as AddBtn does with a new ServerInfo and
    ''' UpdateBtn does through its loop; the password is kept untrimmed, unlike the other fields.
    ''' </summary>
    Public Sub PopulateMailServerInfo()
        aMailServerInfo.ProfileName = Trim(ProfileNameText.Text)
        aMailServerInfo.Server = Trim(MailServer.Text)
        aMailServerInfo.Port = Trim(MailPort.Text)
        aMailServerInfo.UserID = Trim(MailUserID.Text)
        aMailServerInfo.Password = MailPassword.Text

        If EnableSSLCheck.Checked = True Then
            aMailServerInfo.EnableSSL = 1
        Else
            aMailServerInfo.EnableSSL = 0
        End If

        aMailServerInfo.SvrType = 2
        aMailServerInfo.Active = ActiveCBox.Checked
    End Sub

    Protected Sub AddBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AddBtn.Click
        Try
            If HasError() Then
                Exit Sub
            End If

            ' A fresh record is needed here, otherwise PopulateMailServerInfo would overwrite
            ' whatever profile the field last held.
            aMailServerInfo = New ServerInfo()

            PopulateMailServerInfo()

            aMailServerInfoMgr.AddServerInfo(aMailServerInfo)
            Display(MAIL_PROFILE_ADDED)
        Catch ex As Exception
            UtilWeb.ShowEx(Status, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Names are compared trimmed and upper-cased, so " home " clashes with "HOME"; only AddBtn
    ''' calls this check.
    ''' </summary>
    Protected Function HasError() As Boolean
        aMailServerInfoList = Session("aMailServerInfoList")

        For Each aMailServerInfo In aMailServerInfoList
            If aMailServerInfo.ProfileName.ToUpper() = Trim(ProfileNameText.Text).ToUpper() Then
                Status.Text = ERR_SAME_PNAME
                Return True
            End If
        Next

        Return False
    End Function

    Protected Sub UpdateBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles UpdateBtn.Click
        Try
            aMailServerInfoList = Session("aMailServerInfoList")

            ' The loop variable is the shared field, so PopulateMailServerInfo edits the matched
            ' profile in place before it is saved.
            For Each aMailServerInfo In aMailServerInfoList
                If CType(aMailServerInfo.OID, String) = ProfileNameDList.SelectedValue Then
                    PopulateMailServerInfo()
                    aMailServerInfoMgr.UpdateServerInfo(aMailServerInfo)
                    Display(MAIL_PROFILE_UPDATED)
                End If
            Next

        Catch ex As Exception
            UtilWeb.ShowEx(Status, ex)
        End Try
    End Sub

    Protected Sub DelBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DelBtn.Click
        Try
            aMailServerInfoList = Session("aMailServerInfoList")

            For Each aMailServerInfo In aMailServerInfoList
                If CType(aMailServerInfo.OID, String) = ProfileNameDList.SelectedValue Then
                    If CType(aMailServerInfo.OID, String) = ProfileNameDList.SelectedValue Then
                        aMailServerInfoMgr.DeleteServerInfo(aMailServerInfo)
                        Display(MAIL_PROFILE_DELETED)
                        ' Display has already rebound the list after the delete, so the loop stops
                        ' here.
                        Exit For
                    End If
                End If
            Next

        Catch ex As Exception
            UtilWeb.ShowEx(Status, ex)
        End Try
    End Sub

    Protected Sub ProfileNameDList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ProfileNameDList.SelectedIndexChanged
        ' Refresh keeps the newly chosen Oid, which Display captures before rebinding and then
        ' reselects.
        Display(MAIL_PROFILE_REFRESHED)
    End Sub
End Class
