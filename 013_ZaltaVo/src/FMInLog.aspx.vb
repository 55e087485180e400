Imports System.Web.UI
Imports DevExpress.Web.ASPxGridView
Imports FlWeb

''' <summary>
''' Lists received faxes for the session user within a date range, with admin-only delete and PDF
''' conversion of the selected rows.
''' </summary>
Public Class FMInLog
	Inherits System.Web.UI.Page

	Private aUserRow As DataRow
	Private aLogDB As New FlShared.FaxLogDB
	Private aDT As DataTable
	Private aRow As DataRow
	Private aTable As String = "fl_infax"

	''' <summary>
	''' Grid callbacks rely on aUserRow being set here, because Load runs before them; the grid is
	''' filled here only on the first request, and later callbacks refill it through
	''' AfterPerformCallback.
	''' </summary>
	Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
		Try
			LoginMgr.CheckCurUser(Session, Response, IsCallback)
			aUserRow = CType(Session("User"), DataRow)
			Localizer.AddDelPrompt(Embed)
			Localizer.AddConvertPDFPrompt(Embed)
			If Not IsPostBack And Not IsCallback Then
				If Not aUserRow("userrole") = "Admin" Then
					DelButton.Visible = False
					ConvButton.Visible = False
				End If
				Display()
			End If
		Catch ex As Exception
			UtilDevex.ShowEx(DataGridView, ex)
		End Try
	End Sub

	Private Sub Display()
		Try
			' Without an email on the user row no query runs, and the grid shows a not-configured
			' message instead.
			If aUserRow("email").Equals("") Then
				DataGridView.SettingsText.EmptyDataRow = Resources.MainResource.EmailAddrNotConf
				Return
			End If
			Dim aFrom As Date = UtilDevex.GetDate(DateFrom)
			' The end date is pushed to the end of its day so faxes from the last selected day are
			' included.
			Dim aTo As Date = UtilDevex.GetDateDayEnd(DateTo)
			UtilDevex.PopulateGridView(DataGridView, aLogDB.GetFaxIn(aFrom, aTo, aUserRow), "oid")
		Catch ex As Exception
			UtilDevex.ShowEx(DataGridView, ex)
		End Try
	End Sub

	Private Sub DataGridView_AfterPerformCallback(ByVal sender As Object, ByVal e As ASPxGridViewAfterPerformCallbackEventArgs) Handles DataGridView.AfterPerformCallback
		Display()
	End Sub

	Private Sub DataGridView_CustomCallback(ByVal sender As Object, ByVal e As ASPxGridViewCustomCallbackEventArgs) Handles DataGridView.CustomCallback
		' Only admins act on the selected keys; any other parameter does nothing.
		If aUserRow Is Nothing OrElse Not aUserRow("userrole") = "Admin" Then Return
		Select Case e.Parameters
			Case "del"
				aLogDB.DeleteLogs(UtilDevex.GetGridSelectedKeyStr(DataGridView), "rcv")
				' Selection is cleared so affected rows are not carried into the next action.
				DataGridView.Selection.UnselectAll()
			Case "convpdf"
				aLogDB.ConvPDF(UtilDevex.GetGridSelectedKeyStr(DataGridView), "rcv")
				DataGridView.Selection.UnselectAll()
		End Select
	End Sub

	Private Sub DataGridView_CustomColumnDisplayText(ByVal sender As Object, ByVal e As ASPxGridViewColumnDisplayTextEventArgs) Handles DataGridView.CustomColumnDisplayText
		If DataGridView.DataSource Is Nothing Then Return
		Select Case e.Column.ToString
			Case Resources.MainResource.Dur
				' The trim runs in two passes: 75 seconds gives "00:01:15", then ":01:15", then
				' "01:15".
				If Not e.GetFieldValue("duration") Is Nothing Then e.DisplayText = TimeSpan.FromSeconds(CDbl(e.GetFieldValue("duration"))).ToString.TrimStart(New Char() {"0"c}).TrimStart(New Char() {":"c})
		End Select
	End Sub

	Protected Sub ExportButton_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles ExportButton.Click
		' The data is rebound because postbacks do not fill the grid; the File column is then
		' hidden so the CSV omits it.
		Display()
		DataGridView.Columns.Item(Resources.MainResource.File).Visible = False
		DataGridViewExporter.FileName = Resources.MainResource.ReceivedFaxesExportFileName
		DataGridViewExporter.WriteCsvToResponse(Localizer.GetCSVExportOptions)
	End Sub
End Class
