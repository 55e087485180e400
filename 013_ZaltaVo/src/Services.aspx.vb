' Lets an administrator view and control two fixed Windows services from a DevExpress grid. Every
' request, callbacks included, rebuilds a DataTable of each service's status and logon account
' through GetServiceDT. Grid callbacks start, stop or restart the selected services through WMI
' helpers. Any failure code is kept in a session list, and the next table build shows it in place
' of the status. A session timestamp is reset on each grid action and checked after the callback,
' so the client can be told when TimeLimit has passed; a separate edit panel loads and saves one
' service's logon account.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data
Imports System.Management
Imports System.ServiceProcess

Partial Public Class Services
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' One controller is shared by GetSCStatus and ProcessAction; each sets ServiceName before use,
    ''' so it points at whichever service was handled last.
    ''' </summary>
    Private aSC As New System.ServiceProcess.ServiceController
    ''' <summary>
    ''' Built in Page_Load on every request, so callback handlers see service status as it was read
    ''' at the start of that request.
    ''' </summary>
    Private aDT As DataTable
    ''' <summary>
    ''' The array index is the row oid and also the index into the session error list; the 0 To 1
    ''' loop in GetServiceDT and the two seeded error slots assume exactly these two entries.
    ''' </summary>
    Private aSvcList() As String = {"ElleVia", "ElleVia Attendant"}
    ''' <summary>
    ''' Passed to TimeExceeded together with the timestamp stored under CurVar.
    ''' </summary>
    Private Const TimeLimit As Integer = 120
    ''' <summary>
    ''' Session key holding the time of the last grid action.
    ''' </summary>
    Private Const CurVar As String = "ServiceTime"

    ''' <summary>
    ''' The numeric values match System.ServiceProcess.ServiceControllerStatus (Stopped 1 through
    ''' Paused 7), so a status cast to Integer can be compared against these members directly.
    ''' </summary>
    Private Enum SCStatus
        Continuing = 5
        Paused = 7
        Pausing = 6
        Started = 4
        Starting = 2
        Stopped = 1
        Stopping = 3
    End Enum

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            LoginMgr.CheckAdminCurUser(Session, Response, Me.IsCallback)

            If (Not IsPostBack) And (Not IsCallback) Then
                ' Runs only on the first GET and seeds one empty slot per service, so indexes 0
                ' and 1 exist; an empty string means no pending error, and later posts keep the
                ' list so errors survive between requests.
                Dim aSvcErrList As New Generic.List(Of String)
                aSvcErrList.Add("")
                aSvcErrList.Add("")
                Session("SvcErrList") = aSvcErrList
            End If

            aDT = GetServiceDT()
            If (Not IsPostBack) And (Not IsCallback) Then
                ' On first display a stale timestamp is replaced with Now; a missing session value
                ' goes through CDate as the default Date first.
                If QuaroRel.UtilCommon.TimeExceeded(CDate(Session(CurVar)), TimeLimit) Then Session(CurVar) = Now
                Display()
            End If

        Catch ex As Exception
            FlWeb.UtilDevex.ShowEx(Me.Status, ex, Resources.MainResource.ErrorColon)
        End Try
    End Sub

    ''' <summary>
    ''' Columns are added without a type, so every value is stored as a string, and later checks
    ''' such as scstatus &gt; 0 rely on late-bound numeric conversion. Only rows with a positive
    ''' scstatus get the logon account and any stored error; rows with -1 or -2 keep the lookup
    ''' message as their status.
    ''' </summary>
    Public Function GetServiceDT() As DataTable
        Dim aDT As New DataTable
        Dim aDR As DataRow

        Dim aOID As Integer
        Dim aError As String = ""
        Dim aSCStatus

        aDT.Columns.Add("oid")
        aDT.Columns.Add("servicename")
        aDT.Columns.Add("displayname")
        aDT.Columns.Add("scstatus")
        aDT.Columns.Add("status")
        aDT.Columns.Add("startname")

        '! Extract service status
        Dim aSvcErrList As Generic.List(Of String) = CType(Session("SvcErrList"), Generic.List(Of String))
        For aOID = 0 To 1
            aDR = aDT.NewRow
            aDR("oid") = aOID
            aDR("servicename") = aSvcList(aOID)
            aDR("displayname") = aSvcList(aOID)
            aSCStatus = Me.GetSCStatus(aSvcList(aOID))
            aDR("scstatus") = aSCStatus("scstatus")
            aDR("status") = aSCStatus("status")
            If aDR("scstatus") > 0 Then
                aDR("startname") = Me.GetStartName(aSvcList(aOID))
                '! Check if there has been error status from previous processing
                If aSvcErrList(aOID) <> "" Then
                    aDR("status") = aSvcErrList(aOID)
                End If
            End If
            aDT.Rows.Add(aDR)
        Next
        Return aDT
    End Function

    Public Sub Display()
        Try
            FlWeb.UtilDevex.PopulateGridView(Me.DataGridView, Me.aDT, "oid")
        Catch ex As Exception
            FlWeb.UtilDevex.ShowEx(Me.Status, ex, Resources.MainResource.ErrorColon)
        End Try
    End Sub

    ''' <summary>
    ''' A value with no matching Case, such as Starting (2), yields an empty string.
    ''' </summary>
    Private Function UniSCStatus(ByVal inStatus As Integer) As String
        Dim aStatus As String = ""
        Select Case inStatus
            Case SCStatus.Continuing
                aStatus = Resources.MainResource.Continuing
            Case SCStatus.Paused
                aStatus = Resources.MainResource.Paused
            Case SCStatus.Pausing
                aStatus = Resources.MainResource.Pausing
            Case SCStatus.Started
                aStatus = Resources.MainResource.Started
            Case SCStatus.Stopped
                aStatus = Resources.MainResource.Stopped
            Case SCStatus.Stopping
                aStatus = Resources.MainResource.Stopping
        End Select
        Return aStatus
    End Function

    ''' <summary>
    ''' Turns failures into negative codes instead of exceptions. It returns -2 when the message
    ''' says the service does not exist and -1 with the raw message otherwise, and callers use &gt;
    ''' 0 to tell a real status from these.
    ''' </summary>
    Private Function GetSCStatus(ByVal inName As String) As Hashtable
        Dim aHash As New Hashtable
        Try
            aSC.ServiceName = inName
            aSC.Refresh()
            aHash("scstatus") = CInt(aSC.Status)
            aHash("status") = UniSCStatus(aSC.Status)
        Catch ex As Exception
            Dim aMsg As String = QuaroRel.UtilCommon.GetExMessage(ex)
            ' Detection is by message text, so only messages containing this phrase map to -2.
            If aMsg.Contains("does not exist") Then
                aHash("scstatus") = -2
                aHash("status") = Resources.MainResource.ServiceNotExist
            Else
                aHash("scstatus") = -1
                aHash("status") = aMsg
            End If
        End Try
        Return aHash
    End Function

    ''' <summary>
    ''' Reads the StartName property of the service's management object. On any failure the
    ''' exception message is returned in place of the account name.
    ''' </summary>
    Protected Function GetStartName(ByVal inName As String) As String
        Dim aStartName As String
        Try
            aStartName = CStr(QuaroRel.UtilService.GetSvcMO(inName)("StartName"))

        Catch ex As Exception
            aStartName = QuaroRel.UtilCommon.GetExMessage(ex)
        End Try

        Return aStartName
    End Function

    ''' <summary>
    ''' Acts through the shared ServiceController rather than the WMI helpers; resume calls Start,
    ''' and any other action string does nothing.
    ''' </summary>
    Public Sub ProcessAction(ByVal aInName As String, ByVal aInAction As String)
        aSC.ServiceName = aInName
        Select Case aInAction
            Case "start"
                aSC.Start()
            Case "stop"
                aSC.Stop()
            Case "resume"
                aSC.Start()
        End Select
    End Sub

    ''' <summary>
    ''' Every parameter resets the timestamp and sets cpClose to 0 so the client keeps the page
    ''' open, and reloop does only that. The action cases then process the selected keys and clear
    ''' the selection.
    ''' </summary>
    Private Sub DataGridView_CustomCallback(ByVal sender As Object, ByVal e As DevExpress.Web.ASPxGridView.ASPxGridViewCustomCallbackEventArgs) Handles DataGridView.CustomCallback
        Select Case e.Parameters
            Case "reloop"
                Session(CurVar) = Now
                Me.DataGridView.JSProperties("cpClose") = "0"

            Case "startsvc"
                Session(CurVar) = Now
                Me.DataGridView.JSProperties("cpClose") = "0"
                Me.ProcessSvcList(FlWeb.UtilDevex.GetGridSelectedKeyStr(Me.DataGridView), "start")
                Me.DataGridView.Selection.UnselectAll()

            Case "stopsvc"
                Session(CurVar) = Now
                Me.DataGridView.JSProperties("cpClose") = "0"
                Me.ProcessSvcList(FlWeb.UtilDevex.GetGridSelectedKeyStr(Me.DataGridView), "stop")
                Me.DataGridView.Selection.UnselectAll()

            Case "stopstartsvc"
                Session(CurVar) = Now
                Me.DataGridView.JSProperties("cpClose") = "0"
                Me.ProcessSvcList(FlWeb.UtilDevex.GetGridSelectedKeyStr(Me.DataGridView), "stopstart")
                Me.DataGridView.Selection.UnselectAll()

        End Select

    End Sub

    ''' <summary>
    ''' The key string is placed in a DataTable filter; for example, keys 0,1 give oid IN (0,1) and
    ''' select both rows. Results go into the session error list by oid, not into aDT, so they
    ''' appear when the table is next built.
    ''' </summary>
    Private Sub ProcessSvcList(ByVal inListStr As String, ByVal inAction As String)
        Try
            Dim aDRArray As DataRow() = Me.aDT.Select("oid IN (" & inListStr & ")")
            If aDRArray.Length > 0 Then
                Dim aSvcErrList As New Generic.List(Of String)
                aSvcErrList = CType(Session("SvcErrList"), Generic.List(Of String))

                For Each aDR As DataRow In aDRArray
                    Dim aError As String = ""
                    Select Case inAction
                        Case "start"
                            ' Skips services already running or start-pending and rows with -1 or
                            ' -2; aError then stays empty and counts as success.
                            Select Case aDR("scstatus")
                                Case Is = ServiceProcess.ServiceControllerStatus.StartPending, ServiceProcess.ServiceControllerStatus.Running, -1, -2 ' Notin
                                Case Else
                                    aError = QuaroRel.UtilService.StartSvcWMI(CStr(aDR("servicename")))
                            End Select

                        Case "stop"
                            Select Case aDR("scstatus")
                                Case Is = ServiceProcess.ServiceControllerStatus.Stopped, ServiceProcess.ServiceControllerStatus.StopPending, -1, -2 ' Notin
                                Case Else
                                    aError = QuaroRel.UtilService.StopSvcWMI(CStr(aDR("servicename")))
                            End Select

                        Case "stopstart"
                            Select Case aDR("scstatus")
                                ' The stop is skipped when the service is already stopped or
                                ' stopping, leaving aError empty so the start below still runs.
                                ' Example: scstatus 4 leads to a stop returning "0", a 2000 ms
                                ' wait, then a start; any other stop code skips the start and is
                                ' reported.
                                Case Is = ServiceProcess.ServiceControllerStatus.Stopped, ServiceProcess.ServiceControllerStatus.StopPending, -1, -2 ' Notin
                                Case Else
                                    aError = QuaroRel.UtilService.StopSvcWMI(CStr(aDR("servicename")))
                                    '! Need to wait a little bit for windows to free up stop status
                                    System.Threading.Thread.Sleep(2000)
                            End Select
                            ' Start runs only when the stop step succeeded ("0") or was skipped
                            ' ("").
                            If aError = "0" Or aError = "" Then
                                aError = QuaroRel.UtilService.StartSvcWMI(CStr(aDR("servicename")))
                            End If

                    End Select

                    ' Other codes go through Enum.Parse to become a ReturnValue member name; a
                    ' number with no matching member keeps its digits as text.
                    If aError <> "0" And aError <> "" Then
                        aSvcErrList(aDR("oid")) = QuaroRel.ReturnValue.Parse(GetType(QuaroRel.ReturnValue), CInt(aError)).ToString
                    Else
                        aSvcErrList(aDR("oid")) = ""
                    End If
                Next

                ' Stored back so the next GetServiceDT shows the errors against the affected rows.
                Session("SvcErrList") = aSvcErrList

            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Runs after each grid callback: it rebinds the grid to the table built in Page_Load, then
    ''' sets cpClose to 1 once the time since the last action exceeds TimeLimit.
    ''' </summary>
    Private Sub DataGridView_AfterPerformCallback(ByVal sender As Object, ByVal e As DevExpress.Web.ASPxGridView.ASPxGridViewAfterPerformCallbackEventArgs) Handles DataGridView.AfterPerformCallback
        Me.Display()

        If QuaroRel.UtilCommon.TimeExceeded(CDate(Session(CurVar)), TimeLimit) Then
            Me.DataGridView.JSProperties("cpClose") = "1"  ' Show times up
        End If
    End Sub

    Protected Sub EditPanel_Callback(ByVal source As Object, ByVal e As DevExpress.Web.ASPxClasses.CallbackEventArgsBase) Handles EditPanel.Callback
        ' The callback parameter carries the row oid, which DisplayRecord uses as the index into
        ' aSvcList.
        Me.DisplayRecord(CLng(e.Parameter))
    End Sub

    ''' <summary>
    ''' Writes the oid to the hidden OID field for SaveRecord. Save stays hidden unless the service
    ''' exists and a non-empty start name comes back; LocalSystem selects the built-in option, and
    ''' any other name fills the account box.
    ''' </summary>
    Public Sub DisplayRecord(ByVal inOID As Long)
        Try
            Dim aSvcName As String = aSvcList(inOID)
            OID.Value = inOID.ToString
            SaveButton.Visible = False

            If aSvcName <> "" Then
                DisplayName.Text = aSvcName
                Dim aSCStatus As Hashtable = Me.GetSCStatus(aSvcName)
                If aSCStatus("scstatus") > 0 Then
                    Dim aStartName As String = Me.GetStartName(aSvcName)
                    If aStartName <> "" Then
                        If aStartName = "LocalSystem" Then
                            RadioLocalSystem.Checked = True
                            RadioAccount.Checked = False
                            AccountName.Text = ""
                        Else
                            RadioLocalSystem.Checked = False
                            RadioAccount.Checked = True
                            AccountName.Text = aStartName
                        End If
                        SaveButton.Visible = True
                    End If
                End If
            End If
        Catch ex As Exception
            FlWeb.UtilDevex.ShowEx(Me.EditStatus, ex, Resources.MainResource.ErrorColon)
            SaveButton.Visible = False
        End Try
    End Sub

    Protected Sub EditStatusPanel_Callback(ByVal source As Object, ByVal e As DevExpress.Web.ASPxClasses.CallbackEventArgsBase) Handles EditStatusPanel.Callback
        ' clear only empties the status text; any other parameter triggers a save.
        If e.Parameter = "clear" Then
            FlWeb.UtilDevex.ClearText(Me.EditStatus)

        Else
            Me.SaveRecord()
        End If
    End Sub

    Public Sub SaveRecord()
        Try
            ' Cleared first so only a "0" result tells the client to close the panel.
            EditStatusPanel.JSProperties("cpClose") = ""
            Dim aSvcName As String = aSvcList(CInt(OID.Value))
            Dim aStatus As String = ""
            If RadioLocalSystem.Checked Then
                aStatus = QuaroRel.UtilService.ChangeLogon(aSvcName, ".\LocalSystem", "")
            Else
                If AccountName.Text.Contains("\") Then
                    aStatus = QuaroRel.UtilService.ChangeLogon(aSvcName, AccountName.Text, AccountPassword.Text)
                Else
                    aStatus = QuaroRel.UtilService.ChangeLogon(aSvcName, ".\" & AccountName.Text, AccountPassword.Text)
                End If
            End If

            ' A result of 22 is shown as an invalid account, and any other non-zero code is shown
            ' as it was returned.
            Select Case aStatus
                Case "0"
                    EditStatusPanel.JSProperties("cpClose") = "1"

                Case "22"
                    EditStatus.Text = "Invalid account"

                Case Else
                    EditStatus.Text = "Error code - " & aStatus
            End Select

        Catch ex As Exception
            FlWeb.UtilDevex.ShowEx(Me.EditStatus, ex, Resources.MainResource.ErrorColon)
        End Try
    End Sub
End Class
