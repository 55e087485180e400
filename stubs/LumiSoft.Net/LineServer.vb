' Part of the stand-in for LumiSoft.Net's servers: the TCP listener and line I/O that the SMTP and
' POP3 servers share, and the event data of the LumiSoft.Net namespace that the code handles.
Namespace LumiSoft.Net

    Public Class ValidateIP_EventArgs
        Public Property ConnectedIP As String
        Public Property Validated As Boolean = True
    End Class

    Public Class Error_EventArgs
        Public Property Exception As Exception
    End Class

    Public Class Log_EventArgs
        Public Property LogText As String
    End Class

    ''' <summary>Listens on Port while Enabled and runs each client's session on a thread of its own.</summary>
    Public MustInherit Class LineServer
        Implements IDisposable

        Private aListener As TcpListener

        Public Property Port As Integer
        ''' <summary>Milliseconds without input that end a session (the smaller of the two set; 0 is no limit).</summary>
        Public Property SessionIdleTimeOut As Integer
        Public Property CommandIdleTimeOut As Integer
        ''' <summary>Whether each line in and out raises SessionLog.</summary>
        Public Property LogCommands As Boolean
        ''' <summary>Unknown commands after which the session is closed.</summary>
        Public Property MaxBadCommands As Integer = 8

        Public Event SessionLog As EventHandler(Of Log_EventArgs)
        Public Event SysError As EventHandler(Of Error_EventArgs)
        Public Event ValidateIPAddress As EventHandler(Of ValidateIP_EventArgs)

        Public Property Enabled As Boolean
            Get
                Return aListener IsNot Nothing
            End Get
            Set(ByVal value As Boolean)
                If value = Enabled Then Return
                If value Then
                    aListener = New TcpListener(IPAddress.Any, Port)
                    aListener.Start()
                    Call New Thread(AddressOf AcceptLoop) With {.IsBackground = True}.Start(aListener)
                Else
                    aListener.Stop()
                    aListener = Nothing
                End If
            End Set
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            Enabled = False
        End Sub

        Private Sub AcceptLoop(ByVal inListener As Object)
            Try
                Do
                    Call New Thread(AddressOf RunSession) With {.IsBackground = True}.Start(CType(inListener, TcpListener).AcceptTcpClient())
                Loop
            Catch ex As Exception
                ' The listener was stopped.
            End Try
        End Sub

        Private Sub RunSession(ByVal inClient As Object)
            Using aClient As TcpClient = CType(inClient, TcpClient)
                Try
                    aClient.ReceiveTimeout = If(CommandIdleTimeOut > 0 AndAlso (SessionIdleTimeOut <= 0 OrElse CommandIdleTimeOut < SessionIdleTimeOut), CommandIdleTimeOut, Math.Max(SessionIdleTimeOut, 0))
                    Dim aIP As New ValidateIP_EventArgs With {.ConnectedIP = CType(aClient.Client.RemoteEndPoint, IPEndPoint).Address.ToString()}
                    RaiseEvent ValidateIPAddress(Me, aIP)
                    Dim aConn As New LineConnection(aClient.GetStream(), Me)
                    If aIP.Validated Then Session(aConn) Else aConn.Send(Refusal)
                Catch ex As IOException
                    ' The client went away or stayed idle too long.
                Catch ex As Exception
                    OnSysError(ex)
                End Try
            End Using
        End Sub

        ''' <summary>The reply to a client whose address ValidateIPAddress refused.</summary>
        Friend MustOverride ReadOnly Property Refusal As String

        ''' <summary>Runs the protocol with one client until it quits.</summary>
        Friend MustOverride Sub Session(ByVal c As LineConnection)

        Friend Sub OnSysError(ByVal inEx As Exception)
            RaiseEvent SysError(Me, New Error_EventArgs With {.Exception = inEx})
        End Sub

        Friend Sub Log(ByVal inText As String)
            If LogCommands Then RaiseEvent SessionLog(Me, New Log_EventArgs With {.LogText = inText})
        End Sub
    End Class

    ''' <summary>One client's CRLF lines; Latin-1 keeps each byte as one character.</summary>
    Friend Class LineConnection
        Private Shared ReadOnly Latin1 As Encoding = Encoding.GetEncoding(28591)
        Private ReadOnly aReader As StreamReader
        Private ReadOnly aWriter As StreamWriter
        Private ReadOnly aServer As LineServer
        Private aBadCommands As Integer

        Public Sub New(ByVal inStream As Stream, ByVal inServer As LineServer)
            aReader = New StreamReader(inStream, Latin1)
            aWriter = New StreamWriter(inStream, Latin1) With {.NewLine = vbCrLf, .AutoFlush = True}
            aServer = inServer
        End Sub

        ''' <summary>The next line, Nothing when the client has closed.</summary>
        Public Function ReadLine() As String
            ReadLine = aReader.ReadLine()
            aServer.Log("<< " & ReadLine)
        End Function

        Public Sub Send(ByVal inLine As String)
            aServer.Log(">> " & inLine)
            aWriter.WriteLine(inLine)
        End Sub

        ''' <summary>Sends inLine, then returns the client's answer.</summary>
        Public Function Ask(ByVal inLine As String) As String
            Send(inLine)
            Return ReadLine()
        End Function

        ''' <summary>Counts an unknown command; True once more than MaxBadCommands were sent.</summary>
        Public Function TooManyBad() As Boolean
            aBadCommands += 1
            Return aBadCommands > aServer.MaxBadCommands
        End Function

        ''' <summary>Reads lines up to a lone ".", without the dot-stuffing, as the bytes sent.</summary>
        Public Function ReadData() As MemoryStream
            Dim aText As New StringBuilder()
            Dim aLine As String = aReader.ReadLine()
            While aLine IsNot Nothing AndAlso aLine <> "."
                aText.Append(If(aLine.StartsWith("."), aLine.Substring(1), aLine)).Append(vbCrLf)
                aLine = aReader.ReadLine()
            End While
            Return New MemoryStream(Latin1.GetBytes(aText.ToString()))
        End Function

        ''' <summary>Sends inData as lines, dot-stuffed, ended by a lone ".".</summary>
        Public Sub SendData(ByVal inData As Byte())
            For Each aLine As String In Latin1.GetString(inData).Replace(vbCrLf, vbLf).TrimEnd(ControlChars.Lf).Split(ControlChars.Lf)
                aWriter.WriteLine(If(aLine.StartsWith("."), "." & aLine, aLine))
            Next
            aWriter.WriteLine(".")
        End Sub
    End Class

End Namespace
