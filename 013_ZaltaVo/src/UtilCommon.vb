Imports Microsoft.VisualBasic
Imports ZaltaVo.UtilConstants
Imports System.Diagnostics
Imports System.Text.RegularExpressions
Imports FluidEnbase
Imports FluidCommon


''' <summary>
''' Because this is a Module, its members are shared and are called without qualification anywhere
''' that imports ZaltaVo.UtilCommon, so each field below is a single value for the whole process
''' unless it is marked otherwise.
''' </summary>
Public Module UtilCommon
    'this module contains common functions

    'variables

    'global user variables
    <ThreadStatic()> Public aSessionUser As User
    Public aUser As User

    ''' <summary>
    ''' Each entry of the 1-based Collection is written as one line to a hidden cmd.exe started in
    ''' the application directory, then "exit" is sent so the shell ends and WaitForExit can return;
    ''' any exception is written to the console and not rethrown.
    ''' </summary>
    Sub RunCommand(ByVal aCmdCollection As Collection)
        'this function runs a command
        Dim StrOutput As String, i As Integer
        Dim aProcess As Process = Nothing
        Dim aStreamWriter As IO.StreamWriter

        Try
            aProcess = New Process
            StrOutput = ""
            With aProcess
                .StartInfo.FileName = "cmd.exe"
                .StartInfo.UseShellExecute = False
                .StartInfo.CreateNoWindow = True
                .StartInfo.RedirectStandardOutput = True
                .StartInfo.RedirectStandardInput = True
                .StartInfo.RedirectStandardError = True
                .StartInfo.WorkingDirectory = App_Path()
                .Start()
                ' Output and error are read asynchronously so the redirected pipes keep draining
                ' while commands are written and the shell does not block on a full buffer.
                .BeginOutputReadLine()
                .BeginErrorReadLine()
            End With

            aStreamWriter = aProcess.StandardInput
            ' AutoFlush pushes each command line to the shell as soon as it is written instead of
            ' holding it until the writer is closed.
            aStreamWriter.AutoFlush = True

            'run command
            For i = 1 To aCmdCollection.Count
                aStreamWriter.Write(aCmdCollection(i) & Environment.NewLine)
            Next
            aStreamWriter.Write("exit" & Environment.NewLine)
            aProcess.WaitForExit()

            If Not aProcess.HasExited Then
                aProcess.Kill()
            End If
            aStreamWriter.Flush()
        Catch aException As Exception
            Console.Write(aException.Message)
        Finally
            If aProcess IsNot Nothing Then aProcess.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Both DBNull and Nothing become "", and any other value uses its ToString, so callers can
    ''' compare the result as text without a null check.
    ''' </summary>
    Public Function FixNull(ByVal dbvalue) As String
        'this function converts a null value
        If dbvalue Is DBNull.Value Or dbvalue Is Nothing Then
            Return ""
        Else
            Return dbvalue.ToString
        End If
    End Function

    ''' <summary>
    ''' Only DBNull is mapped to 0; any other value goes through CInt, so non-numeric text raises an
    ''' exception.
    ''' </summary>
    Public Function FixNullInteger(ByVal dbvalue) As Integer
        'this function converts a null value
        If dbvalue Is DBNull.Value Then
            Return 0
        Else
            Return CInt(dbvalue)
        End If
    End Function

    ''' <summary>
    ''' A DBNull date is replaced by the current local time, not a fixed default, so two calls can
    ''' return different values.
    ''' </summary>
    Public Function FixNullDate(ByVal dbvalue) As DateTime
        'this function converts a null value
        If dbvalue Is DBNull.Value Then
            Return Now
        Else
            Return CDate(dbvalue)
        End If
    End Function

    ''' <summary>
    ''' Returns -1 for DBNull or an empty string, which stands for no combo box selection; other
    ''' values go through CInt.
    ''' </summary>
    Public Function FixSelectedInteger(ByVal dbvalue) As Integer
        'this function converts the value for a combobox
        If dbvalue Is DBNull.Value OrElse dbvalue = "" Then
            Return -1
        Else
            Return CInt(dbvalue)
        End If
    End Function

    ''' <summary>
    ''' Same as FixNullInteger except that DBNull maps to 1 instead of 0.
    ''' </summary>
    Public Function FixNullIntDefault(ByVal dbvalue) As Integer
        'this function converts a null value
        If dbvalue Is DBNull.Value Then
            Return 1
        Else
            Return CInt(dbvalue)
        End If
    End Function


    ''' <summary>
    ''' Walks the InnerException chain and joins every message with " -&gt; ", e.g. an outer "Load
    ''' failed" wrapping "File missing" gives "Load failed -&gt; File missing".
    ''' </summary>
    Public Function GetExMessage(ByVal ex As Exception)
        'this function gets the exception message
        Dim i As Boolean
        Dim aException As System.Exception
        Dim aMsg As String

        aMsg = ""
        i = True
        aException = ex
        aMsg = aException.Message
        While i
            aException = aException.InnerException
            If Not (aException Is Nothing) Then
                aMsg = aMsg & " -> " & aException.Message
                i = True
            Else
                i = False
            End If
        End While
        Return aMsg
    End Function

    ''' <summary>
    ''' Doubling each single quote keeps the text inside one SQL string literal, e.g. O'Neil becomes
    ''' 'O''Neil'.
    ''' </summary>
    Function Quoted(ByVal aStr As String)
        'this function changes a string to a quoted string
        Return "'" & Replace(aStr, "'", "''") & "'"
    End Function

    ''' <summary>
    ''' Formats a date value as day/month/year with day and month padded to two digits, e.g. day 5
    ''' of month 3 gives "05/03/" followed by the year; DBNull gives "".
    ''' </summary>
    Function ReturnDteFormat(ByVal dte)
        Dim aDay, aMonth
        If dte Is DBNull.Value Then Return ""
        If Day(CDate(dte)) < 10 Then aDay = "0" & Day(CDate(dte)) Else aDay = Day(CDate(dte))
        If Month(CDate(dte)) < 10 Then aMonth = "0" & Month(CDate(dte)) Else aMonth = Month(CDate(dte))
        Return aDay & "/" & aMonth & "/" & Year(CDate(dte))
    End Function

    ''' <summary>
    ''' Swaps the first two slash-separated parts, turning dd/mm/yyyy into mm/dd/yyyy; the input
    ''' needs at least three parts or indexing the array fails, and DBNull gives "".
    ''' </summary>
    Function ReturnAmericanDteFormat(ByVal dte)
        Dim aDte() As String

        If dte Is DBNull.Value Then Return ""
        aDte = Split(dte, "/")
        Return aDte(1) & "/" & aDte(0) & "/" & aDte(2)
    End Function

    ''' <summary>
    ''' Returns True when the value is not blank; Nothing and DBNull are passed through FixNull
    ''' before the comparison with BLANK_FIELD.
    ''' </summary>
    Function CheckBlank(ByVal aValue)
        'this function checks if a value is blank
        Dim aValideBln As Boolean = True
        Dim aString As Object
        aString = FixNull(aValue)
        If aString = BLANK_FIELD Then aValideBln = False
        Return aValideBln
    End Function

    ''' <summary>
    ''' Stops at the first blank entry and returns False; an empty array returns True.
    ''' </summary>
    Function CheckBlankList(ByVal aList() As String)
        'this function checks if a series of values are blank
        Dim aObj
        For Each aObj In aList
            If Not CheckBlank(aObj) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Empty items are skipped and the final trailing comma is removed, e.g. {"a","","b"} gives
    ''' "a,b" and an array of only empty items gives "".
    ''' </summary>
    Function ConvCommaDelimited(ByVal arr As String())
        'this function converts a list to a comma delimited string
        Dim aList As String
        Dim aItem As String
        aList = ""
        If Not arr Is DBNull.Value Then
            For Each aItem In arr
                If aItem <> "" Then
                    aList = aList & aItem & ","
                End If
            Next
            If aList.Length > 0 Then
                aList = Left(aList, aList.Length - 1)
            End If
        End If

        Return aList
    End Function

    ''' <summary>
    ''' Empty pieces are dropped, so "a;;b" split on ";" gives a list of "a" and "b"; the result is
    ''' a List(Of String) returned as Object.
    ''' </summary>
    Function ConvListOfStr(ByVal aStr As String, ByVal aDelimiter As String)
        'this function returns a list of strings from a string with a delimiter
        Dim obj As Object = New System.Collections.Generic.List(Of String)

        If Not aStr Is DBNull.Value Then
            Dim aArr
            aArr = Split(aStr, aDelimiter)
            For i As Long = 0 To UBound(aArr)
                If aArr(i) <> "" Then
                    obj.add(aArr(i))
                End If
            Next
        End If

        Return obj
    End Function

    ''' <summary>
    ''' Returns the text before the first comma, or the whole string when it has no comma.
    ''' </summary>
    Function FirstItem(ByVal aStr As String) As String
        'this function gets the first item from a comma delimited string
        Dim aItem As String = ""
        If Not aStr Is DBNull.Value Then
            Dim aArr
            aArr = Split(aStr, ",")
            If UBound(aArr) >= 0 Then aItem = aArr(0)
        End If

        Return aItem
    End Function

    ''' <summary>
    ''' Does nothing for an empty path or a file that does not exist, so it can be called when the
    ''' file may already be gone.
    ''' </summary>
    Sub DeleteFile(ByVal aPath As String)
        'this sub deletes a file
        If aPath <> "" Then
            If IO.File.Exists(aPath) Then
                IO.File.Delete(aPath)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Wraps the text in # marks, the delimiter Access uses for date literals in SQL.
    ''' </summary>
    Function Hexed(ByVal aStr As String)
        'this function changes a string to a hexed string
        Return "#" & aStr & "#"
    End Function

    ''' <summary>
    ''' Each Search item becomes one condition; items with an empty value are skipped unless the
    ''' operator is NOT, and types or date operators not matched below give no condition. The first
    ''' condition is added bare and each later one as " AND (...) ", and the connector goes in
    ''' front, e.g. "a = 'b'" then "c &gt; 5" with connector "WHERE" gives " WHERE a = 'b' AND (c
    ''' &gt; 5) ".
    ''' </summary>
    Function GenSQL(ByVal aList As Collection, ByVal aConnector As String)
        'this function returns a sql statement based on a list of search objects
        Dim aSrch As Search
        Dim aSQL, aDate, aStr As String
        aDate = ""
        aStr = ""
        aSQL = ""
        Dim aEnterValueBln As Boolean = False

        'loop through list and generate sql
        For Each aSrch In aList
            If aSrch.Opr.Equals("NOT") Then
                aEnterValueBln = True
            ElseIf aSrch.Value.Equals("") Then
                aEnterValueBln = False
            Else
                aEnterValueBln = True
            End If
            If aEnterValueBln Then
                aStr = ""
                Select Case aSrch.Type
                    Case TypeSQLDate, TypeAccessDate
                        ' Search dates arrive as dd/mm/yyyy and are reordered to mm/dd/yyyy before
                        ' being quoted for SQL Server or wrapped in # for Access.
                        aDate = ReturnAmericanDteFormat(aSrch.Value)
                        If aSrch.Type = TypeSQLDate Then
                            aDate = Quoted(aDate)
                        Else
                            aDate = Hexed(Replace(aDate, "#", ""))
                        End If
                        Select Case aSrch.Opr
                            Case OprDateStart
                                aStr = aSrch.Name & " >= " & aDate
                            Case OprDateEnd
                                If (aSrch.Type.Equals(TypeSQLDate)) Then
                                    ' Comparing with less than the next day keeps the whole end
                                    ' day, including times after midnight, inside the range.
                                    aStr = aSrch.Name & " < DATEADD(day,1," & aDate & ")"
                                Else
                                    aStr = aSrch.Name & " < DATEADD(""d"",1," & aDate & ")"
                                End If
                        End Select
                    Case TypeString
                        Select Case aSrch.Opr
                            Case "NOT"
                                aStr = " NOT " & aSrch.Name & " = " & Quoted(aSrch.Value)
                            Case "LIKE"
                                ' LIKE wraps the value in % on both sides, so "ab" becomes '%ab%'
                                ' and matches it anywhere in the column.
                                aStr = aSrch.Name & " " & aSrch.Opr & " " & Quoted("%" & aSrch.Value & "%")
                            Case Else
                                aStr = aSrch.Name & " " & aSrch.Opr & " " & Quoted(aSrch.Value)
                        End Select
                    Case TypeInt
                        If aSrch.Opr.Equals("NOT") Then
                            ' Integer values are parsed and written back through IntegerLiteral,
                            ' so text that is not a whole number raises an exception out of GenSQL
                            ' instead of reaching the SQL.
                            aStr = " NOT " & aSrch.Name & " = " & IntegerLiteral(aSrch.Value)
                        Else
                            aStr = aSrch.Name & " " & aSrch.Opr & " " & IntegerLiteral(aSrch.Value)
                        End If
                End Select
            Else
                aStr = ""
            End If

            If Not aStr.Equals("") Then
                If aSQL.Equals("") Then
                    aSQL = aSQL & aStr
                Else
                    aSQL = aSQL & " AND (" & aStr & ") "
                End If
            End If
        Next

        If Not aSQL.Equals("") Then
            If Not aConnector.Equals("") Then
                aSQL = " " & aConnector & " " & aSQL
            Else
                aSQL = " " & aSQL
            End If
        End If
        Return aSQL
    End Function

    ''' <summary>
    ''' Trims the text and parses it with the invariant culture, allowing only a leading sign, e.g.
    ''' " -7 " gives "-7" while "1,000" or "3.5" throws a FormatException.
    ''' </summary>
    Private Function IntegerLiteral(ByVal aValue As String) As String
        'this function returns an integer search value in sql literal form
        Return Long.Parse(CStr(aValue).Trim(), Globalization.NumberStyles.AllowLeadingSign, Globalization.CultureInfo.InvariantCulture).ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Only the exact lower-case "pm" adds 12; any other marker is treated as am. 12 pm stays 12, 1
    ''' pm becomes 13, and 12 am becomes "00". The hour is padded to two digits but the minutes are
    ''' used as given, so "3","5","pm" gives "15:5".
    ''' </summary>
    Function Get24HourTime(ByVal aHour As String, ByVal aMin As String, ByVal aAmPm As String)
        'this function converts a time from am pm to 24hours
        Dim aTime, aNHour As String
        Dim aHourInt As Integer
        aHourInt = Integer.Parse(aHour)
        If aAmPm = "pm" Then
            If Not aHourInt = 12 Then
                aHourInt = Integer.Parse(aHour) + 12
            End If
        Else
            If aHourInt = 12 Then
                aHourInt = 0
            End If
        End If
        aNHour = aHourInt.ToString
        If aNHour.Length = 1 Then aNHour = "0" & aNHour
        aTime = aNHour & ":" & aMin
        Return aTime
    End Function

    ''' <summary>
    ''' Upper-cases the first character and lower-cases the rest, e.g. "hELLO" gives "Hello"; an
    ''' empty string gives "".
    ''' </summary>
    Function InitialCaps(ByVal aStr As String)
        'this function changes a string initial value to caps
        Dim aReturn As String
        aReturn = ""
        If aStr.Length > 0 Then
            aReturn = Left(aStr, 1).ToUpper & Right(aStr, aStr.Length - 1).ToLower
        End If
        Return aReturn
    End Function

    ''' <summary>
    ''' The pattern needs a final dot followed by two or more letters, with letters, digits,
    ''' underscore, hyphen or dot before it, e.g. "a.bc" passes while "a.b" and "abc" fail.
    ''' </summary>
    Function ValidateDomain(ByVal source As String) As Boolean
        'this function validates whether the domain is of valid format
        Dim partern As String = "^([a-zA-Z0-9_\-\.]+)\.([a-zA-Z]{2,})$"
        Dim Match As MatchCollection = Regex.Matches(source, partern)

        If Match.Count > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Same splitting as ConvListOfStr: empty pieces are dropped and a List(Of String) is returned
    ''' as Object.
    ''' </summary>
    Function ConvListFromStr(ByVal aStr As String, ByVal aDelimiter As String)
        'this function returns a list of strings from a string with a delimiter
        Dim obj As Object = New System.Collections.Generic.List(Of String)

        If Not aStr Is DBNull.Value Then
            Dim arrV
            arrV = Split(aStr, aDelimiter)
            For i As Long = 0 To UBound(arrV)
                If arrV(i) <> "" Then
                    obj.add(arrV(i))
                End If
            Next
        End If

        Return obj
    End Function

    ''' <summary>
    ''' A missing source file is silently ignored, while MoveTo raises an exception if the
    ''' destination already exists.
    ''' </summary>
    Sub MoveFile(ByVal inSrcFileName As String, ByVal inDestFileName As String)
        'This sub moves a file
        Dim aFileInfo As IO.FileInfo

        'Only if the file exists
        If IO.File.Exists(inSrcFileName) Then
            aFileInfo = New IO.FileInfo(inSrcFileName)
            aFileInfo.MoveTo(inDestFileName)
        End If

    End Sub

    ''' <summary>
    ''' CopyTo is called without the overwrite flag, so an existing destination file raises an
    ''' IOException; a missing source is ignored.
    ''' </summary>
    Sub CopyFile(ByVal inSrcFileName As String, ByVal inDestFileName As String)
        'This sub copies a file
        Dim aFileInfo As IO.FileInfo

        'Only if the file exists
        If IO.File.Exists(inSrcFileName) Then
            aFileInfo = New IO.FileInfo(inSrcFileName)
            aFileInfo.CopyTo(inDestFileName)
        End If

    End Sub
End Module
