' Stand-in for the GSM-modem SMS library mCore (class mCore.SMS and its inbox), with the members the
' code calls. The modem on Port is the folder <application folder>/modem/<Port> (Port itself when it is
' a full path): Connect fails when that folder is missing (no modem there); a sent SMS is written as a
' file into its outbox/ (first line the phone number, then the text); each file put into its inbox/
' (the same form) is a received SMS.
Namespace mCore

    Public Class License
        Public Property Company As String
        Public Property LicenseType As String
        Public Property Key As String
    End Class

    Public Class SMS
        Public ReadOnly Property License As New License
        Public ReadOnly Property Inbox As New Inbox(Me)
        Public Property Port As String = "COM1"
        Public Property BaudRate As Integer
        Public Property DataBits As Integer
        Public Property Parity As String
        Public Property StopBits As String
        Public Property FlowControl As Integer
        Public Property PIN As String
        Public ReadOnly Property IsConnected As Boolean

        Friend ReadOnly Property Folder As String
            Get
                Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "modem", Port)
            End Get
        End Property

        Public Sub Connect()
            If Not Directory.Exists(Folder) Then Throw New IOException("No modem answers on port " & Port & " (" & Folder & ").")
            Directory.CreateDirectory(Path.Combine(Folder, "inbox"))
            Directory.CreateDirectory(Path.Combine(Folder, "outbox"))
            _IsConnected = True
        End Sub

        Public Sub Disconnect()
            _IsConnected = False
        End Sub

        ''' <summary>Sends one SMS; returns its reference (the outbox file name).</summary>
        Public Function SendSMS(ByVal Phone As String, ByVal Text As String) As String
            If Not IsConnected Then Throw New InvalidOperationException("The modem is not connected.")
            If Phone.Trim() = "" Then Throw New ArgumentException("No phone number.")
            Dim aName As String = Now.ToString("yyyyMMddHHmmssfff") & "-" & Guid.NewGuid().ToString("N").Substring(0, 8) & ".sms"
            File.WriteAllText(Path.Combine(Folder, "outbox", aName), Phone & vbCrLf & Text)
            Return aName
        End Function
    End Class

    Public Class Message
        Public Property Phone As String
        Public Property Text As String
        Public Property TimeStamp As DateTime
        Friend FilePath As String
    End Class

    ''' <summary>The SMS in the modem's memory as last read by Refresh, numbered from 1.</summary>
    Public Class Inbox
        Private ReadOnly aSMS As SMS
        Private aList As New List(Of Message)

        Friend Sub New(ByVal inSMS As SMS)
            aSMS = inSMS
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return aList.Count
            End Get
        End Property

        Public ReadOnly Property Message(ByVal Index As Integer) As Message
            Get
                Return aList(Index - 1)
            End Get
        End Property

        Public Sub Refresh()
            If Not aSMS.IsConnected Then Throw New InvalidOperationException("The modem is not connected.")
            aList = New List(Of Message)
            Dim aFiles As String() = Directory.GetFiles(Path.Combine(aSMS.Folder, "inbox"))
            Array.Sort(aFiles)
            For Each aFile As String In aFiles
                Dim aText As String = File.ReadAllText(aFile)
                Dim aBreak As Integer = aText.IndexOf(vbLf)
                If aBreak < 0 Then aBreak = aText.Length
                aList.Add(New Message With {.Phone = aText.Substring(0, aBreak).Trim(),
                    .Text = aText.Substring(Math.Min(aBreak + 1, aText.Length)).TrimEnd(), .TimeStamp = File.GetLastWriteTime(aFile), .FilePath = aFile})
            Next
        End Sub

        ''' <summary>Deletes the SMS with this number from the modem's memory (the numbers of the others stay).</summary>
        Public Sub Delete(ByVal Index As Integer)
            File.Delete(aList(Index - 1).FilePath)
        End Sub
    End Class

End Namespace
