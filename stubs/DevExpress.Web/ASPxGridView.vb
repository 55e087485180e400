' Stand-in for the DevExpress grid (namespace DevExpress.Web.ASPxGridView): a table of the bound
' rows built from WebForms Table controls. Grid callbacks (PerformCallback, row commands) are
' postbacks; the bound rows and the selected keys are kept in view state, so selections and row
' values outlive the request that bound them.
Imports DevExpress.Web.ASPxClasses
Imports DevExpress.Web.ASPxEditors
Imports DevExpress.Web.Data

Namespace DevExpress.Web.ASPxGridView

    Public Class ASPxGridViewSettingsText
        Public Property EmptyDataRow As String = "No data to display"
    End Class

    Public Class ASPxGridViewTemplates
        <TemplateContainer(GetType(GridViewEditFormTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty)>
        Public Property EditForm As ITemplate
    End Class

    Public Class GridViewSelection
        Private ReadOnly aKeys As List(Of String)

        Friend Sub New(ByVal inKeys As List(Of String))
            aKeys = inKeys
        End Sub

        Public Sub UnselectAll()
            aKeys.Clear()
        End Sub

        Public Sub SetSelectionByKey(ByVal inKey As Object, ByVal inSelected As Boolean)
            aKeys.Remove(Convert.ToString(inKey))
            If inSelected Then aKeys.Add(Convert.ToString(inKey))
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return aKeys.Count
            End Get
        End Property
    End Class

#Region "Columns"
    Public Class GridViewColumn
        Public Property Caption As String = ""
        Public Property Name As String = ""
        Public Property Visible As Boolean = True

        <TemplateContainer(GetType(GridViewDataItemTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty)>
        Public Property HeaderTemplate As ITemplate

        Public Overrides Function ToString() As String
            Return Caption
        End Function

        Friend Overridable Sub InitHeader(ByVal inGrid As ASPxGridView, ByVal inCell As TableCell)
            If HeaderTemplate IsNot Nothing Then
                HeaderTemplate.InstantiateIn(inCell)
            Else
                inCell.Text = HttpUtility.HtmlEncode(ToString())
            End If
        End Sub

        Friend Overridable Sub InitCell(ByVal inGrid As ASPxGridView, ByVal inCell As TableCell, ByVal inIndex As Integer)
        End Sub
    End Class

    Public Class GridViewDataColumn
        Inherits GridViewColumn

        Public Property FieldName As String = ""

        <TemplateContainer(GetType(GridViewDataItemTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty)>
        Public Property DataItemTemplate As ITemplate

        Public Overrides Function ToString() As String
            Return If(Caption <> "", Caption, FieldName)
        End Function

        Friend Overrides Sub InitCell(ByVal inGrid As ASPxGridView, ByVal inCell As TableCell, ByVal inIndex As Integer)
            If DataItemTemplate IsNot Nothing Then
                Dim aContainer As New GridViewDataItemTemplateContainer(inGrid, inIndex)
                inCell.Controls.Add(aContainer)
                DataItemTemplate.InstantiateIn(aContainer)
                aContainer.DataBind()
            Else
                inCell.Text = HttpUtility.HtmlEncode(inGrid.GetDisplayText(Me, inIndex))
            End If
        End Sub
    End Class

    Public Class GridViewDataTextColumn
        Inherits GridViewDataColumn
    End Class

    Public Class GridViewDataComboBoxColumn
        Inherits GridViewDataColumn
    End Class

    Public Class GridViewDataCheckColumn
        Inherits GridViewDataColumn

        Public ReadOnly Property PropertiesCheckEdit As New CheckBoxProperties

        Friend Overrides Sub InitCell(ByVal inGrid As ASPxGridView, ByVal inCell As TableCell, ByVal inIndex As Integer)
            Dim aChecked As Boolean = Convert.ToString(inGrid.GetRowValues(inIndex, FieldName)) = Convert.ToString(PropertiesCheckEdit.ValueChecked)
            inCell.Text = "<input type=""checkbox"" disabled" & If(aChecked, " checked", "") & ">"
        End Sub
    End Class

    ''' <summary>Row selection boxes and the New / Edit / Delete row commands.</summary>
    Public Class GridViewCommandColumn
        Inherits GridViewColumn

        Public Property ShowSelectCheckbox As Boolean
        Public Property ShowNewButton As Boolean
        Public Property ShowEditButton As Boolean
        Public Property ShowDeleteButton As Boolean

        Friend Overrides Sub InitHeader(ByVal inGrid As ASPxGridView, ByVal inCell As TableCell)
            MyBase.InitHeader(inGrid, inCell)
            If ShowNewButton Then inCell.Controls.Add(inGrid.CommandLink("New", "New"))
        End Sub

        Friend Overrides Sub InitCell(ByVal inGrid As ASPxGridView, ByVal inCell As TableCell, ByVal inIndex As Integer)
            If ShowSelectCheckbox Then
                Dim aKey As String = Convert.ToString(inGrid.GetRowValues(inIndex, inGrid.KeyFieldName))
                inCell.Controls.Add(New LiteralControl("<input type=""checkbox"" name=""" & inGrid.UniqueID & "$sel"" value=""" & HttpUtility.HtmlAttributeEncode(aKey) & """" & If(inGrid.SelectedKeys.Contains(aKey), " checked", "") & ">"))
            End If
            If ShowEditButton Then inCell.Controls.Add(inGrid.CommandLink("Edit", "Edit|" & inIndex))
            If ShowDeleteButton Then inCell.Controls.Add(inGrid.CommandLink("Delete", "Delete|" & inIndex))
        End Sub
    End Class

    Public Class GridViewCommandColumnCustomButton
        Public Property ID As String
        Public Property Text As String
    End Class

    Public Class GridViewColumnCollection
        Inherits Collection(Of GridViewColumn)

        ''' <summary>The column of that name, field name or caption.</summary>
        Default Public Overloads ReadOnly Property Item(ByVal inName As String) As GridViewColumn
            Get
                Return Me.FirstOrDefault(Function(c) c.Name = inName OrElse (TypeOf c Is GridViewDataColumn AndAlso CType(c, GridViewDataColumn).FieldName = inName) OrElse c.Caption = inName)
            End Get
        End Property
    End Class

    Public Class GridViewDataItemTemplateContainer
        Inherits Control
        Implements INamingContainer, IDataItemContainer
        Private ReadOnly aGrid As ASPxGridView
        Private ReadOnly aIndex As Integer

        Friend Sub New(ByVal inGrid As ASPxGridView, ByVal inIndex As Integer)
            aGrid = inGrid
            aIndex = inIndex
        End Sub

        Public ReadOnly Property Grid As ASPxGridView
            Get
                Return aGrid
            End Get
        End Property

        Public ReadOnly Property VisibleIndex As Integer Implements IDataItemContainer.DisplayIndex
            Get
                Return aIndex
            End Get
        End Property

        Public ReadOnly Property ItemIndex As Integer Implements IDataItemContainer.DataItemIndex
            Get
                Return aIndex
            End Get
        End Property

        Public ReadOnly Property DataItem As Object Implements IDataItemContainer.DataItem
            Get
                Return If(aIndex < 0, Nothing, aGrid.BoundData.DefaultView(aIndex))
            End Get
        End Property
    End Class

    Public Class GridViewEditFormTemplateContainer
        Inherits GridViewDataItemTemplateContainer

        Friend Sub New(ByVal inGrid As ASPxGridView, ByVal inIndex As Integer)
            MyBase.New(inGrid, inIndex)
        End Sub
    End Class
#End Region

#Region "Event arguments"
    Public Class ASPxGridViewAfterPerformCallbackEventArgs
        Inherits EventArgs
    End Class

    Public Class ASPxGridViewCustomCallbackEventArgs
        Inherits EventArgs

        Public Sub New(ByVal inParameters As String)
            Parameters = inParameters
        End Sub

        Public ReadOnly Property Parameters As String
    End Class

    Public Class ASPxGridViewColumnDisplayTextEventArgs
        Inherits EventArgs
        Private ReadOnly aGrid As ASPxGridView

        Friend Sub New(ByVal inGrid As ASPxGridView, ByVal inColumn As GridViewDataColumn, ByVal inIndex As Integer, ByVal inValue As Object, ByVal inText As String)
            aGrid = inGrid
            Column = inColumn
            VisibleIndex = inIndex
            Value = inValue
            DisplayText = inText
        End Sub

        Public ReadOnly Property Column As GridViewDataColumn
        Public ReadOnly Property VisibleIndex As Integer
        Public ReadOnly Property Value As Object
        Public Property DisplayText As String

        Public Function GetFieldValue(ByVal inFieldName As String) As Object
            Return aGrid.GetRowValues(VisibleIndex, inFieldName)
        End Function
    End Class

    Public Class ASPxGridViewEditorEventArgs
        Inherits EventArgs

        Public Sub New(ByVal inColumn As GridViewDataColumn, ByVal inEditor As WebControl, ByVal inValue As Object)
            Column = inColumn
            Editor = inEditor
            Value = inValue
        End Sub

        Public ReadOnly Property Column As GridViewDataColumn
        Public ReadOnly Property Editor As WebControl
        Public ReadOnly Property Value As Object
    End Class

    Public Class ASPxGridViewEditFormEventArgs
        Inherits EventArgs
    End Class
#End Region

    <ParseChildren(True), PersistChildren(False)>
    Public Class ASPxGridView
        Inherits WebControl
        Implements INamingContainer, IPostBackEventHandler, IPostBackDataHandler

        Friend BoundData As DataTable
        Friend ReadOnly SelectedKeys As New List(Of String)
        Private aEditIndex As Integer = -1
        Private aNewRow As Boolean
        Private aEditError As String = ""
        Private aEditors As New Dictionary(Of String, WebControl)
        Private aEditForm As Control
        Private aLastEditForm As Control

        Public Event AfterPerformCallback(ByVal sender As Object, ByVal e As ASPxGridViewAfterPerformCallbackEventArgs)
        Public Event CustomCallback(ByVal sender As Object, ByVal e As ASPxGridViewCustomCallbackEventArgs)
        Public Event CustomColumnDisplayText(ByVal sender As Object, ByVal e As ASPxGridViewColumnDisplayTextEventArgs)
        Public Event RowDeleting(ByVal sender As Object, ByVal e As ASPxDataDeletingEventArgs)
        Public Event RowInserting(ByVal sender As Object, ByVal e As ASPxDataInsertingEventArgs)
        Public Event RowUpdating(ByVal sender As Object, ByVal e As ASPxDataUpdatingEventArgs)
        Public Event CancelRowEditing(ByVal sender As Object, ByVal e As ASPxStartRowEditingEventArgs)
        Public Event CellEditorInitialize(ByVal sender As Object, ByVal e As ASPxGridViewEditorEventArgs)
        Public Event AutoFilterCellEditorInitialize(ByVal sender As Object, ByVal e As ASPxGridViewEditorEventArgs)
        Public Event HtmlEditFormCreated(ByVal sender As Object, ByVal e As ASPxGridViewEditFormEventArgs)

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Div)
        End Sub

        Public Property DataSource As Object
        Public Property ClientInstanceName As String
        Public ReadOnly Property SettingsText As New ASPxGridViewSettingsText
        Public ReadOnly Property JSProperties As New Dictionary(Of String, Object)

        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property Templates As New ASPxGridViewTemplates

        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property Columns As New GridViewColumnCollection

        Public Property KeyFieldName As String
            Get
                Return Convert.ToString(ViewState("KeyFieldName"))
            End Get
            Set(ByVal value As String)
                ViewState("KeyFieldName") = value
            End Set
        End Property

        Public ReadOnly Property Selection As GridViewSelection
            Get
                Return New GridViewSelection(SelectedKeys)
            End Get
        End Property

        Public ReadOnly Property EditingRowVisibleIndex As Integer
            Get
                Return aEditIndex
            End Get
        End Property

        ''' <summary>
        ''' MyBase.DataBind is not called, so DataBinding handlers and binding expressions on the
        ''' grid itself do not run in this stub, while the DevExpress grid raises DataBinding and
        ''' DataBound. Only a DataView or a DataTable gives rows here. Any other source, such as a
        ''' list of objects, leaves BoundData Nothing and the grid empty, whereas the DevExpress
        ''' grid binds any enumerable source.
        ''' </summary>
        Public Overrides Sub DataBind()
            If TypeOf DataSource Is DataView Then
                BoundData = CType(DataSource, DataView).ToTable()
            Else
                BoundData = TryCast(DataSource, DataTable)
            End If
            ChildControlsCreated = False
        End Sub

        Public Sub CancelEdit()
            aEditIndex = -1
            aNewRow = False
            ChildControlsCreated = False
        End Sub

#Region "Row values"
        Private ReadOnly Property RowCount As Integer
            Get
                Return If(BoundData Is Nothing, 0, BoundData.Rows.Count)
            End Get
        End Property

        ''' <summary>One value, or an array of values when more than one field is named.</summary>
        Public Function GetRowValues(ByVal visibleIndex As Integer, ByVal ParamArray fieldNames As String()) As Object
            If visibleIndex < 0 OrElse visibleIndex >= RowCount Then Return Nothing
            Dim aRow As DataRow = BoundData.Rows(visibleIndex)
            Dim aValues As Object() = fieldNames.Select(Function(f) If(BoundData.Columns.Contains(f), aRow(f), Nothing)).ToArray()
            Return If(aValues.Length = 1, aValues(0), aValues)
        End Function

        ''' <summary>
        ''' In this stub this returns every bound row, because it has no paging; in the DevExpress
        ''' grid it returns only the rows of the page shown.
        ''' </summary>
        Public Function GetCurrentPageRowValues(ByVal ParamArray fieldNames As String()) As List(Of Object)
            Return Enumerable.Range(0, RowCount).Select(Function(i) GetRowValues(i, fieldNames)).ToList()
        End Function

        Public Function GetSelectedFieldValues(ByVal ParamArray fieldNames As String()) As List(Of Object)
            Return Enumerable.Range(0, RowCount).Where(Function(i) SelectedKeys.Contains(Convert.ToString(GetRowValues(i, KeyFieldName)))).Select(Function(i) GetRowValues(i, fieldNames)).ToList()
        End Function

        Friend Function GetDisplayText(ByVal inColumn As GridViewDataColumn, ByVal inIndex As Integer) As String
            Dim aValue As Object = GetRowValues(inIndex, inColumn.FieldName)
            Dim e As New ASPxGridViewColumnDisplayTextEventArgs(Me, inColumn, inIndex, aValue, If(IsDBNull(aValue), "", Convert.ToString(aValue)))
            RaiseEvent CustomColumnDisplayText(Me, e)
            Return e.DisplayText
        End Function

        Private Function GetValues(ByVal inIndex As Integer) As OrderedDictionary
            Dim aValues As New OrderedDictionary
            For Each c As DataColumn In BoundData.Columns
                aValues(c.ColumnName) = BoundData.Rows(inIndex)(c)
            Next
            Return aValues
        End Function

        Private ReadOnly Property VisibleColumns As List(Of GridViewColumn)
            Get
                If Columns.Count = 0 AndAlso BoundData IsNot Nothing Then
                    Return BoundData.Columns.Cast(Of DataColumn).Select(Function(c) CType(New GridViewDataTextColumn With {.FieldName = c.ColumnName}, GridViewColumn)).ToList()
                End If
                Return Columns.Where(Function(c) c.Visible).ToList()
            End Get
        End Property

        ''' <summary>The header and the display text of the rows, as exported.</summary>
        Friend Function ExportRows(ByVal inSelectedOnly As Boolean) As List(Of String())
            Dim aCols = VisibleColumns.OfType(Of GridViewDataColumn).Where(Function(c) c.FieldName <> "").ToList()
            Dim aRows As New List(Of String()) From {aCols.Select(Function(c) c.ToString()).ToArray()}
            For i As Integer = 0 To RowCount - 1
                If Not inSelectedOnly OrElse SelectedKeys.Contains(Convert.ToString(GetRowValues(i, KeyFieldName))) Then
                    Dim aIndex As Integer = i
                    aRows.Add(aCols.Select(Function(c) GetDisplayText(c, aIndex)).ToArray())
                End If
            Next
            Return aRows
        End Function
#End Region

#Region "Rendering"
        Friend Function CommandLink(ByVal inText As String, ByVal inArgument As String) As Control
            Return New LiteralControl(" <a href=""javascript:" & HttpUtility.HtmlAttributeEncode(Page.ClientScript.GetPostBackEventReference(Me, inArgument)) & """>" & inText & "</a>")
        End Function

        Public Function FindEditFormTemplateControl(ByVal id As String) As Control
            EnsureChildControls()
            Return If(aEditForm Is Nothing, Nothing, aEditForm.FindControl(id))
        End Function

        Protected Overrides Sub CreateChildControls()
            Controls.Clear()
            aEditors.Clear()
            aLastEditForm = aEditForm
            aEditForm = Nothing
            Dim aTable As New Table With {.GridLines = GridLines.Both, .CellPadding = 3}
            Controls.Add(aTable)
            Dim aCols = VisibleColumns
            Dim aHeader As New TableHeaderRow
            aTable.Rows.Add(aHeader)
            For Each c In aCols
                Dim aCell As New TableHeaderCell
                aHeader.Cells.Add(aCell)
                c.InitHeader(Me, aCell)
            Next
            If aNewRow Then AddEditRow(aTable, aCols, -1)
            If RowCount = 0 Then
                Dim aRow As New TableRow
                aRow.Cells.Add(New TableCell With {.ColumnSpan = Math.Max(1, aCols.Count), .Text = HttpUtility.HtmlEncode(SettingsText.EmptyDataRow)})
                aTable.Rows.Add(aRow)
            End If
            For i As Integer = 0 To RowCount - 1
                If i = aEditIndex Then
                    AddEditRow(aTable, aCols, i)
                Else
                    Dim aRow As New TableRow
                    aTable.Rows.Add(aRow)
                    For Each c In aCols
                        Dim aCell As New TableCell
                        aRow.Cells.Add(aCell)
                        c.InitCell(Me, aCell, i)
                    Next
                End If
            Next
        End Sub

        ''' <summary>The edit form template, or an editor per data column, with Update and Cancel.</summary>
        Private Sub AddEditRow(ByVal inTable As Table, ByVal inCols As List(Of GridViewColumn), ByVal inIndex As Integer)
            If aEditError <> "" Then
                Dim aErrorRow As New TableRow
                aErrorRow.Cells.Add(New TableCell With {.ColumnSpan = inCols.Count, .Text = HttpUtility.HtmlEncode(aEditError)})
                inTable.Rows.Add(aErrorRow)
            End If
            Dim aRow As New TableRow
            inTable.Rows.Add(aRow)
            If Templates.EditForm IsNot Nothing Then
                Dim aCell As New TableCell With {.ColumnSpan = inCols.Count}
                aRow.Cells.Add(aCell)
                ' As in DevExpress the template is instantiated once a request: a rebuild keeps its controls.
                Dim aKeep As Boolean = aLastEditForm IsNot Nothing AndAlso CType(aLastEditForm, GridViewEditFormTemplateContainer).ItemIndex = inIndex
                aEditForm = If(aKeep, aLastEditForm, New GridViewEditFormTemplateContainer(Me, inIndex) With {.ID = "EditForm"})
                aCell.Controls.Add(aEditForm)
                If Not aKeep Then Templates.EditForm.InstantiateIn(aEditForm)
                aCell.Controls.Add(CommandLink("Update", "Update"))
                aCell.Controls.Add(CommandLink("Cancel", "Cancel"))
                If Not aKeep Then RaiseEvent HtmlEditFormCreated(Me, New ASPxGridViewEditFormEventArgs)
                Return
            End If
            For Each c In inCols
                Dim aCell As New TableCell
                aRow.Cells.Add(aCell)
                Dim aCol = TryCast(c, GridViewDataColumn)
                If aCol IsNot Nothing AndAlso aCol.FieldName <> "" Then
                    Dim aValue As Object = GetRowValues(inIndex, aCol.FieldName)
                    Dim aEditor As WebControl
                    If TypeOf aCol Is GridViewDataComboBoxColumn Then
                        aEditor = New ASPxComboBox
                    Else
                        aEditor = New ASPxTextBox With {.Text = If(IsDBNull(aValue), "", Convert.ToString(aValue))}
                    End If
                    aEditor.ID = "Edit" & aEditors.Count
                    aCell.Controls.Add(aEditor)
                    aEditors(aCol.FieldName) = aEditor
                    RaiseEvent CellEditorInitialize(Me, New ASPxGridViewEditorEventArgs(aCol, aEditor, aValue))
                    If TypeOf aEditor Is ASPxComboBox Then CType(aEditor, ASPxComboBox).Value = aValue
                ElseIf TypeOf c Is GridViewCommandColumn Then
                    aCell.Controls.Add(CommandLink("Update", "Update"))
                    aCell.Controls.Add(CommandLink("Cancel", "Cancel"))
                End If
            Next
        End Sub

        Protected Overrides Sub OnInit(ByVal e As EventArgs)
            MyBase.OnInit(e)
            Page.RegisterRequiresPostBack(Me)
        End Sub

        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            MyBase.OnPreRender(e)
            ChildControlsCreated = False
            EnsureChildControls()
            ClientObject.Register(Me, ClientInstanceName, JSProperties, "GetSelectedRowCount:function(){return document.querySelectorAll('input[name=""" & UniqueID & "$sel""]:checked').length;}")
        End Sub
#End Region

#Region "State and postback"
        Protected Overrides Function SaveViewState() As Object
            Return New Object() {MyBase.SaveViewState(), BoundData, SelectedKeys.ToArray(), aEditIndex, aNewRow}
        End Function

        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            Dim aState As Object() = CType(savedState, Object())
            MyBase.LoadViewState(aState(0))
            BoundData = CType(aState(1), DataTable)
            SelectedKeys.AddRange(CType(aState(2), String()))
            aEditIndex = CInt(aState(3))
            aNewRow = CBool(aState(4))
        End Sub

        ''' <summary>The posted selection boxes replace the selection of the rows shown.</summary>
        Public Function LoadPostData(ByVal postDataKey As String, ByVal postCollection As NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            If Not Columns.OfType(Of GridViewCommandColumn).Any(Function(c) c.ShowSelectCheckbox AndAlso c.Visible) Then Return False
            Dim aPosted As String() = If(postCollection(UniqueID & "$sel"), "").Split(","c)
            For i As Integer = 0 To RowCount - 1
                Dim aKey As String = Convert.ToString(GetRowValues(i, KeyFieldName))
                SelectedKeys.Remove(aKey)
                If aPosted.Contains(aKey) Then SelectedKeys.Add(aKey)
            Next
            Return False
        End Function

        Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
        End Sub

        ''' <summary>A row command (New, Edit|i, Delete|i, Update, Cancel) or a custom callback.</summary>
        Public Sub RaisePostBackEvent(ByVal eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
            Dim aParts As String() = eventArgument.Split("|"c)
            Select Case aParts(0)
                ' No InitNewRow or StartRowEditing event is raised here when a row enters edit
                ' mode, unlike the DevExpress grid, so default values for a new row cannot be
                ' supplied through such a handler.
                Case "New"
                    CancelEdit()
                    aNewRow = True
                Case "Edit"
                    CancelEdit()
                    aEditIndex = CInt(aParts(1))
                Case "Cancel"
                    RaiseEvent CancelRowEditing(Me, New ASPxStartRowEditingEventArgs(GetRowValues(aEditIndex, KeyFieldName)))
                    CancelEdit()
                Case "Delete"
                    Dim aIndex As Integer = CInt(aParts(1))
                    Dim aKeys As New OrderedDictionary From {{KeyFieldName, GetRowValues(aIndex, KeyFieldName)}}
                    RaiseEvent RowDeleting(Me, New ASPxDataDeletingEventArgs(aKeys, GetValues(aIndex)))
                Case "Update"
                    EnsureChildControls()
                    Dim aNew As New OrderedDictionary
                    For Each p In aEditors
                        aNew(p.Key) = If(TypeOf p.Value Is ASPxComboBox, CType(p.Value, ASPxComboBox).Value, CType(p.Value, TextBox).Text)
                    Next
                    ' As in DevExpress, an error from the handler keeps the edit form open and shows its text.
                    Try
                        If aNewRow Then
                            RaiseEvent RowInserting(Me, New ASPxDataInsertingEventArgs(aNew))
                        Else
                            Dim aKeys As New OrderedDictionary From {{KeyFieldName, GetRowValues(aEditIndex, KeyFieldName)}}
                            RaiseEvent RowUpdating(Me, New ASPxDataUpdatingEventArgs(aKeys, GetValues(aEditIndex), aNew))
                        End If
                    Catch ex As Exception
                        aEditError = ex.Message
                    End Try
                Case Else
                    RaiseEvent CustomCallback(Me, New ASPxGridViewCustomCallbackEventArgs(eventArgument))
            End Select
            RaiseEvent AfterPerformCallback(Me, New ASPxGridViewAfterPerformCallbackEventArgs)
        End Sub
#End Region
    End Class

End Namespace

Namespace DevExpress.Web.ASPxGridView.Export

    Public Enum GridViewExportedRowType
        All
        Selected
    End Enum

    ''' <summary>Writes the rows of the grid named by GridViewID, as shown, to the response.</summary>
    Public Class ASPxGridViewExporter
        Inherits Control

        Public Property GridViewID As String
        Public Property FileName As String = "export"
        Public Property ExportedRowType As GridViewExportedRowType = GridViewExportedRowType.All

        Private Function GetRows() As List(Of String())
            Dim aGrid As ASPxGridView = CType(NamingContainer.FindControl(GridViewID), ASPxGridView)
            Return aGrid.ExportRows(ExportedRowType = GridViewExportedRowType.Selected)
        End Function

        Public Sub WriteCsvToResponse()
            WriteCsvToResponse(New DevExpress.XtraPrinting.CsvExportOptions)
        End Sub

        Public Sub WriteCsvToResponse(ByVal inOptions As DevExpress.XtraPrinting.CsvExportOptions)
            Dim aText As New Text.StringBuilder
            For Each aRow In GetRows()
                aText.AppendLine(String.Join(inOptions.Separator, aRow.Select(Function(v) inOptions.Quote(v))))
            Next
            WriteToResponse(inOptions.Encoding.GetPreamble().Concat(inOptions.Encoding.GetBytes(aText.ToString())).ToArray(), "text/csv", "csv")
        End Sub

        ''' <summary>
        ''' Each cell is only the exported display text, placed in a landscape A4 table, so the
        ''' column widths, styles and other formatting that the DevExpress exporter carries over
        ''' from the grid are not kept in this stub.
        ''' </summary>
        Public Sub WritePdfToResponse()
            Dim aRows = GetRows()
            Dim aStream As New IO.MemoryStream
            Dim aDoc As New iTextSharp.text.Document(iTextSharp.text.PageSize.A4.Rotate())
            iTextSharp.text.pdf.PdfWriter.GetInstance(aDoc, aStream)
            aDoc.Open()
            Dim aTable As New iTextSharp.text.pdf.PdfPTable(Math.Max(1, aRows(0).Length))
            For Each aRow In aRows
                For Each v In aRow
                    aTable.AddCell(v)
                Next
            Next
            aDoc.Add(aTable)
            aDoc.Close()
            WriteToResponse(aStream.ToArray(), "application/pdf", "pdf")
        End Sub

        Private Sub WriteToResponse(ByVal inBytes As Byte(), ByVal inType As String, ByVal inExt As String)
            Dim aResponse As HttpResponse = Page.Response
            aResponse.Clear()
            aResponse.ContentType = inType
            aResponse.AddHeader("Content-Disposition", "attachment; filename=""" & FileName & "." & inExt & """")
            aResponse.BinaryWrite(inBytes)
            aResponse.End()
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraPrinting

    Public Class CsvExportOptions
        Public Property Separator As String = ","
        Public Property Encoding As Text.Encoding = Text.Encoding.UTF8
        Public Property QuoteStringsWithSeparators As Boolean = True

        Friend Function Quote(ByVal inValue As String) As String
            If QuoteStringsWithSeparators AndAlso (inValue.Contains(Separator) OrElse inValue.Contains("""") OrElse inValue.Contains(vbLf)) Then
                Return """" & inValue.Replace("""", """""") & """"
            End If
            Return inValue
        End Function
    End Class

End Namespace
