Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

''' <summary>An SMTP responder on 127.0.0.1: keeps every mail it takes, refuses recipients at refused.test.</summary>
Public Class SmtpResponder
    ''' <summary>
    ''' Port 0 lets the operating system pick a free port, which the constructor reads back.
    ''' </summary>
    Private ReadOnly aListener As New TcpListener(IPAddress.Loopback, 0)
    ''' <summary>
    ''' The queue is concurrent because Serve adds mails on its own thread while tests read them.
    ''' </summary>
    Public ReadOnly Mails As New Concurrent.ConcurrentQueue(Of String)
    Public ReadOnly Port As Integer

    Public Sub New()
        aListener.Start()
        Port = CType(aListener.LocalEndpoint, IPEndPoint).Port
        ' A background thread does not keep the test process alive once the tests end.
        Call New Thread(AddressOf Serve) With {.IsBackground = True}.Start()
    End Sub

    Private Sub Serve()
        Do
            ' Clients are served one at a time: the next AcceptTcpClient runs only after QUIT or a
            ' closed connection.
            Using aClient As TcpClient = aListener.AcceptTcpClient(), aStream As NetworkStream = aClient.GetStream()
                Dim aReader As New StreamReader(aStream)
                Dim aWriter As New StreamWriter(aStream) With {.NewLine = vbCrLf, .AutoFlush = True}
                Try
                    aWriter.WriteLine("220 ready")
                    Dim aLine As String = aReader.ReadLine()
                    Do Until aLine Is Nothing OrElse aLine.ToUpper().StartsWith("QUIT")
                        If aLine.ToUpper().StartsWith("DATA") Then
                            aWriter.WriteLine("354 go on")
                            Dim aMail As New Text.StringBuilder()
                            aLine = aReader.ReadLine()
                            ' The message ends at a line holding only "."; that line itself is not
                            ' kept.
                            Do Until aLine Is Nothing OrElse aLine = "."
                                aMail.AppendLine(aLine)
                                aLine = aReader.ReadLine()
                            Loop
                            Mails.Enqueue(aMail.ToString())
                            aWriter.WriteLine("250 queued")
                        Else
                            ' Every non-DATA command gets 250. The only exception is a line naming
                            ' refused.test, such as RCPT TO for that domain, which gets 550.
                            aWriter.WriteLine(If(aLine.Contains("refused.test"), "550 no such user", "250 ok"))
                        End If
                        aLine = aReader.ReadLine()
                    Loop
                    aWriter.WriteLine("221 bye")
                Catch ex As Exception
                End Try
            End Using
        Loop
    End Sub
End Class
