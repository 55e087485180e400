' Turns CSV files, Excel sheets and file-name patterns into data the rest of the program uses.
' DecodeCsv splits one line, and ReadCsvFile and ReadCsvTitleRow feed it lines. GetCsvTitleDT
' matches the upper-cased header row against a column structure read from XML and stores each
' column's index in its pos field. GetCsvDataDT then copies every later line into a string table
' by those positions, so GetCsvTitleDT has to run first on the same file. GetFileNameDecoder
' splits a braced pattern into literal and code segments that DecodeFileName later fills with a
' date and an ID.
Imports System.IO
Imports System.Text.RegularExpressions

Public Class UtilDataTransform
    ''' <summary>
    ''' Matches the whole line against one regular expression in which every field, quoted or not,
    ''' is captured into the same named group value, so the captures come out in field order. A
    ''' quoted field may hold commas and doubled quotes and, after the first field, may be preceded
    ''' by spaces or tabs; an unquoted field may hold neither a comma nor a quote. If any part of
    ''' the line breaks these rules the match fails and an empty list is returned. For example a,"b
    ''' ""x""", gives a, b "x" and a trailing empty string.
    ''' </summary>
    Public Shared Function DecodeCsv(ByVal strLine As String) As List(Of String)
        Dim curStrList As New List(Of String)
        Dim curMatch As Match
        Dim curLine As String

        curLine = "^"
        curLine += "(?:""(?<value>(?:""""|[^""\f\r])*)""|(?<value>[^,\f\r""]*))"
        curLine += "(?:,(?:[ \t]*""(?<value>(?:""""|[^""\f\r])*)""|(?<value>[^,\f\r""]*)))*"
        curLine += "$"

        curMatch = Regex.Match(strLine, curLine)

        If curMatch.Success Then
            Dim curGp As Group = curMatch.Groups("value")
            Dim curCpSize As Integer = curGp.Captures.Count
            Dim curStr(0 To curCpSize - 1) As String

            For curCount As Integer = 0 To curCpSize - 1
                Dim curCp As Capture = curGp.Captures(curCount)
                ' Undoes CSV escaping inside quoted values, turning each doubled quote into a
                ' single one.
                curStrList.Add(curCp.Value.Replace("""""", """"))
            Next
        End If

        Return curStrList
    End Function

    ''' <summary>
    ''' Reads every line, header included, and keeps a decoded line only when UtilCommon.NotEmpty
    ''' accepts its field list; the header stays first in the result, which GetCsvDataDT relies on.
    ''' </summary>
    Public Shared Function ReadCsvFile(ByVal inFileName As String) As List(Of List(Of String))
        Dim curStream As StreamReader
        Dim curLine As String
        Dim curStrList As List(Of String)
        Dim curContent As New List(Of List(Of String))
        curStrList = New List(Of String)

        curStream = File.OpenText(inFileName)
        Do While curStream.Peek <> -1
            curLine = curStream.ReadLine
            curStrList = DecodeCsv(curLine)
            If UtilCommon.NotEmpty(curStrList) Then
                curContent.Add(curStrList)
            End If
        Loop

        curStream.Close()

        Return curContent
    End Function

    ''' <summary>
    ''' Returns only the first line's fields, upper-cased so GetCsvTitleDT can find column names
    ''' regardless of case; an empty file gives an empty list.
    ''' </summary>
    Public Shared Function ReadCsvTitleRow(ByVal inFileName As String) As List(Of String)
        Dim curStream As StreamReader
        Dim curLine As String
        Dim curStrList As New List(Of String)

        curStream = File.OpenText(inFileName)

        If curStream.Peek <> -1 Then
            curLine = curStream.ReadLine
            curStrList = DecodeCsv(curLine)

            For curToken As Integer = 0 To curStrList.Count - 1
                curStrList(curToken) = UCase(curStrList(curToken))
            Next
        End If
        curStream.Close()

        Return curStrList
    End Function

    Public Shared Function GetCsvTitleDT(ByVal inFileName As String, ByVal inFileContentXML As String) As DataTable
        Dim curTitleHeader As DataTable
        Dim curTitleList As List(Of String)
        Dim curRow As DataRow
        Dim curStatus As Boolean = False
        Dim curPosition As Integer

        'Declare a structure table
        curTitleHeader = New DataTable

        'Read the csv title to the list
        curTitleList = ReadCsvTitleRow(inFileName)

        ' With no header fields, the freshly created column-less table is returned instead of the
        ' structure from the XML.
        If UtilCommon.NotEmpty(curTitleList) Then
            'Get the structure
            curTitleHeader = UtilCommon.DeSerializeDT(inFileContentXML)

            For Each curRow In curTitleHeader.Rows
                If UtilCommon.FixNull(curRow("colname")) <> "" Then
                    ' The lookup ignores case because both sides are upper-cased: for a header
                    ' Name,Age and a colname of age the result is 1. A name missing from the
                    ' header gives -1, and pos then keeps whatever value it had in the XML.
                    curPosition = curTitleList.IndexOf(UCase(curRow("colname")))
                    If curPosition >= 0 Then
                        curRow.BeginEdit()
                        curRow("pos") = curPosition
                        curRow.EndEdit()
                    End If
                End If
            Next
        End If

        Return curTitleHeader
    End Function

    ''' <summary>
    ''' Builds a table with an auto-incrementing oid plus one string column per structure row, named
    ''' by its dataname. It then fills one row for each CSV line after the first, using the pos
    ''' values set by GetCsvTitleDT.
    ''' </summary>
    Public Shared Function GetCsvDataDT(ByVal inTitleDT As DataTable, ByVal inFileName As String) As DataTable
        Dim curDT As New DataTable
        Dim curRow, curNewRow As DataRow
        Dim curKey() As DataColumn
        Dim curContent As List(Of List(Of String))
        Dim curLine As List(Of String)

        'Declare column in file content table
        curDT.Columns.Add("oid", Type.GetType("System.Int32"))
        For Each curRow In inTitleDT.Rows
            curDT.Columns.Add(CStr(curRow("dataname")), Type.GetType("System.String"))
        Next

        'Set primary key
        ReDim curKey(0 To 1)
        curKey(0) = curDT.Columns.Item(0)
        curDT.PrimaryKey = curKey
        curDT.TableName = "FileContent"
        ' AutoIncrement gives each added row the next oid, so the rows built below never set the
        ' key themselves.
        curDT.Columns.Item(0).AutoIncrement = True

        'Read file content
        curContent = ReadCsvFile(inFileName)
        If curContent.Count > 0 Then
            ' The first kept line is treated as the header row and dropped, leaving only data
            ' lines.
            curContent.RemoveAt(0)
            For Each curLine In curContent
                curNewRow = curDT.NewRow
                For Each curRow In inTitleDT.Rows
                    ' A column is copied only when its pos points inside this line. With pos 3 and
                    ' a line of three fields the cell stays null, and a negative pos skips the
                    ' column entirely.
                    If curRow("pos") >= 0 Then
                        If curRow("pos") < curLine.Count Then
                            curNewRow.Item(curRow("dataname")) = curLine.Item(CInt(curRow("pos")))
                        End If
                    End If
                Next
                curDT.Rows.Add(curNewRow)
            Next
        End If

        Return curDT
    End Function

    ''' <summary>
    ''' Fills the Excel template with the workbook path and hands it to AccessDB. The query reads
    ''' every row of the sheet named Sheet1 only.
    ''' </summary>
    Public Shared Function GetExcelDT(ByVal inFilePath As String) As DataTable
        Dim curAcc As New AccessDB
        Dim curPath As String

        curPath = UtilConstants.MSExcelConn
        curPath = Replace(curPath, "<%path%>", inFilePath)

        curAcc.SetConnStr(curPath)

        Return curAcc.GetDT("SELECT * FROM [Sheet1$]")
    End Function

    '=================================================
    'Folder/file name decoding
    '=================================================
    Public Shared Function GetFileNameDecoder(ByVal inFileName As String) As List(Of Hashtable)
        ' Splits a pattern such as Report_{yyyyMMdd} into ordered hashtables whose iscode flag
        ' separates literal text from a braced code, giving Report_ (literal) followed by yyyyMMdd
        ' (code).
        Dim curResultList As New List(Of Hashtable)
        Dim curHashTable As Hashtable
        Dim curGroup As String = ""
        Dim curIsStartKey As Boolean = False
        Dim curError As Boolean = False
        Dim curChar As Char

        ' curIsStartKey records whether the scan is inside braces, and curGroup collects
        ' characters until a brace closes the current segment.
        For Each curChar In inFileName
            Select Case curChar
                Case "{"c
                    ' A second opening brace before a closing one counts as nesting and marks the
                    ' whole pattern invalid.
                    If curIsStartKey Then
                        curError = True
                        Exit For
                    Else
                        curIsStartKey = True
                        If curGroup <> "" Then
                            curHashTable = New Hashtable
                            curHashTable.Item("iscode") = False
                            curHashTable.Item("value") = curGroup
                            curResultList.Add(curHashTable)
                            curGroup = ""
                        End If
                    End If
                Case "}"c
                    If curIsStartKey Then
                        curIsStartKey = False
                        ' Empty braces add no segment.
                        If curGroup <> "" Then
                            curHashTable = New Hashtable
                            curHashTable.Item("iscode") = True
                            curHashTable.Item("value") = curGroup
                            curResultList.Add(curHashTable)
                            curGroup = ""
                        End If
                    Else
                        ' A closing brace with no open one is also an error.
                        curError = True
                        Exit For
                    End If
                Case Else
                    curGroup += CStr(curChar)
            End Select
        Next

        If Not curError Then
            ' Leftover text is added as a literal, and this includes the text of an unclosed brace
            ' such as {abc at the end.
            If curGroup <> "" Then
                curHashTable = New Hashtable
                curHashTable.Item("iscode") = False
                curHashTable.Item("value") = curGroup
                curResultList.Add(curHashTable)
            End If
        Else
            ' Any error discards every segment parsed so far, so the fallback below reduces the
            ' pattern to the ID alone.
            curResultList = New List(Of Hashtable)
        End If

        ' An empty or invalid pattern becomes the single code id.
        If curResultList.Count = 0 Then
            curHashTable = New Hashtable
            curHashTable.Item("iscode") = True
            curHashTable.Item("value") = "id"
            curResultList.Add(curHashTable)
        Else
            Dim curStatus As Boolean = False
            For Each curHashTable In curResultList
                If CBool(curHashTable.Item("iscode")) Then
                    If curHashTable.Item("value").ToString.ToLower = "id" Then curStatus = True : Exit For
                End If
            Next

            ' When no id code exists, the ID is appended after an underscore, so Report_{yyyyMMdd}
            ' becomes Report_, yyyyMMdd, _, id.
            If Not curStatus Then
                curHashTable = New Hashtable
                curHashTable.Item("iscode") = False
                curHashTable.Item("value") = "_"
                curResultList.Add(curHashTable)

                curHashTable = New Hashtable
                curHashTable.Item("iscode") = True
                curHashTable.Item("value") = "id"
                curResultList.Add(curHashTable)
            End If
        End If

        Return curResultList
    End Function

    ''' <summary>
    ''' Joins the segments in order. The code id, in any case, becomes inID; every other code is
    ''' used as a Date.ToString format string; literals are copied as they are. With the decoder
    ''' above and ID 42 the result is Report_, then the date in yyyyMMdd form, then _42, and the
    ''' joined name goes through UtilCommon.ValidFileName before it is returned.
    ''' </summary>
    Public Shared Function DecodeFileName(ByVal inDate As Date, ByVal inID As String, ByVal inDecoder As List(Of Hashtable)) As String
        Dim curGroup As String = ""
        Dim curHashTable As Hashtable

        For Each curHashTable In inDecoder
            If CBool(curHashTable.Item("iscode")) Then
                If curHashTable.Item("value").ToString.ToLower = "id" Then
                    curGroup += inID
                Else
                    curGroup += inDate.ToString(curHashTable.Item("value"))
                End If
            Else
                curGroup += curHashTable.Item("value")
            End If
        Next

        Return UtilCommon.ValidFileName(curGroup)
    End Function
End Class
