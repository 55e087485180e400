' Turns finished fax log entries into database log rows, archived image files, optional backups
' and prints, and queued notification emails. BatchProcFaxIn and BatchProcFaxOut get a filtered
' list of entries and pass each one to ProcFaxIn or ProcFaxOut. Those methods skip entries already
' recorded in fl_infax or fl_outfax, take a new fax ID, produce the final file in the configured
' format, insert the log row and then call QueueEmail to put a notification into the mail queue.
' Behaviour is driven by shared settings tables such as RcvHT, SentHT, the per-port line tables,
' the routing tables and the templates. GetDateQuery separately builds SQL date-range clauses for
' queries on the log tables.
Imports System.IO
Imports System.Xml
Imports DataTech
Imports QuaroRel
Imports FlShared
Imports ElleViaAtt

''' <summary>
''' Each instance has its own database helpers, so a ProcessMgr can be created and used on its own
''' without other setup in this class.
''' </summary>
Public Class ProcessMgr
    ''' <summary>
    ''' Reads and writes the fl_infax, fl_outfax and fl_outtemp rows used by both processing paths.
    ''' </summary>
    Private aLogDB As New FaxLogDB
    ''' <summary>
    ''' Supplies the sequential fax ID string stamped on every new log row.
    ''' </summary>
    Private aProcessDB As New ProcessDB
    ''' <summary>
    ''' Receives the built MailInfo from QueueEmail and stores it in the outgoing mail queue.
    ''' </summary>
    Private aSendMailDB As New SendMailDB

    ''' <summary>
    ''' Table names passed to GetEmptyDT when inserting log rows. The duplicate-check queries spell
    ''' the same names out directly, so a rename must change both places.
    ''' </summary>
    Private aFaxInTable As String = "fl_infax"
    Private aFaxOutTable As String = "fl_outfax"

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Entry point for incoming faxes. Every entry returned for the Log=16 filter goes through
    ''' ProcFaxIn, one at a time.
    ''' </summary>
    Sub BatchProcFaxIn()
        Try
            Dim logList As FaxManNet.Log = fx.QueryLog("Log=16")
            Dim log As FaxManNet.Fax

            For Each log In logList
                ' ProcFaxIn catches its own exceptions, so one failing entry does not stop the
                ' loop. The catch below only sees failures of the query or the enumeration itself.
                ProcFaxIn(log)
            Next
        Catch ex As Exception
            ErrLog("ProcessMgr:BatchProcFaxIn:" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Handles one incoming entry from start to finish: duplicate check, ID generation, file
    ''' conversion, backup and print, recipient routing, log insert, source cleanup and optional
    ''' email. The entry is removed at the end only when that path completes or is skipped as a
    ''' duplicate. An early exit or an exception leaves it in place for the next batch.
    ''' </summary>
    Sub ProcFaxIn(ByVal inFax As FaxManNet.Fax)
        Dim sqlLogDT As DataTable
        Dim row As DataRow
        Dim pStr As String = "ProcessMgr:ProcFaxIn: "

        Try
            ' Only entries with FaxStatus 18 are processed. Any other entry is left alone until it
            ' is more than 60 minutes old, and is then written to the failure log and removed by
            ' the ElseIf branch below.
            If inFax.FaxStatus = 18 Then
                WriteLog(pStr & "Date: " & CStr(inFax.SentDateTime) & _
                        " , FaxStatus:" & CStr(inFax.FaxStatus) & " , FaxError:" & CStr(inFax.FaxError) & _
                        " , FaxID: " & inFax.FaxId.ToString, ProcFaxInFilePath)
                ' The file name of the fax image becomes the sync note. Together with the log
                ' date, it is the key that marks an entry as already recorded.
                Dim syncNote As String = GetFileName(inFax.Files)
                ' The date is formatted as MM/dd/yyyy with the invariant culture, so the key does
                ' not depend on the machine's regional settings. If a matching row exists, the
                ' whole block is skipped and the entry is deleted, which prevents a second log row
                ' when an entry is seen again.
                sqlLogDT = aLogDB.GetDT("SELECT faxid FROM fl_infax WHERE syncnote = " & Quoted(syncNote) & " AND logdate=" & Hexed(Format(inFax.SentDateTime.ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture), "")))
                If sqlLogDT.Rows.Count = 0 Then
                    WriteLog(pStr & "Generating FaxID", ProcFaxInFilePath)
                    Dim faxID As String = aProcessDB.GetNextFaxIDStr

                    'check if faxid is blank
                    If faxID = "" Then
                        WriteLog(pStr & "FaxID generated is blank", ProcFaxInFilePath)
                        ' Leaving here also skips DeleteFax, so the entry stays and is retried on
                        ' the next batch.
                        Exit Sub
                    End If

                    Dim findFax As Boolean = False
                    ' findFax is true only when the path is non-blank and the file exists. Every
                    ' later file operation is guarded by it, but the log row is still written,
                    ' with an empty filepath, when no file is found.
                    If Trim(inFax.Files) <> "" Then
                        If File.Exists(inFax.Files) Then
                            findFax = True
                            WriteLog(pStr & "Fax.Files - " & inFax.Files, ProcFaxInFilePath)
                        Else
                            WriteLog(pStr & "Fax.Files - " & inFax.Files & " does not exist", ProcFaxInFilePath)
                        End If
                    Else
                        WriteLog(pStr & "Fax.Files is blank", ProcFaxInFilePath)
                    End If

                    Dim finFile As String = ""
                    If findFax Then
                        Dim finFname As String = ""
                        ' The final base name comes from the receive decoder rules applied to the
                        ' current time and the new fax ID. It is placed under the receive folder
                        ' with a .tif extension.
                        finFname = UtilDataTransform.DecodeFileName(Now, faxID, CType(RcvHT.Item("rcvokfndecoder"), List(Of Hashtable)))
                        finFile = FlShared.UtilElleVia.GetFaxReceivePath & finFname & ".tif"

                        ' Intermediate names are built by appending extensions to the source path.
                        ' For example, source X gives X.tif and then X.tif.tif. Any leftover X.tif
                        ' from an earlier failed attempt is removed first.
                        Dim inputTiff As String = inFax.Files & ".tif"
                        DeleteFile(inputTiff)
                        fx.ImportFiles(inFax.Files, inputTiff, 0)

                        Dim outputTiff As String = inFax.Files & ".tif.tif"
                        ' A vertical factor above 1 means the image is resaved in black and white
                        ' using that factor. With a factor of 1 or less, the file is only renamed.
                        ' Either way, exactly one intermediate file, outputTiff, remains
                        ' afterwards.
                        Dim vertFactor As Integer = TiffMgr.GetVertFactor(inputTiff)

                        If vertFactor > 1 Then
                            TiffMgr.ResaveTiffBlackWhite(inputTiff, outputTiff, vertFactor, 3)
                            DeleteFile(inputTiff)
                        Else
                            MoveFile(inputTiff, outputTiff)
                        End If

                        ' The receive file type chooses the final format. 0 moves the image as G3,
                        ' 1 resaves it as G4 and removes the intermediate, and 2 moves it and
                        ' converts it to PDF. A value outside 0 to 2 matches no case, and the
                        ' image stays under outputTiff.
                        Select Case RcvHT.Item("rcvokfiletype")
                            Case 0
                                MoveFile(outputTiff, finFile)
                                WriteLog(pStr & "Create final file G3 - " & finFile, ProcFaxInFilePath)
                            Case 1
                                TiffMgr.ResaveTiffToGroup(outputTiff, finFile, 4)
                                DeleteFile(outputTiff)
                                WriteLog(pStr & "Create final file G4 - " & finFile, ProcFaxInFilePath)
                            Case 2
                                MoveFile(outputTiff, finFile)
                                Dim convExp As String = ""
                                ' finFile is replaced by the path the converter returns, so the
                                ' log row, backup and attachment all use the PDF. Conversion
                                ' errors come back in convExp and are only logged, so processing
                                ' continues.
                                finFile = ConvertMgr.ConvertTif2PDFAuto(finFile, convExp)
                                WriteLog(pStr & "Create final file PDF - " & finFile, ProcFaxInFilePath)

                                If convExp <> "" Then
                                    WriteLog(pStr & "Create final file PDF Exception - " & convExp, ProcFaxInFilePath)
                                End If
                        End Select
                    End If

                    Dim line As Integer = -1
                    Dim lineHT As Hashtable = CType(AllLineReceiveHT.Item(inFax.SentPort), Hashtable)
                    If Not lineHT Is Nothing Then
                        line = lineHT("line")
                        ' A backup copy is made only when the flag is set, the folder exists and a
                        ' file was found. The copy keeps the final file name.
                        If lineHT("backupreceive") Then
                            WriteLog(pStr & "Backup to folder path - " & lineHT("backupreceivepath"), ProcFaxInFilePath)
                            If Directory.Exists(lineHT("backupreceivepath")) Then
                                If findFax Then CopyFile(finFile, lineHT("backupreceivepath") & "\" & Path.GetFileName(finFile))
                            Else
                                WriteLog(pStr & "Backup to folder path does not exists", ProcFaxInFilePath)
                            End If
                        End If
                        If lineHT("printreceive") Then
                            WriteLog(pStr & "Print to Printer - " & lineHT("printreceiveprinter"), ProcFaxInFilePath)
                            If findFax Then
                                Dim cmd As New Collection
                                ' Builds one command line that prints through the Windows image
                                ' viewer's PrintTo entry, with the file and printer names quoted.
                                ' ChangeExt points it at the .tif name even when finFile was
                                ' changed to a PDF by the conversion.
                                cmd.Add("rundll32.exe shimgvw.dll,ImageView_PrintTo /p " & Chr(34) & _
                                        ChangeExt(finFile, "tif") & Chr(34) & " " & Chr(34) & _
                                        lineHT("printreceiveprinter") & Chr(34))
                                RunCommand((cmd))
                            End If
                        End If
                    Else
                        WriteLog(pStr & "LineHT not found", ProcFaxInFilePath)
                    End If

                    Dim sendToEmails As String = ""
                    Dim sendToXMLEmails As String = ""
                    ' The recipient table starts as a copy of RoutingAllHT, so adding to it does
                    ' not change the shared table. Keys are the addresses themselves, which
                    ' removes duplicates. For example, global A plus port addresses A and B gives
                    ' two entries.
                    Dim recipEmailsHT As New Hashtable(RoutingAllHT)

                    ' Adds the addresses configured for the receiving port, taken from that port's
                    ' emails sub-table.
                    Dim ht As Hashtable = CType(RoutingLineHT.Item(inFax.SentPort), Hashtable)
                    If Not ht Is Nothing Then
                        Dim htEmail As Hashtable = CType(ht.Item("emails"), Hashtable)
                        If Not htEmail Is Nothing Then
                            Dim recipEmail As String
                            For Each recipEmail In htEmail.Values
                                If recipEmailsHT.Contains(recipEmail) = False Then recipEmailsHT.Add(recipEmail, recipEmail)
                            Next
                        End If
                    End If

                    ' Adds the addresses routed by the sender's remote ID. The ID is trimmed so
                    ' that padded values still match the stored keys.
                    ht = CType(RoutingRemoteIDHT.Item(Trim(inFax.RemoteID)), Hashtable)
                    If Not ht Is Nothing Then
                        Dim recipEmail As String
                        For Each recipEmail In ht.Values
                            If recipEmailsHT.Contains(recipEmail) = False Then recipEmailsHT.Add(recipEmail, recipEmail)
                        Next
                    End If

                    ' When no routing matched, the table for unmatched faxes is used instead. This
                    ' is the shared table itself, not a copy, and it may also be empty, which the
                    ' next check handles.
                    If recipEmailsHT.Count = 0 Then recipEmailsHT = RoutingNotHT

                    If recipEmailsHT.Count > 0 Then
                        ' Two forms of the same list are kept: a plain string for the recipients
                        ' column and QueueEmail, and an XML string for the recipientsxml column.
                        sendToEmails = UtilCommon.ConvHTToStr(recipEmailsHT, False)
                        sendToXMLEmails = UtilCommon.ConvHTToXMLStr(recipEmailsHT)
                    Else
                        WriteLog(pStr & "Recipients not found", ProcFaxInFilePath)
                    End If

                    ' The new row is inserted by adding it to an empty table shaped like fl_infax
                    ' and passing that table to UpdateDT. Received faxes that reach this point are
                    ' always stored with status SUCCESS.
                    sqlLogDT = aLogDB.GetEmptyDT(aFaxInTable, "oid")
                    row = sqlLogDT.NewRow
                    With row
                        .BeginEdit()
                        .Item("faxid") = faxID
                        .Item("logdate") = inFax.SentDateTime
                        .Item("remoteid") = Trim(inFax.RemoteID)
                        .Item("totalpages") = inFax.TotalPages
                        .Item("duration") = inFax.Duration
                        .Item("speed") = inFax.Speed
                        .Item("port") = inFax.SentPort
                        .Item("line") = line
                        .Item("filepath") = finFile
                        .Item("recipients") = sendToEmails
                        .Item("recipientsxml") = sendToXMLEmails
                        .Item("status") = "SUCCESS"
                        .Item("syncnote") = syncNote
                        .EndEdit()
                    End With
                    sqlLogDT.Rows.Add(row)
                    aLogDB.UpdateDT(sqlLogDT)

                    WriteLog(pStr & "Update FaxLog", ProcFaxInFilePath)
                    ' The source file is removed only after the row is saved. If the insert
                    ' throws, the catch skips this and DeleteFax, so nothing is lost and the entry
                    ' is retried.
                    DeleteFile(inFax.Files)

                    ' NoticeReceived is read as a mode: 0 means no email, any value above 0 means
                    ' email, and exactly 2 also attaches the file. A value of 3, for example,
                    ' sends an email without an attachment.
                    Dim notifyByEmail As Boolean = False
                    Dim notifyWithAttachment As Boolean = False

                    ' if user receive notifcation of this fax is set to email
                    If NoticeReceived > 0 Then
                        ' notify by email = true
                        notifyByEmail = True

                        If NoticeReceived = 2 Then
                            ' notify with attachment - true
                            notifyWithAttachment = True
                        End If
                    End If

                    WriteLog(pStr & "Notify by Email - " & notifyByEmail.ToString & " , with attachment - " & notifyWithAttachment.ToString, ProcFaxInFilePath)
                    ' An email needs both the notify mode and at least one routed recipient.
                    ' Otherwise nothing is queued and the log row stands alone.
                    If notifyByEmail AndAlso recipEmailsHT.Count > 0 Then
                        Dim mailInst As New MailMgr
                        Dim mailSubject As String = ""
                        Dim mailBody As String = ""
                        Dim recipName As String = ""
                        Dim recipCompany As String = ""
                        ' The trimmed remote ID fills {remote_id} and is also passed to QueueEmail
                        ' as the sender name. It becomes an empty string when the remote ID is
                        ' blank.
                        recipName = Trim(inFax.RemoteID)

                        If recipName <> "" Then
                            recipCompany = recipName
                        End If

                        ' Duration is in seconds. For example, 95 gives a TimeSpan of 1 minute 35
                        ' seconds for {duration}.
                        Dim ts As New TimeSpan(0, 0, inFax.Duration)
                        Dim tempType As String = "0"
                        Dim tmpTable As DataTable = TemplateReceiveDT
                        Dim tmpDR() As DataRow = tmpTable.Select("line = " & CStr(line) & " AND type = " & tempType)
                        If tmpDR.Length > 0 Then
                            mailBody = tmpDR(0).Item("content")
                            mailSubject = tmpDR(0).Item("subject")
                        Else
                            tmpDR = tmpTable.Select("line = 0" & " AND type = " & tempType)
                            If tmpDR.Length > 0 Then
                                mailBody = tmpDR(0).Item("content")
                                mailSubject = tmpDR(0).Item("subject")
                            Else
                                mailBody = CStr(TemplateHT.Item("receive"))
                                mailSubject = CStr(TemplateHT.Item("receivesubject"))
                            End If
                        End If

                        ' Body and subject get the same placeholders. VB Replace compares in
                        ' binary by default, so placeholders must match exactly, including case.
                        ' The Integer line is converted to a string for {line}.
                        mailBody = Replace(mailBody, "{date}", GetFormattedDateTime(inFax.SentDateTime))
                        mailBody = Replace(mailBody, "{fax_id}", faxID)
                        mailBody = Replace(mailBody, "{pages}", CStr(inFax.TotalPages))
                        mailBody = Replace(mailBody, "{duration}", GetFormattedTimeSpan(ts))
                        mailBody = Replace(mailBody, "{line}", line)
                        mailBody = Replace(mailBody, "{port}", inFax.SentPort)
                        mailBody = Replace(mailBody, "{speed}", CStr(inFax.Speed))
                        mailBody = Replace(mailBody, "{remote_id}", recipName)

                        mailSubject = Replace(mailSubject, "{date}", GetFormattedDateTime(inFax.SentDateTime))
                        mailSubject = Replace(mailSubject, "{fax_id}", faxID)
                        mailSubject = Replace(mailSubject, "{pages}", CStr(inFax.TotalPages))
                        mailSubject = Replace(mailSubject, "{duration}", GetFormattedTimeSpan(ts))
                        mailSubject = Replace(mailSubject, "{line}", line)
                        mailSubject = Replace(mailSubject, "{port}", inFax.SentPort)
                        mailSubject = Replace(mailSubject, "{speed}", CStr(inFax.Speed))
                        mailSubject = Replace(mailSubject, "{remote_id}", recipName)

                        ' The file is attached only in mode 2 and only when a final file exists.
                        ' Otherwise the same email is queued without an attachment.
                        If notifyWithAttachment And findFax Then
                            ' The message is sent from AdminEmail to every routed address, tagged
                            ' with the fax ID and the direction "rcv".
                            QueueEmail(faxID, "rcv", AdminEmail, recipCompany, sendToEmails, mailSubject, mailBody, finFile)
                        Else
                            QueueEmail(faxID, "rcv", AdminEmail, recipCompany, sendToEmails, mailSubject, mailBody, "")
                        End If
                        WriteLog(pStr & "Email queued to recipients: " & sendToEmails, ProcFaxInFilePath)
                    End If
                End If
                ' Reached both for new entries and for duplicates. Only the blank-ID exit and
                ' exceptions skip it.
                fx.DeleteFax(inFax.FaxId)
            ElseIf DateDiff(DateInterval.Minute, inFax.SentDateTime, Now) > 60 Then
                ' pStr is not used here, which is why the failure log line starts with a comma.
                WriteLog(" , Date: " & CStr(inFax.SentDateTime) & _
                        " , FaxStatus:" & CStr(inFax.FaxStatus) & " , FaxError:" & CStr(inFax.FaxError) & _
                        " , FaxID: " & inFax.FaxId.ToString, FaxInFailFilePath)
                fx.DeleteFax(inFax.FaxId)
            End If

        Catch ex As Exception
            ErrLog(pStr & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Entry point for outgoing faxes. The filter takes entries whose Log is 4 or 8, and ProcFaxOut
    ''' treats these as success and failure.
    ''' </summary>
    Sub BatchProcFaxOut()
        Try
            Dim logList As FaxManNet.Log = fx.QueryLog("Log=4 OR Log=8")
            Dim log As FaxManNet.Fax

            For Each log In logList
                ' As on the receive side, ProcFaxOut catches its own errors, so the loop continues
                ' past a bad entry.
                ProcFaxOut(log)
            Next
        Catch ex As Exception
            ErrLog("ProcessMgr:BatchProcFaxOut:" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Handles one outgoing entry much like ProcFaxIn, but with no status gate, no routing and the
    ''' success or failure outcome taken from Log. Notification goes back to the sender address
    ''' found in UserData.
    ''' </summary>
    Sub ProcFaxOut(ByVal inFax As FaxManNet.Fax)
        Dim sqlLogDT As DataTable
        Dim row As DataRow
        Dim pStr As String = "ProcessMgr:ProcFaxOut: "

        Try
            Dim faxLogDate As Date
            ' The date source depends on the outcome: Log 4 uses SentDateTime and Log 8 uses
            ' SendDateTime. Any other Log leaves faxLogDate at the default Date value.
            Select Case inFax.Log
                Case 4
                    faxLogDate = inFax.SentDateTime
                Case 8
                    faxLogDate = inFax.SendDateTime
            End Select

            WriteLog(pStr & "Date: " & CStr(faxLogDate) & _
                       " , Log: " & CStr(inFax.Log) & _
                       " , FaxStatus:" & CStr(inFax.FaxStatus), ProcFaxOutFilePath)

            Dim syncNote As String = GetFileName(inFax.Files)
            ' The duplicate check uses the same sync-note-plus-date key as incoming faxes, against
            ' fl_outfax. A matching row skips everything down to DeleteFax.
            sqlLogDT = aLogDB.GetDT("SELECT faxid FROM fl_outfax WHERE syncnote = " & Quoted(syncNote) & " AND logdate=" & Hexed(Format(faxLogDate.ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture), "")))
            If sqlLogDT.Rows.Count = 0 Then
                WriteLog(pStr & "Generating FaxID", ProcFaxOutFilePath)
                Dim faxID As String = aProcessDB.GetNextFaxIDStr

                'check if faxid is blank
                If faxID = "" Then
                    WriteLog(pStr & "FaxID generated is blank", ProcFaxOutFilePath)
                    ' This skips DeleteFax, so the entry stays until an ID can be generated.
                    Exit Sub
                End If

                Dim findFax As Boolean = False
                If Trim(inFax.Files) <> "" Then
                    If File.Exists(inFax.Files) Then
                        findFax = True
                    Else
                        WriteLog(pStr & "Fax.Files - " & inFax.Files & " does not exist", ProcFaxOutFilePath)
                    End If
                Else
                    WriteLog(pStr & "Fax.Files is blank", ProcFaxOutFilePath)
                End If

                Dim finFile As String = ""
                If findFax Then
                    Dim finFname As String = ""
                    Dim strSynID As String = ""
                    Dim strSynFileType As String = ""
                    ' The decoder and file-type settings are chosen by outcome, so successful and
                    ' failed sends can be named and formatted differently.
                    Select Case inFax.Log
                        Case 4
                            strSynID = "sentokfndecoder"
                            strSynFileType = "sentokfiletype"

                        Case 8
                            strSynID = "sentfailfndecoder"
                            strSynFileType = "sentfailfiletype"
                    End Select

                    finFname = UtilDataTransform.DecodeFileName(Now, faxID, CType(SentHT.Item(strSynID), List(Of Hashtable)))
                    finFile = FlShared.UtilElleVia.GetFaxSendPath & finFname & ".tif"

                    ' Outgoing file types use the same 0/1/2 meaning as received ones. Here the
                    ' source is copied or resaved rather than moved, and it is removed later only
                    ' after the row is saved.
                    Select Case SentHT.Item(strSynFileType)
                        Case 0
                            CopyFile(inFax.Files, finFile)
                            WriteLog(pStr & "Create final file G3 - " & finFile, ProcFaxOutFilePath)
                        Case 1
                            TiffMgr.ResaveTiffToGroup(inFax.Files, finFile, 4)
                            WriteLog(pStr & "Create final file G4 - " & finFile, ProcFaxOutFilePath)
                        Case 2
                            CopyFile(inFax.Files, finFile)
                            Dim convExp As String = ""
                            finFile = ConvertMgr.ConvertTif2PDFAuto(finFile, convExp)
                            WriteLog(pStr & "Create final file PDF - " & finFile, ProcFaxOutFilePath)

                            If convExp <> "" Then
                                WriteLog(pStr & "Create final file PDF Exception - " & convExp, ProcFaxOutFilePath)
                            End If
                    End Select
                End If

                Dim line As Integer = -1
                Dim lineHT As Hashtable = CType(AllLineSendHT.Item(inFax.SentPort), Hashtable)

                If Not lineHT Is Nothing Then
                    line = lineHT("line")
                    ' Backup and printing apply only to successful sends. Failed sends are still
                    ' logged and can still trigger a notification.
                    If inFax.Log = 4 Then
                        If lineHT("backupsend") Then
                            WriteLog(pStr & "Backup to folder path - " & lineHT("backupsendpath"), ProcFaxOutFilePath)
                            If Directory.Exists(lineHT("backupsendpath")) Then
                                If findFax Then CopyFile(finFile, lineHT("backupsendpath") & "\" & Path.GetFileName(finFile))
                            Else
                                WriteLog(pStr & "Backup to folder path does not exists", ProcFaxOutFilePath)
                            End If
                        End If
                        If lineHT("printsend") Then
                            WriteLog(pStr & "Print to Printer - " & lineHT("printsendprinter"), ProcFaxOutFilePath)
                            If findFax Then
                                Dim cmd As New Collection
                                cmd.Add("rundll32.exe shimgvw.dll,ImageView_PrintTo /p " & Chr(34) & _
                                        ChangeExt(finFile, "tif") & Chr(34) & " " & Chr(34) & _
                                        lineHT("printsendprinter") & Chr(34))
                                RunCommand((cmd))
                            End If
                        End If
                    End If
                Else
                    WriteLog(pStr & "LineHT not found", ProcFaxOutFilePath)
                End If

                Dim senderEmail As String = ""
                If inFax.UserData <> "" Then
                    Dim xmlData As String = ""
                    Dim xmlDoc As New XmlDocument()
                    ' Clearing the resolver means loading the wrapped fragment does not fetch any
                    ' external DTDs or entities.
                    xmlDoc.XmlResolver = Nothing
                    ' UserData is a fragment that may hold several sibling elements. Wrapping it
                    ' in a single ellevia root lets it load as one document. It must contain a
                    ' senderemail element; without one the lookup throws, the catch logs it, and
                    ' the entry stays for the next batch.
                    xmlData = "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "utf-8" & Chr(34) & "?>" & _
                                  "<ellevia>" & Trim(inFax.UserData) & "</ellevia>"
                    xmlDoc.LoadXml(xmlData)
                    Dim xmlNode As XmlNode = xmlDoc.SelectSingleNode("/ellevia")

                    senderEmail = xmlNode.Item("senderemail").InnerText.Trim
                    ' An element that exists but is empty gives a blank sender. That case is only
                    ' logged, and it later suppresses the notification.
                    If senderEmail = "" Then WriteLog(pStr & "Sender email not found", ProcFaxOutFilePath)
                Else
                    WriteLog(pStr & "Fax.UserData not found", ProcFaxOutFilePath)
                End If

                Dim sendFaxNumber As String = ""
                Dim sendLogStep As String = ""
                Dim sendFaxError As String = ""

                ' The trimmed number fills the faxnumber column and {to_fax}. The text from
                ' GetFMFaxError fills the info column and {status_info}.
                sendFaxNumber = Trim(inFax.FaxNumber)
                sendFaxError = UtilFM.GetFMFaxError(inFax.FaxError)

                Select Case inFax.Log
                    Case 4 : sendLogStep = "SUCCESS"
                    Case 8 : sendLogStep = "FAILURE"
                End Select

                ' A fl_outtemp row keyed by the FaxMan fax ID holds sender and recipient details.
                ' When it exists, it takes precedence over the fax's own fields and is deleted once
                ' the log row is saved.
                Dim tmpTable As DataTable = aLogDB.GetKeyDT("fl_outtemp", "fmfaxid", inFax.FaxId.ToString)
                Dim tmpDRow As DataRow = Nothing
                ' Only the first matching temp row is used.
                If tmpTable.Rows.Count > 0 Then tmpDRow = tmpTable.Rows(0)

                ' The new outgoing row is built the same way as the incoming one: it is added to
                ' an empty table shaped like fl_outfax and saved with UpdateDT.
                sqlLogDT = aLogDB.GetEmptyDT(aFaxOutTable, "oid")
                row = sqlLogDT.NewRow
                With row
                    .BeginEdit()
                    .Item("faxid") = faxID
                    .Item("logdate") = faxLogDate
                    .Item("remoteid") = Trim(inFax.RemoteID)
                    .Item("totalpages") = inFax.TotalPages
                    .Item("pagessent") = inFax.PagesSent
                    .Item("duration") = inFax.Duration
                    .Item("port") = inFax.SentPort
                    .Item("speed") = inFax.Speed
                    .Item("line") = line
                    .Item("filepath") = finFile
                    .Item("faxnumber") = sendFaxNumber
                    .Item("status") = sendLogStep
                    .Item("info") = sendFaxError
                    .Item("retries") = inFax.RetryCount
                    .Item("syncnote") = syncNote
                    If Not tmpDRow Is Nothing Then
                        .Item("senderemail") = tmpDRow.Item("senderemail")
                        .Item("sendername") = tmpDRow.Item("sendername")
                        .Item("sendercompany") = tmpDRow.Item("sendercompany")
                        .Item("recipientname") = tmpDRow.Item("recipientname")
                        .Item("recipientcompany") = tmpDRow.Item("recipientcompany")
                        .Item("subject") = tmpDRow.Item("subject")
                    Else
                        .Item("senderemail") = senderEmail
                        .Item("sendername") = Trim(inFax.SenderName)
                        .Item("sendercompany") = Trim(inFax.SenderCompany)
                        .Item("recipientname") = Trim(inFax.Name)
                        .Item("recipientcompany") = Trim(inFax.Company)
                        .Item("subject") = inFax.Subject
                    End If
                    .EndEdit()
                End With
                sqlLogDT.Rows.Add(row)
                aLogDB.UpdateDT(sqlLogDT)
                ' The temp row is removed only after UpdateDT succeeds. If the insert throws, the
                ' temp row survives for the retry.
                If Not tmpDRow Is Nothing Then aLogDB.DeleteListByOID("fl_outtemp", tmpDRow.Item("oid"))

                WriteLog(pStr & "Update FaxLog", ProcFaxOutFilePath)
                ' The source image is removed only when it was found, after the log row is saved.
                If findFax Then DeleteFile(inFax.Files)

                ' The same mode rule as incoming faxes applies: above 0 means email and exactly 2
                ' adds the attachment. Success reads NoticeSentSuccess and failure reads
                ' NoticeSentFailure.
                Dim notifyByEmail As Boolean = False
                Dim notifyWithAttachment As Boolean = False

                ' if fax success notification is set to email
                If inFax.Log = 4 Then
                    If NoticeSentSuccess > 0 Then
                        ' if notification is true, enable notifyByEmail
                        notifyByEmail = True

                        If NoticeSentSuccess = 2 Then
                            ' if notification attachment is true,
                            ' enable notifyWithAttachment
                            notifyWithAttachment = True
                        End If
                    End If
                Else
                    ' if fax failure notification is set to email
                    If NoticeSentFailure > 0 Then
                        ' if notification is true, enable notifyByEmail
                        notifyByEmail = True

                        If NoticeSentFailure = 2 Then
                            ' if notification attachment is set to true
                            ' enable notifyWithAttachment
                            notifyWithAttachment = True
                        End If
                    End If
                End If

                WriteLog(pStr & "Notify by Email - " & notifyByEmail.ToString & " , with attachment - " & notifyWithAttachment.ToString, ProcFaxOutFilePath)
                ' The recipient is senderEmail parsed from UserData, not the sender email taken
                ' from fl_outtemp. Without UserData, no email is queued.
                If notifyByEmail AndAlso senderEmail <> "" Then
                    Dim mailInst As New MailMgr
                    Dim mailSubject As String = ""
                    Dim mailBody As String = ""
                    ' The date is formatted once and reused for both the body and the subject.
                    Dim dtFormatterDate As String = GetFormattedDateTime(faxLogDate)
                    Dim ts As New TimeSpan(0, 0, inFax.Duration)
                    If inFax.Log = 4 Then
                        Dim tempType As String = "1"
                        Dim templateDT As DataTable = TemplateSendSuccessDT
                        Dim tmpDR() As DataRow = templateDT.Select("line = " & CStr(line) & " AND type = " & tempType)
                        If tmpDR.Length > 0 Then
                            mailBody = tmpDR(0).Item("content")
                            mailSubject = tmpDR(0).Item("subject")
                        Else
                            tmpDR = templateDT.Select("line = 0" & " AND type = " & tempType)
                            If tmpDR.Length > 0 Then
                                mailBody = tmpDR(0).Item("content")
                                mailSubject = tmpDR(0).Item("subject")
                            Else
                                mailBody = CStr(TemplateHT.Item("sendsuccess"))
                                mailSubject = CStr(TemplateHT.Item("sendsuccesssubject"))
                            End If
                        End If
                    Else
                        Dim tempType As String = "2"
                        Dim templateDT As DataTable = templateSendFailureDT
                        Dim tmpDR() As DataRow = templateDT.Select("line = " & CStr(line) & " AND type = " & tempType)
                        If tmpDR.Length > 0 Then
                            mailBody = tmpDR(0).Item("content")
                            mailSubject = tmpDR(0).Item("subject")
                        Else
                            tmpDR = templateDT.Select("line = 0" & " AND type = " & tempType)
                            If tmpDR.Length > 0 Then
                                mailBody = tmpDR(0).Item("content")
                                mailSubject = tmpDR(0).Item("subject")
                            Else
                                mailBody = CStr(TemplateHT.Item("sendfailure"))
                                mailSubject = CStr(TemplateHT.Item("sendfailuresubject"))
                            End If
                        End If
                    End If

                    ' The outgoing placeholder set adds status, target number, error text, pages
                    ' sent and retries to the ones used for received faxes. {remote_id} is filled
                    ' with the untrimmed RemoteID here.
                    mailBody = Replace(mailBody, "{status}", sendLogStep)
                    mailBody = Replace(mailBody, "{date}", dtFormatterDate)
                    mailBody = Replace(mailBody, "{fax_id}", faxID)
                    mailBody = Replace(mailBody, "{to_fax}", sendFaxNumber)
                    mailBody = Replace(mailBody, "{status_info}", sendFaxError)
                    mailBody = Replace(mailBody, "{pages}", CStr(inFax.TotalPages))
                    mailBody = Replace(mailBody, "{pages_sent}", CStr(inFax.PagesSent))
                    mailBody = Replace(mailBody, "{duration}", GetFormattedTimeSpan(ts))
                    mailBody = Replace(mailBody, "{retries}", CStr(inFax.RetryCount))
                    mailBody = Replace(mailBody, "{line}", line)
                    mailBody = Replace(mailBody, "{port}", inFax.SentPort)
                    mailBody = Replace(mailBody, "{speed}", CStr(inFax.Speed))
                    mailBody = Replace(mailBody, "{remote_id}", inFax.RemoteID)

                    mailSubject = Replace(mailSubject, "{status}", sendLogStep)
                    mailSubject = Replace(mailSubject, "{date}", dtFormatterDate)
                    mailSubject = Replace(mailSubject, "{fax_id}", faxID)
                    mailSubject = Replace(mailSubject, "{to_fax}", sendFaxNumber)
                    mailSubject = Replace(mailSubject, "{status_info}", sendFaxError)
                    mailSubject = Replace(mailSubject, "{pages}", CStr(inFax.TotalPages))
                    mailSubject = Replace(mailSubject, "{pages_sent}", CStr(inFax.PagesSent))
                    mailSubject = Replace(mailSubject, "{duration}", GetFormattedTimeSpan(ts))
                    mailSubject = Replace(mailSubject, "{retries}", CStr(inFax.RetryCount))
                    mailSubject = Replace(mailSubject, "{line}", line)
                    mailSubject = Replace(mailSubject, "{port}", inFax.SentPort)
                    mailSubject = Replace(mailSubject, "{speed}", CStr(inFax.Speed))
                    mailSubject = Replace(mailSubject, "{remote_id}", inFax.RemoteID)

                    If notifyWithAttachment And findFax Then
                        ' The email comes from the administrator and goes back to the fax's
                        ' sender, tagged "send". The file is attached only in mode 2 when a final
                        ' file exists.
                        QueueEmail(faxID, "send", AdminEmail, AdminName, senderEmail, mailSubject, mailBody, finFile)
                    Else
                        QueueEmail(faxID, "send", AdminEmail, AdminName, senderEmail, mailSubject, mailBody, "")
                    End If

                    WriteLog(pStr & "Email Queued to sender: " & senderEmail, ProcFaxOutFilePath)
                End If
            End If
            ' Every entry that is processed or found to be a duplicate is removed. Only a blank
            ' fax ID or an exception leaves it in place.
            fx.DeleteFax(inFax.FaxId)
        Catch ex As Exception
            ErrLog(pStr & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Wraps one notification into a MailInfo and queues it. Nothing is sent here; delivery,
    ''' retries and server choice are left to the queue, which gets the global retry settings and
    ''' MailServerHT.
    ''' </summary>
    Sub QueueEmail(ByVal inFaxIDStr As String, ByVal inDir As String, ByVal inSenderEmail As String, _
                   ByVal inSenderName As String, ByVal inRecipients As String, _
                   ByVal inSubject As String, ByVal inBody As String, ByVal inFilePath As String)
        Dim myMail As New MailInfo

        myMail.SenderEmail = inSenderEmail
        myMail.SenderName = inSenderName
        myMail.RecipientEmail = inRecipients
        myMail.Subject = inSubject
        myMail.Body = inBody

        ' An empty path leaves both attachment fields unset. When a path is given, the attachment
        ' name is the file name part of it.
        If inFilePath <> "" Then
            myMail.AttPath = inFilePath
            myMail.AttName = Path.GetFileName(inFilePath)
        End If

        ' The send is scheduled for the current time, so the queue can pick it up on its next
        ' pass.
        myMail.ScheduleDate = Now
        myMail.TotalTries = SendMailTotalTries
        myMail.RetryInterval = SendMailRetryInterval

        aSendMailDB.QueueEmail(inFaxIDStr, inDir, myMail, MailServerHT)
    End Sub

    ''' <summary>
    ''' Builds a WHERE fragment that compares a Unix-seconds field through SQLite strftime('%s').
    ''' The end date is made inclusive by comparing below end plus one day. For example, field f
    ''' with start S and end E gives "f &gt;=strftime('%s','S') AND f &lt;strftime('%s','E','+1
    ''' days') ". Dates are inserted as given, so they must already be in a form strftime accepts.
    ''' </summary>
    Public Function GetDateQuery(ByVal inStartDate As String, ByVal inEndDate As String, _
                                 ByVal inDateField As String, ByVal inPrefix As String) As String
        Dim searchDateClause As String = ""

        ' With neither date given, the clause stays empty and only the prefix, if any, is
        ' returned.
        If inStartDate = "" And inEndDate = "" Then
        ElseIf inStartDate <> "" And inEndDate <> "" Then
            searchDateClause = inDateField & " >=strftime('%s','" & inStartDate & "') " & _
                "AND " & inDateField & " <strftime('%s','" & inEndDate & "','+1 days') "
        ElseIf inStartDate <> "" Then
            searchDateClause = inDateField & " >=strftime('%s','" & inStartDate & "') "
        Else
            searchDateClause = inDateField & " <strftime('%s','" & inEndDate & "','+1 days') "
        End If

        ' A non-empty prefix is joined to the date clause with AND, or used alone when there is no
        ' date clause. When both are empty, the result is an empty string.
        If inPrefix <> "" Then
            If searchDateClause <> "" Then
                searchDateClause = inPrefix & " AND " & searchDateClause
            Else
                searchDateClause = inPrefix
            End If
        End If

        Return searchDateClause
    End Function

    ''' <summary>
    ''' Runs TestProcFaxIn with a newly constructed Fax object. TestProcFaxIn does not read that
    ''' object.
    ''' </summary>
    Sub TestFax()
        Dim log As New DataTech.FaxManNet.Fax

        TestProcFaxIn(log)
    End Sub

    ''' <summary>
    ''' Repeats only the file conversion part of ProcFaxIn against a fixed source file, logging
    ''' through DebugLog. It writes no log row, does no routing or email and deletes no entry, but
    ''' it still requests a new fax ID.
    ''' </summary>
    Sub TestProcFaxIn(ByVal inFax As FaxManNet.Fax)
        Dim pStr As String = "ProcessMgr:ProcFaxIn: "

        Try
            DebugLog(pStr & "Generating FaxID")
            Dim faxID As String = aProcessDB.GetNextFaxIDStr

            'check if faxid is blank
            If faxID = "" Then
                DebugLog(pStr & "FaxID generated is blank")
                Exit Sub
            End If

            ' findFax is forced true, so the file existence check that ProcFaxIn performs is not
            ' made here.
            Dim findFax As Boolean = True
            Dim finFile As String = ""
            If findFax Then
                Dim sourceTiff As String = "C:\Program Files\Ralvelix\ElleVia 2.0\working\receive_pending\fm4-56889.tif"
                Dim finFname As String = ""
                finFname = UtilDataTransform.DecodeFileName(Now, faxID, CType(RcvHT.Item("rcvokfndecoder"), List(Of Hashtable)))
                finFile = FlShared.UtilElleVia.GetFaxReceivePath & finFname & ".tif"

                Dim inputTiff As String = sourceTiff & ".tif"
                DeleteFile(inputTiff)

                fx.ImportFiles(sourceTiff, inputTiff, 0)

                Dim outputTiff As String = sourceTiff & ".tif.tif"
                Dim vertFactor As Integer = TiffMgr.GetVertFactor(inputTiff)

                If vertFactor > 1 Then
                    TiffMgr.ResaveTiffBlackWhite(inputTiff, outputTiff, vertFactor, 3)
                    DeleteFile(inputTiff)
                Else
                    MoveFile(inputTiff, outputTiff)
                End If

                ' Uses the same receive file-type branches as ProcFaxIn, so output from both paths
                ' can be compared directly.
                Select Case RcvHT.Item("rcvokfiletype")
                    Case 0
                        MoveFile(outputTiff, finFile)
                        DebugLog(pStr & "Create final file G3 - " & finFile)
                    Case 1
                        TiffMgr.ResaveTiffToGroup(outputTiff, finFile, 4)
                        DeleteFile(outputTiff)
                        DebugLog(pStr & "Create final file G4 - " & finFile)
                    Case 2
                        MoveFile(outputTiff, finFile)
                        Dim convExp As String = ""
                        finFile = ConvertMgr.ConvertTif2PDFAuto(finFile, convExp)
                        DebugLog(pStr & "Create final file PDF - " & finFile)

                        If convExp <> "" Then
                            DebugLog(pStr & "Create final file PDF Exception - " & convExp)
                        End If
                End Select
            End If
        Catch ex As Exception
            ErrLog(pStr & ex.Message)
        End Try
    End Sub

End Class
