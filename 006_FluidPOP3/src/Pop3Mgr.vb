Imports System.IO
Imports System.Net.Sockets
Imports System.Text

Public Class Pop3Mgr
    Private aEmailList As Collection
    Private aSessionLog As String = ""
    Private aExceptionLog As String = ""

    Public Property EmailList() As Collection
        Get
            Return aEmailList
        End Get
        Set(ByVal value As Collection)
            aEmailList = value
        End Set
    End Property

    Public Property SessionLog() As String
        Get
            Return aSessionLog
        End Get
        Set(ByVal value As String)
            aSessionLog = value
        End Set
    End Property

    Public Property ExceptionLog() As String
        Get
            Return aExceptionLog
        End Get
        Set(ByVal value As String)
            aExceptionLog = value
        End Set
    End Property

    ''' <summary>
    ''' Returns False if the server answers USER, PASS or DELE with "-ERR" or if any exception
    ''' occurs, and True once QUIT has been sent; retrieved messages end up in EmailList, a
    ''' Collection indexed from 1.
    ''' </summary>
    Public Function ConnectPOP3Svr(ByVal svr As String, ByVal port As Integer, ByVal username As String, ByVal password As String, ByVal canDelete As Boolean) As Boolean
        Dim tcpclnt As New TcpClient
        Try
            Dim s As String
            tcpclnt.Connect(svr, port)
            Dim networkstrm As NetworkStream = tcpclnt.GetStream
            Dim streamreader As StreamReader = New StreamReader(networkstrm)

            ' Assigning rather than appending restarts the session log with the server greeting on
            ' each call.
            aSessionLog = streamreader.ReadLine & vbCrLf
            Dim obuf(1023) As Byte
            Dim enc As New System.Text.ASCIIEncoding
            obuf = enc.GetBytes("USER " & username & vbCrLf)
            networkstrm.Write(obuf, 0, obuf.Length)
            s = streamreader.ReadLine
            ' Only the server replies to USER and PASS are logged, not the commands, so the
            ' password text never enters the log.
            aSessionLog &= s & vbCrLf
            If s.StartsWith("-ERR") Then
                Return False
            End If

            obuf = enc.GetBytes("PASS " & password & vbCrLf)
            networkstrm.Write(obuf, 0, obuf.Length)
            s = streamreader.ReadLine
            aSessionLog &= s & vbCrLf
            If s.StartsWith("-ERR") Then
                Return False
            End If

            obuf = enc.GetBytes("LIST" & vbCrLf)
            networkstrm.Write(obuf, 0, obuf.Length)

            Dim stuff As String
            Dim splitstring() As String
            Dim list As New Collection
            ' Reads the LIST reply until the lone "." line; lines containing "OK" are skipped, and
            ' each other line yields its first token, so "2 1450" adds message number "2".
            Do
                stuff = streamreader.ReadLine
                ' "." indicates end of list
                If stuff = "." Then
                    Exit Do
                ElseIf (stuff.Contains("OK")) Then
                Else
                    splitstring = Split(stuff, " ", , CompareMethod.Binary)
                    list.Add(splitstring(0))
                    aSessionLog &= stuff & vbCrLf
                End If
            Loop
            Dim line As String = ""
            Dim colMail As New Collection

            For i As Integer = 1 To list.Count
                aSessionLog += "RETR " & list.Item(i) & vbCrLf
                obuf = enc.GetBytes("RETR " & list.Item(i) & vbCrLf)
                networkstrm.Write(obuf, 0, obuf.Length)
                ' Consumes the RETR status line; the loop below starts because that line is not
                ' ".", then gathers the message lines until the terminating "." without storing
                ' it.
                stuff = streamreader.ReadLine
                Do While stuff <> "."
                    stuff = streamreader.ReadLine
                    If stuff <> "." Then line &= stuff & vbCrLf
                Loop
                colMail.Add(line)
                line = ""
                ' Each message is marked for deletion right after it is retrieved, and a "-ERR"
                ' reply ends the call before EmailList is set or QUIT is sent.
                If canDelete Then
                    obuf = enc.GetBytes("DELE " & list.Item(i) & vbCrLf)
                    networkstrm.Write(obuf, 0, obuf.Length)
                    s = streamreader.ReadLine
                    aSessionLog &= s & vbCrLf
                    If s.StartsWith("-ERR") Then
                        Return False
                    End If
                End If

            Next
            list = Nothing
            EmailList = colMail
            obuf = enc.GetBytes("QUIT" & vbCrLf)
            networkstrm.Write(obuf, 0, obuf.Length)
            aSessionLog &= streamreader.ReadLine & vbCrLf
        Catch e As Exception
            ' Only the message text is kept, overwriting any earlier exception entry.
            aExceptionLog = e.Message
            Return False
        End Try
        Return True
    End Function
End Class
