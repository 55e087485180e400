Imports FlShared
Imports FlWeb

Public Class ShowFile
    Inherits System.Web.UI.Page

    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        LoginMgr.CheckCurUser(Session, Response, IsCallback)

        ' The file names are fixed here, so the request only chooses among them and never supplies
        ' any part of the path.
        Const Xls As String = "importsample.xls"
        Const Csv As String = "importsample.csv"
        Const ContentCoverpage As String = "coverpage.htm"

        ' Two sample import files come from the doc path and the cover page comes from the cover
        ' page path. Any other src value streams nothing.
        Select Case Request("src")
            Case "xls"
                FlWeb.UtilDevex.StreamFile(UtilElleVia.GetDocPath() & Xls, Response)
            Case "csv"
                FlWeb.UtilDevex.StreamFile(UtilElleVia.GetDocPath() & Csv, Response)
            Case "coverpage"
                FlWeb.UtilDevex.StreamFile(UtilElleVia.GetCoverpagePath() & ContentCoverpage, Response)
        End Select
    End Sub

End Class
