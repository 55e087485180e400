' Reads and writes the scan-folder activity log in the database whose connection string the
' constructor takes from UtilElleVia.ScanFolderLogDBConnStr. GetLog places a date-range WHERE
' fragment from GetLogSQL between a fixed SELECT and a newest-first ORDER BY, then loads the
' result with the inherited GetDT. WriteLog fills one row and saves it with UpdateDT. The SQL,
' table and row fields are overwritten on every call.
Imports QuaroRel

Public Class ScanFolderMgr
    Inherits QuaroRel.GenericDB

    Dim aSQL As String
    Dim aDT As DataTable
    Dim aRow As DataRow
    Dim aTable As String

    Sub New()
        SetConnStr(UtilElleVia.ScanFolderLogDBConnStr, "System.Data.OleDb")
    End Sub

    Public Function GetLog(ByVal inStartDate As String, ByVal inEndDate As String)
        Dim aSQL1, aSQL2, aSQL3 As String
        aSQL1 = "SELECT * FROM fl_scanfolderlog"
        aSQL2 = ""
        aSQL3 = " ORDER BY logdate desc"
        aSQL2 = GetLogSQL(inStartDate, inEndDate)
        ' The table name has no trailing space, so the fragment from GetLogSQL must be empty or
        ' start with a space.
        aSQL = aSQL1 & aSQL2 & aSQL3

        aDT = GetDT(aSQL)
        Return aDT
    End Function

    Private Function GetLogSQL(ByVal inStartDate As String, ByVal inEndDate As String)
        Dim aColl As New Collection
        Dim aSearch As QuaroRel.Search
        Dim aRtnSQL As String = ""
        Dim aCompare As String = ""

        aCompare = "AccessDate"
        aSearch = New QuaroRel.Search("logdate", "DateStart", inStartDate, aCompare)
        aColl.Add(aSearch)
        aSearch = New QuaroRel.Search("logdate", "DateEnd", inEndDate, aCompare)
        aColl.Add(aSearch)

        aRtnSQL = UtilCommon.GenSQL(aColl, "WHERE")
        Return aRtnSQL
    End Function


    Public Sub WriteLog(ByVal inSenderEmail As String, ByVal inRecipientEmail As String, ByVal inSubject As String, ByVal inContent As String, ByVal inAttName As String, ByVal inSrcFileName As String, ByVal inDestServer As String, ByVal inDestPort As Integer, ByVal inStatus As String, ByVal inStatusMessage As String)
        ' A row is written only when the lookup by OID -1 returns one; otherwise the entry is
        ' dropped without an error. logdate comes from the local clock, not from a parameter.
        aDT = GetDTByOID("fl_scanfolderlog", -1)
        If aDT.Rows.Count > 0 Then
            aRow = aDT.Rows(0)
            aRow.BeginEdit()
            aRow("logdate") = Now()
            aRow("senderemail") = inSenderEmail
            aRow("recipientemail") = inRecipientEmail
            aRow("subject") = inSubject
            aRow("content") = inContent
            aRow("attname") = inAttName
            aRow("destserver") = inDestServer
            aRow("destport") = inDestPort
            aRow("status") = inStatus
            aRow("statusmessage") = inStatusMessage
            aRow("srcfilename") = inSrcFileName
            aRow.EndEdit()
            UpdateDT(aDT)
        End If
    End Sub

End Class
