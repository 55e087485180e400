''' <summary>
''' Holds one named field with a comparison operator, a value and a type label, exposed as plain
''' get/set properties with no validation. Text values go in Value and dates in DateValue. Each
''' constructor fills one of the two and leaves the other at its default: an empty string, or the
''' default Date value. DefaultValue and DBProvider are set only through their properties. In the
''' shown code, GenericDB.GetMissingCols reads only Name, comparing it with a table's columns to
''' return the entries the table lacks.
''' </summary>
Public Class Search
    Private aName As String = ""
    Private aValue As String = ""
    Private aOperator As String = ""
    Private aType As String = ""
    Private aDateValue As Date = Nothing
    Private aDefaultValue As String = ""
    Private aDBProvider As String = ""

    Public Sub New()

    End Sub

    Public Sub New(ByVal inName As String, ByVal inOperator As String, ByVal inValue As String, ByVal inType As String)
        Name = inName
        Opr = inOperator
        Value = inValue
        Type = inType
    End Sub

    Public Sub New(ByVal inName As String, ByVal inOperator As String, ByVal inDateValue As Date, ByVal inType As String)
        Name = inName
        Opr = inOperator
        DateValue = inDateValue
        Type = inType
    End Sub

    Public Property Name() As String
        Get
            Return aName
        End Get
        Set(ByVal value As String)
            aName = value
        End Set
    End Property

    Public Property Value() As String
        Get
            Return aValue
        End Get
        Set(ByVal value As String)
            aValue = value
        End Set
    End Property

    Public Property DateValue() As Date
        Get
            Return aDateValue
        End Get
        Set(ByVal value As Date)
            aDateValue = value
        End Set
    End Property

    Public Property Opr() As String
        Get
            Return aOperator
        End Get
        Set(ByVal value As String)
            aOperator = value
        End Set
    End Property

    Public Property Type() As String
        Get
            Return aType
        End Get
        Set(ByVal value As String)
            aType = value
        End Set
    End Property

    Public Property DefaultValue() As String
        Get
            Return aDefaultValue
        End Get
        Set(ByVal value As String)
            aDefaultValue = value
        End Set
    End Property

    Public Property DBProvider() As String
        Get
            Return aDBProvider
        End Get
        Set(ByVal value As String)
            aDBProvider = value
        End Set
    End Property

End Class
