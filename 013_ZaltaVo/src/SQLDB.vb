Imports System.Data
Imports System.Data.SqlClient
''' <summary>
''' Runs the AbstractDB operations against SQL Server through SqlClient, building each statement as
''' text from its arguments.
''' </summary>
Public Class SQLDB

    Inherits AbstractDB

    Private aConn As SqlConnection
    Private aSQL As String
    ''' <summary>
    ''' Set by the most recent GetDT, GetDS or NotDuplicated call; UpdateDT writes through whichever
    ''' adapter this holds at that moment.
    ''' </summary>
    Private aAdapter As SqlDataAdapter
    Private aBuilder As SqlCommandBuilder
    Private aCommand As SqlCommand
    Private aDT As DataTable
    Private aDS As DataSet
    Private aDR As DataRow
    Private aDBStatus As String
    Private aConnStr As String = ""

    Public Overrides Sub SetConnStr(ByVal aConnectionStr As String)
        aConnStr = aConnectionStr
    End Sub

    Public Overrides ReadOnly Property isConnSet() As Boolean
        Get
            Return UtilCommon.CheckBlank(aConnStr)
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
    ''' Opens and at once closes a connection; any exception is turned into False, with its message
    ''' kept in DBStatus.
    ''' </summary>
    Public Overrides Function TestConnection() As Boolean
        Try
            OpenConn()
            CloseConn()
            Return True
        Catch E As Exception
            DBStatus = E.Message.ToString
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Each call replaces aConn, so pair every OpenConn with CloseConn before opening again;
    ''' calling CloseConn before any OpenConn would read State from Nothing.
    ''' </summary>
    Public Overrides Sub OpenConn()
        aConn = New SqlConnection(aConnStr)
        aConn.Open()
    End Sub

    Public Overrides Sub CloseConn()
        If aConn.State = ConnectionState.Open Then
            aConn.Close()
        End If
    End Sub

    ''' <summary>
    ''' The adapter gets an unopened connection, which Fill opens and closes by itself; keeping the
    ''' adapter in aAdapter lets UpdateDT later save changes made to this table.
    ''' </summary>
    Public Overrides Function GetDT(ByVal aSQL As String) As DataTable
        aAdapter = New SqlDataAdapter(aSQL, New SqlConnection(aConnStr))
        aDT = New DataTable()
        aAdapter.Fill(aDT)
        Return aDT
    End Function

    Public Overrides Function GetDS(ByVal aSQL As String) As DataSet
        aAdapter = New SqlDataAdapter(aSQL, New SqlConnection(aConnStr))
        aDS = New DataSet()
        aAdapter.Fill(aDS)
        Return aDS
    End Function

    Public Overrides Function GetDTAll(ByVal aTable As String) As DataTable
        Return GetDT("SELECT * FROM " & aTable)
    End Function

    Public Overrides Function GetDTSort(ByVal aTable As String, ByVal aOrder As String) As System.Data.DataTable
        Return GetDT("SELECT * FROM " & aTable & " ORDER BY " & aOrder)
    End Function

    Public Overrides Function GetEmptyDT(ByVal aTable As String, ByVal aOIDName As String) As System.Data.DataTable
        ' No row normally has key -1, so this yields the table's columns with no rows, ready for
        ' new rows that UpdateDT then inserts.
        Return GetDT("SELECT * FROM " & aTable & " WHERE " & aOIDName & " = -1")
    End Function

    ''' <summary>
    ''' SqlCommandBuilder derives INSERT, UPDATE and DELETE commands from the last query's SELECT,
    ''' so that query must read one table with a primary key, and aDT should be the table it
    ''' returned.
    ''' </summary>
    Public Overrides Sub UpdateDT(ByVal aDT As DataTable)
        aBuilder = New SqlCommandBuilder(aAdapter)
        aAdapter.Update(aDT)
    End Sub

    Public Overrides Sub DeleteList(ByVal aTable As String, ByVal aOID As String, ByVal aListStr As String, ByVal aExtra As String)
        ' An empty list skips the statement entirely.
        If (aListStr <> "") Then
            aSQL = "DELETE FROM " & aTable & " " & _
            "WHERE " & aOID & " IN (" & aListStr & ") "
            If (aExtra <> "") Then
                aSQL = aSQL & " AND " & aExtra
            End If
            ExecSQL(aSQL)
        End If
    End Sub

    Public Overrides Sub UpdateList(ByVal aTable As String, ByVal aOID As String, ByVal aListStr As String, ByVal aSetStr As String, ByVal aExtraStr As String)
        If (aListStr <> "") Then
            ' Unlike DeleteList, aExtraStr is appended without AND, so callers pass text such as
            ' "AND region = 1" themselves.
            aSQL = "UPDATE " & aTable & " " & _
                "SET " & aSetStr & " WHERE " & aOID & " IN (" & aListStr & ") " & aExtraStr
            ExecSQL(aSQL)
        End If
    End Sub

    ''' <summary>
    ''' The Finally closes the connection even when the statement throws, and the exception still
    ''' reaches the caller.
    ''' </summary>
    Public Overrides Sub ExecSQL(ByVal strSQL As String)
        OpenConn()
        Try
            aCommand = New SqlCommand(strSQL, aConn)
            aCommand.ExecuteNonQuery()
        Finally
            CloseConn()
        End Try
    End Sub

    ''' <summary>
    ''' For the values O'Neil and Li this returns " IN ('O''Neil','Li') "; an empty table returns ""
    ''' rather than an empty IN ().
    ''' </summary>
    Public Overrides Function GetInSQLPart(ByVal aTableName As String, ByVal aFieldName As String) As Object
        Dim aDR As DataRow
        Dim aStr As String = ""

        aDT = GetDTAll(aTableName)
        For Each aDR In aDT.Rows
            aStr = aStr & "'" & aDR(aFieldName).ToString().Replace("'", "''") & "',"
        Next
        If Not aStr.Equals("") Then
            aStr = Left(aStr, aStr.Length - 1)
            aStr = " IN (" & aStr & ") "
        End If
        Return aStr
    End Function

    ''' <summary>
    ''' Only the exact type name "String" gets quoted; any other type goes in bare, so users, oid,
    ''' 7, Integer gives SELECT * FROM users WHERE oid = 7.
    ''' </summary>
    Public Overrides Function GetKeySQL(ByVal aTableName As String, ByVal aKeyField As String, ByVal aKeyValue As String, ByVal aDataType As String) As String
        Dim aStr As String = aKeyValue
        Select Case aDataType
            Case "String"
                aStr = UtilCommon.Quoted(aStr)
        End Select

        aSQL = "SELECT * FROM " & aTableName & " WHERE " & aKeyField & " = " & aStr
        Return aSQL
    End Function

    'function to check for unique fldname, e.g. username
    Public Overrides Function NotDuplicated(ByVal aTableName As String, ByVal aFieldName As String, ByVal aFieldValue As String, _
        ByVal aIDKeyName As String, ByVal aIDKeyValue As String) As Boolean

        Dim aUser As User = New User()
        Dim aBoolean As Boolean = False

        ' The NOT condition leaves out the record being edited: renaming record 4 to bob returns
        ' False only if another record, say 9, already holds bob.
        aSQL = "SELECT " & aFieldName & " FROM " & aTableName & " WHERE " & _
            aFieldName & " = @FieldValue AND NOT " & aIDKeyName & " = @IDKeyValue"
        aCommand = New SqlCommand(aSQL, New SqlConnection(aConnStr))
        aCommand.Parameters.AddWithValue("@FieldValue", aFieldValue)
        aCommand.Parameters.AddWithValue("@IDKeyValue", aIDKeyValue)
        aAdapter = New SqlDataAdapter(aCommand)
        aDT = New DataTable()
        aAdapter.Fill(aDT)

        If aDT.Rows.Count > 0 Then
            aBoolean = False
        Else
            aBoolean = True
        End If

        Return aBoolean

    End Function

    ''' <summary>
    ''' This back end has no compact or backup step; both this method and BackUpFile return an empty
    ''' string.
    ''' </summary>
    Public Overrides Function CompactDB() As String
        Return ""
    End Function

    Public Overrides Function BackUpFile() As String
        Return ""
    End Function

End Class
