' Sends importsample.xls from the application's doc folder as a download, after the same session
' check the other pages use. StreamData reads the whole file into memory, then replaces the page
' output with those bytes and ends the response.
Imports System.IO
Imports System.Web
Imports ObleTo
Imports FlWeb

Partial Class ShowImportSample
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If UtilConstants.WEB_SESSION Then
            UtilCommon.aSessionUser = CType(Session.Item("User"), User)

            If UtilCommon.aSessionUser Is Nothing Then
                Response.Redirect("Out.aspx")
            End If
        End If
        ' This is not guarded by IsPostBack, so the file is streamed on every request.
        StreamData()
    End Sub

    Private Sub StreamData()
        Dim File_Name As String = "importsample.xls"
        Dim Root As String = AppDomain.CurrentDomain.BaseDirectory & "doc\"
        Dim fileData As Byte() = Nothing

        ' FileMode.Open throws if the file is missing, and the exception is not caught here.
        Dim fs As System.IO.FileStream = System.IO.File.Open(Root + File_Name, IO.FileMode.Open)
        ' The buffer's upper bound is length - 1, so a 2048-byte file gives a 2048-element array.
        ReDim fileData(CType(fs.Length, Integer) - 1)
        fs.Read(fileData, 0, CInt(fs.Length))
        fs.Close()
        fs.Dispose()

        ' Clearing removes any buffered page output so that only the file bytes are sent.
        HttpContext.Current.Response.Clear()
        HttpContext.Current.Response.ContentType = "file"
        ' The attachment disposition makes the browser save the file under this name instead of
        ' displaying it.
        HttpContext.Current.Response.AddHeader("content-disposition", "attachment;filename=" + File_Name)
        HttpContext.Current.Response.Charset = ""
        HttpContext.Current.Response.BinaryWrite(fileData)
        ' Ending the response stops the page from rendering its markup after the file.
        HttpContext.Current.Response.End()
    End Sub
End Class
