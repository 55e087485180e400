' Runs as a Windows service that scans a configured folder and sends its results by email. OnStart
' checks the license, loads the default mail server into MailServerHT, then calls RunScanFolder.
' RunScanFolder copies the first fl_scanfolder row into variables outside this class, such as
' FolderSuccess, DestServerHT and the Notice settings, which the ScanFolderAtt and QueueMgr
' objects created afterwards can read, so those variables must be set first. After the scan setup,
' OnStart starts a notice timer. Each timer tick pauses its own timer, runs one batch, then
' re-arms it, so batches of the same kind never overlap.
Imports FlShared
Imports QuaroRel

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class ElleViaAttendant
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' Holds each real-time watcher created in RunScanFolder; items are added here and never
    ''' removed.
    ''' </summary>
    Private aList As New List(Of ScanFolderAtt)
    Private aConfigDB As New ConfigDB
    ''' <summary>
    ''' Created in OnStart only after RunScanFolder returns, just before the notice timer that uses
    ''' it.
    ''' </summary>
    Private aSendMailDB As SendMailDB
    Private aQueueMgr As QueueMgr
    ''' <summary>
    ''' Exists only if RunScanFolder gets past all its checks; otherwise it stays Nothing.
    ''' </summary>
    Private QueueTimer As Threading.Timer
    ''' <summary>
    ''' Milliseconds, used both as the first delay after a batch and as the period when the timer is
    ''' re-armed.
    ''' </summary>
    Private QueueTimerDur As Integer = 30000 ' 1/2 min
    Private NoticeTimer As Threading.Timer ' Notice flag
    Private NoticeTimerDur As Integer = 30000 ' 1/2 min
    Private HouseKeepTimer As Threading.Timer
    Private HouseKeepTimerDur As Integer = 1800000 ' 30 mins
    Private MailboxSyncTimer As Threading.Timer
    Private MailboxSyncTimerDur As Integer = 30000 ' 1/2 min

    Public Sub New()
        MyBase.New()

        ' This call is required by the Component Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    'UserService overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso Not components Is Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ' The main entry point for the process
    <MTAThread()> _
    <System.Diagnostics.DebuggerNonUserCode()> _
    Shared Sub Main()
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase

        ' More than one NT Service may run within the same process. To add
        ' another service to this process, change the following line to
        ' create a second service object. For example,
        '
        '   ServicesToRun = New System.ServiceProcess.ServiceBase () {New Service1, New MySecondUserService}
        '
        ServicesToRun = New System.ServiceProcess.ServiceBase() {New ElleViaAttendant}

        ' Blocks until the service stops; the Service Control Manager calls OnStart on this
        ' instance.
        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        '
        'UserService
        '
        Me.ServiceName = "ElleVia Attendant"

    End Sub

    Public Sub RunScanFolder()
        Dim msgHdr As String = "Att:RunScanFolder:"
        ' If no row comes back, or statusactive is false, nothing below runs: no folders, no
        ' watcher thread and no queue timer.
        ScanRow = aConfigDB.GetFirstRow("fl_scanfolder")

        Dim aScan, aWatch As ScanFolderAtt
        Dim aThread As Threading.Thread
        Dim wFolder As String
        Dim aHT As Hashtable

        If Not ScanRow Is Nothing Then
            Dim bActive As Boolean = UtilCommon.GetDBBoolean(ScanRow.Item("statusactive"))
            If bActive Then

                ' Create Folders if necessary
                wFolder = ""
                wFolder = Trim(ScanRow.Item("srcfolder"))
                If Not wFolder = "" Then UtilProc.CreateFolder(wFolder)
                UtilProc.WriteLog(msgHdr & "SrcFolder - " & wFolder, ProcessFilePath)

                ' FolderSuccess is assigned only when the column is non-blank, so a blank column
                ' leaves its earlier value in place.
                wFolder = Trim(UtilCommon.FixNull(ScanRow.Item("foldersuccess")))
                If Not wFolder = "" Then
                    FolderSuccess = wFolder
                    UtilProc.CreateFolder(wFolder)
                End If
                UtilProc.WriteLog(msgHdr & "FolderSuccess - " & wFolder, ProcessFilePath)

                wFolder = Trim(UtilCommon.FixNull(ScanRow.Item("folderfailure")))
                If Not wFolder = "" Then
                    FolderFailure = wFolder
                    UtilProc.CreateFolder(wFolder)
                End If
                UtilProc.WriteLog(msgHdr & "FolderFailure - " & wFolder, ProcessFilePath)

                ' The working folder is created every time, unlike the configured folders, which
                ' are created only when non-blank.
                UtilProc.CreateFolder(WorkFilePath)

                ' Src Data
                SrcDataLoc = UtilCommon.FixNull(ScanRow.Item("srcdataloc"))
                SrcDataSep = UtilCommon.FixNull(ScanRow.Item("srcdatasep"))
                UtilProc.WriteLog(msgHdr & "SrcDataLoc - " & SrcDataLoc, ProcessFilePath)
                UtilProc.WriteLog(msgHdr & "SrcDataSep - " & SrcDataSep, ProcessFilePath)

                ' Load Destination Email
                SenderEmailTemplate = UtilCommon.FixNull(ScanRow.Item("destsenderemail"))
                RecipientEmailTemplate = UtilCommon.FixNull(ScanRow.Item("destrecipientemail"))
                UtilProc.WriteLog(msgHdr & "SenderEmailTemplate - " & SenderEmailTemplate, ProcessFilePath)
                UtilProc.WriteLog(msgHdr & "RecipientEmailTemplate - " & RecipientEmailTemplate, ProcessFilePath)

                ' Returning here skips the batch scan, the watcher and the queue timer, but
                ' OnStart still goes on to start the notice timer.
                If SenderEmailTemplate = "" Or RecipientEmailTemplate = "" Then
                    UtilProc.WriteLog(msgHdr & "Sender / Recipient email is blank - exit thread", ErrorFilePath)
                    Exit Sub ' Terminate Thread
                End If

                SubjectTemplate = UtilCommon.FixNull(ScanRow.Item("destsubject"))
                BodyTemplate = UtilCommon.FixNull(ScanRow.Item("destcontent"))
                ScheduleTemplate = UtilCommon.FixNull(ScanRow.Item("destschedule"))
                UtilProc.WriteLog(msgHdr & "SubjectTemplate - " & SubjectTemplate, ProcessFilePath)
                UtilProc.WriteLog(msgHdr & "ScheduleTemplate - " & ScheduleTemplate, ProcessFilePath)

                MailAtt = UtilCommon.FixNull(ScanRow.Item("destatt"))
                ' A blank destatt is stored as "0" so later readers always get a value.
                If MailAtt = "" Then MailAtt = "0"
                UtilProc.WriteLog(msgHdr & "MailAtt - " & MailAtt, ProcessFilePath)

                ' Load Destination Mailserver
                aHT = New Hashtable
                aHT.Item("server") = UtilCommon.FixNull(ScanRow.Item("destserver"))
                ' Port and enable_ssl are stored as raw row values without FixNull, so they can
                ' still be DBNull.
                aHT.Item("port") = ScanRow.Item("destserverport")
                aHT.Item("userid") = UtilCommon.FixNull(ScanRow.Item("destuserid"))
                aHT.Item("pwd") = UtilCommon.FixNull(ScanRow.Item("destpassword"))
                aHT.Item("enable_ssl") = ScanRow.Item("destssl")
                DestServerHT = aHT
                UtilProc.WriteLog(msgHdr & "Destserver " & aHT.Item("server") & ":" & aHT.Item("port"), ProcessFilePath)
                ' DestServerHT has already been assigned, so it keeps this table even when the
                ' server is blank and the method returns.
                If aHT.Item("server") = "" Then
                    UtilProc.WriteLog(msgHdr & "Destserver is blank - exit thread", ErrorFilePath)
                    Exit Sub ' Terminate Thread
                End If

                NoticeSuccess = Trim(UtilCommon.FixNull(ScanRow.Item("noticesuccess")))
                NoticeFailure = Trim(UtilCommon.FixNull(ScanRow.Item("noticefailure")))
                NoticeSuccessEmail = Trim(UtilCommon.FixNull(ScanRow.Item("noticesuccessemail")))
                NoticeFailureEmail = Trim(UtilCommon.FixNull(ScanRow.Item("noticefailureemail")))
                UtilProc.WriteLog(msgHdr & "NoticeSuccess - " & NoticeSuccess, ProcessFilePath)
                UtilProc.WriteLog(msgHdr & "NoticeFailure - " & NoticeFailure, ProcessFilePath)
                UtilProc.WriteLog(msgHdr & "NoticeSuccessEmail - " & NoticeSuccessEmail, ProcessFilePath)
                UtilProc.WriteLog(msgHdr & "NoticeFailureEmail - " & NoticeFailureEmail, ProcessFilePath)

                'Notice Success/Failure to disable if noticesuccessemail / noticefailureemail is blank
                If NoticeSuccess = "" Then
                    NoticeSuccess = "0"
                Else
                    ' Only "1" and "2" survive, and only with an address set; for example "2" with
                    ' a blank NoticeSuccessEmail becomes "0" and is logged, and "3" becomes "0"
                    ' without a log entry.
                    Select Case NoticeSuccess
                        Case "1", "2" ' Email
                            If NoticeSuccessEmail = "" Then
                                NoticeSuccess = "0"
                                UtilProc.WriteLog(msgHdr & "Notice success email not configured", ErrorFilePath)
                            End If
                        Case Else
                            NoticeSuccess = "0"
                    End Select
                End If

                'Notice Success/Failure to disable if noticesuccessemail / noticefailureemail is blank
                If NoticeFailure = "" Then
                    NoticeFailure = "0"
                Else
                    ' Same rule as the success notice: anything other than "1" or "2" with a
                    ' non-blank NoticeFailureEmail ends up as "0".
                    Select Case NoticeFailure
                        Case "1", "2" ' Email
                            If NoticeFailureEmail = "" Then
                                NoticeFailure = "0"
                                UtilProc.WriteLog(msgHdr & "Notice failure email not configured", ErrorFilePath)
                            End If
                        Case Else
                            NoticeFailure = "0"
                    End Select
                End If

                ' Retries
                If Trim(UtilCommon.FixNull(ScanRow.Item("destretries"))) = "" Then
                    QueueTotalTries = 1
                Else
                    ' Counts the first send plus the retries, for example destretries 3 gives
                    ' QueueTotalTries 4; a blank column gives 1, meaning a single try.
                    QueueTotalTries = ScanRow.Item("destretries") + 1 ' Resend Retries + First Try
                End If
                If Trim(UtilCommon.FixNull(ScanRow.Item("destretryinterval"))) = "" Then
                    ' A blank retry interval falls back to 300; a non-blank value is taken from
                    ' the row as it is.
                    QueueRetryInterval = 300
                Else
                    QueueRetryInterval = ScanRow.Item("destretryinterval")
                End If

                ' Determine if available now
                Dim errStr As String = ""
                ' errStr starts empty; any text left in it after the call is logged to the error
                ' file.
                AvailDT = UtilAvail.GetAvailDTFromXML(UtilCommon.FixNull(ScanRow.Item("avail")), errStr)
                ' The XML rebuilt from AvailDT is written to AvailFilePath before any parse error
                ' is logged.
                UtilProc.WriteTextToFile(UtilAvail.GetXMLFromDT(AvailDT), AvailFilePath) ' write xml to file
                If Not errStr = "" Then UtilProc.WriteLog(msgHdr & "AvailDT - " & errStr, ErrorFilePath)

                ' The batch scan runs on the calling thread, so OnStart does not return until
                ' ProcessScan has finished here.
                aScan = New ScanFolderAtt(OpsBatch)

                ' Initialize thread process for batch ScanFolder Att
                aScan.ProcessScan()

                ' Start Thread for realtime files processing
                aWatch = New ScanFolderAtt(OpsWatch)
                aList.Add(aWatch)
                ' The watcher runs on a background thread, so it does not keep the process alive
                ' on its own.
                aThread = New Threading.Thread(AddressOf aWatch.ProcessScan)
                aThread.IsBackground = True
                aThread.Start()
                ' Blocks the calling thread for one second after starting the watcher and before
                ' the queue manager and timer are created.
                Threading.Thread.Sleep(1000)

                ' Start Timer
                aQueueMgr = New QueueMgr
                ' Created disabled (due time -1) and started with Change, so QueueTimer is
                ' assigned before the first tick calls QueueTimer.Change on it.
                QueueTimer = New Threading.Timer(AddressOf QueueTimer_Tick, Nothing, -1, QueueTimerDur)
                QueueTimer.Change(0, QueueTimerDur)

            End If
        Else
            ' End process if Scan Folders is not set                
        End If

    End Sub

    ' Check License
    Public Function CheckLic() As Boolean
        ' Stays False unless the license table reports canproceed.
        CheckLic = False

        Dim aHT As Hashtable = aConfigDB.GetLicenseInfo

        If aHT.Item("canproceed") Then ' Valid License
            CheckLic = True
        Else
            UtilProc.WriteLog("Att:CheckLic:Invalid License", ErrorFilePath)
        End If

    End Function

    ' Start Service
    Protected Overrides Sub OnStart(ByVal args() As String)
        Try
            UtilProc.WriteLog("OnStart:Service started", ProcessFilePath)

            ' With an invalid license OnStart still returns normally, so the service shows as
            ' running but starts no scanning or timers.
            If CheckLic() Then

                UtilProc.CreateFolder(UtilElleVia.GetLogPath)
                UtilProc.CreateFolder(UtilElleVia.GetWorkingPath)

                ' Load Mail Server
                Dim aMailRow As DataRow = aConfigDB.GetFirstRow("fl_mailserver")
                Dim aHT As New Hashtable
                ' Without a mail server row the table holds only an empty "server" entry, and
                ' AdminEmail and AdminName keep their existing values.
                If Not aMailRow Is Nothing Then
                    aHT.Item("server") = UtilCommon.FixNull(aMailRow.Item("server"))
                    aHT.Item("port") = aMailRow.Item("port")
                    aHT.Item("userid") = UtilCommon.FixNull(aMailRow.Item("userid"))
                    aHT.Item("pwd") = UtilCommon.FixNull(aMailRow.Item("pwd"))
                    aHT.Item("enable_ssl") = aMailRow.Item("enable_ssl")
                    aHT.Item("fromemail") = UtilCommon.FixNull(aMailRow.Item("fr_email"))
                    aHT.Item("fromname") = UtilCommon.FixNull(aMailRow.Item("fr_name"))
                    ' AdminEmail and AdminName are overwritten only by non-blank values from the
                    ' row.
                    If aHT.Item("fromemail") <> "" Then AdminEmail = aHT.Item("fromemail")
                    If aHT.Item("fromname") <> "" Then AdminName = aHT.Item("fromname")
                    UtilProc.WriteLog("Att:OnStart:Mailserver - " & aHT.Item("server") & ":" & aHT.Item("port") & "/" & aHT.Item("userid"), ProcessFilePath)
                    UtilProc.WriteLog("Att:OnStart:Default Sender Email / Name - " & AdminEmail & "/" & AdminName, ProcessFilePath)
                Else
                    aHT.Item("server") = ""
                    UtilProc.WriteLog("Att:Onstart:Mailserver row not found", ProcessFilePath)
                End If
                MailServerHT = aHT

                ' Start ScanFolder Thread
                RunScanFolder()

                ' Start Timer to send pending notices
                aSendMailDB = New SendMailDB
                ' Uses the same disabled-then-Change start as the queue timer, and starts even
                ' when RunScanFolder returned early.
                NoticeTimer = New Threading.Timer(AddressOf NoticeTimer_Tick, Nothing, -1, NoticeTimerDur)
                NoticeTimer.Change(0, NoticeTimerDur)

            End If

        Catch ex As Exception
            ' The exception is logged and not rethrown, so the Service Control Manager sees
            ' OnStart complete rather than fail.
            UtilSvc.LogExFile("Att:OnStart", ex)
        End Try

    End Sub

    'When a stop command is issued to the service by the Service Control Manager (SCM), 
    ' the OnStop method executes. Put break and stop code in this method. 
    ' Be sure to reverse the actions that you performed in the OnStart method.
    Protected Overrides Sub OnStop()
        Try
            ' Only writes a log entry when the service is asked to stop.
            UtilProc.WriteLog("Att:OnStop:Service stopped", ProcessFilePath)

        Catch ex As Exception
            UtilSvc.LogExFile("Att:OnStop", ex)
        End Try

    End Sub

    ' Timer
    Private Sub QueueTimer_Tick(ByVal state As Object)
        ' Pausing first stops another tick from starting while BatchProc runs longer than the
        ' period; if BatchProc throws, the restart line is not reached and the timer stays paused.
        QueueTimer.Change(-1, -1) ' pause
        aQueueMgr.BatchProc()
        ' Re-arming after the batch makes the next run start 30000 ms after this one ends, not on
        ' a fixed schedule.
        QueueTimer.Change(QueueTimerDur, QueueTimerDur) ' restart
    End Sub

    Private Sub NoticeTimer_Tick(ByVal state As Object)
        ' Same pause-run-restart cycle as the queue timer; an exception from BatchProcEmail leaves
        ' the notice timer paused.
        NoticeTimer.Change(-1, -1) ' pause
        aSendMailDB.BatchProcEmail()
        NoticeTimer.Change(NoticeTimerDur, NoticeTimerDur) ' restart
    End Sub

End Class
