' Stores filter records in fl_filter and reads active tags from fl_tags, keeping FilterPriority as
' an unbroken 1, 2, 3 sequence. Each method that writes filters ends by calling Repriority, which
' renumbers the rows in their current priority order. The class-level aDT and aRow fields are
' reused and overwritten by each method.
Imports System.Web

Public Class FiltersMgr
	Inherits AccessDB

	Private aSQL As String
	Private aDT As DataTable
	Private aRow As DataRow

	Sub new() 
		Try
			setconnstr(UtilConstants.ConfigDBConnStr)
		Catch ex As Exception
		End Try
	End Sub

	''' <summary>
	''' Numbers the rows 1, 2, 3 in ascending priority and saves them, so 1, 2.5, 4 becomes 1, 2, 3.
	''' </summary>
	Protected Sub Repriority()
		Dim i As Integer = 1
		aDT = getDT("SELECT * FROM fl_filter order by FilterPriority asc")
		For Each aRow in aDT.Rows
			aRow("FilterPriority") = i
			i = i + 1
		Next
		UpdateDT(aDT)
	End Sub

	''' <summary>
	''' Returns the highest priority plus one, so 4 gives 5, and returns 1 when there are no
	''' filters.
	''' </summary>
	Protected Function GetMaxPriority() As Integer
		aSQL = "SELECT * FROM fl_filter order by FilterPriority desc"
		aDT = getDT(aSQL)
		If aDT.Rows.Count > 0 Then
			aRow = aDT.Rows(0)
			Return aRow("FilterPriority") + 1
		Else
			Return 1
		End If
	End Function

	Function GetAllFilters() As DataTable
		aSQL = "SELECT fl_filter.*, fl_user.userid, fl_user.email " & _
				"FROM fl_filter, fl_user " & _
				"WHERE fl_filter.UserOid = fl_user.oid " & _
				"order by fl_filter.FilterPriority"
		Return GetDT(aSQL)
	End Function

	Function GetFilters() As DataTable
		aSQL = "SELECT fl_filter.*, fl_transmission_option.TransmissionGpName, fl_user.userid, fl_user.email " & _
				"FROM fl_filter, fl_transmission_option, fl_user " & _
				"WHERE fl_filter.TransmissionOid = fl_transmission_option.oid and " & _
				"fl_filter.UserOid = fl_user.oid order by fl_filter.FilterPriority"
		Return GetDT(aSQL)
	End Function

	''' <summary>
	''' A non-numeric oid makes CLng throw, and an oid with no matching row makes Rows(0) throw.
	''' </summary>
	Function GetFilter(ByVal oid As String) As DataRow
		aDT = getDT("SELECT * FROM fl_filter WHERE oid = " & CLng(oid))
		Return aDT.Rows(0)
	End Function
	
	''' <summary>
	''' A Double lets a filter be placed between two others, such as 2.5 between 2 and 3, before
	''' Repriority makes the values whole again.
	''' </summary>
	Sub UpdateFilterPriority(ByVal Priority As Double, ByVal oid As String)
		aSQL = "UPDATE fl_filter SET FilterPriority = " & Priority & " WHERE oid = " & CLng(oid)
		ExecSQL(aSQL)
		Repriority()
	End Sub
	
	Sub UpdateFilter(ByVal aFilter As Hashtable)
		' An empty oid adds a filter at the bottom. Otherwise the matching row is edited and keeps
		' its priority, and an unknown oid is ignored.
		If aFilter("oid") = "" Then
			Dim aPriority As Integer = GetMaxPriority()
			aDT = getDT("SELECT * FROM fl_filter")
			aRow = aDT.NewRow
			aRow("Name") = aFilter("Name")
			aRow("Description") = aFilter("Description")
			aRow("Filter") = aFilter("Filter")
			aRow("TransmissionOid") = aFilter("TransmissionOid")
			aRow("FilterPriority") = aPriority
			aRow("UserOid") = aFilter("UserOid")			
			aDT.Rows.Add(aRow)
			UpdateDT(aDT)
		Else
			aDT = GetDT("SELECT * FROM fl_filter WHERE oid = " & CLng(aFilter("oid")))
			If aDT.Rows.Count > 0 Then
				aRow = aDT.Rows(0)
				aRow("Name") = aFilter("Name")
				aRow("Description") = aFilter("Description")
				aRow("Filter") = aFilter("Filter")
				aRow("TransmissionOid") = aFilter("TransmissionOid")
				aRow("UserOid") = aFilter("UserOid")
				UpdateDT(aDT)
			End If
		End If
		Repriority()
	End Sub

	Sub RemoveFilter(ByVal inListStr as String)
		DeleteList("fl_filter", "oid", inListStr, "")
		Repriority()
	End Sub

	Public Function GetTags() As DataTable
		aSQL = "SELECT * FROM fl_tags where active = true order by oid"
		Return GetDT(aSQL)
	End Function

	Function GetReplaceTags() As DataTable
		aSQL = "SELECT * FROM fl_tags where ReplaceMode = true AND Active = true order by oid"
		Return GetDT(aSQL)
	End Function

	Public Function IsInFilter(ByVal aTransmissionOid As String) As Boolean
		aSQL = "SELECT * FROM fl_filter"
		aDT = GetDT(aSQL)
		Dim aStr As Array
		For Each aRow in aDT.Rows
			' TransmissionOid holds a comma-separated list, and its entries are trimmed and
			' compared as text, so " 3" matches "3" but "03" does not.
			aStr = Split(aRow("TransmissionOid"), ",")
			Dim i As Integer
			For i = 0 To UBound(aStr)
				If Trim(aStr(i)) = Trim(aTransmissionOid) Then
					Return True
				End If
			Next
		Next
		Return False
	End Function

End Class
