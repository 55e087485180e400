Imports ZaltaVo

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>The jobs of the SMS gateway service, started behind its licence check, on data files made from
''' the shipped schema; modems are the mCore stand-in's folders under the application folder.</summary>
Public Class FluidServiceTests
    ''' <summary>
    ''' Shared and set once by Init before any instance is built, so the config connection already
    ''' points into the fresh app folder when the constructor reaches FluidMgr.
    ''' </summary>
    Private Shared ReadOnly App As String = Init()
    Private ReadOnly aCfg As AccessDB
    Private ReadOnly aLog As AbstractDB
    Private ReadOnly aOption As Integer

    Private Shared Function Init() As String
        Dim aApp As String = TestData.NewAppFolder()
        ' Points the config connection at the fluidcfg data file inside the new app folder, before
        ' the row below is written.
        UtilConstants.ConfigDBConnStr = "Data Source=" & Path.Combine(aApp, "web", "data", "fluidcfg.mdb")
        ' The type 1 mail server row is the one tests later change as oid 1; the constructor
        ' removes only type 2 rows, so this row lasts for the whole run.
        Put(New AccessDB, "fl_mailserver", 0, "server", "127.0.0.1", "svr_type", 1, "active", True)
        Return aApp
    End Function

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this runs before every test: it empties the
    ''' modem folders and the tables tests fill, resets FluidMgr's shared state, and seeds one SMS
    ''' domain, a direct option and a user bound to it.
    ''' </summary>
    Public Sub New()
        ' Deleting the whole modem tree means a modem folder exists only if the current test made
        ' it through Modem.
        If Directory.Exists(Path.Combine(App, "modem")) Then Directory.Delete(Path.Combine(App, "modem"), True)
        aCfg = FluidMgr.aFluidConfigDB
        aLog = FluidMgr.aLogDB.aDB
        ' These tables are wiped outright; the admin user and the type 1 mail server survive the
        ' deletes below.
        For Each aTable As String In {"fl_modem_setting", "fl_transmission_option", "fl_filter", "fl_smtp_domain", "fl_rcv_option", "fl_contact", "fl_contactlink", "fl_contactgroup"}
            aCfg.ExecSQL("DELETE FROM " & aTable)
        Next
        aCfg.ExecSQL("DELETE FROM fl_user WHERE userid <> 'admin'")
        ' Type 2 rows are the POP mailboxes added by the poll tests.
        aCfg.ExecSQL("DELETE FROM fl_mailserver WHERE svr_type = 2")
        For Each aTable As String In {"fl_smsout", "fl_smsin", "fl_pop_msg"}
            aLog.ExecSQL("DELETE FROM " & aTable)
        Next
        ' FluidMgr keeps these in shared fields across tests; zeroing them makes modem choice,
        ' such as the rotation order, start fresh.
        FluidMgr.lasttransoid = 0
        FluidMgr.lastModemOid = 0
        ' Drops any modem connection an earlier test left open; the new Validation gives each test
        ' its own instance.
        FluidMgr.objSMS.Disconnect()
        FluidMgr.aValidation = New Validation
        Put(aCfg, "fl_smtp_domain", 0, "domainname", "sms.example.com", "domaintype", 1)
        ' SendMethod 1 is the priority choice; one test switches this option to 2 for rotation,
        ' and others change its columns through aOption.
        aOption = Put(aCfg, "fl_transmission_option", 0, "TransmissionGpName", "direct", "SendSMS", True, "SendBodyTextOnly", True, "SendMethod", 1)
        ' Binds the seeded user to the direct option, so its queued messages are sent under it.
        Put(aCfg, "fl_user", 0, "userid", "joe", "email", "joe@example.com", "transmissionOid", aOption)
    End Sub

    ''' <summary>Adds a row (inOid 0) or changes row inOid, from column/value pairs; returns its oid.</summary>
    Private Shared Function Put(ByVal inDB As AbstractDB, ByVal inTable As String, ByVal inOid As Integer, ByVal ParamArray inPairs() As Object) As Integer
        ' With inOid 0 no row matches, so the query gives an empty table that still carries the
        ' columns and is used for the insert.
        Dim aDT As DataTable = inDB.GetDT("SELECT * FROM " & inTable & " WHERE oid = " & inOid)
        Dim aRow As DataRow
        If inOid = 0 Then
            aRow = aDT.NewRow()
            For Each aCol As DataColumn In aDT.Columns
                ' A new row starts with zero in each value-type column except the key and dates
                ' (False for booleans), so columns a caller leaves out are not null; date and
                ' reference-type columns stay null.
                If aCol.ColumnName <> "oid" AndAlso aCol.DataType.IsValueType AndAlso aCol.DataType IsNot GetType(Date) Then aRow(aCol) = Convert.ChangeType(0, aCol.DataType)
            Next
            aDT.Rows.Add(aRow)
        Else
            ' Assumes row inOid exists; otherwise Rows(0) throws.
            aRow = aDT.Rows(0)
        End If
        ' Pairs are read two at a time, column name then value; an odd count makes inPairs(i + 1)
        ' throw on the last name.
        For i As Integer = 0 To inPairs.Length - 1 Step 2
            aRow(CStr(inPairs(i))) = inPairs(i + 1)
        Next
        inDB.UpdateDT(aDT)
        ' The oid is read from the row after the save, so for an insert it is the key the save
        ' gave it.
        Return CInt(aRow("oid"))
    End Function

    ''' <summary>
    ''' First column of the first row as text; no row or a null value makes Rows(0) or CStr throw,
    ''' failing the test.
    ''' </summary>
    Private Shared Function Value(ByVal inDB As AbstractDB, ByVal inSQL As String) As String
        Return CStr(inDB.GetDT(inSQL).Rows(0)(0))
    End Function

    ''' <summary>
    ''' The Port column holds the modem's folder; inPresent False leaves that folder missing so
    ''' connecting fails, and inAtStart sets ConnectStartUp.
    ''' </summary>
    Private Function Modem(ByVal inName As String, ByVal inPriority As Integer, Optional ByVal inPresent As Boolean = True, Optional ByVal inAtStart As Boolean = True) As Integer
        ' Only the inbox is made here; Sent treats a missing outbox as nothing sent.
        If inPresent Then Directory.CreateDirectory(Path.Combine(App, "modem", inName, "inbox"))
        Return Put(aCfg, "fl_modem_setting", 0, "Port", Path.Combine(App, "modem", inName), "ModemActive", True, "ConnectStartUp", inAtStart, "ModemPriority", inPriority)
    End Function

    Private Function Sent(ByVal inName As String) As String()
        Dim aOutbox As String = Path.Combine(App, "modem", inName, "outbox")
        If Not Directory.Exists(aOutbox) Then Return {}
        ' Sorted by file name so assertions get a fixed order; each entry is the whole file text.
        Return Directory.GetFiles(aOutbox).OrderBy(Function(f) f).Select(Function(f) File.ReadAllText(f)).ToArray()
    End Function

    ''' <summary>
    ''' Queues a PENDING row with no retries; the sender address decides the outcome, as the seeded
    ''' user's address sends and an unknown one fails.
    ''' </summary>
    Private Function Queue(ByVal inSender As String, ByVal inRecipient As String, ByVal inText As String) As Integer
        Return Put(aLog, "fl_smsout", 0, "LogDate", Now, "Recipient", inRecipient, "Message", inText, "Subject", "", "Status", "PENDING",
                   "Sender", inSender, "Retries", 0, "UpdateDate", Now, "TransmissionOid", 0)
    End Function

    <Fact>
    Public Sub ConnectsTheModemsMarkedForStart()
        Dim aHere As Integer = Modem("here", 1)
        Dim aGone As Integer = Modem("gone", 2, False)
        ' later has its folder but ConnectStartUp False, so the start-up connect must skip it;
        ' gone is marked for start but has no folder.
        Dim aLater As Integer = Modem("later", 3, True, False)

        FluidMgr.StartConnectThread()

        Dim aMgr As New ModemMgr
        ' Only the end is compared: the status ends with the folder name and the result.
        Assert.EndsWith("here Connected Successfully.", aMgr.GetModem(aHere).ModemStatus)
        Assert.EndsWith("gone Connection Error With the Modem.", aMgr.GetModem(aGone).ModemStatus)
        ' A modem never tried keeps the default status text.
        Assert.Equal("No Modem Status", aMgr.GetModem(aLater).ModemStatus)
    End Sub

    <Fact>
    Public Sub SendsQueuedSmsThroughThePriorityModemAndReportsSuccess()
        ' Added out of priority order: the lower ModemPriority value wins, not the earlier row.
        Modem("second", 2)
        Modem("first", 1)
        ' Turns on the success report, which lands in the sender's local POP store (fl_pop_msg).
        Put(aCfg, "fl_transmission_option", aOption, "SuccessTransReport", True)
        Dim aOid As Integer = Queue("joe@example.com", "0123@sms.example.com", "hello")

        FluidMgr.ProcessMsgThread()

        ' The sent file holds the recipient's part before the @, CRLF, then the body text.
        Assert.Equal({"0123" & vbCrLf & "hello"}, Sent("first"))
        Assert.Empty(Sent("second"))
        Assert.Equal("SUCCESS", Value(aLog, "SELECT Status FROM fl_smsout WHERE oid = " & aOid))
        ' A successful send costs one credit; in the retry test, where nothing is sent, it stays
        ' 0.
        Assert.Equal("1", Value(aCfg, "SELECT used_credit FROM fl_user WHERE userid = 'joe'"))
        Assert.Contains("SUCCESS Transmission Report", Value(aLog, "SELECT mimemessage FROM fl_pop_msg WHERE userid = 'joe'"))
    End Sub

    <Fact>
    Public Sub InvalidSenderFailsWithANoticeMail()
        Dim aSmtp As LineResponder = LineResponder.Smtp()
        Put(aCfg, "fl_mailserver", 1, "port", CStr(aSmtp.Port))
        Modem("m1", 1)
        ' This sender matches no user, so the send is refused.
        Dim aOid As Integer = Queue("stranger@example.net", "0123@sms.example.com", "hi")

        FluidMgr.ProcessMsgThread()

        Assert.Equal("FAILURE", Value(aLog, "SELECT Status FROM fl_smsout WHERE oid = " & aOid))
        ' The notice is mailed back to the refused sender over SMTP; Text waits for the session to
        ' end before reading.
        Assert.Contains("RCPT TO:<stranger@example.net>", aSmtp.Text())
        Assert.Contains("You are not licensed to use Fluid SMS.", aSmtp.Text())
        Assert.Empty(Sent("m1"))
    End Sub

    <Fact>
    Public Sub RotationTakesTheModemsInTurnAndWrapsAround()
        ' SendMethod 2 is rotation: each pass takes the modem after the last one used, in priority
        ' order.
        Put(aCfg, "fl_transmission_option", aOption, "SendMethod", 2)
        Modem("a", 1)
        Modem("b", 2)

        ' One message per pass, so each pass makes one modem choice: a, b, then back to a, which
        ' the constructor's reset of lastModemOid makes the first.
        For i As Integer = 1 To 3
            Queue("joe@example.com", "012" & i & "@sms.example.com", "text " & i)
            FluidMgr.ProcessMsgThread()
        Next

        Assert.Equal({"0121" & vbCrLf & "text 1", "0123" & vbCrLf & "text 3"}, Sent("a"))
        Assert.Equal({"0122" & vbCrLf & "text 2"}, Sent("b"))
    End Sub

    <Fact>
    Public Sub FailedSendIsRetriedThenFailsWithAReport()
        ' One retry allowed and a failure report asked for; the only modem has no folder, so every
        ' attempt fails.
        Put(aCfg, "fl_transmission_option", aOption, "FailureRetries", 1, "FailureTransReport", True)
        Modem("absent", 1, False)
        Dim aOid As Integer = Queue("joe@example.com", "0123@sms.example.com", "hello")

        FluidMgr.ProcessMsgThread()
        ' After the first failed attempt the row stays PENDING with Retries at 1; joining both in
        ' SQL checks them in one value.
        Assert.Equal("PENDING 1", Value(aLog, "SELECT Status || ' ' || Retries FROM fl_smsout WHERE oid = " & aOid))
        ' Within these two passes the retry allowance is used up and the row must end as FAILURE.
        FluidMgr.ProcessMsgThread()
        FluidMgr.ProcessMsgThread()

        Assert.Equal("FAILURE", Value(aLog, "SELECT Status FROM fl_smsout WHERE oid = " & aOid))
        Assert.Contains("No modem answers", Value(aLog, "SELECT mimemessage FROM fl_pop_msg WHERE userid = 'joe'"))
        ' No send succeeded, so no credit is charged.
        Assert.Equal("0", Value(aCfg, "SELECT used_credit FROM fl_user WHERE userid = 'joe'"))
    End Sub

    ' The failure server option 0 is the user's local POP store, as for every other notice.
    <Fact>
    Public Sub FailureNoticeWithTheLocalServerOptionGoesToThePopStore()
        ' Built by hand rather than through a send; the option row came from Put, so every column
        ' the constructor did not name, the failure server option among them, holds zero.
        Dim aMessage As New Message With {.Sender = "joe@example.com", .Recipient = "joe@example.com", .Subject = "Failed", .BodyMessage = "No modem answers",
            .User = New UserMgr().GetUserByEmail("joe@example.com"), .TransmissionOption = aCfg.GetDT("SELECT * FROM fl_transmission_option WHERE oid = " & aOption).Rows(0)}
        FluidMgr.aValidation.SendFailureEmail(aMessage)
        Assert.Contains("No modem answers", Value(aLog, "SELECT mimemessage FROM fl_pop_msg WHERE userid = 'joe'"))
    End Sub

    <Fact>
    Public Sub IncomingSmsIsLoggedRoutedByTheFirstMatchingFilterAndForwarded()
        Dim aJoe As Integer = CInt(Value(aCfg, "SELECT oid FROM fl_user WHERE userid = 'joe'"))
        Dim aStop As Integer = Put(aCfg, "fl_transmission_option", 0, "TransmissionGpName", "unsubscribe")
        Dim aHelp As Integer = Put(aCfg, "fl_transmission_option", 0, "TransmissionGpName", "helpdesk")
        ' A filter is a condition on the incoming message, with a transmission option oid given as
        ' text and a priority; lower values are tried first.
        Put(aCfg, "fl_filter", 0, "Filter", "Message LIKE '%stop%'", "TransmissionOid", CStr(aStop), "FilterPriority", 1, "UserOid", aJoe)
        Put(aCfg, "fl_filter", 0, "Filter", "Message LIKE '%help%'", "TransmissionOid", CStr(aHelp), "FilterPriority", 2, "UserOid", aJoe)
        ' An empty filter at priority 3, after the help filter; the helpdesk result shows routing
        ' stops at the first filter that matches.
        Put(aCfg, "fl_filter", 0, "Filter", "", "TransmissionOid", CStr(aStop), "FilterPriority", 3, "UserOid", aJoe)
        ' Incoming routing on, with RouteIncomingMSvrOid 0.
        Put(aCfg, "fl_rcv_option", 0, "routeincoming", True, "RouteIncomingMSvrOid", 0)
        ' A second user asking for incoming notices; the forwarded text ends up in this user's POP
        ' store.
        Put(aCfg, "fl_user", 0, "userid", "ann", "email", "ann@example.com", "in_notify", True)
        Modem("m1", 1)
        File.WriteAllText(Path.Combine(App, "modem", "m1", "inbox", "1.sms"), "0999" & vbLf & "Help please")

        FluidMgr.ProcessMsgThread()

        Dim aIn As DataRow = aLog.GetDT("SELECT * FROM fl_smsin").Rows(0)
        Assert.Equal({"0999", "Help please", "helpdesk"}, {aIn("IncomingNumber"), aIn("Message"), aIn("RoutedAction")})
        Dim aOut As DataRow = aLog.GetDT("SELECT * FROM fl_smsout").Rows.Cast(Of DataRow).Single()
        ' Routing queues a PENDING row to the sender's number at the SMS domain, from the filter
        ' owner's address, under the matched option, for a later pass.
        Assert.Equal({"0999@sms.example.com", "PENDING", "joe@example.com", CStr(aHelp)}, {aOut("Recipient"), aOut("Status"), aOut("Sender"), CStr(aOut("TransmissionOid"))})
        Assert.Contains("Help please", Value(aLog, "SELECT mimemessage FROM fl_pop_msg WHERE userid = 'ann'"))
        ' The inbox file is removed once the message is logged, so the next pass does not read it
        ' again.
        Assert.Empty(Directory.GetFiles(Path.Combine(App, "modem", "m1", "inbox")))
    End Sub

    <Fact>
    Public Sub PolledMailIsQueuedPerRecipientAndGroupMember()
        ' A contact group whose email alias at the SMS domain expands to its members' mobile
        ' numbers.
        Dim aGroup As Integer = Put(aCfg, "fl_contactgroup", 0, "groupname", "Sales", "emailalias", "sales")
        For Each aNo As String In {"0555", "0666"}
            Put(aCfg, "fl_contactlink", 0, "contactoid", Put(aCfg, "fl_contact", 0, "mobileno", aNo), "contactgroupoid", aGroup)
        Next
        ' One mail to a number and to the group alias, with a Cc outside the SMS domain that must
        ' not be queued.
        Dim aPop As LineResponder = LineResponder.Pop3("From: Joe <joe@example.com>" & vbCrLf & "To: <0123@sms.example.com>, Sales <sales@sms.example.com>" & vbCrLf &
            "Cc: <bob@example.org>" & vbCrLf & "Subject: news" & vbCrLf & vbCrLf & "hello all")
        ' A type 2 server row is the POP mailbox to poll, pointed at the test server.
        Put(aCfg, "fl_mailserver", 0, "server", "127.0.0.1", "port", CStr(aPop.Port), "userid", "joe", "pwd", "pw", "svr_type", 2, "active", True)

        Call New POPMgr().ConnectPOPSvr(Nothing)

        ' DELE 1 shows the fetched mail was removed from the server.
        Assert.Contains("DELE 1", aPop.Text())
        Dim aRows As DataRowCollection = aLog.GetDT("SELECT * FROM fl_smsout ORDER BY oid").Rows
        ' The direct number comes first, then one row per group member, in oid order; the Cc
        ' address gives no row.
        Assert.Equal({"0123@sms.example.com", "0555@sms.example.com", "0666@sms.example.com"}, aRows.Cast(Of DataRow).Select(Function(r) CStr(r("Recipient"))))
        ' The sender comes from From; Subject and body are copied to the row.
        Assert.Equal({"PENDING", "joe@example.com", "hello all", "news"}, {aRows(0)("Status"), aRows(0)("Sender"), aRows(0)("Message"), aRows(0)("Subject")})
        ' The poll writes its outcome into the server row's status.
        Assert.Equal("SUCCESS", Value(aCfg, "SELECT status FROM fl_mailserver WHERE svr_type = 2"))
    End Sub

    <Fact>
    Public Sub PolledMailQueuesOnlyNumbersWhateverTheDomainCaseAndSendsThem()
        Modem("m1", 1)
        ' Domain case does not matter, a leading plus is kept with the number, and a local part
        ' that is not a number is dropped.
        Dim aPop As LineResponder = LineResponder.Pop3("From: <joe@example.com>" & vbCrLf &
            "To: <0123@SMS.Example.COM>, <+4412345@sms.example.com>, <abc@sms.example.com>" & vbCrLf & "Subject: hi" & vbCrLf & vbCrLf & "hello")
        Put(aCfg, "fl_mailserver", 0, "server", "127.0.0.1", "port", CStr(aPop.Port), "userid", "joe", "pwd", "pw", "svr_type", 2, "active", True)

        Call New POPMgr().ConnectPOPSvr(Nothing)
        ' Two passes before checking that both queued messages reached the modem's outbox.
        FluidMgr.ProcessMsgThread()
        FluidMgr.ProcessMsgThread()

        ' Recipients are stored as written, case included.
        Assert.Equal({"0123@SMS.Example.COM", "+4412345@sms.example.com"}, aLog.GetDT("SELECT Recipient FROM fl_smsout ORDER BY oid").Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))))
        Assert.Equal({"0123" & vbCrLf & "hello", "+4412345" & vbCrLf & "hello"}, Sent("m1"))
    End Sub

    <Fact>
    Public Sub AMailThatFailsDoesNotStopThePollFromFinishing()
        ' With no SMS domain the recipient cannot be matched, so this mail fails; the poll must
        ' still record SUCCESS.
        aCfg.ExecSQL("DELETE FROM fl_smtp_domain")
        Dim aPop As LineResponder = LineResponder.Pop3("From: <joe@example.com>" & vbCrLf & "To: <0123@sms.example.com>" & vbCrLf & "Subject: hi" & vbCrLf & vbCrLf & "hello")
        Put(aCfg, "fl_mailserver", 0, "server", "127.0.0.1", "port", CStr(aPop.Port), "userid", "joe", "pwd", "pw", "svr_type", 2, "active", True)

        Call New POPMgr().ConnectPOPSvr(Nothing)

        Assert.Equal("SUCCESS", Value(aCfg, "SELECT status FROM fl_mailserver WHERE svr_type = 2"))
    End Sub

    <Fact>
    Public Sub FinishedMessagesAreDeletedAfterTheirTime()
        ' Finished messages under this option become due for removal 30 minutes after their log
        ' date.
        Put(aCfg, "fl_transmission_option", aOption, "AutoDelete", True, "AutoDeleteMin", 30)
        Put(aLog, "fl_smsout", 0, "LogDate", Now.AddHours(-2), "Status", "SUCCESS", "TransmissionOid", aOption)
        Dim aNew As Integer = Put(aLog, "fl_smsout", 0, "LogDate", Now.AddMinutes(-10), "Status", "FAILURE", "TransmissionOid", aOption)
        ' Worked case: the SUCCESS row is 120 minutes old, over 30, and goes; the FAILURE row is
        ' 10 minutes old and stays; this PENDING row is old enough but unfinished and stays.
        Dim aPending As Integer = Put(aLog, "fl_smsout", 0, "LogDate", Now.AddHours(-2), "Status", "PENDING", "TransmissionOid", aOption)

        Call New MaintenanceMgr().MaintMessage()

        Assert.Equal({aNew, aPending}, aLog.GetDT("SELECT oid FROM fl_smsout ORDER BY oid").Rows.Cast(Of DataRow).Select(Function(r) CInt(r("oid"))))
    End Sub

    <Fact>
    Public Sub LogDbIsSwappedForTheEmptyOneWhenABackupIsDueAndNothingPending()
        ' Backup every 1 day, last one 2 days ago, so by date it is due.
        Put(aCfg, "fl_dbserver", 1, "backup_days", 1, "last_backup_dte", Now.AddDays(-2))
        Dim aOid As Integer = Queue("joe@example.com", "0123@sms.example.com", "wait")
        Dim aMgr As New MaintenanceMgr
        ' A PENDING message holds the backup back even when the date says it is due.
        Assert.False(aMgr.IsDueForBackUp())
        Put(aLog, "fl_smsout", aOid, "Status", "SUCCESS")
        Assert.True(aMgr.IsDueForBackUp())

        ' Swaps the log DB for the empty one and keeps the old file once as a fluidlog.mdb…bak
        ' file in the data folder.
        aMgr.BackUpFile()

        Assert.Equal("0", Value(aLog, "SELECT count(*) FROM fl_smsout"))
        Assert.Single(Directory.GetFiles(Path.Combine(App, "web", "data"), "fluidlog.mdb*.bak"))
        ' False straight after, so a second backup does not follow at once.
        Assert.False(aMgr.IsDueForBackUp())
    End Sub

End Class
