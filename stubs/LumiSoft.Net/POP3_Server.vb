' Part of the stand-in for LumiSoft.Net: a POP3 server (USER, PASS, STAT, LIST, UIDL, RETR, TOP,
' DELE, RSET, NOOP, QUIT) that raises the events the code handles, with their data.
Namespace LumiSoft.Net.POP3.Server

    Public Class AuthUser_EventArgs
        Public Property UserName As String
        Public Property PasswData As String
        Public Property Validated As Boolean
    End Class

    Public Class POP3_Message
        Public Property ID As String
        Public Property Size As Integer
        Public Property Deleted As Boolean
    End Class

    ''' <summary>The mailbox a GetMessgesList handler fills; POP3 numbers the messages from 1 in this order.</summary>
    Public Class POP3_Messages
        Friend ReadOnly List As New List(Of POP3_Message)

        Public Sub AddMessage(ByVal messageID As String, ByVal messageSize As Integer)
            List.Add(New POP3_Message With {.ID = messageID, .Size = messageSize})
        End Sub

        ' The message numbered inNumber, Nothing when there is none or it is marked deleted.
        Friend Function Item(ByVal inNumber As String) As POP3_Message
            Dim aNumber As Integer
            If Not Integer.TryParse(inNumber, aNumber) OrElse aNumber < 1 OrElse aNumber > List.Count Then Return Nothing
            Return If(List(aNumber - 1).Deleted, Nothing, List(aNumber - 1))
        End Function

        Friend ReadOnly Property Live As IEnumerable(Of POP3_Message)
            Get
                Return List.Where(Function(m) Not m.Deleted)
            End Get
        End Property
    End Class

    Public Class GetMessagesInfo_EventArgs
        Public Property UserName As String
        Public Property Messages As POP3_Messages
    End Class

    Public Class GetMessage_EventArgs
        Public Property MessageID As String
        ''' <summary>The message to send; left Nothing, the client gets an error.</summary>
        Public Property MessageData As Byte()
    End Class

    Public Class GetTopLines_Eventargs
        Public Property MessageID As String
        Public Property Lines As Integer
        ''' <summary>The headers and first Lines lines to send; left Nothing, the client gets an error.</summary>
        Public Property MessageData As Byte()
    End Class

    Public Class DeleteMessage_EventArgs
        Public Property MessageID As String
    End Class

    Public Class POP3_Server
        Inherits LineServer

        Public Event AuthUser As EventHandler(Of AuthUser_EventArgs)
        Public Event GetMessgesList As EventHandler(Of GetMessagesInfo_EventArgs)
        Public Event GetMessage As EventHandler(Of GetMessage_EventArgs)
        Public Event GetTopLines As EventHandler(Of GetTopLines_Eventargs)
        ''' <summary>Raised for each message marked deleted when the client QUITs.</summary>
        Public Event DeleteMessage As EventHandler(Of DeleteMessage_EventArgs)
        ''' <summary>Raised on RSET, after the deleted marks are cleared.</summary>
        Public Event SessionResetted As EventHandler
        Public Event SessionEnd As EventHandler

        Friend Overrides ReadOnly Property Refusal As String
            Get
                Return "-ERR Access denied"
            End Get
        End Property

        Friend Overrides Sub Session(ByVal c As LineConnection)
            Try
                Transact(c)
            Finally
                RaiseEvent SessionEnd(Me, EventArgs.Empty)
            End Try
        End Sub

        Private Sub Transact(ByVal c As LineConnection)
            Dim aUser As String = Nothing
            Dim aBox As POP3_Messages = Nothing
            c.Send("+OK POP3 server ready")
            Do
                Dim aLine As String = c.ReadLine()
                If aLine Is Nothing Then Return
                Dim aArgs As String() = aLine.Split(" "c)
                Dim aCmd As String = aArgs(0).ToUpperInvariant()
                Dim aArg As String = Mid(aLine, aCmd.Length + 2)
                Dim aMsg As POP3_Message = If(aBox Is Nothing OrElse aArgs.Length < 2, Nothing, aBox.Item(aArgs(1)))
                Select Case If(aBox Is Nothing, "A-", "T-") & aCmd
                    Case "A-USER"
                        aUser = aArg
                        c.Send("+OK")
                    Case "A-PASS"
                        Dim e As New AuthUser_EventArgs With {.UserName = aUser, .PasswData = aArg}
                        If aUser IsNot Nothing Then RaiseEvent AuthUser(Me, e)
                        If e.Validated Then
                            Dim aList As New GetMessagesInfo_EventArgs With {.UserName = aUser, .Messages = New POP3_Messages}
                            RaiseEvent GetMessgesList(Me, aList)
                            aBox = aList.Messages
                            c.Send("+OK " & aBox.List.Count & " messages")
                        Else
                            aUser = Nothing
                            c.Send("-ERR Authentication failed")
                        End If
                    Case "T-STAT"
                        c.Send("+OK " & aBox.Live.Count() & " " & aBox.Live.Sum(Function(m) m.Size))
                    Case "T-LIST", "T-UIDL"
                        Dim aShow As Func(Of POP3_Message, String) = Function(m) (aBox.List.IndexOf(m) + 1) & " " & If(aCmd = "LIST", CStr(m.Size), m.ID)
                        If aArg <> "" Then
                            c.Send(If(aMsg Is Nothing, "-ERR No such message", "+OK " & aShow(aMsg)))
                        Else
                            c.Send("+OK")
                            For Each aLive As POP3_Message In aBox.Live
                                c.Send(aShow(aLive))
                            Next
                            c.Send(".")
                        End If
                    Case "T-RETR", "T-TOP"
                        Dim aData As Byte() = Nothing
                        If aMsg IsNot Nothing AndAlso aCmd = "RETR" Then
                            Dim e As New GetMessage_EventArgs With {.MessageID = aMsg.ID}
                            RaiseEvent GetMessage(Me, e)
                            aData = e.MessageData
                        ElseIf aMsg IsNot Nothing AndAlso aArgs.Length > 2 Then
                            Dim e As New GetTopLines_Eventargs With {.MessageID = aMsg.ID, .Lines = CInt(Val(aArgs(2)))}
                            RaiseEvent GetTopLines(Me, e)
                            aData = e.MessageData
                        End If
                        If aData Is Nothing Then
                            c.Send("-ERR No such message")
                        Else
                            c.Send("+OK")
                            c.SendData(aData)
                        End If
                    Case "T-DELE"
                        If aMsg IsNot Nothing Then aMsg.Deleted = True
                        c.Send(If(aMsg Is Nothing, "-ERR No such message", "+OK"))
                    Case "T-RSET"
                        aBox.List.ForEach(Sub(m) m.Deleted = False)
                        RaiseEvent SessionResetted(Me, EventArgs.Empty)
                        c.Send("+OK")
                    Case "T-NOOP"
                        c.Send("+OK")
                    Case "A-QUIT", "T-QUIT"
                        For Each aMessage As POP3_Message In If(aBox?.List, New List(Of POP3_Message))
                            If aMessage.Deleted Then RaiseEvent DeleteMessage(Me, New DeleteMessage_EventArgs With {.MessageID = aMessage.ID})
                        Next
                        c.Send("+OK Bye")
                        Return
                    Case Else
                        If c.TooManyBad() Then
                            c.Send("-ERR Too many bad commands")
                            Return
                        End If
                        c.Send("-ERR Unknown command")
                End Select
            Loop
        End Sub
    End Class

End Namespace
