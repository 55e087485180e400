' Picks up source files from a folder, either once in a batch scan or continuously through a file
' system watcher, and turns each file into one or more queued email records. In watch mode,
' creation events only add paths to a locked queue, and a 30-second timer drains that queue, so
' each file is handled later on the timer thread instead of inside the event. Each file is copied
' into the work folder. Its name or its lines fill the sender, recipient, subject, body and
' schedule templates, and the resulting MailInfo objects go to QueueMgr.QueueEmail. Errors are
' logged and reported through DoNotice, and the original file is deleted unless an exception
' reaches ProcessFile's outer handler.
Imports QuaroRel
Imports FlShared

Public Class ScanFolderAtt
    ''' <summary>
    ''' Chooses the batch or watch branch in ProcessScan by comparison with OpsBatch and OpsWatch.
    ''' It stays empty with the parameterless constructor, so neither branch matches then.
    ''' </summary>
    Private aOps As String = ""
    ''' <summary>
    ''' Watcher event threads write to this queue and the timer thread reads it. Enqueue and Dequeue
    ''' both run under SyncLock on it.
    ''' </summary>
    Private aQueue As Queue(Of String)
    Private aTimer As System.Timers.Timer
    Private aMgr As ScanFolderMgr = New ScanFolderMgr

    Private aSendMailDB As SendMailDB = New SendMailDB
    Private aQueueMgr As QueueMgr = New QueueMgr

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Starts the 30-second drain timer at once, so queued paths are picked up on the next tick
    ''' whether or not ProcessScan has run yet.
    ''' </summary>
    Public Sub New(ByVal inOps As String)
        aOps = inOps
        aQueue = New Queue(Of String)
        aTimer = New System.Timers.Timer()
        AddHandler aTimer.Elapsed, AddressOf OnTimedEvent
        aTimer.Interval = 30000
        aTimer.Enabled = True
    End Sub

    Private Sub OnTimedEvent(ByVal source As Object, ByVal e As System.Timers.ElapsedEventArgs)
        ' Disabling the timer while draining stops a later tick from starting a second
        ' ProcessQueue alongside this one when a drain takes longer than 30 seconds. ProcessQueue
        ' catches all exceptions, so the timer is always re-enabled.
        aTimer.Enabled = False
        ProcessQueue()
        aTimer.Enabled = True
    End Sub

    Public Sub QueueInput(ByVal inFilePath As String)
        SyncLock aQueue
            aQueue.Enqueue(inFilePath)
        End SyncLock
    End Sub

    Public Sub ProcessQueue()
        Try

            ' The count is read without the lock as a loop test. It is checked again inside the
            ' lock before Dequeue.
            Do While aQueue.Count > 0
                Dim aFileStr As String
                SyncLock aQueue
                    If aQueue.Count = 0 Then Exit Do
                    aFileStr = aQueue.Dequeue
                End SyncLock

                ' ProcessFile runs outside the lock so watchers can keep enqueuing meanwhile. If
                ' an exception escapes, the drain stops and the remaining paths wait for the next
                ' tick.
                Dim aNewFile As New System.IO.FileInfo(aFileStr)
                ProcessFile(aNewFile)
            Loop

        Catch ex As Exception
            LogExFile("SFAtt:ProcessQueue", ex)
        End Try

    End Sub

    Public Sub ProcessScan()
        Try

            ' Scans only when the row is flagged active and both the folder and the extension
            ' pattern are set.
            If UtilCommon.GetDBBoolean(ScanRow("statusactive")) Then
                If ScanRow("srcfolder") <> "" And ScanRow("srcextension") <> "" Then

                    Select Case aOps
                        Case OpsBatch
                            ProcessFolder()
                        Case OpsWatch

                            Dim aWatch As New System.IO.FileSystemWatcher
                            aWatch.Path = ScanRow("srcfolder")
                            aWatch.NotifyFilter = IO.NotifyFilters.FileName
                            ' The extension setting is used as a wildcard pattern, here and in
                            ' ProcessFolder's GetFiles.
                            aWatch.Filter = ScanRow("srcextension")

                            AddHandler aWatch.Created, AddressOf OnCreated

                            aWatch.EnableRaisingEvents = True

                            WriteLog("SFAtt:ProcessScan:OpsWatch run", ProcessFilePath)
                    End Select

                End If
            End If

        Catch ex As Exception
            LogExFile("SFAtt:ProcessScan", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Path.Combine returns its second argument unchanged when that argument is rooted, so a
    ''' relative name and a full-path name both give one full path. The source's Path is read
    ''' through late binding on the watcher passed as Object.
    ''' </summary>
    Private Sub OnCreated(ByVal source As Object, ByVal e As IO.FileSystemEventArgs)

        ' To prevent the problem of another application still has the old file handle, this Operation is delegated to the timer tick
        QueueInput(System.IO.Path.Combine(source.Path, e.Name)) ' Mono's polling watcher gives Name as a full path and FullPath doubled

    End Sub

    Public Sub ProcessFolder()
        Try

            Dim aSrcFolder As String = UtilCommon.FixNull(ScanRow("srcfolder"))
            Dim aSrcExtension As String = UtilCommon.FixNull(ScanRow("srcextension"))

            If System.IO.Directory.Exists(aSrcFolder) Then

                Dim aDirInfo As System.IO.DirectoryInfo
                aDirInfo = New System.IO.DirectoryInfo(aSrcFolder)
                Dim aAllFiles() As System.IO.FileInfo
                ' Only files directly in the folder that match the pattern are listed, not
                ' subfolders.
                aAllFiles = aDirInfo.GetFiles(aSrcExtension)

                Dim aFileInfo As System.IO.FileInfo
                For Each aFileInfo In aAllFiles
                    ' Each handled original is deleted by ProcessFile, so a later batch run does
                    ' not resend it.
                    ProcessFile(aFileInfo)
                Next

            Else ' folder does not exists

                WriteLog("SFAtt:ProcessFolder - srcfolder does not exist - " & aSrcFolder, ErrorFilePath)

            End If

        Catch ex As Exception
            LogExFile("SFAtt:ProcessFolder", ex)

        End Try
    End Sub

    Public Sub ReplaceInfo(ByRef inMailInfo As MailInfo, ByVal inStrToBeSep As String, ByVal inFileInfo As System.IO.FileInfo)
        Dim aStrArr() As String
        Dim aStr As String
        Dim aVariable As String = ""

        inMailInfo.SenderEmail = SenderEmailTemplate
        inMailInfo.RecipientEmail = RecipientEmailTemplate
        inMailInfo.Subject = SubjectTemplate
        inMailInfo.Body = BodyTemplate

        aStr = ScheduleTemplate

        If inStrToBeSep <> "" Then ' data from srcfile

            If SrcDataSep <> "" Then
                aStrArr = Split(inStrToBeSep, SrcDataSep)
            Else
                ' With no separator, the whole string becomes the only field, {0}.
                Dim aTempStrArr() As String = {inStrToBeSep}
                aStrArr = aTempStrArr
            End If

            For i As Integer = 0 To aStrArr.Length - 1
                inMailInfo.SenderEmail = Replace(inMailInfo.SenderEmail, "{" & i.ToString & "}", aStrArr(i))
                inMailInfo.RecipientEmail = Replace(inMailInfo.RecipientEmail, "{" & i.ToString & "}", aStrArr(i))
                inMailInfo.Subject = Replace(inMailInfo.Subject, "{" & i.ToString & "}", aStrArr(i))
                inMailInfo.Body = Replace(inMailInfo.Body, "{" & i.ToString & "}", aStrArr(i))

                aStr = Replace(aStr, "{" & i.ToString & "}", aStrArr(i))
            Next

            ' {srcfilename} is filled only when data was supplied, so with empty data the
            ' placeholder stays in the text.
            aVariable = "{srcfilename}"
            inMailInfo.SenderEmail = Replace(inMailInfo.SenderEmail, aVariable, inFileInfo.Name)
            inMailInfo.RecipientEmail = Replace(inMailInfo.RecipientEmail, aVariable, inFileInfo.Name)
            inMailInfo.Subject = Replace(inMailInfo.Subject, aVariable, inFileInfo.Name)
            inMailInfo.Body = Replace(inMailInfo.Body, aVariable, inFileInfo.Name)

        End If

        ' After substitution, "{today}_180000" becomes today's date at 18:00:00. A schedule that
        ' does not match yyyyMMdd_HHmmss throws FormatException out of ParseExact to the caller.
        If aStr = "" Then
            inMailInfo.ScheduleDate = Now()
        Else
            aStr = Replace(aStr, "{today}", Now.ToString("yyyyMMdd"))
            inMailInfo.ScheduleDate = DateTime.ParseExact(aStr, "yyyyMMdd_HHmmss", System.Globalization.CultureInfo.InvariantCulture)
        End If

        inMailInfo.TotalTries = QueueTotalTries
        inMailInfo.RetryInterval = QueueRetryInterval

    End Sub

    ''' <summary>
    ''' The run counter plus the timestamp keeps copies of the same name apart, for example
    ''' "&lt;stamp&gt;_7_report.pdf". CopyTo does not overwrite, so an existing target throws.
    ''' </summary>
    Public Function GenTempFile(ByVal inFileInfo As System.IO.FileInfo) As String
        Dim aNewFilePath As String

        'copy with unique file name into Work folder
        RunNo += 1
        aNewFilePath = WorkFilePath & "\" & UtilCommon.GenUniqueTimeStamp & "_" & RunNo.ToString & "_" & inFileInfo.Name

        inFileInfo.CopyTo(aNewFilePath)
        Return (aNewFilePath)

    End Function

    Public Sub ReplaceAtt(ByRef inMailInfo As MailInfo, ByVal inFileInfo As System.IO.FileInfo)
        Dim aNewFilePath As String

        'copy with unique file name into Work folder
        RunNo += 1
        aNewFilePath = WorkFilePath & "\" & UtilCommon.GenUniqueTimeStamp & "_" & RunNo.ToString & "_" & inFileInfo.Name

        inFileInfo.CopyTo(aNewFilePath)

        inMailInfo.AttPath = aNewFilePath
        inMailInfo.AttName = inFileInfo.Name

        ' MailAtt is compared here as the string "1".
        If MailAtt = "1" Then
            inMailInfo.SendAtt = True
        Else
            inMailInfo.SendAtt = False
        End If
    End Sub

    ''' <summary>
    ''' One work copy is made before branching. SrcDataLoc "0" uses the templates only, "1" uses the
    ''' file name without its extension as data, and "2" makes one email per non-blank line. Any
    ''' other value queues nothing, but the original is still deleted.
    ''' </summary>
    Public Sub ProcessFile(ByVal inFileInfo As System.IO.FileInfo)
        Dim aMailInfo As New MailInfo
        Dim aErrMsg As String = ""
        Dim aNewFilePath As String = ""

        Try

            aMailInfo.SrcFileName = inFileInfo.Name
            aNewFilePath = GenTempFile(inFileInfo)
            aMailInfo.SrcFilePath = aNewFilePath

            Select Case SrcDataLoc

                Case "0", "1" ''0 - fl_sendmail table, flsendmail constant, 1 - As fl_pdfview table, fldoc constant
                    ' In this branch, errors are logged and noticed, but they do not stop the
                    ' original file from being deleted below.
                    Try

                        If MailAtt = 1 Then
                            aMailInfo.AttPath = aNewFilePath
                            aMailInfo.AttName = inFileInfo.Name
                        End If

                        Select Case SrcDataLoc
                            Case "0"
                                ReplaceInfo(aMailInfo, "", inFileInfo)
                            Case "1"
                                ReplaceInfo(aMailInfo, System.IO.Path.GetFileNameWithoutExtension(inFileInfo.Name), inFileInfo)
                            Case Else
                        End Select

                        aQueueMgr.QueueEmail("", "send", aMailInfo, DestServerHT)

                    Catch ex As Exception
                        aErrMsg = UtilCommon.GetExMessage(ex)
                        WriteLog("SFAtt:ProcessFile - " & aMailInfo.SrcFileName & " - " & aErrMsg, ErrorFilePath)

                        ' notice
                        aQueueMgr.DoNotice(aMailInfo, False, aErrMsg)
                    End Try

                Case "2"

                    Dim aMailInfoList As New List(Of MailInfo)

                    Dim aSR As System.IO.StreamReader = Nothing
                    Dim aSrcLineContent As String = ""
                    Dim aLineNo As Long = 0
                    Dim aMailInfoTemplate As New MailInfo
                    Dim aMailInfoNext As MailInfo

                    Try
                        ' The first line is read on its own to detect an empty file. On success,
                        ' the reader stays open for the loop below.
                        aSR = New System.IO.StreamReader(inFileInfo.FullName)

                        aSrcLineContent = aSR.ReadLine()
                        If aSrcLineContent Is Nothing Then
                            aErrMsg = "The source file contains no lines"
                            aSR.Close()
                        End If

                    Catch ex As Exception
                        aErrMsg = UtilCommon.GetExMessage(ex)
                        If aSR IsNot Nothing Then aSR.Close()
                    End Try

                    If aErrMsg = "" Then

                        Try

                            Do While Not (aSrcLineContent Is Nothing)

                                ' Blank lines are counted too, so aLineNo matches the physical
                                ' line in the file.
                                aLineNo += 1

                                aSrcLineContent = Trim(aSrcLineContent)
                                If aSrcLineContent <> "" Then
                                    aMailInfoNext = New MailInfo
                                    ReplaceInfo(aMailInfoNext, aSrcLineContent, inFileInfo)
                                    aMailInfoList.Add(aMailInfoNext)
                                End If

                                aSrcLineContent = aSR.ReadLine()

                            Loop

                            aSR.Close()

                            If aMailInfoList.Count = 0 Then
                                aErrMsg = "The source file contains no data"
                                ' A file made only of blank lines is an error. aLineNo is reset so
                                ' no line suffix is added to the message.
                                aLineNo = 0
                            End If

                        Catch ex As Exception
                            aErrMsg = UtilCommon.GetExMessage(ex)
                            aSR.Close()
                        End Try

                        If aErrMsg <> "" Then
                            If aLineNo > 0 Then
                                aErrMsg = aErrMsg & vbCrLf & "Line " & aLineNo.ToString & ": '" & aSrcLineContent & "'"
                            End If
                        Else

                            Try
                                ' Each line gets its own work copy, so every queued email owns a
                                ' separate source and attachment file.
                                For aIdx As Long = 1 To aMailInfoList.Count
                                    aLineNo = aIdx

                                    Dim aLineFilePath As String = GenTempFile(inFileInfo)
                                    aMailInfoList(aIdx - 1).SrcFilePath = aLineFilePath
                                    aMailInfoList(aIdx - 1).SrcFileName = inFileInfo.Name

                                    If MailAtt = 1 Then
                                        aMailInfoList(aIdx - 1).AttPath = aLineFilePath
                                        aMailInfoList(aIdx - 1).AttName = inFileInfo.Name
                                    End If
                                Next

                            Catch ex As Exception
                                aErrMsg = UtilCommon.GetExMessage(ex)
                            End Try

                            If aErrMsg <> "" Then
                                ' If copying fails partway, no email from this file is queued. The
                                ' copies already made remain in the work folder.
                                aErrMsg = aErrMsg & vbCrLf & "Line " & aLineNo.ToString & " - " & "create temp src file"
                            Else

                                Try
                                    For aIdx As Long = 1 To aMailInfoList.Count
                                        aLineNo = aIdx
                                        ' A failure partway leaves the earlier lines' emails
                                        ' already queued.
                                        aQueueMgr.QueueEmail("", "send", aMailInfoList(aIdx - 1), DestServerHT)
                                    Next

                                Catch ex As Exception
                                    aErrMsg = UtilCommon.GetExMessage(ex)
                                    aErrMsg = aErrMsg & vbCrLf & "Line " & aLineNo.ToString & " - " & "write into queue"
                                End Try
                            End If

                        End If

                    End If

                    If aErrMsg <> "" Then
                        WriteLog("SFAtt:ProcessFile - " & aMailInfo.SrcFileName & " - " & aErrMsg, ErrorFilePath)

                        ' notice
                        aQueueMgr.DoNotice(aMailInfo, False, aErrMsg)

                    Else
                        ' On success the first shared copy is no longer needed, because each line
                        ' has its own. On error it is kept, since aMailInfo still points to it for
                        ' the notice.
                        DeleteFile(aNewFilePath)
                    End If

            End Select

            ' delete the original file
            inFileInfo.Delete()

        Catch ex As Exception
            ' Reached by failures in the first copy or in deleting the original. In that case the
            ' original file stays in place.
            aErrMsg = UtilCommon.GetExMessage(ex)
            WriteLog("SFAtt:ProcessFile - " & aMailInfo.SrcFileName & " - " & aErrMsg, ErrorFilePath)

            ' notice
            aQueueMgr.DoNotice(aMailInfo, False, aErrMsg)
        End Try
    End Sub

End Class
