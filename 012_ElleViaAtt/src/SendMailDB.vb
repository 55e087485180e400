' Stores outgoing emails as rows in fl_sendmail over OleDb, then sends and retires them.
' QueueEmail writes one row per message, holding the server settings and retry counters.
' BatchProcEmail takes active rows whose nexttrydate has passed, sends each through
' MailMgr.FireEmail and records the outcome, then removes completed rows and logs the failures.
' Retry state lives in each row: currenttry counts failures, totaltries caps them, and nexttrydate
' moves on by retryinterval seconds. The fields aSQL, aDT and aRow are reused by several methods,
' so they hold whatever the last call left in them.
Imports QuaroRel
Imports FlShared

Public Class SendMailDB
    Inherits QuaroRel.GenericDB

    Friend aSQL As String
    Friend aDT As DataTable
    Friend aRow As DataRow
    Friend aTable As String = "fl_sendmail"

    Public Sub New()
        MyBase.New()
        SetConnStr(UtilElleVia.SendMailDBConnStr, "System.Data.OleDb")
    End Sub

    ''' <summary>
    ''' The row starts with currenttry 0 and nexttrydate set to the schedule date, so GetRetryBatch
    ''' picks it up once that time has passed. The dir column is written as "send" whatever inDir
    ''' holds.
    ''' </summary>
    Public Sub QueueEmail(ByVal inFaxIDStr As String, ByVal inDir As String, ByVal inMailInfo As MailInfo, ByVal inMailServerHT As Hashtable)
        aDT = GetEmptyDT(aTable, "oid")
        aRow = aDT.NewRow
        aDT.Rows.Add(aRow)

        aRow.BeginEdit()
        aRow("faxid") = inFaxIDStr
        aRow("dir") = "send"
        aRow("logdate") = Now()

        aRow("senderemail") = inMailInfo.SenderEmail
        aRow("sendername") = inMailInfo.SenderName
        aRow("recipients") = inMailInfo.RecipientEmail

        aRow("subject") = inMailInfo.Subject
        aRow("body") = inMailInfo.Body

        aRow("attpath") = inMailInfo.AttPath
        aRow("attname") = inMailInfo.AttName

        aRow("srcfilepath") = inMailInfo.SrcFilePath
        aRow("srcfilename") = inMailInfo.SrcFileName

        aRow("server") = inMailServerHT("server")
        aRow("port") = inMailServerHT("port")
        aRow("userid") = inMailServerHT("userid")
        aRow("pwd") = inMailServerHT("pwd")
        aRow("enable_ssl") = inMailServerHT("enable_ssl")

        aRow("active") = True
        aRow("totaltries") = inMailInfo.TotalTries
        aRow("retryinterval") = inMailInfo.RetryInterval
        aRow("currenttry") = 0
        aRow("nexttrydate") = inMailInfo.ScheduleDate

        aRow.EndEdit()
        UpdateDT(aDT)

    End Sub

    Public Function GetNewBatch() As DataTable
        aSQL = "SELECT * FROM " & aTable & " WHERE active AND currenttry = 0 ORDER BY oid"
        Dim aDT As DataTable = GetDT(aSQL)
        Return aDT
    End Function

    Public Function GetRetryBatch() As DataTable
        ' This also selects never-tried rows, since QueueEmail sets nexttrydate to the schedule
        ' date. The current time is formatted in the invariant culture as a 12-hour time with
        ' AM/PM.
        aSQL = "SELECT * FROM " & aTable & " WHERE active AND nexttrydate < " & _
            UtilCommon.Hexed(Now.ToString("MM/dd/yyyy hh:mm:ss tt", Globalization.CultureInfo.InvariantCulture)) & " ORDER BY oid"
        Dim aDT As DataTable = GetDT(aSQL)
        Return aDT
    End Function

    Public Function GetDoneBatch() As DataTable
        aSQL = "SELECT * FROM " & aTable & " WHERE completed " & " ORDER BY oid"
        Dim aDT As DataTable = GetDT(aSQL)
        Return aDT
    End Function

    ''' <summary>
    ''' A non-empty prefix goes in front of the log name. BatchProcEmail passes CStr(True), which
    ''' gives "True:SendMailDB:ProcBatch - ".
    ''' </summary>
    Public Sub ProcBatch(ByVal inDT As DataTable, Optional ByVal aPrefix As String = "")
        Dim aPrcName = "SendMailDB:ProcBatch - "
        Dim aErrMsg As String
        If aPrefix <> "" Then
            aPrcName = aPrefix & ":" & aPrcName
        End If

        Try
            Dim aMailMgr As New MailMgr
            For Each aRow In inDT.Rows

                aErrMsg = aMailMgr.FireEmail(UtilCommon.FixNull(aRow("senderemail")), _
                    UtilCommon.FixNull(aRow("sendername")), UtilCommon.FixNull(aRow("recipients")), _
                    UtilCommon.FixNull(aRow("subject")), _
                    UtilCommon.FixNull(aRow("body")), _
                    UtilCommon.FixNull(aRow("attpath")), UtilCommon.FixNull(aRow("attname")), _
                    UtilCommon.FixNull(aRow("server")), UtilCommon.FixNull(aRow("port")), _
                    UtilCommon.FixNull(aRow("userid")), UtilCommon.FixNull(aRow("pwd")), _
                    aRow("enable_ssl"))

                Threading.Thread.Sleep(250) ' to avoid having two OID logged in same time (Sysem clock resolution issue) in Sent Emails tab and Email Send Log tab, so that it can be differentiated

                ' The row is read again by oid, so the update works on a current copy. If the row
                ' is gone, it is skipped.
                Dim aDT As DataTable = GetDTByOID(aTable, aRow("oid"))
                If aDT.Rows.Count > 0 Then
                    Dim aRowToBeUpdated As DataRow = aDT.Rows(0)
                    aRowToBeUpdated.BeginEdit()

                    aRowToBeUpdated("trydate") = Now()
                    aRowToBeUpdated("trystatus") = aErrMsg

                    If aErrMsg = "" Then ' success
                        aRowToBeUpdated("active") = False
                        aRowToBeUpdated("success") = True
                        aRowToBeUpdated("completed") = True

                    Else

                        ' With totaltries 3, the first and second failures reschedule the row, and
                        ' the third marks it completed with success False.
                        If aRowToBeUpdated("currenttry") Is Nothing Then
                            aRowToBeUpdated("currenttry") = 1
                        Else
                            aRowToBeUpdated("currenttry") += 1
                        End If

                        If aRowToBeUpdated("currenttry") >= aRowToBeUpdated("totaltries") Then

                            aRowToBeUpdated("active") = False
                            aRowToBeUpdated("success") = False ' only the last try will touch success field.
                            aRowToBeUpdated("completed") = True

                        Else

                            If UtilCommon.FixNull(aRowToBeUpdated("retryinterval")) = "" Then
                                ' An empty retry interval falls back to 30 seconds.
                                aRowToBeUpdated("nexttrydate") = Now().AddSeconds(30)
                            Else
                                aRowToBeUpdated("nexttrydate") = Now().AddSeconds(aRowToBeUpdated("retryinterval"))
                            End If
                        End If
                    End If

                    aRowToBeUpdated.EndEdit()
                    UpdateDT(aDT)

                End If

            Next

        Catch ex As Exception
            ' An exception here ends the rest of the batch. Rows not yet sent stay active and due,
            ' so the next call picks them up.
            LogExFile(aPrcName, ex, SMTPOutFilePath)
        End Try

    End Sub

    ''' <summary>
    ''' Deletes each completed row whatever its outcome, and writes a log line for the ones that
    ''' failed.
    ''' </summary>
    Private Sub ProcDone(ByVal inDT As DataTable)
        Dim aPrcName As String = "SendMailDB:ProcDone , "
        Dim aSendMailDB As New SendMailDB
        Dim aSuccess As Boolean
        Dim aRecipient As String, aAttPath As String, aAttName As String
        Dim aTryStatus As String
        Try
            For Each aRow In inDT.Rows

                aRecipient = UtilCommon.FixNull(aRow("recipients"))
                aAttPath = UtilCommon.FixNull(aRow("attpath"))
                aAttName = UtilCommon.FixNull(aRow("attname"))

                aSuccess = aRow("success")
                aTryStatus = UtilCommon.FixNull(aRow("trystatus"))

                DeleteListByOID(aTable, aRow("oid").ToString)

                If Not aSuccess Then
                    WriteLog(aPrcName & "Send mail failed - " & "Recipient - " & aRecipient & " , File - " & aAttName & " , Status - " & aTryStatus, SMTPOutFilePath)
                End If

            Next

        Catch ex As Exception
            LogExFile(aPrcName, ex, SMTPOutFilePath)
        End Try

    End Sub

    Public Sub BatchProcEmail()
        Try

            aDT = GetRetryBatch()

            ' Sending comes before clearing, so rows completed in this run are deleted in the same
            ' call.
            ProcBatch(aDT, CStr(True))

            aDT = GetDoneBatch()

            ProcDone(aDT)

        Catch ex As Exception
            LogExFile("SendMailDB:BatchProcEmail: ", ex, SMTPOutFilePath)
        End Try

    End Sub

End Class
