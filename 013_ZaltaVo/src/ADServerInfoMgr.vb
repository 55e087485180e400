Imports System.Data
Imports System.Data.OleDb

''' <summary>
''' Keeps a single row of directory-server settings in the fl_adserver table. It reads and writes
''' that row through the inherited AccessDB helpers.
''' </summary>
Public Class ADServerInfoMgr
    Inherits AccessDB
    Dim aSQL As String
    Dim aDT As DataTable
    Dim aRow As DataRow
    Private aTableName As String = "fl_adserver"
    ''' <summary>
    ''' Any exception from SetConnStr is swallowed, so the instance keeps whatever connection string
    ''' the AccessDB constructor already set.
    ''' </summary>
    Public Sub New()
        Try
            SetConnStr(ConfigDBConnStr)
        Catch ex As Exception

        End Try
    End Sub
   
    ''' <summary>
    ''' Only the first row is read. If the table is empty, a default ServerInfo is returned.
    ''' </summary>
    Public Function GetServerInfo() As ServerInfo
        Dim aServerInfo As New ServerInfo
        aDT = GetDTAll(aTableName)


        If aDT.Rows.Count > 0 Then
            aRow = aDT.Rows(0)
            aServerInfo.Domain = FixNull(aRow("serverdomain"))
            aServerInfo.UserID = FixNull(aRow("userid"))
            aServerInfo.Password = FixNull(aRow("pwd"))
        End If

        Return aServerInfo
    End Function

    ''' <summary>
    ''' Writes into the aRow field, so aRow must already point at a row; both branches of
    ''' UpdateServerInfo set it first.
    ''' </summary>
    Public Sub PopulateRow(ByVal inServerInfo As ServerInfo)
        aRow("serverdomain") = inServerInfo.Domain
        aRow("userid") = inServerInfo.UserID
        aRow("pwd") = inServerInfo.Password
    End Sub


    ''' <summary>
    ''' Updates the first row in place, or inserts one if the table is empty. UpdateDT saves through
    ''' the adapter left by the GetDTAll call just above.
    ''' </summary>
    Public Sub UpdateServerInfo(ByVal inServerInfo As ServerInfo)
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
   
End Class
