Imports Xunit

Public Class GenericDBTests

    ''' <summary>
    ''' Field initialisers run for each test, so each test gets its own app folder holding the data
    ''' file.
    ''' </summary>
    Private aFile As String = Path.Combine(TestData.NewAppFolder(), "db", "sendmail.mdb")
    Private aDB As New GenericDB

    Public Sub New()
        ' The connection goes through the OleDb provider.
        aDB.SetConnStr(UtilCommon.GetMSAccessConnStr(aFile, ""), "System.Data.OleDb")
    End Sub

    <Fact>
    Public Sub UpdateDTInsertsUpdatesAndDeletes()
        Dim aDT As DataTable = aDB.GetEmptyDT("fl_sendmail", "oid")
        Dim aRow As DataRow = aDT.NewRow()
        aRow("subject") = "first"
        aRow("logdate") = New Date(2024, 12, 31, 10, 0, 0, 500)
        aRow("active") = True
        aDT.Rows.Add(aRow)
        aDB.UpdateDT(aDT)
        ' The save fills in the new row's oid, and it is the table's highest.
        Assert.Equal(aDB.GetMaxOID("fl_sendmail"), CLng(aRow("oid")))

        aDT = aDB.GetKeyDT("fl_sendmail", "oid", CStr(aRow("oid")))
        aDT.Rows(0)("subject") = "changed"
        aDB.UpdateDT(aDT)
        Dim aSaved As DataRow = aDB.GetRowByOID("fl_sendmail", CLng(aRow("oid")))
        Assert.Equal("changed", aSaved("subject"))
        Assert.Equal(True, aSaved("active"))
        ' success was never set yet reads False, the value a new row gets.
        Assert.Equal(False, aSaved("success"))
        ' The half second set on insert is gone: the stored value is the whole second.
        Assert.Equal(New Date(2024, 12, 31, 10, 0, 0), aSaved("logdate"))

        aSaved.Delete()
        ' Deleting through the row and saving its table removes the record.
        aDB.UpdateDT(aSaved.Table)
        Assert.Equal(0L, aDB.GetCount("fl_sendmail"))
    End Sub

    <Fact>
    Public Sub JetDateLiteralsSelectByDate()
        ' Jet reads #…# literals month first; each subject keeps its literal text so the selected
        ' row can be named.
        For Each aDate As String In {"12/30/2024 23:59:59", "12/31/2024 10:00:00 PM", "1/1/2025"}
            aDB.ExecSQL("INSERT INTO fl_sendmail (subject, logdate) VALUES ('" & aDate & "', #" & aDate & "#)")
        Next
        ' These search values are day first; selecting only the evening row shows the AccessDate
        ' form turns them into the right bounds for that one day.
        Dim aDay As New Collection From {New Search("logdate", "DateStart", "31/12/2024", "AccessDate"),
                                         New Search("logdate", "DateEnd", "31/12/2024", "AccessDate")}

        Dim aDT As DataTable = aDB.GetDT("SELECT * FROM fl_sendmail" & UtilCommon.GenSQL(aDay, "WHERE"))
        Assert.Equal("12/31/2024 10:00:00 PM", Assert.Single(aDT.Rows)("subject"))
        Assert.Equal(New Date(2024, 12, 31, 22, 0, 0), aDT.Rows(0)("logdate"))
        ' DateAdd('n', -1, …) steps one minute back, so the lower bound equals the evening row's
        ' time and >= keeps it; the midnight row after it passes too, the earlier-day row does
        ' not: 2 rows.
        Assert.Equal(2, aDB.GetDT("fl_sendmail", "logdate < Now() AND logdate >= DateAdd('n', -1, #12/31/2024 22:01:00#)", "").Rows.Count)
    End Sub

    <Fact>
    Public Sub CompactDBShrinksTheFileAndKeepsItsRows()
        For aIndex As Integer = 1 To 20
            ' 20 rows with a 20,000-character body each; deleting all but the first leaves mostly
            ' free space in the file.
            aDB.ExecSQL("INSERT INTO fl_sendmail (subject, body) VALUES ('" & aIndex & "', '" & New String("x"c, 20000) & "')")
        Next
        aDB.ExecSQL("DELETE FROM fl_sendmail WHERE oid > 1")
        Dim aSize As Long = New FileInfo(aFile).Length

        Assert.Equal("Compact database completed", aDB.CompactDB())
        ' Compacting must reclaim it: the file ends under a quarter of its earlier size.
        Assert.True(New FileInfo(aFile).Length < aSize / 4)
        Assert.Equal("1", Assert.Single(aDB.GetDTAll("fl_sendmail").Rows)("subject"))
        ' No temporary or backup copy is left beside the file.
        Assert.Equal({"sendmail.mdb"}, Directory.GetFiles(Path.GetDirectoryName(aFile), "sendmail*").Select(AddressOf Path.GetFileName))
    End Sub

    <Fact>
    Public Sub MissingDataFileFailsWithoutCreatingIt()
        ' With the file gone, reading must throw instead of making a new empty database.
        File.Delete(aFile)
        Assert.ThrowsAny(Of Exception)(Function() aDB.GetDTAll("fl_sendmail"))
        Assert.False(File.Exists(aFile))
    End Sub

End Class
