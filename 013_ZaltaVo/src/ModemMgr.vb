''' <summary>
''' Maps modem settings between fl_modem_setting and ModemProfile objects, with the shared dt and dr
''' fields carrying the current table and row into PopulateModem and PopulateRow. Single-modem
''' lookups return EmptyModem, with oid 0, rather than Nothing when no row matches; GetNextModem
''' returns the first row with a higher oid. After a deletion, Repriority renumbers the remaining
''' modems 1, 2, 3 in ModemPriority order, breaking ties by higher oid first, and saves each one
''' through UpdateModem. ModemStatus is read through FixModemNull, which turns null or blank into
''' "No Modem Status", and PopulateRow turns that text back into an empty string when saving.
''' </summary>
Public Class ModemMgr
	Inherits AccessDB

	Private aSQL As String
	Private dt As DataTable
	Private dr As DataRow
	Private aTableName As String = "fl_modem_setting"
	Private aModem As ModemProfile
	Private aModemCollection As Collection

	Sub new() 
		Try
			setconnstr(UtilConstants.ConfigDBConnStr)
		Catch ex As Exception
			Throw
		End Try
	End Sub
	
	Function GetModemListByPriority() As Collection
		aModemCollection = New Collection
		dt = GetDT("SELECT * FROM fl_modem_setting order by ModemPriority")
		For Each dr In dt.Rows
			aModem = New ModemProfile
			PopulateModem()
			aModemCollection.Add(aModem)
		Next
		Return aModemCollection
	End Function

	Function GetModemList() As Collection
		aModemCollection = New Collection
		dt = GetDT("SELECT * FROM fl_modem_setting order by ModemPriority, oid Desc")
		For Each dr In dt.Rows
			aModem = New ModemProfile
			PopulateModem()
			aModemCollection.Add(aModem)
		Next
		Return aModemCollection
	End Function

	Function EmptyModem() As ModemProfile
		Dim aModem As New ModemProfile
		aModem.oid = 0
		aModem.ModemActive = False
		aModem.Port = 0
		aModem.BaudRate = 0
		aModem.Parity = ""
		aModem.StopBits = ""
		aModem.DataBits = 0
		aModem.Pin = ""
		aModem.DisablePinStatus = 0
		aModem.MessageMemory = 0
		aModem.FlowControl = 0
		aModem.ConnectStartUp = False
		aModem.ModemStatus = ""
		aModem.ModemPriority = 0

		Return aModem

	End Function

	Function GetPriorityModem() As ModemProfile
		dt = GetDT("SELECT * FROM fl_modem_setting order by ModemPriority")
		If dt.Rows.Count > 0 Then
			dr = dt.Rows(0)
			aModem = New ModemProfile
			PopulateModem()
			Return aModem
		Else
			Return EmptyModem()
		End If
	End Function
	

	Function GetModem(ByVal oid As Integer) As ModemProfile
		dt = GetDT("SELECT * FROM fl_modem_setting WHERE oid = " & oid)
		If dt.Rows.Count > 0 Then
			dr = dt.Rows(0)
			aModem = New ModemProfile
			PopulateModem()
			Return aModem
		Else
			Return EmptyModem()
		End If
	End Function

	Function GetNextModem(ByVal oid As Integer) As ModemProfile
		dt = GetDT("SELECT * FROM fl_modem_setting WHERE oid > " & oid & " order by oid")
		If dt.Rows.Count > 0 Then
			dr = dt.Rows(0)
			aModem = New ModemProfile
			PopulateModem()
			Return aModem
		Else
			Return EmptyModem()
		End If
	End Function

	Sub UpdateModem(ByVal aModem As ModemProfile)
		dt = GetDT("SELECT * FROM fl_modem_setting WHERE oid = " & aModem.oid)
		If dt.Rows.Count > 0 Then
			dr = dt.Rows(0)
			PopulateRow(aModem)
			UpdateDT(dt)
		End If
	End Sub

	Sub AddModem(ByVal aModem As ModemProfile)
		dt = GetDT("SELECT * FROM fl_modem_setting")
		dr = dt.NewRow
		PopulateRow(aModem)
		dt.Rows.Add(dr)
		UpdateDT(dt)
	End Sub

	Private Sub Repriority()
		Dim aModem As ModemProfile
		Dim aIndex As Integer = 1
		Dim aCol As Collection = GetModemList()
		For Each aModem In aCol
			aModem.ModemPriority = aIndex
			aIndex = aIndex + 1
			UpdateModem(aModem)
		Next
	End Sub

	Sub ClearAllModemStatus()
		ExecSQL("UPDATE fl_modem_setting SET ModemStatus = ''")
	End Sub

	Sub DeleteModem(ByVal aModem As ModemProfile)
		ExecSQL("DELETE FROM fl_modem_setting WHERE oid = " & aModem.oid)
		Repriority()
	End Sub

	Sub DeleteModemByList(ByVal inListStr as String)
		DeleteList(aTableName, "oid", inListStr, "")
		Repriority()
	End Sub

	Private Sub PopulateRow(ByVal aModem As ModemProfile)
		dr("ModemActive") = aModem.ModemActive
		dr("Port") = aModem.Port
		dr("BaudRate") = aModem.BaudRate
		dr("Parity") = aModem.Parity
		dr("StopBits") = aModem.StopBits
		dr("DataBits") = aModem.DataBits
		dr("Pin") = aModem.Pin
		dr("DisablePinStatus") = aModem.DisablePinStatus
		dr("MessageMemory") = aModem.MessageMemory
		dr("FlowControl") = aModem.FlowControl
		dr("ConnectStartUp") = aModem.ConnectStartUp
		dr("ModemStatus") = If(aModem.ModemStatus = FixModemNull(""), "", aModem.ModemStatus)
		dr("ModemPriority") = aModem.ModemPriority
	End Sub

	Sub PopulateModem()
		aModem.oid = dr("oid")
		aModem.ModemActive = dr("ModemActive")
		aModem.Port = UtilCommon.FixNull(dr("Port"))
		aModem.BaudRate = UtilCommon.FixNullInteger(dr("BaudRate"))
		aModem.Parity = UtilCommon.FixNull(dr("Parity"))
		aModem.StopBits = UtilCommon.FixNull(dr("StopBits"))
		aModem.DataBits = UtilCommon.FixNullInteger(dr("DataBits"))
		aModem.Pin = UtilCommon.FixNull(dr("Pin"))
		aModem.DisablePinStatus = UtilCommon.FixNullInteger(dr("DisablePinStatus"))
		aModem.MessageMemory = UtilCommon.FixNullInteger(dr("MessageMemory"))
		aModem.FlowControl = UtilCommon.FixNullInteger(dr("FlowControl"))
		aModem.ConnectStartUp = dr("ConnectStartUp")
		aModem.ModemStatus	= FixModemNull(dr("ModemStatus"))
		aModem.ModemPriority = UtilCommon.FixNullInteger(dr("ModemPriority"))
		aModem.IsEngaged = False
	End Sub

	Function FixModemNull(ByVal dbvalue) As String
		If dbvalue Is DBNull.Value Then
			FixModemNull = "No Modem Status"
		ElseIf Trim(dbvalue) = "" Then
			FixModemNull = "No Modem Status"
		Else
			FixModemNull = dbvalue.tostring
		End If
	End Function
	
End Class
