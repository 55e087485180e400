' Holds one outgoing message and derives its final recipient, subject and body from the raw
' values, following the settings in a transmission-option row. ProcessRecipient, ProcessSubject
' and ProcessBodyMessage each trim the raw value, may apply a word-replacement list for that part,
' and may then replace the result with a tag template expanded by ProcessTag. ProcessTag reads the
' three processed fields, so a template only sees parts that have already been processed.
' ProcessBodyMessage also puts the processed subject in front of the body, so ProcessSubject
' should run before it. TransmissionOption must be set before any Process call, and GetCDOMail
' turns the stored MIME text back into a CDO message.
Imports System.Web.Mail

Imports ZaltaVo
Imports LogLib

Public Class Message

#Region "Declaration Section"

	Private anOid As Long = 0
	Private aBodyMessage As String = ""
    Private aProcessedMessage As String = ""
    Private aProcessedSubject As String = ""
    Private aSubject As String = ""
	Private aSender As String = ""
	Private aCharset As String = ""
    Private aLogDate As DateTime

	Private aRecipient As String = ""
    Private aProcessedRecipient As String = ""
	Private aRecipientArr() As String
	Private aRecipientList As Collection

	Private aEmailTo As String = ""
	Private aEmailCc As String = ""
	Private aEmailBcc As String = ""

    Private aStatus As String = ""
    Private aRemark As String = ""
    Private aRetries As Integer = 0

	Private aMimeMessage As String = ""
	Private aTransMode As String = ""
	Private aUpdateDate As DateTime
	Private aNoError As Boolean = True

	''' <summary>
	''' Settings row read by the Process methods: ReplaceWordsChk, oid, the per-part Chk flags and
	''' Settings templates, and SendBodyTextOnly. If it is Nothing, each Process method throws at
	''' its first lookup, logs the error and leaves its processed field at the trimmed raw value.
	''' </summary>
	Private aTransmissionOption As DataRow

	Private aContact As DataRow
	Private aUser As ZaltaVo.User

	Private aWordMgr As ZaltaVo.WordMgr
	''' <summary>
	''' Shared by all three Process methods: each call overwrites it with the word list for its own
	''' part, and aWord is the loop variable they share.
	''' </summary>
	Private aWordList As Collection
	Private aWord As ZaltaVo.Word

	Private aTagMgr As TagMgr

	Private aTransmissionOptionOid As Int32 = 0

	Private aRouteUserEmail As String = ""

#End Region

#Region "Initialization"

	Public Sub New()
		aWordMgr = New ZaltaVo.WordMgr
		aWordList = New Collection

		aTagMgr = New TagMgr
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

	Public Property ProcessedMessage() As String
		Get
			Return aProcessedMessage
		End Get
		Set(ByVal Value As String)
			aProcessedMessage = Value
		End Set
	End Property

	Public Property ProcessedSubject() As String
        Get
            Return aProcessedSubject
        End Get
        Set(ByVal Value As String)
            aProcessedSubject = Value
        End Set
    End Property

	Public Property ProcessedRecipient() As String
		Get
			Return aProcessedRecipient
		End Get
		Set(ByVal Value As String)
			aProcessedRecipient = Value
		End Set
	End Property

	Public Property BodyMessage() As String
        Get
            Return aBodyMessage
        End Get
        Set(ByVal Value As String)
            aBodyMessage = Value
        End Set
    End Property

	Public Property Subject() As String
		Get
			Return aSubject
		End Get
		Set(ByVal Value As String)
			aSubject = Value
		End Set
	End Property

	Public Property Sender() As String
		Get
			Return aSender
		End Get
		Set(ByVal Value As String)
			aSender = Value
		End Set
	End Property

	''' <summary>
	''' Each read does a fresh lookup by the Sender address, and ProcessTag reads it twice, so one
	''' template expansion does two lookups.
	''' </summary>
	Public Property LicUser() As ZaltaVo.User
		Get
			Dim aUserMgr As New ZaltaVo.UserMgr
			Return aUserMgr.GetUserByEmail(Sender)
		End Get
		Set(ByVal Value As ZaltaVo.User)
		End Set
	End Property

	Public Property Charset() As String
		Get
			Return aCharset
		End Get
		Set(ByVal Value As String)
			aCharset = Value
		End Set
	End Property

	Public Property LogDate() As DateTime
		Get
			Return aLogDate
		End Get
		Set(ByVal Value As DateTime)
			aLogDate = Value
		End Set
	End Property

	''' <summary>
	''' Worked out on each read from the raw Recipient, not the processed one. It returns the first
	''' row GetContact gives back, or Nothing when there are no rows.
	''' </summary>
	Public Property Contact() As DataRow
		Get
			Dim aDataTable As DataTable
			Dim aContact As DataRow = Nothing

			aDataTable = aTagMgr.GetContact(Recipient)
			If aDataTable.Rows.Count > 0 Then aContact = aDataTable.Rows(0)
			Return aContact
		End Get
		Set(ByVal Value As DataRow)
		End Set
	End Property

	Public Property Recipient() As String
		Get
			Return aRecipient
		End Get
		Set(ByVal Value As String)
			aRecipient = Value
		End Set
	End Property

	Public Property EmailTo() As String
		Get
			Return aEmailTo
		End Get
		Set(ByVal Value As String)
			' A trailing semicolon is dropped and the remaining semicolons become commas, so
			' "a@x;b@y;" is stored as "a@x,b@y". Only one trailing semicolon is removed, so
			' "a@x;;" becomes "a@x,". An empty value leaves the stored list unchanged rather than
			' clearing it, and Nothing throws at Value.Length.
			If Value.Length > 0 Then
				If Value.Substring(Value.Length - 1) = ";" Then
					aEmailTo = Value.Remove(Value.Length - 1).Replace(";", ",")
				Else
					aEmailTo = Value.Replace(";", ",")
				End If
			End If
		End Set
	End Property

	Public Property EmailCc() As String
		Get
			Return aEmailCc
		End Get
		Set(ByVal Value As String)
			' Same rules as EmailTo: one trailing semicolon is removed, the others become commas,
			' and empty input is ignored.
			If Value.Length > 0 Then
				If Value.Substring(Value.Length - 1) = ";" Then
					aEmailCc = Value.Remove(Value.Length - 1).Replace(";", ",")
				Else
					aEmailCc = Value.Replace(";", ",")
				End If
			End If
		End Set
	End Property

	Public Property EmailBcc() As String
		Get
			Return aEmailBcc
		End Get
		Set(ByVal Value As String)
			' Same rules as EmailTo and EmailCc.
			If Value.Length > 0 Then
				If Value.Substring(Value.Length - 1) = ";" Then
					aEmailBcc = Value.Remove(Value.Length - 1).Replace(";", ",")
				Else
					aEmailBcc = Value.Replace(";", ",")
				End If
			End If
		End Set
	End Property

    Public Property Status() As String
        Get
            Return aStatus
        End Get
        Set(ByVal Value As String)
            aStatus = Value
        End Set
    End Property

    Public Property Remark() As String
        Get
            Return aRemark
        End Get
        Set(ByVal Value As String)
            aRemark = Value
        End Set
    End Property

    Public Property Retries() As Integer
        Get
            Return aRetries
        End Get
        Set(ByVal Value As Integer)
            aRetries = Value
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

    Public Property TransMode() As String
        Get
            Return aTransMode
        End Get
        Set(ByVal Value As String)
            aTransMode = Value
        End Set
	End Property

	Public Property UpdateDate() As DateTime
		Get
			Return aUpdateDate
		End Get
		Set(ByVal Value As DateTime)
			aUpdateDate = Value
		End Set
	End Property

	Public Property NoError() As Boolean
		Get
			Return aNoError
		End Get
		Set(ByVal Value As Boolean)
			aNoError = Value
		End Set
	End Property

	Public Property User() As ZaltaVo.User
		Get
			Return aUser
		End Get
		Set(ByVal Value As ZaltaVo.User)
			aUser = Value
		End Set
	End Property

	Public Property TransmissionOption() As DataRow
		Get
			Return aTransmissionOption
		End Get
		Set(ByVal Value As DataRow)
			aTransmissionOption = Value
		End Set
	End Property

	Public Property TransmissionOptionOid() As Int32
		Get
			Return aTransmissionOptionOid
		End Get
		Set(ByVal Value As Int32)
			aTransmissionOptionOid = Value
		End Set
	End Property

	Public Property RouteUserEmail() As String
		Get
			Return aRouteUserEmail
		End Get
		Set(ByVal Value As String)
			aRouteUserEmail = Value
		End Set
	End Property


#End Region

#Region "Process Tags"

    ''' <summary>
    ''' Expands a template by plain, case-sensitive String.Replace of each known tag, in the order
    ''' written, and leaves any text that matches no tag as it is. Because {SubjectText} is replaced
    ''' before {MessageText}, a subject that itself contains "{MessageText}" also gets the message
    ''' text inserted.
    ''' </summary>
    Public Function ProcessTag(ByVal str As String) As String

        Dim tempString As String
        Dim aContactDataRow As DataRow
        tempString = str

        'First Common Tag
        'PhoneNumber & SMSTEXT
        tempString = tempString.Replace("{RecipientNumber}", UtilServiceCommon.PhoneNumber(aProcessedRecipient))
        tempString = tempString.Replace("{SubjectText}", aProcessedSubject)
        tempString = tempString.Replace("{MessageText}", aProcessedMessage)

        'Date Time Stamp
        tempString = tempString.Replace("{TimeStamp}", Now.ToString)

        tempString = tempString.Replace("{UserName}", LicUser.UserName)
        tempString = tempString.Replace("{UserEmailAddress}", LicUser.Email)

        ' Stored in a local because every read of Contact runs the lookup again.
        aContactDataRow = Contact
        If Not aContactDataRow Is Nothing Then
            ' CStr on a DBNull column throws InvalidCastException. That exception reaches the
            ' handler in the calling Process method and leaves that part at its pre-template text.
            tempString = tempString.Replace("{CompanyContactFirstName}", CStr(aContactDataRow("firstname")))
            tempString = tempString.Replace("{CompanyContactLastName}", CStr(aContactDataRow("lastname")))
            tempString = tempString.Replace("{CompanyName}", CStr(aContactDataRow("company")))
            tempString = tempString.Replace("{CompanyDepartment}", CStr(aContactDataRow("department")))
            tempString = tempString.Replace("{CompanyFaxNo}", CStr(aContactDataRow("faxno")))
            tempString = tempString.Replace("{CompanyMobileNo}", CStr(aContactDataRow("mobileno")))

        Else
            ' When no contact is found, the company tags are removed so no placeholder text
            ' reaches the output.
            tempString = tempString.Replace("{CompanyContactFirstName}", "")
            tempString = tempString.Replace("{CompanyContactLastName}", "")
            tempString = tempString.Replace("{CompanyName}", "")
            tempString = tempString.Replace("{CompanyDepartment}", "")
            tempString = tempString.Replace("{CompanyFaxNo}", "")
            tempString = tempString.Replace("{CompanyMobileNo}", "")
        End If

        Return tempString
    End Function

    ''' <summary>
    ''' When SubjectChk is set, the template result replaces the subject entirely. The word-replaced
    ''' subject is still available to it as {SubjectText}, because aProcessedSubject is assigned
    ''' before ProcessTag reads it.
    ''' </summary>
    Public Sub ProcessSubject()

        Try
            aProcessedSubject = Subject.Trim
            'Replace Words
            If CBool(aTransmissionOption("ReplaceWordsChk")) Then
                ' Word list 3 is used for the subject (2 for the body, 1 for the recipient).
                ' Replacements run in list order, so a later pair can act on text an earlier pair
                ' produced: "ab"→"x" followed by "x"→"y" turns "ab" into "y".
                aWordList = aWordMgr.GetWordList(CLng(aTransmissionOption("oid")), 3)
                For Each aWord In aWordList
                    aProcessedSubject = aProcessedSubject.Replace(aWord.InitialWord, aWord.ReplacedWord)
                    UtilServiceMessage.DebugLog("Message:ReplacedSubject Done:" & aSubject)
                Next
            End If

            'Process Tags
            If CBool(aTransmissionOption("SubjectChk")) Then
                aProcessedSubject = ProcessTag(CStr(aTransmissionOption("SubjectSettings")))
            End If
        Catch aEx As Exception
            UtilServiceMessage.ErrLog("Message:ProcessSubject:FATAL ERROR:" & aEx.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same steps as ProcessSubject, using word list 2 and the MessageChk template, and then it may
    ''' prefix the processed subject. ProcessSubject has to run first, or the prefix holds an empty
    ''' or stale subject.
    ''' </summary>
    Public Sub ProcessBodyMessage()
        Try
            aProcessedMessage = BodyMessage.Trim

            'Replace Words
            If CBool(aTransmissionOption("ReplaceWordsChk")) Then
                aWordList = aWordMgr.GetWordList(CLng(aTransmissionOption("oid")), 2)
                For Each aWord In aWordList
                    aProcessedMessage = aProcessedMessage.Replace(aWord.InitialWord, aWord.ReplacedWord)
                    UtilServiceMessage.DebugLog("Message:ReplaceBodyMessage Done:" & aProcessedMessage)
                Next
            End If

            'Process Tags
            If CBool(aTransmissionOption("MessageChk")) Then
                aProcessedMessage = ProcessTag(CStr(aTransmissionOption("MessageSettings")))
            End If

            'Send Body Text Only
            If CBool(Not aTransmissionOption("SendBodyTextOnly")) Then
                ' Example: a processed subject "Hi" and body "Test" give "<Sub:Hi>Test".
                aProcessedMessage = "<Sub:" & aProcessedSubject & ">" & aProcessedMessage
                UtilServiceMessage.DebugLog("Message:ProcessBodyMessage():SendBodyWithSubject Done")
            End If
        Catch aEx As Exception
            UtilServiceMessage.ErrLog("Message:ProcessBodyMessage:FATAL ERROR:" & aEx.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Puts the raw recipient through PhoneNumber, applies word list 1, then may apply the
    ''' RecipientChk template. It reads only raw fields before the template step, so it can run
    ''' first, and running it first gives the subject and body templates the final
    ''' {RecipientNumber}.
    ''' </summary>
    Public Sub ProcessRecipient()
        Try
            aProcessedRecipient = UtilServiceCommon.PhoneNumber(Recipient.Trim)

            'Replace Words
            If CBool(aTransmissionOption("ReplaceWordsChk")) Then
                aWordList = aWordMgr.GetWordList(CLng(aTransmissionOption("oid")), 1)
                For Each aWord In aWordList
                    aProcessedRecipient = aProcessedRecipient.Replace(aWord.InitialWord, aWord.ReplacedWord)
                    UtilServiceMessage.DebugLog("Message:ReplaceRecipient Done:" & aProcessedRecipient)
                Next
            End If

            'Process Tags
            If CBool(aTransmissionOption("RecipientChk")) Then
                aProcessedRecipient = ProcessTag(CStr(aTransmissionOption("RecipientSettings")))
            End If

        Catch aEx As Exception
            UtilServiceMessage.ErrLog("Message:ProcessRecipient:FATAL ERROR:" & aEx.Message)
        End Try

    End Sub

#End Region

#Region "Get CDO Mail from MimeMessage"

	'Get cdo email object from mime message string
	Friend Function GetCDOMail() As CDO.Message

		' Flush commits the text written to the message's own stream, so the returned message has
		' headers and body parsed from aMimeMessage. MimeMessage must be set before this is
		' called.
		Dim oCDOMail As New CDO.Message

		Dim oADODBStream As ADODB.Stream
		oADODBStream = oCDOMail.GetStream
		oADODBStream.Type = ADODB.StreamTypeEnum.adTypeText
		oADODBStream.WriteText(aMimeMessage)
		oADODBStream.Flush()
		oADODBStream.Close()

		GetCDOMail = oCDOMail

    End Function

#End Region

End Class
