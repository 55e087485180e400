Option Strict Off
Imports System
Imports System.Collections
Imports System.Data
Imports System.Web
Imports System.Web.Services
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports DevExpress.Web.ASPxClasses
Imports DevExpress.Web.ASPxEditors
Imports DevExpress.Web.ASPxTabControl
Imports DevExpress.Web.ASPxGridView
Imports DevExpress.Web.Data

Imports FlWeb
Imports FlWeb.UtilDevex
Imports ObleTo
Imports QuaroRel



Public Class TransmissionOption1
    Inherits System.Web.UI.Page

    Dim aTransmissionMgr As New TransmissionOptionMgr
    ''' <summary>
    ''' Keyed by the same column names that DisplayRecords reads; the two click handlers that save
    ''' create it before filling it, because PopulateTransmissionOption assigns into it and fails on
    ''' Nothing.
    ''' </summary>
    Dim aTransmissionOption As Hashtable
    Dim aTransList As Collection
    Dim aMailServerInfoMgr As New MailServerInfoMgr
    Dim aMailServerInfo As New ServerInfo
    Dim aMailServerInfoList As Collection
    Dim aUserMgr As New UserMgr
    Dim aModemMgr As New ModemMgr
    Dim aModemList As Collection
    Dim aFiltersMgr As New FiltersMgr
    ''' <summary>
    ''' Holds the group list for the current request only, as a new page object is built each
    ''' request; HasError scans it, so UpdateBtn_Click reloads it before validating.
    ''' </summary>
    Dim aTransListDT As DataTable
    ''' <summary>
    ''' Shared scratch table and row, reused by DisplayRecords, EditUsersBtn_Click and PopulateTags,
    ''' and aRow also serves as HasError's loop variable, so any of these overwrites what the others
    ''' left there.
    ''' </summary>
    Dim aDT As DataTable
    Dim aRow As DataRow
    Dim aWordMgr As New WordMgr
    Dim aWord As Word
    Dim aWordList As Collection

    Const NO_BLANK_FIELD As String = "Please do not leave blank for Transmission Options Group Name."
    Const GROUP_LOADED_MSG As String = "Transmission Option Loaded."
    Const GROUP_ADD_MSG As String = "Transmission Options Group Added."
    Const GROUP_REMOVE_MSG As String = "Transmission Options Group Removed."
    Const GROUP_UPDATE_MSG As String = "Transmission Options Updated."
    Const GROUP_SAME_NAME As String = "Transmission Options Group Name is identical to other Group Name"

    Dim routeUser As String = ""

    ''' <summary>
    ''' When UtilConstants.WEB_SESSION is set, the page requires a session user whose role is
    ''' exactly "Admin"; Redirect with one argument ends the response, so the role test is not
    ''' reached when no user is stored.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            If UtilConstants.WEB_SESSION Then
                UtilCommon.aSessionUser = CType(Session("User"), User)
                If UtilCommon.aSessionUser Is Nothing Then
                    Response.Redirect("Out.aspx")
                End If
                If Not UtilCommon.aSessionUser.UserRole.Equals("Admin") Then
                    Response.Redirect("Out.aspx")
                End If
            End If

            ' Only the first plain request loads data; postbacks and callbacks keep the control
            ' state the client sends and reload only where a handler calls Display or
            ' DisplayRecords itself.
            If Not Page.IsPostBack And Not Page.IsCallback Then
                Display()
                DisplayRecords("")
            End If

        Catch ex As Exception
            UtilWeb.ShowEx(Status, ex)
        End Try
    End Sub

    ''' <summary>
    ''' The callback parameter is the oid of the group to delete; a group still used by an incoming
    ''' filter is kept and only a message is set. CLng on a non-numeric parameter throws, and this
    ''' handler has no Try.
    ''' </summary>
    Protected Sub TransmissionGrpNameList_Callback(ByVal source As Object, ByVal e As DevExpress.Web.ASPxClasses.CallbackEventArgsBase) Handles TransmissionGrpNameList.Callback
        If aFiltersMgr.IsInFilter(e.Parameter) Then
            Status.Text = "Transmission Group is Assigned to Incoming Filter. Please remove the assignment before deleting."
        Else
            aTransmissionMgr.RemoveTransmissionOption(CLng(e.Parameter))
        End If
        Display()
        ' Display selects the first item, and this then clears the selection so no group is chosen
        ' in the callback's response.
        TransmissionGrpNameList.SelectedIndex = -1
    End Sub

    ''' <summary>
    ''' Rebuilds the group combo from the database and selects the first entry; DisplayRecords reads
    ''' the selected item, so callers run this first whenever the list itself may have changed.
    ''' </summary>
    Protected Sub Display()
        aTransListDT = aTransmissionMgr.GetTransmissionList()
        TransmissionGrpNameList.Items.Clear()
        UtilDevex.PopulateCombo(TransmissionGrpNameList, aTransListDT, "TransmissionGpName", "oid")
        TransmissionGrpNameList.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' The client asks for a reload of the options form for the currently selected group by sending
    ''' "display"; any other parameter does nothing.
    ''' </summary>
    Protected Sub ASPxCallbackPanel1_Callback(ByVal source As Object, ByVal e As DevExpress.Web.ASPxClasses.CallbackEventArgsBase) Handles ASPxCallbackPanel1.Callback
        If e.Parameter = "display" Then
            DisplayRecords("")
        End If
    End Sub

    ''' <summary>
    ''' Prepares the name popup: "Edit" copies the selected group's name into the text box and "Add"
    ''' clears it. The mode is written to ASPxHiddenField1, removing any old key first, so HasError
    ''' and UpdateBtn_Click can read it on the next postback.
    ''' </summary>
    Protected Sub ASPxCallbackPanel2_Callback(ByVal source As Object, ByVal e As DevExpress.Web.ASPxClasses.CallbackEventArgsBase) Handles ASPxCallbackPanel2.Callback
        If e.Parameter = "Edit" Then
            TransOptionGpTBox.Text = TransmissionGrpNameList.SelectedItem.Text
            ASPxHiddenField1.Remove("DialogType")
            ASPxHiddenField1.Add("DialogType", "Edit")
        ElseIf e.Parameter = "Add" Then
            TransOptionGpTBox.Text = ""
            ASPxHiddenField1.Remove("DialogType")
            ASPxHiddenField1.Add("DialogType", "Add")
        End If
    End Sub

    ''' <summary>
    ''' Binds all five mail server lists to one server collection and the modem list, then copies
    ''' the selected group's row into the controls. StatusTxt is shown only after every step
    ''' succeeds; any exception replaces it with the error via ShowEx.
    ''' </summary>
    Protected Sub DisplayRecords(ByVal StatusTxt As String)
        Dim value As Object
        Dim ex As Exception
        Try
            'Populate Send Email MSvr combobox
            aMailServerInfoList = aMailServerInfoMgr.GetServerInfoList(1, True)
            ' Keeps the server collection in Session as well as binding it to the lists.
            Session("aMailServerInfoList") = aMailServerInfoList
            SendEmailMSvrDList.DataSource = aMailServerInfoList
            SendEmailMSvrDList.DataTextField = "ProfileName"
            SendEmailMSvrDList.DataValueField = "Oid"
            SendEmailMSvrDList.DataBind()

            'Populate Success Trans Report MSvr combobox
            SuccessTransReportMSvrDList.DataSource = aMailServerInfoList
            SuccessTransReportMSvrDList.DataTextField = "ProfileName"
            SuccessTransReportMSvrDList.DataValueField = "Oid"
            SuccessTransReportMSvrDList.DataBind()

            'Populate Send Fail Trans Report MSvr combobox
            SendFailToServerMSvrDList.DataSource = aMailServerInfoList
            SendFailToServerMSvrDList.DataTextField = "ProfileName"
            SendFailToServerMSvrDList.DataValueField = "Oid"
            SendFailToServerMSvrDList.DataBind()

            'Populate Failure Trans Report MSvr combobox
            FailureTransReportMSvrDList.DataSource = aMailServerInfoList
            FailureTransReportMSvrDList.DataTextField = "ProfileName"
            FailureTransReportMSvrDList.DataValueField = "Oid"
            FailureTransReportMSvrDList.DataBind()

            'Populate Route User MSvr combobox
            RouteUserMSvrDList.DataSource = aMailServerInfoList
            RouteUserMSvrDList.DataTextField = "ProfileName"
            RouteUserMSvrDList.DataValueField = "Oid"
            RouteUserMSvrDList.DataBind()

            'Populate ModList combobox
            aModemList = aModemMgr.GetModemList()
            ModList.DataSource = aModemList
            ModList.DataTextField = "Port"
            ModList.DataValueField = "oid"
            ModList.DataBind()

            ' The selected group's oid is passed as a string. If no row comes back, the controls
            ' and the Session template values keep whatever they already held.
            aDT = aTransmissionMgr.GetTransmissionOptionByOid(TransmissionGrpNameList.SelectedItem.Value.ToString)

            If aDT.Rows.Count > 0 Then
                aRow = aDT.Rows(0)
                TransOptionGpTBox.Text = UtilCommon.FixNull(aRow("TransmissionGpName"))
                IsDefaultCBox.Checked = CBool(aRow("IsDefault"))
                SendSMSCBox.Checked = CBool(aRow("SendSMS"))
                SendEmailCBox.Checked = CBool(aRow("SendEmail"))
                SendEmailMSvrDList.SelectedValue = UtilCommon.FixNullInteger(aRow("SendEmailMSvrOid"))
                SuccessTransReportCBox.Checked = CBool(aRow("SuccessTransReport"))
                SuccessTransReportMSvrDList.SelectedValue = UtilCommon.FixNullInteger(aRow("SuccessTransReportMSvrOid"))

                RouteUserCBox.Checked = CBool(aRow("RouteUserChk"))
                RouteUserMSvrDList.SelectedValue = UtilCommon.FixNullInteger(aRow("RouteUserMSvrOid"))
                ReplaceWordsCBox.Checked = CBool(aRow("ReplaceWordsChk"))
                SendBodyTextOnlyRadio.Checked = CBool(aRow("SendBodyTextOnly"))
                ' One column drives both radio buttons: True checks "body text only" and False
                ' checks "subject and body text".
                SendSubjectBodyTextRadio.Checked = CBool(Not (aRow("SendBodyTextOnly")))
                MessageSettingsCBox.Checked = CBool(aRow("MessageChk"))
                SubjectSettingsCBox.Checked = CBool(aRow("SubjectChk"))
                RecipientNumberCBox.Checked = CBool(aRow("RecipientChk"))
                FailureRetriesLBox.SelectedValue = UtilCommon.FixNullInteger(aRow("FailureRetries"))
                RetryHourTBox.Text = UtilCommon.FixNullInteger(aRow("RetryHour"))
                RetryMinTBox.Text = UtilCommon.FixNullInteger(aRow("RetryMin"))
                SendFailToServerCBox.Checked = CBool(aRow("SendFailToServer"))
                SendFailToServerMSvrDList.SelectedValue = UtilCommon.FixNullInteger(aRow("SendFailToServerMSvrOid"))
                FailureTransReportCBox.Checked = CBool(aRow("FailureTransReport"))
                FailureTransReportMSvrDList.SelectedValue = UtilCommon.FixNullInteger(aRow("FailureTransReportMSvrOid"))
                AutoDeleteCBox.Checked = CBool(aRow("AutoDelete"))
                ' These two fields go through CStr directly rather than FixNullInteger; CStr on a
                ' DBNull value throws, which the outer Catch reports, leaving every later field in
                ' this block unset.
                AutoDeleteHourTBox.Text = CStr(aRow("AutoDeleteHour"))
                AutoDeleteMinTBox.Text = CStr(aRow("AutoDeleteMin"))

                value = aRow("SendMethod")


                ' Late-bound comparison under Option Strict Off. Codes follow the save side in
                ' PopulateTransmissionOption: 1 checks Priority, 3 checks Designate, and anything
                ' else, for example 2, checks Rotate.
                If value = 1 Then
                    ModPriorityRadio.Checked = True
                    ModDesignateRadio.Checked = False
                    ModRotateRadio.Checked = False
                ElseIf value = 3 Then
                    ModDesignateRadio.Checked = True
                    ModPriorityRadio.Checked = False
                    ModRotateRadio.Checked = False
                Else
                    ModRotateRadio.Checked = True
                    ModDesignateRadio.Checked = False
                    ModPriorityRadio.Checked = False
                End If

                ' 14 Jan 2008 D-00039
                'Fix: open up Edit popup, message, subject and recipient have value
                'Due to Null in string. We have to convert Null to Empty String
                Session("MessageSettings") = UtilCommon.FixNull(aRow("MessageSettings"))
                ' These Session entries are the working copy that the text popup edits and
                ' PopulateTransmissionOption saves, so reloading a group discards popup edits that
                ' were never saved.
                Session("SubjectSettings") = UtilCommon.FixNull(aRow("SubjectSettings"))
                Session("RecipientSettings") = UtilCommon.FixNull(aRow("RecipientSettings"))
                'End Fix

                Try
                    ' Setting SelectedValue to a value that is not among the bound items throws;
                    ' the empty Catch keeps an unknown modem oid from stopping the rest of the
                    ' load.
                    ModList.SelectedValue = UtilCommon.FixNullInteger(aRow("SendModem"))
                Catch ex
                End Try

            End If

            Status.Text = StatusTxt
        Catch ex2 As Exception
            UtilWeb.ShowEx(Status, ex2)
        End Try
    End Sub

    ''' <summary>
    ''' Copies every option control into aTransmissionOption under the column names DisplayRecords
    ''' reads. Callers must create the table and set "oid" first, because the routing-user branch
    ''' looks the group up by that oid.
    ''' </summary>
    Protected Sub PopulateTransmissionOption()

        aTransmissionOption("IsDefault") = IsDefaultCBox.Checked()
        aTransmissionOption("SendSMS") = SendSMSCBox.Checked()
        aTransmissionOption("SendEmail") = SendEmailCBox.Checked()
        aTransmissionOption("SendEmailMSvrOid") = UtilCommon.FixSelectedInteger(SendEmailMSvrDList.SelectedValue)
        aTransmissionOption("RouteUserChk") = RouteUserCBox.Checked()
        ' Built from the routing list box when it was loaded for this group; otherwise the stored
        ' routing users are kept. Confirming the routing popup does not save anything by itself.
        If ASPxHiddenField1.Contains("RouteUserGroup") AndAlso CStr(ASPxHiddenField1.Get("RouteUserGroup")) = CStr(aTransmissionOption("oid")) Then
            aTransmissionOption("RouteUser") = GetUsersListStr()
        Else
            ' Rows(0) assumes the group still exists; if it has been deleted meanwhile the
            ' indexing throws, and the calling click handler shows that error.
            aTransmissionOption("RouteUser") = UtilCommon.FixNull(aTransmissionMgr.GetTransmissionOptionByOid(CStr(aTransmissionOption("oid"))).Rows(0)("RouteUser"))
        End If
        aTransmissionOption("RouteUserMSvrOid") = UtilCommon.FixSelectedInteger(RouteUserMSvrDList.SelectedValue)
        aTransmissionOption("SuccessTransReport") = SuccessTransReportCBox.Checked()
        aTransmissionOption("SuccessTransReportMSvrOid") = UtilCommon.FixSelectedInteger(SuccessTransReportMSvrDList.SelectedValue)
        aTransmissionOption("ReplaceWordsChk") = ReplaceWordsCBox.Checked()
        aTransmissionOption("MessageChk") = MessageSettingsCBox.Checked()
        ' These come from Session, so they are Nothing if no group row has been loaded in this
        ' session.
        aTransmissionOption("MessageSettings") = Session("MessageSettings")
        aTransmissionOption("SubjectChk") = SubjectSettingsCBox.Checked()
        aTransmissionOption("SubjectSettings") = Session("SubjectSettings")
        aTransmissionOption("RecipientChk") = RecipientNumberCBox.Checked()
        aTransmissionOption("RecipientSettings") = Session("RecipientSettings")
        aTransmissionOption("SendBodyTextOnly") = SendBodyTextOnlyRadio.Checked()
        aTransmissionOption("SendFailToServer") = SendFailToServerCBox.Checked()
        aTransmissionOption("SendFailToServerMSvrOid") = UtilCommon.FixSelectedInteger(SendFailToServerMSvrDList.SelectedValue)
        aTransmissionOption("FailureRetries") = UtilCommon.FixSelectedInteger(FailureRetriesLBox.SelectedValue)
        aTransmissionOption("FailureTransReport") = FailureTransReportCBox.Checked()
        aTransmissionOption("FailureTransReportMSvrOid") = UtilCommon.FixSelectedInteger(FailureTransReportMSvrDList.SelectedValue)
        aTransmissionOption("AutoDelete") = AutoDeleteCBox.Checked()
        ' The hour and minute text boxes are passed through FixNullInteger before storing, unlike
        ' DisplayRecords, which shows AutoDeleteHour and AutoDeleteMin with CStr.
        aTransmissionOption("AutoDeleteHour") = UtilCommon.FixNullInteger(AutoDeleteHourTBox.Text)
        aTransmissionOption("AutoDeleteMin") = UtilCommon.FixNullInteger(AutoDeleteMinTBox.Text)
        aTransmissionOption("RetryHour") = UtilCommon.FixNullInteger(RetryHourTBox.Text)
        aTransmissionOption("RetryMin") = UtilCommon.FixNullInteger(RetryMinTBox.Text)


        'SendMethod 3:Designate, 1:Priority, 2:Rotate
        If (ModPriorityRadio.Checked) Then
            aTransmissionOption("SendMethod") = 1
        ElseIf (ModRotateRadio.Checked) Then
            aTransmissionOption("SendMethod") = 2
        ElseIf (ModDesignateRadio.Checked) Then
            aTransmissionOption("SendMethod") = 3
        End If

        ' SelectedIndex is -1 when no modem is chosen, and 0 is stored for SendModem in that case.
        If (ModList.SelectedIndex > -1) Then
            aTransmissionOption("SendModem") = UtilCommon.FixNullInteger(ModList.SelectedValue)
        Else
            aTransmissionOption("SendModem") = 0
        End If


    End Sub

    ''' <summary>
    ''' Returns the first validation message, or "" when the name can be used. Input is trimmed and
    ''' both sides upper-cased, but stored names are not trimmed. Example: stored "Sales" and input
    ''' " sales " compare as "SALES" and "SALES", so Add rejects it; in Edit mode the match is
    ''' ignored when that row's Oid is the selected group, so a group may be renamed to its own name
    ''' in another case. aTransListDT must already be loaded.
    ''' </summary>
    Protected Function HasError() As String

        If (Trim(TransOptionGpTBox.Text) = "") Then
            Return "No Group Name Entered."
        End If

        For Each aRow In aTransListDT.Rows
            If (ASPxHiddenField1.Get("DialogType") = "Edit") Then
                If (aRow("TransmissionGpName").ToUpper() = Trim(TransOptionGpTBox.Text.ToUpper()) And CStr(aRow("Oid")) <> TransmissionGrpNameList.SelectedItem.Value.ToString()) Then
                    Return "Group Name Already Exists."
                End If
            Else
                If (aRow("TransmissionGpName").ToUpper() = Trim(TransOptionGpTBox.Text.ToUpper())) Then
                    Return "Group Name Already Exists."
                End If
            End If

        Next

        Return ""

    End Function

    ''' <summary>
    ''' Handles OK in the name popup. Edit renames the selected group only; Add sends a table
    ''' holding just the name, so every other option is left to AddTransmissionOption. On a
    ''' validation error the popup stays open showing PopupError; on success Display selects the
    ''' first group, so the form then shows that group rather than the one just added or renamed.
    ''' </summary>
    Protected Sub UpdateBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles UpdateBtn.Click
        Try
            aTransmissionOption = New Hashtable
            aTransListDT = aTransmissionMgr.GetTransmissionList()
            Dim result As String = HasError()
            If (result = "") Then
                If (ASPxHiddenField1.Get("DialogType") = "Edit") Then
                    aTransmissionMgr.UpdateTransmissionGroupName(CStr(TransmissionGrpNameList.SelectedItem.Value), TransOptionGpTBox.Text)
                Else
                    aTransmissionOption("TransmissionGpName") = TransOptionGpTBox.Text
                    aTransmissionMgr.AddTransmissionOption(aTransmissionOption)
                End If

                TransmissionGrpNamePopup.ShowOnPageLoad = False

                Display()
                DisplayRecords("")

            Else
                PopupError.Text = result
            End If
        Catch ex As Exception
            UtilWeb.ShowEx(Status, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only hides the name popup; nothing is saved.
    ''' </summary>
    Protected Sub CancelBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CancelBtn.Click
        TransmissionGrpNamePopup.ShowOnPageLoad = False

    End Sub

    ''' <summary>
    ''' Saves the option form for the selected group. The name is taken from the combo, not from the
    ''' popup's text box, so this button never renames a group; the form is then reloaded from the
    ''' database with the update message.
    ''' </summary>
    Protected Sub UpdateGroupOptionsBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles UpdateGroupOptionsBtn.Click
        Try
            aTransmissionOption = New Hashtable
            aTransmissionOption("oid") = TransmissionGrpNameList.SelectedItem.Value
            aTransmissionOption("TransmissionGpName") = TransmissionGrpNameList.SelectedItem.Text
            PopulateTransmissionOption()
            aTransmissionMgr.UpdateTransmissionOption(aTransmissionOption)
            DisplayRecords(GROUP_UPDATE_MSG)
        Catch ex As Exception
            UtilWeb.ShowEx(Status, ex)
        End Try


    End Sub

    ''' <summary>
    ''' Fills a tag combo from FiltersMgr.GetTags and selects the first tag; the three template
    ''' buttons share one combo through this call.
    ''' </summary>
    Protected Sub PopulateTags(ByVal combobox As ASPxComboBox)
        aDT = aFiltersMgr.GetTags()
        UtilDevex.PopulateCombo(combobox, aDT, "Tags", "oid")
        combobox.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' BodyPopup is shared by the body, subject and recipient templates; the header text chosen
    ''' here is what UpdateMsgBtn_Click later tests to pick the Session key, so its first word must
    ''' stay "Body".
    ''' </summary>
    Protected Sub MsgSettingsBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MsgSettingsBtn.Click
        PopulateTags(TagsComboBox)
        BodyPopup.HeaderText = "Body Text Settings"
        BodyMemo.Text = Session("MessageSettings")
        BodyPopup.ShowOnPageLoad = True
    End Sub

    ''' <summary>
    ''' Fills the replace-tag combo, selects the first tag and loads the replacement words for the
    ''' selected group and that tag, then opens the popup. The grid handlers below reload with the
    ''' same two keys.
    ''' </summary>
    Protected Sub ReplaceMsgBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReplaceMsgBtn.Click

        aDT = aFiltersMgr.GetReplaceTags()
        UtilDevex.PopulateCombo(TagsCombo2, aDT, "Tags", "oid")
        TagsCombo2.SelectedIndex = 0
        UtilDevex.PopulateGridView(DataGridView, aWordMgr.GetWordListDT(CLng(TransmissionGrpNameList.SelectedItem.Value), CInt(TagsCombo2.SelectedItem.Value)), "oid")
        ReplacePopup.HeaderText = "Replace Body Text"
        ReplacePopup.ShowOnPageLoad = True
    End Sub

    Protected Sub SubjSettingsBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SubjSettingsBtn.Click
        PopulateTags(TagsComboBox)
        BodyPopup.HeaderText = "Subject Text Settings"
        BodyMemo.Text = Session("SubjectSettings")
        BodyPopup.ShowOnPageLoad = True
    End Sub

    Protected Sub RecipientSettingsBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RecipientSettingsBtn.Click
        PopulateTags(TagsComboBox)
        BodyPopup.HeaderText = "Recipient Number Settings"
        BodyMemo.Text = Session("RecipientSettings")
        BodyPopup.ShowOnPageLoad = True
    End Sub

    ''' <summary>
    ''' Closes the popup without copying the memo, so the Session value keeps its earlier text.
    ''' </summary>
    Protected Sub CancelTextBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CancelTextBtn.Click
        BodyPopup.ShowOnPageLoad = False
    End Sub


    Protected Sub UpdateMsgBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles UpdateMsgBtn.Click
        'to identify which button user press, get the header text of the popup
        If BodyPopup.HeaderText.StartsWith("Body") Then
            ' The memo goes only to Session; nothing reaches the database until
            ' UpdateGroupOptionsBtn_Click saves the whole group.
            Session("MessageSettings") = BodyMemo.Text
        ElseIf BodyPopup.HeaderText.StartsWith("Subject") Then
            Session("SubjectSettings") = BodyMemo.Text
        ElseIf BodyPopup.HeaderText.StartsWith("Recipient") Then
            Session("RecipientSettings") = BodyMemo.Text
        End If
        BodyPopup.ShowOnPageLoad = False
    End Sub

    Private Sub DataGridView_CustomCallback(ByVal sender As Object, ByVal e As DevExpress.Web.ASPxGridView.ASPxGridViewCustomCallbackEventArgs) Handles DataGridView.CustomCallback
        'refresh the grid
        If e.Parameters = "display" Then
            'This is used when user change tracks/modules
            UtilDevex.PopulateGridView(DataGridView, aWordMgr.GetWordListDT(CLng(TransmissionGrpNameList.SelectedItem.Value), CInt(TagsCombo2.SelectedItem.Value)), "oid")
        ElseIf e.Parameters = "del" Then

            ' The selected grid key string from UtilDevex is passed to RemoveWord as it is; the
            ' grid is refilled afterwards by DataGridView_AfterPerformCallback.
            aWordMgr.RemoveWord(UtilDevex.GetGridSelectedKeyStr(DataGridView))

        End If

    End Sub

    ''' <summary>
    ''' Runs after every grid callback, including paging, sorting and the custom ones above, and
    ''' rebinds from WordMgr, because the page keeps no copy of the word table between requests.
    ''' </summary>
    Private Sub DataGridView_AfterPerformCallback(ByVal sender As Object, ByVal e As DevExpress.Web.ASPxGridView.ASPxGridViewAfterPerformCallbackEventArgs) Handles DataGridView.AfterPerformCallback
        'This is used when user clicks on Add and insert the values
        UtilDevex.PopulateGridView(DataGridView, aWordMgr.GetWordListDT(CLng(TransmissionGrpNameList.SelectedItem.Value), CInt(TagsCombo2.SelectedItem.Value)), "oid")
    End Sub

    Protected Sub DataGridView_RowInserting(ByVal sender As Object, ByVal e As DevExpress.Web.Data.ASPxDataInsertingEventArgs) Handles DataGridView.RowInserting
        Try
            InsertWordData(e)
            ' The row has already been written through aWordMgr, so the grid's own insert is
            ' cancelled and its edit form closed. InsertWordData passes its errors on, so this
            ' runs only when the add succeeded.
            e.Cancel = True

            DataGridView.CancelEdit()
            UtilDevex.PopulateGridView(DataGridView, aWordMgr.GetWordListDT(CLng(TransmissionGrpNameList.SelectedItem.Value), CInt(TagsCombo2.SelectedItem.Value)), "oid")

        Catch ex As Exception
            UtilWeb.ShowEx(Status, ex)
            ' Rethrowing ends the grid callback with the error, and because e.Cancel and
            ' CancelEdit were skipped, the edit form stays open.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Builds a Word from the grid's new InitialWord and ReplacedWord values plus the currently
    ''' selected tag and group, and adds it through WordMgr. Errors are shown in Status here and
    ''' passed on, so the caller shows them as well.
    ''' </summary>
    Protected Sub InsertWordData(ByVal e As DevExpress.Web.Data.ASPxDataInsertingEventArgs)
        Try
            aWord = New Word

            aWord.InitialWord = CStr(e.NewValues("InitialWord"))
            aWord.ReplacedWord = CStr(e.NewValues("ReplacedWord"))
            aWord.ModuleType = CInt(TagsCombo2.SelectedItem.Value)
            aWord.TransmissionOid = CLng(TransmissionGrpNameList.SelectedItem.Value)

            aWordMgr.AddWord(aWord)

        Catch ex As Exception
            UtilWeb.ShowEx(Status, ex)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors RowInserting: the change is written through UpdateWordData, then the grid's own
    ''' update is cancelled, its edit form closed and the list reloaded; errors are rethrown so the
    ''' edit form stays open.
    ''' </summary>
    Protected Sub DataGridView_RowUpdating(ByVal sender As Object, ByVal e As DevExpress.Web.Data.ASPxDataUpdatingEventArgs) Handles DataGridView.RowUpdating
        Try
            UpdateWordData(e)
            e.Cancel = True

            DataGridView.CancelEdit()
            UtilDevex.PopulateGridView(DataGridView, aWordMgr.GetWordListDT(CLng(TransmissionGrpNameList.SelectedItem.Value), CInt(TagsCombo2.SelectedItem.Value)), "oid")
        Catch ex As Exception
            UtilWeb.ShowEx(Status, ex)
            Throw
        End Try
    End Sub

    Protected Sub UpdateWordData(ByVal e As DevExpress.Web.Data.ASPxDataUpdatingEventArgs)
        Try
            aWord = New Word

            ' The row is identified by its "oid" value, the key field the grid is populated with.
            aWord.Oid = CLng(e.OldValues("oid"))
            aWord.InitialWord = CStr(e.NewValues("InitialWord"))
            aWord.ReplacedWord = CStr(e.NewValues("ReplacedWord"))
            aWord.ModuleType = CInt(TagsCombo2.SelectedItem.Value)
            aWord.TransmissionOid = CLng(TransmissionGrpNameList.SelectedItem.Value)

            aWordMgr.UpdateWordList(aWord)

        Catch ex As Exception
            UtilWeb.ShowEx(Status, ex)
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Loads the routing users of the selected group into the popup and records that group's oid
    ''' under "RouteUserGroup", which PopulateTransmissionOption checks before trusting the list
    ''' box. With no stored users the combo gets every user and the list box is emptied; otherwise
    ''' GetUsersOidStr fills the combo (True) and the list box (False) from the stored string. The
    ''' popup opens even when no row is found, showing the lists as they were.
    ''' </summary>
    Protected Sub EditUsersBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EditUsersBtn.Click
        Dim int0 As Integer
        Dim aDT0 As DataTable
        Dim aDR0 As DataRow
        aDT = aTransmissionMgr.GetTransmissionOptionByOid(TransmissionGrpNameList.SelectedItem.Value.ToString)
        If aDT.Rows.Count > 0 Then
            aRow = aDT.Rows(0)
            ASPxHiddenField1.Remove("RouteUserGroup")
            ASPxHiddenField1.Add("RouteUserGroup", TransmissionGrpNameList.SelectedItem.Value.ToString)
            routeUser = UtilCommon.FixNull(aRow("RouteUser"))
            If routeUser = "" Then
                'populate all users from tblFMUsers
                aDT = aUserMgr.GetAllUsers()
                UsersCombo.Items.Clear()
                UtilDevex.PopulateCombo(UsersCombo, aDT, "userid", "oid")
                UsersCombo.SelectedIndex = 0
                UsersListBox.Items.Clear()
                int0 = UsersListBox.Items.Count()

            Else ' If a RouteUserStr does exist
                'then populate the combo with all users
                'and populate list box with routeUserStr

                aDT0 = CType(aUserMgr.GetUsersOidStr(aRow("RouteUser"), True), DataTable) ' the combobox gives full list of users
                UsersCombo.Items.Clear()
                UtilDevex.PopulateCombo(UsersCombo, aDT0, "userid", "oid")


                aDT0 = CType(aUserMgr.GetUsersOidStr(aRow("RouteUser"), False), DataTable)
                UsersListBox.Items.Clear()
                For Each aDR0 In aDT0.Rows
                    ' Each list item shows the userid and carries the user's oid as its value,
                    ' which GetUsersListStr joins.
                    UsersListBox.Items.Add(CStr(aDR0("userid")), aDR0("oid"))
                Next

            End If
        End If

        RoutingUsersPopup.ShowOnPageLoad = True

    End Sub

    Protected Sub CancelUsersBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CancelUsersBtn.Click
        RoutingUsersPopup.ShowOnPageLoad = False
    End Sub

    ''' <summary>
    ''' Only hides the popup; the list box items stay on the page for the next save of the group
    ''' options.
    ''' </summary>
    Protected Sub UpdateUsersBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles UpdateUsersBtn.Click
        RoutingUsersPopup.ShowOnPageLoad = False
    End Sub

    ''' <summary>
    ''' Joins the routing list box values with commas and no spaces. Example: items with values 4, 9
    ''' and 12 give "4,9,12"; an empty list gives "".
    ''' </summary>
    Protected Function GetUsersListStr() As String

        Dim userList As String = ""
        For Each anItem As DevExpress.Web.ASPxEditors.ListEditItem In UsersListBox.Items
            If userList = "" Then
                userList = anItem.Value
            Else
                userList = userList + "," & anItem.Value
            End If

        Next

        Return userList

    End Function
End Class
