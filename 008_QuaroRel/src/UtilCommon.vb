' Shared helper functions for turning database values, lists and search criteria into strings and
' back. FixNull is the base most converters build on: it maps DBNull to an empty string so later
' comparisons with "" work. The list and join functions drop empty entries and trim the trailing
' separator through RemoveLastChr or Left. GenSQL builds a WHERE fragment from Search objects,
' using ReturnAmericanDteFormat, Quoted, Hexed and NumericLiteral to write each value in the form
' the SQL Server or Access provider reads. Nothing is kept between calls apart from reading the
' clock.
Option Explicit On
Imports System.Text
Imports System.Text.RegularExpressions

Public Module UtilCommon
    Public Function FixNull(ByVal dbvalue As Object) As String
        If dbvalue Is System.DBNull.Value Then
            Return ""
        Else
            Return dbvalue.ToString()
        End If
    End Function
    ''' <summary>
    ''' DBNull becomes False; any other value goes through CBool, so numbers count as True when
    ''' non-zero and strings must read as a boolean or a number, or CBool throws.
    ''' </summary>
    Public Function FixBoolNull(ByVal dbvalue As Object) As Boolean
        If dbvalue Is System.DBNull.Value Then
            Return False
        Else
            Return CBool(dbvalue)
        End If
    End Function
    ''' <summary>
    ''' Only the exact text "1" gives True; "True", "-1" or "yes" all give False. This matches the
    ''' "1" or "" that SetDBBoolean writes.
    ''' </summary>
    Public Function GetDBBoolean(ByVal inValue As Object) As Boolean
        Dim aStr As String = FixNull(inValue)
        If aStr = "1" Then
            Getdbboolean = True
        Else
            Getdbboolean = False
        End If
    End Function
    Public Function SetDBBoolean(ByVal inValue As Boolean) As String
        If inValue = True Then
            Return "1"
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Walks the InnerException chain from outermost to innermost and joins the messages with "
    ''' -&gt; ", so an outer "A" wrapping "B" gives "A -&gt; B". The first Message is read before
    ''' the loop, so ex must not be Nothing.
    ''' </summary>
    Public Function GetExMessage(ByVal ex As Exception) As String
        Dim aStr As String = ""
        Dim cont As Boolean = True
        Dim currEx As Exception = ex

        aStr = currEx.Message
        Do While cont
            currEx = currEx.InnerException
            If Not currEx Is Nothing Then
                aStr = aStr & " -> " & currEx.Message
                cont = True
            Else
                cont = False
            End If
        Loop

        Return aStr

    End Function
    Public Function InvComma(ByVal aStr As String) As String
        Return """" & aStr & """"
    End Function

    ''' <summary>
    ''' Doubles each embedded single quote before wrapping, so the text it's becomes 'it''s' and
    ''' stays a single SQL string literal.
    ''' </summary>
    Public Function Quoted(ByVal aStr As String) As String
        Return "'" & Replace(aStr, "'", "''") & "'"
    End Function
    ''' <summary>
    ''' Strips every # and wraps the result in #, the Access date delimiter, so "a#b" becomes
    ''' "#ab#".
    ''' </summary>
    Public Function Hexed(ByVal aStr As String) As String
        Return "#" & Replace(aStr, "#", "") & "#"
    End Function

    ''' <summary>
    ''' Parses with the invariant culture and NumberStyles.Number, which allows a sign, thousands
    ''' separators and a decimal point, then writes the value back without grouping: "1,234.50"
    ''' becomes "1234.50". Text that is not a number throws a FormatException, so GenSQL never puts
    ''' it into an Int condition.
    ''' </summary>
    Private Function NumericLiteral(ByVal inValue As String) As String
        Return Decimal.Parse(inValue, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture).ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Each character that Path.GetInvalidFileNameChars reports is replaced with "_", so on Windows
    ''' "a/b:c" becomes "a_b_c".
    ''' </summary>
    Public Function ValidFileName(ByVal inRaw As String) As String
        Dim aStr As String = FixNull(inRaw)
        For Each Achar As Char In System.IO.Path.GetInvalidFileNameChars
            aStr = aStr.Replace(Achar.ToString, "_")
        Next

        Return (aStr)
    End Function
    ''' <summary>
    ''' Swaps the first two slash-separated parts, so "a/b/c" becomes "b/a/c". GenSQL uses it to
    ''' move day-first date text into month-first order. Text with fewer than two slashes makes
    ''' parts(1) or parts(2) go out of range and throw.
    ''' </summary>
    Public Function ReturnAmericanDteFormat(ByVal dte As Object) As Object
        If dte Is System.DBNull.Value Then
            Return ""
        Else
            Dim aDte As String = CStr(dte)
            Dim parts() As String = Split(aDte, "/")
            Return (parts(1) & "/" & parts(0) & "/" & parts(2))
        End If
    End Function

    ''' <summary>
    ''' Returns True when the value is NOT blank. DBNull and "" give False. The Boolean comes back
    ''' boxed as Object.
    ''' </summary>
    Public Function CheckBlank(ByVal aValue As Object) As Object
        Dim aBool As Boolean = True
        Dim aStr As Object
        aStr = FixNull(aValue)
        If aStr = "" Then
            aBool = False
            Return (aBool)
        End If
        Return (aBool)
    End Function
    ''' <summary>
    ''' True only when every element is non-blank; an empty array returns True because the loop
    ''' never runs.
    ''' </summary>
    Public Function CheckBlankList(ByVal aList() As String) As Object
        Dim aValue As Object
        For Each aValue In aList
            If Not CheckBlank(aValue) Then
                Return (False)
            End If
        Next
        Return (True)
    End Function

    ''' <summary>
    ''' Joins the non-empty entries with commas and removes the final comma, so {"a","","b"} gives
    ''' "a,b" and an all-empty array gives "".
    ''' </summary>
    Public Function ConvCommaDelimited(ByVal arr() As String) As Object
        Dim sKeys As String = ""
        If arr IsNot DBNull.Value Then
            Dim str As String
            For Each str In arr
                If str <> "" Then
                    sKeys &= str & ","
                End If
            Next
            If sKeys.Length > 0 Then
                sKeys = Microsoft.VisualBasic.Left(sKeys, sKeys.Length - 1)
            End If
        End If

        Return (sKeys)

    End Function

    ''' <summary>
    ''' Splits on any delimiter and keeps only the non-empty pieces, so "a,,b" with "," gives
    ''' ["a","b"]. The list is held late-bound as Object but is returned as List(Of String).
    ''' </summary>
    Public Function ConvListFromStr(ByVal aStr As String, ByVal aDelimiter As String) As List(Of String)
        Dim aList As Object = New List(Of String)
        If aStr IsNot DBNull.Value Then
            Dim keys As Object = Split(aStr, aDelimiter)
            For i As Long = 0 To UBound(keys)
                If keys(i) <> "" Then
                    aList.add(keys(i))
                End If
            Next
        End If

        Return (aList)

    End Function

    ''' <summary>
    ''' Comma join that skips empty items; RemoveLastChr drops the single trailing comma left by the
    ''' loop.
    ''' </summary>
    Public Function ConvListToStr(ByVal inList As List(Of String)) As String
        Dim aItem As String
        Dim aStr As String = ""
        If inList IsNot DBNull.Value Then
            For Each aItem In inList
                If aItem <> "" Then
                    aStr &= aItem & ","
                End If
            Next
            aStr = RemoveLastChr(aStr)
        End If
        Return (aStr)
    End Function

    ''' <summary>
    ''' Each element is converted to String by the loop variable, so elements must convert to
    ''' String; empty ones are skipped as in the String overload.
    ''' </summary>
    Public Function ConvListToStr(ByVal inList As List(Of Object)) As String
        Dim aItem As String
        Dim aStr As String = ""
        If inList IsNot DBNull.Value Then
            For Each aItem In inList
                If aItem <> "" Then
                    aStr &= aItem & ","
                End If
            Next
            aStr = RemoveLastChr(aStr)
        End If
        Return (aStr)
    End Function

    ''' <summary>
    ''' Unlike the other overloads, only Nothing is skipped here. Empty strings are kept, so
    ''' {"a","","b"} gives "a,,b".
    ''' </summary>
    Public Function ConvListToStr(ByVal inList() As Object) As String
        Dim aValue As Object
        Dim aStr As String = ""
        If inList IsNot DBNull.Value Then
            For Each aValue In inList
                If aValue IsNot Nothing Then
                    aStr &= CStr(aValue) & ","
                End If
            Next
            aStr = RemoveLastChr(aStr)
        End If
        Return (aStr)
    End Function

    ''' <summary>
    ''' Trims the whole delimiter length, not just one character, so joining ["a","b"] with ", "
    ''' gives "a, b".
    ''' </summary>
    Public Function ConvListToStr(ByVal inList As List(Of String), ByVal inDelimiter As String) As String
        Dim aItem As String
        Dim aStr As String = ""
        If inList IsNot DBNull.Value Then
            For Each aItem In inList
                If aItem <> "" Then
                    aStr &= aItem & inDelimiter
                End If
            Next
            If aStr.Length > 0 Then
                aStr = Microsoft.VisualBasic.Left(aStr, aStr.Length - inDelimiter.Length)
            End If
        End If
        Return (aStr)
    End Function
    ''' <summary>
    ''' Builds a comma-separated list of SQL literals for IN clauses: ["x","it's"] gives
    ''' 'x','it''s'.
    ''' </summary>
    Public Function ConvListToQuotedStr(ByVal inList As List(Of String)) As String
        Dim aItem As String
        Dim aStr As String = ""
        If inList IsNot DBNull.Value Then
            For Each aItem In inList
                If aItem <> "" Then
                    aStr &= Quoted(aItem) & ","
                End If
            Next
            aStr = RemoveLastChr(aStr)
        End If
        Return (aStr)
    End Function


    ''' <summary>
    ''' With inTrim the pieces are trimmed before the empty check, so " a , ,b" gives ["a","b"].
    ''' Without it the result is [" a "," ","b"], because a lone space is not "".
    ''' </summary>
    Public Function ConvStrToList(ByVal inListStr As String, Optional ByVal inTrim As Boolean = False) As List(Of String)
        Dim aList As New List(Of String)
        If inListStr IsNot DBNull.Value Then
            Dim aItem As String
            Dim aStr As String
            Dim keys() As String = Split(inListStr, ",")
            For Each aItem In keys
                If inTrim Then
                    aStr = Trim(aItem)
                Else
                    aStr = aItem
                End If
                If aStr <> "" Then aList.Add(aStr)
            Next
        End If
        Return (aList)

    End Function
    Public Function ConvListObjToStr(ByVal inList As List(Of Object)) As String
        Dim aItem As String
        Dim aStr As String = ""
        If inList IsNot DBNull.Value Then
            For Each aItem In inList
                If aItem <> "" Then
                    aStr &= aItem & ","
                End If
            Next
            aStr = RemoveLastChr(aStr)
        End If
        Return (aStr)
    End Function

    ''' <summary>
    ''' With inWithKey each entry becomes "key - value"; without it only the values appear. Entries
    ''' are joined with ";" and the last ";" is removed. The order follows Hashtable enumeration,
    ''' not insertion order.
    ''' </summary>
    Public Function ConvHTToStr(ByVal inHT As Hashtable, Optional ByVal inWithKey As Boolean = False) As String
        Dim aStr As String = ""
        Dim aDE As DictionaryEntry
        Dim aValue As String
        If inWithKey = True Then
            Dim idi As IDictionaryEnumerator = inHT.GetEnumerator()
            While idi.MoveNext
                aDE = idi.Current
                aStr &= (aDE.Key.ToString & " - " & aDE.Value.ToString & ";")
            End While
        Else
            For Each aValue In inHT.Values
                aStr &= aValue & ";"
            Next
        End If
        If aStr.Length > 0 Then
            aStr = Microsoft.VisualBasic.Left(aStr, aStr.Length - 1)
        End If
        Return (aStr)
    End Function

    ''' <summary>
    ''' Each value is wrapped in &lt;rc&gt;&lt;/rc&gt; and the pieces are joined with no separator
    ''' or outer element; Hashtable order applies.
    ''' </summary>
    Public Function ConvHTToXMLStr(ByVal inHT As Hashtable) As String
        Dim aStr As String = ""
        Dim aValue As String
        For Each aValue In inHT.Values
            aStr &= "<rc>" & aValue & "</rc>"
        Next

        Return (aStr)
    End Function

    ''' <summary>
    ''' Returns the text before the first comma, or the whole string if there is none. An empty
    ''' input splits into one empty piece and returns "".
    ''' </summary>
    Public Function FirstItem(ByVal aStr As String) As String
        Dim slist As Object
        Dim aRet As String = ""
        If aStr IsNot DBNull.Value Then
            slist = Split(aStr, ",")
            If UBound(slist) >= 0 Then
                aRet = (slist(0))
            End If
        End If
        Return (aRet)
    End Function
    ''' <summary>
    ''' Builds an ALTER TABLE statement: for example table T, provider System.Data.OleDb, name Flag
    ''' and type Bool give "ALTER TABLE T ADD COLUMN Flag BIT". A provider other than the two
    ''' handled adds no column name, and other type strings add no column type.
    ''' </summary>
    Public Function GetAddColSQL(ByVal inTable As String, ByVal inSearch As Search) As String
        Dim aStr As String = "ALTER TABLE " & inTable & " ADD "

        Select Case inSearch.DBProvider
            Case "System.Data.OleDb"
                aStr &= "COLUMN " & inSearch.Name
            Case "System.Data.SqlClient"
                aStr &= inSearch.Name
        End Select

        Select Case inSearch.Type
            Case "Bool"
                aStr &= " BIT"
            Case "Memo"
                Select Case inSearch.DBProvider
                    Case "System.Data.OleDb"
                        aStr &= " MEMO"
                    Case "System.Data.SqlClient"
                        aStr &= " TEXT"
                End Select
            Case "AccessDateTime"
                aStr &= " DATETIME"
                ' A DefaultValue of "Now" becomes the provider's own current-time function: NOW()
                ' for Access, GETDATE() for SQL Server below.
                If inSearch.DefaultValue = "Now" Then
                    aStr &= " DEFAULT NOW()"
                End If
            Case "SQLDateTime"
                aStr &= " DATETIME"
                If inSearch.DefaultValue = "Now" Then
                    aStr &= " DEFAULT GETDATE()"
                End If
        End Select

        Return (aStr)

    End Function
    ''' <summary>
    ''' Turns each Search in the collection into one condition and joins them. The first condition
    ''' is bare; each later one is added as " AND (cond) ". The result is prefixed with " " and
    ''' aConnector, so two conditions with connector "WHERE" give " WHERE a = 'x' AND (b &gt; 5) ".
    ''' Types or operators not matched below leave cnd empty, and that Search is dropped.
    ''' </summary>
    Public Function GenSQL(ByVal aList As Collection, ByVal aConnector As String)
        Dim cond As String = ""
        Dim cnd As String = ""
        Dim str As String = ""
        Dim hasval As Boolean = False
        Dim asearch As Search

        For Each asearch In aList
            ' A NOT search is always kept, even with an empty Value. Any other search is skipped
            ' only when Value is "" and DateValue is still the default Date.
            If asearch.Opr.Equals("NOT") Then
                hasval = True
            Else
                If asearch.Value.Equals("") And asearch.DateValue = Nothing Then
                    hasval = False
                Else
                    hasval = True
                End If
            End If
            If hasval Then
                cnd = ""
                Select Case asearch.Type
                    Case "SQLDate", "AccessDate"
                        ' Date-only values arrive day-first and are reordered to month-first, then
                        ' quoted for SQL Server or wrapped in # for Access.
                        cond = ReturnAmericanDteFormat(asearch.Value)
                        Select Case asearch.Type
                            Case "SQLDate" : cond = Quoted(cond)
                            Case "AccessDate" : cond = Hexed(cond)
                        End Select
                        Select Case asearch.Opr
                            Case "DateStart"
                                cnd = asearch.Name & " >= " & cond
                            ' DateEnd compares with "less than the next day", so every time on the
                            ' end date is still included.
                            Case "DateEnd"
                                If asearch.Type.Equals("SQLDate") Then
                                    cnd = asearch.Name & " < DATEADD(day,1," & cond & ")"
                                Else
                                    cnd = asearch.Name & " < DATEADD(""d"",1," & cond & ")"
                                End If
                        End Select
                    Case "SQLDateTime", "AccessDateTime"
                        Dim thisDate As Date
                        If asearch.Opr = "DateEnd" Then
                            ' A DateEnd bound is moved one second later and compared with <, so
                            ' records stamped at the given second itself still match.
                            thisDate = asearch.DateValue.AddSeconds(1)
                        Else
                            thisDate = asearch.DateValue
                        End If
                        ' The invariant culture keeps the "/" and ":" separators fixed whatever
                        ' the thread culture is.
                        cond = thisDate.ToString("MM/dd/yyyy HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
                        Select Case asearch.Type
                            Case "SQLDateTime" : cond = Quoted(cond)
                            Case "AccessDateTime" : cond = Hexed(cond)
                        End Select
                        Select Case asearch.Opr
                            Case "DateStart"
                                cnd = asearch.Name & " >= " & cond
                            Case "DateEnd"
                                cnd = asearch.Name & " < " & cond
                        End Select


                    Case "String"
                        Select Case asearch.Opr
                            Case "NOT"
                                cnd = " NOT " & asearch.Name & " = " & Quoted(asearch.Value)
                            Case "LIKE"
                                ' LIKE wraps the value in % on both sides, which makes it a
                                ' contains match; the quotes are doubled by Quoted after the % are
                                ' added.
                                cnd = asearch.Name & " " & asearch.Opr & " " & Quoted("%" & asearch.Value & "%")
                            Case Else
                                cnd = asearch.Name & " " & asearch.Opr & " " & Quoted(asearch.Value)
                        End Select
                    Case "Int"
                        If asearch.Opr.Equals("NOT") Then
                            cnd = " NOT " & asearch.Name & " = " & NumericLiteral(asearch.Value)
                        Else
                            cnd = asearch.Name & " " & asearch.Opr & " " & NumericLiteral(asearch.Value)
                        End If
                End Select
            Else
                cnd = ""
            End If
            If Not cnd.Equals("") Then
                If str.Equals("") Then
                    str &= cnd
                Else
                    str &= " AND (" & cnd & ") "
                End If
            End If
        Next

        If Not str.Equals("") Then
            If Not aConnector.Equals("") Then
                str = " " & aConnector & " " & str
            Else
                str = " " & str
            End If
        End If

        Return (str)

    End Function
    ''' <summary>
    ''' Converts 12-hour input: "12" with "pm" stays 12, "1" with "pm" becomes 13, "12" with
    ''' anything other than lowercase "pm" becomes 0. The hour is padded to two digits ("00:30");
    ''' minutes pass through unchanged.
    ''' </summary>
    Public Function Get24HourTime(ByVal aHour As String, ByVal aMin As String, ByVal aAmPm As String)
        Dim hr As Integer = Integer.Parse(aHour)
        Dim sHr As String
        Dim aTime As String
        If aAmPm = "pm" Then
            If hr <> 12 Then hr = Integer.Parse(aHour) + 12
        Else
            If hr = 12 Then hr = 0
        End If
        sHr = hr.ToString
        If sHr.Length = 1 Then sHr = "0" & sHr
        aTime = sHr & ":" & aMin
        Return (aTime)
    End Function

    ''' <summary>
    ''' Only the very first character is upper-cased and all the rest is lower-cased, so "hELLO
    ''' wORLD" becomes "Hello world". An empty string returns "".
    ''' </summary>
    Public Function InitialCaps(ByVal aStr As String)
        Dim aVal As String = ""
        If aStr.Length > 0 Then
            aVal = Microsoft.VisualBasic.Left(aStr, 1).ToUpper & Microsoft.VisualBasic.Right(aStr, aStr.Length - 1).ToLower
        End If
        Return (aVal)
    End Function

    ''' <summary>
    ''' ASCII encoding gives one byte per character; characters above 127 are replaced with "?" by
    ''' the encoder's default fallback.
    ''' </summary>
    Public Function StrToByteArray(ByVal str As String) As Byte()
        Dim encoding As New System.Text.ASCIIEncoding()
        Return encoding.GetBytes(str)
    End Function

    ''' <summary>
    ''' Gives prefix_yyyyMMdd_HHmmss.format. The time stamp has one-second resolution, so two calls
    ''' within the same second produce the same name.
    ''' </summary>
    Public Function GenUniqueFileName(ByVal aPrefix As String, ByVal aFormat As String) As String
        Dim aStr As String

        aStr = aPrefix & "_" & GenUniqueTimeStamp() & "." & aFormat

        Return (aStr)
    End Function

    Public Function GenUniqueTimeStamp() As String
        Dim aDte As String = Format(Date.Now, "yyyyMMdd_HHmmss")
        Return (aDte)
    End Function
    ''' <summary>
    ''' Reads the first six characters as two-digit year, month and day and tries to build a Date.
    ''' "050607" gives year 5, month 6, day 7 and returns True; "051307" fails on month 13 and
    ''' returns False, as do short or non-digit inputs.
    ''' </summary>
    Public Function CheckDate(ByVal ininputstring As String) As Boolean
        Try
            Dim outputstring0 As New Date(CInt(ininputstring.Substring(0, 2)), CInt(ininputstring.Substring(2, 2)), CInt(ininputstring.Substring(4, 2)))
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Now is read twice, once for the date and time and once for the lowercase am/pm marker.
    ''' </summary>
    Public Function GetDateGenerated() As String
        Return (Format(Now, "dd MMM yyyy hh:mm:ss ") & LCase(Format(Now, "tt")))
    End Function

    Public Function GetFormattedDateTime(ByVal inDate As Date) As String
        Return (Format(inDate, "dd/MM/yyyy hh:mm:ss tt"))
    End Function

    ''' <summary>
    ''' Only the Minutes and Seconds parts are shown, and hours are dropped: 1 h 2 m 3 s gives
    ''' "02:03 (mins:secs)".
    ''' </summary>
    Public Function GetFormattedTimeSpan(ByVal inTimeSpan As TimeSpan) As String
        Return (inTimeSpan.Minutes.ToString.PadLeft(2, "0"c) & ":" & inTimeSpan.Seconds.ToString.PadLeft(2, "0"c) & " (mins:secs)")
    End Function

    ''' <summary>
    ''' ReadXml needs schema-bearing XML, such as SerializeDT writes, to rebuild the columns. DTD
    ''' processing is forbidden and no resolver is set, so the reader does not fetch external
    ''' entities.
    ''' </summary>
    Public Function DeSerializeDT(ByVal inXML As String) As System.Data.DataTable
        Dim aDT As New System.Data.DataTable
        Dim aReader As New System.IO.StringReader(inXML)
        Dim aSettings As New System.Xml.XmlReaderSettings
        aSettings.DtdProcessing = System.Xml.DtdProcessing.Prohibit
        aSettings.XmlResolver = Nothing
        Using aXmlReader As System.Xml.XmlReader = System.Xml.XmlReader.Create(aReader, aSettings)
            aDT.ReadXml(aXmlReader)
        End Using
        Return (aDT)
    End Function

    Public Function SerializeDT(ByVal inDT As System.Data.DataTable) As String
        Dim aWriter As New System.IO.StringWriter
        ' WriteSchema puts the column definitions inline so DeSerializeDT can rebuild the table;
        ' False writes this table without its related tables.
        inDT.WriteXml(aWriter, System.Data.XmlWriteMode.WriteSchema, False)
        Return (aWriter.ToString)
    End Function

    ''' <summary>
    ''' True as soon as any item has non-space text; an empty list or a list of blanks returns
    ''' False.
    ''' </summary>
    Public Function NotEmpty(ByVal inList As List(Of String)) As Boolean
        Dim aRet As Boolean = False
        For Each aStr As String In inList
            If Trim(aStr) <> "" Then
                aRet = True
                Exit For
            End If
        Next

        Return (aRet)

    End Function

    Public Function GetMSAccessConnStr(ByVal inPath As String, ByVal inPassword As String) As String
        Dim aStr As String = ""

        ' The path and password are put into the Jet template exactly as given, with no escaping.
        aStr = Replace("Provider=Microsoft.Jet.OLEDB.4.0; Mode=Read|Write; Data Source=<%datafile%>; Jet OLEDB:Database Password=<%password%>;", "<%datafile%>", inPath)
        aStr = Replace(aStr, "<%password%>", inPassword)

        Return aStr

    End Function

    Public Function GetMSSQLConnStr(ByVal inServer As String, ByVal inInstance As String, ByVal inDatabase As String, ByVal inUserID As String, ByVal inPassword As String) As String
        Dim aStr As String = ""

        aStr = Replace("Data Source=<%server%><%serverinstance%>;Initial Catalog=<%database%>;User Id=<%username%>;Password=<%password%>;", "<%database%>", inDatabase)
        aStr = Replace(aStr, "<%server%>", inServer)
        If inInstance = "" Then
            aStr = Replace(aStr, "<%serverinstance%>", "")
        Else
            ' A named instance is added after a backslash, so server "srv" with instance "inst"
            ' gives "srv\inst".
            aStr = Replace(aStr, "<%serverinstance%>", "\" & inInstance)
        End If
        aStr = Replace(aStr, "<%username%>", inUserID)
        aStr = Replace(aStr, "<%password%>", inPassword)

        Return (aStr)

    End Function

    ''' <summary>
    ''' True when any character code is above 255, that is, outside Latin-1. Accented Latin letters
    ''' such as "é" still return False, and so does an empty string.
    ''' </summary>
    Public Function IsUnicode(ByVal inString As String) As Boolean
        Dim aChar As String
        Dim aNum As Integer
        Dim aIsNotUni As Boolean = False
        For aPos As Integer = 1 To inString.Length
            aChar = inString.Substring(aPos - 1, 1)
            aNum = Convert.ToInt32(Convert.ToChar(aChar))
            If aNum < 0 Or aNum > 255 Then
                Return (True)
            End If
        Next

        Return (False)


    End Function
    ''' <summary>
    ''' Removes one trailing backslash only, so "a\\" becomes "a\".
    ''' </summary>
    Public Function RemoveBackSlash(ByVal inFolder As String) As String

        If inFolder.Length > 0 Then
            If Microsoft.VisualBasic.Right(inFolder, 1) = "\" Then
                Return (Microsoft.VisualBasic.Left(inFolder, Microsoft.VisualBasic.Len(inFolder) - 1))
            Else
                Return (inFolder)
            End If
        Else
            Return (inFolder)
        End If

    End Function

    Public Function RemoveLastChr(ByVal inInputStr As String) As String
        If inInputStr.Length > 0 Then
            inInputStr = Microsoft.VisualBasic.Left(inInputStr, inInputStr.Length - 1)
        End If
        Return (inInputStr)
    End Function

    ''' <summary>
    ''' Removes Unicode "Other" characters (control, format, private-use and the like, for example
    ''' tabs and zero-width spaces) before Trim, so a string made only of those and spaces counts as
    ''' empty.
    ''' </summary>
    Public Function IsReallyEmpty(ByVal inAStr As String) As Boolean
        Dim aStr As String = ""
        aStr = Regex.Replace(inAStr, "\p{C}+", "")
        If Trim(aStr) = "" Then
            Return (True)
        Else
            Return (False)
        End If
    End Function

    ''' <summary>
    ''' Returns the text before the first match, or the whole string when there is none: "a=b=c"
    ''' with "=" gives "a".
    ''' </summary>
    Public Function GetStrBefore(ByVal inFullStr As String, ByVal inSearchStr As String) As String
        Dim slist As String()
        If inFullStr.Contains(inSearchStr) Then
            slist = Split(inFullStr, inSearchStr)
            Return (slist(0))
        Else
            Return (inFullStr)
        End If
    End Function


    ''' <summary>
    ''' Split cuts at every match, so this returns the text between the first and second matches,
    ''' not all of the rest: "a=b=c" with "=" gives "b". When there is no match it returns "".
    ''' </summary>
    Public Function GetStrAfter(ByVal inFullStr As String, ByVal inSearchStr As String) As String
        Dim slist As String()
        If Not inFullStr.Contains(inSearchStr) Then
            Return ("")
        Else
            slist = Split(inFullStr, inSearchStr)
            If slist.Length > 1 Then
                Return (slist(1))
            Else
                Return ("")
            End If
        End If
    End Function

    ''' <summary>
    ''' After trimming, only an optional leading "+" followed by digits is accepted, so "+441234"
    ''' passes and "12 34" or "12-34" fail.
    ''' </summary>
    Public Function IsValidPhoneNo(ByVal inPhone As String) As Boolean
        Dim sPhone As String = inPhone.Trim
        If sPhone = "" Then
            Return (False)
        Else
            Dim re As New Regex("^\+?[0-9]+$")
            Return (re.IsMatch(sPhone))
        End If
    End Function
    ''' <summary>
    ''' True when at least inLimit seconds have passed since inDateTime. A time in the future gives
    ''' a negative difference, so it returns False for any positive limit.
    ''' </summary>
    Public Function TimeExceeded(ByVal inDateTime As Date, ByVal inLimit As Integer) As Boolean
        Dim aRet As Boolean = False
        If Now.Subtract(inDateTime).TotalSeconds >= inLimit Then
            aRet = True
        End If
        Return (aRet)
    End Function
End Module
