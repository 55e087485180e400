Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Xunit

Public Class Pop3MgrTests

    ''' <summary>A one-session POP3 responder on 127.0.0.1 holding two messages; it records the commands it got.</summary>
    Private Class Pop3Responder
        Private ReadOnly aListener As New TcpListener(IPAddress.Loopback, 0)
        Private ReadOnly aThread As Thread
        Public ReadOnly Commands As New List(Of String)
        Private ReadOnly aMessages As String() = {"Subject: first" & vbCrLf & vbCrLf & "one", "Subject: second" & vbCrLf & vbCrLf & "two"}

        Public Sub New(ByVal inPassword As String)
            aListener.Start()
            aThread = New Thread(Sub() Serve(inPassword)) With {.IsBackground = True}
            aThread.Start()
        End Sub

        Public ReadOnly Property Port As Integer
            Get
                Return CType(aListener.LocalEndpoint, IPEndPoint).Port
            End Get
        End Property

        Private Sub Serve(ByVal inPassword As String)
            Using aClient As TcpClient = aListener.AcceptTcpClient(), aStream As NetworkStream = aClient.GetStream()
                Dim aReader As New StreamReader(aStream)
                Dim aWriter As New StreamWriter(aStream) With {.NewLine = vbCrLf, .AutoFlush = True}
                aWriter.WriteLine("+OK ready")
                Do
                    Dim aLine As String = aReader.ReadLine()
                    If aLine Is Nothing Then Exit Do
                    Commands.Add(aLine)
                    Dim aArg As String = If(aLine.Contains(" "), aLine.Substring(aLine.IndexOf(" ") + 1), "")
                    Select Case aLine.Split(" "c)(0)
                        Case "PASS"
                            aWriter.WriteLine(If(aArg = inPassword, "+OK logged in", "-ERR invalid password"))
                        Case "LIST"
                            aWriter.WriteLine("+OK 2 messages")
                            aWriter.WriteLine("1 30")
                            aWriter.WriteLine("2 31")
                            aWriter.WriteLine(".")
                        Case "RETR"
                            aWriter.WriteLine("+OK")
                            aWriter.WriteLine(aMessages(CInt(aArg) - 1))
                            aWriter.WriteLine(".")
                        Case "QUIT"
                            aWriter.WriteLine("+OK bye")
                            Exit Do
                        Case Else
                            aWriter.WriteLine("+OK")
                    End Select
                Loop
            End Using
            aListener.Stop()
        End Sub

        Public Sub WaitEnd()
            aThread.Join(5000)
        End Sub
    End Class

    <Fact>
    Public Sub ConnectPOP3SvrDownloadsAllAndDeletesOnlyWhenAsked()
        For Each aDelete As Boolean In {False, True}
            Dim aServer As New Pop3Responder("secret")
            Dim aMgr As New Pop3Mgr

            Assert.True(aMgr.ConnectPOP3Svr("127.0.0.1", aServer.Port, "joe", "secret", aDelete))
            aServer.WaitEnd()

            Assert.Equal(2, aMgr.EmailList.Count)
            Assert.Contains("Subject: first", aMgr.EmailList(1))
            Assert.Contains("two", aMgr.EmailList(2))
            Assert.Equal(If(aDelete, {"DELE 1", "DELE 2"}, New String() {}), aServer.Commands.Where(Function(c) c.StartsWith("DELE")).ToArray())
        Next
    End Sub

    <Fact>
    Public Sub ConnectPOP3SvrReportsRefusedPassword()
        Dim aServer As New Pop3Responder("secret")
        Dim aMgr As New Pop3Mgr

        Assert.False(aMgr.ConnectPOP3Svr("127.0.0.1", aServer.Port, "joe", "wrong", True))
        Assert.Contains("-ERR invalid password", aMgr.SessionLog)
        Assert.Null(aMgr.EmailList)
    End Sub

End Class
