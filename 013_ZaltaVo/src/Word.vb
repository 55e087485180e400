''' <summary>
''' Holds one fl_word record as WordMgr maps it: an id, transmission and domain ids, a module type
''' and two words, InitialWord and ReplacedWord. Every field starts at zero or an empty string, and
''' each property only reads or writes its field. DisplayWord joins the two words with the quotes
''' included, so "abc" and "xyz" give "abc" ---- "xyz". WordMgr's row mapping never reads or writes
''' DomainOid.
''' </summary>
Public Class Word
    ' CLASS:  fl_word

    ' Variable Declarations
    Private anOid As Long = 0
    Private aTransmissionOid As Long = 0
    Private aDomainOid As Long = 0
    Private aModuleType As Integer = 0
    Private anInitialWord As String = ""
	Private aReplacedWord As String = ""

    ' Property Procedures

    Public Property Oid() As Long
        Get
            Return anOid
        End Get
        Set(ByVal Value As Long)
            anOid = Value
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

    Public Property DomainOid() As Long
        Get
            Return aDomainOid
        End Get
        Set(ByVal Value As Long)
            aDomainOid = Value
        End Set
    End Property

    Public Property ModuleType() As Integer
        Get
            Return aModuleType
        End Get
        Set(ByVal Value As Integer)
            aModuleType = Value
        End Set
    End Property

    Public Property InitialWord() As String
        Get
            Return anInitialWord
        End Get
        Set(ByVal Value As String)
            anInitialWord = Value
        End Set
    End Property

    Public Property ReplacedWord() As String
        Get
            Return aReplacedWord
        End Get
        Set(ByVal Value As String)
            aReplacedWord = Value
		End Set
	End Property

	Public ReadOnly Property DisplayWord() As String
		Get
			Return """" & anInitialWord & """ ---- """ & aReplacedWord & """"
		End Get
	End Property

End Class
