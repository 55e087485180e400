Imports LogLib
Imports ZaltaVo
Imports System.Data
Imports System.Data.OleDb

''' <summary>
''' Owns the database handles, the logger and the ProcessMgr that are used to turn a received CDO
''' message into rows of fl_smsout.
''' </summary>
Public Class LogMgr
    Public aFluidConfigDB As AccessDB
    Public aLogDB As ConfigDB
    Public aLogger As Logger
    Private dt As DataTable
    Private dr As DataRow
    Private aProcessMgr As ProcessMgr

    Public Sub New()
        aFluidConfigDB = New AccessDB()
        aLogDB = New ConfigDB()
        aLogger = New Logger()
        aProcessMgr = New ProcessMgr()
    End Sub

    ''' <summary>
    ''' Must run before DumpDB, because it sets the log path and hands this logger to ProcessMgr,
    ''' which logs through it.
    ''' </summary>
    Public Sub SetDebugMode(ByVal debugmode As Boolean)
        aLogger.DebugMode = debugmode
        aLogger.LogPath = aLogger.App_Path()
        aProcessMgr.aLogger = aLogger
    End Sub


    ''' <summary>
    ''' Writes one PENDING row for each recipient that ProcessRecipient accepts and saves after
    ''' every row. If a failure happens partway, the rows already saved stay and the remaining
    ''' recipients are skipped, and the exception is logged but not rethrown.
    ''' </summary>
    Public Sub DumpDB(ByVal aMsg As CDO.Message, ByVal aSysConfig As SysConfig)

        Dim sender As String
        sender = aProcessMgr.ExtractEmailAddresses(aMsg.From)
        aLogger.Info("LogMgr:DumpDB:sender:" & sender, INFO, LOGNAME)
        ' The empty Then branch drops any message whose sender is empty or the null address <>,
        ' writing nothing.
        If Trim(sender) = "<>" Or Trim(aMsg.From) = "" Or Trim(aMsg.From) = "<>" Then
        Else
            Dim aRecipList As Collection = aProcessMgr.ProcessRecipList(aMsg, aSysConfig)
            aLogger.Info("LogMgr:DumpDB:aRecipList:" & aRecipList.Count, INFO, LOGNAME)
            ' The whole table is loaded so that new rows can be added to a DataTable that has
            ' fl_smsout's schema.
            Dim sql As String = "SELECT * FROM fl_smsout"
            Try
                dt = aLogDB.aDB.GetDT(sql)
                aLogger.Info("LogMgr:DumpDB:RowCount:" & dt.Rows.Count, INFO, LOGNAME)
                For Each recp As String In aRecipList

                    If aProcessMgr.ProcessRecipient(recp) = True Then

                        ' Add Record here
                        dr = dt.NewRow
                        dr("LogDate") = Now
                        dr("Recipient") = Trim(recp)
                        dr("EmailTo") = aMsg.To
                        dr("EmailCc") = aMsg.CC
                        dr("EmailBcc") = aMsg.BCC
                        dr("Message") = aMsg.TextBody.Trim()
                        dr("Status") = "PENDING"
                        dr("Sender") = aProcessMgr.ExtractEmailAddresses(aMsg.From)
                        dr("Charset") = aMsg.TextBodyPart.Charset
                        dr("Remark") = ""
                        dr("Subject") = aMsg.Subject.Trim()
                        dr("Retries") = 0
                        ' Reading the message's own stream stores its full MIME source alongside
                        ' the parsed fields.
                        With aMsg.GetStream
                            dr("MimeMessage") = .ReadText()
                            .Close()
                        End With
                        dr("TransMode") = ""
                        dr("UpdateDate") = Now
                        dt.Rows.Add(dr)
                        aLogDB.aDB.UpdateDT(dt)
                        aLogger.Info(recp & " message Inserted content: " & aMsg.TextBody, INFO, LOGNAME)

                    Else
                        ' Empty entries from the recipient list are dropped without a log line.
                        If Not recp = "" Then
                            aLogger.Info(recp & " discarded.", INFO, LOGNAME)
                        End If
                    End If

                Next
            Catch exp As Exception
                aLogger.Info("LogMgr:DumpDB:" & exp.Message, ERR, LOGNAME)
            End Try

        End If
    End Sub

End Class
