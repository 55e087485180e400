''' <summary>
''' Returns the ErrorMessage of the row with the highest errorid in fl_sms_error, or an empty string
''' when that table has no rows; a failure while setting the connection string in the constructor is
''' caught and ignored.
''' </summary>
Public Class ErrorMgr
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

	Public Function GetConnectionStatus() As String
		aSQL = "SELECT * FROM fl_sms_error ORDER BY errorid DESC"
		aDT = getDT(aSQL)

		If aDT.Rows.Count > 0 Then
			'Get only the latest error
			aRow = aDT.Rows(0)
			Return aRow("ErrorMessage")
		Else
			Return ""
		End If
	End Function

End Class
