' Holds one user's account data and credit counters as plain properties, each read and written
' straight through to a private field with no checks. The only derived value is DisplayUser, built
' from the name and email.
Option Strict On

Imports System

<CLSCompliant(True)> _
Public Class User

  Public Sub New()
  End Sub

  ''' <summary>
  ''' OID starts at -1 and TransmissionOid at 0, so they keep those values until a caller sets them.
  ''' </summary>
  Private aOID As Long = -1
  Private aUserID As String = ""
  Private aUserName As String = ""
  ''' <summary>
  ''' The password is stored and returned exactly as given, with no transformation.
  ''' </summary>
  Private aPassword As String = ""
  Private aEmail As String = ""
  Private aUserType As String = ""
  Private aUserRole As String = ""
  ''' <summary>
  ''' InNotify has no initializer, so it starts as the Boolean default, False.
  ''' </summary>
  Private anInNotify As Boolean
  Private aTransmissionOid As Long = 0
  ''' <summary>
  ''' The credit fields are independent counters: setting one does not change or check any other.
  ''' </summary>
  Private aAvailCredit As Integer = 0
  Private aUsedCredit As Integer = 0
  Private aBoundCredit As Boolean = False

  Public Property OID() As Long
    Get
      Return aOID
    End Get
    Set(ByVal Value As Long)
      aOID = Value
    End Set
  End Property

  Public Property UserID() As String
    Get
      Return aUserID
    End Get
    Set(ByVal Value As String)
      aUserID = Value
    End Set
  End Property

  Public Property UserName() As String
    Get
      Return aUserName
    End Get
    Set(ByVal Value As String)
      aUserName = Value
    End Set
  End Property

  Public Property Password() As String
    Get
      Return aPassword
    End Get
    Set(ByVal Value As String)
      aPassword = Value
    End Set
  End Property

  Public Property Email() As String
    Get
      Return aEmail
    End Get
    Set(ByVal Value As String)
      aEmail = Value
    End Set
  End Property

  Public Property UserType() As String
    Get
      Return aUserType
    End Get
    Set(ByVal Value As String)
      aUserType = Value
    End Set
  End Property

  Public Property UserRole() As String
    Get
      Return aUserRole
    End Get
    Set(ByVal Value As String)
      aUserRole = Value
    End Set
  End Property

  Public Property InNotify() As Boolean
    Get
      Return anInNotify
    End Get
    Set(ByVal Value As Boolean)
      anInNotify = Value
    End Set
  End Property

  Public Property TransmissionOid() As Long
    Get
      Return aTransmissionOid
    End Get
    Set(ByVal Value As Long)
      aTransmissionOid = Value
    End Set
  End Property

  ''' <summary>
  ''' Combines the name and email with " - ": a user named "name" with email "mail" shows as "name -
  ''' mail", and a user with both fields empty shows as " - ".
  ''' </summary>
  Public ReadOnly Property DisplayUser() As String
    Get
      DisplayUser = aUserName & " - " & aEmail
    End Get
  End Property

  Public Property AvailCredit() As Integer
    Get
      Return aAvailCredit
    End Get
    Set(ByVal Value As Integer)
      aAvailCredit = Value
    End Set
  End Property

  Public Property UsedCredit() As Integer
    Get
      Return aUsedCredit
    End Get
    Set(ByVal Value As Integer)
      aUsedCredit = Value
    End Set
  End Property

  Public Property BoundCredit() As Boolean
    Get
      Return aBoundCredit
    End Get
    Set(ByVal Value As Boolean)
      aBoundCredit = Value
    End Set
  End Property
End Class
