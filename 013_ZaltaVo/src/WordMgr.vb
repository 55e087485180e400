' Reads and writes fl_word rows through the AccessDB base, using the connection string set in the
' constructor. Queries filter by transmission id and module type and return either the raw
' DataTable or a Collection of Word objects. Updates load one row by Oid, copy the Word's values
' into it and save with UpdateDT. Inserts load the whole table, append a row and save it the same
' way. The methods share instance fields for the SQL text, table, current row and current Word, so
' PopulateWord and populateRow act on whatever aRow and aWord were last set to, and calls on one
' instance must not overlap.
Imports System.Data
Imports FlWeb
Public Class WordMgr
    Inherits AccessDB
    Private aSQL As String = ""
    Private aDT As DataTable
    Private aRow As DataRow
    Private aWord As Word
    Private aWordList As Collection
    ''' <summary>
    ''' Every query and delete in this class targets this table name.
    ''' </summary>
    Private aTableName As String = "fl_word"

    Public Sub New()
        ' SetConnStr only stores the string, so a bad setting shows up at the first query; any
        ' error raised here is passed on.
        Try
            Me.SetConnStr(UtilConstants.ConfigDBConnStr)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    '-------------------------------------------------------------------------------------------------------
    ' REMOVE
    '-------------------------------------------------------------------------------------------------------
    Public Sub RemoveWord(ByVal inListStr As String)
        ' This overload takes a string of oid values, while the Long overload below passes a
        ' single oid to the same DeleteList call.
        DeleteList(aTableName, "oid", inListStr, "")
    End Sub

    '-------------------------------------------------------------------------------------------------------
    ' GET
    '-------------------------------------------------------------------------------------------------------
    Public Function GetWordListDT(ByVal aTransmissionOid As Long, ByVal aModuleType As Integer) As DataTable
        ' The ids are concatenated as numbers, so transmission 12 with module 3 gives "... WHERE
        ' TransmissionOid = 12 AND ModuleType = 3".
        aSQL = "SELECT * FROM " & aTableName & _
        " WHERE TransmissionOid = " & aTransmissionOid & " AND " & "ModuleType = " & aModuleType

        Return GetDT(aSQL)
    End Function

    Public Function GetWordList(ByVal aTransmissionOid As Long, ByVal aModuleType As Integer) As Collection
        aSQL = "SELECT * FROM " & aTableName & _
        " WHERE TransmissionOid = " & aTransmissionOid & " AND " & "ModuleType = " & aModuleType

        aDT = GetDT(aSQL)
        ' A fresh Collection is built on each call, so a collection returned earlier is left
        ' unchanged.
        aWordList = New Collection

        ' The loop variable is the field aRow, which PopulateWord reads. A new Word for each row
        ' keeps the items distinct.
        For Each aRow In aDT.Rows
            aWord = New Word
            PopulateWord()
            aWordList.Add(aWord)
        Next

        Return aWordList
    End Function

    '-------------------------------------------------------------------------------------------------------
    ' UPDATE
    '-------------------------------------------------------------------------------------------------------
    Public Sub UpdateWordList(ByVal inWord As Word)
        aSQL = "SELECT * FROM " & aTableName & " WHERE Oid = " & inWord.Oid

        aDT = GetDT(aSQL)
        ' When no row has this Oid, nothing is written and no error is raised.
        If aDT.Rows.Count > 0 Then
            aRow = aDT.Rows(0)

            aRow.BeginEdit()
            ' populateRow writes into aRow, which has just been set to the found row. The Oid
            ' column is not touched, so the row keeps its key.
            populateRow(inWord)
            aRow.EndEdit()

            UpdateDT(aDT)
        End If
    End Sub

    '-------------------------------------------------------------------------------------------------------
    ' DELETE
    '-------------------------------------------------------------------------------------------------------
    Public Sub RemoveWord(ByVal oid As Long)
        DeleteList(aTableName, "oid", oid, "")
    End Sub

    '-------------------------------------------------------------------------------------------------------
    ' INSERT
    '-------------------------------------------------------------------------------------------------------
    Public Sub AddWord(ByVal inWord As Word)

        ' Loading the full table gives a DataTable whose schema has every column for the new row.
        ' Any Oid set on inWord is not copied.
        aDT = GetDTAll(aTableName)
        aRow = aDT.NewRow
        populateRow(inWord)
        aDT.Rows.Add(aRow)

        UpdateDT(aDT)
    End Sub

    '-------------------------------------------------------------------------------------------------------
    ' UTIL
    '-------------------------------------------------------------------------------------------------------
    Private Sub PopulateWord()
        ' These three columns are converted directly, so a DBNull in any of them fails the
        ' conversion. Only the two text columns go through FixNull.
        aWord.Oid = aRow("Oid")
        aWord.TransmissionOid = aRow("TransmissionOid")
        aWord.ModuleType = aRow("ModuleType")
        aWord.InitialWord = UtilCommon.FixNull(aRow("InitialWord"))
        aWord.ReplacedWord = UtilCommon.FixNull(aRow("ReplacedWord"))
    End Sub

    ''' <summary>
    ''' The parameter shadows the field aWord, but the target is still the field aRow, which the
    ''' caller must set first. DomainOid and Oid are never written.
    ''' </summary>
    Private Sub populateRow(ByVal aWord As Word)
        aRow("TransmissionOid") = aWord.TransmissionOid
        aRow("ModuleType") = aWord.ModuleType
        aRow("InitialWord") = UtilCommon.FixNull(aWord.InitialWord)
        aRow("ReplacedWord") = UtilCommon.FixNull(aWord.ReplacedWord)
    End Sub

End Class
