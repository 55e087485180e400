Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

''' <summary>A one-session line server on 127.0.0.1: greets, answers each line it gets through inAnswer
''' (Nothing: no answer) and keeps the lines; the session ends at QUIT.</summary>
Friend Class LineResponder
    ''' <summary>
    ''' Port 0 lets the system pick a free loopback port; Port reads it back for the code under
    ''' test.
    ''' </summary>
    Private ReadOnly aListener As New TcpListener(IPAddress.Loopback, 0)
    ''' <summary>
    ''' A background thread, so a session that never ends does not keep the test process alive.
    ''' </summary>
    Private ReadOnly aThread As Thread
    ''' <summary>
    ''' Filled on the server thread; Text reads it only after joining that thread.
    ''' </summary>
    Public ReadOnly Lines As New List(Of String)

    Public Sub New(ByVal inGreeting As String, ByVal inAnswer As Func(Of String, String))
        ' Listening starts before the constructor returns, so a client can connect as soon as Port
        ' is read.
        aListener.Start()
        aThread = New Thread(Sub() Serve(inGreeting, inAnswer)) With {.IsBackground = True}
        aThread.Start()
    End Sub

    Public ReadOnly Property Port As Integer
        Get
            Return CType(aListener.LocalEndpoint, IPEndPoint).Port
        End Get
    End Property

    ''' <summary>
    ''' Accepts a single client, greets it, then records each line and writes inAnswer's reply; it
    ''' stops on QUIT or when the client closes, then stops the listener, so each responder serves
    ''' one session.
    ''' </summary>
    Private Sub Serve(ByVal inGreeting As String, ByVal inAnswer As Func(Of String, String))
        Using aClient As TcpClient = aListener.AcceptTcpClient(), aStream As NetworkStream = aClient.GetStream()
            Dim aReader As New StreamReader(aStream)
            Dim aWriter As New StreamWriter(aStream) With {.NewLine = vbCrLf, .AutoFlush = True}
            aWriter.WriteLine(inGreeting)
            Dim aLine As String
            Do
                aLine = aReader.ReadLine()
                If aLine Is Nothing Then Exit Do
                Lines.Add(aLine)
                Dim aReply As String = inAnswer(aLine)
                ' A reply with embedded CRLFs goes out as several protocol lines, which is how the
                ' POP3 multi-line answers are sent.
                If aReply IsNot Nothing Then aWriter.WriteLine(aReply)
            Loop Until aLine = "QUIT"
        End Using
        aListener.Stop()
    End Sub

    Public Function Text() As String
        ' Waits up to 10 seconds for the session to end, then joins the recorded lines with LF.
        aThread.Join(10000)
        Return String.Join(vbLf, Lines)
    End Function

    ''' <summary>An SMTP server that takes every mail.</summary>
    Public Shared Function Smtp() As LineResponder
        ' Kept across calls by the lambda: True between DATA and the lone dot.
        Dim aInData As Boolean = False
        Return New LineResponder("220 ready", Function(aLine)
                                                  If aInData Then
                                                      ' Example: DATA gets 354 and sets the flag; header
                                                      ' and body lines get no reply; the line "." clears
                                                      ' it and gets 250 queued.
                                                      aInData = aLine <> "."
                                                      Return If(aInData, Nothing, "250 queued")
                                                  End If
                                                  aInData = aLine = "DATA"
                                                  ' Outside DATA, QUIT gets 221 and any other command
                                                  ' gets 250.
                                                  Return If(aInData, "354 go on", If(aLine = "QUIT", "221 bye", "250 OK"))
                                              End Function)
    End Function

    ''' <summary>A POP3 server holding one mail.</summary>
    Public Shared Function Pop3(ByVal inMail As String) As LineResponder
        Return New LineResponder("+OK ready", Function(aLine)
                                                  ' LIST reports one message, sized as the mail's
                                                  ' character count, ended by the "." line.
                                                  If aLine = "LIST" Then Return "+OK" & vbCrLf & "1 " & inMail.Length & vbCrLf & "."
                                                  If aLine.StartsWith("RETR") Then Return "+OK" & vbCrLf & inMail & vbCrLf & "."
                                                  ' USER, PASS, DELE, QUIT and any other line get a
                                                  ' plain +OK.
                                                  Return "+OK"
                                              End Function)
    End Function
End Class
