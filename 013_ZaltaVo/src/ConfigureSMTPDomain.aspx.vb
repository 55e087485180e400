Partial Public Class ConfigureSMTPDomain
    Inherits System.Web.UI.Page
    Private aSMTPDomainMgr As New SMTPDomainMgr()
    Private aSMTPDomain As SMTPDomain
    ''' <summary>
    ''' Filled by Display on each call, but on a later postback it stays Nothing until it is read
    ''' back from Session("aSMSDomainList"), as SMSLBox_SelectedIndexChanged does.
    ''' </summary>
    Private aSMSDomainList As Collection
    Private aEmailDomainList As Collection

    Private Const SMS_ADDED As String = "SMS Domain Added."
    Private Const SMS_UPDATED As String = "SMS Domain Updated."
    Private Const SMS_REMOVED As String = "SMS Domain Removed."
    Private Const EMAIL_ADDED As String = "Unprocessed SMTP Domain Added."
    Private Const EMAIL_UPDATED As String = "Unprocessed SMTP Domain Updated."
    Private Const EMAIL_REMOVED As String = "Unprocessed SMTP Domain Removed."
    Private Const DOMAIN_ERROR As String = "Please ensure domain is in correct expression."

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' The user and role check runs only when UtilConstants.WEB_SESSION is set, and it
            ' redirects to Out.aspx when no "User" is in the session or the user's role is not
            ' "Admin".
            If UtilConstants.WEB_SESSION Then
                UtilCommon.aSessionUser = CType(Session("User"), User)
                If UtilCommon.aSessionUser Is Nothing Then
                    Response.Redirect("Out.aspx")
                End If
                If Not UtilCommon.aSessionUser.UserRole.Equals("Admin") Then
                    Response.Redirect("Out.aspx")
                End If
            End If

            ' On the first request, Display loads both lists and then preselects the first SMS
            ' domain; because a VB Collection is 1-based, list-box index 0 matches Item(1).
            If Not Page.IsPostBack Then
                Display("")
                If aSMSDomainList.Count > 0 Then
                    SMSLBox.SelectedIndex = 0
                    aSMTPDomain = aSMSDomainList.Item(1)
                    SMSTBox.Text = aSMTPDomain.DomainName
                End If
            End If
        Catch ex As Exception
            UtilWeb.ShowEx(Status, ex)
        End Try
    End Sub

    Protected Sub Display(ByVal StatusTxt As String)
        ' GetSMTPDomainList(1) returns the SMS domains and GetSMTPDomainList(2) the unprocessed
        ' SMTP domains; only the SMS list is kept in Session, so its selection can be mapped back
        ' to an entry on later postbacks.
        aSMSDomainList = aSMTPDomainMgr.GetSMTPDomainList(1)
        Session("aSMSDomainList") = aSMSDomainList
        SMSLBox.DataSource = aSMSDomainList
        SMSLBox.DataTextField = "DomainName"
        ' Each item's value is the domain's Oid, which the remove and update handlers read back
        ' through SelectedValue.
        SMSLBox.DataValueField = "Oid"
        SMSLBox.DataBind()

        aEmailDomainList = New Collection()
        aEmailDomainList = aSMTPDomainMgr.GetSMTPDomainList(2)
        EmailLBox.DataSource = aEmailDomainList
        EmailLBox.DataTextField = "DomainName"
        EmailLBox.DataValueField = "Oid"
        EmailLBox.DataBind()
        Status.Text = StatusTxt
    End Sub

    Protected Sub AddSMSBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AddSMSBtn.Click
        ' When validation fails, only the status text changes: nothing is saved and the lists are
        ' not rebound.
        If UtilCommon.ValidateDomain(SMSTBox.Text) Then
            aSMTPDomain = New SMTPDomain()
            aSMTPDomain.DomainName = SMSTBox.Text
            aSMTPDomain.DomainType = 1
            aSMTPDomainMgr.AddSMTPDomain(aSMTPDomain)
            Display(SMS_ADDED)
        Else
            Status.Text = DOMAIN_ERROR
        End If
    End Sub

    Protected Sub RemoveSMSBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RemoveSMSBtn.Click
        If SMSLBox.SelectedIndex >= 0 Then
            ' SelectedValue holds the Oid bound in Display, converted to Long for the manager
            ' call; Display then rebinds both lists with the removal message.
            aSMTPDomainMgr.removeSMTPDomain(CLng(SMSLBox.SelectedValue))
            Display(SMS_REMOVED)
        End If
    End Sub
    ''' <summary>
    ''' Stores the text box value as a type 2 domain and rebinds both lists so the new entry
    ''' appears.
    ''' </summary>
    Protected Sub AddEmailBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AddEmailBtn.Click
        aSMTPDomain = New SMTPDomain()
        aSMTPDomain.DomainName = EmailTBox.Text
        aSMTPDomain.DomainType = 2
        aSMTPDomainMgr.AddSMTPDomain(aSMTPDomain)
        Display(EMAIL_ADDED)
    End Sub

    Protected Sub RemoveEmailBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RemoveEmailBtn.Click
        If EmailLBox.SelectedIndex >= 0 Then
            aSMTPDomainMgr.removeSMTPDomain(CLng(EmailLBox.SelectedValue))
            Display(EMAIL_REMOVED)
        End If
    End Sub

    ''' <summary>
    ''' Builds a fresh SMTPDomain carrying the selected item's Oid and the edited name, keeping type
    ''' 1, so the manager updates that existing record.
    ''' </summary>
    Protected Sub UpdateSMSBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles UpdateSMSBtn.Click
        If SMSLBox.SelectedIndex >= 0 Then
            aSMTPDomain = New SMTPDomain()
            aSMTPDomain.Oid = CLng(SMSLBox.SelectedValue)
            aSMTPDomain.DomainName = SMSTBox.Text
            aSMTPDomain.DomainType = 1
            aSMTPDomainMgr.UpdateSMTPDomain(aSMTPDomain)
            Display(SMS_UPDATED)
        End If
    End Sub

    Protected Sub UpdateEmailBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles UpdateEmailBtn.Click
        If EmailLBox.SelectedIndex >= 0 Then
            aSMTPDomain = New SMTPDomain()
            aSMTPDomain.Oid = CLng(EmailLBox.SelectedValue)
            aSMTPDomain.DomainName = EmailTBox.Text
            aSMTPDomain.DomainType = 2
            aSMTPDomainMgr.UpdateSMTPDomain(aSMTPDomain)
            Display(EMAIL_UPDATED)
        End If
    End Sub

    Protected Sub SMSLBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SMSLBox.SelectedIndexChanged
        If SMSLBox.SelectedIndex >= 0 Then
            aSMSDomainList = CType(Session("aSMSDomainList"), Collection)
            ' The session copy holds the list as last bound, so its order matches the list box;
            ' the 0-based index is shifted by one, so selected index 2 reads Item(3).
            aSMTPDomain = aSMSDomainList.Item(SMSLBox.SelectedIndex + 1)
            SMSTBox.Text = aSMTPDomain.DomainName
        End If
    End Sub


End Class
