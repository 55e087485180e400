Imports System.Web.UI
Imports FlWeb
Imports QuaroRel
Imports FlShared

Public Class ShowDocument
    Inherits System.Web.UI.Page

    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' The check sits inside the Try, so a failure here is also written out by the Catch
            ' below.
            LoginMgr.CheckCurUser(Session, Response, IsCallback)

            Dim util As New FlShared.FaxLogDB
            Dim dt As New DataTable
            Dim docid As String = Request("docid")
            Dim docsrc As String = Request("docsrc")
            Dim chAttName As String = ""
            Dim tblName As String = ""

            ' Only the values rcv and send select a table. Any other value, including a missing
            ' parameter, leaves tblName empty and yields the "Log table not found" text.
            Select Case docsrc
                Case "rcv"
                    tblName = "fl_infax"
                Case "send"
                    tblName = "fl_outfax"
            End Select
            If tblName <> "" Then
                dt = util.GetDTByOID(tblName, docid)
                If dt.Rows.Count > 0 Then
                    ' Only the first returned row is used. Its filepath column goes through
                    ' FixNull before the file is streamed.
                    FlWeb.UtilDevex.StreamFile(QuaroRel.UtilCommon.FixNull(dt.Rows(0)("filepath")), Response)
                Else
                    Response.Write("Log row not found")
                End If
            Else
                Response.Write("Log table not found")
            End If

        Catch ex As Exception
            ' Any exception, from the login check, the lookup or the streaming, is written into
            ' the response as text rather than rethrown.
            Response.Write(QuaroRel.UtilCommon.GetExMessage(ex))
        End Try
    End Sub

End Class
