' Data holder for one row of the POP message store: its oid, full MIME text, size and user id.
' POPMgr fills it from fl_pop_msg rows.
Imports ZaltaVo
Imports LogLib
Imports FluidPOP3

''' <summary>
''' Declares that the public members use only CLS-compliant types; Long and String both qualify.
''' </summary>
<CLSCompliant(True)> _
Public Class POPMessage

#Region "Declaration Section"

	Private anOid As Long = 0
	Private aMimeMessage As String
	Private aSize As Long = 0
	Private aUserid As String


#End Region

#Region "Initialization"

	Public Sub New()
	End Sub
#End Region

#Region "Property Getters/Setters"

	Public Property Oid() As Long
		Get
			Return anOid
		End Get
		Set(ByVal Value As Long)
			anOid = Value
		End Set
	End Property

	Public Property MimeMessage() As String
		Get
			Return aMimeMessage
		End Get
		Set(ByVal Value As String)
			aMimeMessage = Value
		End Set
	End Property

	Public Property Size() As Long
		Get
			Return aSize
		End Get
		Set(ByVal Value As Long)
			aSize = Value
		End Set
	End Property

	Public Property Userid() As String
		Get
			Return aUserid
		End Get
		Set(ByVal Value As String)
			aUserid = Value
		End Set
	End Property

#End Region

End Class
