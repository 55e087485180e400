Imports System.Collections.Specialized
Imports System.Web.UI
Imports DevExpress.Web.ASPxGridView
Imports DevExpress.Web.Data
Imports Xunit

' The SMS gateway's pages and the site's own managers they call (UserMgr, SysConfigMgr, SMTPDomainMgr,
' DBServerInfoMgr, MailServerInfoMgr, TransmissionOptionMgr, FiltersMgr, LogMgr), each test on its own
' data\fluidcfg.mdb and log store made from the shipped schema. Part of SiteTests, as the pages set
' HttpContext.Current.
Partial Public Class SiteTests
    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so this initializer gives every test
    ''' its own app folder and repoints the configuration store before the test body runs; the path
    ''' is reused to name a file that is not there.
    ''' </summary>
    Private ReadOnly aSmsApp As String = NewSmsApp()

    ''' <summary>
    ''' Copies a fresh app folder and sets the shared UtilConstants.ConfigDBConnStr to the
    ''' fluidcfg.mdb under its web\data folder, so that managers created later in the test read and
    ''' write that copy.
    ''' </summary>
    Private Shared Function NewSmsApp() As String
        Dim aApp As String = TestData.NewAppFolder()
        UtilConstants.ConfigDBConnStr = "Data Source=" & IO.Path.Combine(aApp, "web", "data", "fluidcfg.mdb")
        Return aApp
    End Function

    ''' <summary>The page with a session (it keeps the context it first reads; the mail client needs none current).</summary>
    Private Shared Function SmsPage(Of T As Page)(ByVal inPage As T) As T
        ' A context is current only for the first Session read below, which the page keeps. It is
        ' cleared straight after, so later calls in the test run with no current context.
        HttpContext.Current = NewContext()
        ' Reading Session here makes the page take this context, and storing Nothing leaves the
        ' page with no logged-in user.
        inPage.Session("User") = Nothing
        HttpContext.Current = Nothing
        Return inPage
    End Function

    ''' <summary>
    ''' Builds a context whose session already holds the given user under "User", with an optional
    ''' query string, for pages run through ProcessRequest.
    ''' </summary>
    Private Shared Function UserContext(ByVal inUser As User, Optional ByVal inQuery As String = "") As HttpContext
        Dim aContext As HttpContext = NewContext(inQuery)
        aContext.Session("User") = inUser
        Return aContext
    End Function

    ''' <summary>
    ''' Reads the arguments as key, value pairs, so Values("oid", 5) gives one entry, oid = 5. An
    ''' odd count fails on the missing value, and a repeated key keeps its first place but takes the
    ''' later value.
    ''' </summary>
    Private Shared Function Values(ByVal ParamArray inPairs() As Object) As OrderedDictionary
        Dim aValues As New OrderedDictionary
        For i As Integer = 0 To inPairs.Length - 1 Step 2
            aValues(inPairs(i)) = inPairs(i + 1)
        Next
        Return aValues
    End Function

    <Fact>
    Public Sub SmsLoginRefusesAWrongPasswordAndWithoutALicenceOpensTheLicencePage()
        Dim aSession As HttpSessionState = NewContext().Session
        ' A wrong password gives an empty target. The right admin password gives the licence page,
        ' because the shipped store has no licence, and the session user stays unset either way.
        Assert.Equal("", LoginMgr.LoginSMS(aSession, "admin", "wrong"))
        Assert.Equal("LicenseConfig.aspx", LoginMgr.LoginSMS(aSession, "admin", "admin"))
        Assert.Null(aSession("User"))
    End Sub

    Private Class TestLoginTasks
        Inherits LoginTasks
        ''' <summary>
        ''' With auto events off, ProcessRequest does not wire the page's handlers by name, so only
        ''' the events the base page hooks itself run.
        ''' </summary>
        Protected Overrides ReadOnly Property SupportAutoEvents As Boolean = False

        Public Function Open(ByVal inContext As HttpContext) As String
            ' Runs the full page pipeline on the given context. The result is whatever
            ' Response.Redirect left as the redirect location.
            ProcessRequest(inContext)
            Return inContext.Response.RedirectLocation
        End Function
    End Class

    <Fact>
    Public Sub LoginTasksRecordsTheLastLoginAndOpensTheSmsFrameForAnAdmin()
        Dim aMgr As New UserMgr
        ' The session holds the admin user read from the store, so the page treats the request as
        ' an admin login.
        Assert.Equal("/SMSMainFrame.aspx", New TestLoginTasks().Open(UserContext(aMgr.GetUser("admin", "admin"))))
        ' The first row of the user table is the admin, and its lastlogin column is no longer
        ' DBNull once the page has run.
        Assert.False(IsDBNull(aMgr.GetUsers().Rows(0)("lastlogin")))
    End Sub

    Private Class TestConfigure
        Inherits SystemConfiguration

        ''' <summary>
        ''' No markup is parsed in the test, so each control the click handler reads is created here
        ''' with the value to store. The handler is then called directly.
        ''' </summary>
        Public Sub Save()
            ProcMsgTimingTBox = New TextBox With {.Text = "3000"}
            DefaultEmailTBox = New TextBox With {.Text = "sms@example.com"}
            SmtpPortTBox = New TextBox With {.Text = "2525"}
            Pop3PortTBox = New TextBox With {.Text = "2110"}
            Pop3TimingTBox = New TextBox With {.Text = "30000"}
            UseIntSMTPCBox = New CheckBox With {.Checked = True}
            NeedAuthCBox = New CheckBox With {.Checked = True}
            UsePOP3CBox = New CheckBox
            DebugCBox = New CheckBox
            SmtpRemDupSenderCBox = New CheckBox With {.Checked = True}
            SaveConfigBtn_Click(Nothing, EventArgs.Empty)
        End Sub

        ''' <summary>"Remove duplicate senders" as Display shows it.</summary>
        Public Function RemDupSenderShown() As Boolean
            ' The box is cleared first, so a True result can only come from Display loading the
            ' stored setting.
            SmtpRemDupSenderCBox.Checked = False
            Display()
            Return SmtpRemDupSenderCBox.Checked
        End Function
    End Class

    <Fact>
    Public Sub ConfigureSavesTheSettingsTheServicesRead()
        Dim aPage As TestConfigure = SmsPage(New TestConfigure)
        aPage.Save()
        Dim aConfig As SysConfig = New SysConfigMgr().GetSysConfig()
        ' Each stored number is compared in order against the text given in Save, which shows the
        ' page parsed and saved every field.
        Assert.Equal({3000, 2525, 2110, 30000}, {aConfig.ProcMsgTiming, aConfig.SmtpPort, aConfig.Pop3Port, aConfig.Pop3Timing})
        Assert.True(aConfig.UseIntSMTP AndAlso aConfig.NeedAuth AndAlso Not aConfig.UsePOP3)
        Assert.Equal("sms@example.com", aConfig.DefaultEmail)
        Assert.True(aConfig.SmtpRemDupSender AndAlso aPage.RemDupSenderShown())
    End Sub

    <Fact>
    Public Sub SmtpDomainsAreKeptApartBySmsAndOtherMailAndCanBeRenamedAndRemoved()
        Dim aMgr As New SMTPDomainMgr
        ' Type 1 is the SMS domain list and type 2 the other mail list. Each list is read back
        ' only by its own type below.
        aMgr.AddSMTPDomain(New SMTPDomain With {.DomainName = "sms.example.com", .DomainType = 1})
        aMgr.AddSMTPDomain(New SMTPDomain With {.DomainName = "example.net", .DomainType = 2})
        ' Index 1 is the only type-1 domain here, since removing it leaves the count at 0, so the
        ' list starts at 1.
        Dim aDomain As SMTPDomain = aMgr.GetSMTPDomainList(1)(1)
        aDomain.DomainName = "text.example.com"
        aMgr.UpdateSMTPDomain(aDomain)
        Assert.Equal({"text.example.com"}, aMgr.GetSMTPDomainList(1).Cast(Of SMTPDomain).Select(Function(d) d.DomainName))
        ' Removal is by the domain's Oid and leaves the type-2 domain in place.
        aMgr.removeSMTPDomain(aDomain.Oid)
        Assert.Equal(0, aMgr.GetSMTPDomainList(1).Count)
        Assert.Equal(1, aMgr.GetSMTPDomainList(2).Count)
    End Sub

    <Fact>
    Public Sub LogDatabaseTestConnectsToTheStoredFileAndFailsOnAMissingOne()
        Dim aServer As DBServer = New DBServerInfoMgr().GetServerInfo()
        Dim aDB As New AccessDB
        ' The connection string must be rebuilt after each change to the server fields, because
        ' DatastoreConnString is only set by ConstructConnectionStr.
        aServer.ConstructConnectionStr()
        aDB.SetConnStr(aServer.DatastoreConnString)
        Assert.True(aDB.TestConnection())
        aServer.Server = IO.Path.Combine(aSmsApp, "web", "data", "none.mdb")
        aServer.ConstructConnectionStr()
        aDB.SetConnStr(aServer.DatastoreConnString)
        ' Pointing Server at a file that does not exist makes the test connection fail and leaves
        ' a non-empty message in DBStatus.
        Assert.False(aDB.TestConnection())
        Assert.NotEmpty(aDB.DBStatus)
        aServer.DBType = 2
        aServer.AuthType = 2
        aServer.UserID = "sa"
        ' With type 2 and auth type 2, the built string carries a catalog and a user id. Only the
        ' string is checked, and no connection is tried.
        aServer.ConstructConnectionStr()
        Assert.Contains("Initial Catalog=FluidSMS;User Id=sa;", aServer.DatastoreConnString)
    End Sub

    ''' <summary>A profile of the type on the local port, in the page's session and chosen in its list, as Display leaves them.</summary>
    Private Shared Function MailProfile(ByVal inPage As Page, ByVal inType As Integer, ByVal inPort As Integer, Optional ByVal inUser As String = "") As DropDownList
        Dim aMgr As New MailServerInfoMgr
        aMgr.AddServerInfo(New ServerInfo With {.ProfileName = "local", .Server = "127.0.0.1", .Port = inPort, .UserID = inUser, .Password = "pw", .SvrType = inType})
        ' Stores the type-filtered profile list under the session key the page reads, and the
        ' list's value is the OID of element 1.
        inPage.Session("aMailServerInfoList") = aMgr.GetServerInfoList(inType, False)
        Dim aList As New DropDownList
        aList.Items.Add(New ListItem("local", CStr(CType(inPage.Session("aMailServerInfoList")(1), ServerInfo).OID)) With {.Selected = True})
        Return aList
    End Function

    Private Class TestMailSettings
        Inherits MailADServerSettings

        Public Function SendTest(ByVal inProfiles As DropDownList) As String
            ' The handler reads the chosen profile, both addresses and the status label from these
            ' fields, which are filled here because no markup exists.
            ProfileNameDList = inProfiles
            FrEmailText = New TextBox With {.Text = "gateway@example.com"}
            ToEmailText = New TextBox With {.Text = "admin@example.com"}
            Status = New Label
            TestEmailBtn_Click(Nothing, EventArgs.Empty)
            Return Status.Text
        End Function

        ''' <summary>Opens the page, which chooses the first profile, and deletes that one.</summary>
        Public Sub DeleteFirst()
            ProfileNameDList = New DropDownList
            ProfileNameText = New TextBox
            MailServer = New TextBox
            MailPort = New TextBox
            MailUserID = New TextBox
            MailPassword = New TextBox
            EnableSSLCheck = New CheckBox
            FrEmailText = New TextBox
            ToEmailText = New TextBox
            Status = New Label
            ' Page_Load fills the new list from the store and selects its first profile, and
            ' DelBtn_Click then deletes whichever profile is selected.
            Page_Load(Nothing, EventArgs.Empty)
            DelBtn_Click(Nothing, EventArgs.Empty)
        End Sub
    End Class

    <Fact>
    Public Sub SmtpProfileSendsATestMailToItsServer()
        ' A local responder takes the SMTP session on its Port, and Text() returns what the page
        ' sent.
        Dim aServer As LineResponder = LineResponder.Smtp()
        Dim aPage As TestMailSettings = SmsPage(New TestMailSettings)
        Assert.Equal("Test Email Sent Successfully", aPage.SendTest(MailProfile(aPage, 1, aServer.Port)))
        Assert.Contains("Subject: Test Email Subject", aServer.Text())
    End Sub

    <Fact>
    Public Sub DeletingTheFirstOfThreeSmtpProfilesKeepsTheOtherTwo()
        Dim aMgr As New MailServerInfoMgr
        For Each aName As String In {"a", "b", "c"}
            aMgr.AddServerInfo(New ServerInfo With {.ProfileName = aName, .Server = "127.0.0.1", .Port = 25, .SvrType = 1})
        Next
        SmsPage(New TestMailSettings).DeleteFirst()
        ' Only profile "a" is gone, and the two others keep their order.
        Assert.Equal({"b", "c"}, aMgr.GetServerInfoList(1, False).Cast(Of ServerInfo).Select(Function(p) p.ProfileName))
    End Sub

    Private Class TestPop3Settings
        Inherits POP3ServerSettings

        Public Function Test(ByVal inProfiles As DropDownList) As String
            ProfileNameDList = inProfiles
            Status = New Label
            ' Unlike the SMTP test, this handler runs with a current context. It is cleared again
            ' afterwards, so the rest of the test sees none.
            HttpContext.Current = NewContext()
            TestServerBtn_Click(Nothing, EventArgs.Empty)
            HttpContext.Current = Nothing
            Return Status.Text
        End Function
    End Class

    <Fact>
    Public Sub Pop3ProfileTestShowsTheServersRefusal()
        ' The responder greets with +OK and answers every line with +OK except PASS, which is
        ' refused. The page therefore gets through USER and fails only on the password.
        Dim aServer As New LineResponder("+OK ready", Function(aLine) If(aLine.StartsWith("PASS"), "-ERR invalid password", "+OK"))
        Dim aPage As TestPop3Settings = SmsPage(New TestPop3Settings)
        ' The status begins with the page's failure text and then the server's own reply. The
        ' profile's user id is the one sent with USER.
        Assert.StartsWith("POP3 Server Connects Failure.<br>-ERR invalid password", aPage.Test(MailProfile(aPage, 2, aServer.Port, "smsbox")))
        Assert.Contains("USER smsbox", aServer.Text())
    End Sub

    Private Class TestManageUser
        Inherits ManageUser
        Protected Overrides ReadOnly Property SupportAutoEvents As Boolean = False

        Public Function Insert(ByVal inUserID As String) As String
            Status = New Label
            ' The values use the keys the grid would post, with credit fields as text and
            ' bound_credit as the string "False".
            InsertData(New ASPxDataInsertingEventArgs(Values("userid", inUserID, "pwd", "secret1", "transmissionOid", "0", "avail_credit", "0", "used_credit", "0", "bound_credit", "False")))
            Return Status.Text
        End Function

        ''' <summary>
        ''' ProcessRequest on the user's context gives the page its session user before DeleteData
        ''' runs. The oid is passed both as the key and as the old value.
        ''' </summary>
        Public Sub Delete(ByVal inContext As HttpContext, ByVal inOid As Long)
            Status = New Label
            DataGridView = New ASPxGridView
            ProcessRequest(inContext)
            DeleteData(New ASPxDataDeletingEventArgs(Values("oid", inOid), Values("oid", inOid)))
        End Sub
    End Class

    <Fact>
    Public Sub ManageUserAddsNoUserBeyondTheLicencesLimit()
        ' The shipped store has no licence, so even the first extra user goes over the limit, and
        ' only the admin row remains.
        Assert.Equal("Error: License User Exceeded!", SmsPage(New TestManageUser).Insert("joe"))
        Assert.Equal(1, New UserMgr().GetUsers().Rows.Count)
    End Sub

    <Fact>
    Public Sub ManageUserDeletesAUserButNotTheOneLoggedIn()
        Dim aMgr As New UserMgr
        aMgr.AddLocalUser(New User With {.UserID = "joe", .Password = "secret1"})
        Dim aAdmin As User = aMgr.GetUser("admin", "admin")
        Call New TestManageUser().Delete(UserContext(aAdmin), aMgr.GetUser("joe", "secret1").OID)
        ' The second call asks to delete the admin who is logged in, and the page keeps that user.
        ' Joe, deleted by the first call, is the only row gone.
        Call New TestManageUser().Delete(UserContext(aAdmin), aAdmin.OID)
        Assert.Equal({"admin"}, aMgr.GetUsers().Rows.Cast(Of DataRow).Select(Function(r) CStr(r("userid"))))
    End Sub

    <Fact>
    Public Sub AllUsersListIncludesAUserWithoutATransmissionGroup()
        Assert.Equal({"admin"}, New UserMgr().GetAllUsers().Rows.Cast(Of DataRow).Select(Function(r) CStr(r("userid"))))
    End Sub

    <Fact>
    Public Sub NewTransmissionGroupCopiesTheDefaultGroupButIsNoDefault()
        Dim aMgr As New TransmissionOptionMgr
        aMgr.AddTransmissionOption(New Hashtable From {{"TransmissionGpName", "Standard"}})
        ' The UPDATE has no WHERE, so every existing group becomes the default with these settings
        ' before VIP is added.
        aMgr.ExecSQL("UPDATE fl_transmission_option SET IsDefault = 1, SendSMS = 0, SendEmail = 1, FailureRetries = 2, RetryMin = 5, SendMethod = 2, RouteUserMSvrOid = 3, MessageSettings = '{UserName}: {MessageText}'")
        aMgr.AddTransmissionOption(New Hashtable From {{"TransmissionGpName", "VIP"}})
        Dim aVip As DataRow = aMgr.GetTransmissionList().Select("TransmissionGpName = 'VIP'")(0)
        ' CStr of a Boolean column gives "True" or "False". VIP copies every setting of the
        ' default group except IsDefault.
        Assert.Equal({"False", "False", "True", "2", "5", "2", "3", "{UserName}: {MessageText}"}, {"IsDefault", "SendSMS", "SendEmail", "FailureRetries", "RetryMin", "SendMethod", "RouteUserMSvrOid", "MessageSettings"}.Select(Function(c) CStr(aVip(c))))
    End Sub

    <Fact>
    Public Sub TransmissionGroupOfAnIncomingFilterIsReportedAsInUse()
        Dim aFilters As New FiltersMgr
        ' An empty oid adds a new filter. TransmissionOid holds a comma-separated list, and a
        ' group counts as in use when it appears in that list.
        aFilters.UpdateFilter(New Hashtable From {{"oid", ""}, {"Name", "stop"}, {"Filter", "Message LIKE '%STOP%'"}, {"TransmissionOid", "3, 7"}, {"UserOid", 1}})
        Assert.True(aFilters.IsInFilter("7"))
        Assert.False(aFilters.IsInFilter("4"))
    End Sub

    <Fact>
    Public Sub IncomingFilterMovedUpTakesThePlaceAboveAndPrioritiesStayOneToN()
        Dim aMgr As New FiltersMgr
        For Each aName As String In {"a", "b", "c"}
            aMgr.UpdateFilter(New Hashtable From {{"oid", ""}, {"Name", aName}, {"Filter", ""}, {"TransmissionOid", "1"}, {"UserOid", 1}})
        Next
        Dim aLast As DataRow = aMgr.GetAllFilters().Rows(2)
        ' With three filters at priorities 1 to 3, c goes from 3 to 1.5 and so sorts between a and
        ' b. The priorities are then renumbered 1, 2, 3, giving a, c, b.
        aMgr.UpdateFilterPriority(CDbl(aLast("FilterPriority") - 1.5), CStr(aLast("oid")))
        Assert.Equal({"a:1", "c:2", "b:3"}, aMgr.GetAllFilters().Rows.Cast(Of DataRow).Select(Function(r) r("Name") & ":" & CInt(r("FilterPriority"))))
    End Sub

    <Fact>
    Public Sub IncomingSmsLogListsTheNewestFirstAndDeletesTheChosen()
        Dim aLog As New LogMgr
        ' Rows get oids 1 to 3 in insert order. The second row has the latest date and the third
        ' the earliest, so newest first is 2, 1, 3.
        For Each aDate As String In {"2026-01-02 10:00:00", "2026-01-03 10:00:00", "2026-01-01 10:00:00"}
            aLog.aDB.ExecSQL("INSERT INTO fl_smsin (MessageDate, IncomingNumber, Message) VALUES ('" & aDate & "', '5550100', 'hi')")
        Next
        ' Rows come from one table read, so both oids are still taken from that table after the
        ' delete.
        Dim aRows = aLog.GetSMSIn().Rows.Cast(Of DataRow)
        Assert.Equal({2, 1, 3}, aRows.Select(Function(r) CInt(r("oid"))))
        ' The oids to delete are passed as one comma-separated string, here "2,3".
        aLog.DeleteSMSIn(aRows(0)("oid") & "," & aRows(2)("oid"))
        Assert.Equal({1}, aLog.GetSMSIn().Rows.Cast(Of DataRow).Select(Function(r) CInt(r("oid"))))
    End Sub

    Private Class TestSendSMS
        Inherits FMSendSMS

        Public Overloads Function Send(ByVal inNos As String, ByVal inGroup As String) As String
            Dim aDB As New AccessDB
            ' The SMS domain is inserted, and the first domain row from the store is handed to
            ' SendSMS as the domain every number is mailed to.
            aDB.ExecSQL("INSERT INTO fl_smtp_domain (domainname, domaintype) VALUES ('sms.example.com', 1)")
            Return SendSMS(New Hashtable From {{"sender", "joe@example.com"}, {"subject", "From Web Send"}, {"content", "Meeting at 3"}}, inNos, "", inGroup, aDB.GetDT("SELECT * FROM fl_smtp_domain").Rows(0))
        End Function
    End Class

    <Fact>
    Public Sub SendSmsMailsTheNumbersAndTheGroupsMobilesToTheSmsDomainOnTheLocalSmtpPort()
        Dim aServer As LineResponder = LineResponder.Smtp()
        Dim aDB As New AccessDB
        ' Points the configured SMTP port at the responder, so the page's mail goes there.
        aDB.ExecSQL("UPDATE fl_sys_config SET SmtpPort = " & aServer.Port)
        aDB.ExecSQL("INSERT INTO fl_contact (oid, mobileno) VALUES (1, '5550201'), (2, '')")
        ' Both contacts are in group 9, but only contact 1 has a mobile number.
        aDB.ExecSQL("INSERT INTO fl_contactlink (contactoid, contactgroupoid) VALUES (1, 9), (2, 9)")
        ' The numbers are split on semicolons, so the blank entry between them is among the items.
        ' Each expected number, from the argument or from the group, must show up as a recipient
        ' at the SMS domain.
        Assert.Equal("", SmsPage(New TestSendSMS).Send("5550100; ;5550101", "9"))
        Dim aMail As String = aServer.Text()
        Assert.Contains("RCPT TO:<5550100@sms.example.com>", aMail)
        Assert.Contains("RCPT TO:<5550101@sms.example.com>", aMail)
        Assert.Contains("RCPT TO:<5550201@sms.example.com>", aMail)
        Assert.Contains("Meeting at 3", aMail)
    End Sub

    Private Class TestSendMsg
        Inherits sendmsg
        Protected Overrides ReadOnly Property SupportAutoEvents As Boolean = False

        Public Sub Open(ByVal inQuery As String)
            ' Credentials and message come only from the query string, and the context has no
            ' session user.
            ProcessRequest(NewContext(inQuery))
        End Sub
    End Class

    <Fact>
    Public Sub SendMsgQueuesAPendingSmsForAKnownUserOnly()
        Call New UserMgr().AddLocalUser(New User With {.UserID = "joe", .Password = "secret1", .Email = "joe@example.com"})
        ' The wrong password queues nothing, which is why exactly one row is expected after the
        ' second call.
        Call New TestSendMsg().Open("user=joe&password=wrong&to=5550100&text=hi")
        Call New TestSendMsg().Open("user=joe&password=secret1&to=5550100&text=hi")
        Dim aRows As DataRowCollection = New LogMgr().GetSMSOut().Rows
        Assert.Equal(1, aRows.Count)
        ' The recipient is stored with a trailing semicolon, the sender is the user's email, and
        ' the row waits as PENDING in US_ASCII.
        Assert.Equal({"5550100;", "hi", "PENDING", "joe@example.com", "US_ASCII"}, {"Recipient", "Message", "Status", "Sender", "Charset"}.Select(Function(c) CStr(aRows(0)(c))))
    End Sub

End Class
