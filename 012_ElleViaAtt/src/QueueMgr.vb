' Runs the queued-mail cycle against the queue database. BatchProc hands the retry batch to the
' inherited ProcBatch, then finishes the rows that are done. For each done row, ProcDone rebuilds
' a MailInfo and deletes the row; DoNotice then logs the outcome, copies the source file into the
' success or failure folder, and, depending on a notice setting, deletes it, queues a notice
' email, or queues a notice with the file attached. Notice emails are put back into the queue with
' QueueEmail rather than sent directly.
Option Explicit On

Imports System.Net.Mail
Imports QuaroRel.UtilCommon

Public Class QueueMgr
    Inherits SendMailDB

    ''' <summary>
    ''' This object is used only for its WriteLog call in DoNotice.
    ''' </summary>
    Private aMgr As New FlShared.ScanFolderMgr

    Public Sub New()

        ' Points the inherited database helpers at the queue database through the OleDb provider
        ' before any query runs.
        SetConnStr(FlShared.UtilElleVia.QueueDBConnStr(), "System.Data.OleDb")

    End Sub

    ''' <summary>
    ''' No return type is declared, so the result is returned as Object. The call overwrites the
    ''' shared aSQL and aDT fields, which are declared outside this class.
    ''' </summary>
    Public Function GetPending(ByVal inStartDate As String, ByVal inEndDate As String)

        aSQL = "SELECT * FROM " + aTable + CStr(GetPendingSQL(inStartDate, inEndDate)) + " ORDER BY logdate desc"
        aDT = GetDT(aSQL)
        Return aDT

    End Function

    ''' <summary>
    ''' Builds a filter for active rows (active = 1) whose nexttrydate lies between the two dates,
    ''' using Access date format. GetPending appends the result right after the table name, so the
    ''' result must begin with its WHERE keyword.
    ''' </summary>
    Private Function GetPendingSQL(ByVal inStartDate As String, ByVal inEndDate As String)

        Dim aCollection As New Collection
        Dim aSearch As QuaroRel.Search
        Dim aFilter As String = ""

        aSearch = New QuaroRel.Search("nexttrydate", "DateStart", inStartDate, "AccessDate")
        aCollection.Add(aSearch)

        aSearch = New QuaroRel.Search("nexttrydate", "DateEnd", inEndDate, "AccessDate")
        aCollection.Add(aSearch)

        aSearch = New QuaroRel.Search("active", "=", "1", "Int")
        aCollection.Add(aSearch)

        aFilter = GenSQL(aCollection, "WHERE")

        Return aFilter

    End Function


    ''' <summary>
    ''' Builds a new notice mail sent from the admin address. Success and failure choose different
    ''' recipients and subjects, and a failure without an original recipient names the source file
    ''' instead. For example, RecipientEmail "" with SrcFileName "a.txt" gives "Fluid Monitor:
    ''' Failure - source file: a.txt".
    ''' </summary>
    Public Function GetNoticeMailInfo(ByVal inMailInfo As MailInfo, ByVal inSuccess As Boolean, ByVal inStatusMessage As String) As MailInfo

        Dim aMailInfo As New MailInfo()

        aMailInfo.SenderEmail = UtilFluidMonitorAttendant.AdminEmail
        aMailInfo.SenderName = UtilFluidMonitorAttendant.AdminName

        If inSuccess = True Then
            aMailInfo.RecipientEmail = UtilFluidMonitorAttendant.NoticeSuccessEmail
            aMailInfo.Subject = "Fluid Monitor: Success - recipient: " + inMailInfo.RecipientEmail
            aMailInfo.Body = "Email is sent sucessfully."

        Else
            aMailInfo.RecipientEmail = UtilFluidMonitorAttendant.NoticeFailureEmail
            If inMailInfo.RecipientEmail = "" Then
                aMailInfo.Subject = "Fluid Monitor: Failure - source file: " + inMailInfo.SrcFileName

            Else
                aMailInfo.Subject = "Fluid Monitor: Failure - recipient: " + inMailInfo.RecipientEmail

            End If
            aMailInfo.Body = "Email is not sent sucessfully." + vbCrLf + vbCrLf + "Error: " + inStatusMessage

        End If


        ' Both cases append the original mail's details, so the notice shows what was attempted.
        aMailInfo.Body += vbCrLf + vbCrLf + "Email information is as follows: " + vbCrLf + vbCrLf + "Sender email: " + inMailInfo.SenderEmail + vbCrLf + _
                "Recipient email: " + inMailInfo.RecipientEmail + vbCrLf + _
                "Subject: " + inMailInfo.Subject + vbCrLf + _
                "Body: " + inMailInfo.Body + vbCrLf + _
                "Attachment: " + inMailInfo.AttName + vbCrLf + _
                "Source file: " + inMailInfo.SrcFileName

        aMailInfo.ScheduleDate = Now()
        aMailInfo.TotalTries = UtilFluidMonitorAttendant.SendMailTotalTries
        aMailInfo.RetryInterval = UtilFluidMonitorAttendant.SendMailRetryInterval

        Return aMailInfo

    End Function


    ''' <summary>
    ''' The outcome is logged first. The source file is then copied, with overwrite, into the
    ''' success or failure folder before any delete, so a copy is kept.
    ''' </summary>
    Public Sub DoNotice(ByVal inMailInfo As MailInfo, ByVal inSuccess As Boolean, ByVal inStatusMessage As String)

        Dim aSendMailDB As New SendMailDB()

        Dim aStatus As String
        If inSuccess = True Then
            aStatus = "Success"

        Else
            aStatus = "Failure"

        End If

        aMgr.WriteLog(inMailInfo.SenderEmail, inMailInfo.RecipientEmail, inMailInfo.Subject, inMailInfo.Body, inMailInfo.AttName, inMailInfo.SrcFileName, inMailInfo.DestServer, inMailInfo.DestPort, aStatus, inStatusMessage)

        If inSuccess = True Then
            QuaroRel.UtilProc.CopyFile(inMailInfo.SrcFilePath, UtilFluidMonitorAttendant.FolderSuccess + "\" + inMailInfo.SrcFileName, True)

            Dim aSuccessNotice As String = UtilFluidMonitorAttendant.NoticeSuccess
            ' "1" queues a notice and deletes the source file. "2" queues a notice with the source
            ' file attached and keeps the file so the queued mail can read it later. Any other
            ' value deletes the file and sends no notice.
            If aSuccessNotice = "1" Or aSuccessNotice = "2" Then

                Dim aNoticeMailInfo As MailInfo = GetNoticeMailInfo(inMailInfo, True, "")
                If UtilFluidMonitorAttendant.NoticeSuccess = "1" Then
                    QuaroRel.UtilProc.DeleteFile(inMailInfo.SrcFilePath)

                Else
                    aNoticeMailInfo.AttPath = inMailInfo.SrcFilePath
                    aNoticeMailInfo.AttName = inMailInfo.SrcFileName

                End If

                aSendMailDB.QueueEmail("", "send", aNoticeMailInfo, UtilFluidMonitorAttendant.MailServerHT)

            Else
                QuaroRel.UtilProc.DeleteFile(inMailInfo.SrcFilePath)

            End If

        Else
            ' Mirrors the success branch, using the failure folder, the NoticeFailure setting and
            ' the error text.
            QuaroRel.UtilProc.CopyFile(inMailInfo.SrcFilePath, UtilFluidMonitorAttendant.FolderFailure + "\" + inMailInfo.SrcFileName, True)

            Dim aFailureNotice As String = UtilFluidMonitorAttendant.NoticeFailure
            If aFailureNotice = "1" Or aFailureNotice = "2" Then
                Dim aNoticeMailInfo As MailInfo = GetNoticeMailInfo(inMailInfo, False, inStatusMessage)
                If UtilFluidMonitorAttendant.NoticeFailure = "1" Then
                    QuaroRel.UtilProc.DeleteFile(inMailInfo.SrcFilePath)

                Else
                    aNoticeMailInfo.AttPath = inMailInfo.SrcFilePath
                    aNoticeMailInfo.AttName = inMailInfo.SrcFileName

                End If

                aSendMailDB.QueueEmail("", "send", aNoticeMailInfo, UtilFluidMonitorAttendant.MailServerHT)

            Else
                QuaroRel.UtilProc.DeleteFile(inMailInfo.SrcFilePath)

            End If

        End If

    End Sub


    ''' <summary>
    ''' Each row is deleted by oid before DoNotice runs. An exception stops the loop, which leaves
    ''' the remaining rows for a later run.
    ''' </summary>
    Private Sub ProcDone(ByVal inDT As DataTable)

        Dim aFuncString As String = "QueueMgr:ProcDone - "
        Dim aSendMailDB As New SendMailDB()

        Try
            For Each aRow As DataRow In inDT.Rows

                Dim aMailInfo As New MailInfo()

                aMailInfo.SenderEmail = FixNull(aRow.Item("senderemail"))
                aMailInfo.RecipientEmail = FixNull(aRow.Item("recipients"))
                aMailInfo.Subject = FixNull(aRow.Item("subject"))
                aMailInfo.Body = FixNull(aRow.Item("body"))
                aMailInfo.AttPath = FixNull(aRow.Item("attpath"))
                aMailInfo.AttName = FixNull(aRow.Item("attname"))

                aMailInfo.SrcFilePath = FixNull(aRow.Item("srcfilepath"))
                aMailInfo.SrcFileName = FixNull(aRow.Item("srcfilename"))

                aMailInfo.DestServer = FixNull(aRow.Item("server"))
                aMailInfo.DestPort = FixNull(aRow.Item("port"))

                Dim aStatusMessage As String = FixNull(aRow.Item("trystatus"))
                ' CBool throws when the success column cannot be converted, and that throw ends
                ' the loop.
                Dim aSuccess As Boolean = CBool(aRow.Item("success"))

                DeleteListByOID(aTable, aRow.Item("oid").ToString)

                DoNotice(aMailInfo, aSuccess, aStatusMessage)

            Next

        Catch ex As Exception
            UtilSvc.LogExFile(aFuncString, ex)

        End Try

    End Sub

    ''' <summary>
    ''' Retries run only while AvailDT marks the current time as available. Finished rows are
    ''' processed on every call, whatever the time.
    ''' </summary>
    Public Sub BatchProc()

        Try

            If UtilAvail.IsAvail(UtilFluidMonitorAttendant.AvailDT, Now) Then

                aDT = GetRetryBatch()
                ProcBatch(aDT, "QueueMgr")

            End If

            aDT = GetDoneBatch()
            ProcDone(aDT)

        Catch ex As Exception
            UtilSvc.LogExFile("QueueMgr:BatchProc: ", ex)

        End Try

    End Sub


End Class
