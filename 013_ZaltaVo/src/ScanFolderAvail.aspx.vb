' Shows and saves a weekly hour-by-hour availability grid for the first record of the scan folder
' config table. Display reads that record's "avail" XML into a DataTable, or starts a blank one
' when the table has no record, then builds the columns and binds the grid keyed by "oid". Each
' hour cell renders a plain HTML checkbox named "chkboxes" whose value is rowoid_hour. The panel
' callback runs SaveRecord, which turns the posted values back into "1" flags and writes the XML
' to the record whose oid Display stored in the hidden OID field.
Imports System.Web.UI
Imports DevExpress.Web
Imports DevExpress.Web.ASPxGridView
Imports QuaroRel
Imports FlWeb
Imports FlShared
Imports ElleViaAtt
Imports System.Collections.Generic

Public Class ScanFolderAvail
  Inherits System.Web.UI.Page

  Private aConfigDB As New FlShared.ConfigDB
  Private aDT As DataTable
  Private aTempDT As DataTable
  Private aRow As DataRow
  Private aTable As String = "fl_scanfolder"

  Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
    Try
      LoginMgr.CheckAdminCurUser(Session, Response, IsCallback)
      ' Loads only on the first plain request; grid callbacks rebind through
      ' DataGridView_AfterPerformCallback instead.
      If Not IsPostBack And Not IsCallback Then
        Display()
      End If
    Catch ex As Exception
      UtilDevex.ShowEx(DataGridView, ex)
    End Try
  End Sub

  Sub Display()
    Try
      Dim lHasRec As Boolean = False
      Dim lOID As String = ""
      ' "-1" stays when the table has no record, so a later save finds no row to update.
      OID.Value = "-1"
      aRow = aConfigDB.GetFirstRow(aTable)
      If aRow IsNot Nothing Then
        OID.Value = CStr(aRow.Item("oid"))
        Dim lStatus As String = ""
        ' Any status text set by the XML conversion is shown to the user, but the grid still
        ' binds.
        aDT = UtilAvail.GetAvailDTFromXML(UtilCommon.FixNull(aRow.Item("avail")), lStatus)
        If lStatus <> "" Then
          EditStatus.Text = lStatus
        End If
      Else
        aDT = UtilAvail.GetNewAvailDT(False)
      End If
      CreateGridViewCols()
      UtilDevex.PopulateGridView(DataGridView, aDT, "oid")
    Catch ex As Exception
      UtilDevex.ShowEx(DataGridView, ex)
    End Try
  End Sub

  '-------------------------------------------------------------------
  Sub SaveRecord()
    Try
      EditStatusPanel.JSProperties("cpClose") = ""
      ' Starts from a blank table because browsers post only checked boxes, so any hour not posted
      ' ends up cleared.
      aDT = UtilAvail.GetNewAvailDT(False)
      ' Shows the raw posted list as a fallback message; a successful save replaces it with
      ' DataSaved.
      EditStatus.Text = Request.Item("chkboxes")
      Dim lSelChkboxesList As List(Of String) = UtilCommon.ConvListFromStr(Request.Item("chkboxes"), ",")
      If lSelChkboxesList.Count > 0 Then
        For Each lChkbox As String In lSelChkboxesList
          ' A posted value such as "3_15" splits into row index 3 and hour 15, setting column
          ' "t15" of row 3. The first part is used as a row position, so grid oids must match
          ' 0-based row positions in the blank table.
          Dim lParts() As String = Split(lChkbox, "_")
          aDT.Rows(Integer.Parse(lParts(0))).Item("t" & lParts(1)) = "1"
        Next
      End If
      aTempDT = aConfigDB.GetDTByOID(aTable, OID.Value)
      If aTempDT.Rows.Count > 0 Then
        aRow = aTempDT.Rows(0)
        aRow.BeginEdit()
        aRow.Item("avail") = UtilAvail.GetXMLFromDT(aDT)
        aRow.EndEdit()
        aConfigDB.UpdateDT(aTempDT) ' update and free table
        EditStatus.Text = Resources.MainResource.DataSaved
      End If
      ' Set even when no record matched the oid, so the edit area closes whether or not anything
      ' was written.
      EditStatusPanel.JSProperties("cpClose") = "1" ' close up the edit area
    Catch ex As Exception
      UtilDevex.ShowEx(EditStatus, ex, Resources.MainResource.ErrorColon)
    End Try
  End Sub

  ''' <summary>
  ''' Columns are cleared and rebuilt on each Display so the custom templates exist on every
  ''' callback: a row toggle column, the day name, then one column per hour.
  ''' </summary>
  Sub CreateGridViewCols()
    DataGridView.Columns.Clear()

    Dim LCol As New GridViewDataTextColumn
    LCol.Caption = ""
    LCol.DataItemTemplate = New LeftChkboxTemplate ' checkbox
    LCol.HeaderTemplate = New LeftHeaderTemplate ' checkbox
    DataGridView.Columns.Add(LCol)

    LCol = New GridViewDataTextColumn
    LCol.Caption = "Day"
    LCol.FieldName = "day"
    DataGridView.Columns.Add(LCol)

    ' Hours 0 to 23 map to data fields "t0" to "t23", read by ChkboxTemplate.
    For lIndex As Integer = 0 To 23
      LCol = New GridViewDataTextColumn
      LCol.DataItemTemplate = New ChkboxTemplate(lIndex)
      LCol.HeaderTemplate = New HeaderTemplate(lIndex)
      DataGridView.Columns.Add(LCol)
    Next

  End Sub

  Protected Sub EditStatusPanel_Callback(ByVal source As Object, ByVal e As DevExpress.Web.ASPxClasses.CallbackEventArgsBase) Handles EditStatusPanel.Callback
    ' A "clear" parameter only blanks the status text; any other parameter saves the grid.
    If e.Parameter = "clear" Then
      UtilDevex.ClearText(EditStatus)
    Else
      SaveRecord()
    End If

  End Sub

  Private Sub DataGridView_AfterPerformCallback(sender As Object, e As DevExpress.Web.ASPxGridView.ASPxGridViewAfterPerformCallbackEventArgs) Handles DataGridView.AfterPerformCallback
    ' Rebinds after each grid callback so the templates and data are rendered again.
    Display()
  End Sub

End Class

'---------------------------------------------------------------------------
Friend Class ChkboxTemplate
  Implements ITemplate

  Private aIndex As String = ""

  Sub New(ByVal inIndex As Integer)
    aIndex = CStr(inIndex)
  End Sub

#Region "ITemplate Members"

  Public Sub InstantiateIn(ByVal container As System.Web.UI.Control) Implements System.Web.UI.ITemplate.InstantiateIn
    Dim lLiteral As New System.Web.UI.WebControls.Literal
    Dim lContainer As GridViewDataItemTemplateContainer = CType(container, GridViewDataItemTemplateContainer)
    ' Builds the checkbox id and value as oid_hour, for example "2_7", which SaveRecord later
    ' splits on "_".
    Dim lOID As String = lContainer.Grid.GetRowValues(lContainer.VisibleIndex, New String() {"oid"}).ToString & "_" & aIndex
    Dim lVisible As String = lContainer.Grid.GetRowValues(lContainer.VisibleIndex, New String() {"t" & aIndex.ToString}).ToString
    Dim lChecked As String = ""
    ' The stored string "1" marks the hour as available; any other value leaves the box unchecked.
    If lVisible = "1" Then
      lChecked = " checked "
    End If
    lLiteral.Text = "<input type=""checkbox"" name=""chkboxes"" value=""" & lOID & """ id=""" & lOID & """" & lChecked & " style=""vertical-align:middle;horizontal-align:middle""></input>"
    container.Controls.Add(lLiteral)
  End Sub

#End Region

End Class

'-----------------------------------------------------------------
Friend Class HeaderTemplate
  Implements ITemplate

  Private aIndex As Integer

  Sub New(ByVal inIndex As Integer)
    aIndex = inIndex
  End Sub

#Region "ITemplate Members"

  Public Sub InstantiateIn(ByVal container As System.Web.UI.Control) Implements System.Web.UI.ITemplate.InstantiateIn
    Dim lLiteral As New System.Web.UI.WebControls.Literal
    ' The header checkbox id is the bare hour number for CheckColAll, and the caption reads like
    ' "7h".
    lLiteral.Text = "<input type=""checkbox"" id=""" & aIndex.ToString & """ onclick=""CheckColAll(this);"" style=""vertical-align:middle;horizontal-align:middle"" title=""Select/Unselect all in column""></input><br>" & aIndex.ToString & "h"
    container.Controls.Add(lLiteral)
  End Sub

#End Region

End Class

'-----------------------------------------------------------------
Friend Class LeftChkboxTemplate
  Implements ITemplate

#Region "ITemplate Members"

  Public Sub InstantiateIn(ByVal container As System.Web.UI.Control) Implements System.Web.UI.ITemplate.InstantiateIn
    Dim lLiteral As New System.Web.UI.WebControls.Literal
    Dim lContainer As GridViewDataItemTemplateContainer = CType(container, GridViewDataItemTemplateContainer)
    ' The row toggle's id is the bare oid, passed to CheckRowAll to match that row's oid_hour
    ' boxes.
    Dim lOID As String = lContainer.Grid.GetRowValues(lContainer.VisibleIndex, New String() {"oid"}).ToString
    lLiteral.Text = "<input type=""checkbox"" id=""" & lOID & """ onclick=""CheckRowAll(this);"" style=""vertical-align:middle;horizontal-align:middle"" title=""Select/Unselect all in row""></input>"
    container.Controls.Add(lLiteral)
  End Sub

#End Region

End Class

'-----------------------------------------------------------------
Friend Class LeftHeaderTemplate
  Implements ITemplate

  Private aIndex As Integer

#Region "ITemplate Members"

  Public Sub InstantiateIn(ByVal container As System.Web.UI.Control) Implements System.Web.UI.ITemplate.InstantiateIn
    Dim lLiteral As New System.Web.UI.WebControls.Literal
    ' Has no id or name, so it is never posted; CheckAll toggles the whole table on the client.
    lLiteral.Text = "<input type=""checkbox"" onclick=""CheckAll(this);"" style=""vertical-align:middle;horizontal-align:middle"" title=""Select/Unselect all in table""></input>"
    container.Controls.Add(lLiteral)
  End Sub

#End Region

End Class
