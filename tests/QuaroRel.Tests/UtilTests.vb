Imports Xunit

Public Class UtilCommonTests

    <Fact>
    Public Sub GenSQLBuildsWhereClauseFromEachSearchType()
        ' Each Search covers one operator or value type, and the items are read in insertion
        ' order, so the clauses in the expected string follow the order of the Add calls.
        Dim aList As New Collection
        ' The single quote in the value is expected doubled and wrapped in % wildcards, so "o'b"
        ' becomes '%o''b%'.
        aList.Add(New Search("name", "LIKE", "o'b", "String"))
        ' With NOT, an empty value still yields a clause, "( NOT status = '')", while the "=" item
        ' with an empty value below yields none.
        aList.Add(New Search("status", "NOT", "", "String"))
        ' "1,234" is expected as the bare number 1234: the group separator is dropped and no
        ' quotes are added.
        aList.Add(New Search("line", "=", "1,234", "Int"))
        ' The input is read day first, so "31/12/2024" becomes the Access literal #12/31/2024#
        ' under >=.
        aList.Add(New Search("logdate", "DateStart", "31/12/2024", "AccessDate"))
        ' DateEnd compares with < against the following day, so every time on 31/12/2024 still
        ' matches.
        aList.Add(New Search("logdate", "DateEnd", "31/12/2024", "SQLDate"))
        ' A Date value of 31 Dec 2024 23:59:59 is expected as < #01/01/2025 00:00:00#, which is
        ' the next midnight.
        aList.Add(New Search("trydate", "DateEnd", New Date(2024, 12, 31, 23, 59, 59), "AccessDateTime"))
        aList.Add(New Search("skipped", "=", "", "String"))

        ' Only the first clause follows the keyword, and it has no parentheses; each later clause
        ' starts with " AND (". Assert.Equal makes every space significant.
        Assert.Equal(" WHERE name LIKE '%o''b%' AND ( NOT status = '') " &
                     " AND (line = 1234)  AND (logdate >= #12/31/2024#) " &
                     " AND (logdate < DATEADD(day,1,'12/31/2024'))  AND (trydate < #01/01/2025 00:00:00#) ",
                     UtilCommon.GenSQL(aList, "WHERE"))
        ' When every item is skipped, the keyword is not written either, and the result is an
        ' empty string.
        Assert.Equal("", UtilCommon.GenSQL(New Collection From {New Search("a", "=", "", "String")}, "WHERE"))
    End Sub

    <Fact>
    Public Sub GenSQLRefusesNonNumericIntValue()
        Dim aList As New Collection From {New Search("line", "=", "1 OR 1=1", "Int")}
        ' The Int value must convert to a number, so the text ends in a FormatException instead of
        ' reaching the SQL.
        Assert.Throws(Of FormatException)(Function() UtilCommon.GenSQL(aList, ""))
    End Sub

End Class

Public Class UtilDataTransformTests

    <Fact>
    Public Sub DecodeCsvKeepsQuotedSeparatorsAndQuotes()
        ' The leading space before the quoted field is dropped, doubled quotes collapse to one,
        ' and the trailing comma adds an empty last field.
        Assert.Equal(New List(Of String) From {"a", "b, ""c""", ""}, UtilDataTransform.DecodeCsv("a, ""b, """"c"""""","))
        ' A quote inside an unquoted field gives an empty list for the whole line, not the fields
        ' read so far.
        Assert.Empty(UtilDataTransform.DecodeCsv("a,b""c"))
    End Sub

End Class

Public Class UtilProcTests

    <Fact>
    Public Sub FileHelpersWorkOnAFolder()
        Dim aFolder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Dim aLog As String = Path.Combine(aFolder, "log", "svc.log")
        Dim aErr As String = Nothing

        ' Neither the folder nor its log subfolder exists yet, so WriteLog has to create them.
        UtilProc.WriteLog("started", aLog)
        UtilProc.WriteLog("stopped", aLog, "")
        Dim aLines As String() = File.ReadAllLines(aLog)
        Assert.Equal(2, aLines.Length)
        Assert.EndsWith(" stopped", aLines(1))

        Dim aTemplate As String = Path.Combine(aFolder, "tpl.txt")
        UtilProc.WriteTextToFile("Subject line" & vbCrLf & "Body 1" & vbCrLf & "Body 2", aTemplate)
        Assert.Equal("Subject line", UtilProc.GetFileContentsFirstLine(aTemplate, aErr))
        Assert.Equal("Body 1" & vbCrLf & "Body 2", UtilProc.GetFileContentsAfterFirstLine(aTemplate, aErr))
        Assert.Equal("", aErr)
        ' A missing file is reported through aErr, not by an exception.
        UtilProc.GetFileContents(Path.Combine(aFolder, "missing.txt"), aErr)
        Assert.NotEqual("", aErr)

        Dim aCopy As String = UtilProc.ChangeExt(aTemplate, "bak")
        Assert.Equal(Path.Combine(aFolder, "tpl.bak"), aCopy)
        UtilProc.CopyFile(aTemplate, aCopy)
        ' EndsWith rather than Equal holds whether the True flag appends or replaces.
        UtilProc.WriteTextToFile("new", aTemplate, True)
        UtilProc.CopyFile(aTemplate, aCopy, True)
        Assert.EndsWith("new", File.ReadAllText(aCopy))
        ' The copy is dated 31 days back, past the 30-day limit used below and older than the
        ' template.
        File.SetLastWriteTime(aCopy, Now.AddDays(-31))
        Assert.Equal(aTemplate, UtilProc.GetLatestFile(aFolder).FullName)

        UtilProc.DeleteExpFiles(aFolder, Now, 30)
        Assert.False(File.Exists(aCopy))
        Assert.True(File.Exists(aTemplate))
        UtilProc.MoveFile(aTemplate, aCopy)
        ' The template was already moved away, so DeleteFile here runs on a path that no longer
        ' exists.
        UtilProc.DeleteFile(aTemplate)
        Assert.True(File.Exists(aCopy))
        ' The trailing separator must not count as a level; TrimEnd("/"c) assumes "/" as the
        ' separator.
        Assert.Equal(Path.GetTempPath().TrimEnd("/"c), UtilProc.GetParentFolder(aFolder & "/"))
    End Sub

End Class
