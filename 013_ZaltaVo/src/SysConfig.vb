Option Strict On
Option Explicit On 
Imports System

''' <summary>
''' Holds one record of the fl_sys_config table, as read by SysConfigMgr.GetSysConfig and written
''' back by UpdateSysConfig; it does no validation or I/O of its own.
''' </summary>
<CLSCompliant(True)> _
Public Class SysConfig
    ''' <summary>
    ''' Read from the oid column but never written back by SysConfigMgr.PopulateRow, so changing it
    ''' has no effect on save.
    ''' </summary>
    Private aOid As Long
    Private aDebug As Boolean
    ''' <summary>
    ''' The timing fields start at 0 and keep that value when the config table has no row, because
    ''' GetSysConfig then returns a fresh object.
    ''' </summary>
    Private aProcMsgTiming As Integer
    Private aMaintTiming As Integer
    Private aPop3Timing As Integer
    ''' <summary>
    ''' Unlike the other fields this string starts as Nothing; SysConfigMgr passes it through
    ''' UtilCommon.FixNull in both directions.
    ''' </summary>
    Private aDefaultEmail As String
    Private aUsePOP3 As Boolean
    Private aUseIntSMTP As Boolean
    ''' <summary>
    ''' Ports are stored as given with no range check; 0 is what an unfilled object holds.
    ''' </summary>
    Private aSmtpPort As Integer
    Private aNeedAuth As Boolean
    Private aPop3Port As Integer
    ''' <summary>
    ''' Like the other Boolean flags, this is False when no config row exists.
    ''' </summary>
    Private aSmtpRemDupSender As Boolean

    ''' <summary>
    ''' Every property is a plain pass-through to its field with no checks or side effects.
    ''' </summary>
    Public Property Oid() As Long
        Get
            Return aOid
        End Get
        Set(ByVal Value As Long)
            aOid = Value
        End Set
    End Property

    Public Property Debug() As Boolean
        Get
            Return aDebug
        End Get
        Set(ByVal Value As Boolean)
            aDebug = Value
        End Set
    End Property

    Public Property ProcMsgTiming() As Integer
        Get
            Return aProcMsgTiming
        End Get
        Set(ByVal Value As Integer)
            aProcMsgTiming = Value
        End Set
    End Property

    Public Property MaintTiming() As Integer
        Get
            Return aMaintTiming
        End Get
        Set(ByVal Value As Integer)
            aMaintTiming = Value
        End Set
    End Property

    Public Property Pop3Timing() As Integer
        Get
            Return aPop3Timing
        End Get
        Set(ByVal Value As Integer)
            aPop3Timing = Value
        End Set
    End Property

    Public Property DefaultEmail() As String
        Get
            Return aDefaultEmail
        End Get
        Set(ByVal Value As String)
            aDefaultEmail = Value
        End Set
    End Property

    Public Property UsePOP3() As Boolean
        Get
            Return aUsePOP3
        End Get
        Set(ByVal Value As Boolean)
            aUsePOP3 = Value
        End Set
    End Property

    Public Property UseIntSMTP() As Boolean
        Get
            Return aUseIntSMTP
        End Get
        Set(ByVal Value As Boolean)
            aUseIntSMTP = Value
        End Set
    End Property

    Public Property SmtpPort() As Integer
        Get
            Return aSmtpPort
        End Get
        Set(ByVal Value As Integer)
            aSmtpPort = Value
        End Set
    End Property

    Public Property NeedAuth() As Boolean
        Get
            Return aNeedAuth
        End Get
        Set(ByVal Value As Boolean)
            aNeedAuth = Value
        End Set
    End Property

    Public Property Pop3Port() As Integer
        Get
            Return aPop3Port
        End Get
        Set(ByVal Value As Integer)
            aPop3Port = Value
        End Set
    End Property

    Public Property SmtpRemDupSender() As Boolean
        Get
            Return aSmtpRemDupSender
        End Get
        Set(ByVal Value As Boolean)
            aSmtpRemDupSender = Value
        End Set
    End Property

End Class
