' Shows an admin dashboard with today's received and successfully sent fax counts and the state of
' two Windows services, and lets the user start, stop or restart either service. The first page
' load stores a two-slot list of expected service states in the session and draws the fax and
' service displays. A panel callback carrying an action records the state that action should
' reach, stamps the session time and runs the action. Any other callback parameter redraws the
' service displays through Display. Display tells the client to close the panel once both services
' reach their expected states or the time limit has passed.
Imports System.Management
Imports DevExpress.Web.ASPxClasses
Imports System.ServiceProcess
Public Class Dashboard
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' One controller is reused for both services: GetSCStatus sets its ServiceName and refreshes
    ''' it before each read.
    ''' </summary>
    Private aSC As New ServiceController
    Private aFFName As String = "ElleVia"
    Private aFFAttName As String = "ElleVia Attendant"
    ''' <summary>
    ''' Each of these tables holds the last "scstatus" integer and "status" text that Display got
    ''' from GetSCStatus.
    ''' </summary>
    Private aFFHT As Hashtable
    Private aFFAttHT As Hashtable
    ''' <summary>
    ''' Passed to UtilCommon.TimeExceeded together with the action time stored in the session under
    ''' CurVar.
    ''' </summary>
    Const TimeLimit As Integer = 30
    ''' <summary>
    ''' Session keys: CurVar holds the time of the last service action, and CurState holds the list
    ''' of expected states, with slot 0 for the first service and slot 1 for the attendant.
    ''' </summary>
    Const CurVar As String = "ServiceTime"
    Const CurState As String = "ServiceState"

    ''' <summary>
    ''' The numbers match ServiceControllerStatus: Stopped 1, StartPending 2, StopPending 3, Running
    ''' 4, ContinuePending 5, PausePending 6, Paused 7.
    ''' </summary>
    Private Enum SCStatus
        Stopped = 1
        Starting
        Stopping
        Started
        Continuing
        Pausing
        Paused
    End Enum

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        LoginMgr.CheckAdminCurUser(Session, Response, Me.IsCallback)

        Try
            ' -10 marks a slot with no pending action, and Display treats that slot as already
            ' settled.
            If Not IsPostBack And Not IsCallback Then
                Dim aL As New List(Of Integer)
                aL.Add(-10)
                aL.Add(-10)
                Session(CurState) = aL

                DisplayFaxes()
                Display()
            End If
        Catch ex As Exception
            FFStatus.Text = QuaroRel.UtilCommon.GetExMessage(ex)
        End Try
    End Sub

    Sub DisplayFaxes()
        Dim aFL As New FlShared.FaxLogDB
        Dim aDT As DataTable
        Dim aDR As DataRow = CType(Session("User"), DataRow)

        Dim aEnd As DateTime
        ' The range runs from midnight today to 23:59:59 today, so both counts cover only the
        ' current calendar day.
        Dim aStart As New DateTime(Now.Year, Now.Month, Now.Day)
        aEnd = aStart.AddDays(1)
        aEnd = aEnd.AddSeconds(-1)

        aDT = aFL.GetFaxIn(aStart, aEnd, aDR)
        RcvGauge.Value = aDT.Rows.Count.ToString
        ' Only outgoing faxes with the "SUCCESS" status are counted.
        aDT = aFL.GetFaxOut(aStart, aEnd, aDR, "SUCCESS")
        SentGauge.Value = aDT.Rows.Count.ToString

    End Sub

    ''' <summary>
    ''' Maps a status onto three gauge values: 1 for missing, error, stopped or paused, 2 for any
    ''' pending state, and 3 for running.
    ''' </summary>
    Sub SetStateGauge(ByVal inStatus As Integer, ByVal inGauge As DevExpress.Web.ASPxGauges.ASPxGaugeControl)

        'stopped = 1
        'starting
        'stopping 
        'running 
        'continuing 5
        'pausing 
        'paused 7

        Select Case inStatus
            Case -2, -1, 1, 7
                'not existing, error, stopped or paused
                inGauge.Value = "1"
            Case 2, 3, 5, 6
                'starting, stopping, continuing or pausing
                inGauge.Value = "2"
            Case 4
                'running
                inGauge.Value = "3"
            Case Else
                inGauge.Value = "1"
        End Select
    End Sub

    ''' <summary>
    ''' Shows only the buttons that make sense for the state, for example Stop and Restart when
    ''' running (4) and Start when stopped or paused. States 3 and 5 and any value not listed leave
    ''' the current visibility unchanged.
    ''' </summary>
    Sub SetPics(ByVal inStatus As Integer, ByVal inStart As System.Web.UI.HtmlControls.HtmlTableCell, ByVal inStop As System.Web.UI.HtmlControls.HtmlTableCell, ByVal inRestart As System.Web.UI.HtmlControls.HtmlTableCell)

        'stopped = 1
        'starting
        'stopping 
        'running 
        'continuing 5
        'pausing 
        'paused 7

        Select Case inStatus
            Case -2, -1
                inStart.Visible = False
                inStop.Visible = False
                inRestart.Visible = False
            Case 5
                'don't change
            Case 7
                inStart.Visible = True
                inStop.Visible = False
                inRestart.Visible = False
            Case 6
                inStart.Visible = False
                inStop.Visible = False
                inRestart.Visible = False
            Case 4
                inStart.Visible = False
                inStop.Visible = True
                inRestart.Visible = True
            Case 2
                inStart.Visible = False
                inStop.Visible = False
                inRestart.Visible = False
            Case 1
                inStart.Visible = True
                inStop.Visible = False
                inRestart.Visible = False
            Case 3
                'don't change
        End Select

    End Sub

    Public Sub Display()

        aFFHT = GetSCStatus(aFFName)
        aFFAttHT = GetSCStatus(aFFAttName)
        FFStatus.Text = CStr(aFFHT("status"))
        FFAttStatus.Text = CStr(aFFAttHT("status"))
        SetStateGauge(CInt(aFFHT("scstatus")), FFGauge)
        SetStateGauge(CInt(aFFAttHT("scstatus")), FFAttGauge)
        SetPics(CInt(aFFHT("scstatus")), FFStart, FFStop, FFReStart)
        SetPics(CInt(aFFAttHT("scstatus")), FFAttStart, FFAttStop, FFAttRestart)

        ' Once the time limit has passed, the panel is told to close even if the services have not
        ' reached their expected states.
        If QuaroRel.UtilCommon.TimeExceeded(CDate(Session(CurVar)), TimeLimit) Then
            'set the time out variable if OTime msgbox
            StatusPanel.JSProperties("cpClose") = "1"
        Else
            Dim aFFOK As Boolean = False
            Dim aFFAttOK As Boolean = False

            Dim aEX As Object = Session(CurState)

            'compare state value only with non-initial value
            If aEX(0) > -10 Then
                If aEX(0) = aFFHT("scstatus") Then aFFOK = True
            Else
                aFFOK = True
            End If
            If aEX(1) > -10 Then
                If aEX(1) = aFFAttHT("scstatus") Then aFFAttOK = True
            Else
                aFFAttOK = True
            End If

            If aFFOK And aFFAttOK Then
                'set the time out variable if OTime msgbox
                StatusPanel.JSProperties("cpClose") = "1"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns an empty string for any value outside 1 to 7. Starting uses the enum name rather
    ''' than a resource string.
    ''' </summary>
    Private Function UniSCStatus(ByVal inStatus As Integer) As String
        Dim aV As String = ""

        'stopped = 1
        'starting
        'stopping 
        'running 
        'continuing 5
        'pausing 
        'paused 7

        Select Case inStatus
            Case SCStatus.Continuing
                aV = ZaltaVo.Resources.MainResource.Continuing
            Case SCStatus.Paused
                aV = ZaltaVo.Resources.MainResource.Paused
            Case SCStatus.Pausing
                aV = ZaltaVo.Resources.MainResource.Pausing
            Case SCStatus.Started
                aV = ZaltaVo.Resources.MainResource.Started
            Case SCStatus.Stopped
                aV = ZaltaVo.Resources.MainResource.Stopped
            Case SCStatus.Stopping
                aV = ZaltaVo.Resources.MainResource.Stopping
            Case SCStatus.Starting
                aV = SCStatus.Starting.ToString()
        End Select

        Return aV
    End Function


    Private Function GetSCStatus(ByVal inName As String) As Hashtable
        Dim aSCStatus As New Hashtable
        Try
            ' Because aSC is shared, the Refresh call is needed so that Status reflects the newly
            ' named service and not cached data.
            aSC.ServiceName = inName
            aSC.Refresh()
            aSCStatus("scstatus") = CInt(aSC.Status)
            aSCStatus("status") = UniSCStatus(CInt(aSC.Status))
        Catch aEx As Exception
            Dim aMsg As String = QuaroRel.UtilCommon.GetExMessage(aEx)
            ' A "does not exist" message yields -2 with the resource text, and any other failure
            ' yields -1 with the exception message, so callers can tell the two apart.
            If aMsg.Contains("does not exist") Then
                aSCStatus("scstatus") = -2
                aSCStatus("status") = ZaltaVo.Resources.MainResource.ServiceNotExist
            Else
                aSCStatus("scstatus") = -1
                aSCStatus("status") = aMsg
            End If
        End Try
        Return aSCStatus
    End Function


    ''' <summary>
    ''' The action is skipped when the service is already in, or moving towards, the target state,
    ''' or when its status is -2 or -1. In those cases aError stays empty.
    ''' </summary>
    Private Function ProcessSvc(ByVal inName As String, ByVal inAction As String) As String
        Try
            Dim aError As String = ""
            Dim aMsg As String = ""
            Dim aSCStatus As Hashtable = GetSCStatus(inName)

            Select Case inAction
                Case "start"
                    Select Case aSCStatus("scstatus")
                        ' ServiceControllerStatus members are compared by their numeric values
                        ' against the integer stored by GetSCStatus.
                        Case ServiceControllerStatus.StartPending, ServiceControllerStatus.Running, -1, -2
                        Case Else
                            aError = QuaroRel.UtilService.StartSvcWMI(inName)
                    End Select
                Case "stop"
                    Select Case aSCStatus("scstatus")
                        Case ServiceControllerStatus.Stopped, ServiceControllerStatus.StopPending, -1, -2
                        Case Else
                            aError = QuaroRel.UtilService.StopSvcWMI(inName)
                    End Select
                Case "restart"
                    Select Case aSCStatus("scstatus")
                        Case ServiceControllerStatus.Stopped, ServiceControllerStatus.StopPending, -1, -2
                        Case Else
                            aError = QuaroRel.UtilService.StopSvcWMI(inName)
                            ' Waits two seconds after the stop request before the start request is
                            ' sent.
                            Threading.Thread.Sleep(2000)
                    End Select
                    ' The start step runs when the stop returned "0" or was skipped, so a stopped
                    ' service is simply started.
                    If aError = "0" Or aError = "" Then 'start it
                        aError = QuaroRel.UtilService.StartSvcWMI(inName)
                    End If
            End Select

            If Not aError = "0" Then
                ' A nonzero code is shown by its QuaroRel.ReturnValue name.
                aMsg = [Enum].Parse(GetType(QuaroRel.ReturnValue), CStr(CInt(aError))).ToString
            Else
                aMsg = ""
            End If


            Return aMsg
        Catch ex As Exception
            Return ex.ToString
        End Try
    End Function

    Protected Sub StatusPanel_Callback(ByVal sender As Object, ByVal e As DevExpress.Web.ASPxClasses.CallbackEventArgsBase) Handles StatusPanel.Callback
        'First call of this callback, determine whether service action done by compare with last state
        'Another call of this callback, determine whether service close by referencing state array
        Dim aEX As Object
        Select Case e.Parameter
            Case "startff", "stopff", "restartff", "startffatt", "stopffatt", "restartffatt"

                ' Every action restarts the timeout window and clears the close flag, so the
                ' client keeps polling until Display sets the flag again.
                Session(CurVar) = Now 'set the time out variable
                StatusPanel.JSProperties("cpClose") = "0" 'reset status panel closing flag

                aEX = Session(CurState)
                Select Case e.Parameter
                    Case "startff"
                        ' The state the action should reach is stored before the service call.
                        ' Restart expects Started, the same as start.
                        aEX(0) = SCStatus.Started
                        ProcessSvc(aFFName, "start")
                    Case "stopff"
                        aEX(0) = SCStatus.Stopped
                        ProcessSvc(aFFName, "stop")
                    Case "restartff"
                        aEX(0) = SCStatus.Started
                        ProcessSvc(aFFName, "restart")
                    Case "startffatt"
                        aEX(1) = SCStatus.Started
                        ProcessSvc(aFFAttName, "start")
                    Case "stopffatt"
                        aEX(1) = SCStatus.Stopped
                        ProcessSvc(aFFAttName, "stop")
                    Case "restartffatt"
                        aEX(1) = SCStatus.Started
                        ProcessSvc(aFFAttName, "restart")
                End Select

                'update session last service state variable
                Session(CurState) = aEX
            Case Else
                ' Parameters other than the six actions are treated as status polls.
                Display()
        End Select

    End Sub

End Class
