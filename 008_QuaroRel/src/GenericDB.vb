Imports System.Data.Common

Public Class GenericDB
    ''' <summary>
    ''' Shared by every call: OpenConn, GetDT and ExecSQL each replace it with a new connection, so
    ''' only one connection is tracked at a time.
    ''' </summary>
    Private aConn As DbConnection
    Private aSQL As String
    ''' <summary>
    ''' Holds the adapter from the most recent GetDT, and UpdateDT writes through it. GetCount,
    ''' IsNotDuplicated, GetMaxOID and the other helpers all call GetDT, so running any of them in
    ''' between changes which select an update is built from.
    ''' </summary>
    Private aAdapter As DbDataAdapter
    Private aBuilder As DbCommandBuilder
    Private aCommand As DbCommand
    Private aDT As DataTable
    Private aRow As DataRow
    ''' <summary>
    ''' Set together with aDBProvider and the factory by SetConnStr, which must run before OpenConn
    ''' or any query, because the factory is Nothing until then.
    ''' </summary>
    Protected aConnStr As String = ""
    Protected aDBProvider As String
    Private aDBProviderFactory As DbProviderFactory

    Public Sub SetConnStr(ByVal inConnectionStr As String, ByVal inProvider As String)
        aConnStr = inConnectionStr
        aDBProvider = inProvider
        ' The OleDb name is served by JetOleDb.OleDbFactory.Instance instead of the
        ' DbProviderFactories lookup; any other name goes to GetFactory, which throws if that
        ' provider is not registered.
        aDBProviderFactory = If(inProvider = "System.Data.OleDb", JetOleDb.OleDbFactory.Instance, DbProviderFactories.GetFactory(inProvider))
    End Sub

    Public ReadOnly Property isConnSet As Boolean
        Get
            Return UtilCommon.CheckBlank(aConnStr)
        End Get
    End Property

    Public Sub OpenConn()

        ' Each call builds a fresh connection from the factory and drops the reference to any
        ' earlier one held in aConn.
        aConn = aDBProviderFactory.CreateConnection()
        aConn.ConnectionString = aConnStr
        aConn.Open()

    End Sub

    Public Sub CloseConn()
        ' Closes only an open connection. After GetDT the connection is normally already closed,
        ' because Fill reopens and recloses it itself.
        If aConn.State() = ConnectionState.Open Then
            aConn.Close()
        End If
    End Sub

    Public ReadOnly Property DBProvider
        Get
            Return aDBProvider
        End Get
    End Property

#Region "Select Section"
    ''' <summary>
    ''' The connection is left unopened because DbDataAdapter.Fill opens a closed connection for the
    ''' fill and closes it again, so the CloseConn below only acts if it is still open.
    ''' </summary>
    Public Function GetDT(ByVal inSQL As String) As DataTable

        aConn = aDBProviderFactory.CreateConnection()
        aConn.ConnectionString = aConnStr

        aCommand = aDBProviderFactory.CreateCommand()
        aCommand.CommandText = inSQL
        aCommand.CommandType = CommandType.Text
        aCommand.Connection = aConn

        aAdapter = aDBProviderFactory.CreateDataAdapter()
        ' Keeping the command and adapter in fields is what lets UpdateDT derive INSERT, UPDATE
        ' and DELETE statements from this select later.
        aAdapter.SelectCommand = aCommand

        aDT = New DataTable
        aAdapter.Fill(aDT)

        CloseConn()

        Return aDT

    End Function

    Public Function GetDT(ByVal inTable As String, ByVal inCondition As String, ByVal inOrder As String) As DataTable
        ' Assembles the SQL from raw text: (users, "age > 30", "name") gives SELECT * FROM users
        ' WHERE age > 30 ORDER BY name, and an empty condition or order leaves out its clause.
        aSQL = "SELECT * FROM " + inTable

        If Not (inCondition = "") Then
            aSQL = aSQL + " WHERE " + inCondition
        End If

        If Not (inOrder = "") Then
            aSQL = aSQL + " ORDER BY " + inOrder
        End If

        Return GetDT(aSQL)

    End Function

    Public Function GetDTAll(ByVal inTable As String) As DataTable

        Return GetDT(inTable, "", "")

    End Function

    Public Function GetDTSort(ByVal inTable As String, ByVal inOrder As String) As DataTable

        Return GetDT(inTable, "", inOrder)

    End Function

    Public Function GetEmptyDT(ByVal inTable As String, ByVal inOIDName As String) As DataTable

        ' Matching the key against -1 returns the table's columns with no rows, following the rule
        ' that -1 marks a record not yet stored, as in GetRowByOID and GetDTByOID.
        Return GetDT(inTable, inOIDName + " = -1", "")

    End Function

    Public Function GetKeyDT(ByVal inTable As String, ByVal inOIDName As String, ByVal inKeyValue As String) As DataTable

        ' The key value goes in unquoted, so this suits numeric keys; GetKeyStrDT handles text
        ' keys.
        Return GetDT(inTable, inOIDName + " = " + inKeyValue, "")

    End Function

    Public Function GetKeyListDT(ByVal inTable As String, ByVal inOIDName As String, ByVal inKeyValues As String, Optional ByVal inSort As String = "", Optional ByVal inAddCond As String = "") As DataTable
        Dim aCond As String

        ' inKeyValues is a ready comma-separated list: "3,7" with the extra condition "active = 1"
        ' gives oid IN (3,7) AND active = 1.
        aCond = inOIDName + " IN (" + inKeyValues + ")"
        If Not inAddCond = "" Then
            aCond += " AND " + inAddCond
        End If
        Return GetDT(inTable, aCond, inSort)

    End Function

    Public Function GetKeyStrDT(ByVal inTable As String, ByVal inOIDName As String, ByVal inKeyValue As String) As DataTable

        ' Doubling apostrophes keeps a text key inside its quotes, so O'Neil becomes 'O''Neil'.
        Return GetDT(inTable, inOIDName + " = '" + Replace(inKeyValue, "'", "''") + "'", "")

    End Function

    Public Function GetCount(ByVal inTable As String) As Long
        aSQL = "SELECT count(*) FROM " + inTable
        aDT = GetDT(aSQL)
        ' The count is the first column of the first row, converted with CLng.
        Return CLng(aDT.Rows(0)(0))
    End Function
#End Region

    Public Sub UpdateDT(ByVal inDT As DataTable)
        ' The command builder creates INSERT, UPDATE and DELETE commands from the adapter's
        ' select, which must return the table's key column. Each row is then written according to
        ' its RowState.
        aBuilder = aDBProviderFactory.CreateCommandBuilder
        aBuilder.DataAdapter = aAdapter
        aAdapter.Update(inDT)
    End Sub

#Region "Delete List"
    Public Sub DeleteList(ByVal inTable As String, ByVal inOID As String, ByVal inListStr As String, ByVal inExtra As String)
        If Not inListStr = "" Then
            ' An empty list skips the statement entirely, so no DELETE runs; inExtra is joined
            ' with AND.
            aSQL = "DELETE FROM " & inTable & " WHERE " + inOID + " IN (" + inListStr + ") "
            If Not inExtra = "" Then
                aSQL += " AND " + inExtra
            End If
            ExecSQL(aSQL)
        End If
    End Sub
#End Region

#Region "Update List"
    Public Sub UpdateList(ByVal inTable As String, ByVal inOID As String, ByVal inListStr As String, ByVal inSetStr As String, ByVal inExtraStr As String)
        If Not inListStr = "" Then
            ' Unlike DeleteList, inExtraStr is appended as is, so the caller supplies its own AND
            ' or other connective.
            aSQL = "UPDATE " & inTable & " SET " + inSetStr + " WHERE " + inOID + " IN (" + inListStr + ") " + inExtraStr
            ExecSQL(aSQL)
        End If
    End Sub
#End Region

#Region "General Section"
    Public Sub ExecSQL(ByVal inSQL As String)

        ' Opens its own connection. The Finally closes it even when the statement throws, and the
        ' exception still reaches the caller.
        OpenConn()
        Try
            aCommand = aDBProviderFactory.CreateCommand()
            aCommand.CommandText = inSQL
            aCommand.CommandType = CommandType.Text
            aCommand.Connection = aConn
            aCommand.ExecuteNonQuery()
        Finally
            CloseConn()
        End Try
    End Sub

    Public Function GetInSQLPart(ByVal inTableName As String, ByVal inFieldName As String)
        Dim aStr As String = ""
        Dim aRow As DataRow
        aDT = GetDTAll(inTableName)

        ' Appending & "" turns a null cell into an empty string before apostrophes are doubled.
        For Each aRow In aDT.Rows

            aStr = aStr & "'" & Replace(aRow(inFieldName) & "", "'", "''") & "',"

        Next

        If aStr.Equals("") = False Then
            ' Drops the trailing comma, so rows A and O'K give IN ('A','O''K'). An empty table
            ' returns an empty string with no IN.
            aStr = Left(aStr, aStr.Length - 1)
            aStr = " IN (" & aStr & ") "
        End If

        Return aStr
    End Function

    Public Function GetKeySQL(ByVal inTableName As String, ByVal inKeyField As String, ByVal inKeyValue As String, ByVal inDataType As String) As String

        Dim aValue As String = inKeyValue
        Dim aType As String = inDataType

        ' Only the "String" type is wrapped by UtilCommon.Quoted; any other type name leaves the
        ' value as raw SQL text.
        Select Case aType
            Case "String"
                aValue = UtilCommon.Quoted(aValue)
        End Select

        ' Only builds and returns the statement; nothing is executed.
        aSQL = "SELECT * FROM " + inTableName + " WHERE " + inKeyField + " = " + aValue

        Return aSQL

    End Function

    Public Function IsNotDuplicated(ByVal inTableName As String, ByVal inFieldName As String, ByVal inFieldValue As String, _
                                    ByVal inIDKeyName As String, ByVal inIDKeyValue As String) As Boolean
        Dim aBool As Boolean = False

        ' Looks for other rows with the same field value, excluding the record itself by key.
        ' Passing -1 as the key for a new record compares against every row. True means no such
        ' row was found.
        aSQL = "SELECT " + inFieldName + " FROM " + inTableName + " WHERE " + inFieldName + " = " + UtilCommon.Quoted(inFieldValue) + " AND NOT " + inIDKeyName + " = " + inIDKeyValue
        aDT = GetDT(aSQL)

        If aDT.Rows.Count > 0 Then
            'duplicated found
        Else
            aBool = True
        End If

        Return aBool
    End Function

    Public Function GetMaxOID(ByVal inTableName As String) As Long

        Dim aOID As Long = -1

        ' The column name oid is fixed here, as in the other OID helpers below.
        aSQL = "SELECT max(oid) FROM " + inTableName
        aDT = GetDT(aSQL)

        ' max over an empty table returns one row holding null, so the DBNull check keeps the
        ' result at -1.
        If aDT.Rows.Count > 0 Then
            If Not aDT.Rows(0)(0) Is DBNull.Value Then
                aOID = UtilCommon.FixNull(aDT.Rows(0)(0))
            End If
        End If
        Return aOID

    End Function

    Public Function GetRowByOID(ByVal inTableName As String, ByVal inOID As Long) As DataRow
        aRow = Nothing
        ' For -1, the row is created from the empty schema but not added to the table; a key with
        ' no match returns Nothing.
        If inOID = -1 Then
            aDT = GetEmptyDT(inTableName, "oid")
            aRow = aDT.NewRow
            aRow("oid") = -1
        Else
            ' inOID is a Long and is converted to text for the unquoted key condition.
            aDT = GetKeyDT(inTableName, "oid", inOID)
            If aDT.Rows.Count > 0 Then
                aRow = aDT.Rows(0)
            Else
                aRow = Nothing
            End If
        End If
        Return aRow
    End Function

    Public Function GetFirstRow(ByVal inTableName As String) As DataRow

        aRow = Nothing
        ' No ORDER BY is given, so which row comes first depends on the database.
        aDT = GetDTAll(inTableName)

        If aDT.Rows.Count > 0 Then
            aRow = aDT.Rows(0)
        End If

        Return aRow

    End Function

    Public Function GetDTByOID(ByVal inTableName As String, ByVal inOID As String) As DataTable

        ' Here the new row is added to the returned table, but its oid is left unset, unlike in
        ' GetRowByOID. Because this GetDT also set aAdapter, a later UpdateDT inserts the row.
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
        If Not inListStr = "" Then
            aSQL = "DELETE FROM " & inTable & " WHERE oid IN (" + inListStr + ") "
            ExecSQL(aSQL)
        End If
    End Sub

    Public Sub ClearTable(ByVal intable As String)
        ' Removes every row of the table, with no condition.
        aSQL = "DELETE FROM " & intable
        ExecSQL(aSQL)
    End Sub
#End Region

#Region "Db Config Section"
    Public Function GetMissingCols(ByVal inTable As String, ByVal inKey As String, ByVal inFieldList As List(Of Search))
        Dim aResult As New List(Of Search)

        ' The empty select supplies the column names. IndexOf returns -1 for a column the table
        ' lacks, which marks that Search entry as missing.
        aDT = GetEmptyDT(inTable, inKey)

        For Each aSearch As Search In inFieldList

            If aDT.Columns.IndexOf(aSearch.Name) < 0 Then
                aResult.Add(aSearch)
            End If

        Next

        Return aResult

    End Function

    Public Function ChkNewCols(ByVal inTable As String, ByVal inOID As String, ByVal inNewCols As String()) As String
        Dim aValue As String
        Dim aResult As String
        Dim aDT As DataTable
        Dim aList As New List(Of String)
        Dim aParts() As String

        aDT = GetEmptyDT(inTable, inOID)
        For Each aColumn As String In inNewCols
            ' Each entry has the form name~definition, and only the part before ~ is compared with
            ' the existing columns.
            aParts = Split(aColumn, "~")
            If aDT.Columns.IndexOf(aParts(0)) < 0 Then
                aList.Add(aColumn)
            End If
        Next

        'start to create columns
        aResult = ""
        ' The ALTER TABLE keyword differs by provider and stays empty for any other provider.
        Select Case aDBProvider
            Case "System.Data.OleDb"
                aResult = "ADD COLUMN"
            Case "System.Data.SqlClient"
                aResult = "ADD"
        End Select
        aValue = ""
        For Each aColumn As String In aList
            aParts = Split(aColumn, "~")

            ' Runs one ALTER TABLE per missing column. For example, table items with price~DOUBLE
            ' under OleDb runs ALTER TABLE items ADD COLUMN price DOUBLE.
            ExecSQL("ALTER TABLE " & inTable & " " & aResult & " " & aParts(0) & " " & aParts(1))
            aValue += " " + aColumn + " ,"

        Next
        If Not aValue = "" Then
            ' Returns an empty string when no column was added.
            aValue = inTable & " - cols added - " & UtilCommon.RemoveLastChr(aValue)
        End If
        Return aValue
    End Function


    Public Function ChkNewTable(ByVal inTable As String, ByVal inOID As String, ByVal inOIDDef As String) As String

        Dim aDT As DataTable
        Dim aResult As String = ""

        Try
            ' Probing with an empty select is the existence test. A failure whose message contains
            ' "cannot find" is taken as a missing table, so any other wording of that error is
            ' rethrown instead of creating the table.
            aDT = GetEmptyDT(inTable, inOID)
        Catch ex As Exception
            If ex.Message.Contains("cannot find") Then
                ' inOIDDef is the whole column definition list of the new table.
                ExecSQL("CREATE TABLE " & inTable & "(" & inOIDDef & ") ")
                aResult = inTable & " - table created"
            Else
                ' Throw with no argument keeps the original stack trace.
                Throw
            End If

        End Try

        Return aResult
    End Function

    Public Function CompactDB() As String
        Dim aResult As String = ""
        Dim aBakFilePath As String
        Dim aNewFilePath As String
        Dim aConnStrPart() As String
        Dim aFilePath As String
        Dim aJetEngine As JRO.JetEngine
        Dim aConnStrNew As String

        ' Compacting is only done for the OleDb provider; any other provider returns an empty
        ' string.
        If aDBProvider = "System.Data.OleDb" Then
            aJetEngine = New JRO.JetEngineClass
            aFilePath = ""
            aConnStrPart = Split(aConnStr, ";")
            ' Takes the file path from the Data Source= part of the connection string, trimming
            ' spaces around each part.
            For Each aPart As String In aConnStrPart
                aPart = Trim(aPart)
                If aPart.StartsWith("Data Source=") Then
                    aPart = aPart.Replace("Data Source=", "")
                    aFilePath = Trim(aPart)
                    Exit For
                End If
            Next

            If Not aFilePath = "" Then
                aNewFilePath = aFilePath + ".cpt"
                ' The target file is removed first because CompactDatabase fails if its
                ' destination already exists.
                UtilProc.DeleteFile(aNewFilePath)

                ' Replace swaps the path inside the whole connection string, so a.mdb becomes
                ' a.mdb.cpt while the other settings stay the same.
                aConnStrNew = Replace(aConnStr, aFilePath, aNewFilePath)
                aJetEngine.CompactDatabase(aConnStr, aConnStrNew)

                aBakFilePath = aFilePath + ".bak"
                UtilProc.DeleteFile(aBakFilePath)
                ' The original is moved to .bak before the compacted copy takes its name, and the
                ' backup is deleted once the swap is done.
                UtilProc.MoveFile(aFilePath, aBakFilePath)
                UtilProc.MoveFile(aNewFilePath, aFilePath)
                UtilProc.DeleteFile(aBakFilePath)

                aResult = "Compact database completed"
            Else
                aResult = "Database file name not found"
            End If
        End If
        Return aResult
    End Function
#End Region

End Class
