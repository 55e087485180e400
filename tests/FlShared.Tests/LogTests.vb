Imports Xunit

Public Class FaxLogDBTests
    ''' <summary>
    ''' A fresh faxlog.mdb per instance is copied before FaxLogDB is created, because field
    ''' initializers run in order.
    ''' </summary>
    Private ReadOnly aApp As String = AppData.Fresh("faxlog.mdb")
    Private ReadOnly aDB As New FaxLogDB

    ' As ElleVia records them: a new row in an empty table of the log, then UpdateDT.
    Private Function AddFax(ByVal inTable As String, ByVal inDate As Date, ByVal inStatus As String, ByVal inEmail As String, Optional ByVal inFile As String = "") As String
        ' GetEmptyDT gives the table's columns with no rows, so the new row is appended and
        ' inserted by UpdateDT.
        Dim aDT As DataTable = aDB.GetEmptyDT(inTable, "oid")
        Dim aRow As DataRow = aDT.NewRow()
        aRow("logdate") = inDate
        aRow("status") = inStatus
        aRow("filepath") = inFile
        ' Received faxes keep their recipients as XML in <rc> elements; sent faxes keep the
        ' sender's address. Per-user filtering matches on these columns.
        aRow(If(inTable = "fl_infax", "recipientsxml", "senderemail")) = If(inTable = "fl_infax", "<rc>" & inEmail & "</rc>", inEmail)
        aDT.Rows.Add(aRow)
        aDB.UpdateDT(aDT)
        Return CStr(aDB.GetMaxOID(inTable))
    End Function

    <Fact>
    Public Sub ListsReceivedAndSentFaxesBetweenTwoDates()
        AddFax("fl_infax", #12/30/2024 11:00:00 PM#, "", "ann@example.org")
        AddFax("fl_infax", #12/31/2024 9:00:00 AM#, "", "ann@example.org")
        AddFax("fl_infax", #12/31/2024 10:00:00 AM#, "", "bob@example.org")
        AddFax("fl_outfax", #12/31/2024 11:00:00 AM#, "SUCCESS", "ann@example.org")
        AddFax("fl_outfax", #12/31/2024 11:30:00 AM#, "FAILURE", "ann@example.org")
        AddFax("fl_outfax", #1/1/2025 12:00:00 AM#, "SUCCESS", "ann@example.org")
        ' The range is all of 12/31/2024. It includes the 9:00 and 10:00 received faxes and the
        ' 11:00 and 11:30 sent ones, and excludes the 12/30 and 1/1 entries.
        Dim aFrom As Date = #12/31/2024#, aTo As Date = #12/31/2024 11:59:59 PM#

        ' An Admin role sees both received faxes whatever its e-mail is.
        Assert.Equal(2, aDB.GetFaxIn(aFrom, aTo, AppData.UserRow("Admin", "")).Rows.Count)
        ' A Normal role sees only faxes whose recipients XML holds its address, so one of the two
        ' remains.
        Dim aAnn As DataTable = aDB.GetFaxIn(aFrom, aTo, AppData.UserRow("Normal", "ann@example.org"))
        Assert.Equal(#12/31/2024 9:00:00 AM#, aAnn.Rows.Cast(Of DataRow).Single()("logdate"))
        Assert.Equal(1, aDB.GetFaxOut(aFrom, aTo, AppData.UserRow("Normal", "ann@example.org"), "SUCCESS").Rows.Count)
        ' The other user sent no fax, so the status filter finds none for them.
        Assert.Equal(0, aDB.GetFaxOut(aFrom, aTo, AppData.UserRow("Normal", "bob@example.org"), "FAILURE").Rows.Count)
    End Sub

    <Fact>
    Public Sub DeletesListedFaxesWithTheirFilesAndExpiredOnes()
        Dim aPdf As String = aApp & "working/receive/0000000001.pdf"
        Directory.CreateDirectory(Path.GetDirectoryName(aPdf))
        File.WriteAllText(aPdf, "")
        ' A TIFF sits beside the PDF under the same base name.
        File.WriteAllText(Path.ChangeExtension(aPdf, "tif"), "")
        Dim aFirst As String = AddFax("fl_infax", #12/1/2024#, "", "", aPdf)
        Dim aKept As String = AddFax("fl_infax", #12/2/2024#, "", "")
        AddFax("fl_outfax", #11/1/2024#, "SUCCESS", "")
        AddFax("fl_outfax", #11/2/2024#, "FAILURE", "")
        AddFax("fl_outfax", #12/2/2024#, "SUCCESS", "")

        ' Deleting by oid list for "rcv" removes the fl_infax row together with both the PDF and
        ' its same-named TIFF.
        aDB.DeleteLogs(aFirst, "rcv")
        Assert.False(File.Exists(aPdf) OrElse File.Exists(Path.ChangeExtension(aPdf, "tif")))
        Assert.Equal(aKept, CStr(aDB.GetDTAll("fl_infax").Rows.Cast(Of DataRow).Single()("oid")))

        ' Deleting by date removes sent faxes of the given status dated before 12/1: the 11/1
        ' SUCCESS row goes, while the 11/2 FAILURE and 12/2 SUCCESS rows stay.
        aDB.DeleteLogs(#12/1/2024#, "send", "SUCCESS")
        Assert.Equal({"FAILURE", "SUCCESS"}, aDB.GetDTSort("fl_outfax", "oid").Rows.Cast(Of DataRow).Select(Function(r) CStr(r("status"))))
    End Sub

    ' A logged TIFF gets a PDF beside it; a fax logged as PDF is made again from its TIFF, and
    ' keeps its PDF when the TIFF is gone or unreadable.
    <Fact>
    Public Sub ConvertsListedFaxesToPdfBesideTheirTiff()
        Dim aTif As String = aApp & "working/send/0000000001.tif"
        Directory.CreateDirectory(Path.GetDirectoryName(aTif))
        Using aPage As New Drawing.Bitmap(400, 600)
            aPage.Save(aTif, Drawing.Imaging.ImageFormat.Tiff)
            aPage.Save(aTif.Replace("01.tif", "02.tif"), Drawing.Imaging.ImageFormat.Tiff)
        End Using
        ' Fax 03 has a PDF but no TIFF, and fax 04's TIFF holds text that is not an image.
        File.WriteAllText(aTif.Replace("01.tif", "03.pdf"), "%PDF")
        File.WriteAllText(aTif.Replace("01.tif", "04.pdf"), "%PDF")
        File.WriteAllText(aTif.Replace("01.tif", "04.tif"), "no image")
        Dim aFirst As String = AddFax("fl_outfax", #12/1/2024#, "SUCCESS", "", aTif)
        Dim aSecond As String = AddFax("fl_outfax", #12/1/2024#, "FAILURE", "", aTif.Replace("01.tif", "02.pdf"))
        Dim aGone As String = AddFax("fl_outfax", #12/1/2024#, "SUCCESS", "", aTif.Replace("01.tif", "03.pdf"))
        Dim aBroken As String = AddFax("fl_outfax", #12/1/2024#, "SUCCESS", "", aTif.Replace("01.tif", "04.pdf"))

        ' Oids are passed comma-separated; "send" selects fl_outfax.
        aDB.ConvPDF(aFirst & "," & aSecond & "," & aGone & "," & aBroken, "send")

        Assert.True(File.Exists(Path.ChangeExtension(aTif, "pdf")))
        Assert.True(File.Exists(aTif.Replace("01.tif", "02.pdf")))
        ' Without a TIFF, or with an unreadable one, the existing PDF is left untouched.
        Assert.Equal("%PDF", File.ReadAllText(aTif.Replace("01.tif", "03.pdf")))
        Assert.Equal("%PDF", File.ReadAllText(aTif.Replace("01.tif", "04.pdf")))
    End Sub

End Class

Public Class ProcessDBTests
    ''' <summary>
    ''' Each instance gets a fresh process.mdb, so the first id handed out is 1.
    ''' </summary>
    Private ReadOnly aApp As String = AppData.Fresh("process.mdb")

    <Fact>
    Public Sub HandsOutIncreasingFaxIds()
        Assert.Equal("0000000001", New ProcessDB().GetNextFaxIDStr())
        ' A new ProcessDB continues at 2, so the counter lives in the database. Ids are
        ' zero-padded to ten digits.
        Assert.Equal("0000000002", New ProcessDB().GetNextFaxIDStr())
    End Sub

End Class

Public Class ScanFolderMgrTests
    Private ReadOnly aApp As String = AppData.Fresh("scanfolderlog.mdb")

    <Fact>
    Public Sub WritesAndListsItsLog()
        Dim aMgr As New ScanFolderMgr
        ' Arguments run: sender, recipient, subject, body, two file names, server, port, status
        ' and error text.
        aMgr.WriteLog("scan@example.org", "ann@example.org", "Scan 1", "body", "a.pdf", "a.pdf", "127.0.0.1", 25, "SUCCESS", "")
        aMgr.WriteLog("scan@example.org", "bob@example.org", "Scan 2", "body", "b.pdf", "b.pdf", "127.0.0.1", 25, "FAILURE", "refused")

        Dim aToday As String = Now.ToString("dd/MM/yyyy")
        Dim aLog As DataTable = aMgr.GetLog(aToday, aToday)
        ' The order of the returned rows is not assumed; subjects are sorted before comparing.
        Assert.Equal({"Scan 1", "Scan 2"}, aLog.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("subject"))).OrderBy(Function(x) x))
        Assert.Equal(25, CInt(aLog.Rows(0)("destport")))
        Dim aYesterday As String = Now.AddDays(-1).ToString("dd/MM/yyyy")
        ' A range covering only yesterday excludes rows written today.
        Assert.Equal(0, aMgr.GetLog(aYesterday, aYesterday).Rows.Count)
    End Sub

End Class
