' Moves small settings tables between DataTable objects and XML text. GetXMLFromDT writes a table
' together with its schema, and GetDTFromXML reads it back and checks that the expected columns
' exist. If reading or the check fails, GetDTFromXML substitutes a blank table built by GetNewDT.
' It passes the same column list to ChkDT and GetNewDT, so the check and the fallback share one
' shape.
Imports System.IO
Imports System.Xml

Public Class UtilFlexiXML
    Private colList As List(Of String)

    Public Sub New()
        colList = New List(Of String)
    End Sub

    ''' <summary>
    ''' Columns are added by name only, so each one is a String column; with inCreateRow, one
    ''' all-null row is added so the table is not empty.
    ''' </summary>
    Public Shared Function GetNewDT(ByVal inColList As List(Of String), ByVal inCreateRow As Boolean) As DataTable
        Dim curNewDT As New DataTable
        Dim curDataName As String

        curNewDT.TableName = "setting"
        For Each curDataName In inColList
            curNewDT.Columns.Add(curDataName)
        Next
        If inCreateRow Then
            AddBlankRow(curNewDT)
        End If

        Return curNewDT
    End Function

    Public Shared Sub AddBlankRow(ByRef inDT As DataTable)
        Dim curRow As DataRow

        curRow = inDT.NewRow
        inDT.Rows.Add(curRow)
    End Sub

    ''' <summary>
    ''' inDT is late-bound, so any object with a matching WriteXml works. Writing the schema lets
    ''' ReadXml in GetDTFromXML rebuild the columns and the table name.
    ''' </summary>
    Public Shared Function GetXMLFromDT(ByVal inDT As Object) As String
        Dim curWriter As New StringWriter

        inDT.WriteXml(curWriter, System.Data.XmlWriteMode.WriteSchema)

        Return curWriter.ToString
    End Function

    ''' <summary>
    ''' Extra columns are allowed and only a missing listed column fails the check; an empty list
    ''' always passes.
    ''' </summary>
    Public Shared Function ChkDT(ByVal inDT As DataTable, ByVal inColList As List(Of String)) As Boolean
        Dim curColName As String

        For Each curColName In inColList
            If Not inDT.Columns.Contains(curColName) Then Return False
        Next

        Return True
    End Function

    Public Shared Function GetDTFromXML(ByVal inXMLStr As Object, ByRef inErrStr As String, ByVal inColList As List(Of String), ByVal inCreateRow As Boolean) As DataTable
        Dim curDT As New DataTable
        Dim curReader As StringReader
        Dim curError As String = ""
        Dim curHasError As Boolean = False

        If UtilCommon.FixNull(inXMLStr) <> "" Then
            curDT = New DataTable
            curReader = New StringReader(CStr(inXMLStr))

            Try
                Dim curXmlSettings As New XmlReaderSettings
                ' DTD processing is refused and no resolver is set, so the reader loads no
                ' external entities or documents.
                curXmlSettings.DtdProcessing = DtdProcessing.Prohibit
                curXmlSettings.XmlResolver = Nothing
                curDT.ReadXml(XmlReader.Create(curReader, curXmlSettings))

                If Not ChkDT(curDT, inColList) Then
                    curError = "Invalid data format"
                    curHasError = True
                End If
            Catch ex As Exception
                curHasError = True
                curError = UtilCommon.GetExMessage(ex)
            End Try
        Else
            curHasError = True
            curError = "No data found"
        End If

        If curHasError Then
            '' Fall back to a blank table so that a blank XML can still be written to the temp XML.
            curDT = GetNewDT(inColList, inCreateRow)
        End If

        ' inErrStr is always assigned: it stays blank on success and otherwise holds the reason,
        ' while a usable table is returned either way.
        inErrStr = curError
        Return curDT
    End Function

End Class
