Imports System.Net.Mail
Imports System.Net.Sockets
Imports System.Reflection
Imports DataTech.FaxManNet

''' <summary>
''' Each test gets a new instance of this class, so FaxServer's constructor rebuilds the folders,
''' data files, settings and fax engine before every test, and Dispose stops the SMTP server a test
''' started through Smtp.
''' </summary>
Public Class ElleViaTests
    Inherits FaxServer

    ''' <summary>
    ''' Builds a mail with subject "Quote" and an empty body, carrying one attachment for each file
    ''' path given.
    ''' </summary>
    Private Shared Function Mail(ByVal inFrom As String, ByVal inTo As String, ByVal ParamArray inFiles() As String) As MailMessage
        Dim aMail As New MailMessage(inFrom, inTo, "Quote", "")
        For Each aFile As String In inFiles
            aMail.Attachments.Add(New Attachment(aFile))
        Next
        Return aMail
    End Function

    ''' <summary>A mail to one fax number through the SMTP side, then the process timer's mail step.</summary>
    Private Sub MailToFax(ByVal inFrom As String, ByVal ParamArray inFiles() As String)
        ' The fax number is the local part of the address, and the domain is the fax domain
        ' FaxServer adds to fl_smtp_domain; Document first writes each named file into
        ' working/upload.
        Smtp.Send(Mail(inFrom, "5551000@fax.example.org", inFiles.Select(AddressOf Document).ToArray()))
        Call New ReceiveMailDB().BatchProcEmail()
    End Sub

    ''' <summary>Waits until the engine's lines have sent the faxes on them.</summary>
    Private Sub WaitSent()
        ' Makes up to 100 polls 200 ms apart. It returns as soon as every fax the engine's log 1
        ' lists has status FS_WSEND, which includes an empty log. After about 20 s it returns
        ' without failing the test.
        For i As Integer = 1 To 100
            If Not fx.QueryLog("Log=1").Exists(Function(f) f.FaxStatus <> FaxStatus.FS_WSEND) Then Exit Sub
            Threading.Thread.Sleep(200)
        Next
    End Sub

    ''' <summary>
    ''' Returns the recipients of each queued notice mail in oid order, because Rows sorts by oid.
    ''' </summary>
    Private Function Notices() As String()
        Return Rows(Mails, "fl_sendmail").Select(Function(r) CStr(r("recipients"))).ToArray()
    End Function

    ''' <summary>
    ''' Exposes the protected OnStart, so a test can run the service's whole start path with no
    ''' arguments.
    ''' </summary>
    Private Class Starter
        Inherits FluidMail
        Public Sub Begin()
            OnStart(Nothing)
        End Sub
    End Class

    <Fact>
    Public Sub StartLeavesTheShippedSchemaAsItIsAndStampsTheBuild()
        ' Snapshots the schema by joining the sql text of every sqlite_master entry in both the
        ' config and the fax log databases.
        Dim aSchema As Func(Of String) = Function() String.Join(";", New QuaroRel.GenericDB() {Config, FaxLog}.SelectMany(Function(db) db.GetDT("SELECT sql FROM sqlite_master").Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString)))
        Dim aBefore As String = aSchema()

        ' RunChkNewCols is non-public, so it is reached through reflection on a new FluidMail.
        GetType(FluidMail).GetMethod("RunChkNewCols", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(New FluidMail, Nothing)

        Assert.Equal(aBefore, aSchema())
        Assert.Equal("20110325", Config.GetFirstRow("fl_version")("build"))
    End Sub

    <Fact>
    Public Sub StartLoadsTheSettings()
        ' Start builds a FaxMgr, which loads the settings into the globals that the asserts below
        ' read.
        Start()

        Assert.Equal(UtilElleVia.GetFaxReceivePendingPath(), fx.Server.ReceivePath)
        Assert.Equal(2, CInt(SentHT("sentokfiletype")))
        ' Looked up by the fax's port, an Integer, as ProcessMgr does.
        Assert.Equal(2, CInt(CType(AllLineReceiveHT(2), Hashtable)("line")))
        Assert.NotNull(RoutingLineHT(1))
        Assert.Equal({"dave@example.org"}, RoutingAllHT.Keys.Cast(Of String))
        Assert.Equal("fax@example.org", AdminEmail)
    End Sub

    <Fact>
    Public Sub WithoutAFaxServerRowTheOtherSettingsStillLoad()
        ' Removes the only fl_fmserver row, the one the constructor filled.
        Config.ExecSQL("DELETE FROM fl_fmserver")
        ' Clearing these globals keeps an earlier load's values from satisfying the asserts.
        SentHT = Nothing
        RoutingAllHT = Nothing
        Start()

        ' The constructor set 2 here, so 0 shows the value did not come from the deleted row.
        Assert.Equal(0, CInt(SentHT("sentokfiletype")))
        Assert.Equal({"dave@example.org"}, RoutingAllHT.Keys.Cast(Of String))
    End Sub

    <Fact>
    Public Sub WithoutALicenceTheServiceStartsNothing()
        ' The constructor creates fx, so a Nothing afterwards shows that OnStart did not create an
        ' engine.
        fx = Nothing
        Call New Starter().Begin()

        Assert.Null(fx)
        ' The constructor stopped the listener that reserved this port, so nothing should accept a
        ' connection unless OnStart opened the SMTP server.
        Assert.ThrowsAny(Of SocketException)(Sub() Call New TcpClient().Connect("localhost", CInt(Config.GetFirstRow("fl_sys_config")("SmtpPort"))))
    End Sub

    <Fact>
    Public Sub MailToFaxNumbersBecomesOneFaxPerRecipient()
        Start()
        ' A single mail with two fax recipients.
        Dim aMail As MailMessage = Mail("alice@example.org", "5551000@fax.example.org", Document("quote.tif"))
        aMail.To.Add("5552000@fax.example.org")
        Smtp.Send(aMail)
        Call New ReceiveMailDB().BatchProcEmail()

        Dim aTemp As DataRow() = Rows(FaxLog, "fl_outtemp")
        ' One fl_outtemp row per recipient, in oid order.
        Assert.Equal({"5551000", "5552000"}, aTemp.Select(Function(r) CStr(r("faxnumber"))))
        Assert.All(aTemp, Sub(r) Assert.Equal("alice@example.org", r("senderemail")))
        Dim aFaxes As Log = fx.QueryLog("")
        ' Each temp row's fmfaxid must match the engine's fax ids, in the same order.
        Assert.Equal(aTemp.Select(Function(r) CInt(r("fmfaxid"))), aFaxes.Select(Function(f) f.FaxId))
        Assert.All(aFaxes, Sub(f) Assert.Equal(1, f.TotalPages))
        ' The received mail's row is gone once it has been processed.
        Assert.Empty(Rows(New ReceiveMailDB, "fl_receivemail"))
    End Sub

    <Fact>
    Public Sub FaxFromTheSiteGoesToEveryRecipientOfItsCommandFile()
        Start()
        ' The contact's oid, passed as a string below, names a second recipient with fax number
        ' 5553000.
        Dim aContact As Integer = Add(Config, "fl_contact", "firstname", "Ann", "lastname", "Lee", "company", "Lee and Co", "faxno", "5553000")
        ' The port is the test SMTP server's, so the command mail comes back into the service.
        Dim aSetting As New Hashtable From {{"senderemail", "alice@example.org"}, {"domain", "fax.example.org"}, {"subject", "Order"}, {"body", ""},
            {"host", "localhost"}, {"port", Smtp.Port}, {"schedule", ""}}
        FaxLog.SendFax(aSetting, "5551000", CStr(aContact), New List(Of Attachment) From {New Attachment(Document("order.pdf"))})
        Call New ReceiveMailDB().BatchProcEmail()
        WaitSent()

        Dim aTemp As DataRow() = Rows(FaxLog, "fl_outtemp")
        Assert.Equal({"5551000", "5553000"}, aTemp.Select(Function(r) CStr(r("faxnumber"))))
        Assert.Equal("Ann Lee", aTemp(1)("recipientname"))
        Assert.Equal("Lee and Co", aTemp(1)("recipientcompany"))
        ' Expects both faxes in the engine's log 4.
        Assert.Equal(2, fx.QueryLog("Log=4").Count)
    End Sub

    <Fact>
    Public Sub MailFromAnUnknownSenderGetsANoticeAndNoFax()
        Start()
        ' eve is not among the fl_user entries (alice, bob, carol and dave at example.org).
        MailToFax("eve@example.net", "quote.tif")

        Assert.Empty(Rows(FaxLog, "fl_outtemp"))
        Assert.Empty(fx.QueryLog(""))
        Assert.Equal({"eve@example.net"}, Notices())
    End Sub

    <Fact>
    Public Sub BlockedAttachmentGetsANoticeAndNoFax()
        ' fileaction 2 on TIF is the case this test expects to block the attachment.
        Add(Config, "fl_conversion", "fileext", "TIF", "fileaction", 2)
        Start()
        MailToFax("alice@example.org", "quote.tif")

        Assert.Empty(fx.QueryLog(""))
        Assert.Contains("quote.tif - Blocked", CStr(Rows(Mails, "fl_sendmail").Single()("body")))
    End Sub

    <Fact>
    Public Sub IgnoredAttachmentIsLeftOutOfTheFax()
        ' fileaction 0 on PDF: only quote.tif's single page should reach the fax.
        Add(Config, "fl_conversion", "fileext", "PDF", "fileaction", 0)
        Start()
        MailToFax("alice@example.org", "quote.tif", "terms.pdf")

        Assert.Equal(1, fx.QueryLog("").Single().TotalPages)
    End Sub

    <Fact>
    Public Sub MailThatFailsInProcessingGetsANoticeAndNoFax()
        Start()
        Dim aCmd As String = App & "working/upload/cmd.ffd"
        ' The command file holds unterminated XML and goes out as a second attachment.
        File.WriteAllText(aCmd, "<ellevia><recipients>")
        Smtp.Send(Mail("alice@example.org", "5551000@fax.example.org", Document("quote.tif"), aCmd))
        Call New ReceiveMailDB().BatchProcEmail()

        Assert.Empty(fx.QueryLog(""))
        Assert.Equal({"alice@example.org"}, Notices())
    End Sub

    <Fact>
    Public Sub WithNeedAuthOnlyMailOfALoggedInUserIsTaken()
        ' With NeedAuth set, the server is expected to refuse mail from clients that have not
        ' logged in.
        SetRow(Config, "fl_sys_config", "NeedAuth", True)
        Start()
        Assert.Throws(Of SmtpException)(Sub() Smtp.Send(Mail("alice@example.org", "5551000@fax.example.org", Document("quote.tif"))))
        Assert.Empty(Rows(New ReceiveMailDB, "fl_receivemail"))

        ' Smtp.Send uses the user name as the password too, so this logs in as admin/admin.
        Smtp.Send(Mail("alice@example.org", "5551000@fax.example.org", Document("quote.tif")), "admin")
        Assert.Single(Rows(New ReceiveMailDB, "fl_receivemail"))
    End Sub

    <Fact>
    Public Sub SentAndFailedFaxesAreRecordedConvertedAndNoticed()
        Start()
        MailToFax("alice@example.org", "quote.pdf")
        ' Goes straight to the engine, with the sender given only in UserData.
        fx.SendFax(New Fax With {.UserData = "<senderemail>bob@example.org</senderemail>", .FaxFiles = New List(Of String) From {Document("memo.tif")}})
        WaitSent()
        ' Runs after WaitSent, so both faxes have an outcome in the engine's log.
        Call New ProcessMgr().BatchProcFaxOut()

        Dim aOut As DataRow() = Rows(FaxLog, "fl_outfax")
        Assert.Equal({"SUCCESS", "FAILURE"}, aOut.Select(Function(r) CStr(r("status"))))
        Assert.Equal({"alice@example.org", "bob@example.org"}, aOut.Select(Function(r) CStr(r("senderemail"))))
        Assert.Equal(1, CInt(aOut(0)("line")))
        ' The success row's file is a .pdf and the failure row's a .tif, matching sentokfiletype 2
        ' and sentfailfiletype 0 from the constructor.
        Assert.Equal({".pdf", ".tif"}, aOut.Select(Function(r) Path.GetExtension(CStr(r("filepath")))))
        Assert.All(aOut, Sub(r) Assert.True(File.Exists(CStr(r("filepath")))))
        Assert.Empty(Rows(FaxLog, "fl_outtemp"))
        Assert.Empty(fx.QueryLog(""))
        Assert.Equal({"alice@example.org", "bob@example.org"}, Notices())
    End Sub

    <Fact>
    Public Sub ReceivedFaxIsConvertedRoutedRecordedAndNoticed()
        Start()
        ' The file name gives the remote id 5559999, the one fl_routingremoteid routes to carol.
        File.Copy(Document("scan.tif"), UtilElleVia.GetFaxReceivePendingPath() & "5559999.tif")
        Call New ProcessMgr().BatchProcFaxIn()

        Dim aIn As DataRow = Rows(FaxLog, "fl_infax").Single()
        Assert.Equal("5559999", aIn("remoteid"))
        Assert.Equal(1, CInt(aIn("line")))
        Assert.Equal(".pdf", Path.GetExtension(CStr(aIn("filepath"))))
        Assert.True(File.Exists(CStr(aIn("filepath"))))
        ' line 1: bob, remote id 5559999: carol, all users: dave
        Dim aTo As String() = CStr(aIn("recipients")).TrimEnd(";"c).Split(";"c)
        Assert.Equal({"bob@example.org", "carol@example.org", "dave@example.org"}, aTo.OrderBy(Function(s) s))
        ' One notice goes out, addressed to the same recipient string that fl_infax holds.
        Assert.Equal({CStr(aIn("recipients"))}, Notices())
        Assert.Empty(fx.QueryLog(""))
    End Sub

    <Fact>
    Public Sub ReceivedFaxThatNoRuleRoutesGoesToTheNotRoutedUsers()
        ' With no route-all user and alice in fl_routingnot, a fax no rule matches should reach
        ' alice only.
        Config.ExecSQL("DELETE FROM fl_routingall")
        Add(Config, "fl_routingnot", "useroid", Users("alice"))
        Start()
        Dim aModem As Modem = fx.Modems.Port(1)
        aModem.Receive = False
        aModem.Update()
        File.Copy(Document("scan.tif"), UtilElleVia.GetFaxReceivePendingPath() & "5550000.tif")
        Call New ProcessMgr().BatchProcFaxIn()

        Dim aIn As DataRow = Rows(FaxLog, "fl_infax").Single()
        Assert.Equal(2, CInt(aIn("line")))
        Assert.Equal("alice@example.org", aIn("recipients"))
    End Sub

    <Fact>
    Public Sub HousekeepingDeletesExpiredFilesAndLogs()
        SetRow(Config, "fl_fmserver", "sentokdel", True, "sentokdelinfo", "1_0_0")
        Start()
        Dim aOld As String = Document("old.tif"), aNew As String = Document("new.tif")
        ' Backdates old.tif by 31 days; new.tif keeps the current time.
        File.SetLastWriteTime(aOld, Now.AddDays(-31))
        Dim aSent As String = App & "working/send/1.pdf"
        File.WriteAllText(aSent, "")
        ' Three rows: a two-day-old success with a file, a recent success, and a two-day-old
        ' failure.
        Add(FaxLog, "fl_outfax", "logdate", Now.AddDays(-2), "status", "SUCCESS", "filepath", aSent)
        Add(FaxLog, "fl_outfax", "logdate", Now.AddHours(-1), "status", "SUCCESS")
        Add(FaxLog, "fl_outfax", "logdate", Now.AddDays(-2), "status", "FAILURE")

        HouseKeepMgr.HouseKeep()

        Assert.False(File.Exists(aOld))
        Assert.True(File.Exists(aNew))
        Assert.False(File.Exists(aSent))
        ' Only the two-day-old success row is removed, together with its file.
        Assert.Equal({"SUCCESS", "FAILURE"}, Rows(FaxLog, "fl_outfax").Select(Function(r) CStr(r("status"))))
    End Sub

End Class
