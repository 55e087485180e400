' Sends one email synchronously over SMTP and reports the outcome as a string: empty on success,
' otherwise the exception message. FireEmail builds the message, gets a configured client from
' GetSMTPClient, sends, and writes one line to the SMTP output log. A failure while sending is
' caught inside, so the log line still records its text. A failure while building the message or
' the client goes to the outer handler instead, which logs it as an exception.
Option Strict On
Option Explicit On

Imports System.Net.Mail

Public Class MailMgr

    ''' <summary>
    ''' The port arrives as text and the recipients as one string split on ";". Callers get an error
    ''' string back rather than an exception.
    ''' </summary>
    Public Function FireEmail(ByVal inSenderEmail As String, ByVal inSenderName As String, ByVal inRecipients As String, ByVal inSubject As String, ByVal inBody As String, ByVal inAttachPath As String, ByVal inAttName As String, ByVal inServer As String, ByVal inPort As String, ByVal inUserID As String, ByVal inPassword As String, ByVal inEnableSSL As Boolean) As String

        Dim aStatusMessage As String = ""

        Try
            Using aSMTPClient As SmtpClient = GetSMTPClient(inServer, inPort, inUserID, inPassword, inEnableSSL)

                Dim aMail As New MailMessage()
                aMail.From = New MailAddress(inSenderEmail, inSenderName)
                aMail.Sender = New MailAddress(inSenderEmail, inSenderName)

                Dim aRecipientList As List(Of String) = QuaroRel.UtilCommon.ConvListFromStr(inRecipients, ";")

                For Each aRecipient As String In aRecipientList
                    aMail.To.Add(aRecipient)
                Next

                aMail.Subject = inSubject
                aMail.Body = inBody

                ' An empty path means no attachment. Building the Attachment opens the file at
                ' that path, so a missing file ends up in the outer handler. Setting Name replaces
                ' the file name the recipient sees.
                If inAttachPath <> "" Then
                    Dim aAttach As System.Net.Mail.Attachment
                    aAttach = New System.Net.Mail.Attachment(inAttachPath)
                    aAttach.Name = inAttName
                    aMail.Attachments.Add(aAttach)
                End If

                ' UTF-8 is set for both subject and body only when either one contains Unicode
                ' text; otherwise the defaults stay in place.
                If QuaroRel.UtilCommon.IsUnicode(inSubject) = True Or QuaroRel.UtilCommon.IsUnicode(inBody) = True Then
                    aMail.SubjectEncoding = Text.Encoding.UTF8
                    aMail.BodyEncoding = Text.Encoding.UTF8
                End If

                ' Catching here turns a send failure into the returned status, so the log line
                ' below shows "Err - " followed by the error, or nothing after it on success.
                Try
                    aSMTPClient.Send(aMail)
                Catch ex As Exception
                    aStatusMessage = QuaroRel.UtilCommon.GetExMessage(ex)

                End Try

                QuaroRel.UtilProc.WriteLog("MailMgr:FireEmail , Rcpt - " + inRecipients + " , Subj - " + inSubject + " , Err - " + aStatusMessage, UtilFluidMonitorAttendant.SMTPOutFilePath, "")

                ' Disposing the attachments closes the attached file, so that file can later be
                ' copied or deleted.
                aMail.Attachments.Dispose()

                ' Returning inside Using still disposes the SMTP client.
                Return aStatusMessage

            End Using

        Catch ex As Exception
            UtilSvc.LogExFile("Error:MailMgr:FireEmail , ", ex, UtilFluidMonitorAttendant.SMTPOutFilePath)
            Return QuaroRel.UtilCommon.GetExMessage(ex)

        End Try

    End Function

    ''' <summary>
    ''' CInt throws on a port value that is not numeric, and FireEmail's outer handler catches that.
    ''' </summary>
    Private Function GetSMTPClient(ByVal inServer As String, ByVal inPort As String, ByVal inUserID As String, ByVal inPassword As String, ByVal inEnableSSL As Boolean) As SmtpClient

        Dim aSMTPClient As New SmtpClient()
        aSMTPClient.Host = QuaroRel.UtilCommon.FixNull(inServer)
        aSMTPClient.Port = CInt(QuaroRel.UtilCommon.FixNull(inPort))

        ' Credentials are attached only when a user ID is given and not empty. Otherwise the
        ' client connects without setting credentials.
        If inUserID Is Nothing = False Then
            If inUserID <> "" Then
                aSMTPClient.Credentials = New Net.NetworkCredential(QuaroRel.UtilCommon.FixNull(inUserID), QuaroRel.UtilCommon.FixNull(inPassword))

            End If

        End If

        If inEnableSSL = True Then
            aSMTPClient.EnableSsl = True
        Else
            aSMTPClient.EnableSsl = False
        End If

        Return aSMTPClient

    End Function

End Class
