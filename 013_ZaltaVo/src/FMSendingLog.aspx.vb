Imports FlShared
Imports FlWeb
Imports DevExpress.Web.ASPxGridView
Imports QuaroRel
Imports DevExpress.Web.Data
Imports DevExpress.Web.ASPxEditors
Imports System.Web.UI
Imports FlWeb.Lang

Public Class FMSendingLog
    Inherits System.Web.UI.Page

    Private aUserRow As DataRow
    Private aMgr As FaxmanMgr

    Private Const TimeLimit  As Integer = 120         ' keep a browser open for X seconds only 
    Private Const CurVar     As String = "MonitorTime"

    Sub New()
        aMgr = New FaxmanMgr
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            LoginMgr.CheckCurUser(Session, Response, IsCallback)
            aUserRow = CType(Session("User"), DataRow)
            Localizer.AddCancelFaxPrompt(Embed)

            'Initialize only the first time the page is displayed
            If Not IsPostBack And Not IsCallback Then
                Session(CurVar) = Now()

                'The control and its underlying data are initialized/populated.
                Display()
 
            End If

        Catch ex As Exception
            UtilDevex.ShowEx( DataGridView, ex)
        End Try
    End Sub

    '***************************************
    ' Populates the grid with current data. 
    Private Sub Display()
        Try
            Dim aErr As String = Localizer.FaxServiceStatus ( UtilElleVia.CheckElleViaSvc)
            If aErr = "" Then    ' { If failed don't try to read the database, may not be accessible. }
                Dim dateS As String = UtilDevex.GetDateStringSQLite( DateFrom )
                Dim dateE As String = UtilDevex.GetDateStringSQLite( DateTo)
                DataGridView.DataSource = aMgr.GetSendingFaxes(dateS, dateE, "", aUserRow)
                ' GetSelectedFieldValues("FaxId") in the "del" callback reads the selected rows by
                ' this key.
                DataGridView.KeyFieldName = "FaxId"
                DataGridView.DataBind()
            Else
                UtilDevex.ShowEx(DataGridView, Resources.MainResource.ErrorColon & aErr)
            End If
        Catch ex As Exception
            UtilDevex.ShowEx( DataGridView, ex)
        End Try
    End Sub

    '***************************************
    ' { This event happens when a client callback has completed. }
    Private Sub DataGridView_AfterPerformCallback(ByVal sender As Object, ByVal e As DevExpress.Web.ASPxGridView.ASPxGridViewAfterPerformCallbackEventArgs) Handles DataGridView.AfterPerformCallback
        Display()

        ' The start time is set only on first display and by "reloop", so grid refreshes alone do
        ' not extend it. Once TimeLimit seconds have passed, every callback reply tells the client
        ' to close.
        If QuaroRel.UtilCommon.TimeExceeded(Session(CurVar) ,TimeLimit) Then
            DataGridView.JSProperties("cpClose") = "1"
        End If

    End Sub

    '***************************************
    ' { This event happens when the client requests a custom callback. }
    Private Sub DataGridView_CustomCallback(sender As Object, e As ASPxGridViewCustomCallbackEventArgs) Handles DataGridView.CustomCallback
        Select Case e.Parameters
            Case "del"
                aMgr.CancelFaxes(DataGridView.GetSelectedFieldValues("FaxId"))
                ' Clears the selection so a later "del" does not cancel the same ids again.
                DataGridView.Selection.UnselectAll()

                ' AfterPerformCallback runs after this handler, so the grid is rebound only once
                ' the two-second pause ends.
                Threading.Thread.Sleep(2000)
            Case "reloop"
                Session(CurVar) = Now()
                ' Sends "0" back so the client sees the close flag cleared after the restart.
                DataGridView.JSProperties("cpClose") = "0"
        End Select
    End Sub

End Class
