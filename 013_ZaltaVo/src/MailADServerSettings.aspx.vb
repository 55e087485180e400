' Admin-only page for managing stored mail server profiles: it lists them in a dropdown, shows the
' selected one in edit fields, and adds, updates, deletes or test-sends with them. Display reloads
' the list from MailServerInfoMgr, caches it in Session, picks a selection based on the status
' text it is given, and fills the fields. The button handlers read that cached list back instead
' of reloading it. The aMailServerInfo field doubles as the For Each variable in several methods,
' so PopulateMailServerInfo writes into whichever entry a loop last assigned, or into the new
' object AddBtn_Click creates.
Imports DevExpress.Web.ASPxTabControl
Imports ObleTo
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports System.Net.Mail


Partial Class MailADServerSettings
    Inherits System.Web.UI.Page


    ' Test Email Subject and Body ----------------------------------------------------
    Private Const TEST_SUBJECT As String = "Test Email Subject"
    Private Const TEST_BODY As String = "This is a test email from Fluid SMS Gateway 2.0"

    ' Succes Mail Message ----------------------------------------------------
    Private Const MAIL_SUCCESS As String = "Test Email Sent Successfully"
    ''' <summary>
    ''' These status texts double as keys in Display's Select Case and decide which dropdown item is
    ''' selected after each action, so each must keep a distinct value.
    ''' </summary>
    Private Const MAIL_PROFILE_ADDED As String = "Mail Profile Added."
    Private Const MAIL_PROFILE_UPDATED As String = "Mail Profile Updated."
    Private Const MAIL_PROFILE_DELETED As String = "Mail Profile Deleted."
    Private Const MAIL_PROFILE_REFRESHED As String = "Mail Profile Refreshed."
    Private Const DEFAULT_PROFILE_CANNOT_DELETE As String = "The default Profile Cannot be Deleted."

    Private Const DEFAULT_PROFILE As String = "DEFAULT PROFILE"
    Private Const ERR_SAME_PNAME As String = "Same Profile Name."

    Private aUser As User
    Private aMailServerInfoList As Collection
    Private aMailServerInfoMgr As MailServerInfoMgr
    Private aMailServerInfo As ServerInfo


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' When session checks are on, a request is redirected before any profile data loads
            ' unless it has a session user whose role is exactly "Admin".
            If UtilConstants.WEB_SESSION Then
                aSessionUser = Session("User")
                If aSessionUser Is Nothing Then
                    Response.Redirect("Out.aspx")
                End If

                If Not aSessionUser.UserRole.Equals("Admin") Then
                    Response.Redirect("Out.aspx")
                End If
            End If

            ' The manager is recreated on every request, postbacks included, because page fields
            ' do not survive between requests.
            aMailServerInfoMgr = New MailServerInfoMgr
            If Not Page.IsPostBack Then
                Display("")
            End If
        Catch ex As Exception
            ShowEx(Status, ex)
        End Try
    End Sub


    Sub Display(ByVal statusTxt As String)
        Try
            Dim LOid As String = ""

            ' Capture the current OID before DataBind replaces the items, so an update or refresh
            ' can reselect the same profile afterwards.
            If FixNull(ProfileNameDList.SelectedValue) <> "" Then
                LOid = ProfileNameDList.SelectedValue
            End If

            aMailServerInfoList = aMailServerInfoMgr.GetServerInfoList(1, False)
            ' Cached so handlers on later postbacks match the dropdown's OID against the same list
            ' that was bound, without reloading.
            Session("aMailServerInfoList") = aMailServerInfoList

            ProfileNameDList.DataSource = aMailServerInfoList
            ProfileNameDList.DataTextField = "ProfileName"
            ProfileNameDList.DataValueField = "OID"
            ProfileNameDList.DataBind()

            ' After an add, the last item is selected. After an update or a dropdown change, the
            ' remembered OID is selected. After a delete or the first load, the first item is
            ' selected. Any other text leaves the selection DataBind produced.
            Select Case statusTxt
                Case MAIL_PROFILE_ADDED
                    ProfileNameDList.SelectedIndex = ProfileNameDList.Items.Count - 1
                Case MAIL_PROFILE_UPDATED, MAIL_PROFILE_REFRESHED
                    ProfileNameDList.SelectedValue = LOid
                Case MAIL_PROFILE_DELETED, ""
                    ProfileNameDList.SelectedIndex = 0
            End Select

            ' Fields are filled from the entry whose OID matches the resulting selection; with no
            ' match they keep their previous contents.
            For Each aMailServerInfo In aMailServerInfoList
                If CStr(aMailServerInfo.OID) = ProfileNameDList.SelectedValue Then
                    PopulateFields(aMailServerInfo)
                End If
            Next
            Status.Text = statusTxt
        Catch ex As Exception
            ShowEx(Status, ex)
        End Try
    End Sub


    ' test email server settings
    Protected Sub TestEmailBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles TestEmailBtn.Click
        Dim client As New SmtpClient
        Dim message As MailMessage = Nothing


        Try
            aMailServerInfoList = Session("aMailServerInfoList")

            For Each aMailServerInfo In aMailServerInfoList
                If CStr(aMailServerInfo.OID) = ProfileNameDList.SelectedValue Then
                    ' The sender and recipient come from the text boxes, while host, port,
                    ' credentials and SSL come from the cached saved profile, so unsaved edits to
                    ' server settings are not what gets tested.
                    message = New MailMessage(FrEmailText.Text, ToEmailText.Text, TEST_SUBJECT, TEST_BODY)
                    client.Host = aMailServerInfo.Server
                    client.Port = aMailServerInfo.Port
                    ' Credentials are set only when the profile has a user ID; otherwise the
                    ' client sends without credentials from this profile.
                    If aMailServerInfo.UserID IsNot Nothing Then
                        client.Credentials = New System.Net.NetworkCredential(aMailServerInfo.UserID, aMailServerInfo.Password)
                    End If
                    If aMailServerInfo.EnableSSL = 1 Then
                        client.EnableSsl = True
                    Else
                        client.EnableSsl = False
                    End If

                    client.Send(message)
                    Status.Text = MAIL_SUCCESS
                End If
            Next

        Catch ex As Exception
            ShowEx(Status, ex)
        Finally
            ' message stays Nothing when no profile matched, so it is disposed only if it was
            ' created; the client is disposed in every case.
            If message IsNot Nothing Then
                message.Dispose()
            End If
            client.Dispose()
        End Try
    End Sub


    Sub PopulateMailServerInfo()
        aMailServerInfo.ProfileName = Trim(ProfileNameText.Text)
        aMailServerInfo.Server = Trim(MailServer.Text)
        aMailServerInfo.Port = Trim(MailPort.Text)
        aMailServerInfo.UserID = Trim(MailUserID.Text)
        ' PopulateFields always blanks the password box, so an empty box keeps the stored
        ' password. The password is overwritten only when text was typed or when Password is still
        ' Nothing.
        If MailPassword.Text <> "" OrElse aMailServerInfo.Password Is Nothing Then
            aMailServerInfo.Password = MailPassword.Text
        End If
        If EnableSSLCheck.Checked Then
            aMailServerInfo.EnableSSL = 1
        Else
            aMailServerInfo.EnableSSL = 0
        End If
        aMailServerInfo.FrEmail = Trim(FrEmailText.Text)
        aMailServerInfo.ToEmail = Trim(ToEmailText.Text)
        aMailServerInfo.SvrType = 1
    End Sub


    ' add mail server settings to db
    Protected Sub AddBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles AddBtn.Click
        Try
            ' HasError must run before the New below, because its loop reassigns the
            ' aMailServerInfo field.
            If HasError() Then
                Exit Sub
            End If
            aMailServerInfo = New ServerInfo
            PopulateMailServerInfo()
            aMailServerInfoMgr.AddServerInfo(aMailServerInfo)
            Display(MAIL_PROFILE_ADDED)
        Catch ex As Exception
            ShowEx(Status, ex)
        End Try
    End Sub

    Protected Function HasError() As Boolean
        aMailServerInfoList = Session("aMailServerInfoList")

        For Each aMailServerInfo In aMailServerInfoList
            ' The match ignores case and surrounding spaces: " office " collides with an existing
            ' "OFFICE", and the page shows the duplicate-name message.
            If aMailServerInfo.ProfileName.ToUpper = Trim(ProfileNameText.Text).ToUpper Then
                Status.Text = ERR_SAME_PNAME
                Return True
            End If
        Next
        Return False
    End Function

    Protected Sub PopulateFields(ByVal aMailServerInfo As ServerInfo)

        ProfileNameText.Text = FixNull(aMailServerInfo.ProfileName)
        MailServer.Text = FixNull(aMailServerInfo.Server)
        MailPort.Text = FixNull(aMailServerInfo.Port)
        MailUserID.Text = FixNull(aMailServerInfo.UserID)
        ' The stored password is never shown; a blank box on save keeps it, per
        ' PopulateMailServerInfo.
        MailPassword.Text = ""
        If aMailServerInfo.EnableSSL = 1 Then
            EnableSSLCheck.Checked = True
        Else
            EnableSSLCheck.Checked = False
        End If

        FrEmailText.Text = FixNull(aMailServerInfo.FrEmail)
        ToEmailText.Text = FixNull(aMailServerInfo.ToEmail)
    End Sub


    ' update existing mail server settings in db based on id value for profile selected in listbox
    Protected Sub UpdateBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles UpdateBtn.Click
        Try
            aMailServerInfoList = Session("aMailServerInfoList")

            For Each aMailServerInfo In aMailServerInfoList
                If CStr(aMailServerInfo.OID) = ProfileNameDList.SelectedValue Then
                    ' The matched cached entry is edited in place, because the loop variable is
                    ' the same field PopulateMailServerInfo writes to.
                    PopulateMailServerInfo()
                    aMailServerInfoMgr.UpdateServerInfo(aMailServerInfo)
                    Display(MAIL_PROFILE_UPDATED)
                End If
            Next
        Catch ex As Exception
            ShowEx(Status, ex)
        End Try
    End Sub


    ' delete existing mail server settings in db based on id value for profile selected in listbox
    Protected Sub DelBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles DelBtn.Click
        Try
            aMailServerInfoList = Session("aMailServerInfoList")

            ' Refusing when only one profile is cached means this page never empties the dropdown
            ' that Display selects from.
            If aMailServerInfoList.Count = 1 Then
                Status.Text = DEFAULT_PROFILE_CANNOT_DELETE
                Exit Sub
            End If

            For Each aMailServerInfo In aMailServerInfoList
                If CStr(aMailServerInfo.OID) = ProfileNameDList.SelectedValue Then
                    aMailServerInfoMgr.DeleteServerInfo(aMailServerInfo)
                    Display(MAIL_PROFILE_DELETED)
                    ' Stop after the delete because Display has already rebound the dropdown and
                    ' replaced the cached list.
                    Exit For
                End If
            Next
        Catch ex As Exception
            ShowEx(Status, ex)
        End Try
    End Sub

    Protected Sub ProfileNameDList_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ProfileNameDList.SelectedIndexChanged
        ' Display reselects the newly chosen OID and loads that profile's fields.
        Display(MAIL_PROFILE_REFRESHED)
    End Sub
End Class
