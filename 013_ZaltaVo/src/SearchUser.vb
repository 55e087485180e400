' Carries user search criteria (type, role, name, ID and e-mail) as strings stored without checks.
' The parameterless constructor leaves each one Nothing, and the five-argument one sets them
' through the properties in parameter order.
Option Explicit On

Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Data.SqlClient


Public Class SearchUser

    ''' <summary>
    ''' No initializers, so unset criteria read Nothing, unlike Search, whose fields start as empty
    ''' strings.
    ''' </summary>
    Private aUserType As String
    Private aUserRole As String
    Private aUserName As String
    Private aUserID As String
    Private aEmail As String


    Public Sub New()
        'intentionally blank
    End Sub

    ''' <summary>
    ''' Every parameter is a String, so passing them in the wrong order compiles without complaint;
    ''' the order is type, role, name, ID, e-mail.
    ''' </summary>
    Public Sub New(ByVal inUserType As String, ByVal inUserRole As String, ByVal inUserName As String, ByVal inUserID As String, ByVal inEmail As String)
        Me.UserType = inUserType
        Me.UserRole = inUserRole
        Me.UserName = inUserName
        Me.UserID = inUserID
        Me.Email = inEmail
    End Sub

    Public Property UserType() As String
        Get
            Return Me.aUserType
        End Get
        Set(ByVal Value As String)
            Me.aUserType = Value
        End Set
    End Property

    Public Property UserRole() As String
        Get
            Return Me.aUserRole
        End Get
        Set(ByVal Value As String)
            Me.aUserRole = Value
        End Set
    End Property

    Public Property UserName() As String
        Get
            Return Me.aUserName
        End Get
        Set(ByVal Value As String)
            Me.aUserName = Value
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

    Public Property Email() As String
        Get
            Return Me.aEmail
        End Get
        Set(ByVal Value As String)
            Me.aEmail = Value
        End Set
    End Property

End Class
