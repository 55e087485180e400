' Shows admins a grid of fax modem ports and their live transmission state, refreshed by grid
' callbacks. fm_FaxStatus writes fax progress into a DataTable cached in Application("MonitorHT"),
' and Display binds a copy of it. Both sides hold MonitorLock while touching it. A per-session
' "MonitorTime" stamp tells the client through cpClose when the 120-minute viewing window has run
' out.
Imports DevExpress.Web.ASPxGridView
Imports QuaroRel
Imports FlShared
Imports FlWeb
Imports ZaltaVo.Resources
Imports FaxMan = DataTech.FaxManNet.FaxMan
Imports Modem = DataTech.FaxManNet.Modem

Public Class FMMonitor
    Inherits System.Web.UI.Page
    Private aConfigDB As New FlShared.ConfigDB
    Private aDT As DataTable    'DataTable for FM monitor
    Private aRow As DataRow
    Private aTable As String = "fl_modem"
    Private aFMMgr As New FaxmanMgr
    Private aFM As New FaxMan

    Private aModem As Modem
    ''' <summary>
    ''' Minutes a session may keep viewing, counted from the time stored in Session(CurVar).
    ''' </summary>
    Private Const TimeLimit As Integer = 120 'in minutes
    Private Const CurVar As String = "MonitorTime"
    ''' <summary>
    ''' Shared by all page instances, so the event handler and every Display serialize on the same
    ''' cached table.
    ''' </summary>
    Private Shared ReadOnly MonitorLock As New Object

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            LoginMgr.CheckAdminCurUser(Me.Session, Me.Response, Me.IsCallback)
            If Not IsPostBack And Not IsCallback Then
                ' The flag is kept in ConfigDB, so only a load that finds it unset caches the
                ' table and attaches fm_FaxStatus, then sets it.
                If Not aConfigDB.FaxStatusHanderAdded Then
                    If Application("MonitorHT") Is Nothing Then
                        Dim aDT As DataTable = aConfigDB.GetMonitor
                        Application("MonitorHT") = aDT
                    End If
                    AddHandler aFM.FaxStatus, AddressOf fm_FaxStatus
                    aConfigDB.UpdateFaxStatusHander(True)
                End If
                ' Restarts the window only once the previous one has run out, so reloading inside
                ' the window keeps its original start.
                If QuaroRel.UtilCommon.TimeExceeded(Session(CurVar), TimeLimit) Then Session(CurVar) = Now
                Display()
            End If
        Catch ex As Exception
            UtilDevex.ShowEx(Me.DataGridView, ex)
        End Try
    End Sub

    Sub Display()
        Try
            Dim aStatus As String = Localizer.FaxServiceStatus(UtilElleVia.CheckElleViaSvc)
            ' An empty status shows a copy of the live table. Any other text shows a blank grid and the
            ' error.
            If aStatus = "" Then
                Dim aMonitor As DataTable
                SyncLock MonitorLock
                    aMonitor = CType(Application("MonitorHT"), DataTable)
                    ' Copying inside the lock lets the grid bind outside it while status events
                    ' keep writing to the original.
                    If aMonitor IsNot Nothing Then aMonitor = aMonitor.Copy()
                End SyncLock
                UtilDevex.PopulateGridView(DataGridView, aMonitor, "port")
            Else
                UtilDevex.PopulateGridView(DataGridView, aConfigDB.GetBlankMonitor, "port")
                UtilDevex.ShowEx(DataGridView, MainResource.ErrorColon & aStatus)
            End If

        Catch ex As Exception
            UtilDevex.ShowEx(DataGridView, ex)
        End Try
    End Sub

    Private Sub DataGridView_CustomCallback(ByVal sender As Object, ByVal e As DevExpress.Web.ASPxGridView.ASPxGridViewCustomCallbackEventArgs) Handles DataGridView.CustomCallback
        ' The client sends "reloop" to keep viewing: it restarts the window and clears the close
        ' signal.
        If e.Parameters = "reloop" Then
            Session(CurVar) = Now
            DataGridView.JSProperties("cpClose") = "0"
        End If
    End Sub

    Private Sub DataGridView_AfterPerformCallback(ByVal sender As Object, ByVal e As DevExpress.Web.ASPxGridView.ASPxGridViewAfterPerformCallbackEventArgs) Handles DataGridView.AfterPerformCallback
        Display()
        ' Runs after every callback, so cpClose turns "1" once TimeLimit has passed, unless a
        ' reloop has reset the stamp.
        If QuaroRel.UtilCommon.TimeExceeded(Session(CurVar), TimeLimit) Then
            DataGridView.JSProperties("cpClose") = "1"
        End If
    End Sub


    Private Sub fm_FaxStatus(ByVal sender As Object, ByVal args As DataTech.FaxManNet.FaxEventArgs)
        Dim aFax As DataTech.FaxManNet.Fax = args.Fax
        Dim aHashTable As New Hashtable
        Dim Index As String = aFax.SentPort.ToString  'get the port number
        aDT = CType(Application("MonitorHT"), DataTable)
        SyncLock MonitorLock
            ' Rows.Find needs a primary key on the cached table. Events whose port has no row
            ' change nothing.
            aRow = aDT.Rows.Find(aFax.SentPort)

            If Not aRow Is Nothing Then
                ' "pos" holds the row's index, and the writes below go through that index rather
                ' than through aRow.
                Dim aIndex As Integer = CInt(aRow.Item("pos"))
                aHashTable("status") = UtilFM.GetFMFaxStatus(aFax.FaxStatus)
                If aFax.Speed = 0 Then aHashTable("speed") = "" Else aHashTable("speed") = aFax.Speed.ToString
                If aFax.TotalPages = 0 Then
                    aHashTable("percent") = ""
                    aHashTable("pagesent") = ""
                Else
                    If aFax.Log = DataTech.FaxManNet.FaxLog.RecipientRetry Then
                        aHashTable("percent") = ""
                        aHashTable("pagesent") = aFax.TotalPages.ToString
                    Else
                        ' Nothing sent yet shows blanks rather than "0%" or "1 of N".
                        If aFax.PercentageComplete = 0 And aFax.PagesSent = 0 Then
                            aHashTable("percent") = ""
                            aHashTable("pagesent") = ""
                        Else
                            aHashTable("percent") = aFax.PercentageComplete.ToString + "%"
                            ' PagesSent counts finished pages, so the page in progress is
                            ' PagesSent + 1. For example, 2 sent of 5 shows "3 of 5", and 5 of 5
                            ' stays "5 of 5".
                            If aFax.PagesSent >= aFax.TotalPages Then
                                aHashTable("pagesent") = (aFax.TotalPages).ToString + " of " + aFax.TotalPages.ToString
                            Else
                                aHashTable("pagesent") = (aFax.PagesSent + 1).ToString + " of " + aFax.TotalPages.ToString
                            End If
                        End If
                    End If
                End If
                aHashTable("faxno") = aFax.FaxNumber
                aHashTable("remoteid") = aFax.RemoteID
                ' These late-bound writes stay inside the lock, so Display never copies a
                ' half-updated row.
                Application("MonitorHT").Rows(aIndex)("status") = aHashTable("status")
                Application("MonitorHT").Rows(aIndex)("percent") = aHashTable("percent")
                Application("MonitorHT").Rows(aIndex)("pagesent") = aHashTable("pagesent")
                Application("MonitorHT").Rows(aIndex)("speed") = aHashTable("speed")
                Application("MonitorHT").Rows(aIndex)("faxno") = aHashTable("faxno")
                Application("MonitorHT").Rows(aIndex)("remoteid") = aHashTable("remoteid")
            End If
        End SyncLock
    End Sub

End Class
