Imports Xunit

Public Class Pop3MgrTests

    ''' <summary>A POP3 server on 127.0.0.1 holding two messages; PASS is refused unless it is inPassword.</summary>
    Private Shared Function Pop3Server(ByVal inPassword As String) As LineResponder
        Dim aMessages As String() = {"Subject: first" & vbCrLf & vbCrLf & "one", "Subject: second" & vbCrLf & vbCrLf & "two"}
        Return New LineResponder("+OK ready", Function(aLine)
                                                  If aLine.StartsWith("PASS ") Then Return If(aLine = "PASS " & inPassword, "+OK logged in", "-ERR invalid password")
                                                  ' Multi-line replies end with a line holding only
                                                  ' ".". LIST reports two messages of 30 and 31 bytes.
                                                  If aLine = "LIST" Then Return "+OK 2 messages" & vbCrLf & "1 30" & vbCrLf & "2 31" & vbCrLf & "."
                                                  ' RETR n returns message n, held at array index n-1.
                                                  If aLine.StartsWith("RETR ") Then Return "+OK" & vbCrLf & aMessages(CInt(aLine.Substring(5)) - 1) & vbCrLf & "."
                                                  ' Every other command, such as USER, DELE or QUIT,
                                                  ' simply gets "+OK".
                                                  Return "+OK"
                                              End Function)
    End Function

    <Fact>
    Public Sub ConnectPOP3SvrDownloadsAllAndDeletesOnlyWhenAsked()
        ' Both cases use a fresh server, so commands logged in one run do not mix with the other.
        For Each aDelete As Boolean In {False, True}
            Dim aServer As LineResponder = Pop3Server("secret")
            Dim aMgr As New Pop3Mgr

            Assert.True(aMgr.ConnectPOP3Svr("127.0.0.1", aServer.Port, "joe", "secret", aDelete))

            ' EmailList is indexed from 1, matching the POP3 message numbers.
            Assert.Equal(2, aMgr.EmailList.Count)
            Assert.Contains("Subject: first", aMgr.EmailList(1))
            Assert.Contains("two", aMgr.EmailList(2))
            aServer.Text()
            ' DELE is sent for each message only when the delete flag is True, and never
            ' otherwise.
            Assert.Equal(If(aDelete, {"DELE 1", "DELE 2"}, New String() {}), aServer.Lines.Where(Function(c) c.StartsWith("DELE")).ToArray())
        Next
    End Sub

    <Fact>
    Public Sub ConnectPOP3SvrReportsRefusedPassword()
        Dim aMgr As New Pop3Mgr

        ' The refused password makes the call return False, the server's -ERR line is kept in
        ' SessionLog, and EmailList stays Nothing.
        Assert.False(aMgr.ConnectPOP3Svr("127.0.0.1", Pop3Server("secret").Port, "joe", "wrong", True))
        Assert.Contains("-ERR invalid password", aMgr.SessionLog)
        Assert.Null(aMgr.EmailList)
    End Sub

End Class
