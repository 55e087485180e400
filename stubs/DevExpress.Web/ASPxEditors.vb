' Stand-in for the DevExpress ASP.NET editors (namespace DevExpress.Web.ASPxEditors), built on the
' WebForms controls and rendering plain HTML.
Imports System.Globalization
Imports DevExpress.Web.ASPxClasses

Namespace DevExpress.Web.ASPxEditors

    Public Class ASPxLabel
        Inherits Label
    End Class

    Public Class ASPxTextBox
        Inherits TextBox

        Public Property Password As Boolean
            Get
                Return TextMode = TextBoxMode.Password
            End Get
            Set(ByVal value As Boolean)
                TextMode = If(value, TextBoxMode.Password, TextBoxMode.SingleLine)
            End Set
        End Property
    End Class

    Public Class ASPxMemo
        Inherits TextBox

        Public Sub New()
            TextMode = TextBoxMode.MultiLine
        End Sub

        ''' <summary>Without indentation: Mono indents the text area's content, which the browser keeps as text.</summary>
        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            MyBase.Render(New HtmlTextWriter(writer.InnerWriter))
        End Sub
    End Class

    Public Class ASPxButtonEdit
        Inherits TextBox
    End Class

    ''' <summary>
    ''' The DevExpress filter control builds its expression in an interactive tree of conditions; in
    ''' this stub FilterExpression is only the text of a plain text box.
    ''' </summary>
    Public Class ASPxFilterControl
        Inherits TextBox

        Public Property FilterExpression As String
            Get
                Return Text
            End Get
            Set(ByVal value As String)
                Text = value
            End Set
        End Property
    End Class

    Public Class ASPxButton
        Inherits Button
    End Class

    Public Class ASPxCheckBox
        Inherits CheckBox

        ''' <summary>
        ''' Value always holds a Boolean in this stub, whereas the DevExpress check box returns its
        ''' ValueChecked or ValueUnchecked objects, which can be of any type.
        ''' </summary>
        Public Property Value As Object
            Get
                Return Checked
            End Get
            Set(ByVal value As Object)
                Checked = CBool(value)
            End Set
        End Property
    End Class

    Public Class ASPxRadioButton
        Inherits RadioButton
    End Class

    Public Class ASPxHyperLink
        Inherits HyperLink
    End Class

    Public Class ASPxImage
        Inherits Image
    End Class

    ''' <summary>A date box: the browser's date input, posting yyyy-MM-dd.</summary>
    Public Class ASPxDateEdit
        Inherits TextBox

        Public Sub New()
            TextMode = TextBoxMode.Date
            Attributes("type") = "date"
        End Sub

        Public Property [Date] As DateTime
            Get
                If Text.Trim() = "" Then Return DateTime.MinValue
                Return DateTime.Parse(Text, CultureInfo.InvariantCulture)
            End Get
            Set(ByVal value As DateTime)
                Text = If(value = DateTime.MinValue, "", value.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture))
            End Set
        End Property
    End Class

    Public Class CheckBoxProperties
        Public Property ValueType As Type = GetType(Boolean)
        Public Property ValueChecked As Object = True
        Public Property ValueUnchecked As Object = False
    End Class

    Public Class ListEditItem
        Friend Owner As ASPxListEdit

        Public Sub New()
        End Sub

        Public Sub New(ByVal inText As String, ByVal inValue As Object)
            Text = inText
            Value = inValue
        End Sub

        Public Property Text As String
        Public Property Value As Object

        Public Property Selected As Boolean
            Get
                Return Owner IsNot Nothing AndAlso Owner.SelectedIndexes.Contains(Owner.Items.IndexOf(Me))
            End Get
            Set(ByVal value As Boolean)
                Owner.SetSelected(Owner.Items.IndexOf(Me), value)
            End Set
        End Property
    End Class

    Public Class ListEditItemCollection
        Inherits Collection(Of ListEditItem)
        Private ReadOnly aOwner As ASPxListEdit

        Friend Sub New(ByVal inOwner As ASPxListEdit)
            aOwner = inOwner
        End Sub

        Public Overloads Function Add(ByVal inText As String) As ListEditItem
            Return Add(inText, inText)
        End Function

        Public Overloads Function Add(ByVal inText As String, ByVal inValue As Object) As ListEditItem
            Dim aItem As New ListEditItem(inText, inValue)
            Add(aItem)
            Return aItem
        End Function

        Public Function FindByText(ByVal inText As String) As ListEditItem
            Return Me.FirstOrDefault(Function(i) i.Text = inText)
        End Function

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As ListEditItem)
            item.Owner = aOwner
            MyBase.InsertItem(index, item)
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            aOwner.SelectedIndexes.Clear()
        End Sub
    End Class

    ''' <summary>
    ''' A select element over Items. It posts the indexes of the chosen items; items and selection
    ''' are kept in view state.
    ''' </summary>
    Public MustInherit Class ASPxListEdit
        Inherits WebControl
        Implements IPostBackDataHandler

        Friend ReadOnly SelectedIndexes As New List(Of Integer)
        Private ReadOnly aItems As ListEditItemCollection

        Protected Sub New()
            MyBase.New(HtmlTextWriterTag.Select)
            aItems = New ListEditItemCollection(Me)
        End Sub

        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property Items As ListEditItemCollection
            Get
                Return aItems
            End Get
        End Property

        Public Property DataSource As Object
        Public Property TextField As String
        Public Property ValueField As String
        Public Property ValueType As Type
        Public Property ClientInstanceName As String

        Friend Sub SetSelected(ByVal inIndex As Integer, ByVal inSelected As Boolean)
            If Not Multiple Then SelectedIndexes.Clear()
            SelectedIndexes.Remove(inIndex)
            If inSelected AndAlso inIndex >= 0 Then SelectedIndexes.Add(inIndex)
        End Sub

        Protected Overridable ReadOnly Property Multiple As Boolean
            Get
                Return False
            End Get
        End Property

        Public Property SelectedIndex As Integer
            Get
                Return If(SelectedIndexes.Count = 0, -1, SelectedIndexes(0))
            End Get
            Set(ByVal value As Integer)
                SelectedIndexes.Clear()
                If value >= 0 Then SelectedIndexes.Add(value)
            End Set
        End Property

        Public Property SelectedItem As ListEditItem
            Get
                Return If(SelectedIndex < 0 OrElse SelectedIndex >= Items.Count, Nothing, Items(SelectedIndex))
            End Get
            Set(ByVal value As ListEditItem)
                SelectedIndex = Items.IndexOf(value)
            End Set
        End Property

        Public Property Value As Object
            Get
                If SelectedItem Is Nothing Then Return Nothing
                If ValueType Is Nothing OrElse SelectedItem.Value Is Nothing OrElse Convert.ToString(SelectedItem.Value) = "" Then Return SelectedItem.Value
                Return Convert.ChangeType(SelectedItem.Value, ValueType)
            End Get
            Set(ByVal value As Object)
                SelectedItem = Items.FirstOrDefault(Function(i) Convert.ToString(i.Value) = Convert.ToString(value))
            End Set
        End Property

        Public Property Text As String
            Get
                Return If(SelectedItem Is Nothing, "", SelectedItem.Text)
            End Get
            Set(ByVal value As String)
                SelectedItem = Items.FindByText(value)
            End Set
        End Property

        Public Overrides Sub DataBind()
            MyBase.DataBind()
            If DataSource Is Nothing Then Return
            Items.Clear()
            Dim aSource As Object = If(TypeOf DataSource Is DataTable, CType(DataSource, DataTable).DefaultView, DataSource)
            For Each aObj As Object In CType(aSource, IEnumerable)
                Items.Add(Convert.ToString(DataBinder.GetPropertyValue(aObj, TextField)), DataBinder.GetPropertyValue(aObj, If(String.IsNullOrEmpty(ValueField), TextField, ValueField)))
            Next
        End Sub

        Protected Overrides Function SaveViewState() As Object
            Return New Object() {MyBase.SaveViewState(), Items.Select(Function(i) New Pair(i.Text, i.Value)).ToArray(), SelectedIndexes.ToArray()}
        End Function

        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            Dim aState As Object() = CType(savedState, Object())
            MyBase.LoadViewState(aState(0))
            Items.Clear()
            For Each p As Pair In CType(aState(1), Pair())
                Items.Add(CStr(p.First), p.Second)
            Next
            SelectedIndexes.AddRange(CType(aState(2), Integer()))
        End Sub

        Protected Overrides Sub AddAttributesToRender(ByVal writer As HtmlTextWriter)
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
            If Multiple Then writer.AddAttribute("multiple", "multiple")
            MyBase.AddAttributesToRender(writer)
        End Sub

        Protected Overrides Sub RenderContents(ByVal writer As HtmlTextWriter)
            For i As Integer = 0 To Items.Count - 1
                writer.Write("<option value=""" & i & """" & If(SelectedIndexes.Contains(i), " selected", "") & ">" & HttpUtility.HtmlEncode(Items(i).Text) & "</option>")
            Next
        End Sub

        Protected Overrides Sub OnInit(ByVal e As EventArgs)
            MyBase.OnInit(e)
            Page.RegisterRequiresPostBack(Me)
        End Sub

        Public Function LoadPostData(ByVal postDataKey As String, ByVal postCollection As NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            If postCollection(UniqueID & "$items") IsNot Nothing Then
                Items.Clear()
                For Each aItem As String In postCollection(UniqueID & "$items").Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
                    Items.Add(Uri.UnescapeDataString(aItem.Split("|"c)(1)), Uri.UnescapeDataString(aItem.Split("|"c)(0)))
                Next
            End If
            SelectedIndexes.Clear()
            Dim aPosted As String = postCollection(UniqueID)
            If aPosted <> "" Then SelectedIndexes.AddRange(aPosted.Split(","c).Select(Function(s) CInt(s)))
            Return False
        End Function

        ''' <summary>
        ''' This body is empty and LoadPostData always returns False, so no change event follows a
        ''' posted selection in this stub, unlike the DevExpress list editors, which raise
        ''' SelectedIndexChanged and ValueChanged.
        ''' </summary>
        Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
        End Sub
    End Class

    Public Class ASPxComboBox
        Inherits ASPxListEdit
        Implements IPostBackEventHandler

        Public Event Callback As CallbackEventHandlerBase
        Public Property DropDownWidth As Unit

        Public Sub RaisePostBackEvent(ByVal eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
            RaiseEvent Callback(Me, New CallbackEventArgsBase(eventArgument))
        End Sub

        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            MyBase.OnPreRender(e)
            Dim aValues As String = String.Join(",", Items.Select(Function(i) HttpUtility.JavaScriptStringEncode(Convert.ToString(i.Value), True)))
            ClientObject.Register(Me, ClientInstanceName, Nothing, "GetValue:function(){return [" & aValues & "][document.getElementById('" & ClientID & "').selectedIndex];}")
        End Sub
    End Class

    Public Class ASPxListBox
        Inherits ASPxListEdit

        Public Property SelectionMode As ListSelectionMode

        Protected Overrides ReadOnly Property Multiple As Boolean
            Get
                Return SelectionMode = ListSelectionMode.Multiple
            End Get
        End Property

        Public ReadOnly Property SelectedItems As List(Of ListEditItem)
            Get
                Return SelectedIndexes.Where(Function(i) i < Items.Count).Select(Function(i) Items(i)).ToList()
            End Get
        End Property

        ''' <summary>Items added or removed in the browser (client AddItem, RemoveItem) reach the server in a hidden field.</summary>
        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            MyBase.OnPreRender(e)
            Dim aFind As String = "var s=document.getElementById('" & ClientID & "'),h=document.getElementsByName('" & UniqueID & "$items')[0];"
            ClientObject.Register(Me, ClientInstanceName, Nothing, "GetSelectedIndex:function(){" & aFind & "return s.selectedIndex;}," &
                "AddItem:function(t,v){" & aFind & "s.add(new Option(t,s.options.length));h.value+=','+encodeURIComponent(v)+'|'+encodeURIComponent(t);}," &
                "RemoveItem:function(i){" & aFind & "if(i<0)return;var a=h.value.split(',').filter(function(x){return x;});a.splice(i,1);h.value=a.join(',');s.remove(i);for(i=0;i<s.options.length;i++)s.options[i].value=i;}")
        End Sub

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            MyBase.Render(writer)
            writer.Write("<input type=""hidden"" name=""" & UniqueID & "$items"" value=""" & String.Join(",", Items.Select(Function(i) Uri.EscapeDataString(Convert.ToString(i.Value)) & "|" & Uri.EscapeDataString(i.Text))) & """>")
        End Sub
    End Class

End Namespace
