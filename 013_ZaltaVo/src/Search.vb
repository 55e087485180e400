' Holds one search condition as four strings, a name, an operator, a value and a type, each
' starting empty. The four-argument constructor sets them through the properties, and the operator
' goes in through Opr.
Option Explicit On

Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Data.SqlClient


Public Class Search

    Private aName As String = ""
    Private aValue As String = ""
    Private aOperator As String = ""
    Private aType As String = ""

    Public Sub New()
        'Intentionally Blank
    End Sub

    Public Sub New(ByVal inName As String, ByVal inOperator As String, ByVal inValue As String, ByVal inType As String)
        Me.Name = inName
        ' The operator argument is stored through Opr, which backs the field aOperator.
        Me.Opr = inOperator
        Me.Value = inValue
        Me.[Type] = inType
    End Sub

    Public Property Name() As String
        Get
            Return Me.aName
        End Get
        Set(ByVal Value As String)
            Me.aName = Value
        End Set
    End Property

    Public Property Value() As String
        Get
            Return Me.aValue
        End Get
        Set(ByVal Value As String)
            Me.aValue = Value
        End Set
    End Property

    Public Property Opr() As String
        Get
            Return Me.aOperator
        End Get
        Set(ByVal Value As String)
            Me.aOperator = Value
        End Set
    End Property

    ''' <summary>
    ''' Type is a Visual Basic keyword, so the brackets are needed to use it as the property name
    ''' here.
    ''' </summary>
    Public Property [Type]() As String
        Get
            Return Me.aType
        End Get
        Set(ByVal Value As String)
            Me.aType = Value
        End Set
    End Property

End Class
