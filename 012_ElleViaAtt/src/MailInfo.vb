' Holds the details of one email job as plain settable properties, with no logic of its own.
' QueueMgr fills an instance from a queued database row, or builds a new one for a notice email,
' and then passes it to DoNotice and QueueEmail. The fields cover the message, its attachment, the
' source file the job came from, the destination server and port, and the retry and schedule
' settings.
Option Explicit On

Public Class MailInfo

    ''' <summary>
    ''' Every string field starts as an empty string, so an instance that was never filled reports
    ''' blank values rather than Nothing.
    ''' </summary>
    Private aSenderEmail As String = ""
    Private aSenderName As String = ""
    Private aRecipientEmail As String = ""
    Private aSubject As String = ""
    Private aBody As String = ""
    ''' <summary>
    ''' AttPath is the file that is read for the attachment, while AttName is the file name shown to
    ''' the recipient. DoNotice sets both from the source file when a notice should carry that file.
    ''' </summary>
    Private aAttPath As String = ""
    Private aAttName As String = ""

    ''' <summary>
    ''' DoNotice copies and deletes the file at SrcFilePath, and uses SrcFileName to build the
    ''' target path in the success or failure folder.
    ''' </summary>
    Private aSrcFileName As String = ""
    Private aSrcFilePath As String = ""

    Private aDestServer As String = ""
    ''' <summary>
    ''' The port has no initializer, so it is 0 until it is set.
    ''' </summary>
    Private aDestPort As Integer

    ''' <summary>
    ''' Both retry values stay 0 until they are set; GetNoticeMailInfo fills them from the
    ''' application settings.
    ''' </summary>
    Private aTotalTries As Integer = 0
    Private aRetryInterval As Integer = 0
    Private aSendAtt As Boolean = True
    ''' <summary>
    ''' This literal gives only a time, so the date part is 1 January 0001 and the value equals
    ''' DateTime.MinValue. GetNoticeMailInfo replaces it with Now.
    ''' </summary>
    Private aScheduleDate As DateTime = #12:00:00 AM#


    Public Property SenderEmail() As String
        Get
            Return aSenderEmail
        End Get
        Set(ByVal value As String)
            aSenderEmail = value
        End Set
    End Property

    Public Property SenderName() As String
        Get
            Return aSenderName
        End Get
        Set(ByVal value As String)
            aSenderName = value
        End Set
    End Property

    Public Property RecipientEmail() As String
        Get
            Return aRecipientEmail
        End Get
        Set(ByVal value As String)
            aRecipientEmail = value
        End Set
    End Property

    Public Property Subject() As String
        Get
            Return aSubject
        End Get
        Set(ByVal value As String)
            aSubject = value
        End Set
    End Property


    Public Property Body() As String
        Get
            Return aBody
        End Get
        Set(ByVal value As String)
            aBody = value
        End Set
    End Property

    Public Property AttPath() As String
        Get
            Return aAttPath
        End Get
        Set(ByVal value As String)
            aAttPath = value
        End Set
    End Property

    Public Property AttName() As String
        Get
            Return aAttName
        End Get
        Set(ByVal value As String)
            aAttName = value
        End Set
    End Property

    Public Property SrcFileName() As String
        Get
            Return aSrcFileName
        End Get
        Set(ByVal value As String)
            aSrcFileName = value
        End Set
    End Property

    Public Property SrcFilePath() As String
        Get
            Return aSrcFilePath
        End Get
        Set(ByVal value As String)
            aSrcFilePath = value
        End Set
    End Property

    Public Property DestServer() As String
        Get
            Return aDestServer
        End Get
        Set(ByVal value As String)
            aDestServer = value
        End Set
    End Property

    ''' <summary>
    ''' ProcDone assigns this property from a database value through implicit conversion, which is
    ''' allowed there because Option Strict is not on in that file.
    ''' </summary>
    Public Property DestPort() As Integer
        Get
            Return aDestPort
        End Get
        Set(ByVal value As Integer)
            aDestPort = value
        End Set
    End Property

    Public Property TotalTries() As Integer
        Get
            Return aTotalTries
        End Get
        Set(ByVal value As Integer)
            aTotalTries = value
        End Set
    End Property

    Public Property RetryInterval() As Integer
        Get
            Return aRetryInterval
        End Get
        Set(ByVal value As Integer)
            aRetryInterval = value
        End Set
    End Property

    Public Property ScheduleDate() As DateTime
        Get
            Return aScheduleDate
        End Get
        Set(ByVal value As DateTime)
            aScheduleDate = value
        End Set
    End Property

    Public Property SendAtt() As Boolean
        Get
            Return aSendAtt
        End Get
        Set(ByVal value As Boolean)
            aSendAtt = value
        End Set
    End Property

End Class
