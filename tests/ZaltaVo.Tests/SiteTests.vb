Imports DevExpress.Web.ASPxNavBar
Imports Xunit

' The site's own classes as its pages call them: login and the page checks (LoginMgr), the menu
' trimmed by the licence, the licence page's key check, the fax queue (FaxmanMgr), the service
' state text (Localizer), the log's document link, the desktop client's send-fax page and its
' upload link, the line monitor. One class, since the page tests set HttpContext.Current.
Public Class SiteTests

    ''' <summary>
    ''' xUnit builds a new instance for every test, so each test starts from a fresh copy of
    ''' config.mdb made by the data script; True overwrites the copy left by the previous test.
    ''' </summary>
    Public Sub New()
        Dim aDest As String = FlShared.UtilElleVia.GetAppPath() & "db/"
        IO.Directory.CreateDirectory(aDest)
        IO.File.Copy(IO.Path.Combine(TestData.NewAppFolder(), "db", "config.mdb"), aDest & "config.mdb", True)
    End Sub

    ''' <summary>
    ''' Builds a request for Menu.aspx with the given query string, a response written to a
    ''' StringWriter, and an in-process session, so the pages and LoginMgr can run outside a web
    ''' server.
    ''' </summary>
    Private Shared Function NewContext(Optional ByVal inQuery As String = "") As HttpContext
        Dim aContext As New HttpContext(New HttpRequest("", "http://localhost/Menu.aspx", inQuery), New HttpResponse(New IO.StringWriter))
        ' Without this step the context has no session, and every Session access in the code under
        ' test would fail.
        SessionStateUtility.AddHttpSessionStateToContext(aContext, New HttpSessionStateContainer("s", New SessionStateItemCollection, New HttpStaticObjectsCollection, 20, True, HttpCookieMode.UseCookies, SessionStateMode.InProc, False))
        Return aContext
    End Function

    <Fact>
    Public Sub LogsInTheSeededAdminAndRefusesAWrongPassword()
        Dim aSession As HttpSessionState = NewContext().Session
        Assert.False(LoginMgr.Login(aSession, "admin", "wrong"))
        ' A failed login must leave no user in the session.
        Assert.Null(aSession("User"))
        Assert.True(LoginMgr.Login(aSession, "admin", "admin"))
        Assert.Equal("Administrator", CType(aSession("User"), DataRow)("username"))
        ' The fresh data has no licence, so the licence info stored at login does not allow the
        ' user to proceed.
        Assert.False(CBool(CType(aSession("LicenseInfo"), Hashtable)("canproceed")))
    End Sub

    <Fact>
    Public Sub PageCheckLetsAUserThroughAndSendsAMissingSessionOut()
        Dim aContext As HttpContext = NewContext()
        LoginMgr.Login(aContext.Session, "admin", "admin")
        ' A logged-in admin passes the check, and no redirect is set on the response.
        LoginMgr.CheckAdminCurUser(aContext.Session, aContext.Response, False)
        Assert.Null(aContext.Response.RedirectLocation)

        ' Clearing the session removes the user, so the next check redirects to the session-out
        ' page.
        aContext.Session.Clear()
        LoginMgr.CheckCurUser(aContext.Session, aContext.Response, False)
        Assert.Equal("/SessionOut.aspx", aContext.Response.RedirectLocation)
    End Sub

    ' Menu without its view: the navigation bar is five groups of four items, as in Menu.aspx;
    ' Page_Load is wired by its Handles clause only, as web.config sets.
    Private Class TestMenu
        Inherits Menu

        Protected Overrides ReadOnly Property SupportAutoEvents As Boolean = False

        ''' <summary>
        ''' Fills the navigation bar the page trims, puts a Local user with the given role and the
        ''' licence flag into the session, and runs the whole page life cycle through
        ''' ProcessRequest.
        ''' </summary>
        Public Function Show(ByVal inRole As String, ByVal inCanProceed As Boolean) As String
            Navbar = New ASPxNavBar
            For g As Integer = 0 To 4
                Navbar.Groups.Add(New NavBarGroup With {.Text = "G" & g})
                For i As Integer = 0 To 3
                    Navbar.Groups(g).Items.Add(New NavBarItem With {.Text = "G" & g & "." & i})
                Next
            Next
            Dim aUser As New DataTable
            aUser.Columns.Add("usertype")
            aUser.Columns.Add("userrole")
            Dim aContext As HttpContext = NewContext()
            ' Rows.Add returns the new DataRow, and that row is stored in the session as the user.
            aContext.Session("User") = aUser.Rows.Add("Local", inRole)
            aContext.Session("LicenseInfo") = New Hashtable From {{"canproceed", inCanProceed}}
            ProcessRequest(aContext)
            ' Only groups and items still in the bar are listed, each as "Gn:item,item", so
            ' removed ones do not appear.
            Return String.Join(" ", Navbar.Groups.Select(Function(g) g.Text & ":" & String.Join(",", g.Items.Select(Function(i) i.Text))))
        End Function
    End Class

    <Fact>
    Public Sub MenuHidesTheLicensedGroupsWithoutALicence()
        ' Without a licence, an admin keeps only items 2 and 3 of group 4; a licensed Normal user
        ' keeps all of groups 1 and 4.
        Assert.Equal("G4:G4.2,G4.3", New TestMenu().Show("Admin", False))
        Assert.Equal("G1:G1.0,G1.1,G1.2,G1.3 G4:G4.0,G4.1,G4.2,G4.3", New TestMenu().Show("Normal", True))
    End Sub

    Private Class TestLicense
        Inherits License

        Public Function Save(ByVal inKey As String) As String
            ' The OID -1 and a fresh status panel are all SaveRecord needs to try to store a new
            ' key.
            OID = New HiddenField With {.Value = "-1"}
            LicenseKey = New DevExpress.Web.ASPxEditors.ASPxTextBox With {.Text = inKey}
            Status = New Label
            StatusPanel = New DevExpress.Web.ASPxCallbackPanel.ASPxCallbackPanel
            SaveRecord()
            Return Status.Text
        End Function
    End Class

    <Fact>
    Public Sub LicencePageRefusesAnInvalidKey()
        Assert.Equal("The licence key is invalid.", New TestLicense().Save("ABCDE-12345-FGHIJ"))
        ' A refused key must leave the licence table empty.
        Assert.Equal(0, New FlShared.ConfigDB().GetCount("fl_license"))
    End Sub

    <Fact>
    Public Sub FaxQueueListsAFaxWaitingToGoAndCancelsIt()
        ' The fax is scheduled a day ahead, so it stays pending and does not appear among the
        ' sending faxes. UserData carries the sender's address, which the pending list matches
        ' against the email of a Normal user.
        Dim aFax As New DataTech.FaxManNet.Fax With {.FaxNumber = "5550100", .SendDateTime = Now.AddDays(1), .UserData = "<senderemail>ann@example.org</senderemail>"}
        Dim aId As Integer = New DataTech.FaxManNet.FaxMan().SendFax(aFax)
        Dim aMgr As New FaxmanMgr
        Dim aUser As New DataTable
        aUser.Columns.Add("userrole")
        aUser.Columns.Add("email")

        ' The same table gains a row on each call, and each call gets only its own row.
        Assert.Contains(aId, aMgr.GetPendingFaxes("", "", "", aUser.Rows.Add("Normal", "ann@example.org")).Rows.Cast(Of DataRow).Select(Function(r) CInt(r("FaxId"))))
        Assert.DoesNotContain(aId, aMgr.GetPendingFaxes("", "", "", aUser.Rows.Add("Normal", "bob@example.org")).Rows.Cast(Of DataRow).Select(Function(r) CInt(r("FaxId"))))
        Assert.DoesNotContain(aId, aMgr.GetSendingFaxes("", "", "", Nothing).Rows.Cast(Of DataRow).Select(Function(r) CInt(r("FaxId"))))

        aMgr.CancelFaxes(New List(Of Object) From {aId})
        ' After CancelFaxes the fax is gone from the pending list too.
        Assert.DoesNotContain(aId, aMgr.GetPendingFaxes("", "", "", Nothing).Rows.Cast(Of DataRow).Select(Function(r) CInt(r("FaxId"))))
    End Sub

    Private Class TestShowDocument
        Inherits ShowDocument
        Protected Overrides ReadOnly Property SupportAutoEvents As Boolean = False
    End Class

    <Fact>
    Public Sub DocumentLinkOfTheLogOpensTheFax()
        Dim aDbFolder As String = FlShared.UtilElleVia.GetAppPath() & "db/"
        IO.File.Copy(IO.Path.Combine(TestData.NewAppFolder(), "db", "faxlog.mdb"), aDbFolder & "faxlog.mdb", True)
        ' An empty file is enough because the test checks only the response's content type.
        IO.File.WriteAllText(aDbFolder & "fax.tif", "")
        Dim aLog As New FlShared.FaxLogDB
        Dim aDT As DataTable = aLog.GetEmptyDT("fl_infax", "oid")
        aDT.Rows.Add(aDT.NewRow())
        aDT.Rows(0)("filepath") = aDbFolder & "fax.tif"
        aLog.UpdateDT(aDT)
        ' DocHtml renders a link to the document; the regex takes the text after "?" up to the
        ' closing quote, which is the query string the page is then opened with.
        Dim aHref As String = Text.RegularExpressions.Regex.Match(UtilWeb.DocHtml(CStr(aLog.GetMaxOID("fl_infax")), "rcv"), "\?([^""]*)").Groups(1).Value
        Dim aContext As HttpContext = NewContext(aHref)
        LoginMgr.Login(aContext.Session, "admin", "admin")

        Call New TestShowDocument().ProcessRequest(aContext)

        Assert.Equal("file", aContext.Response.ContentType)
    End Sub

    ' The desktop client opens the send page for its upload, named "<time>~<email>~<name>", without a login.
    Private Class TestSendFax
        Inherits FMSendFax
        Protected Overrides ReadOnly Property SupportAutoEvents As Boolean = False

        ''' <summary>The session user after the client opens the page for the address and file.</summary>
        Public Function Open(ByVal inEmail As String, ByVal inFileName As String) As DataRow
            Embed = New DevExpress.Web.ASPxHiddenField.ASPxHiddenField
            FromClientFileLink = New DevExpress.Web.ASPxEditors.ASPxHyperLink
            filebrowserow = New UI.HtmlControls.HtmlTableRow
            filestaticrow = New UI.HtmlControls.HtmlTableRow
            SendButton = New DevExpress.Web.ASPxEditors.ASPxButton
            SenderEmail = New DevExpress.Web.ASPxEditors.ASPxLabel
            Status = New Label
            DataGridView = New DevExpress.Web.ASPxGridView.ASPxGridView
            ' The page gets the address and file name from the query string and runs with no login
            ' beforehand.
            Dim aContext As HttpContext = NewContext("email=" & inEmail & "&filename=" & inFileName)
            ProcessRequest(aContext)
            Return aContext.Session("User")
        End Function
    End Class

    <Fact>
    Public Sub ClientSendFaxLogsInOnlyForAFileUploadedForThatAddress()
        Call New FlShared.ConfigDB().ExecSQL("INSERT INTO fl_user (userid, username, email, usertype) VALUES ('ann', 'Ann', 'ann@example.org', 'Local')")
        Dim aUpload As String = FlShared.UtilElleVia.GetFileUploadPath()
        IO.Directory.CreateDirectory(aUpload)
        ' Only a file that exists and is named for the requested address should log in the user
        ' with that address; the other two requests name a missing file and another address's
        ' file.
        IO.File.WriteAllText(aUpload & "1~ann@example.org~a.tif", "")
        IO.File.WriteAllText(aUpload & "1~bob@example.org~b.tif", "")
        Assert.Equal("Ann", New TestSendFax().Open("ann@example.org", "1~ann@example.org~a.tif")("username"))
        Assert.Null(New TestSendFax().Open("ann@example.org", "2~ann@example.org~none.tif"))
        Assert.Null(New TestSendFax().Open("ann@example.org", "1~bob@example.org~b.tif"))
    End Sub

    Private Class TestShowDocUpload
        Inherits ShowDocUpload
        Protected Overrides ReadOnly Property SupportAutoEvents As Boolean = False
    End Class

    ' The send page's link to the client's upload opens it in a logged-in session only.
    <Fact>
    Public Sub UploadLinkOpensTheFileOnlyForALoggedInUser()
        Dim aUpload As String = FlShared.UtilElleVia.GetFileUploadPath()
        IO.Directory.CreateDirectory(aUpload)
        IO.File.WriteAllText(aUpload & "1~ann@example.org~a.tif", "page")
        Dim aContext As HttpContext = NewContext("filename=1~ann@example.org~a.tif")
        Call New TestShowDocUpload().ProcessRequest(aContext)
        ' Without a session user the page redirects instead of sending the file.
        Assert.Equal("/SessionOut.aspx", aContext.Response.RedirectLocation)

        aContext = NewContext("filename=1~ann@example.org~a.tif")
        LoginMgr.Login(aContext.Session, "admin", "admin")
        Call New TestShowDocUpload().ProcessRequest(aContext)
        Assert.Null(aContext.Response.RedirectLocation)
        Assert.Equal("file", aContext.Response.ContentType)
    End Sub

    ' The monitor page listens to the fax engine; a fax the engine sends shows on its line.
    Private Class TestMonitor
        Inherits FMMonitor
        Protected Overrides ReadOnly Property SupportAutoEvents As Boolean = False

        ''' <summary>
        ''' The caller keeps the context so that it can read the monitor table the page puts into
        ''' Application.
        ''' </summary>
        Public Sub Open(ByVal inContext As HttpContext)
            DataGridView = New DevExpress.Web.ASPxGridView.ASPxGridView
            ProcessRequest(inContext)
        End Sub
    End Class

    <Fact>
    Public Sub LineMonitorShowsTheFaxTheEngineSends()
        Dim aConfig As New FlShared.ConfigDB
        Dim aModems As DataTable = aConfig.GetEmptyDT("fl_modem", "oid")
        Dim aModem As DataRow = aModems.NewRow()
        aModems.Rows.Add(aModem)
        aModem("line") = 1
        aModem("port") = 1
        aModem("send") = True
        aConfig.UpdateDT(aModems)
        Dim aContext As HttpContext = NewContext()
        LoginMgr.Login(aContext.Session, "admin", "admin")
        Call New TestMonitor().Open(aContext)

        Dim aFile As String = FlShared.UtilElleVia.GetAppPath() & "db/page.tif"
        ' A blank 200 by 300 bitmap saved as TIFF gives the engine a real page to send.
        Using aPage As New Drawing.Bitmap(200, 300)
            aPage.Save(aFile, Drawing.Imaging.ImageFormat.Tiff)
        End Using
        Dim aFM As New DataTech.FaxManNet.FaxMan
        aFM.SendFax(New DataTech.FaxManNet.Fax With {.FaxNumber = "5557000", .FaxFiles = New List(Of String) From {aFile}})
        aFM.QueryLog("")

        Dim aLine As DataRow = CType(aContext.Application("MonitorHT"), DataTable).Rows(0)
        ' The monitor row is updated while the engine sends the fax, so this polls up to 50 times
        ' at 100 ms, about 5 seconds, before the asserts.
        For i As Integer = 1 To 50
            If CStr(aLine("faxno")) = "5557000" Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.Equal("5557000", aLine("faxno"))
        Assert.Equal("Sending page data", aLine("status"))
    End Sub

    <Fact>
    Public Sub FaxServiceStateIsAMessageUnlessItRuns()
        ' Running maps to an empty message, and any other state to a message that names the state.
        Assert.Equal("", Localizer.FaxServiceStatus("Running"))
        Assert.Contains("Stopped", Localizer.FaxServiceStatus("Stopped"))
    End Sub

End Class
