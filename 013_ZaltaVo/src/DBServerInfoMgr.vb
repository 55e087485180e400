Imports System.Data
Imports System.Data.OleDb

''' <summary>
''' Keeps a single row of database server settings in fl_dbserver. It can seed a default row and add
''' missing columns, and ConfigDB reads its result to choose and connect the data store.
''' </summary>
Public Class DBServerInfoMgr
    Inherits AccessDB
    Dim aSQL As String
    Dim aDT As DataTable
    Dim aRow As DataRow
    Private aTableName As String = "fl_dbserver"
    ''' <summary>
    ''' Exceptions from SetConnStr are swallowed, so a failure only appears later, on the first
    ''' query.
    ''' </summary>
    Public Sub New()
        Try
            SetConnStr(ConfigDBConnStr)
        Catch ex As Exception

        End Try
    End Sub
  
    ''' <summary>
    ''' Reads only the first row. For an empty table it returns a default DBServer whose DBType is
    ''' 0, which makes ConfigDB choose SQLDB. Every column read here must exist, which
    ''' CheckTableIntegrity ensures.
    ''' </summary>
    Public Function GetServerInfo() As DBServer
        Dim aServerInfo As New DBServer

        aDT = GetDTAll(aTableName)


        If aDT.Rows.Count > 0 Then
            aRow = aDT.Rows(0)
            aServerInfo.Server = FixNull(aRow("server"))
            aServerInfo.UserID = FixNull(aRow("userid"))
            aServerInfo.Password = FixNull(aRow("pwd"))
            aServerInfo.DBType = FixNullIntDefault(aRow("dbtype"))
            aServerInfo.AuthType = FixNullInteger(aRow("authtype"))
            aServerInfo.BackupDays = FixNullInteger(aRow("backup_days"))
            aServerInfo.LastBackupDate = FixNullDate(aRow("last_backup_dte"))
        End If

        Return aServerInfo
    End Function

    ''' <summary>
    ''' Fills the aRow field, so callers must set aRow to an existing or new row before calling.
    ''' </summary>
    Public Sub PopulateRow(ByVal inServerInfo As DBServer)
        aRow("server") = inServerInfo.Server
        aRow("userid") = inServerInfo.UserID
        aRow("pwd") = inServerInfo.Password
        aRow("dbtype") = inServerInfo.DBType
        aRow("authtype") = inServerInfo.AuthType
        aRow("backup_days") = inServerInfo.BackupDays
        aRow("last_backup_dte") = inServerInfo.LastBackupDate
    End Sub
    ''' <summary>
    ''' Edits the first row in place, or inserts one if there is none. UpdateDT saves through the
    ''' adapter from the GetDTAll call in this method.
    ''' </summary>
    Public Sub UpdateServerInfo(ByVal inServerInfo As DBServer)
        aDT = GetDTAll(aTableName)
        If aDT.Rows.Count > 0 Then
            aRow = aDT.Rows(0)
            aRow.BeginEdit()
            PopulateRow(inServerInfo)
            aRow.EndEdit()
            UpdateDT(aDT)
        Else
            aRow = aDT.NewRow
            PopulateRow(inServerInfo)
            aDT.Rows.Add(aRow)
            UpdateDT(aDT)
        End If
    End Sub
    ''' <summary>
    ''' Runs only on an empty table. It saves a type 1 server whose path is data\fluidlog.mdb under
    ''' the application base directory. The other fields keep their defaults, including an empty
    ''' password, so ConstructConnectionStr adds no password part.
    ''' </summary>
    Public Sub AddDefaultLogDB()
        aDT = GetDTAll(aTableName)
        If aDT.Rows.Count = 0 Then
            Dim aDBServer As New DBServer
            aDBServer.Server = AppDomain.CurrentDomain.BaseDirectory + "data\fluidlog.mdb"
            aDBServer.DBType = 1

            aRow = aDT.NewRow
            PopulateRow(aDBServer)
            aDT.Rows.Add(aRow)
            UpdateDT(aDT)
        End If
    End Sub
    ''' <summary>
    ''' The full SELECT only supplies the current column list. Each missing column is added with its
    ''' own ALTER TABLE, so the row layout matches what GetServerInfo and PopulateRow index by name.
    ''' </summary>
    Public Sub CheckTableIntegrity()
        Dim aSQL As String = ""
        aDT = GetDTAll(aTableName)
        If Not aDT.Columns.Contains("server") Then
            aSQL = "ALTER TABLE " & aTableName & " ADD COLUMN server MEMO"
            ExecSQL(aSQL)
        End If
        If Not aDT.Columns.Contains("userid") Then
            aSQL = "ALTER TABLE " & aTableName & " ADD COLUMN userid TEXT(50)"
            ExecSQL(aSQL)
        End If
        If Not aDT.Columns.Contains("pwd") Then
            aSQL = "ALTER TABLE " & aTableName & " ADD COLUMN pwd TEXT(50)"
            ExecSQL(aSQL)
        End If
        If Not aDT.Columns.Contains("dbtype") Then
            aSQL = "ALTER TABLE " & aTableName & " ADD COLUMN dbtype NUMBER"
            ExecSQL(aSQL)
        End If
        If Not aDT.Columns.Contains("authtype") Then
            aSQL = "ALTER TABLE " & aTableName & " ADD COLUMN authtype NUMBER"
            ExecSQL(aSQL)
        End If
        If Not aDT.Columns.Contains("backup_days") Then
            aSQL = "ALTER TABLE " & aTableName & " ADD COLUMN backup_days NUMBER"
            ExecSQL(aSQL)
        End If
        If Not aDT.Columns.Contains("last_backup_dte") Then
            aSQL = "ALTER TABLE " & aTableName & " ADD COLUMN last_backup_dte DATE"
            ExecSQL(aSQL)
        End If

    End Sub

End Class
