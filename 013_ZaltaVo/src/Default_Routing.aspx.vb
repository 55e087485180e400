' Admin page for the two default fax routing sets, shown as grid rows keyed by position: 0 is all
' faxes (fl_routingall) and 1 is faxes not routed (fl_routingnot). An EditPanel callback loads
' every user and preselects those whose oid appears as useroid in that set's table. The hidden OID
' field carries the position to the EditStatusPanel save callback, which rewrites the table from
' the selected users. A "del" grid callback empties the tables of the selected positions.
Imports System.Web.UI
Imports FlShared
Imports FlWeb
Imports ZaltaVo.Resources
Imports System.Data

Partial Class DefaultRouting
    Inherits System.Web.UI.Page

    Dim aConfigDB As New FlShared.ConfigDB
    Dim aDT As DataTable
    Dim aRow As DataRow
	''' <summary>
	''' Fields are rebuilt on each request, so aTable set while displaying is not kept for the save
	''' callback; SaveRecord works it out again from OID.
	''' </summary>
	Dim aTable As String

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Try
            ' The admin check runs first on every request, callbacks included.
            LoginMgr.CheckAdminCurUser(Session, Response, IsCallback)
            Localizer.AddDelPrompt(Embed)

            ' The grid is bound only on the first GET; its callbacks rebind it through
            ' DataGridView_AfterPerformCallback.
            If Not IsPostBack And Not IsCallback Then
                Display()
            End If
        Catch ex As Exception
            UtilDevex.ShowEx(DataGridView, ex)
        End Try

    End Sub

    Public Sub Display()
        Try
            ' Rows are keyed by "pos", the 0 or 1 value that the edit and delete callbacks
            ' receive.
            UtilDevex.PopulateGridView(DataGridView, aConfigDB.GetDefaultRouting, "pos")
        Catch ex As Exception
            UtilDevex.ShowEx(DataGridView, ex)
        End Try

    End Sub

    ''' <summary>
    ''' For example, inPos 1 shows the FaxesNotRouted text and reads fl_routingnot, while inPos 0
    ''' uses fl_routingall.
    ''' </summary>
    Sub DisplayRecord(ByVal inPos As Long)
        Try
            Dim WConfig As FlShared.ConfigDB
            WConfig = aConfigDB
            Dim aUserDT As DataTable = WConfig.GetDTSort("fl_user", "username")
            UtilDevex.PopulateGridView(SelectGridView, aUserDT, "oid")

            If aUserDT.Rows.Count > 0 Then
				If inPos = 0 Then
					Desc.Text = MainResource.AllFaxes
					aTable = "fl_routingall"
				Else
					Desc.Text = MainResource.FaxesNotRouted
					aTable = "fl_routingnot"
				End If
                ' Kept in the hidden field so that SaveRecord knows which table to rewrite.
                OID.Value = inPos

                ' Clears the marks left by an earlier edit before marking this set's users.
                SelectGridView.Selection.UnselectAll()

                aDT = WConfig.GetDTAll(aTable)
                For Each aRow In aDT.Rows
                    ' Each stored useroid is matched against the user grid's "oid" key.
                    SelectGridView.Selection.SetSelectionByKey(aRow("useroid"), True)
                Next

            Else
                EditStatus.Text = MainResource.NoDataReturned
                SaveButton.Visible = False
            End If

        Catch ex As Exception
            UtilDevex.ShowEx(EditStatus, ex, MainResource.ErrorColon)
            SaveButton.Visible = False
        End Try
	End Sub

    Public Sub DisplayUsers()

        UtilDevex.PopulateGridView(SelectGridView, aConfigDB.GetDTSort("fl_user", "username"), "oid")

    End Sub

    Sub SaveRecord()
        Dim WOID As String

        Try
            ' Reset first so the client sees "1" only when the save finishes without an exception.
            EditStatusPanel.JSProperties("cpClose") = ""

            'setup routing
			If OID.Value = 0 Then
				aTable = "fl_routingall"
			Else
				aTable = "fl_routingnot"
			End If
			' The table is replaced: all rows are deleted, then one row is added per selected
			' user, so saving with nothing selected leaves the set empty.
			aConfigDB.ExecSQL("DELETE FROM " + aTable)
			' Gives the table's columns with no rows, to be filled below.
			aDT = aConfigDB.GetEmptyDT(aTable, "oid")

            For Each WOID In SelectGridView.GetSelectedFieldValues("oid")
                aRow = aDT.NewRow
                aRow("useroid") = WOID
                aDT.Rows.Add(aRow)
            Next

            aConfigDB.UpdateDT(aDT)

            EditStatusPanel.JSProperties("cpClose") = "1"
        Catch ex As Exception
            UtilDevex.ShowEx(EditStatus, ex, MainResource.ErrorColon)
        End Try
    End Sub

    Protected Sub EditPanel_Callback(ByVal source As Object, ByVal e As DevExpress.Web.ASPxClasses.CallbackEventArgsBase) Handles EditPanel.Callback
        ' The client sends the grid position, which becomes the Long that DisplayRecord expects.
        DisplayRecord(e.Parameter)
    End Sub

    Protected Sub EditStatusPanel_Callback(ByVal source As Object, ByVal e As DevExpress.Web.ASPxClasses.CallbackEventArgsBase) Handles EditStatusPanel.Callback
        ' "clear" only empties the status text; any other parameter saves.
        If e.Parameter = "clear" Then
            UtilDevex.ClearText(EditStatus)
        Else
            SaveRecord()
        End If
    End Sub

    Private Sub SelectGridView_AfterPerformCallback(ByVal sender As Object, ByVal e As DevExpress.Web.ASPxGridView.ASPxGridViewAfterPerformCallbackEventArgs) Handles SelectGridView.AfterPerformCallback
        ' Rebinds the user list after its callbacks, since Display and DisplayRecord are not rerun
        ' then.
        DisplayUsers()
    End Sub

    Private Sub DataGridView_AfterPerformCallback(ByVal sender As Object, ByVal e As DevExpress.Web.ASPxGridView.ASPxGridViewAfterPerformCallbackEventArgs) Handles DataGridView.AfterPerformCallback
        Display()
    End Sub

    Private Sub DataGridView_CustomCallback(ByVal sender As Object, ByVal e As DevExpress.Web.ASPxGridView.ASPxGridViewCustomCallbackEventArgs) Handles DataGridView.CustomCallback
		Dim WVal As Object
		Dim WCol As List(Of Object)
		' Any selected position other than 0 or 1 is ignored.
		If e.Parameters = "del" Then
            WCol = DataGridView.GetSelectedFieldValues("pos")
			For Each WVal In WCol
				Select Case WVal.ToString
					Case "0"
						aConfigDB.ExecSQL("DELETE FROM fl_routingall")
					Case "1"
						aConfigDB.ExecSQL("DELETE FROM fl_routingnot")
				End Select
			Next

            ' Drops the selection so the same rows are not still marked after the delete.
            DataGridView.Selection.UnselectAll()
        End If
    End Sub

    Private Sub DataGridView_CustomColumnDisplayText(ByVal sender As Object, ByVal e As DevExpress.Web.ASPxGridView.ASPxGridViewColumnDisplayTextEventArgs) Handles DataGridView.CustomColumnDisplayText
        If DataGridView.DataSource IsNot Nothing Then
        End If
    End Sub

End Class
