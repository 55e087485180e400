Option Explicit On


Imports LogLib
Imports FlShared

''' <summary>
''' Module-wide logging helpers, lookup tables and log file paths shared by the service, its timers
''' and its managers.
''' </summary>
Module FluidMailConstants
    ''' <summary>
    ''' A single logger shared by the whole process; SetDebugMode sets its mode and folder.
    ''' </summary>
    Public aLogger As New LogLib.Logger
    Public Const INFO = "INFO"
    Public Const ERR = "ERR"
    Public Const LOGNAME = "fl_smtp_debug.log"
    Public Const AppTitle As String = "ElleVia"

    ''' <summary>
    ''' These tables are filled elsewhere. HouseKeep reads SentHT and RcvHT, so they must be loaded
    ''' before the first housekeeping tick.
    ''' </summary>
    Public SentHT As Hashtable
    Public RcvHT As Hashtable
    Public AllLineReceiveHT As Hashtable
    Public AllLineSendHT As Hashtable

    Public RoutingLineHT As Hashtable
    Public RoutingRemoteIDHT As Hashtable
    Public RoutingAllHT As Hashtable
    Public RoutingNotHT As Hashtable
    Public SendLineHT As Hashtable
    Public MailServerHT As Hashtable

    Public TemplateHT As Hashtable
    Public TemplateReceiveDT As DataTable
    Public TemplateSendSuccessDT As DataTable
    Public templateSendFailureDT As DataTable

    Public ConversionHT As Hashtable
    Public CVContentHT As Hashtable

    Public CVAssignedDT As DataTable
    Public CVDefaultFileName As String = ""
    Public HtmlConvert As Integer = 0

    Public DialHT As Hashtable
    Public NoticeReceived As Integer = 0
    Public NoticeSentSuccess As Integer = 0
    Public NoticeSentFailure As Integer = 0

    Public AdminEmail As Object = "admin@faxserver.example"
    Public AdminName As Object = "ElleVia Admin"
    Public fx As DataTech.FaxManNet.FaxMan

    Public CurTimeStamp As String = ""
    Public CurTimeStampCount As Long = 0

    Public SendMailTotalTries As Integer = 4
    Public SendMailRetryInterval As Integer = 300

    ''' <summary>
    ''' These paths are computed once, when the module is first used, from GetLogPath.
    ''' </summary>
    Public InitFilePath As String = UtilElleVia.GetLogPath() & "fl_init.txt"
    Public SMTPInFilePath As String = UtilElleVia.GetLogPath() & "fl_smtp_in.txt"
    Public FaxInFailFilePath As String = UtilElleVia.GetLogPath() & "fl_fax_in_err.txt"
    Public ProcFaxInFilePath As String = UtilElleVia.GetLogPath() & "fl_proc_fax_in.txt"
    Public ProcFaxOutFilePath As String = UtilElleVia.GetLogPath() & "fl_proc_fax_out.txt"
    Public PreFaxOutFilePath As String = UtilElleVia.GetLogPath() & "fl_pre_fax_out.txt"
    Public PrintHTMLFilePath As String = UtilElleVia.GetLogPath() & "fl_printhtml.txt"

    ''' <summary>
    ''' OnStart calls this with the Debug column of the config row; the logger then writes under the
    ''' application path plus "log\".
    ''' </summary>
    Public Sub SetDebugMode(ByVal debugmode As Boolean)
        aLogger.DebugMode = debugmode
        aLogger.LogPath = UtilElleVia.GetAppPath() & "log\"
    End Sub

    ''' <summary>
    ''' ErrLog and DebugLog write to the same LOGNAME file and differ only in the ERR or INFO tag.
    ''' </summary>
    Public Sub ErrLog(ByVal EvtLogMsg As String)
        aLogger.Info(EvtLogMsg, ERR, LOGNAME)
    End Sub

    Public Sub DebugLog(ByVal EvtLogMsg As String)
        aLogger.Info(EvtLogMsg, INFO, LOGNAME)
    End Sub

    Public Sub WriteEventLog(ByVal EvtLogMsg As String)
        aLogger.WriteEventLog(EvtLogMsg, EventLogEntryType.Information)
    End Sub

End Module
