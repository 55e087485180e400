' Bundles the criteria for searching incoming SMS: a date range, sender number, message text,
' status, routing target and the user running the search. Values are stored as given, and the
' dates stay strings, neither parsed nor checked here. The parameterless constructor leaves every
' field Nothing, while the seven-argument one assigns each value through its property in parameter
' order.
Option Explicit On

Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Data.SqlClient


Public Class SearchSMSIn

    ''' <summary>
    ''' These fields have no initializer, so after the parameterless constructor each reads Nothing
    ''' rather than an empty string, and callers must handle both.
    ''' </summary>
    Private aDateFrom As String
    Private aDateTo As String
    Private aFromNumber As String
    Private aMessage As String
    Private aStatus As String
    Private aRoutedTo As String
    Private aSearcher As User

    Public Sub New()
        'Intentionally Blank
    End Sub

    Public Sub New(ByVal inDateFrom As String, ByVal inDateTo As String, ByVal inFromNumber As String, ByVal inMessage As String, ByVal inStatus As String, ByVal inRoutedTo As String, ByVal inSearcher As User)
        Me.DateFrom = inDateFrom
        Me.DateTo = inDateTo
        Me.FromNumber = inFromNumber
        Me.Message = inMessage
        Me.Status = inStatus
        Me.RoutedTo = inRoutedTo
        Me.Searcher = inSearcher
    End Sub

    ''' <summary>
    ''' DateFrom and DateTo are independent strings, and nothing here checks that the start comes
    ''' before the end.
    ''' </summary>
    Public Property DateFrom() As String
        Get
            Return Me.aDateFrom
        End Get
        Set(ByVal Value As String)
            Me.aDateFrom = Value
        End Set
    End Property

    Public Property DateTo() As String
        Get
            Return Me.aDateTo
        End Get
        Set(ByVal Value As String)
            Me.aDateTo = Value
        End Set
    End Property

    Public Property FromNumber() As String
        Get
            Return Me.aFromNumber
        End Get
        Set(ByVal Value As String)
            Me.aFromNumber = Value
        End Set
    End Property

    Public Property Message() As String
        Get
            Return Me.aMessage
        End Get
        Set(ByVal Value As String)
            Me.aMessage = Value
        End Set
    End Property

    Public Property Status() As String
        Get
            Return Me.aStatus
        End Get
        Set(ByVal Value As String)
            Me.aStatus = Value
        End Set
    End Property

    Public Property RoutedTo() As String
        Get
            Return Me.aRoutedTo
        End Get
        Set(ByVal Value As String)
            Me.aRoutedTo = Value
        End Set
    End Property

    ''' <summary>
    ''' Searcher holds the User on whose behalf the search runs, and is Nothing unless set.
    ''' </summary>
    Public Property Searcher() As User
        Get
            Return Me.aSearcher
        End Get
        Set(ByVal Value As User)
            Me.aSearcher = Value
        End Set
    End Property

End Class
