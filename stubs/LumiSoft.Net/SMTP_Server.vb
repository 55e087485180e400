' Part of the stand-in for LumiSoft.Net: an SMTP server (EHLO/HELO, AUTH LOGIN and PLAIN, MAIL,
' RCPT, DATA, RSET, NOOP, QUIT) that raises the events the code handles, with their data.
Namespace LumiSoft.Net.SMTP.Server

    ''' <summary>
    ''' In this stub the session records only whether AUTH succeeded, while LumiSoft's SMTP session
    ''' object also exposes details of the connection, such as its remote end point.
    ''' </summary>
    Public Class SMTP_Session
        Public Property Authenticated As Boolean
    End Class

    Public Class ValidateSender_EventArgs
        Public Property MailFrom As String
        Public Property Validated As Boolean = True
    End Class

    Public Class ValidateRecipient_EventArgs
        Public Property MailTo As String
        Public Property Validated As Boolean = True
    End Class

    Public Class ValidateMailboxSize_EventArgs
        ''' <summary>The size the client declared with MAIL FROM (SIZE=), 0 if none.</summary>
        Public Property MessageSize As Long
        Public Property IsValid As Boolean = True
    End Class

    Public Class AuthUser_EventArgs
        Public Property UserName As String
        Public Property PasswData As String
        Public Property Validated As Boolean
    End Class

    Public Class NewMail_EventArgs
        Public Property Session As SMTP_Session
        Public Property MailFrom As String
        Public Property MailTo As String()
        ''' <summary>The message as received, at position 0.</summary>
        Public Property MessageStream As MemoryStream
    End Class

    Public Class SMTP_Server
        Inherits LineServer

        ''' <summary>Largest message accepted, in bytes; 0 is no limit.</summary>
        Public Property MaxMessageSize As Integer = 1000000
        Public Property MaxRecipients As Integer = 100

        Public Event ValidateMailFrom As EventHandler(Of ValidateSender_EventArgs)
        Public Event ValidateMailTo As EventHandler(Of ValidateRecipient_EventArgs)
        Public Event ValidateMailboxSize As EventHandler(Of ValidateMailboxSize_EventArgs)
        Public Event AuthUser As EventHandler(Of AuthUser_EventArgs)
        Public Event StoreMessage As EventHandler(Of NewMail_EventArgs)

        Friend Overrides ReadOnly Property Refusal As String
            Get
                Return "421 Access denied"
            End Get
        End Property

        Friend Overrides Sub Session(ByVal c As LineConnection)
            Dim aSession As New SMTP_Session
            Dim aFrom As String = Nothing
            Dim aSize As Long
            Dim aTo As New List(Of String)
            c.Send("220 " & Dns.GetHostName() & " ESMTP ready")
            Do
                Dim aLine As String = c.ReadLine()
                If aLine Is Nothing Then Return
                Dim aCmd As String = aLine.Split(" "c)(0).ToUpperInvariant()
                Dim aArg As String = Mid(aLine, aCmd.Length + 2)
                Select Case aCmd
                    Case "HELO"
                        c.Send("250 " & Dns.GetHostName())
                    Case "EHLO"
                        c.Send("250-" & Dns.GetHostName())
                        c.Send("250-AUTH LOGIN PLAIN")
                        c.Send("250 SIZE " & MaxMessageSize)
                    Case "AUTH"
                        aSession.Authenticated = Auth(c, aArg)
                    Case "MAIL"
                        aFrom = Address(aArg, "FROM")
                        aTo.Clear()
                        aSize = CLng(Val(Regex.Match(aArg, "SIZE=(\d+)", RegexOptions.IgnoreCase).Groups(1).Value))
                        If aFrom Is Nothing Then
                            c.Send("501 Syntax: MAIL FROM:<address>")
                            Continue Do
                        End If
                        Dim e As New ValidateSender_EventArgs With {.MailFrom = aFrom}
                        RaiseEvent ValidateMailFrom(Me, e)
                        If Not e.Validated Then aFrom = Nothing
                        c.Send(If(aFrom Is Nothing, "550 Sender refused", If(MaxMessageSize > 0 AndAlso aSize > MaxMessageSize, "552 Message too big", "250 OK")))
                    Case "RCPT"
                        Dim aRcpt As String = Address(aArg, "TO")
                        If aFrom Is Nothing Then
                            c.Send("503 MAIL first")
                        ElseIf aRcpt Is Nothing Then
                            c.Send("501 Syntax: RCPT TO:<address>")
                        ElseIf aTo.Count >= MaxRecipients Then
                            c.Send("452 Too many recipients")
                        Else
                            Dim e As New ValidateRecipient_EventArgs With {.MailTo = aRcpt}
                            RaiseEvent ValidateMailTo(Me, e)
                            Dim eSize As New ValidateMailboxSize_EventArgs With {.MessageSize = aSize}
                            If e.Validated Then RaiseEvent ValidateMailboxSize(Me, eSize)
                            If e.Validated AndAlso eSize.IsValid Then aTo.Add(aRcpt)
                            c.Send(If(Not e.Validated, "550 Recipient refused", If(eSize.IsValid, "250 OK", "552 Mailbox full")))
                        End If
                    Case "DATA"
                        If aTo.Count = 0 Then
                            c.Send("503 RCPT first")
                            Continue Do
                        End If
                        c.Send("354 End data with <CRLF>.<CRLF>")
                        Dim aData As MemoryStream = c.ReadData()
                        If MaxMessageSize > 0 AndAlso aData.Length > MaxMessageSize Then
                            c.Send("552 Message too big")
                        Else
                            Try
                                RaiseEvent StoreMessage(Me, New NewMail_EventArgs With {.Session = aSession, .MailFrom = aFrom, .MailTo = aTo.ToArray(), .MessageStream = aData})
                                c.Send("250 OK")
                            Catch ex As Exception
                                OnSysError(ex)
                                c.Send("451 Message not stored")
                            End Try
                        End If
                        aFrom = Nothing
                        aTo.Clear()
                    Case "RSET"
                        aFrom = Nothing
                        aTo.Clear()
                        c.Send("250 OK")
                    Case "NOOP"
                        c.Send("250 OK")
                    Case "QUIT"
                        c.Send("221 Bye")
                        Return
                    Case Else
                        If c.TooManyBad() Then
                            c.Send("421 Too many bad commands")
                            Return
                        End If
                        c.Send("500 Unknown command")
                End Select
            Loop
        End Sub

        ' The address of "FROM:<a@b>" or "TO:<a@b>" (brackets optional); Nothing when the form is wrong.
        Private Shared Function Address(ByVal inArg As String, ByVal inKey As String) As String
            Dim aMatch As Match = Regex.Match(inArg, "^" & inKey & ":\s*<?([^<>\s]*)>?", RegexOptions.IgnoreCase)
            Return If(aMatch.Success, aMatch.Groups(1).Value, Nothing)
        End Function

        ' AUTH PLAIN or LOGIN, with or without an initial response; raises AuthUser, answers 235 or 535.
        Private Function Auth(ByVal c As LineConnection, ByVal inArg As String) As Boolean
            Dim aArgs As String() = inArg.Split(" "c)
            Dim e As New AuthUser_EventArgs
            Select Case aArgs(0).ToUpperInvariant()
                Case "PLAIN"
                    Dim aFields As String() = Decode(If(aArgs.Length > 1, aArgs(1), c.Ask("334 "))).Split(ChrW(0))
                    e.UserName = aFields(aFields.Length - 2)
                    e.PasswData = aFields(aFields.Length - 1)
                Case "LOGIN"
                    e.UserName = Decode(If(aArgs.Length > 1, aArgs(1), c.Ask("334 VXNlcm5hbWU6")))
                    e.PasswData = Decode(c.Ask("334 UGFzc3dvcmQ6"))
                Case Else
                    c.Send("504 Unknown authentication mechanism")
                    Return False
            End Select
            RaiseEvent AuthUser(Me, e)
            c.Send(If(e.Validated, "235 Authentication successful", "535 Authentication failed"))
            Return e.Validated
        End Function

        Private Shared Function Decode(ByVal inBase64 As String) As String
            Return Encoding.UTF8.GetString(Convert.FromBase64String(inBase64))
        End Function
    End Class

End Namespace
