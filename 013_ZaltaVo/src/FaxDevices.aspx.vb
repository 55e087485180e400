' Serves an admin page that lists fax modems from the fl_modem table in a grid, edits one modem's
' settings, deletes selected modems and auto-detects modems. A save or delete goes to two places:
' the live modem list reached through a new FaxMan instance, and the rows in the modem table. The
' edit panel callback loads a row by OID into the form, and the status panel callback saves it
' back. Auto-detection starts in DetectStatusPanel_Callback and records its progress in
' Session("detect"). Its completion handler then rewrites the whole table from the detected modems
' and refreshes the application-wide monitor state through UpdateSession.
#Region "Imports"
Imports QuaroRel
Imports FlWeb
Imports ZaltaVo.Resources
#End Region

Public Class FaxDevices
    Inherits System.Web.UI.Page


#Region "Class Variables"
    ''' <summary>
    ''' Configuration database helper used for every read and write on this page.
    ''' </summary>
    Private aConfigDB As New FlShared.ConfigDB

    ''' <summary>
    ''' Working table and row shared by the methods below; each method assigns them before using
    ''' them.
    ''' </summary>
    Private aDT As DataTable
    Private aRow As DataRow

    ''' <summary>
    ''' Every query on this page uses this table except the printer lookup in DisplayRecord, which
    ''' reads fl_printer.
    ''' </summary>
    Private aTable As String = "fl_modem"
    ''' <summary>
    ''' Assigned in SaveRecord, the delete callback and the detect callback; AutoDetect and
    ''' SaveModems use it without creating it, so it must be assigned first.
    ''' </summary>
    Private aFM As DataTech.FaxManNet.FaxMan
    Private aModem As DataTech.FaxManNet.Modem

#End Region

#Region "Page Events"
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Try
            ' Check user login status
            LoginMgr.CheckAdminCurUser(Session, Response, IsCallback)

            ' This runs on every request, including postbacks and callbacks, after the admin login
            ' check.
            Localizer.AddAutoDetectFaxDevicesPrompt(Embed)

            ' Only the first plain request fills the grid here; after a grid callback,
            ' DataGridView_AfterPerformCallback rebinds it instead.
            If Not (IsPostBack Or IsCallback) Then
                Display()
            End If

        Catch ex As Exception
            ' Any failure in the login check, prompt or display is shown in the grid rather than
            ' raised.
            UtilDevex.ShowEx(DataGridView, ex)
        End Try

    End Sub
#End Region

#Region "Basic Functions"
    ' Display list of modems 
    Public Sub Display()

        ' Rows are sorted by line and keyed on oid, the same key DisplayRecord looks up.
        Try
            ' Fill the grid view
            UtilDevex.PopulateGridView(DataGridView, aConfigDB.GetDTSort(aTable, "line"), "oid")

        Catch ex As Exception
            UtilDevex.ShowEx(DataGridView, ex)
        End Try

    End Sub

    ' Display record of the found OID in the edit GUI
    Public Sub DisplayRecord(ByVal inOID As Long)
        ' Fills the edit form from the row with the given OID. Save is hidden when the row is
        ' missing or loading fails.
        Dim aUserRow As DataRow

        Try
            ' Get the row to edit 
            aRow = aConfigDB.GetRowByOID(aTable, inOID)

            If Not aRow Is Nothing Then

                ' Populate printer list
                PrintReceivePrinterList.Items.Add("")
                PrintSendPrinterList.Items.Add("")
                aDT = aConfigDB.GetDTSort("fl_printer", "printername")
                For Each aUserRow In aDT.Rows
                    PrintReceivePrinterList.Items.Add(aUserRow("printername"))
                    PrintSendPrinterList.Items.Add(aUserRow("printername"))
                Next

                ' Port
                PortNo.Value = UtilCommon.FixNull(aRow("port"))
                Port.Text = UtilCommon.FixNull(aRow("port"))

                ' Live Events
                Send.Checked = aRow("send")

                ' The send, receive and class columns are assigned without FixNull, so a null
                ' value in any of them raises an error, and the catch below hides Save.
                Receive.Checked = aRow("receive")

                ' Caps
                Class1.Checked = aRow("class1")

                Class10.Checked = aRow("class10")

                Class2.Checked = aRow("class2")

                Class20.Checked = aRow("class20")

                Class21.Checked = aRow("class21")

                ' Init string
                InitStr.Text = CStr(aRow("init"))

                ' Backups
                BackupSend.Checked = CBool(UtilCommon.FixNull(aRow("backupsend")))
                ' The path is loaded only when backup is enabled, matching SaveRecord, which
                ' stores an empty path when it is off.
                If BackupSend.Checked Then BackupSendPath.Text = UtilCommon.FixNull(aRow("backupsendpath"))

                BackupReceive.Checked = CBool(UtilCommon.FixNull(aRow("backupreceive")))
                If BackupReceive.Checked Then BackupReceivePath.Text = UtilCommon.FixNull(aRow("backupreceivepath"))

                ' Printers and Options
                PrintReceive.Checked = CBool(UtilCommon.FixNull(aRow("printreceive")))
                PrintReceivePrinterList.SelectedItem = PrintReceivePrinterList.Items.FindByText(UtilCommon.FixNull(aRow("printreceiveprinter")))

                PrintSend.Checked = CBool(UtilCommon.FixNull(aRow("printsend")))
                PrintSendPrinterList.SelectedItem = PrintSendPrinterList.Items.FindByText(UtilCommon.FixNull(aRow("printsendprinter")))

            Else
                ' No rows found (this should not happen)
                EditStatus.Text = MainResource.NoDataReturned
                ' With no row there is nothing to save, so the button is hidden.
                SaveButton.Visible = False
            End If

        Catch ex As Exception
            UtilDevex.ShowEx(EditStatus, ex, MainResource.ErrorColon)
            SaveButton.Visible = False ' no record to save
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes the cached monitor state after every modem change so the line monitor reads the
    ''' new configuration.
    ''' </summary>
    Public Sub UpdateSession()
        ' The monitor data goes into Application state, which all sessions share, not into the
        ' user's Session.
        Application("MonitorHT") = aConfigDB.GetMonitor()
    End Sub

    ' Save results back to DB
    Public Sub SaveRecord()
        Dim aStatus As String

        Try
            ' An empty status string means the service check passed; any other text is shown in
            ' EditStatus, and nothing is changed.
            aStatus = Localizer.FaxServiceStatus(FlShared.UtilElleVia.CheckElleViaSvc())
            If aStatus = "" Then

                ' Clear close flag
                EditStatusPanel.JSProperties("cpClose") = ""

                ' A fresh FaxMan gives access to the live modem on the port held in PortNo; if no
                ' modem is on that port, only the table row is updated.
                aFM = New DataTech.FaxManNet.FaxMan
                aModem = aFM.Modems.Port(CInt(PortNo.Value))

                ' Update the underlying modem
                If Not aModem Is Nothing Then

                    ' Live Events
                    aModem.Send = Send.Checked
                    aModem.Receive = Receive.Checked

                    ' Caps
                    aModem.IsClass1 = Class1.Checked
                    aModem.IsClass10 = Class10.Checked
                    aModem.IsClass2 = Class2.Checked
                    aModem.IsClass20 = Class20.Checked
                    aModem.IsClass21 = Class21.Checked

                    ' InitStr
                    aModem.Init = Trim(InitStr.Text)

                    ' This pushes the new settings to the modem before the row is written, so an
                    ' error here goes to the catch and skips the table update.
                    aModem.Update()

                End If

                ' The row is found by port, not by OID; if no row has that port, the table is left
                ' unchanged but cpClose is still set to "1".
                aDT = aConfigDB.GetKeyDT(aTable, "port", PortNo.Value)
                If aDT.Rows.Count > 0 Then

                    ' Only the first matching row is edited.
                    aRow = aDT.Rows(0)
                    aRow.BeginEdit()

                    ' Live Events
                    aRow("send") = Send.Checked
                    aRow("receive") = Receive.Checked

                    ' Caps
                    aRow("class1") = Class1.Checked
                    aRow("class10") = Class10.Checked
                    aRow("class2") = Class2.Checked
                    aRow("class20") = Class20.Checked
                    aRow("class21") = Class21.Checked

                    ' Init string
                    aRow("init") = Trim(InitStr.Text)

                    ' Backups
                    aRow("backupsend") = BackupSend.Checked
                    ' A path or printer is stored only while its option is on; otherwise an empty
                    ' string replaces it, so no stale value stays behind.
                    If BackupSend.Checked Then
                        aRow("backupsendpath") = Trim(BackupSendPath.Text)
                    Else
                        aRow("backupsendpath") = ""
                    End If

                    aRow("backupreceive") = BackupReceive.Checked
                    If BackupReceive.Checked Then
                        aRow("backupreceivepath") = Trim(BackupReceivePath.Text)
                    Else
                        aRow("backupreceivepath") = ""
                    End If

                    ' Printers and Options
                    aRow("printreceive") = PrintReceive.Checked
                    If PrintReceive.Checked Then
                        ' The list's text is stored, so choosing the blank entry stores an empty
                        ' printer name.
                        aRow("printreceiveprinter") = PrintReceivePrinterList.Text
                    Else
                        aRow("printreceiveprinter") = ""
                    End If
                    aRow("printsend") = PrintSend.Checked
                    If PrintSend.Checked Then
                        aRow("printsendprinter") = PrintSendPrinterList.Text
                    Else
                        aRow("printsendprinter") = ""
                    End If

                    ' The edit must end before UpdateDT so the staged values are part of the
                    ' update.
                    aRow.EndEdit()

                    ' Stage database changes are now complete
                    aConfigDB.UpdateDT(aDT)

                End If

                'Set close flag
                EditStatusPanel.JSProperties("cpClose") = "1"

                ' Save new state to the application variable
                UpdateSession()

            Else
                ' Display ellevia service error
                EditStatus.Text = aStatus
            End If

        Catch ex As Exception
            UtilDevex.ShowEx(EditStatus, ex, MainResource.ErrorColon)
        End Try
    End Sub

    Protected Sub EditPanel_Callback(ByVal source As Object, ByVal e As DevExpress.Web.ASPxClasses.CallbackEventArgsBase) Handles EditPanel.Callback
        DisplayRecord(CLng(e.Parameter))
    End Sub

    Protected Sub EditStatusPanel_Callback(ByVal source As Object, ByVal e As DevExpress.Web.ASPxClasses.CallbackEventArgsBase) Handles EditStatusPanel.Callback
        ' "clear" only resets the status text; any other parameter is treated as a save request.
        If e.Parameter = "clear" Then
            ' Clean previous status
            UtilDevex.ClearText(EditStatus)
        Else
            SaveRecord()
        End If
    End Sub

    Private Sub DataGridView_AfterPerformCallback(ByVal sender As Object, ByVal e As DevExpress.Web.ASPxGridView.ASPxGridViewAfterPerformCallbackEventArgs) Handles DataGridView.AfterPerformCallback
        ' The grid is rebound after each of its callbacks, so paging, sorting, filtering and
        ' deletions show current rows.
        Display()
    End Sub

    Private Sub DataGridView_AutoFilterCellEditorInitialize(ByVal sender As Object, ByVal e As DevExpress.Web.ASPxGridView.ASPxGridViewEditorEventArgs) Handles DataGridView.AutoFilterCellEditorInitialize
        Dim editor As DevExpress.Web.ASPxEditors.ASPxComboBox
        Dim column As DevExpress.Web.ASPxGridView.GridViewDataCheckColumn

        ' For the boolean columns, the filter combo offers three choices: blank for no filter, Y
        ' for the column's checked value and N for its unchecked value, typed to match the
        ' column's value type.
        Select Case e.Column.FieldName
            Case "send", "receive", "class1", "class10", "class2", "class20", "class21"
                editor = DirectCast(e.Editor, DevExpress.Web.ASPxEditors.ASPxComboBox)
                editor.Items.Clear()
                column = DirectCast(e.Column, DevExpress.Web.ASPxGridView.GridViewDataCheckColumn)
                editor.ValueType = column.PropertiesCheckEdit.ValueType
                editor.Items.Add(String.Empty, "")
                editor.Items.Add(MainResource.Y, column.PropertiesCheckEdit.ValueChecked)
                editor.Items.Add(MainResource.N, column.PropertiesCheckEdit.ValueUnchecked)
                editor.DropDownWidth = 40
        End Select
    End Sub

    Private Sub DataGridView_CustomCallback(ByVal sender As Object, ByVal e As DevExpress.Web.ASPxGridView.ASPxGridViewCustomCallbackEventArgs) Handles DataGridView.CustomCallback

        ' Only "del" is handled. Each selected port is removed from the fax library's modem list
        ' first, and then the matching table rows are deleted.
        If e.Parameters = "del" Then

            Dim aStatus As String = Localizer.FaxServiceStatus(FlShared.UtilElleVia.CheckElleViaSvc())
            If aStatus = "" Then

                ' Delete from FaxMan 
                aFM = New DataTech.FaxManNet.FaxMan
                ' Each port value is converted with ToString and Integer.Parse, so a non-numeric
                ' value throws.
                For Each aValue As Object In DataGridView.GetSelectedFieldValues("port")
                    aFM.Modems.Remove(Integer.Parse(aValue.ToString))
                Next

                ' Delete from FaxMan DB
                aConfigDB.DeleteList(aTable, "port", UtilDevex.GetGridSelectedKeyStr(DataGridView, "port", False), "")

                ' Update gui to show the user that the selected items 
                ' have been successfully deleted.
                DataGridView.Selection.UnselectAll()
            Else
                ' Show status if there is a problem with the ElleVia Service
                UtilDevex.ShowEx(DataGridView, MainResource.ErrorColon & aStatus)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Needs aFM to be assigned, and the ModemDetectCompleted handler attached if the results are
    ''' to be saved, as DetectStatusPanel_Callback does before calling it.
    ''' </summary>
    Public Sub AutoDetect()

        ' AutoDetect and Save Modems
        aFM.Modems.AutoDetect()

    End Sub

    ''' <summary>
    ''' Empties the modem table and adds one row per modem in aFM.Modems. Backup and printer columns
    ''' are not set, so those settings from earlier rows are lost.
    ''' </summary>
    Public Sub SaveModems()

        ' Clear modems
        aConfigDB.ClearTable(aTable)

        Dim aLine As Integer = 1

        'Connect to the database 
        aDT = aConfigDB.GetEmptyDT(aTable, "oid")

        ' Populate the database
        For Each aModem In aFM.Modems

            ' Populate a row
            aRow = aDT.NewRow
            aRow.BeginEdit()

            aRow("line") = aLine

            ' Port
            aRow("port") = aModem.Port

            ' Caps
            aRow("class1") = aModem.IsClass1
            aRow("class10") = aModem.IsClass10
            aRow("class2") = aModem.IsClass2
            aRow("class20") = aModem.IsClass20
            aRow("class21") = aModem.IsClass21

            ' Live Events
            aRow("receive") = aModem.Receive
            aRow("send") = aModem.Send

            ' Init string
            aRow("init") = aModem.Init

            aRow.EndEdit()

            ' Add to table
            aDT.Rows.Add(aRow)

            aLine += 1

        Next

        ' Stage database changes are now complete
        aConfigDB.UpdateDT(aDT)

        ' Save new state to the application variable
        UpdateSession()

    End Sub

    ''' <summary>
    ''' The "detect" parameter starts detection, and any other parameter only reports the state kept
    ''' in Session("detect"). cpClose becomes "1" once detection is complete or the service check
    ''' fails.
    ''' </summary>
    Private Sub DetectStatusPanel_Callback(ByVal source As Object, ByVal e As DevExpress.Web.ASPxClasses.CallbackEventArgsBase) Handles DetectStatusPanel.Callback
        Dim aStatus As String = Localizer.FaxServiceStatus(FlShared.UtilElleVia.CheckElleViaSvc())

        If aStatus = "" Then

            If e.Parameter = "detect" Then

                ' The handler is attached and Session is set to "detect" before AutoDetect runs,
                ' so status calls report progress until the completion event sets "complete".
                aFM = New DataTech.FaxManNet.FaxMan
                ' Handle Events
                AddHandler aFM.ModemDetectCompleted, AddressOf fm_ModemDetectCompleted

                ' Set start state
                Session("detect") = "detect"

                ' Clear close flag
                DetectStatusPanel.JSProperties("cpClose") = "0"

                ' Try to AutoDetect and Save Modems
                AutoDetect()

            End If

            ' Check status
            Select Case Session("detect")
                Case "detect"
                    DetectStatus.Text = MainResource.AutoDetectInProgress
                Case "complete"
                    DetectStatus.Text = MainResource.AutoDetectCompleted
                    ' Set close flag
                    DetectStatusPanel.JSProperties("cpClose") = "1"
            End Select

        Else
            ' Display ellevia service error
            DetectStatus.Text = aStatus
            DetectStatusPanel.JSProperties("cpClose") = "1"
        End If
    End Sub

    Private Sub fm_ModemDetectCompleted(ByVal sender As Object)
        ' The guard makes the save happen once even if the event fires again; the handler then
        ' detaches itself from aFM.
        If Not (Session("detect") = "complete") Then
            ' No longer in progress
            Session("detect") = "complete"

            ' Save Modems in database
            SaveModems()

            ' Remove Handler
            RemoveHandler aFM.ModemDetectCompleted, AddressOf fm_ModemDetectCompleted
        End If
    End Sub


#End Region

End Class
