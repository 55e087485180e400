Option Explicit On

Imports System.ServiceProcess
Imports System.IO
Imports LumiSoft.Net
Imports LumiSoft.Net.SMTP.Server
Imports System.Windows.Forms
Imports FlShared
Imports QuaroRel

''' <summary>
''' Windows service that, once a licence check passes, runs an SMTP listener for incoming mail and
''' two self-rearming timers: one drives fax and mail batch work, the other does periodic cleanup.
''' </summary>
Public Class FluidMail
    Inherits System.ServiceProcess.ServiceBase
#Region " Component Designer generated code "

    Public Sub New()
        MyBase.New()

        ' This call is required by the Component Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call

    End Sub

    'UserService overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally makes sure the base class releases its own resources even when disposing the
        ' designer container throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ' The main entry point for the process
    <System.Diagnostics.DebuggerNonUserCode()> _
    <MTAThread()> _
    Shared Sub Main()
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase

        ' More than one NT Service may run within the same process. To add
        ' another service to this process, change the following line to
        ' create a second service object. For example,
        '
        '   ServicesToRun = New System.ServiceProcess.ServiceBase () {New Service1, New MySecondUserService}
        '
        ServicesToRun = New System.ServiceProcess.ServiceBase() {New FluidMail}

        ' ServiceBase.Run blocks and hands the process to the Service Control Manager, which then
        ' calls OnStart and OnStop on each service in the array.
        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

    ' Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Component Designer
    ' It can be modified using the Component Designer.  Do not modify it
    ' using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.FaxMan1 = New DataTech.FaxManNet.FaxMan()
        '
        'FluidMail
        '
        Me.ServiceName = "ElleVia"

    End Sub

#End Region

    Friend WithEvents FaxMan1 As DataTech.FaxManNet.FaxMan

    ''' <summary>
    ''' Created on every start, but only set up, given handlers and enabled when the licence allows
    ''' it and UseIntSMTP is set; OnStop disables and disposes it.
    ''' </summary>
    Private smtp_Server As SMTP_Server
    Private isAuth As Boolean = False
    Private HasAuth As Boolean = False

    Private ProcessTimer As System.Threading.Timer
    ''' <summary>
    ''' System.Threading.Timer takes milliseconds, so 30000 is a 30-second gap between processing
    ''' batches.
    ''' </summary>
    Private ProcessTimerDur As Integer = 30000
    Private HouseKeepTimer As System.Threading.Timer
    ''' <summary>
    ''' 600000 ms is a 10-minute gap between housekeeping runs.
    ''' </summary>
    Private HouseKeepTimerDur As Integer = 600000

    Private aConfigDB As New ConfigDB
    ''' <summary>
    ''' Kept as a field because smtp_NewMailEvent reads NeedAuth from it for every message. It is
    ''' assigned only in OnStart, so config changes made after start are not seen until the service
    ''' restarts.
    ''' </summary>
    Private aRow As DataRow
    Private aFaxMgr As FaxMgr
    Private aProcessMgr As ProcessMgr
    ''' <summary>
    ''' Used only by ProcessTimer_Tick for email batches; the new-mail handler makes its own
    ''' instance for each message.
    ''' </summary>
    Private aReceiveMailDB As ReceiveMailDB

    Public Sub TestBrowser()
        Dim wb As New WebBrowser
        wb.Navigate("c:\coverpage.htm")
        wb.Print()
    End Sub

    ''' <summary>
    ''' Startup runs in a fixed order: create folders, read the system config row, apply debug mode,
    ''' check the licence, set up SMTP, upgrade the schema, create the managers and finally start
    ''' the timers. A missing config row, missing licence info or a licence that does not allow
    ''' proceeding leaves the service running but idle.
    ''' </summary>
    Protected Overrides Sub OnStart(ByVal args As String())
        Dim StrProc As String = "FluidMail:OnStart: "
        Try
            ' Runs first so the log and working folders exist before anything is logged or
            ' processed.
            CheckFolders()

            smtp_Server = New SMTP_Server


            aRow = aConfigDB.GetFirstRow("fl_sys_config")
            If Not (aRow Is Nothing) Then
                ' Applied before the first DebugLog call, so every later log line uses the
                ' configured mode and the log path that SetDebugMode sets.
                SetDebugMode(CType(aRow.Item("Debug"), Boolean))
                DebugLog(StrProc & "Debug - " & aRow.Item("Debug"))

                Dim htLic As Hashtable = aConfigDB.GetLicenseInfo
                If Not (htLic Is Nothing) Then
                    DebugLog(StrProc & "Lic - " & htLic.Item("licstatustext"))
                    DebugLog(StrProc & "Lic canproceed - " & htLic.Item("canproceed").ToString)
                    ' Licence gate. When canproceed is False nothing below runs: the SMTP server
                    ' is never enabled, no timers start and fx stays Nothing.
                    If CType(htLic.Item("canproceed"), Boolean) = True Then
                        If CType(aRow.Item("UseIntSMTP"), Boolean) = True Then
                            smtp_Server.Port = CType(aRow.Item("SmtpPort"), Integer)
                            ' 600 * 15000 gives 9,000,000 for the session idle timeout, next to
                            ' 60000 for the command idle timeout.
                            smtp_Server.SessionIdleTimeOut = 600 * 15000
                            smtp_Server.CommandIdleTimeOut = 60000
                            smtp_Server.LogCommands = False
                            smtp_Server.MaxBadCommands = 8
                            ' 20971520 is 20 * 1024 * 1024, a 20 MB message size cap.
                            smtp_Server.MaxMessageSize = 20971520
                            smtp_Server.MaxRecipients = 200

                            'Event 
                            AddHandler smtp_Server.SessionLog, AddressOf smtp_SessionLog
                            AddHandler smtp_Server.ValidateMailFrom, AddressOf smtp_ValidateSender
                            AddHandler smtp_Server.SysError, AddressOf smtp_SysError
                            AddHandler smtp_Server.StoreMessage, AddressOf smtp_NewMailEvent
                            AddHandler smtp_Server.ValidateMailTo, AddressOf smtp_ValidateRecipient
                            AddHandler smtp_Server.ValidateMailboxSize, AddressOf smtp_ValidateMailBoxSize
                            AddHandler smtp_Server.ValidateIPAddress, AddressOf smtp_ValidateIPAddress
                            AddHandler smtp_Server.AuthUser, AddressOf server_AuthenticateUser

                            smtp_Server.Enabled = True
                            DebugLog(StrProc & "SMTP server listening at port - " & aRow.Item("SmtpPort"))
                        Else
                            smtp_Server.Enabled = False
                            DebugLog(StrProc & "STMP server not listening")
                        End If

                        ' The schema upgrade runs before the managers and timers are created, so
                        ' batch jobs see the added tables and columns.
                        RunChkNewCols()

                        fx = New DataTech.FaxManNet.FaxMan

                        aFaxMgr = New FaxMgr
                        aProcessMgr = New ProcessMgr
                        aReceiveMailDB = New ReceiveMailDB

                        ' The timer is built with an Infinite due time and only started by the
                        ' Change call once the field is assigned. ProcessTimer_Tick calls
                        ' ProcessTimer.Change, so a tick before the assignment would find the
                        ' field still Nothing. After the Change, the first tick fires at once.
                        ProcessTimer = New System.Threading.Timer(New System.Threading.TimerCallback(AddressOf ProcessTimer_Tick), Nothing, System.Threading.Timeout.Infinite, ProcessTimerDur)
                        ProcessTimer.Change(0, ProcessTimerDur)
                        ' The first housekeeping run comes 10000 ms (10 seconds) after start, then
                        ' every 10 minutes.
                        HouseKeepTimer = New System.Threading.Timer(New System.Threading.TimerCallback(AddressOf HouseKeepTimer_Tick), Nothing, 10000, HouseKeepTimerDur)

                        aConfigDB.UpdateFaxStatusHander(False)
                    End If
                Else
                    DebugLog(StrProc & "Lic not found")
                End If
            Else
                ErrLog(StrProc & "SysConfig row not found")
            End If

        Catch ex As Exception
            ' The exception is logged and not rethrown, so the service manager still sees the
            ' start succeed.
            ErrLog(StrProc & ex.Message)
        End Try
    End Sub

    Protected Overrides Sub OnStop()
        If Not (smtp_Server Is Nothing) Then
            smtp_Server.Enabled = False
            smtp_Server.Dispose()
        End If

        ' fx is created only after the licence check passes, so the fax server is shut down only
        ' when it was actually started.
        If Not (fx Is Nothing) Then
            fx.ShutdownServer()
        End If
    End Sub

    Protected Sub smtp_ValidateIPAddress(ByVal sender As Object, ByVal e As ValidateIP_EventArgs)
        e.Validated = True
    End Sub

    Protected Sub smtp_ValidateMailBoxSize(ByVal sender As Object, ByVal e As SMTP.Server.ValidateMailboxSize_EventArgs)
        e.IsValid = True
    End Sub

    Protected Sub smtp_ValidateRecipient(ByVal sender As Object, ByVal e As SMTP.Server.ValidateRecipient_EventArgs)
        e.Validated = True
    End Sub

    Protected Sub smtp_SysError(ByVal sender As Object, ByVal e As Error_EventArgs)
        DebugLog("FluidMail:smtp_SysError: SysError - " & e.Exception.ToString)
    End Sub

    Protected Sub smtp_ValidateSender(ByVal sender As Object, ByVal e As SMTP.Server.ValidateSender_EventArgs)
        e.Validated = True
    End Sub

    Protected Sub smtp_SessionLog(ByVal sender As Object, ByVal e As Log_EventArgs)
        DebugLog("FluidMail:smtp_SessionLog: Session Log Text - " & e.LogText)
    End Sub

    ''' <summary>
    ''' Marks the session as validated only when GetLoginLocalUser returns a match for the user name
    ''' and password data.
    ''' </summary>
    Protected Sub server_AuthenticateUser(ByVal sender As Object, ByVal e As SMTP.Server.AuthUser_EventArgs)
        DebugLog("FluidMail:server_AuthenticateUser: e.UserName - " & e.UserName)
        If aConfigDB.GetLoginLocalUser(e.UserName, e.PasswData) IsNot Nothing Then
            e.Validated = True
            HasAuth = True
        Else
            e.Validated = False
            HasAuth = False
        End If

    End Sub

    ''' <summary>
    ''' Called for each received message. It enforces NeedAuth, logs the sender and recipients to
    ''' the SMTP-in log, then passes the message stream to ReceiveMailDB.StoreMail.
    ''' </summary>
    Protected Sub smtp_NewMailEvent(ByVal sender As Object, ByVal e As SMTP.Server.NewMail_EventArgs)
        Try
            ' A session is rejected only when NeedAuth is set in the config row read at start and
            ' the session has not authenticated.
            If aRow.Item("NeedAuth") And Not e.Session.Authenticated Then
                Throw New Exception("Authentication Fail")
            End If


            ' A fresh instance for each message, separate from the field the process timer uses.
            Dim aReceiveMailDB As New ReceiveMailDB

            ' The envelope is logged before storing, so it is recorded even when StoreMail fails.
            UtilProc.WriteLog("FluidMail , Mail From - " & e.MailFrom & " , Mail To - " + UtilCommon.ConvListToStr(e.MailTo), SMTPInFilePath, "")
            aReceiveMailDB.StoreMail(e.MessageStream)

            HasAuth = False

        Catch ex As Exception
            ErrLog("FluidMail:smtp_NewMailEvent:Exception:" & ex.Message.ToString)
            ' The bare Throw rethrows the original exception with its stack trace, so the caller
            ' raising the event sees the failure after it has been logged.
            Throw
        End Try
    End Sub

    Public Function GetString(ByVal memStream As MemoryStream) As String
        ' Rewinds to 0 because a stream that was just written is positioned at its end. Disposing
        ' the StreamReader also closes memStream, so the caller cannot use the stream afterwards.
        memStream.Position = 0
        Using rdr As New StreamReader(memStream)
            Return rdr.ReadToEnd()
        End Using
    End Function

    ''' <summary>
    ''' Creates every folder the service writes to. OnStart calls it before any logging or
    ''' processing.
    ''' </summary>
    Public Sub CheckFolders()
        UtilProc.CreateFolder(UtilElleVia.GetLogPath())
        UtilProc.CreateFolder(UtilElleVia.GetWorkingPath())
        UtilProc.CreateFolder(UtilElleVia.GetFaxSendPath())
        UtilProc.CreateFolder(UtilElleVia.GetFaxSendTempPath())
        UtilProc.CreateFolder(UtilElleVia.GetFaxSendPendingPath())
        UtilProc.CreateFolder(UtilElleVia.GetFaxReceivePath())
        UtilProc.CreateFolder(UtilElleVia.GetFaxReceivePendingPath())
        UtilProc.CreateFolder(UtilElleVia.GetFileUploadPath())
        UtilProc.CreateFolder(UtilElleVia.GetIntPrintPath())
    End Sub

    Private Sub ProcessTimer_Tick(ByVal state As Object)
        ' Change(-1, -1) stops the timer so a slow batch cannot overlap the next tick. Restarting
        ' with a 30000 due time measures the gap from the end of a batch: a batch that takes 50 s
        ' starts again 80 s after it began.
        ProcessTimer.Change(-1, -1)

        ' Inbound faxes are handled first, then outbound faxes, then the email batch.
        aProcessMgr.BatchProcFaxIn()
        aProcessMgr.BatchProcFaxOut()

        aReceiveMailDB.BatchProcEmail()

        ProcessTimer.Change(ProcessTimerDur, ProcessTimerDur)
    End Sub

    Private Sub HouseKeepTimer_Tick(ByVal state As Object)
        ' Same stop, run, rearm pattern as ProcessTimer_Tick. HouseKeep catches its own
        ' exceptions, so the rearm line is reached.
        HouseKeepTimer.Change(-1, -1)
        HouseKeepMgr.HouseKeep()
        HouseKeepTimer.Change(HouseKeepTimerDur, HouseKeepTimerDur)
    End Sub

    ''' <summary>
    ''' Brings the Access-style schema up to date at startup. Each step adds any listed columns or
    ''' tables that are missing and logs the non-empty result text. ChkNewTable is always called
    ''' before the ChkNewCols for the same table, so the table exists with its oid key before
    ''' columns are added.
    ''' </summary>
    Private Sub RunChkNewCols()
        Const StrProc As String = "FluidMail:RunChkNewCols: "
        Dim aStr As String = ""
        Dim aNewCol As String = ""
        Dim aNewColArray() As String

        ' Each entry has the form name~definition, such as "intlprefix~TEXT(255)" for a text
        ' column called intlprefix.
        Dim ConfigDBFLColArraydialprefix() As String = {"dialprefix~TEXT(255)", _
                                                        "intlremove~TEXT(255)", _
                                                        "intlprefix~TEXT(255)"}
        aNewColArray = ConfigDBFLColArraydialprefix
        aStr = "fl_fmserver"
        aNewCol = aConfigDB.ChkNewCols(aStr, "oid", aNewColArray)
        If aNewCol <> "" Then
            DebugLog(StrProc & "ConfigDB " & aNewCol)
        End If


        Dim aFLColArraytcc() As String = {"contactusertype~TEXT(255)", _
                                         "contactuseroid~INTEGER DEFAULT 0", _
                                         "contactglobal~BIT", _
                                         "isgroup~BIT", _
                                         "fullname~TEXT(255)", _
                                         "email~TEXT(255)"}
        aNewColArray = aFLColArraytcc
        aStr = "fl_contact"
        aNewCol = aConfigDB.ChkNewCols(aStr, "oid", aNewColArray)
        If aNewCol <> "" Then
            DebugLog(StrProc & "ConfigDB " & aNewCol)
        End If

        aStr = "fl_mailserver"
        Dim aFLColArrayfrname() As String = {"fr_name~MEMO"}
        aNewColArray = aFLColArrayfrname
        aNewCol = aConfigDB.ChkNewCols(aStr, "oid", aNewColArray)

        If aNewCol <> "" Then
            DebugLog(StrProc & "ConfigDB " & aNewCol)
        End If

        aStr = "fl_scanfolder"
        Dim aFLColArrayRp() As String = {"noticesuccess~TEXT(1)", "noticefailure~TEXT(1)", _
                                         "noticesuccessemail~TEXT(255)", "noticefailureemail~TEXT(255)", _
                                         "srcdataloc~TEXT(1)", "srcdatasep~TEXT(255)", "destatt~TEXT(255)", _
                                         "destssl~BIT", _
                                         "destretries~INTEGER DEFAULT 0", _
                                         "destretryinterval~INTEGER DEFAULT 0", "destschedule~TEXT(50)", _
                                         "avail~MEMO"}
        aNewColArray = aFLColArrayRp
        aNewCol = aConfigDB.ChkNewCols(aStr, "oid", aNewColArray)
        If aNewCol <> "" Then
            DebugLog(StrProc & "ConfigDB " & aNewCol)
        End If

        aStr = "fl_user"
        Dim aFLColArray As String() = {"firstname~TEXT(255)", "lastname~TEXT(255)", _
                                       "company~TEXT(255)", "department~TEXT(255)", _
                                       "telno~TEXT(255)", "faxno~TEXT(255)", _
                                        "mobileno~TEXT(255)", "comments~TEXT(255)", "custom~MEMO"}
        aNewColArray = aFLColArray
        aNewCol = aConfigDB.ChkNewCols(aStr, "oid", aNewColArray)
        If aNewCol <> "" Then
            DebugLog(StrProc & "ConfigDB " & aNewCol)
        End If

        aNewCol = aConfigDB.ChkNewTable("fl_sendline", "oid", "oid AUTOINCREMENT CONSTRAINT pk PRIMARY KEY")
        If aNewCol <> "" Then
            DebugLog(StrProc & "ConfigDB " & aNewCol)
        End If

        aStr = "fl_sendline"
        Dim aFLColArraySinto() As String = {"line~INTEGER DEFAULT 0", "useroid~INTEGER DEFAULT 0"}
        aNewColArray = aFLColArraySinto
        aNewCol = aConfigDB.ChkNewCols(aStr, "oid", aNewColArray)
        If aNewCol <> "" Then
            DebugLog(StrProc & "ConfigDB " & aNewCol)
        End If

        aStr = "fl_sendmail"
        ' The outbound fax tables fl_outfax and fl_outtemp are upgraded through FaxLogDB, not
        ' ConfigDB.
        Dim aFaxLogDB As New FaxLogDB

        aStr = "fl_outfax"
        Dim aFLColArray2 As String() = {"sendercompany~TEXT(255)", "subject~MEMO", "userdata~MEMO"}
        aNewColArray = aFLColArray2
        aNewCol = aFaxLogDB.ChkNewCols(aStr, "oid", aNewColArray)
        If aNewCol <> "" Then
            DebugLog(StrProc & "FaxLogDB " & aNewCol)
        End If

        aNewCol = aFaxLogDB.ChkNewTable("fl_outtemp", "oid", "oid AUTOINCREMENT CONSTRAINT pk PRIMARY KEY")
        If aNewCol <> "" Then
            DebugLog(StrProc & "FaxLogDB " & aNewCol)
        End If

        aStr = "fl_outtemp"
        Dim aFLColArray3 As String() = {"fmfaxid~INTEGER DEFAULT 0", "logdate~DATETIME", "faxnumber~TEXT(255)", "senderemail~TEXT(255)", "sendername~TEXT(255)", _
                                            "sendercompany~TEXT(255)", "recipientname~TEXT(255)", "recipientcompany~TEXT(255)", "subject~MEMO", "userdata~MEMO"}
        aNewColArray = aFLColArray3
        aNewCol = aFaxLogDB.ChkNewCols(aStr, "oid", aNewColArray)
        If aNewCol <> "" Then
            DebugLog(StrProc & "FaxLogDB " & aNewCol)
        End If

        aNewCol = aConfigDB.ChkNewTable("fl_routingremoteid", "oid", "oid AUTOINCREMENT CONSTRAINT pk PRIMARY KEY")
        If aNewCol <> "" Then
            DebugLog(StrProc & "ConfigDB " & aNewCol)
        End If

        aStr = "fl_routingremoteid"
        Dim aFldColArraySinto As String() = {"remoteid~TEXT(255)", "useroid~INTEGER DEFAULT 0"}
        aNewColArray = aFldColArraySinto
        aNewCol = aConfigDB.ChkNewCols(aStr, "oid", aNewColArray)
        If aNewCol <> "" Then
            DebugLog(StrProc & "ConfigDB " & aNewCol)
        End If

        aNewCol = aConfigDB.ChkNewTable("fl_svctoweb", "oid", "oid AUTOINCREMENT CONSTRAINT pk PRIMARY KEY")
        If aNewCol <> "" Then
            DebugLog(StrProc & "ConfigDB " & aNewCol)
        End If
        'Support for Fax Status Handler
        aStr = "fl_svctoweb"
        Dim aFLColArrayFaxStatusHandler() As String = {"faxstatushandler~BIT"}
        aNewColArray = aFLColArrayFaxStatusHandler
        aNewCol = aConfigDB.ChkNewCols(aStr, "oid", aNewColArray)
        If aNewCol <> "" Then
            DebugLog(StrProc & "ConfigDB " & aNewCol)
        End If

        aNewCol = aConfigDB.ChkNewTable("fl_htmlconvert", "oid", "oid AUTOINCREMENT CONSTRAINT pk PRIMARY KEY")
        If aNewCol <> "" Then
            DebugLog(StrProc & "ConfigDB " & aNewCol)
        End If

        aStr = "fl_htmlconvert"
        Dim aFldColhtmlconvert() As String = {"converttype~INTEGER DEFAULT 0"}
        aNewColArray = aFldColhtmlconvert
        aNewCol = aConfigDB.ChkNewCols(aStr, "oid", aNewColArray)
        If aNewCol <> "" Then
            DebugLog(StrProc & "ConfigDB " & aNewCol)
        End If

        aNewCol = aConfigDB.ChkNewTable("fl_mailtemplate", "oid", "oid AUTOINCREMENT CONSTRAINT pk PRIMARY KEY")
        If aNewCol <> "" Then
            DebugLog(StrProc & "ConfigDB " & aNewCol)
        End If


        aStr = "fl_mailtemplate"
        Dim aFldColmailTemp() As String = {"line~INTEGER DEFAULT 0", "type~INTEGER DEFAULT 0", _
                                           "subject~MEMO", "content~MEMO"}
        aNewColArray = aFldColmailTemp
        aNewCol = aConfigDB.ChkNewCols(aStr, "oid", aNewColArray)
        If aNewCol <> "" Then
            DebugLog(StrProc & "ConfigDB " & aNewCol)
        End If

        aNewCol = aConfigDB.ChkNewTable("fl_coverpage", "oid", "oid AUTOINCREMENT CONSTRAINT pk PRIMARY KEY")
        If aNewCol <> "" Then
            DebugLog(StrProc & "ConfigDB " & aNewCol)
        End If


        aStr = "fl_coverpage"
        Dim aFldColcoverpage() As String = {"filename~TEXT(255)", "isdefault~BIT", "useroid~INTEGER DEFAULT 0"}
        aNewColArray = aFldColcoverpage
        aNewCol = aConfigDB.ChkNewCols(aStr, "oid", aNewColArray)
        If aNewCol <> "" Then
            DebugLog(StrProc & "ConfigDB " & aNewCol)
        End If

        ' Runs last, after all table and column changes have been applied.
        aNewCol = aConfigDB.UpdateProductBuild()
        If aNewCol <> "" Then
            DebugLog(StrProc & "ConfigDB " & aNewCol)
        End If

    End Sub
End Class
