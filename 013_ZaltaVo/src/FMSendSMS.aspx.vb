' Sends a text message as email to SMS gateway addresses, built as each mobile number followed by
' "@" and the domain name from the fl_smtp_domain row with domaintype 1, through the SMTP server
' at 127.0.0.1. Recipients can come from three sources: semicolon-separated numbers typed in Nos,
' contacts ticked in SelectGridView, and a group chosen in MainGroupList. Ticked contact oids are
' kept as one string in Session("CurContacts"), which is reset on first load and replaced by the
' DisplayPanel callback. The StatusPanel callback with "send" runs Send, which checks its inputs
' and calls SendSMS.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports QuaroRel.UtilCommon
Imports ObleTo.BoUO
Imports ObleTo.UtilString
Imports DevExpress.Web.ASPxCallbackPanel
Imports DevExpress.Web.ASPxHtmlEditor
Imports FlWeb

Partial Class FMSendSMS
    Inherits System.Web.UI.Page
    Dim aContactsStr As String
    ''' <summary>
    ''' One data access object shared by every method on the page for all table reads and contact
    ''' lookups.
    ''' </summary>
    Dim aConfigDB As AccessDB = New AccessDB
    Dim aGroupDT As DataTable
    Dim aGroupTable As String = "fl_contactgroup"
    Dim aContactTable As String = "fl_contact"
    Dim aDBInfo As Hashtable

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' The session user's Email is used later as the From address of every message.
            aSessionUser = Session("User")
            If Not IsPostBack And Not IsCallback Then
                If aSessionUser.UserRole = "Admin" Then
                    ASPxTabControl1.Visible = False
                End If

                ' With no sender address the send button is hidden and neither group combo is
                ' filled.
                If FixNull(aSessionUser.Email.Equals("")) Then
                    SendButton.Visible = False
                    Status.Text = "Email Address Not Configured"
                Else
                    SenderEmail.Text = aSessionUser.Email
                    ' Both combos show groupname and carry the group oid as their value.
                    aGroupDT = aConfigDB.GetDTSort(aGroupTable, "groupname")
                    UtilDevex.PopulateCombo(ContactGroupList, aGroupDT, "groupname", "oid")
                    UtilDevex.PopulateCombo(MainGroupList, aGroupDT, "groupname", "oid")
                End If
                ' Starting each fresh page load with no selected contacts keeps an earlier
                ' selection in the session from being reused.
                Session("CurContacts") = ""
                DisplaySelectedContacts()
            End If
        Catch ex As Exception
            UtilWeb.ShowEx(Status, ex)
        End Try
    End Sub

    Sub DisplaySelectedContacts()
        Try
            ' An empty key string means no contacts are selected, so the grid is unbound and
            ' hidden.
            If Session("CurContacts") = "" Then
                DisplayGridView.DataSource = ""
                DisplayGridView.Visible = False
            Else
                ' Loads the fl_contact rows whose oid appears in the stored key string.
                UtilDevex.PopulateGridView(DisplayGridView, aConfigDB.GetKeyListDT("fl_contact", "oid", Session("CurContacts")), "oid")
                DisplayGridView.Visible = True
            End If
        Catch ex As Exception
            UtilWeb.ShowEx(DisplayGridView, ex)
        End Try
    End Sub

    Sub Send()
        Try
            ' Blank or whitespace-only content stops the send before any recipient is looked up.
            If Trim(Content.Text) = "" Then
                Status.Text = "Content is Empty."
            Else
                Dim strNos, strContacts, strGroup As String
                strNos = ""
                strContacts = ""
                strGroup = ""
                strNos = Trim(Nos.Text)
                strContacts = Trim(Session("CurContacts"))
                If MainGroupList.SelectedItem IsNot Nothing Then
                    strGroup = MainGroupList.SelectedItem.Value.ToString
                End If

                ' At least one source is needed; a group alone is enough, for example.
                If strNos = "" And strContacts = "" And strGroup = "" Then
                    Status.Text = "There is no Recipient."
                Else
                    Dim inInfo As Hashtable = New Hashtable
                    inInfo.Add("sender", aSessionUser.Email)
                    inInfo.Add("subject", "From Web Send")
                    inInfo.Add("content", Trim(Content.Text))

                    Dim msgStatus As String = ""
                    ' If no fl_smtp_domain row has domaintype 1, Rows(0) throws and the Catch
                    ' shows the error in Status.
                    msgStatus = SendSMS(inInfo, Trim(Nos.Text), Session("CurContacts"), strGroup, aConfigDB.GetDT("SELECT * FROM fl_smtp_domain WHERE domaintype = 1").Rows(0))

                    ' SendSMS returns an empty string only when it reached the Send call without
                    ' throwing, so empty means success.
                    If msgStatus = "" Then
                        msgStatus = "Send SMS Successful."
                    End If
                    Status.Text = msgStatus
                End If
            End If
        Catch ex As Exception
            UtilWeb.ShowEx(Status, ex)
        End Try
    End Sub

    Function SendSMS(ByVal inInfo As Hashtable, ByVal inNosStr As String, _
                     ByVal inContactsStr As String, ByVal inContactsGroupStr As String, _
                     ByVal inFluidSMSRow As DataRow) As String
        Dim aContactTable As String = "fl_contact"
        Dim aSmtpDomain As String = ""
        Dim aContacts As DataTable
        Dim aNos As String
        Dim aMailMsg As System.Net.Mail.MailMessage = New System.Net.Mail.MailMessage
        Dim amail As String
        Dim aMailList As Generic.List(Of String)
        Dim aContactRow As DataRow
        Dim aSmtpClient As System.Net.Mail.SmtpClient = New System.Net.Mail.SmtpClient
        aMailList = New Generic.List(Of String)
        Dim aToMail As String = ""
        Dim msg As String = ""
        Try
            ' An empty domain name skips every recipient step and returns a message instead.
            aSmtpDomain = inFluidSMSRow("domainname")
            If aSmtpDomain <> "" Then
                If Not inNosStr.Equals("") Then
                    Dim nosList As Object
                    ' For example "0123; 0456;;" becomes 0123@domain and 0456@domain, and the
                    ' empty pieces are skipped.
                    nosList = Split(inNosStr, ";")
                    For Each aNos In nosList
                        If Trim(aNos) <> "" Then
                            aMailList.Add(Trim(aNos) & "@" & aSmtpDomain)
                        End If
                    Next
                End If

                If Not inContactsGroupStr.Equals("") Then
                    ' Group members without a mobile number are skipped in the loop below.
                    aContacts = aConfigDB.GetContactsByGroup(inContactsGroupStr, "mobileno")
                    For Each aContactRow In aContacts.Rows
                        If FixNull(aContactRow("mobileno")) <> "" Then
                            aMailList.Add(FixNull(aContactRow("mobileno")) & "@" & aSmtpDomain)
                        End If
                    Next
                End If

                If Not inContactsStr.Equals("") Then
                    ' A number found in more than one source is added once per occurrence, since
                    ' the list is not deduplicated.
                    aContacts = aConfigDB.GetKeyListDT(aContactTable, "oid", inContactsStr)
                    For Each aContactRow In aContacts.Rows
                        If FixNull(aContactRow("mobileno")) <> "" Then
                            aMailList.Add(FixNull(aContactRow("mobileno")) & "@" & aSmtpDomain)
                        End If
                    Next
                End If

                ' An empty list returns a message rather than sending a mail with no recipients.
                If aMailList.Count > 0 Then
                    aMailMsg.From = New System.Net.Mail.MailAddress(inInfo("sender"))

                    For Each amail In aMailList
                        ' All recipients go on one message, so a single Send call delivers to
                        ' every address.
                        aMailMsg.To.Add(New System.Net.Mail.MailAddress(amail))
                    Next

                    ' The trimmed content is followed by a fixed run of spaces.
                    aMailMsg.Body = Trim(inInfo("content")) & "                                                                              "
                    aMailMsg.BodyEncoding = System.Text.Encoding.ASCII
                    aMailMsg.IsBodyHtml = False

                    ' ASCII stays the body encoding unless IsUnicode reports that the subject or
                    ' the content needs Unicode, in which case both switch.
                    If QuaroRel.UtilCommon.IsUnicode(inInfo("subject")) Or QuaroRel.UtilCommon.IsUnicode(inInfo("content")) Then
                        aMailMsg.SubjectEncoding = System.Text.Encoding.Unicode
                        aMailMsg.BodyEncoding = System.Text.Encoding.Unicode
                    End If

                    aMailMsg.Subject = inInfo("subject")

                    aSmtpClient.Host = "127.0.0.1"
                    ' The port comes from the first row of fl_sys_config.
                    aSmtpClient.Port = aConfigDB.GetDT("SELECT * FROM fl_sys_config").Rows(0)("SmtpPort")
                    aSmtpClient.Send(aMailMsg)
                Else
                    msg = "There are no recipients with a mobile no."
                End If
            Else
                msg = "The smtp domain is empty."
            End If
        Finally
            ' The message and client are disposed even when Send throws, and the exception then
            ' reaches the Catch in Send.
            aMailMsg.Dispose()
            aSmtpClient.Dispose()
        End Try
        Return msg
    End Function
    Protected Sub StatusPanel_Callback(ByVal source As Object, ByVal e As DevExpress.Web.ASPxClasses.CallbackEventArgsBase) _
    Handles StatusPanel.Callback
        If e.Parameter = "send" Then
            Send()
        ElseIf e.Parameter = "result" Then
            Status.Text = Session("SendStatus")
            Session("SendStatus") = ""
        End If
    End Sub
#Region "Callback Grid"
    Sub DisplayContacts()
        Try
            Dim groupID As String
            groupID = ""
            ' With no group chosen, an empty group id is passed to GetContactsByGroup.
            If Not ContactGroupList.SelectedItem Is Nothing Then
                groupID = ContactGroupList.SelectedItem.Value.ToString
            End If
            UtilDevex.PopulateGridView(SelectGridView, aConfigDB.GetContactsByGroup(groupID, "mobileno"), "oid")
            ' Rebinding clears any earlier ticks so they don't carry over to a different group's
            ' rows.
            SelectGridView.Selection.UnselectAll()
        Catch ex As Exception
            UtilWeb.ShowEx(SelectGridView, ex)
        End Try
    End Sub
    Private Sub SelectGridView_AfterPerformCallback(ByVal sender As Object, ByVal e As DevExpress.Web.ASPxGridView.ASPxGridViewAfterPerformCallbackEventArgs) Handles SelectGridView.AfterPerformCallback
        ' The contact grid is rebound after each of its callbacks.
        DisplayContacts()
    End Sub
#End Region
    Protected Sub DisplayPanel_Callback(ByVal source As Object, ByVal e As DevExpress.Web.ASPxClasses.CallbackEventArgsBase) _
    Handles DisplayPanel.Callback
        ' "clear" empties the selection without refreshing DisplayGridView during this callback.
        If e.Parameter = "clear" Then
            Session("CurContacts") = ""
        Else
            ' Replaces, rather than adds to, the stored selection with the oids currently ticked
            ' in SelectGridView.
            Session("CurContacts") = ConvListToStr(SelectGridView.GetSelectedFieldValues("oid"))
            DisplaySelectedContacts()
        End If
    End Sub

End Class
