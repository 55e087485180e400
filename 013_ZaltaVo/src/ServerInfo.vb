' Holds one mail server profile: domain, host, port, login, SSL flag, profile name, sender and
' recipient addresses, server type, active flag and status. Each property only stores and returns
' its field with no validation. The class relies on the default constructor, so a fresh instance
' carries the initial values declared below.
Option Explicit On

Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Data.SqlClient

Public Class ServerInfo

    ''' <summary>
    ''' A fresh instance reports an OID of -1 until one is assigned, while the other fields start at
    ''' 0, an empty string or False.
    ''' </summary>
    Private aOID As Long = -1
    Private aDomain As String = ""
    Private aServer As String = ""
    Private aPort As String = ""
    Private aUserID As String = ""
    Private aPassword As String = ""
    ''' <summary>
    ''' EnableSSL is an Integer, not a Boolean, so any number is stored; nothing here turns it into
    ''' on or off.
    ''' </summary>
    Private aEnableSSL As Integer = 0
    Private aProfileName As String = ""
    Private aFrEmail As String = ""
    Private aToEmail As String = ""
    Private aSvrType As Integer = 0
    Private aActive As Boolean = False
    Private aStatus As String = ""


    Public Property EnableSSL() As Integer
        Get
            Return Me.aEnableSSL
        End Get
        Set(ByVal Value As Integer)
            Me.aEnableSSL = Value
        End Set
    End Property

    Public Property OID() As Long
        Get
            Return Me.aOID
        End Get
        Set(ByVal Value As Long)
            Me.aOID = Value
        End Set
    End Property

    Public Property Domain() As String
        Get
            Return Me.aDomain
        End Get
        Set(ByVal Value As String)
            Me.aDomain = Value
        End Set

    End Property

    Public Property Server() As String
        Get
            Return Me.aServer
        End Get
        Set(ByVal Value As String)
            Me.aServer = Value
        End Set

    End Property

    ''' <summary>
    ''' The port is kept as text, so "25" and non-numeric text are both accepted; any conversion to
    ''' a number happens outside this class.
    ''' </summary>
    Public Property Port() As String
        Get
            Return Me.aPort
        End Get
        Set(ByVal Value As String)
            Me.aPort = Value
        End Set
    End Property

    Public Property UserID() As String
        Get
            Return Me.aUserID
        End Get
        Set(ByVal Value As String)
            Me.aUserID = Value
        End Set
    End Property

    ''' <summary>
    ''' The password is stored and returned exactly as set.
    ''' </summary>
    Public Property Password() As String
        Get
            Return Me.aPassword
        End Get
        Set(ByVal Value As String)
            Me.aPassword = Value
        End Set
    End Property

    Public Property ProfileName() As String
        Get
            Return Me.aProfileName
        End Get
        Set(ByVal Value As String)
            Me.aProfileName = Value
        End Set
    End Property

    Public Property FrEmail() As String
        Get
            Return Me.aFrEmail
        End Get
        Set(ByVal Value As String)
            Me.aFrEmail = Value
        End Set
    End Property

    Public Property ToEmail() As String
        Get
            Return Me.aToEmail
        End Get
        Set(ByVal Value As String)
            Me.aToEmail = Value
        End Set
    End Property

    ''' <summary>
    ''' Any integer is accepted as the server type.
    ''' </summary>
    Public Property SvrType() As Integer
        Get
            Return Me.aSvrType
        End Get
        Set(ByVal Value As Integer)
            Me.aSvrType = Value
        End Set
    End Property

    Public Property Active() As Boolean
        Get
            Return Me.aActive
        End Get
        Set(ByVal Value As Boolean)
            Me.aActive = Value
        End Set
    End Property

    ''' <summary>
    ''' Status is free text that starts empty and is replaced whole on each set.
    ''' </summary>
    Public Property Status() As String
        Get
            Return Me.aStatus
        End Get
        Set(ByVal Value As String)
            Me.aStatus = Value
        End Set
    End Property

End Class
