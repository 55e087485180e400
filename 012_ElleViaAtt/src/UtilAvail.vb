' Keeps a weekly availability schedule as a DataTable of seven rows, Monday first, with hour
' columns t0 to t23 plus oid and day, where each hour cell holds "1" or "0". GetAvailDTFromXML
' reads such a table from XML, checks its shape with ChkAvailDT, and falls back to an all-"0"
' table from GetNewAvailDT. It reports the reason through its ByRef argument. GetXMLFromDT writes
' a table back out with its schema. The shared colList is rebuilt by GetAvailDTCols before each
' use.
Imports System.IO
Imports ElleViaAtt.UtilFluidMonitorAttendant
Imports QuaroRel
Imports FlShared

Public Class UtilAvail
	Shared dayList() As String = New String() {"Mon", "Tue", "Wed", "Thu", "Fri", "Sat", "Sun"}
	Shared colList As New List(Of String)

	Public Shared Sub GetAvailDTCols()
		colList = New List(Of String)
		For linei As Integer = 0 To 23
			colList.Add("t" + linei.ToString())
		Next
		colList.Add("oid")
		colList.Add("day")
	End Sub

	Public Shared Function IsAvail(inDT As DataTable, inDate As Date) As Boolean
		Dim linei As Integer = inDate.DayOfWeek
		' DayOfWeek counts Sunday as 0, so subtracting 1 puts Monday at row 0, and Sunday's -1
		' wraps to 6; a Wednesday at 14:30 reads row 2, column t14.
		linei = inDate.DayOfWeek - 1
		If (linei < 0) Then linei = 6
		Dim drow As DataRow = inDT.Rows(linei)
		If drow("t" + inDate.Hour.ToString()) = "1" Then Return True
		Return False
	End Function

	Public Shared Function GetXMLFromDT(inDT As Object) As String
		Dim strwr = New StringWriter
		' Writing the schema keeps the column definitions, so ReadXml can rebuild the same
		' columns.
		inDT.WriteXml(strwr, XmlWriteMode.WriteSchema)
		Return strwr.ToString()
	End Function

	Public Shared Function ChkAvailDT(inDT As DataTable) As Boolean
		GetAvailDTCols()
		For Each col As String In colList
			If Not inDT.Columns.Contains(col) Then
				Return False
			End If
		Next
		' Exactly seven rows are required, one per day, because IsAvail indexes rows by weekday.
		If inDT.Rows.Count <> 7 Then Return False
		Return True
	End Function

	Public Shared Function GetAvailDTFromXML(inXMLStr As String, ByRef inErrStr As String) As DataTable
		Dim availDT = New DataTable
		Dim isInvalid As Boolean = False
		Dim errStr As String = ""
		If UtilCommon.FixNull(inXMLStr) <> "" Then
			availDT = New DataTable
			Dim strR = New StringReader(inXMLStr)
			Try
				availDT.ReadXml(strR)
				If Not ChkAvailDT(availDT) Then
					errStr = "Invalid data format, revert to factory default"
					isInvalid = True
				End If
			Catch ex As Exception
				isInvalid = True
				errStr = UtilCommon.GetExMessage(ex)
			End Try
		Else
			isInvalid = True
			errStr = "No data found, revert to factory default"

		End If
		' Empty, unreadable or wrongly shaped input all yield the all-"0" default; inErrStr stays
		' empty only on success.
		If isInvalid Then availDT = GetNewAvailDT(False)
		inErrStr = errStr
		Return availDT
	End Function

	Public Shared Function GetNewAvailDT(inFill As Boolean) As DataTable
		Dim retDT As New DataTable
		Dim drow As DataRow
		Dim fillStr As String
		If inFill Then
			fillStr = "1"
		Else
			fillStr = "0"
		End If
		GetAvailDTCols()
		retDT.TableName = "avail"
		For Each col As String In colList
			retDT.Columns.Add(col)
		Next
		For linei As Integer = 0 To 6
			drow = retDT.NewRow()
			For linej As Integer = 0 To 23
				drow("t" + linej.ToString()) = fillStr
			Next
			' oid is the row index, matching the weekday order used by IsAvail.
			drow("oid") = linei
			drow("day") = dayList(linei)
			retDT.Rows.Add(drow)
		Next
		Return retDT
	End Function
End Class
