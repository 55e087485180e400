' Carries the receive settings: an auto-reply flag and its text, a routing flag with its target
' oid, and two user collections. ReceiveOptionMgr fills every property from the fl_rcv_option row
' and the fl_user table, and reads them back when saving.
Option Explicit On

Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Data.SqlClient

Public Class ReceiveOption

    Private anOid As Long
    Private anAutoReplySMS As Boolean = False
    Private anAutoReplyText As String = ""
    Private anRouteIncoming As Boolean = False
    ''' <summary>
    ''' Stays Nothing until assigned, and ReceiveOptionMgr.UpdateReceiveOption loops over both this
    ''' and UserList. Both must therefore be set before a save.
    ''' </summary>
    Private anIncomingUserList As Collection
    ''' <summary>
    ''' GetReceiveOption fills this with users whose in_notify is False and fills IncomingUserList
    ''' with those whose in_notify is True.
    ''' </summary>
    Private aUserList As Collection
    ''' <summary>
    ''' Starts at 0 and is written to the RouteIncomingMSvrOid column on save.
    ''' </summary>
    Private anRouteIncomingMSvrOid As Long = 0

    Public Property Oid() As Long
        Get
            Return anOid
        End Get
        Set(ByVal Value As Long)
            Me.anOid = Value
        End Set
    End Property

    Public Property AutoReplySMS() As Boolean
        Get
            Return anAutoReplySMS
        End Get
        Set(ByVal Value As Boolean)
            Me.anAutoReplySMS = Value
        End Set
    End Property

    Public Property AutoReplyText() As String
        Get
            Return anAutoReplyText
        End Get
        Set(ByVal Value As String)
            Me.anAutoReplyText = Value
        End Set
    End Property

    Public Property RouteIncoming() As Boolean
        Get
            Return anRouteIncoming
        End Get
        Set(ByVal Value As Boolean)
            Me.anRouteIncoming = Value
        End Set
    End Property

    Public Property IncomingUserList() As Collection
        Get
            Return Me.anIncomingUserList
        End Get
        Set(ByVal Value As Collection)
            Me.anIncomingUserList = Value
        End Set
    End Property

    Public Property UserList() As Collection
        Get
            Return Me.aUserList
        End Get
        Set(ByVal Value As Collection)
            Me.aUserList = Value
        End Set
    End Property

    Public Property RouteIncomingMSvrOid() As Long
        Get
            Return anRouteIncomingMSvrOid
        End Get
        Set(ByVal Value As Long)
            anRouteIncomingMSvrOid = Value
        End Set
    End Property
End Class
