' Maps mail server profiles between the fl_mailserver table and ServerInfo objects. Reads fill a
' fresh ServerInfo from the class-level aRow through PopulateServerInfo. Writes point aRow at a
' row, copy a ServerInfo into it through PopulateRow, and save it with UpdateDT. Both helpers rely
' on the shared aRow and aServerInfo fields being set first.
Imports System.Web

Public Class MailServerInfoMgr
	Inherits AccessDB

	Private aSQL as	String
	Private aDT As DataTable
	Private aRow As DataRow
	Private aTableName As String = "fl_mailserver"
	Private aServerInfo As ServerInfo

	Sub new() 
		setconnstr(UtilConstants.ConfigDBConnStr)
	End Sub
	
	''' <summary>
	''' Returns an empty ServerInfo rather than Nothing when no row has that Oid.
	''' </summary>
	Function GetServerInfo(ByVal oid As Long) As ServerInfo
		aServerInfo = New ServerInfo
		aDT = getDT("SELECT * FROM " & aTableName & " WHERE Oid = " & oid)
		If aDT.Rows.Count > 0 Then
			aRow = aDT.Rows(0)
			PopulateServerInfo()
		End If
		Return aServerInfo
	End Function
	
	Function GetServerInfoList(ByVal aSvrType As Integer, ByVal IncludePOP3 As Boolean) As Collection
		Dim aCollection As New Collection
		Dim aStr As String = "SELECT * FROM " & aTableName & " WHERE svr_type = " & aSvrType
		aDT = getDT(aStr)
		' The fixed POP3 entry, with OID 0, comes first, ahead of the rows of the requested
		' svr_type.
		If IncludePOP3 = True Then
			aCollection.Add(POPServerInfo)
		End If
		For Each aRow In aDT.Rows
			aServerInfo = New ServerInfo
			PopulateServerInfo()
			aCollection.Add(aServerInfo)
		Next
		Return aCollection
	End Function
	
	''' <summary>
	''' A fixed profile that is not stored in the table; building it also replaces aServerInfo.
	''' </summary>
	Function POPServerInfo() As ServerInfo
		aServerInfo = New ServerInfo
		aServerInfo.OID = 0
		aServerInfo.ProfileName = "Fluid POP3 Server"
		Return aServerInfo
	End Function
		
	Sub PopulateServerInfo()
		aServerInfo.OID = UtilCommon.FixNull(aRow("oid"))
		aServerInfo.Server = UtilCommon.FixNull(aRow("server"))
		aServerInfo.Port = UtilCommon.FixNull(aRow("port"))
		aServerInfo.UserID = UtilCommon.FixNull(aRow("userid"))
		aServerInfo.Password = UtilCommon.FixNull(aRow("pwd"))
		aServerInfo.EnableSSL = UtilCommon.FixNullInteger(aRow("enable_ssl"))
		aServerInfo.ProfileName = UtilCommon.FixNull(aRow("profilename"))
		aServerInfo.FrEmail = UtilCommon.FixNull(aRow("fr_email"))
		aServerInfo.ToEmail = UtilCommon.FixNull(aRow("to_email"))
		aServerInfo.SvrType = UtilCommon.FixNullInteger(aRow("svr_type"))
		aServerInfo.Active = aRow("active")
		aServerInfo.Status = UtilCommon.FixNull(aRow("status"))
	End Sub

	''' <summary>
	''' The oid is never written here, so an update keeps the row's existing key.
	''' </summary>
	Sub PopulateRow(ByVal aServerInfo As ServerInfo)
		aRow("server") = aServerInfo.Server
		aRow("port") = aServerInfo.Port
		aRow("userid") = aServerInfo.UserID
		aRow("pwd") = aServerInfo.Password
		aRow("enable_ssl") = aServerInfo.EnableSSL
		aRow("profilename") = aServerInfo.ProfileName
		aRow("fr_email") = aServerInfo.FrEmail
		aRow("to_email") = aServerInfo.ToEmail
		aRow("svr_type") = aServerInfo.SvrType
		aRow("active") = aServerInfo.Active
		aRow("status") = aServerInfo.Status
	End Sub
	
	''' <summary>
	''' A ServerInfo whose OID matches no row changes nothing.
	''' </summary>
	Sub UpdateServerInfo(ByVal inServerInfo As ServerInfo)
		aDT = getDT("SELECT * FROM " & aTableName & " WHERE Oid = " & inServerInfo.OID)
		If aDT.Rows.Count > 0 Then
			aRow = aDT.Rows(0)
			aRow.BeginEdit()
			PopulateRow(inServerInfo)
			aRow.EndEdit()
			UpdateDT(aDT)
		End If
	End Sub
	
	Sub ClearAllStatus()
		ExecSQL("UPDATE fl_mailserver SET status = ''")
	End Sub
	
	Sub AddServerInfo(ByVal inServerInfo As ServerInfo)
		
		aDT = getDTAll(aTableName)
		aRow = aDT.NewRow
		PopulateRow(inServerInfo)
		aDT.Rows.Add(aRow)
		UpdateDT(aDT)
		
	End Sub
	
	''' <summary>
	''' The single OID is passed as the id list.
	''' </summary>
	Sub DeleteServerInfo(ByVal inServerInfo As ServerInfo)
		DeleteList(aTableName, "oid", inServerInfo.OID, "")
	End Sub

End Class
