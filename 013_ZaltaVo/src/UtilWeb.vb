' Shared helpers for ASP.NET pages. They add bound columns to a GridView, keep sort state in view
' state and rebind, and write error and paging text. They also build raw HTML strings for
' checkboxes, icons, document links and a popup script, and check FileUpload controls. Sorting is
' a pair of calls: SortGrid stores the expression and direction under the ViewState keys "SortExp"
' and "SortDir", then BindGrid applies them to the DataTable's default view before binding. The
' checkbox strings call client functions named in their onclick handlers, so the page must define
' those functions.
Imports ObleTo
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Data

Public Module UtilWeb
    ''' <summary>
    ''' This is the entity-escaped form of a br tag, which is how the tag appears in text that has
    ''' been HTML-encoded.
    ''' </summary>
    Public Const EncodedBR As String = "&lt;br&gt;"

	''' <summary>
	''' No return type is declared, so the new BoundField comes back as Object after being added to
	''' the grid.
	''' </summary>
	Public Function SetColumn(ByVal aHeaderText As String, ByVal aDataField As String, ByVal aWidth As String, ByVal aAlign As String, _
ByRef aGridView As GridView, ByVal isDate As Boolean, ByVal isSort As Boolean)

		Dim aCol As New BoundField
		aCol.HeaderText = aHeaderText
		aCol.DataField = aDataField
		' HtmlEncode is turned off so the date format string is applied to the value. With hh and
		' tt, 14:05 shows as 02:05:00 PM.
		If isDate Then
			aCol.DataFormatString = "{0:dd/MM/yyyy hh:mm:ss tt}"
			aCol.HtmlEncode = False
		End If
		' The width goes to the Unit constructor, so values such as "100px" or "20%" are accepted.
		' An empty string keeps the default width.
		If (aWidth <> "") Then
			aCol.ItemStyle.Width = New Unit(aWidth)
		End If

		' The match is case-sensitive, and any other value leaves the default alignment.
		Select Case aAlign
			Case "center"
				aCol.ItemStyle.HorizontalAlign = HorizontalAlign.Center
			Case "left"
				aCol.ItemStyle.HorizontalAlign = HorizontalAlign.Left
			Case "right"
				aCol.ItemStyle.HorizontalAlign = HorizontalAlign.Right
		End Select

		' The sort expression is the field name, which SortGrid later stores as "SortExp".
		If isSort Then
			aCol.SortExpression = aDataField
		End If

		aGridView.Columns.Add(aCol)
		Return aCol
	End Function

	Public Sub ClearCellTextByStart(ByRef aCell As System.Web.UI.WebControls.TableCell, ByVal aStartString As String)
		If aCell.Text.StartsWith(aStartString) Then
			aCell.Text = ""
		End If
	End Sub

	Public Sub ReplaceCellText(ByRef aCell As System.Web.UI.WebControls.TableCell, ByVal aString As String)
		aCell.Text = aCell.Text.Replace(aString, "")
	End Sub

	Public Sub ShowEx(ByRef inGrid As DevExpress.Web.ASPxGridView.ASPxGridView, ByVal ex As Exception)
		inGrid.SettingsText.EmptyDataRow = "Error: " & UtilCommon.GetExMessage(ex)
	End Sub

	Public Sub ShowEx(ByRef aLabel As System.Web.UI.WebControls.Label, ByVal ex As Exception)
		aLabel.Text = "Error: " & UtilCommon.GetExMessage(ex)
	End Sub

	Public Sub ShowPageInfo(ByRef aPageInfo As Label, ByVal aDataGrid As GridView)
		aPageInfo.Visible = True
		' Because + binds tighter than &, PageIndex + 1 is added first. A zero-based index of 0
		' with 3 pages shows "Page 1 of 3".
		aPageInfo.Text = "<br>Page " & aDataGrid.PageIndex + 1 & " of " & aDataGrid.PageCount
	End Sub

	Public Sub BindGrid(ByVal aViewState As System.Web.UI.StateBag, ByRef aDataGrid As GridView, ByRef aDT As Data.DataTable)

		' A sort is applied only after SortGrid has stored an expression, so the first bind keeps
		' the table's own order.
		If Not aViewState("SortExp") Is Nothing Then
			aDT.DefaultView.Sort = aViewState("SortExp") & " " & aViewState("SortDir")
		End If
        aDataGrid.DataSource = aDT.DefaultView
        aDataGrid.DataBind()
	End Sub

	Public Sub SortGrid(ByRef aViewState As System.Web.UI.StateBag, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs)
		aViewState("SortExp") = e.SortExpression
		aViewState("SortDir") = UtilBratetec.ToggleDir(aViewState("SortDir"))
	End Sub

	Public Function ChkBoxesHtml(ByVal aStr As String, ByVal aTextStr As String)
		Dim aReturnStr As String = ""
		Dim aCheckedStr As String = ""

        ' aStr holds the comma-separated list of currently ticked values, and a box is checked
        ' only on an exact match with aTextStr.
        Dim aList As List(Of String) = UtilCommon.ConvListOfStr(aStr, ",")

		If aList.Contains(aTextStr) Then
			aCheckedStr = "checked"
		End If

		' Every box shares the name chkboxes, which is the name the header's checkAll call
		' targets.
		aReturnStr = "<input type='checkbox' name='chkboxes' value=""" & aTextStr & """ " & aCheckedStr & " onclick='javascript:trackTick(this.value,this.checked,form1.chkboxessel)' >"
		Return aReturnStr
	End Function

	Public Function ChkBoxHeaderHtml()
		Return "<input type='checkbox' name='chk_all' onclick='javascript:checkAll(chkboxes)'>"
	End Function

    Public Function ImageHtml(ByVal aPic As String)
        Return "<img src='../images/" & aPic & "' border='0'>"
    End Function

    Public Function FilePicHtml()
        Return ImageHtml("file.gif")
    End Function

	Public Function EnvelopePicHtml()
		Return ImageHtml("envelope.gif")
	End Function

	Public Function DocHtml(ByVal aDocID As String, ByVal aDocSrc As String)
		Return "<a href=""ShowDocument.aspx?docid=" & aDocID & "&docsrc=" & aDocSrc & """>" & FilePicHtml() & "</a>"
	End Function

	Public Function PopupTimeoutJS()
		' When run in a popup, this points the opener window to Out.aspx and then closes the
		' popup.
		Return "<script>self.opener.location.href='./Out.aspx';window.close();</script>"
	End Function

    Public Function FileChkExist(ByVal aUpload As FileUpload)
        Dim aCheck As Boolean = True
        ' The result is False only when a name was given but no file content arrived. An upload
        ' with no name passes.
        If aUpload.FileName <> "" And Not aUpload.HasFile Then
            aCheck = False
        End If
        Return aCheck
    End Function

    Public Function FileChkExt(ByVal aUpload As FileUpload, ByVal aExt As String)
        Dim aCheck As Boolean = True
        ' Upper-casing both sides makes the test case-insensitive, so "Report.pdf" with "pdf"
        ' matches ".PDF". An upload with no name still passes.
        If aUpload.FileName <> "" And Not UCase(aUpload.FileName).EndsWith("." & UCase(aExt)) Then
            aCheck = False
        End If
        Return aCheck
    End Function

End Module
