Option Strict On
Option Explicit On 
Imports System

''' <summary>
''' Holds the settings of one transmission group: whether mail or SMS is sent, which MSvrOid values
''' go with sending and reporting, text added to bodies, subjects and recipients, and retry and
''' auto-delete timing. It is a plain data holder, and nothing here acts on the flags.
''' </summary>
<CLSCompliant(True)> _
Public Class TransmissionOption
    ''' <summary>
    ''' The fields through aFailureRetries have explicit defaults of False, 0 or empty text, so a
    ''' new object starts with every option off.
    ''' </summary>
    Private anOid As Long = 0
    Private aSendEmail As Boolean = False
    ''' <summary>
    ''' Each MSvrOid field pairs with the Boolean option declared just before it, such as SendEmail
    ''' with SendEmailMSvrOid; these are Integer while Oid is Long.
    ''' </summary>
    Private aSendEmailMSvrOid As Integer = 0
    Private aSendSMS As Boolean = False
    ''' <summary>
    ''' The group name starts as empty text rather than Nothing.
    ''' </summary>
    Private aTransmissionGpName As String = ""
    ''' <summary>
    ''' A flag only; nothing in this class ensures that just one group is marked default.
    ''' </summary>
    Private anIsDefault As Boolean = False

    Private aSuccessTransReport As Boolean = False
    Private aSuccessTransReportMSvrOid As Integer = 0

    ''' <summary>
    ''' The concat messages come in plain and Html versions, each kept separately and defaulting to
    ''' empty text.
    ''' </summary>
    Private aPreConcat As Boolean = False
    Private aPostConcat As Boolean = False
    Private aPreConcatMessage As String = ""
    Private aPreConcatMessageHtml As String = ""
    Private aPostConcatMessage As String = ""
    Private aPostConcatMessageHtml As String = ""
    Private aReplaceWords As Boolean = False
    Private aSendBodyTextOnly As Boolean = False
    Private aSendFailToServer As Boolean = False
    Private aSendFailToServerMSvrOid As Integer = 0
    ''' <summary>
    ''' Failure reporting mirrors SuccessTransReport: a flag plus its own MSvrOid, off and 0 by
    ''' default.
    ''' </summary>
    Private aFailureTransReport As Boolean = False
    Private aFailureTransReportMSvrOid As Integer = 0
    ''' <summary>
    ''' Stored as given; nothing here checks that it is zero or more.
    ''' </summary>
    Private aFailureRetries As Integer = 0

    ''' <summary>
    ''' From here on the fields have no initializers, so numbers start at 0, flags at False and the
    ''' Text strings at Nothing, unlike the empty-text defaults above. Code reading the Text
    ''' properties of a fresh object must allow for Nothing.
    ''' </summary>
    Private aAutoDelete As Boolean = False
    Private aAutoDeleteHour As Integer
    Private aAutoDeleteMin As Integer
    Private aRetryHour As Integer
    Private aRetryMin As Integer
    Private aSendMethod As Integer
    Private aSendModem As Integer

    ''' <summary>
    ''' Each Boolean in this group pairs with the Text string after it; setting a flag neither
    ''' requires nor sets its text.
    ''' </summary>
    Private aReplWordSubj As Boolean
    Private aReplWordSubjText As String
    Private aPreConcatSubj As Boolean
    Private aPreConcatSubjText As String
    Private aPostConcatSubj As Boolean
    Private aPostConcatSubjText As String

    ''' <summary>
    ''' The recipient options are four more flag and text pairs, from ReplaceRecipChar through
    ''' ReplDomain.
    ''' </summary>
    Private aReplaceRecipChar As Boolean
    Private aReplaceRecipCharText As String
    Private aPrefixRecip As Boolean
    Private aPrefixRecipText As String
    Private aSuffixRecip As Boolean
    Private aSuffixRecipText As String
    Private aReplDomain As Boolean
    Private aReplDomainText As String

    ''' <summary>
    ''' All properties except the two TotalMin ones are direct reads and writes of their fields,
    ''' with no validation or events.
    ''' </summary>
    Public Property Oid() As Long
        Get
            Return anOid
        End Get
        Set(ByVal Value As Long)
            anOid = Value
        End Set
    End Property

    ''' <summary>
    ''' SendEmail and SendSMS are separate flags, so both, either or neither may be set.
    ''' </summary>
    Public Property SendEmail() As Boolean
        Get
            Return aSendEmail
        End Get
        Set(ByVal Value As Boolean)
            aSendEmail = Value
        End Set
    End Property

    Public Property SendEmailMSvrOid() As Integer
        Get
            Return aSendEmailMSvrOid
        End Get
        Set(ByVal Value As Integer)
            aSendEmailMSvrOid = Value
        End Set
    End Property

    Public Property SendSMS() As Boolean
        Get
            Return aSendSMS
        End Get
        Set(ByVal Value As Boolean)
            aSendSMS = Value
        End Set
    End Property

    Public Property TransmissionGpName() As String
        Get
            Return aTransmissionGpName
        End Get
        Set(ByVal Value As String)
            aTransmissionGpName = Value
        End Set
    End Property

    Public Property IsDefault() As Boolean
        Get
            Return anIsDefault
        End Get
        Set(ByVal Value As Boolean)
            anIsDefault = Value
        End Set
    End Property

    Public Property SuccessTransReport() As Boolean
        Get
            Return aSuccessTransReport
        End Get
        Set(ByVal Value As Boolean)
            aSuccessTransReport = Value
        End Set
    End Property

    Public Property SuccessTransReportMSvrOid() As Integer
        Get
            Return aSuccessTransReportMSvrOid
        End Get
        Set(ByVal Value As Integer)
            aSuccessTransReportMSvrOid = Value
        End Set
    End Property

    Public Property PreConcat() As Boolean
        Get
            Return aPreConcat
        End Get
        Set(ByVal Value As Boolean)
            aPreConcat = Value
        End Set
    End Property

    Public Property PostConcat() As Boolean
        Get
            Return aPostConcat
        End Get
        Set(ByVal Value As Boolean)
            aPostConcat = Value
        End Set
    End Property

    Public Property PreConcatMessage() As String
        Get
            Return aPreConcatMessage
        End Get
        Set(ByVal Value As String)
            aPreConcatMessage = Value
        End Set
    End Property

    Public Property PreConcatMessageHtml() As String
        Get
            Return aPreConcatMessageHtml
        End Get
        Set(ByVal Value As String)
            aPreConcatMessageHtml = Value
        End Set
    End Property

    Public Property PostConcatMessage() As String
        Get
            Return aPostConcatMessage
        End Get
        Set(ByVal Value As String)
            aPostConcatMessage = Value
        End Set
    End Property

    Public Property PostConcatMessageHtml() As String
        Get
            Return aPostConcatMessageHtml
        End Get
        Set(ByVal Value As String)
            aPostConcatMessageHtml = Value
        End Set
    End Property

    Public Property ReplaceWords() As Boolean
        Get
            Return aReplaceWords
        End Get
        Set(ByVal Value As Boolean)
            aReplaceWords = Value
        End Set
    End Property

    Public Property SendBodyTextOnly() As Boolean
        Get
            Return aSendBodyTextOnly
        End Get
        Set(ByVal Value As Boolean)
            aSendBodyTextOnly = Value
        End Set
    End Property

    Public Property SendFailToServer() As Boolean
        Get
            Return aSendFailToServer
        End Get
        Set(ByVal Value As Boolean)
            aSendFailToServer = Value
        End Set
    End Property

    Public Property SendFailToServerMSvrOid() As Integer
        Get
            Return aSendFailToServerMSvrOid
        End Get
        Set(ByVal Value As Integer)
            aSendFailToServerMSvrOid = Value
        End Set
    End Property

    Public Property FailureTransReport() As Boolean
        Get
            Return aFailureTransReport
        End Get
        Set(ByVal Value As Boolean)
            aFailureTransReport = Value
        End Set
    End Property

    Public Property FailureTransReportMSvrOid() As Integer
        Get
            Return aFailureTransReportMSvrOid
        End Get
        Set(ByVal Value As Integer)
            aFailureTransReportMSvrOid = Value
        End Set
    End Property

    Public Property FailureRetries() As Integer
        Get
            Return aFailureRetries
        End Get
        Set(ByVal Value As Integer)
            aFailureRetries = Value
        End Set
    End Property

    Public Property AutoDelete() As Boolean
        Get
            Return aAutoDelete
        End Get
        Set(ByVal Value As Boolean)
            aAutoDelete = Value
        End Set
    End Property

    ''' <summary>
    ''' Hours and minutes are kept separately and combined only by AutoDeleteTotalMin; neither
    ''' setter limits the range.
    ''' </summary>
    Public Property AutoDeleteHour() As Integer
        Get
            Return aAutoDeleteHour
        End Get
        Set(ByVal Value As Integer)
            ' CInt on a value already typed Integer returns it unchanged, so this is a plain
            ' store.
            aAutoDeleteHour = CInt(Value)
        End Set
    End Property

    ''' <summary>
    ''' Setting the minutes does not change AutoDelete; the flag and its timing are independent.
    ''' </summary>
    Public Property AutoDeleteMin() As Integer
        Get
            Return aAutoDeleteMin
        End Get
        Set(ByVal Value As Integer)
            aAutoDeleteMin = CInt(Value)
        End Set
    End Property

    ''' <summary>
    ''' Converts the stored hours and minutes to minutes: 2 and 30 give 150. A minute value above 59
    ''' is not carried, so 1 and 75 give 135, the same total as 2 and 15.
    ''' </summary>
    Public ReadOnly Property AutoDeleteTotalMin() As Integer
        Get
            ' With the default overflow checking, a product beyond the Integer range throws
            ' OverflowException rather than wrapping.
            Return aAutoDeleteHour * 60 + aAutoDeleteMin
        End Get
    End Property

    ''' <summary>
    ''' Retry hours and minutes follow the same pattern as the auto-delete pair and are combined by
    ''' AutoRetryTotalMin.
    ''' </summary>
    Public Property RetryHour() As Integer
        Get
            Return aRetryHour
        End Get
        Set(ByVal Value As Integer)
            aRetryHour = CInt(Value)
        End Set
    End Property

    Public Property RetryMin() As Integer
        Get
            Return aRetryMin
        End Get
        Set(ByVal Value As Integer)
            aRetryMin = CInt(Value)
        End Set
    End Property

    ''' <summary>
    ''' Same formula as AutoDeleteTotalMin: 1 hour and 5 minutes give 65, and a fresh object reports
    ''' 0.
    ''' </summary>
    Public ReadOnly Property AutoRetryTotalMin() As Integer
        Get
            Return aRetryHour * 60 + aRetryMin
        End Get
    End Property

    ''' <summary>
    ''' Stored as a bare Integer; what each value means is decided by the code that reads it, not
    ''' here.
    ''' </summary>
    Public Property SendMethod() As Integer
        Get
            Return aSendMethod
        End Get
        Set(ByVal Value As Integer)
            aSendMethod = Value
        End Set
    End Property

    ''' <summary>
    ''' Also an uninterpreted Integer, 0 until set.
    ''' </summary>
    Public Property SendModem() As Integer
        Get
            Return aSendModem
        End Get
        Set(ByVal Value As Integer)
            aSendModem = Value
        End Set
    End Property
    Public Property ReplWordSubj() As Boolean
        Get
            Return aReplWordSubj
        End Get
        Set(ByVal Value As Boolean)
            aReplWordSubj = Value
        End Set
    End Property

    Public Property ReplWordSubjText() As String
        Get
            Return aReplWordSubjText
        End Get
        Set(ByVal Value As String)
            aReplWordSubjText = Value
        End Set
    End Property

    Public Property PreConcatSubj() As Boolean
        Get
            Return aPreConcatSubj
        End Get
        Set(ByVal Value As Boolean)
            aPreConcatSubj = Value
        End Set
    End Property

    Public Property PreConcatSubjText() As String
        Get
            Return aPreConcatSubjText
        End Get
        Set(ByVal Value As String)
            aPreConcatSubjText = Value
        End Set
    End Property

    Public Property PostConcatSubj() As Boolean
        Get
            Return aPostConcatSubj
        End Get
        Set(ByVal Value As Boolean)
            aPostConcatSubj = Value
        End Set
    End Property

    Public Property PostConcatSubjText() As String
        Get
            Return aPostConcatSubjText
        End Get
        Set(ByVal Value As String)
            aPostConcatSubjText = Value
        End Set
    End Property

    Public Property ReplaceRecipChar() As Boolean
        Get
            Return aReplaceRecipChar
        End Get
        Set(ByVal Value As Boolean)
            aReplaceRecipChar = Value
        End Set
    End Property

    Public Property ReplaceRecipCharText() As String
        Get
            Return aReplaceRecipCharText
        End Get
        Set(ByVal Value As String)
            aReplaceRecipCharText = Value
        End Set
    End Property

    Public Property PrefixRecip() As Boolean
        Get
            Return aPrefixRecip
        End Get
        Set(ByVal Value As Boolean)
            aPrefixRecip = Value
        End Set
    End Property

    Public Property PrefixRecipText() As String
        Get
            Return aPrefixRecipText
        End Get
        Set(ByVal Value As String)
            aPrefixRecipText = Value
        End Set
    End Property

    Public Property SuffixRecip() As Boolean
        Get
            Return aSuffixRecip
        End Get
        Set(ByVal Value As Boolean)
            aSuffixRecip = Value
        End Set
    End Property

    Public Property SuffixRecipText() As String
        Get
            Return aSuffixRecipText
        End Get
        Set(ByVal Value As String)
            aSuffixRecipText = Value
        End Set
    End Property

    Public Property ReplDomain() As Boolean
        Get
            Return aReplDomain
        End Get
        Set(ByVal Value As Boolean)
            aReplDomain = Value
        End Set
    End Property

    Public Property ReplDomainText() As String
        Get
            Return aReplDomainText
        End Get
        Set(ByVal Value As String)
            aReplDomainText = Value
        End Set
    End Property

End Class
