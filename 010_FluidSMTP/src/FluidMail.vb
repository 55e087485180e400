Imports System.Collections.Generic
Imports System.ServiceProcess
Imports System.IO
Imports System.Text
Imports System.Net.Sockets

Imports LumiSoft.Net.SMTP
Imports LumiSoft.Net.SMTP.Server
Imports LumiSoft.Net.POP3
Imports LumiSoft.Net.POP3.Server
Imports FluidService
Imports ZaltaVo
Imports LogLib

Imports LumiSoft.Net

''' <summary>
''' Runs as a Windows service that hosts a LumiSoft SMTP server and a LumiSoft POP3 server side by
''' side, both configured from SysConfig when the service starts. Each incoming SMTP message is read
''' from the session's memory stream into a CDO message and handed to LogMgr.DumpDB, which writes
''' one pending row per accepted recipient. POP3 clients are authenticated through UserMgr. Their
''' list, retrieve and delete requests are answered by POPMgr, with the message Oid used as the POP3
''' message ID. Most other events are only logged, and the address, sender, recipient and size
''' checks all set their result to accepted.
''' </summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class FluidMail
    Inherits System.ServiceProcess.ServiceBase

#Region " Component Designer generated code "

    Public Sub New()
        MyBase.New()

        ' This call is required by the Component Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call

    End Sub

    'FluidMail overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure the base class is disposed even if disposing the component
        ' container throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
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

        ' Only this one service is registered in the process. Run blocks and hands control to the
        ' service control manager, which then calls OnStart and OnStop.
        ServicesToRun = New System.ServiceProcess.ServiceBase() {New FluidMail()}

        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Component Designer
    ' It can be modified using the Component Designer. 
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'FluidMail
        '
        Me.ServiceName = "FluidMail"

    End Sub

#End Region

    ''' <summary>
    ''' Both servers are created in OnStart, so they stay Nothing until the service has started, and
    ''' OnStop relies on them being set.
    ''' </summary>
    Private smtp_Server As SMTP_Server
    Private pop3_Server As POP3_Server
    'Declare Engine objects
    Private aLogMgr As LogMgr = New LogMgr()
    ''' <summary>
    ''' A single POPMgr instance serves every POP3 session for the life of the service.
    ''' </summary>
    Private aPOPMgr As POPMgr = New POPMgr()
    Private fileCtr As Integer = 0
    Private isAuth As Boolean = False
    ''' <summary>
    ''' Held on the service instance rather than per session: pop3_Server_AuthenticateUser sets or
    ''' clears it, and pop3_Server1_SessionEnd clears it.
    ''' </summary>
    Private HasPOP3Auth As Boolean = False
    Private aSysConfigMgr As SysConfigMgr = New SysConfigMgr()
    ''' <summary>
    ''' Loaded once in OnStart. smtp_NewMailEvent reads NeedAuth from it and passes it on to DumpDB.
    ''' </summary>
    Private aSysConfig As SysConfig

    ''' <summary>
    ''' Builds both servers, applies their limits and attaches every event handler, and only then
    ''' enables each server according to UseIntSMTP and UsePOP3, so the handlers are in place before
    ''' either server is enabled.
    ''' </summary>
    Protected Overrides Sub OnStart(ByVal args() As String)
        smtp_Server = New SMTP_Server()
        pop3_Server = New POP3_Server()

        'Get Debug mode
        aSysConfig = aSysConfigMgr.GetSysConfig()
        ' The configuration has to be read first because the debug mode, both ports and both
        ' Enabled flags come from it. SetDebugMode also gives ProcessMgr the same logger, which
        ' DumpDB later relies on.
        aLogMgr.SetDebugMode(aSysConfig.Debug)

        'Setup SMTPserver
        smtp_Server.Port = aSysConfig.SmtpPort 'SmtpPort

        'The maximum time session can be inactive, 0 means unlimited.
        smtp_Server.SessionIdleTimeOut = 9000000

        'The maximum time in milliseconds server must receive next command, 
        '0 means unlimited.
        smtp_Server.CommandIdleTimeOut = 60000

        'Gets or sets if SMTP commands are logged.
        smtp_Server.LogCommands = False

        'Maximum bad commands, triggers close of connection.
        smtp_Server.MaxBadCommands = 8

        'Maximum allowed message size in bytes, 0 means unlimited.
        smtp_Server.MaxMessageSize = 1000000

        'The maximum number of recipients allowed for a message.
        smtp_Server.MaxRecipients = 200

        pop3_Server.Port = aSysConfig.Pop3Port 'Pop3Port
        ' 60000 ms gives a client 60 seconds to send its next command, the same as the SMTP
        ' setting.
        pop3_Server.CommandIdleTimeOut = 60000

        pop3_Server.LogCommands = False

        'Maximum bad commands, triggers close of connection. 
        pop3_Server.MaxBadCommands = 8

        'The maximum time session can be inactive, 0 means unlimited. 
        pop3_Server.SessionIdleTimeOut = 9000000

        ' SessionResetted and GetTopLines are attached to handlers with empty bodies, so those
        ' events do nothing here.
        AddHandler pop3_Server.SessionResetted, AddressOf pop3_Server1_SessionResetted

        AddHandler pop3_Server.GetTopLines, AddressOf Me.pop3_Server_GetTopLines

        AddHandler pop3_Server.GetMessage, AddressOf Me.pop3_Server_GetMessage

        AddHandler pop3_Server.DeleteMessage, AddressOf Me.pop3_Server_DeleteMessage

        AddHandler pop3_Server.SessionEnd, AddressOf Me.pop3_Server1_SessionEnd

        AddHandler pop3_Server.AuthUser, AddressOf Me.pop3_Server_AuthenticateUser

        AddHandler pop3_Server.GetMessgesList, AddressOf Me.pop3_Server_GetMessgesList

        AddHandler pop3_Server.SessionLog, AddressOf Me.pop3_Server_SessionLog

        AddHandler pop3_Server.ValidateIPAddress, AddressOf pop3_Server_ValidateIPAddress

        'SMTP Events
        AddHandler smtp_Server.SessionLog, AddressOf smtp_SessionLog

        AddHandler smtp_Server.ValidateMailFrom, AddressOf Me.smtp_ValidateSender

        AddHandler smtp_Server.SysError, AddressOf Me.smtp_SysError

        AddHandler smtp_Server.StoreMessage, AddressOf Me.smtp_NewMailEvent

        AddHandler smtp_Server.ValidateMailTo, AddressOf Me.smtp_ValidateRecipient

        AddHandler smtp_Server.ValidateMailboxSize, AddressOf Me.smtp_ValidateMailBoxSize

        AddHandler smtp_Server.ValidateIPAddress, AddressOf Me.smtp_ValidateIPAddress

        AddHandler smtp_Server.AuthUser, AddressOf Me.server_AuthenticateUser

        ' Each Enabled flag simply mirrors its Boolean setting, and a disabled server still keeps
        ' its handlers attached.
        Dim itemp As Boolean = aSysConfig.UseIntSMTP
        If itemp = True Then
            smtp_Server.Enabled = True
        Else
            smtp_Server.Enabled = False
        End If

        itemp = aSysConfig.UsePOP3

        If itemp = True Then
            pop3_Server.Enabled = True
        Else
            pop3_Server.Enabled = False
        End If


    End Sub

    ''' <summary>
    ''' Disables each server before disposing it. This assumes OnStart has run, because both fields
    ''' are only assigned there.
    ''' </summary>
    Protected Overrides Sub OnStop()
        smtp_Server.Enabled = False
        smtp_Server.Dispose()
        pop3_Server.Enabled = False
        pop3_Server.Dispose()
    End Sub

    ''' <summary>
    ''' Logs the connecting address and sets Validated to True. pop3_Server_ValidateIPAddress does
    ''' the same for POP3.
    ''' </summary>
    Protected Sub smtp_ValidateIPAddress(ByVal sender As Object, ByVal e As LumiSoft.Net.ValidateIP_EventArgs)
        aLogMgr.aLogger.Info("smtp_ValidateIPAddress:ConnectedIP:" & e.ConnectedIP, FluidMailConstants.INFO, LOGNAME)
        e.Validated = True


    End Sub

    ''' <summary>
    ''' Only logs the announced size. The only size limit set in this class is MaxMessageSize in
    ''' OnStart, 1000000 bytes.
    ''' </summary>
    Protected Sub smtp_ValidateMailBoxSize(ByVal sender As Object, _
        ByVal e As LumiSoft.Net.SMTP.Server.ValidateMailboxSize_EventArgs)
        aLogMgr.aLogger.Info("smtp_ValidateMailBoxSize:MessageSize:" & e.MessageSize, FluidMailConstants.INFO, LOGNAME)
        e.IsValid = True
    End Sub

    Protected Sub smtp_ValidateRecipient(ByVal sender As Object, _
            ByVal e As LumiSoft.Net.SMTP.Server.ValidateRecipient_EventArgs)
        aLogMgr.aLogger.Info("Mail To:" & e.MailTo, INFO, LOGNAME)
        e.Validated = True
    End Sub

    ''' <summary>
    ''' Library errors are logged at the INFO level, not ERR, and nothing else is done with them.
    ''' </summary>
    Protected Sub smtp_SysError(ByVal sender As Object, ByVal e As LumiSoft.Net.Error_EventArgs)
        aLogMgr.aLogger.Info("SysError:" & e.Exception.ToString, FluidMailConstants.INFO, FluidMailConstants.LOGNAME)
    End Sub

    Protected Sub smtp_ValidateSender(ByVal sender As Object, _
            ByVal e As LumiSoft.Net.SMTP.Server.ValidateSender_EventArgs)
        aLogMgr.aLogger.Info("Mail From:" & e.MailFrom, FluidMailConstants.INFO, LOGNAME)
        e.Validated = True
    End Sub

    Protected Sub smtp_SessionLog(ByVal sender As Object, ByVal e As LumiSoft.Net.Log_EventArgs)
        aLogMgr.aLogger.Info("Seesion Log Text:" & e.LogText, FluidMailConstants.INFO, LOGNAME)
    End Sub

    ''' <summary>
    ''' Creates a new UserMgr for each attempt: any user returned for the name and password data
    ''' validates the login, and Nothing rejects it. Whether an unauthenticated sender may deliver
    ''' mail is decided later in smtp_NewMailEvent through NeedAuth.
    ''' </summary>
    Protected Sub server_AuthenticateUser(ByVal sender As Object, _
        ByVal e As LumiSoft.Net.SMTP.Server.AuthUser_EventArgs)

        aLogMgr.aLogger.Info("e.UserName:" & e.UserName, FluidMailConstants.INFO, LOGNAME)

        Dim aUserMgr As New UserMgr()
        Dim aUser As User = aUserMgr.GetUser(e.UserName, e.PasswData)

        If aUser Is Nothing = False Then
            e.Validated = True
        Else
            e.Validated = False
        End If


    End Sub

    ''' <summary>
    ''' Runs once per received message. When NeedAuth is on and the session never authenticated, the
    ''' thrown exception is logged as ERR by the Catch below and rethrown to the server, so DumpDB
    ''' is never reached. Otherwise the raw message text is written into the CDO message's stream,
    ''' so CDO can expose its headers and body to DumpDB.
    ''' </summary>
    Protected Sub smtp_NewMailEvent(ByVal sender As Object, ByVal e As LumiSoft.Net.SMTP.Server.NewMail_EventArgs)
        Try
            If aSysConfig.NeedAuth = True And e.Session.Authenticated = False Then
                Throw New Exception("Authentication Fail")
            End If

            Dim message As New CDO.Message()
            Dim oStream As ADODB.Stream = message.GetStream()
            ' Text mode is needed because WriteText receives the whole message as one string from
            ' GetString.
            oStream.Type = ADODB.StreamTypeEnum.adTypeText
            oStream.WriteText(GetString(e.MessageStream))
            oStream.Flush()
            oStream.Close()

            'Need to dump this into the mail drop
            aLogMgr.DumpDB(message, aSysConfig)
        Catch exp As Exception
            ' DumpDB catches and logs its own database errors, so this Catch sees the
            ' authentication failure and any CDO or stream errors.
            aLogMgr.aLogger.Info("smtp_NewMailEvent:Exception:" & exp.Message.ToString(), FluidMailConstants.ERR, FluidMailConstants.LOGNAME)
            ' Throw without an argument passes the same exception, with its original stack trace,
            ' back to the SMTP server.
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Rewinds to position 0 so ReadToEnd reads from the start wherever the caller left the
    ''' position. Disposing the reader also closes memStream, so the stream cannot be read again
    ''' afterwards.
    ''' </summary>
    Function GetString(ByVal memStream As MemoryStream) As String
        memStream.Position = 0
        Using sReader As StreamReader = New StreamReader(memStream)
            Return sReader.ReadToEnd()
        End Using
    End Function

    Protected Sub pop3_Server1_SessionResetted(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Protected Sub pop3_Server_GetTopLines(ByVal sender As Object, ByVal e As LumiSoft.Net.POP3.Server.GetTopLines_Eventargs)

    End Sub

    ''' <summary>
    ''' The ID is the Oid text that pop3_Server_GetMessgesList supplied, so CInt turns it back into
    ''' the number POPMgr uses, and a non-numeric ID throws. ASCII encoding replaces any non-ASCII
    ''' character with '?'. When POPMgr returns an empty string, MessageData is left unset.
    ''' </summary>
    Protected Sub pop3_Server_GetMessage(ByVal sender As Object, ByVal e As LumiSoft.Net.POP3.Server.GetMessage_EventArgs)
        Dim msgdata As String = ""
        Dim encodedmsgdata As New System.Text.ASCIIEncoding()
        aLogMgr.aLogger.Info("POP3 GetMessage:" & e.MessageID, FluidMailConstants.INFO, FluidMailConstants.LOGNAME)
        msgdata = aPOPMgr.GetMessage(CInt(e.MessageID))
        If Not msgdata = "" Then
            e.MessageData = encodedmsgdata.GetBytes(msgdata)
        End If
    End Sub

    ''' <summary>
    ''' Deletes through POPMgr right away, using the same Oid-based ID as GetMessage.
    ''' </summary>
    Protected Sub pop3_Server_DeleteMessage(ByVal sender As Object, ByVal e As LumiSoft.Net.POP3.Server.DeleteMessage_EventArgs)
        aLogMgr.aLogger.Info("pop3_Server_DeleteMessage:e.MessageID:" & e.MessageID, FluidMailConstants.INFO, FluidMailConstants.LOGNAME)
        aPOPMgr.DeleteMessage(CInt(e.MessageID))
    End Sub

    Protected Sub pop3_Server1_SessionEnd(ByVal sender As Object, ByVal e As System.EventArgs)
        aLogMgr.aLogger.Info("pop3_Server1_SessionEnd:e.ToString:" & e.ToString(), FluidMailConstants.INFO, FluidMailConstants.LOGNAME)
        HasPOP3Auth = False
    End Sub

    ''' <summary>
    ''' Performs the same UserMgr check as SMTP authentication and also records the outcome in
    ''' HasPOP3Auth.
    ''' </summary>
    Protected Sub pop3_Server_AuthenticateUser(ByVal sender As Object, ByVal e As LumiSoft.Net.POP3.Server.AuthUser_EventArgs)
        aLogMgr.aLogger.Info("pop3_Server_AuthenticateUser:e.UserName:" & e.UserName, FluidMailConstants.INFO, FluidMailConstants.LOGNAME)
        Dim aUserMgr As New UserMgr()
        Dim aUser As User = aUserMgr.GetUser(e.UserName, e.PasswData)
        If aUser Is Nothing = False Then
            e.Validated = True
            HasPOP3Auth = True
        Else
            e.Validated = False
            HasPOP3Auth = False
        End If

    End Sub

    ''' <summary>
    ''' Each POPMessage becomes one listed message, with its Oid as text for the ID and its Size as
    ''' an Integer. These IDs are what GetMessage and DeleteMessage later receive; for example, Oid
    ''' 42 with Size 1532 is listed as ID "42" with size 1532.
    ''' </summary>
    Protected Sub pop3_Server_GetMessgesList(ByVal sender As Object, ByVal e As LumiSoft.Net.POP3.Server.GetMessagesInfo_EventArgs)
        aLogMgr.aLogger.Info("POP3 GetMessageList:UserName:" & e.UserName, FluidMailConstants.INFO, FluidMailConstants.LOGNAME)
        Dim emailCollection As Collection
        emailCollection = aPOPMgr.GetMessageList(e.UserName)
        aLogMgr.aLogger.Info("POP3 GetMessageList:emailCollection.count" & emailCollection.Count, FluidMailConstants.INFO, FluidMailConstants.LOGNAME)

        For Each aPOPMessage As POPMessage In emailCollection
            e.Messages.AddMessage(CStr(aPOPMessage.Oid), CInt(aPOPMessage.Size))
        Next

    End Sub

    Protected Sub pop3_Server_SessionLog(ByVal sender As Object, ByVal e As LumiSoft.Net.Log_EventArgs)
        aLogMgr.aLogger.Info("pop3_Server_SessionLog:e.LogText" & e.LogText, FluidMailConstants.INFO, FluidMailConstants.LOGNAME)
    End Sub

    Protected Sub pop3_Server_ValidateIPAddress(ByVal sender As Object, ByVal e As LumiSoft.Net.ValidateIP_EventArgs)
        aLogMgr.aLogger.Info("pop3_Server_ValidateIPAddress:e.ConnectedIP:" & e.ConnectedIP, FluidMailConstants.INFO, FluidMailConstants.LOGNAME)
        e.Validated = True
    End Sub

End Class
