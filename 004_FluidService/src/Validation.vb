' Checks incoming senders against the fl_user table of the configuration database and delivers
' notification mail, either into a user's local POP store or through an SMTP server chosen by id.
' The constructor sets the database connection string, and every query method depends on it. All
' sending methods share one SmtpClient and one MailMessage field. Each builds a fresh message,
' then reconfigures host, port, credentials and SSL right before Send, so that setup must stay
' directly ahead of each send. A server id of 0 means the POP store instead of SMTP, and most
' failures are logged and returned as False or as a silent exit.
Imports ZaltaVo

Public Class Validation
    ''' <summary>
    ''' Every send method replaces this message before using it, and no method reads a value left
    ''' over from an earlier call.
    ''' </summary>
    Dim aMailMessage As System.Net.Mail.MailMessage
    Dim aPOPMgr As New POPMgr
    ''' <summary>
    ''' Host, port, credentials and SSL stay on this client between sends, so each SMTP path sets
    ''' them again before calling Send.
    ''' </summary>
    Dim emailClient As New System.Net.Mail.SmtpClient
    Const ADServerInfoTB As String = "fl_adserver"
    Dim aFluidConfigDB As New AccessDB
    Dim aMailServerInfoMgr As New MailServerInfoMgr
    Dim aMailServerInfo As ServerInfo

    Public Sub New()
        ' Must run before any GetDT call, because every lookup in this class goes through this
        ' connection.
        aFluidConfigDB.SetConnStr(UtilConstants.ConfigDBConnStr)
    End Sub
    ''' <summary>
    ''' Returns the email of the 'admin' user row. Falls back to a fixed default address when there
    ''' is no such row, when its email column is empty or null, or when the query throws.
    ''' </summary>
    Public Function GetSystemSender() As String
        Dim aDataRow As DataRow
        Dim aDataTable As DataTable
        Dim sqlstring As String = "SELECT * FROM fl_user WHERE userid = 'admin'"

        Try
            aDataTable = aFluidConfigDB.GetDT(sqlstring)
            If aDataTable.Rows.Count > 0 Then
                aDataRow = aDataTable.Rows(0)
                If UtilServiceConstants.FixNull(aDataRow("email")) = "" Then
                    Return "administrator@company.example"
                Else : Return aDataRow("email")
                End If
            End If
        Catch ex As Exception
            UtilServiceMessage.ErrLog("Validation:GetSystemSender:" & ex.Message)
        End Try

        Return "administrator@company.example"
    End Function
    Public Function IsUserValid(ByVal FromEmail As String) As Boolean
        Dim aDataRow As DataRow
        Dim aDataTable As DataTable
        Dim sqlstring As String

        ' The literal sender "SYSTEM" is accepted without a database lookup.
        If FromEmail = "SYSTEM" Then
            UtilServiceMessage.DebugLog("Validation:IsUserValid:True:SYSTEM")
            Return True
        Else
            ' Doubling single quotes keeps an address such as o'neil@host as one SQL string
            ' literal.
            sqlstring = "SELECT * FROM fl_user WHERE email = '" & Replace(FromEmail, "'", "''") & "'"
            Try
                aDataTable = aFluidConfigDB.GetDT(sqlstring)
                If aDataTable.Rows.Count > 0 Then
                    UtilServiceMessage.DebugLog("Validation:IsUserValid:True")
                    Return True
                Else
                    UtilServiceMessage.DebugLog("Validation:IsUserValid:False")
                    ' An unknown sender is sent a rejection mail through SendUserInvalidEmail, and
                    ' its success or failure does not change the False result.
                    SendUserInvalidEmail(FromEmail)
                    Return False
                End If
            Catch ex As Exception
                ' A database error also gives False, but no rejection mail is sent.
                UtilServiceMessage.ErrLog("Validation:IsUserValid:" & ex.Message)
                Return False
            End Try
        End If
    End Function
    Public Function IsCreditExceeded(ByVal FromEmail As String) As Boolean
        Dim aDataTable As DataTable
        Dim sqlstring As String

        ' Returns True only for a user with bound_credit set whose used_credit has reached
        ' avail_credit.
        sqlstring = "SELECT * FROM fl_user WHERE email = '" & Replace(FromEmail, "'", "''") & "'"
        Try
            aDataTable = aFluidConfigDB.GetDT(sqlstring)
            ' With no matching user, Rows(0) throws, and the handler below turns that into False.
            Dim aDataRow As DataRow = aDataTable.Rows(0)
            If CBool(aDataRow("bound_credit")) = True Then
                ' For example, used 100 against available 100 returns True, while 99 against 100
                ' returns False.
                If aDataRow("used_credit") >= aDataRow("avail_credit") Then
                    Return True
                End If
            End If
            Return False
        Catch ex As Exception
            ' Any error reads as "not exceeded", so the caller is not blocked by it.
            UtilServiceMessage.ErrLog("Validation:IsCreditBound:" & ex.Message)
            Return False
        End Try
    End Function
    Public Function SendUserInvalidEmail(ByVal Email As String) As Boolean
        Try
            aMailMessage = New System.Net.Mail.MailMessage(GetSystemSender(), Email, "Invalid User For Fluid SMS", "You are not licensed to use Fluid SMS.")
            ' The rejection mail always goes through mail server row 1 by SMTP and never into the
            ' POP store.
            ProcessEmailClient(emailClient, 1)
            emailClient.Send(aMailMessage)
            UtilServiceMessage.DebugLog("Validation:SendUserInvalidEmail:SendEmail")
            Return True
        Catch ex As Exception
            UtilServiceMessage.ErrLog("Validation:SendUserInvalidEmail:" & ex.Message)
            Return False
        End Try
    End Function
    Public Function GetRoutedEmail() As Collection
        Dim aDataRow As DataRow
        Dim aDataTable As DataTable
        Dim sqlstring As String
        Dim aCollection As Collection
        Dim i As Integer

        ' Collects the email column of every user flagged for incoming notification, in table
        ' order.
        sqlstring = "SELECT * FROM fl_user WHERE in_notify = true"
        aCollection = New Collection
        Try
            aDataTable = aFluidConfigDB.GetDT(sqlstring)
            For i = 0 To aDataTable.Rows.Count - 1
                aDataRow = aDataTable.Rows(i)
                aCollection.Add(aDataRow("email"))
            Next
        Catch ex As Exception
            ' If the query fails partway, the emails already added are still returned.
            UtilServiceMessage.ErrLog("Validation:GetRoutedEmail:" & ex.Message)
        End Try
        Return aCollection
    End Function
    ''' <summary>
    ''' Sends one message per user in the collection, using the incoming-route server from the
    ''' receive options.
    ''' </summary>
    Public Sub SendRcvEmail(ByVal Subject As String, ByVal Body As String, ByVal routeCollection As Collection)
        Dim aReceiveOption As ReceiveOption
        Dim aReceiveOptionMgr As New ReceiveOptionMgr
        Dim aUser As User
        Dim i As Integer

        Try
            aReceiveOption = aReceiveOptionMgr.GetReceiveOption
            ' VB Collection indexes start at 1, and each item must be a User object because it is
            ' read through aUser.
            For i = 1 To routeCollection.Count
                aUser = routeCollection(i)
                aMailMessage = New System.Net.Mail.MailMessage(GetSystemSender(), aUser.Email, Subject, Body)
                ' The same receive option applies to every recipient, so either all go to POP
                ' stores or all go through one SMTP server.
                If aReceiveOption.RouteIncomingMSvrOid = 0 Then
                    If Not aPOPMgr.AddMessage(aUser.UserID, aMailMessage) Then UtilServiceMessage.DebugLog("Validation:SendRcvEmail:POP Add Failure.")
                Else
                    ProcessEmailClient(emailClient, aReceiveOption.RouteIncomingMSvrOid)
                    emailClient.Send(aMailMessage)
                    UtilServiceMessage.DebugLog("Validation:SendEmail:Email Sent")
                End If
            Next
        Catch ex As Exception
            ' A failure for one recipient ends the loop, so later recipients in the collection get
            ' nothing.
            UtilServiceMessage.ErrLog("Validation:SendRcvEmail:" & routeCollection.Count & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Sends only when the sender matches a fl_user row. A mailoid of 0 stores the message in that
    ''' user's POP mailbox, and any other value sends through that server.
    ''' </summary>
    Public Function SendEmail(ByVal sender As String, ByVal recipient As String, ByVal Subject As String, ByVal Body As String, ByVal mailoid As Integer) As Boolean
        Dim aDataRow As DataRow
        Dim aDataTable As DataTable
        Dim sqlstring As String

        sqlstring = "SELECT * FROM fl_user WHERE email = '" & Replace(sender, "'", "''") & "'"
        Try
            aDataTable = aFluidConfigDB.GetDT(sqlstring)
            UtilServiceMessage.DebugLog("Validation:SendEmail:sender:" & sender & "|recipient:" & recipient & "|Subject:" & Subject & "|fl_user count:" & aDataTable.Rows.Count)
            If aDataTable.Rows.Count > 0 Then
                aDataRow = aDataTable.Rows(0)
                aMailMessage = New System.Net.Mail.MailMessage
                ' A malformed sender or recipient address throws here, and the handler below turns
                ' it into False.
                aMailMessage.From = New System.Net.Mail.MailAddress(sender)
                aMailMessage.Sender = New System.Net.Mail.MailAddress(sender)
                aMailMessage.To.Add(New System.Net.Mail.MailAddress(recipient))
                aMailMessage.Subject = Subject
                aMailMessage.Body = Body
                If mailoid = 0 Then
                    ' A failed POP add is only logged, and the method still returns True.
                    If Not aPOPMgr.AddMessage(aDataRow("userid"), aMailMessage) Then UtilServiceMessage.DebugLog("Validation:SendEmail:POP Add Failure.")
                Else
                    ProcessEmailClient(emailClient, mailoid)
                    emailClient.Send(aMailMessage)
                    UtilServiceMessage.DebugLog("Validation:SendEmail:Email Sent")
                End If
                Return True
            End If
        Catch ex As Exception
            UtilServiceMessage.ErrLog("Error:Validation:SendEmail:" & ex.Message)
        End Try
        Return False
    End Function
    Public Function SendTransEmail(ByVal aMessage As Message) As Boolean
        Dim MessageProcess As String = ""
        Dim aDataTable As DataTable
        Dim sqlstring As String
        Dim PlainOid As String = ""
        Dim HTMLOid As String = ""
        Dim MacroOid As String = ""
        ' The domain lookup runs on every call, even when the recipient already has an "@" or the
        ' method returns early.
        Dim SMTPDomain As String = GetSMTPDomain()

        ' The message sender must be a known user, otherwise the method returns False without
        ' sending.
        sqlstring = "SELECT * FROM fl_user WHERE email = '" & Replace(aMessage.Sender, "'", "''") & "'"
        Try
            aDataTable = aFluidConfigDB.GetDT(sqlstring)
            UtilServiceMessage.DebugLog("Validation:SendTransEmail:sender:" & aMessage.Sender & "|Subject:" & aMessage.ProcessedSubject & "|Recipient:" & aMessage.ProcessedRecipient & "|fl_user count:" & aDataTable.Rows.Count)
            If aDataTable.Rows.Count > 0 Then
                Dim aSender As System.Net.Mail.MailAddress
                Dim aRecipient As System.Net.Mail.MailAddress
                Dim aRecipientStr As String

                aMailMessage = New System.Net.Mail.MailMessage()
                aSender = New System.Net.Mail.MailAddress(aMessage.Sender)
                aMailMessage.Sender = aSender
                aMailMessage.From = aSender
                ' An empty processed recipient stops the send even when RouteUserEmail is set.
                If aMessage.ProcessedRecipient = "" Then
                    UtilServiceMessage.DebugLog("Validation:SendTransEmail:No email recipient.")
                    Return False
                End If
                ' A routed user email takes priority over the processed recipient.
                If aMessage.RouteUserEmail <> "" Then
                    aRecipient = New System.Net.Mail.MailAddress(aMessage.RouteUserEmail)
                Else
                    aRecipientStr = aMessage.ProcessedRecipient
                    If Not aRecipientStr.Contains("@") Then aRecipientStr = aRecipientStr & "@" & SMTPDomain
                    aRecipient = New System.Net.Mail.MailAddress(aRecipientStr)
                End If
                aMailMessage.To.Add(aRecipient)
                aMailMessage.Subject = aMessage.ProcessedSubject
                aMailMessage.Body = aMessage.ProcessedMessage
                ' A FAILURE status always uses the failure server option. Otherwise the server
                ' depends on whether the message was routed to a user.
                If aMessage.Status = "FAILURE" Then
                    If aMessage.TransmissionOption("SendFailToServerMSvrOid") = 0 Then
                        If Not aPOPMgr.AddMessage(aMessage.User.UserID, aMailMessage) Then UtilServiceMessage.DebugLog("Validation:SendTransEmail:POP Add Failure.")
                    Else
                        ProcessEmailClient(emailClient, aMessage.TransmissionOption("SendFailToServerMSvrOid"))
                        emailClient.Send(aMailMessage)
                        UtilServiceMessage.DebugLog("Validation:SendTransEmail:Using Failure Mail Account")
                    End If
                Else
                    Dim MailSvrOid As Integer = 0

                    ' Routed messages use RouteUserMSvrOid and the rest use SendEmailMSvrOid, and
                    ' either value being 0 means the user's POP store.
                    If UtilServiceConstants.FixNull(aMessage.RouteUserEmail) <> "" Then
                        MailSvrOid = aMessage.TransmissionOption("RouteUserMSvrOid")
                    Else
                        MailSvrOid = aMessage.TransmissionOption("SendEmailMSvrOid")
                    End If
                    If MailSvrOid = 0 Then
                        If Not aPOPMgr.AddMessage(aMessage.User.UserID, aMailMessage) Then UtilServiceMessage.DebugLog("Validation:SendTransEmail:POP Add Failure.")
                    Else
                        ProcessEmailClient(emailClient, MailSvrOid)
                        emailClient.Send(aMailMessage)
                        UtilServiceMessage.DebugLog("Validation:SendTransEmail:Using Transmission Mail Account")
                    End If
                End If
                ' This log line and the True result also follow a POP add that only logged a
                ' failure.
                UtilServiceMessage.DebugLog("Validation:SendTransEmail:Email Sent")
                Return True
            End If
        Catch ex As Exception
            UtilServiceMessage.ErrLog("Error:Validation:SendTransEmail:" & ex.Message)
            Return False
        End Try
        Return False
    End Function
    Private Function GetSMTPDomain() As String
        Try
            Dim aSMTPDomainMgr As New SMTPDomainMgr
            Dim aDomainCollection As New Collection
            Dim aSMTPDomain As SMTPDomain

            ' Takes the first domain in the list returned for argument 1.
            aDomainCollection = aSMTPDomainMgr.GetSMTPDomainList(1)
            aSMTPDomain = aDomainCollection(1)
            Return aSMTPDomain.DomainName
        Catch ex As Exception
            UtilServiceMessage.ErrLog("ReceiveMgr:GetSMTPDomain():" & ex.Message)
            ' An empty list throws when item 1 is read, so that case also returns this fallback
            ' domain.
            Return "company.example"
        End Try
    End Function
    ''' <summary>
    ''' Points the shared client at the server row for MailSvrOid. Errors are logged and
    ''' rethrown, so the caller does not call Send with whatever host and port the client already
    ''' holds.
    ''' </summary>
    Private Sub ProcessEmailClient(ByVal emailClient As Net.Mail.SmtpClient, ByVal MailSvrOid As Long)
        Try
            aMailServerInfo = aMailServerInfoMgr.GetServerInfo(MailSvrOid)
            UtilServiceMessage.DebugLog("Validation:ProcessEmailClient:Host:" & aMailServerInfo.Server & "|Port:" & aMailServerInfo.Port)
            emailClient.Host = aMailServerInfo.Server
            emailClient.Port = aMailServerInfo.Port
            If Not aMailServerInfo.UserID Is Nothing Then emailClient.Credentials = New System.Net.NetworkCredential(aMailServerInfo.UserID, aMailServerInfo.Password)
            ' Any positive EnableSSL value turns SSL on, and 0 or a negative value turns it off.
            If aMailServerInfo.EnableSSL > 0 Then
                emailClient.EnableSsl = True
            Else : emailClient.EnableSsl = False
            End If
        Catch ex As Exception
            UtilServiceMessage.ErrLog("Validation:ProcessEmailClient:" & ex.Message)
            Throw
        End Try
    End Sub
    Public Sub SendFailureEmail(ByVal aMessage As Message)
        Try
            UtilServiceMessage.DebugLog("Validation:SendFailureEmail:Sender:" & aMessage.Sender & "|Recipient:" & aMessage.Recipient & "|Subject:" & aMessage.Subject)
            ' Uses the unprocessed Recipient and Subject, and goes through the failure server
            ' option, where 0 means the user's local POP store as in SendTransEmail.
            aMailMessage = New Net.Mail.MailMessage(aMessage.Sender, aMessage.Recipient, aMessage.Subject, aMessage.BodyMessage)
            If aMessage.TransmissionOption("SendFailToServerMSvrOid") = 0 Then
                If Not aPOPMgr.AddMessage(aMessage.User.UserID, aMailMessage) Then UtilServiceMessage.DebugLog("Validation:SendFailureEmail:POP Add Failure.")
                Exit Sub
            End If
            ' Here the server is set up inline instead of through ProcessEmailClient, so lookup
            ' errors are caught by this method's handler and not rethrown.
            aMailServerInfo = aMailServerInfoMgr.GetServerInfo(aMessage.TransmissionOption("SendFailToServerMSvrOid"))
            emailClient.Host = aMailServerInfo.Server
            emailClient.Port = aMailServerInfo.Port
            ' An empty UserID clears any credentials left on the shared client by an earlier send.
            If aMailServerInfo.UserID <> "" Then
                emailClient.Credentials = New System.Net.NetworkCredential(aMailServerInfo.UserID, aMailServerInfo.Password)
            Else
                emailClient.Credentials = Nothing
            End If
            emailClient.EnableSsl = aMailServerInfo.EnableSSL > 0
            emailClient.Send(aMailMessage)
        Catch ex As Exception
            ' Failures are only logged, and the caller gets no signal that the failure notice was
            ' not delivered.
            UtilServiceMessage.ErrLog("Validation:SendFailureEmail:" & ex.Message)
        End Try
    End Sub
End Class
