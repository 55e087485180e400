' Shows the signed-in user's pending faxes for the chosen date range in a grid and lets them
' cancel the selected ones. The first non-postback load stores a start time in the session under
' MonitorTime. Every grid callback rebinds the data and checks that time against TimeLimit,
' setting cpClose for the client. A "reloop" callback restarts the clock.
Imports DevExpress.Web
Imports QuaroRel
Imports FlShared
Imports FlWeb

Partial Public Class FMPendingLog
    Inherits System.Web.UI.Page

    Private aUserRow As DataRow
    Private aMgr As New FaxmanMgr
    ''' <summary>
    ''' Counted from the session start time; once passed, callbacks set cpClose to "1".
    ''' </summary>
    Const TimeLimit As Integer = 120    'maximum minute for viewing the page
    Const CurVar As String = "MonitorTime"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            LoginMgr.CheckCurUser(Session, Response, IsCallback)
            aUserRow = CType(Session("User"), DataRow)

            ' Add cancel prompt
            Localizer.AddCancelFaxPrompt(Embed)

            If Not IsPostBack And Not IsCallback Then
                Session(CurVar) = Now
                Display()
            End If
        Catch ex As Exception
            UtilDevex.ShowEx(DataGridView, ex)
        End Try
    End Sub

    Private Sub Display()
        Try
            Dim msg As String = Localizer.FaxServiceStatus(UtilElleVia.CheckElleViaSvc())
            ' An empty status means the fax service check passed; otherwise the grid shows the
            ' message instead of data.
            If msg = "" Then
                Dim curFrom As String = UtilDevex.GetDateStringSQLite(DateFrom)
                Dim curTo As String = UtilDevex.GetDateStringSQLite(DateTo)

                DataGridView.DataSource = aMgr.GetPendingFaxes(curFrom, curTo, "", aUserRow)
                ' FaxId must be the key so GetSelectedFieldValues in the "del" callback returns
                ' fax ids.
                DataGridView.KeyFieldName = "FaxId"
                DataGridView.DataBind()
            Else
                UtilDevex.ShowEx(DataGridView, Resources.MainResource.ErrorColon & msg)
            End If
        Catch ex As Exception
            UtilDevex.ShowEx(DataGridView, ex)
        End Try
    End Sub

    Private Sub DataGridView_AfterPerformCallback(ByVal sender As Object, ByVal e As DevExpress.Web.ASPxGridView.ASPxGridViewAfterPerformCallbackEventArgs) Handles DataGridView.AfterPerformCallback

        ' Runs after every callback, including "del", so cancelled faxes drop out of the rebound
        ' grid.
        Display()

        If QuaroRel.UtilCommon.TimeExceeded(CDate(Session(CurVar)), TimeLimit) Then
            DataGridView.JSProperties("cpClose") = "1"
        End If

    End Sub

    Private Sub DataGridView_CustomCallback(ByVal sender As Object, ByVal e As DevExpress.Web.ASPxGridView.ASPxGridViewCustomCallbackEventArgs) Handles DataGridView.CustomCallback
        Select Case e.Parameters
            Case "del"
                aMgr.CancelFaxes(DataGridView.GetSelectedFieldValues("FaxId"))
                DataGridView.Selection.UnselectAll()
                Threading.Thread.Sleep(2000)
            Case "reloop"
                Session(CurVar) = Now

                ' Clears any earlier close flag so the client keeps the page open.
                DataGridView.JSProperties("cpClose") = "0"
        End Select
    End Sub
End Class
