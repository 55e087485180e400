' Holds one modem's serial-port and state settings as plain fields behind properties, each field
' starting from the constants declared below or a fixed literal. Only the BaudRate, DataBits,
' Parity, StopBits and FlowControl setters check their input. Each does so with a Select Case
' against an allowed list and puts in its default for any other value, while every other setter
' stores what it is given. No property depends on another, so they can be set in any order.
Option Explicit On 

Imports Microsoft.VisualBasic
Imports System.Web

''' <summary>
''' Serial settings for one modem. The BaudRate, DataBits, Parity, StopBits and FlowControl setters fall back
''' to the defaults below for any value outside their lists instead of throwing.
''' </summary>
Public Class ModemProfile

    ' Default Values
    Private Const DEF_BAUDRATE As String = "9600"
    Private Const DEF_DATABIT As Integer = 8
    Private Const DEF_PARITY As String = "N"
    Private Const DEF_STOPBIT As String = "1"
    Private Const DEF_FLOWCTRL As Integer = 0
    Private Const DEF_PORT As String = "COM1"

    ''' <summary>
    ''' No initializer, so a new profile reports an oid of 0 until one is assigned.
    ''' </summary>
    Private aOID As Integer
    ''' <summary>
    ''' A new profile starts active, on COM1 at 9600 baud, with 8 data bits, parity "N", 1 stop bit,
    ''' flow control 0 and not connecting at start-up.
    ''' </summary>
    Private aModemActive As Boolean = True
    Private aPort As String = DEF_PORT
    ''' <summary>
    ''' DEF_BAUDRATE is a String, so both this initializer and the fallback in the BaudRate setter
    ''' convert "9600" to the integer 9600.
    ''' </summary>
    Private aBaudRate As Integer = DEF_BAUDRATE
    Private aDataBits As Integer = DEF_DATABIT
    Private aParity As String = DEF_PARITY
    Private aStopBits As String = DEF_STOPBIT
    Private aPin As String = ""
    Private aDisablePinStatus As Integer = 0
    Private aMessageMemory As Integer = 0
    Private aFlowControl As Integer = 0
    Private aConnectStartUp As Boolean = False
    Private aModemStatus As String = ""
    Private anIsEngaged As Boolean = False
    Private aModemPriority As Double = 0

    Public Sub New()
        'intentionally blank
    End Sub

    Public Property oid() As Integer
        Get
            oid = Me.aOID
        End Get

        Set(ByVal Value As Integer)
            Me.aOID = Value

        End Set
    End Property

    Public Property ModemActive() As Boolean
        Get
            ModemActive = Me.aModemActive
        End Get

        Set(ByVal Value As Boolean)
            Me.aModemActive = Value

        End Set
    End Property

    Public Property Port() As String
        Get
            Port = Me.aPort
        End Get

        Set(ByVal Value As String)
            ' Port has no list and no check, so any text, including an empty string, is stored as
            ' the port name.
            Me.aPort = Value

        End Set
    End Property

    Public Property BaudRate() As Integer
        Get
            BaudRate = Me.aBaudRate
        End Get

        Set(ByVal Value As Integer)
            ' The integer value is matched against the listed rates: 57600 is kept, while 1000
            ' matches no case and the rate becomes 9600.
            Select Case Value
                ' DEF_BAUDRATE sits in the list where 9600 belongs, so changing that constant
                ' changes both the fallback and one of the accepted rates.
                Case "110", "300", "1200", "2400", _
                     "4800", DEF_BAUDRATE, "14400", "19200", _
                     "38400", "57600", "115200", "230400", _
                     "460800", "921600"
                    Me.aBaudRate = Value
                Case Else
                    Me.aBaudRate = DEF_BAUDRATE
            End Select

        End Set

    End Property

    Public Property DataBits() As Integer
        Get
            DataBits = Me.aDataBits
        End Get

        Set(ByVal Value As Integer)
            ' Values 4 through 8 are kept; anything else, such as 0 or 9, becomes 8.
            Select Case Value
                Case 4, 5, 6, 7, 8
                    Me.aDataBits = Value
                Case Else
                    Me.aDataBits = DEF_DATABIT

            End Select

        End Set


    End Property

    Public Property Parity() As String
        Get
            Parity = Me.aParity
        End Get

        Set(ByVal Value As String)
            ' Only the five listed letters are kept; for example "X" or an empty string becomes
            ' "N".
            Select Case Value
                Case "N", "O", "E", "M", "S"
                    Me.aParity = Value

                Case Else
                    Me.aParity = DEF_PARITY

            End Select

        End Set


    End Property

    Public Property StopBits() As String
        Get
            StopBits = Me.aStopBits
        End Get

        Set(ByVal Value As String)
            ' Stop bits are matched as text, so "1.5" is kept but "1.0" matches no case and
            ' becomes "1".
            Select Case Value
                Case "1", "2", "1.5"
                    Me.aStopBits = Value
                Case Else
                    Me.aStopBits = DEF_STOPBIT
            End Select

        End Set


    End Property

    Public Property Pin() As String
        Get
            Pin = Me.aPin
        End Get

        Set(ByVal Value As String)
            Me.aPin = Value

        End Set


    End Property

    Public Property DisablePinStatus() As Integer
        Get
            DisablePinStatus = Me.aDisablePinStatus
        End Get

        Set(ByVal Value As Integer)
            ' No range check, so any integer is stored.
            Me.aDisablePinStatus = Value

        End Set


    End Property

    Public Property MessageMemory() As Integer
        Get
            MessageMemory = Me.aMessageMemory
        End Get

        Set(ByVal Value As Integer)
            ' Stored as given; no limit is applied here.
            Me.aMessageMemory = Value

        End Set


    End Property

    Public Property FlowControl() As Integer
        Get
            FlowControl = Me.aFlowControl
        End Get

        Set(ByVal Value As Integer)
            ' Values 0, 1 and 2 are kept; 3 or -1 becomes DEF_FLOWCTRL, which is 0.
            Select Case Value
                Case 0, 1, 2
                    Me.aFlowControl = Value
                Case Else
                    Me.aFlowControl = DEF_FLOWCTRL
            End Select

        End Set


    End Property


    Public Property ConnectStartUp() As Boolean
        Get
            ConnectStartUp = Me.aConnectStartUp
        End Get

        Set(ByVal Value As Boolean)
            Me.aConnectStartUp = Value

        End Set


    End Property


    Public Property ModemStatus() As String
        Get
            ModemStatus = Me.aModemStatus
        End Get

        Set(ByVal Value As String)
            Me.aModemStatus = Value

        End Set


    End Property

    Public Property IsEngaged() As Boolean
        Get
            IsEngaged = Me.anIsEngaged
        End Get

        Set(ByVal Value As Boolean)
            Me.anIsEngaged = Value

        End Set


    End Property

    Public Property ModemPriority() As Double
        Get
            ModemPriority = Me.aModemPriority
        End Get

        Set(ByVal Value As Double)
            ' Any Double, including a negative one, is stored unchanged.
            Me.aModemPriority = Value

        End Set
    End Property

End Class
