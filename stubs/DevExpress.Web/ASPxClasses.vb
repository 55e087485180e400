' Stand-in for the DevExpress ASP.NET controls, namespace DevExpress.Web.ASPxClasses: the shared
' callback members. A client callback here is an ordinary postback that carries its parameter.
Imports System.Text

Namespace DevExpress.Web.ASPxClasses

    Public Class CallbackEventArgsBase
        Inherits EventArgs
        Private ReadOnly aParameter As String

        Public Sub New(ByVal inParameter As String)
            aParameter = inParameter
        End Sub

        Public ReadOnly Property Parameter As String
            Get
                Return aParameter
            End Get
        End Property
    End Class

    Public Delegate Sub CallbackEventHandlerBase(ByVal source As Object, ByVal e As CallbackEventArgsBase)

    Public Class ASPxWebControl
        Inherits WebControl

        ''' <summary>Sends the browser to the url at the end of a callback (here a postback).</summary>
        Public Shared Sub RedirectOnCallback(ByVal url As String)
            HttpContext.Current.Response.Redirect(url)
        End Sub
    End Class

    ''' <summary>
    ''' The script object a page calls by the control's client name: PerformCallback(p) posts the
    ''' page back to the control with p; the control's JSProperties become its fields.
    ''' </summary>
    Friend Module ClientObject
        Sub Register(ByVal inControl As Control, ByVal inName As String, ByVal inProps As IDictionary(Of String, Object), Optional ByVal inMembers As String = "")
            inControl.Page.ClientScript.GetPostBackEventReference(inControl, "")
            Dim s As New StringBuilder("window['" & If(String.IsNullOrEmpty(inName), inControl.ClientID, inName) & "']={PerformCallback:function(p){__doPostBack('" & inControl.UniqueID & "',p);}")
            If inMembers <> "" Then s.Append("," & inMembers)
            If inProps IsNot Nothing Then
                For Each p In inProps
                    s.Append("," & p.Key & ":" & HttpUtility.JavaScriptStringEncode(Convert.ToString(p.Value), True))
                Next
            End If
            inControl.Page.ClientScript.RegisterStartupScript(inControl.GetType(), inControl.UniqueID, s.Append("};").ToString(), True)
        End Sub
    End Module

End Namespace
