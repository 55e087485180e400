Imports System.Data
Imports JetOleDb
Imports System.Data.SqlClient
Imports System.IO


Public Class AccessDB
    Inherits AbstractDB

    ''' <summary>
    ''' OpenConn and ConnectDB replace this connection, and CloseConn and ExecSQL use it. Calls that
    ''' share it must therefore not overlap.
    ''' </summary>
    Private aConn As OleDbConnection
    Private aSQL As String
    ''' <summary>
    ''' The adapter from the most recent GetDT or GetDS call. UpdateDT saves through it, so an
    ''' update goes to whatever query ran last on this instance.
    ''' </summary>
    Private aAdapter As OleDbDataAdapter
    Private aBuilder As OleDbCommandBuilder
    Private aCommand As OleDbCommand
    Private aDS As DataSet
    Private aDT As DataTable
    Private aDR As DataRow
    Private aDBStatus As String
    Private aRow As DataRow
    Private aConnString As String = ""

    Public Sub New()
        SetConnStr(ConfigDBConnStr)
    End Sub
    Public Overrides Sub SetConnStr(ByVal aConnectionString As String)
        aConnString = aConnectionString
    End Sub
    Public Function GetConnStr()
        Return aConnString
    End Function
    Public Overrides ReadOnly Property isConnSet() As Boolean
        Get
            Return CheckBlank(aConnString)
        End Get
    End Property
    Public Overrides Property DBStatus() As String
        Get
            Return aDBStatus
        End Get

        Set(ByVal Value As String)
            aDBStatus = Value
        End Set
    End Property
    ''' <summary>
    ''' Opens and closes a connection. On failure it stores the exception message in DBStatus and
    ''' returns False instead of throwing.
    ''' </summary>
    Public Overrides Function TestConnection() As Boolean
        Try
            OpenConn()
            CloseConn()
            Return True
        Catch ex As Exception
            DBStatus = ex.Message.ToString
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Creates the connection without opening it and replaces aConn, so a later CloseConn acts on
    ''' this new object.
    ''' </summary>
    Public Function ConnectDB() As OleDbConnection
        aConn = New OleDbConnection(aConnString)
        Return aConn
    End Function
   
   
    Public Overrides Sub OpenConn()
        aConn = New OleDbConnection(aConnString)
        aConn.Open()
    End Sub
    ''' <summary>
    ''' Throws if neither OpenConn nor ConnectDB has run yet, because aConn is still Nothing then.
    ''' </summary>
    Public Overrides Sub CloseConn()
        If aConn.State = ConnectionState.Open Then
            aConn.Close()
        End If
    End Sub
    ''' <summary>
    ''' Each call gives the adapter its own new connection, and Fill opens and closes it. The
    ''' adapter is kept in aAdapter so UpdateDT can write the rows back.
    ''' </summary>
    Public Overrides Function GetDT(ByVal aSQL As String) As DataTable
        aAdapter = New OleDbDataAdapter(aSQL, New OleDbConnection(aConnString))
        aDT = New DataTable
        aAdapter.Fill(aDT)
        Return aDT
    End Function
    Public Overrides Function GetDS(ByVal aSQL As String) As DataSet
        aAdapter = New OleDbDataAdapter(aSQL, New OleDbConnection(aConnString))
        aDS = New DataSet
        aAdapter.Fill(aDS)
        Return aDS
    End Function
   
    Public Overrides Function GetDTAll(ByVal aTable As String) As DataTable
        Return GetDT("SELECT * FROM " & aTable)
    End Function
    Public Overrides Function GetDTSort(ByVal aTable As String, ByVal aOrder As String) As DataTable
        Return GetDT("SELECT * FROM " & aTable & " ORDER BY " & aOrder)
    End Function

    ''' <summary>
    ''' Matches the key against -1 to get the table's columns with no rows, as long as no real row
    ''' uses -1. Callers then add new rows to the result.
    ''' </summary>
    Public Overrides Function GetEmptyDT(ByVal aTable As String, ByVal aOIDName As String) As DataTable
        Return GetDT("SELECT * FROM " & aTable & " WHERE " & aOIDName & " = -1")
    End Function

    ''' <summary>
    ''' The command builder generates the INSERT, UPDATE and DELETE commands from the select of the
    ''' last GetDT. That select must therefore cover the table being saved, and a key is needed for
    ''' updates and deletes.
    ''' </summary>
    Public Overrides Sub UpdateDT(ByVal aDT As DataTable)
        aBuilder = New OleDbCommandBuilder(aAdapter)
        aAdapter.Update(aDT)
    End Sub
    ''' <summary>
    ''' An empty list deletes nothing. Otherwise the list goes in as written. For example, table t,
    ''' key id, list "3,5" and extra "x=1" run DELETE FROM t WHERE id IN (3,5)  AND x=1.
    ''' </summary>
    Public Overrides Sub DeleteList(ByVal aTable As String, ByVal aOID As String, ByVal aListStr As String, ByVal aExtra As String)
        If aListStr <> "" Then
            aSQL = "DELETE FROM " & aTable & " WHERE " & aOID & " IN " & "(" & aListStr & ") "
            If aExtra <> "" Then
                aSQL += " AND " & aExtra
            End If
            ExecSQL(aSQL)
        End If
    End Sub
    ''' <summary>
    ''' aExtraStr is appended straight after the IN list with no AND in front, so the caller must
    ''' include its own connecting keyword.
    ''' </summary>
    Public Overrides Sub UpdateList(ByVal aTable As String, ByVal aOID As String, ByVal aListStr As String, ByVal aSetStr As String, ByVal aExtraStr As String)
        If aListStr <> "" Then
            aSQL = "UPDATE " & aTable & " SET " & aSetStr & " WHERE " & aOID & " IN " & "(" & aListStr & ") " & aExtraStr
            ExecSQL(aSQL)
        End If
    End Sub
    ''' <summary>
    ''' The command is disposed and the connection closed even when execution throws. If OpenConn
    ''' itself fails, the exception passes straight to the caller.
    ''' </summary>
    Public Overrides Sub ExecSQL(ByVal strSQL As String)
        OpenConn()
        Try
            aCommand = New OleDbCommand(strSQL, aConn)
            aCommand.ExecuteNonQuery()
        Finally
            aCommand.Dispose()
            CloseConn()
        End Try
    End Sub
    ''' <summary>
    ''' Doubles each apostrophe and quotes every value, then removes the trailing comma. Values
    ''' O'Neil and Ann give " IN ('O''Neil','Ann') ". An empty table returns "".
    ''' </summary>
    Public Overrides Function GetInSQLPart(ByVal aTableName As String, ByVal aFieldName As String)
        Dim aStr As String = ""

        aDT = GetDTAll(aTableName)

        For Each aDR As DataRow In aDT.Rows
            aStr = aStr & "'" & Replace(aDR.Item(aFieldName).ToString, "'", "''") & "',"
        Next

        If aStr.Equals("") = False Then
            aStr = Left(aStr, aStr.Length - 1)
            aStr = " IN (" + aStr + ") "

        End If

        Return aStr
    End Function

    ''' <summary>
    ''' Only builds the SQL text and does not run it. When aDataType is "String" the key goes
    ''' through Quoted; any other type is inserted as given.
    ''' </summary>
    Public Overrides Function GetKeySQL(ByVal aTableName As String, ByVal aKeyField As String, ByVal aKeyValue As String, ByVal aDataType As String) As String
        Dim aKey As String

        aKey = aKeyValue

        Select Case aDataType
            Case "String"
                aKey = Quoted(aKey)
        End Select

        aSQL = "SELECT * FROM " & aTableName & " WHERE " & aKeyField & " = " & aKey

        Return aSQL

    End Function
    ''' <summary>
    ''' With field name, value "a", key id and key value 4, it returns True unless some row other
    ''' than id 4 already has name "a". Passing a key value that matches no row checks the whole
    ''' table.
    ''' </summary>
    Public Overrides Function NotDuplicated(ByVal aTableName As String, ByVal aFieldName As String, ByVal aFieldValue As String, ByVal aIDKeyName As String, ByVal aIDKeyValue As String) As Boolean
        Dim aBoolean As Boolean = False

        Dim aUser As New User

        aSQL = "SELECT " & aFieldName & " FROM " & aTableName & " WHERE " & aFieldName & " = " & Quoted(aFieldValue) & " AND NOT " & aIDKeyName & " = " & aIDKeyValue

        aDT = GetDT(aSQL)

        If aDT.Rows.Count > 0 Then

        Else
            aBoolean = True
        End If

        Return aBoolean
    End Function
    ''' <summary>
    ''' "-1" means a new record: it returns an empty-schema table holding one blank row already
    ''' added. Any other value loads the matching rows.
    ''' </summary>
    Public Function GetDTByOID(ByVal inTableName As String, ByVal inOID As String) As DataTable
        If inOID = "-1" Then
            aDT = GetEmptyDT(inTableName, "oid")
            aRow = aDT.NewRow
            aDT.Rows.Add(aRow)
        Else
            aDT = GetKeyDT(inTableName, "oid", inOID)
        End If

        Return aDT
    End Function

    Public Sub DeleteListByOID(ByVal inTable As String, ByVal inListStr As String)
        If inListStr <> "" Then
            aSQL = "DELETE FROM " & inTable & " WHERE oid IN " & "(" & inListStr & ") "
            ExecSQL(aSQL)
        End If
    End Sub
    Public Function GetKeyDT(ByVal inTable As String, ByVal inOIDName As String, ByVal inKeyValue As String) As DataTable
        Return GetDT("SELECT * FROM " & inTable & " WHERE " & inOIDName & " = " & inKeyValue)
    End Function
    ''' <summary>
    ''' Builds the same query as NotDuplicated and returns the same result.
    ''' </summary>
    Public Function IsNotDuplicated(ByVal inTableName As String, ByVal inFieldName As String, ByVal inFieldValue As String, ByVal inIDKeyName As String, ByVal inIDKeyValue As String) As Boolean
        Dim aBoolean As Boolean = False

        aSQL = "SELECT " & inFieldName & " FROM " & inTableName & " WHERE " & inFieldName & " = " & Quoted(inFieldValue) & " AND NOT " & inIDKeyName & " = " & inIDKeyValue

        aDT = GetDT(aSQL)

        If aDT.Rows.Count > 0 Then

        Else
            aBoolean = True
        End If

        Return aBoolean

    End Function
    ''' <summary>
    ''' For -1 the row comes from NewRow but is not added to aDT, so the caller must add it before
    ''' saving. For an unknown key it returns Nothing.
    ''' </summary>
    Public Function GetRowByOID(ByVal inTableName As String, ByVal inOID As Long) As DataRow
        aRow = Nothing
 
        If inOID = -1 Then      ' new oid
            aDT = GetEmptyDT(inTableName, "oid")
            aRow = aDT.NewRow
            aRow.Item("oid") = -1
        Else
            aDT = GetKeyDT(inTableName, "oid", inOID)
            If aDT.Rows.Count > 0 Then
                aRow = aDT.Rows(0)
            Else
                aRow = Nothing
            End If
        End If
        Return aRow
    End Function
    ''' <summary>
    ''' New contacts, which have oid -1, have no links yet, so nothing is deleted for them.
    ''' </summary>
    Public Sub ClearContactLinks(ByVal inOID As Long)
        If inOID > -1 Then
            DeleteList("fl_contactlink", "contactoid", inOID.ToString, "")
        End If
    End Sub
    ''' <summary>
    ''' For a new contact it takes the highest fl_contact oid, which assumes the contact was
    ''' inserted just before. Each list entry is parsed with Long.Parse, so a non-numeric entry
    ''' throws. An empty list writes nothing.
    ''' </summary>
    Public Sub AddContactLinks(ByVal inOID As Long, ByVal inGroupListStr As String)
        If inOID = -1 Then
            inOID = GetMaxOID("fl_contact")
        End If
        aDT = GetEmptyDT("fl_contactlink", "oid")
        Dim aStrList As List(Of String) = ConvListFromStr(inGroupListStr, ",")
        If aStrList.Count > 0 Then
            For Each aOID As String In aStrList
                aRow = aDT.NewRow
                aRow.BeginEdit()
                aRow.Item("contactoid") = inOID
                aRow.Item("contactgroupoid") = Long.Parse(aOID)
                aDT.Rows.Add(aRow)
            Next
            UpdateDT(aDT)
        End If
    End Sub
    ''' <summary>
    ''' MAX over an empty table yields DBNull, so -1 comes back both for an empty table and for a
    ''' failed lookup.
    ''' </summary>
    Public Function GetMaxOID(ByVal inTableName As String) As Long
        Dim aMaxOID As Long = -1

        aSQL = "SELECT max(oid) FROM " & inTableName
        aDT = GetDT(aSQL)
        If aDT.Rows.Count > 0 Then
            If aDT.Rows(0).Item(0) IsNot DBNull.Value Then
                aMaxOID = FixNull(aDT.Rows(0).Item(0))
            End If
        End If
        Return aMaxOID
    End Function


    ''' <summary>
    ''' Unlike GetKeyDT, this wraps the key in quotes and doubles any apostrophes, so it suits text
    ''' keys.
    ''' </summary>
    Public Function GetKeyStrDT(ByVal inTable As String, ByVal inOIDName As String, ByVal inKeyValue As String) As DataTable
        Return GetDT("SELECT * FROM " & inTable & " WHERE " & inOIDName & " = '" & Replace(inKeyValue, "'", "''") & "'")
    End Function
    Public Function GetKeyListDT(ByVal inTable As String, ByVal inOIDName As String, ByVal inKeyValues As String) As DataTable
        Return GetDT("SELECT * FROM " & inTable & " WHERE " & inOIDName & " IN " & "(" & inKeyValues & ")")
    End Function
    ''' <summary>
    ''' An empty group id selects every contact. Otherwise it joins through fl_contactlink. A
    ''' non-empty inFieldNotBlank also drops rows whose named field equals ''.
    ''' </summary>
    Public Function GetContactsByGroup(ByVal inGroupOID As String, ByVal inFieldNotBlank As String) As DataTable
        If inGroupOID.Equals("") Then
            aSQL = "SELECT * FROM fl_contact"
            If inFieldNotBlank <> "" Then
                aSQL += " WHERE " & inFieldNotBlank & " <> ''"
            End If
        Else
            aSQL = "SELECT fl_contact.* FROM fl_contact, fl_contactlink WHERE " & _
                        "fl_contact.oid = fl_contactlink.contactoid " & _
                        " AND fl_contactlink.contactgroupoid = " & inGroupOID
            If inFieldNotBlank <> "" Then
                aSQL += " AND " & inFieldNotBlank & " <> ''"
            End If
        End If
        Return GetDT(aSQL)
    End Function
    ''' <summary>
    ''' Contacts must be deleted before their links, because the subquery finds the contacts through
    ''' fl_contactlink. Reversing the order would delete no contacts.
    ''' </summary>
    Public Sub ClearContactGroupMembers(ByVal inGroupOID As String)

        aSQL = "DELETE FROM fl_contact WHERE oid IN (SELECT contactoid FROM fl_contactlink WHERE contactgroupoid = " & inGroupOID & ")"
        ExecSQL(aSQL)
        DeleteList("fl_contactlink", "contactgroupoid", inGroupOID, "")
    End Sub
    Public Sub ClearContactTempNote(ByVal inTempNote As String)
        aSQL = "UPDATE fl_contact SET tempnote = '' WHERE tempnote = '" & Replace(inTempNote, "'", "''") & "'"
        ExecSQL(aSQL)
    End Sub
    ''' <summary>
    ''' Returns Nothing for an empty table; otherwise the first row in the order the query returns.
    ''' </summary>
    Public Function GetFirstRow(ByVal inTableName As String) As DataRow
        aRow = Nothing
   
        aDT = GetDTALL(inTableName)
        If aDT.Rows.Count > 0 Then
            aRow = aDT.Rows(0)
        End If

        Return aRow

    End Function

    ''' <summary>
    ''' Finds the part of the connection string that starts exactly with "Data Source=". It moves
    ''' that file to the same name plus a timestamp and ".bak", then copies "&lt;name&gt;empty.mdb"
    ''' into its place. Errors are returned as a message, not thrown.
    ''' </summary>
    Public Overrides Function BackUpFile() As String
        Dim aFileName As String = ""
        Dim aEmptyFileName As String = ""
        Dim aBakFileName As String = ""
        Dim aTime As String = ""
        Dim aMsg As String = ""
        Try
            Dim aConstr As String() = Split(aConnString, ";")
            For Each astr As String In aConstr
                astr = Trim(astr)
                If astr.StartsWith("Data Source=") Then
                    astr = astr.Replace("Data Source=", "")
                    aFileName = Trim(astr)
                    Exit For
                End If
            Next
            If aFileName <> "" Then
                ' For data\x.mdb the template is data\xempty.mdb. Every ".mdb" in the path is
                ' removed before the suffix is added.
                aEmptyFileName = aFileName.Replace(".mdb", "") + "empty.mdb"
                aTime = Day(Now) & Month(Now) & Year(Now) & Hour(Now) & Minute(Now) & Second(Now)
                aBakFileName = aFileName + aTime + ".bak"
                UtilCommon.MoveFile(aFileName, aBakFileName)
                UtilCommon.DeleteFile(aFileName)
                UtilCommon.CopyFile(aEmptyFileName, aFileName)
                aMsg = "Database access file backup."
            Else
                aMsg = "Database access file name not found."
            End If
        Catch ex As Exception
            aMsg = ex.Message.ToString + " aBakFileName=" + aBakFileName + " : aEmptyFileName=" + aEmptyFileName + " : aFileName=" + aFileName
        End Try

        Return aMsg
    End Function

    ''' <summary>
    ''' Performs no work and always returns the completion message.
    ''' </summary>
    Public Overrides Function CompactDB() As String

        Return "Compact database completed"
    End Function
End Class
