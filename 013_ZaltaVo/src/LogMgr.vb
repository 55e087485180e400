' Reads and deletes SMS log rows in fl_smsin and fl_smsout through aDB, not through query methods
' on this class. Inbound rows come back with the newest MessageDate first and outbound rows with
' the newest logdate first. HasPendingSMS reports whether any outbound row still has Status
' 'PENDING'.
Imports System.Web

Public Class LogMgr
	Inherits ConfigDB

	Private aSQL As String
	Private aDT As DataTable
	Private aRow As DataRow

	Public Function GetSMSIn() As DataTable
		Dim aSQL As String = "SELECT * FROM fl_smsin ORDER BY MessageDate desc"

		aDT = aDB.GetDT(aSQL)
		Return aDT

	End Function


	Public Function HasPendingSMS()
		Dim aSQL As String = "SELECT * FROM fl_smsout WHERE Status = 'PENDING'"
		aDT = aDB.getDT(aSQL)

		If aDT.Rows.Count > 0 Then
			Return True
		Else
			Return False
		End If

	End Function

	Public Function GetSMSOut()
		Dim aSQL1 As String
		Dim aSQL2 As String
		aSQL1 = "SELECT * FROM fl_smsout"
		aSQL2 = " ORDER BY logdate desc"
		aSQL = aSQL1 & aSQL2

		aDT = aDB.getDT(aSQL)

		Return aDT

	End Function

	Public Sub DeleteSMSOut(ByVal inListStr As String)
		aDB.DeleteList("fl_smsout", "oid", inListStr, "")
	End Sub

	Public Sub DeleteAllSMSOut()
		aDB.ExecSQL("Delete FROM fl_smsout")
	End Sub

	Public Sub DeleteSMSIn(ByVal inListStr As String)
		aDB.DeleteList("fl_smsin", "oid", inListStr, "")
	End Sub

	Public Sub UpdateLog(ByVal aDT)
		aDB.UpdateDT(aDT)
	End Sub

End Class
