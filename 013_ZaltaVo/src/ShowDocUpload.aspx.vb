Imports System.Web.UI
Imports FlWeb

Public Class ShowDocUpload
    Inherits System.Web.UI.Page

    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The current-user check runs before any file path is built from the request.
        LoginMgr.CheckCurUser(Session, Response, IsCallback)
        Dim filename As String = Request("filename")
        Dim uploadPath As String = FlShared.UtilElleVia.GetFileUploadPath
        ' The path is built by plain concatenation, so a filename with .. segments can resolve
        ' outside uploadPath. That is why the check below compares resolved paths.
        Dim filePath As String = uploadPath & filename
        ' Any request whose resolved path falls outside the upload folder gets a 404, and nothing
        ' is streamed.
        If Not IsInsideFolder(uploadPath, filePath) Then
            Response.StatusCode = 404
            Return
        End If
        FlWeb.UtilDevex.StreamFile(filePath, Response)
    End Sub

    ''' <summary>
    ''' Resolves both paths to absolute form and tests, ignoring case, whether target lies under
    ''' folder. An empty or Nothing folder is treated as the current directory.
    ''' </summary>
    Private Shared Function IsInsideFolder(ByVal folder As String, ByVal target As String) As Boolean
        Dim root As String = System.IO.Path.GetFullPath(If(String.IsNullOrEmpty(folder), ".", folder))
        Dim sep As String = System.IO.Path.DirectorySeparatorChar.ToString()
        If Not root.EndsWith(sep) AndAlso Not root.EndsWith(System.IO.Path.AltDirectorySeparatorChar.ToString()) Then
            root &= sep
        End If
        Dim full As String = System.IO.Path.GetFullPath(target)
        Return full.StartsWith(root, StringComparison.OrdinalIgnoreCase)
    End Function

End Class
