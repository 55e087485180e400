Imports System.Net
Imports System.Net.Mail
Imports System.Net.Sockets
Imports FluidPOP3
Imports ZaltaVo

''' <summary>The SMS mail gateway service started as the service host starts it, on data files made from the
''' shipped schema (SMS domain sms.test, group alias "team" of two contacts); its servers use free local ports.</summary>
Public Class FluidMailTests
    ''' <summary>
    ''' Built once by the shared constructor and shared by every test in this class.
    ''' </summary>
    Private Shared ReadOnly Cfg As AccessDB
    ''' <summary>
    ''' Each instance reads fl_smsout and fl_pop_msg through this handle.
    ''' </summary>
    Private ReadOnly aLog As AbstractDB = New ConfigDB().aDB

    Shared Sub New()
        ' The connection string is set before any database object is created, so every manager in
        ' this class works on the fresh copy.
        UtilConstants.ConfigDBConnStr = "Data Source=" & Path.Combine(TestData.NewAppFolder(), "web", "data", "fluidcfg.mdb")
        Cfg = New AccessDB
        Call New SMTPDomainMgr().AddSMTPDomain(New SMTPDomain With {.DomainName = "sms.test", .DomainType = 1})
        Add("fl_contactgroup", "groupname", "Team", "emailalias", "team")
        ' The new group's oid is read as the table's highest, right after it is added.
        Dim aGroup As String = CStr(Cfg.GetMaxOID("fl_contactgroup"))
        For Each aNumber As String In {"91110001", "91110002"}
            Add("fl_contact", "mobileno", aNumber)
            Cfg.AddContactLinks(-1, aGroup)
        Next
    End Sub

    Public Sub New()
        ' Pending SMS rows are cleared for each test, so Pending() sees only the current test's
        ' mail.
        aLog.ExecSQL("DELETE FROM fl_smsout")
    End Sub

    Private Shared Sub Add(ByVal inTable As String, ByVal ParamArray inPairs() As String)
        ' No row has oid -1, so this returns an empty table that carries the columns.
        Dim aDT As DataTable = Cfg.GetDT("SELECT * FROM " & inTable & " WHERE oid = -1")
        Dim aRow As DataRow = aDT.NewRow()
        ' Arguments come in name, value pairs, hence the step of 2.
        For i As Integer = 0 To inPairs.Length - 1 Step 2
            aRow(inPairs(i)) = inPairs(i + 1)
        Next
        aDT.Rows.Add(aRow)
        Cfg.UpdateDT(aDT)
    End Sub

    ''' <summary>FluidMail, started with its SMTP and POP3 servers on free ports.</summary>
    Private Class Service
        Inherits FluidSMTP.FluidMail
        ''' <summary>
        ''' Each Service instance gets two ports that were free when probed.
        ''' </summary>
        Public ReadOnly Smtp As Integer = FreePort(), Pop3 As Integer = FreePort()

        ''' <summary>
        ''' The config is saved before OnStart, so the servers start on these ports with POP3 on and
        ''' authentication as asked.
        ''' </summary>
        Public Sub New(ByVal inNeedAuth As Boolean)
            Dim aMgr As New SysConfigMgr
            Dim aConfig As SysConfig = aMgr.GetSysConfig()
            aConfig.SmtpPort = Smtp
            aConfig.Pop3Port = Pop3
            aConfig.UsePOP3 = True
            aConfig.NeedAuth = inNeedAuth
            aMgr.UpdateSysConfig(aConfig)
            OnStart(Nothing)
        End Sub

        ''' <summary>
        ''' Binding to port 0, reading the assigned port and stopping leaves that port free for the
        ''' service to take.
        ''' </summary>
        Private Shared Function FreePort() As Integer
            Dim aListener As New TcpListener(IPAddress.Loopback, 0)
            aListener.Start()
            FreePort = CType(aListener.LocalEndpoint, IPEndPoint).Port
            aListener.Stop()
        End Function
    End Class

    Private Shared Sub Send(ByVal inPort As Integer, ByVal inTo As String, Optional ByVal inLogin As NetworkCredential = Nothing, Optional ByVal inFrom As String = "alice@corp.test")
        ' With inLogin left as Nothing, the client sends no credentials.
        Using aClient As New SmtpClient("127.0.0.1", inPort) With {.Credentials = inLogin}
            aClient.Send(inFrom, inTo, "Hello", "Meeting at 10.")
        End Using
    End Sub

    ''' <summary>An SMTP session on its own connection, open until disposed: each line said gets the server's reply.</summary>
    Private Class Session
        Implements IDisposable
        Private ReadOnly aClient As TcpClient, aReader As StreamReader, aWriter As StreamWriter

        Public Sub New(ByVal inPort As Integer)
            aClient = New TcpClient("127.0.0.1", inPort)
            aReader = New StreamReader(aClient.GetStream())
            aWriter = New StreamWriter(aClient.GetStream()) With {.AutoFlush = True, .NewLine = vbCrLf}
            ' The server's greeting is read here, so each Say returns the reply to its own line.
            aReader.ReadLine()
        End Sub

        ''' <summary>
        ''' Exactly one reply line is read per line sent, so only commands with single-line replies
        ''' keep the session in step.
        ''' </summary>
        Public Function Say(ByVal inLine As String) As String
            aWriter.WriteLine(inLine)
            Return aReader.ReadLine()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            aClient.Close()
        End Sub
    End Class

    Private Function Pending() As String()
        ' Recipients are sorted, so the order of group expansion does not affect the comparison.
        Return aLog.GetDT("SELECT Recipient FROM fl_smsout WHERE Status = 'PENDING' ORDER BY Recipient").Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToArray()
    End Function

    <Fact>
    Public Sub MailToNumbersBecomesPendingSmsForEachValidRecipientWithGroupsExpanded()
        ' Four recipients: the plain number is kept, the group alias expands into two contacts,
        ' "12ab" is not all digits, and mail.test is not the SMS domain. Three pending rows
        ' remain.
        Send(New Service(False).Smtp, "91234567@sms.test, team@sms.test, 12ab@sms.test, 5550@mail.test")

        Assert.Equal({"91110001@sms.test", "91110002@sms.test", "91234567@sms.test"}, Pending())
    End Sub

    <Fact>
    Public Sub DuplicatesAfterGroupExpansionAreDroppedOnlyWhenSet()
        ' The first number appears both directly and through the group, giving three entries
        ' before duplicates are removed.
        Dim aMsg As New CDO.Message With {.[To] = "91110001@sms.test, team@sms.test"}
        Dim aMgr As New FluidSMTP.ProcessMgr

        Assert.Equal(3, aMgr.ProcessRecipList(aMsg, New SysConfig With {.SmtpRemDupSender = False}).Count)
        Assert.Equal(2, aMgr.ProcessRecipList(aMsg, New SysConfig With {.SmtpRemDupSender = True}).Count)
    End Sub

    <Fact>
    Public Sub AddressesAreReadWithOrWithoutAngleBracketsEachOnce()
        Dim aMgr As New FluidSMTP.ProcessMgr

        ' Bare and angle-bracket forms are both read, in order, and joined with ";".
        Assert.Equal("91234567@sms.test;1002@sms.test", aMgr.ExtractEmailAddresses("91234567@sms.test, ""X"" <1002@sms.test>"))
        ' A display name that is itself the same address yields it only once.
        Assert.Equal("91234567@sms.test", aMgr.ExtractEmailAddresses("""91234567@sms.test"" <91234567@sms.test>"))
    End Sub

    <Fact>
    Public Sub ABounceIsNotQueuedButASenderWithALongTopLevelDomainIs()
        Dim aPort As Integer = New Service(False).Smtp
        Using aSession As New Session(aPort)
            ' The empty reverse-path makes this a bounce. The last line sends headers, body and
            ' the closing "." in one write.
            For Each aLine As String In {"MAIL FROM:<>", "RCPT TO:<1001@sms.test>", "DATA", "From: <>" & vbCrLf & "To: 1001@sms.test" & vbCrLf & vbCrLf & "Undeliverable." & vbCrLf & "."}
                aSession.Say(aLine)
            Next
        End Using
        ' A top-level domain of seven letters is still accepted, so only this mail becomes
        ' pending.
        Send(aPort, "1002@sms.test", inFrom:="alerts@monitor.example")

        Assert.Equal({"1002@sms.test"}, Pending())
    End Sub

    <Fact>
    Public Sub WhenAuthenticationIsNeededOnlyMailOfAUserWithItsPasswordIsQueued()
        Dim aPort As Integer = New Service(True).Smtp

        Assert.Throws(Of SmtpException)(Sub() Send(aPort, "1001@sms.test"))
        Assert.Throws(Of SmtpException)(Sub() Send(aPort, "1002@sms.test", New NetworkCredential("admin", "wrong")))
        ' Only the call with the right credentials is queued; the other two are refused with an
        ' SmtpException.
        Send(aPort, "1003@sms.test", New NetworkCredential("admin", "admin"))

        Assert.Equal({"1003@sms.test"}, Pending())
    End Sub

    <Fact>
    Public Sub ALoginInOneSessionLetsNoMailInFromAnother()
        Dim aPort As Integer = New Service(True).Smtp
        Using aSession As New Session(aPort)
            ' The AUTH PLAIN payload is NUL, user, NUL, password in base64. A 235 reply means the
            ' login succeeded.
            Assert.StartsWith("235", aSession.Say("AUTH PLAIN " & Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(vbNullChar & "admin" & vbNullChar & "admin"))))

            ' The login belongs to the open session only, so mail on a new connection without
            ' credentials is still refused.
            Assert.Throws(Of SmtpException)(Sub() Send(aPort, "1001@sms.test"))
        End Using
        Assert.Empty(Pending())
    End Sub

    <Fact>
    Public Sub Pop3HandsAUserItsStoredReportsAndDeletesThem()
        Dim aPort As Integer = New Service(False).Pop3
        Dim aStore As New FluidService.POPMgr
        aStore.AddMessage("admin", New MailMessage("alice@corp.test", "1001@sms.test", "SUCCESS report", "sent"))
        aStore.AddMessage("joe", New MailMessage("alice@corp.test", "1002@sms.test", "other report", "sent"))
        Dim aClient As New Pop3Mgr

        ' A wrong password is refused before any mail is handed over.
        Assert.False(aClient.ConnectPOP3Svr("127.0.0.1", aPort, "admin", "wrong", True))
        Assert.True(aClient.ConnectPOP3Svr("127.0.0.1", aPort, "admin", "admin", True))

        Assert.Contains("Subject: SUCCESS report", CStr(Assert.Single(aClient.EmailList)))
        ' Only the logged-in user's message is delivered and deleted. The other user's stored
        ' message is still in fl_pop_msg.
        Assert.Equal("joe", CStr(aLog.GetDT("SELECT userid FROM fl_pop_msg").Rows.Cast(Of DataRow).Single()(0)))
    End Sub
End Class
