' Holds one row of fl_smtp_domain: its oid, a domain name and an integer type, which start as 0,
' an empty string and 0.
Option Explicit On

Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Data.SqlClient

Public Class SMTPDomain

    Private anOid As Integer = 0
    Private aDomainName As String = ""
    ''' <summary>
    ''' SMTPDomainMgr.GetSMTPDomainList returns only the domains whose type equals the flag it is
    ''' given.
    ''' </summary>
    Private aDomainType As Integer = 0

    Public Sub New()
        ' Intentionally Blank
    End Sub

    Public Property Oid() As Integer
        Get
            Oid = Me.anOid
        End Get

        Set(ByVal Value As Integer)
            Me.anOid = Value
        End Set
    End Property

    Public Property DomainName() As String
        Get
            DomainName = Me.aDomainName
        End Get

        Set(ByVal Value As String)
            Me.aDomainName = Value

        End Set
    End Property

    Public Property DomainType() As Integer
        Get
            DomainType = Me.aDomainType
        End Get

        Set(ByVal Value As Integer)
            Me.aDomainType = Value

        End Set
    End Property


End Class
