Imports System.Threading
Imports FlShared
Imports QuaroRel
Imports Xunit

''' <summary>
''' xUnit builds a new instance for each test, so every test gets its own responder, its own temp
''' folder and fresh copies of the four database files before any attendant code runs.
''' </summary>
Public Class AttendantTests
    ''' <summary>
    ''' Every mail the attendant sends reaches this responder on a free loopback port. It keeps each
    ''' accepted mail in Mails and answers 550 to any line naming refused.test.
    ''' </summary>
    Private ReadOnly aSmtp As New SmtpResponder()
    ''' <summary>
    ''' The "N" format gives 32 hex digits with no hyphens, so the folder name is unique per
    ''' instance. The trailing slash lets later paths be joined by plain concatenation, as in aTemp
    ''' &amp; "ok".
    ''' </summary>
    Private ReadOnly aTemp As String = Path.Combine(Path.GetTempPath(), "att-" & Guid.NewGuid().ToString("N")) & "/"

    ' The service's data files under db/ of its application folder, fresh from the shipped schema; the
    ' mail server that OnStart (behind the licence check) loads from fl_mailserver.
    Public Sub New()
        Dim aData As String = TestData.NewAppFolder()
        Directory.CreateDirectory(UtilElleVia.GetAppPath() & "db")
        For Each aFile As String In {"config.mdb", "queue.mdb", "sendmail.mdb", "scanfolderlog.mdb"}
            ' The overwrite flag is True, so a copy left by an earlier test is replaced and each
            ' test starts from the shipped schema.
            File.Copy(Path.Combine(aData, "db", aFile), UtilElleVia.GetAppPath() & "db/" & aFile, True)
        Next
        UtilFluidMonitorAttendant.MailServerHT = New Hashtable From {{"server", "127.0.0.1"}, {"port", aSmtp.Port}, {"userid", ""}, {"pwd", ""}, {"enable_ssl", False}}
    End Sub

    ' The first fl_scanfolder row, as the site's scan-folder page keeps it; each data location has its own folder.
    Private Function SetScanRow(ByVal inDataLoc As String, ByVal inAvail As String) As String
        Dim aDB As New ConfigDB
        ' The table is cleared first, so the row written below is the only scan-folder row the
        ' attendant can find.
        aDB.ClearTable("fl_scanfolder")
        ' Asking for oid "-1" yields a table whose Rows(0) is a new row to fill, the same way the
        ' contact tests save new rows.
        Dim aDT As DataTable = aDB.GetDTByOID("fl_scanfolder", "-1")
        Dim aValues As New Dictionary(Of String, Object) From {
            {"statusactive", "1"}, {"srcfolder", aTemp & "in" & inDataLoc}, {"srcextension", "*.txt"}, {"foldersuccess", aTemp & "ok"},
            {"folderfailure", aTemp & "failed"}, {"srcdataloc", inDataLoc}, {"srcdatasep", ";"}, {"destsenderemail", "scan@example.test"},
            {"destrecipientemail", "{0}"}, {"destsubject", "Invoice {1}"}, {"destcontent", "File {srcfilename}"}, {"destatt", "1"},
            {"destserver", "127.0.0.1"}, {"destserverport", aSmtp.Port}, {"noticesuccess", "1"}, {"noticefailure", "1"},
            {"noticesuccessemail", "admin@example.test"}, {"noticefailureemail", "admin@example.test"}, {"avail", inAvail}}
        ' The separator ";" splits the data into fields: {0} becomes the recipient and {1} goes
        ' into the subject. For the line "x;7" the mail goes to x with subject "Invoice 7", as the
        ' first test asserts.
        For Each aPair In aValues
            aDT.Rows(0)(aPair.Key) = aPair.Value
        Next
        aDB.UpdateDT(aDT)
        ' The input folder name ends in the data location, so the two passes of the first test
        ' read from separate folders.
        Directory.CreateDirectory(aTemp & "in" & inDataLoc)
        Return aTemp & "in" & inDataLoc & "/"
    End Function

    ''' <summary>
    ''' Polls every 250 ms up to 80 times, about 20 seconds in all. If fewer than inCount rows ever
    ''' appear, it returns the last rows read, so the caller's assertion shows the shortfall instead
    ''' of timing out silently.
    ''' </summary>
    Private Function WaitRows(ByVal inDB As GenericDB, ByVal inCount As Integer) As DataRow()
        Dim aRows As DataRow() = {}
        For i As Integer = 1 To 80
            ' Sorting by oid returns the notices in the order they were queued.
            aRows = inDB.GetDTSort("fl_sendmail", "oid").Select()
            If aRows.Length >= inCount Then Exit For
            Thread.Sleep(250)
        Next
        Return aRows
    End Function

    Private Sub Queue(ByVal inDB As SendMailDB, ByVal inRecipient As String, ByVal inTries As Integer)
        Dim aInfo As New MailInfo With {.SenderEmail = "fax@example.test", .RecipientEmail = inRecipient, .Subject = "Fax received",
            .Body = "notice", .TotalTries = inTries, .RetryInterval = 600, .ScheduleDate = Now.AddSeconds(-2)}
        inDB.QueueEmail("0000000001", "rcv", aInfo, UtilFluidMonitorAttendant.MailServerHT)
    End Sub

    <Fact>
    Public Sub ScanFolderLinesAreMailedAndFiledInTheWindowAndNamesWaitOutsideIt()
        ' Data location "2" reads each line of the file, and an availability table made with True
        ' lets this pass mail at once.
        Dim aIn As String = SetScanRow("2", UtilAvail.GetXMLFromDT(UtilAvail.GetNewAvailDT(True)))
        ' There are three lines but only two notices and two log rows are expected, so the blank
        ' middle line must produce nothing.
        File.WriteAllLines(aIn & "list.txt", {"ann@example.test;7", "", "bob@refused.test;8"})
        Call New ElleViaAttendant().RunScanFolder()

        Dim aNotices As DataRow() = WaitRows(New SendMailDB, 2)
        Assert.Equal({"Fluid Monitor: Success - recipient: ann@example.test", "Fluid Monitor: Failure - recipient: bob@refused.test"}, aNotices.Select(Function(r) CStr(r("subject"))))
        ' Single() also proves that exactly one mail got through. The refused recipient never
        ' reached DATA, and notices are only queued, not sent.
        Dim aMail As String = aSmtp.Mails.Single()
        Assert.Contains("Subject: Invoice 7", aMail)
        ' The destcontent placeholder {srcfilename} puts the file name into the mail.
        Assert.Contains("list.txt", aMail)
        Dim aLog As DataRow() = New ScanFolderMgr().GetDTSort("fl_scanfolderlog", "oid").Select()
        Assert.Equal({"ann@example.test Success", "bob@refused.test Failure"}, aLog.Select(Function(r) r("recipientemail") & " " & r("status")))
        ' One line succeeded and one failed, so the file is expected in both the success and the
        ' failure folders and gone from the input folder.
        Assert.True(File.Exists(aTemp & "ok/list.txt") AndAlso File.Exists(aTemp & "failed/list.txt") AndAlso Not File.Exists(aIn & "list.txt"))
        Assert.Empty(New QueueMgr().GetDTAll("fl_sendmail").Rows)

        ' Second pass: location "1" takes the data from the file name itself, and an empty
        ' availability string means this pass falls outside the window, so the mail is queued
        ' instead of sent.
        aIn = SetScanRow("1", "")
        File.WriteAllText(aIn & "cid@example.test;9.txt", "")
        Call New ElleViaAttendant().RunScanFolder()
        ' There is no row count to poll for here, so the test waits a fixed two seconds for the
        ' attendant to finish.
        Thread.Sleep(2000)
        Dim aQueued As DataRow = New QueueMgr().GetDTAll("fl_sendmail").Rows.Cast(Of DataRow).Single()
        ' currenttry "0" shows the mail was queued untried. The body keeps the whole file name,
        ' extension included.
        Assert.Equal({"cid@example.test", "Invoice 9", "File cid@example.test;9.txt", "0"}, {CStr(aQueued("recipients")), CStr(aQueued("subject")), CStr(aQueued("body")), CStr(aQueued("currenttry"))})
        ' The responder still holds only the first pass's mail, which confirms nothing was sent in
        ' this pass.
        Assert.Single(aSmtp.Mails)
        Assert.False(File.Exists(aIn & "cid@example.test;9.txt"))
    End Sub

    <Fact>
    Public Sub AvailabilityWindowGoesByWeekdayAndHour()
        ' Built with False, the table starts with no hours set. Rows are weekdays and columns
        ' t0–t23 are hours.
        Dim aDT As DataTable = UtilAvail.GetNewAvailDT(False)
        aDT.Rows(0)("t9") = "1"
        ' VB date literals are month/day/year. 1/6/2025 is a Monday (row 0) and 1/12/2025 a Sunday
        ' (row 6), so t9 on Monday covers 9:00–9:59 and t23 on Sunday covers 23:00–23:59.
        aDT.Rows(6)("t23") = "1"
        Dim aErr As String = ""
        Dim aWindow As DataTable = UtilAvail.GetAvailDTFromXML(UtilAvail.GetXMLFromDT(aDT), aErr)
        Assert.Equal("", aErr)
        ' Traced: Monday 9:59 is inside t9, Monday 10:00 is past it, Sunday 23:30 is inside t23,
        ' and Saturday 23:30 falls in an unset row.
        Assert.Equal({True, False, True, False}, {#1/6/2025 9:59:00 AM#, #1/6/2025 10:00:00 AM#, #1/12/2025 11:30:00 PM#, #1/11/2025 11:30:00 PM#}.Select(Function(d) UtilAvail.IsAvail(aWindow, d)))

        ' XML with no rows sets aErr, and the resulting window is treated as never available.
        aWindow = UtilAvail.GetAvailDTFromXML("<avail/>", aErr)
        Assert.NotEqual("", aErr)
        Assert.False(UtilAvail.IsAvail(aWindow, #1/6/2025 9:30:00 AM#))
    End Sub

    <Fact>
    Public Sub NoticePassSendsDueMailsRemovesThemAndReschedulesFailures()
        Dim aDB As New SendMailDB
        ' The first mail has four tries and goes to an accepting recipient. The second has two
        ' tries and goes to refused.test, so it must fail.
        Queue(aDB, "carol@example.test", 4)
        Queue(aDB, "dan@refused.test", 2)
        aDB.BatchProcEmail()

        Assert.Contains("carol@example.test", aSmtp.Mails.Single())
        Dim aLeft As DataRow = aDB.GetDTAll("fl_sendmail").Rows.Cast(Of DataRow).Single()
        ' A sent mail is removed from the table. The failed one stays, not completed, with
        ' currenttry raised from 0 to 1.
        Assert.Equal({"dan@refused.test", "1", "False"}, {CStr(aLeft("recipients")), CStr(aLeft("currenttry")), CStr(CBool(aLeft("completed")))})
        ' nexttrydate is now plus RetryInterval (600 s), and the lower bound of 590 allows for
        ' time spent in the pass.
        Assert.InRange(CDate(aLeft("nexttrydate")), Now.AddSeconds(590), Now.AddSeconds(601))
    End Sub

    <Fact>
    Public Sub GetPendingListsTheDaysActiveQueuedMails()
        Dim aDB As New QueueMgr
        Queue(aDB, "eve@example.test", 1)
        ' GetPending takes dd/MM/yyyy strings. The invariant culture keeps "/" as the separator
        ' whatever the machine's culture is.
        Dim aToday As String = Now.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture)
        Assert.Equal(1, aDB.GetPending(aToday, aToday).Rows.Count)
    End Sub

End Class
