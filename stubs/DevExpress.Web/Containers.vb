' Stand-in for the DevExpress ASP.NET containers and small controls (callback panel, popup,
' hidden field, navigation bar, panels, tabs, timer, gauge, upload), built on the WebForms
' controls and rendering plain HTML.
Imports DevExpress.Web.ASPxClasses

Namespace DevExpress.Web.ASPxCallbackPanel

    ''' <summary>A panel whose client PerformCallback(p) posts back and raises Callback with p.</summary>
    Public Class ASPxCallbackPanel
        Inherits Panel
        Implements IPostBackEventHandler

        Public Event Callback As CallbackEventHandlerBase
        Public Property ClientInstanceName As String
        Public ReadOnly Property JSProperties As New Dictionary(Of String, Object)

        Public Sub RaisePostBackEvent(ByVal eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
            ' A full postback raises this event, so Page.IsPostBack is True, Page.IsCallback is
            ' False and the whole page renders again. A DevExpress callback panel sets IsCallback
            ' and re-renders only the panel.
            RaiseEvent Callback(Me, New CallbackEventArgsBase(eventArgument))
        End Sub

        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            MyBase.OnPreRender(e)
            ClientObject.Register(Me, ClientInstanceName, JSProperties)
        End Sub
    End Class

End Namespace

Namespace DevExpress.Web.ASPxPopupControl

    ''' <summary>A block shown on page load or by its client Show(), hidden by Hide(); as a DevExpress
    ''' callback keeps the page, a postback keeps the popup as the browser showed it.</summary>
    Public Class ASPxPopupControl
        Inherits Panel
        Implements IPostBackDataHandler

        Public Property ClientInstanceName As String

        Public Property HeaderText As String
            Get
                Return Convert.ToString(ViewState("HeaderText"))
            End Get
            Set(ByVal value As String)
                ViewState("HeaderText") = value
            End Set
        End Property

        Public Property ShowOnPageLoad As Boolean
            Get
                Return CBool(If(ViewState("ShowOnPageLoad"), False))
            End Get
            Set(ByVal value As Boolean)
                ViewState("ShowOnPageLoad") = value
            End Set
        End Property

        Protected Overrides Sub OnInit(ByVal e As EventArgs)
            MyBase.OnInit(e)
            Page.RegisterRequiresPostBack(Me)
        End Sub

        Public Function LoadPostData(ByVal postDataKey As String, ByVal postCollection As NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            If postCollection(UniqueID & "$shown") IsNot Nothing Then ShowOnPageLoad = postCollection(UniqueID & "$shown") = "block"
            Return False
        End Function

        Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
        End Sub

        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            MyBase.OnPreRender(e)
            Dim aElement As String = "document.getElementsByName('" & UniqueID & "$shown')[0].value=document.getElementById('" & ClientID & "').style.display="
            ClientObject.Register(Me, ClientInstanceName, Nothing, "Show:function(){" & aElement & "'block';},Hide:function(){" & aElement & "'none';}")
        End Sub

        Protected Overrides Sub AddAttributesToRender(ByVal writer As HtmlTextWriter)
            MyBase.AddAttributesToRender(writer)
            ' The popup renders as a bordered block in the page flow, with no floating window or
            ' close button as the DevExpress popup has.
            writer.AddStyleAttribute("border", "1px solid")
            If Not ShowOnPageLoad Then writer.AddStyleAttribute(HtmlTextWriterStyle.Display, "none")
        End Sub

        Protected Overrides Sub RenderContents(ByVal writer As HtmlTextWriter)
            writer.Write("<div><b>" & HttpUtility.HtmlEncode(HeaderText) & "</b></div><input type=""hidden"" name=""" & UniqueID & "$shown"" value=""" & If(ShowOnPageLoad, "block", "none") & """>")
            MyBase.RenderContents(writer)
        End Sub
    End Class

    Public Class PopupControlContentControl
        Inherits Control
    End Class

End Namespace

Namespace DevExpress.Web.ASPxHiddenField

    ''' <summary>Values the server hands to the page script: Embed.Get(key).</summary>
    Public Class ASPxHiddenField
        Inherits Control
        Private aValues As New Hashtable

        Public Property ClientInstanceName As String

        Default Public Property Item(ByVal key As String) As Object
            Get
                Return aValues(key)
            End Get
            Set(ByVal value As Object)
                aValues(key) = value
            End Set
        End Property

        Public Sub Add(ByVal key As String, ByVal value As Object)
            aValues(key) = value
        End Sub

        Public Function [Get](ByVal key As String) As Object
            Return aValues(key)
        End Function

        Public Sub Remove(ByVal key As String)
            aValues.Remove(key)
        End Sub

        Public Function Contains(ByVal key As String) As Boolean
            Return aValues.ContainsKey(key)
        End Function

        Protected Overrides Function SaveViewState() As Object
            Return New Pair(MyBase.SaveViewState(), aValues)
        End Function

        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(CType(savedState, Pair).First)
            aValues = CType(CType(savedState, Pair).Second, Hashtable)
        End Sub

        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            MyBase.OnPreRender(e)
            Dim aItems = aValues.Keys.Cast(Of Object).Select(Function(k) HttpUtility.JavaScriptStringEncode(CStr(k), True) & ":" & HttpUtility.JavaScriptStringEncode(Convert.ToString(aValues(k)), True))
            ' Values reach the script as strings through Convert.ToString, and nothing reads a
            ' client Set back on postback. The DevExpress hidden field keeps value types and sends
            ' client changes to the server.
            ClientObject.Register(Me, ClientInstanceName, Nothing, "v:{" & String.Join(",", aItems) & "},Get:function(k){return this.v[k];},Set:function(k,x){this.v[k]=x;}")
        End Sub
    End Class

End Namespace

Namespace DevExpress.Web.ASPxNavBar

    Public Class NavBarItem
        Public Property Text As String
        Public Property NavigateUrl As String
        Public Property Target As String
    End Class

    Public Class NavBarItemCollection
        Inherits Collection(Of NavBarItem)
    End Class

    <ParseChildren(True)>
    Public Class NavBarGroup
        Public Property Text As String
        Public Property Expanded As Boolean = True

        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property Items As New NavBarItemCollection
    End Class

    Public Class NavBarGroupCollection
        Inherits Collection(Of NavBarGroup)
    End Class

    ''' <summary>Groups of links; a group that is not expanded shows its title only.</summary>
    <ParseChildren(True), PersistChildren(False)>
    Public Class ASPxNavBar
        Inherits WebControl

        Public Property Target As String

        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property Groups As New NavBarGroupCollection

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Div)
        End Sub

        Protected Overrides Sub RenderContents(ByVal writer As HtmlTextWriter)
            For Each g In Groups
                writer.Write("<h4>" & HttpUtility.HtmlEncode(g.Text) & "</h4>")
                ' A group with Expanded False renders none of its items, so the browser cannot
                ' open it. The DevExpress nav bar lets the user expand a group from its header.
                If g.Expanded Then
                    writer.Write("<ul>")
                    For Each i In g.Items
                        writer.Write("<li><a href=""" & HttpUtility.HtmlAttributeEncode(ResolveClientUrl(i.NavigateUrl)) & """ target=""" & HttpUtility.HtmlAttributeEncode(If(i.Target, Target)) & """>" & HttpUtility.HtmlEncode(i.Text) & "</a></li>")
                    Next
                    writer.Write("</ul>")
                End If
            Next
        End Sub
    End Class

End Namespace

Namespace DevExpress.Web.ASPxPanel
    Public Class ASPxPanel
        Inherits Panel
    End Class
End Namespace

Namespace DevExpress.Web.ASPxRoundPanel
    Public Class ASPxRoundPanel
        Inherits Panel
    End Class
End Namespace

Namespace DevExpress.Web.ASPxSplitter
    Public Class ASPxSplitter
        Inherits Panel
    End Class
End Namespace

Namespace DevExpress.Web.ASPxTabControl
    ''' <summary>
    ''' The tab and page controls render their children as one plain panel, without the tab strip or
    ''' tab pages of DevExpress.
    ''' </summary>
    Public Class ASPxTabControl
        Inherits Panel
    End Class

    Public Class ASPxPageControl
        Inherits Panel
    End Class
End Namespace

Namespace DevExpress.Web.ASPxTimer
    ''' <summary>
    ''' This timer is an empty control with no interval and no Tick event, while the DevExpress
    ''' timer raises Tick at a set interval.
    ''' </summary>
    Public Class ASPxTimer
        Inherits Control
    End Class
End Namespace

Namespace DevExpress.Web.ASPxGauges
    ''' <summary>Shows its value as text.</summary>
    Public Class ASPxGaugeControl
        Inherits Label

        Public Property Value As String
            Get
                Return Text
            End Get
            Set(ByVal value As String)
                Text = value
            End Set
        End Property
    End Class
End Namespace

Namespace DevExpress.Web.ASPxUploadControl

    Public Class UploadedFile
        Private ReadOnly aFile As HttpPostedFile

        Friend Sub New(ByVal inFile As HttpPostedFile)
            aFile = inFile
        End Sub

        Public ReadOnly Property FileName As String
            Get
                Return IO.Path.GetFileName(aFile.FileName)
            End Get
        End Property

        Public ReadOnly Property FileBytes As Byte()
            Get
                Dim aBytes(aFile.ContentLength - 1) As Byte
                aFile.InputStream.Position = 0
                aFile.InputStream.Read(aBytes, 0, aBytes.Length)
                Return aBytes
            End Get
        End Property
    End Class

    Public Class FileUploadCompleteEventArgs
        Inherits EventArgs

        Public Sub New(ByVal inFile As UploadedFile)
            UploadedFile = inFile
        End Sub

        Public ReadOnly Property UploadedFile As UploadedFile
        Public Property IsValid As Boolean = True
    End Class

    ''' <summary>A file input; its client Upload() posts the page back with the file and raises FileUploadComplete.</summary>
    Public Class ASPxUploadControl
        Inherits FileUpload

        Public Event FileUploadComplete(ByVal sender As Object, ByVal e As FileUploadCompleteEventArgs)

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            If Page.IsPostBack AndAlso Page.Request.Form("__EVENTTARGET") = UniqueID AndAlso HasFile Then RaiseEvent FileUploadComplete(Me, New FileUploadCompleteEventArgs(New UploadedFile(PostedFile)))
        End Sub

        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            MyBase.OnPreRender(e)
            ClientObject.Register(Me, Nothing, Nothing, "Upload:function(){this.PerformCallback('');}")
        End Sub
    End Class

End Namespace
