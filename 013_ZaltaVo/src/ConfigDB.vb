''' <summary>
''' Loads the database server settings from the configuration table when it is constructed. It uses
''' AccessDB when DBType is 1 and SQLDB otherwise, then builds and applies the connection string.
''' IsDueForBackUp reloads the settings and returns True only for type 1 with positive BackupDays
''' once LastBackupDate plus BackupDays has passed. For example, a last backup ten days ago with
''' BackupDays 7 is due.
''' </summary>
Public Class ConfigDB
    Public aDB As AbstractDB
    Private aMgr As DBServerInfoMgr = New DBServerInfoMgr
    Public aDBServer As DBServer = aMgr.GetServerInfo()

    Public Sub New()
        If aDBServer.DBType = 1 Then
            aDB = New AccessDB
        Else
            aDB = New SQLDB
        End If
        aDBServer.ConstructConnectionStr()
        aDB.SetConnStr(aDBServer.DatastoreConnString)
    End Sub
    Public Sub CompactDB()
        If DBType = 1 Then
            aDB.CompactDB()
        End If
    End Sub
    Public Property DBType() As Integer
        Get
            Return aDBServer.DBType
        End Get
        Set(ByVal value As Integer)
        End Set
    End Property
    Public Function IsDueForBackUp() As Boolean
        aDBServer = aMgr.GetServerInfo
        If aDBServer.DBType <> 1 Then
            Return False
        End If
        Dim aDate As Date = aDBServer.LastBackupDate
        Dim aDate2 As Date = aDate.AddDays(aDBServer.BackupDays)
        If aDate2 < Date.Now And aDBServer.BackupDays > 0 Then
            Return True
        Else
            Return False
        End If
    End Function
    Public Function BackUpFile() As String
        Return aDB.BackUpFile()
    End Function
End Class
