Imports System.IO
Imports System.Net.Mail
Imports DevExpress.Web.ASPxEditors
Imports DevExpress.Web.ASPxGridView
Imports DevExpress.Web.ASPxUploadControl
Imports FlShared
Imports QuaroRel
Imports FlWeb
Partial Public Class FMSendFax
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' User row for this request. It comes either from the email-matched lookup or from
    ''' Session("User"), and DisplayContacts reads its usertype and oid.
    ''' </summary>
    Private aUserRow As DataRow
    ''' <summary>
    ''' Sender address placed in the senderemail fax parameter. It stays "" when no user is in the
    ''' session on a postback.
    ''' </summary>
    Private aEmail As String = ""
    Private aConfigDB As New FlShared.ConfigDB
    ''' <summary>
    ''' Contact table that DisplaySelectedContacts queries with the oid list kept in
    ''' Session("GlobalFaxContacts").
    ''' </summary>
    Private aTable As String = "fl_contact"
    ''' <summary>
    ''' Scratch row reused by Send, first for the SMTP domain row and then for the system config row
    ''' that supplies smtpport.
    ''' </summary>
    Private aRow As DataRow
    ''' <summary>
    ''' On a first request Page_Load chooses between two modes and records the choice in Embed as
    ''' fromclient, which Send reads later. When an email query value is present, the page uses the
    ''' file named in the request and binds the session to the matching user. Otherwise it checks
    ''' the logged-in user and lets them browse for a file. Any error message hides SendButton.
    ''' Postbacks and callbacks only restore aUserRow and aEmail from the session.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            Localizer.AddSendFaxNoContentPrompt(Embed)
            If Not IsPostBack And Not IsCallback Then
                Dim lResult As String = ""
                ' A missing query value is Nothing, which VB compares as equal to "", so it falls
                ' to the logged-in branch.
                If Request("email") <> "" Then
                    aEmail = Trim(Request("email"))
                    Embed.Add("fromclient", True)
                    Embed.Add("filename", Trim(Request("filename")))
                    Embed.Add("email", aEmail)
                    Dim lFaxFileName As String = ""
                    ' The name must split on "~" into exactly three parts, and tokens(2) becomes
                    ' the link text, so "t~a@b~doc.pdf" shows "doc.pdf". A name with any directory
                    ' part, such as "x\..\y", fails the GetFileName comparison.
                    Dim tokens() As String = Split(Embed("filename"), "~")
                    If tokens.Length <> 3 OrElse Path.GetFileName(CStr(Embed("filename"))) <> CStr(Embed("filename")) Then
                        lResult = Resources.MainResource.FileNameFormatInvalid
                    Else
                        lFaxFileName = tokens(2)
                        FromClientFileLink.Text = lFaxFileName
                        FromClientFileLink.NavigateUrl = "ShowDocUpload.aspx?filename=" & Embed.Item("filename")
                        aUserRow = aConfigDB.GetLocalUserFromEmail(aEmail)
                        ' Only a file that ReceiveUpload named for this address, "<time>~<email>~<name>",
                        ' binds the session to its user.
                        If Not Trim(tokens(1)).Equals(aEmail, StringComparison.OrdinalIgnoreCase) Then aUserRow = Nothing
                        If aUserRow Is Nothing Then
                            lResult = Resources.MainResource.InvalidUser

                        Else
                            ' Session("User") is set only after the name is non-empty and the file
                            ' exists under the upload path. On any failure the session user is
                            ' left as it was.
                            If Embed.Item("filename") = "" Then
                                lResult = Resources.MainResource.FileNameEmpty
                            ElseIf Not File.Exists(UtilElleVia.GetFileUploadPath & Embed.Item("filename")) Then
                                lResult = Resources.MainResource.FileNotFound
                            Else
                                Session.Item("User") = aUserRow
                            End If
                        End If
                    End If
                    ' This mode shows the static link row instead of the upload browser.
                    DisplayFileRow(False)

                Else
                    ' The session user is read only after LoginMgr.CheckCurUser has run for this
                    ' request.
                    LoginMgr.CheckCurUser(Session, Response, IsCallback)
                    aUserRow = Session.Item("User")
                    aEmail = UtilCommon.FixNull(aUserRow("email"))
                    Embed.Add("fromclient", False)
                    Embed.Add("filename", "")
                    Embed.Add("email", aEmail)
                    DisplayFileRow(True)
                    ' A user with no configured email gets EmailAddrNotConf, which hides
                    ' SendButton below.
                    If aEmail.Equals("") Then
                        lResult = Resources.MainResource.EmailAddrNotConf
                    End If
                End If
                If lResult <> "" Then
                    SendButton.Visible = False
                    Me.Status.Text = lResult
                End If
                Me.SenderEmail.Text = aEmail
                ' Each first load starts with no selected contacts. The list is an oid string kept
                ' in the session and edited by DataGridView_CustomCallback.
                Session.Item("GlobalFaxContacts") = ""
                DisplaySelectedContacts()
            Else
                ' Page fields are rebuilt on every request, so postbacks and callbacks reload the
                ' user and address from the session.
                aUserRow = Session.Item("User")
                If aUserRow IsNot Nothing Then aEmail = UtilCommon.FixNull(aUserRow("email"))
            End If
        Catch ex As Exception
            UtilDevex.ShowEx(Me.Status, ex, Resources.MainResource.ErrorColon)
        End Try
    End Sub
    ''' <summary>
    ''' Exactly one of the two file rows is visible: the browse row when inBrowse is True, the
    ''' static link row otherwise.
    ''' </summary>
    Public Sub DisplayFileRow(ByVal inBrowse As Boolean)
        If inBrowse Then
            filebrowserow.Visible = True
            filestaticrow.Visible = False
        Else
            filebrowserow.Visible = False
            filestaticrow.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' An empty oid string unbinds the grid without querying. Otherwise fl_contact rows whose oid
    ''' is in the session list are fetched, with "fullname" passed to GetKeyListDT, and bound keyed
    ''' by oid.
    ''' </summary>
    Public Sub DisplaySelectedContacts()
        If Session.Item("GlobalFaxContacts") <> "" Then
            Dim lDT As DataTable
            lDT = aConfigDB.GetKeyListDT(aTable, "oid", CStr(Session.Item("GlobalFaxContacts")), "fullname", "")
            UtilDevex.PopulateGridView(DataGridView, lDT, "oid")
        Else
            DataGridView.DataSource = ""
            DataGridView.DataBind()
        End If
    End Sub
    ''' <summary>
    ''' Send validates in a fixed order and stops at the first failure with a message in Status:
    ''' file or content, then recipients, SMTP domain and system config. It then builds a parameter
    ''' table and attachment list for FaxLogDB.SendFax. inUploadedFile is Nothing when the status
    ''' callback calls it.
    ''' </summary>
    Public Sub Send(ByVal inUploadedFile As UploadedFile)
        Dim lImplicitAttachment As Attachment
        Dim lAttList As List(Of Attachment)
        Try
            Dim lFilePath As String = ""
            If Embed.Item("fromclient") Then
                ' The file name is checked again at send time with the same directory-part test
                ' used on load, before it is joined to the upload path.
                If Path.GetFileName(CStr(Embed.Item("filename"))) <> CStr(Embed.Item("filename")) Then
                    Status.Text = Resources.MainResource.FileNameFormatInvalid
                    Return
                End If
                lFilePath = UtilElleVia.GetFileUploadPath & Embed.Item("filename")
                If Not File.Exists(lFilePath) Then
                    Status.Text = "File not found"
                    Return
                End If
            Else
                ' Without a client file, body text or an uploaded file is required. Either one
                ' alone is accepted.
                If Trim(Me.Content.Text) = "" And inUploadedFile Is Nothing Then
                    Status.Text = Resources.MainResource.SendFaxNoContent
                    Return
                End If
            End If
            Dim lToFax As String = ""
            Dim lToAddr As String = ""

            ' Recipients are typed fax numbers in Nos and/or the session oid list, and either
            ' alone is enough.
            lToFax = Trim(Me.Nos.Text)
            lToAddr = Trim(Session.Item("GlobalFaxContacts"))
            If lToFax = "" And lToAddr = "" Then
                Status.Text = Resources.MainResource.SendFaxNoRecipient
                Return
            End If
            Dim lDomain As String = ""
            Dim lSysType As String = ""
            ' A missing domain row and an empty domainname both lead to
            ' FaxServerIntSMTPDomainNotConf.
            aRow = aConfigDB.GetFirstRow("fl_smtp_domain")
            If Not aRow Is Nothing Then
                lDomain = UtilCommon.FixNull(aRow("domainname"))
            End If
            If lDomain = "" Then
                Status.Text = Resources.MainResource.FaxServerIntSMTPDomainNotConf
                Return
            End If
            ' From here aRow holds the fl_sys_config row, whose smtpport is read below.
            aRow = aConfigDB.GetFirstRow("fl_sys_config")
            If aRow Is Nothing Then
                Status.Text = Resources.MainResource.FaxServerNotConf
                Return
            End If

            Dim lFaxParam As Hashtable = New Hashtable
            lFaxParam("senderemail") = aEmail
            lFaxParam("subject") = Trim(Me.Subject.Text)
            lFaxParam("body") = Trim(Me.Content.Text)


            ' Mail is handed to localhost on the port configured in fl_sys_config.
            lFaxParam("host") = "localhost"
            lFaxParam("port") = UtilCommon.FixNull(aRow("smtpport"))
            lFaxParam("domain") = lDomain
            Dim lScheduleDate As String = ""
            ' A scheduled send passes the date as day, month, four-digit year, then 24-hour time
            ' with seconds. An unchecked box passes an empty string.
            If Me.Schedule.Checked Then
                lScheduleDate = Me.ScheduleDate.Date.ToString("dd/MM/yyyy HH:mm:ss")
            End If

            lFaxParam("schedule") = lScheduleDate
            lAttList = New List(Of Attachment)
            Dim lStream As FileStream = Nothing
            If Embed.Item("fromclient") Then
                ' The file is checked once more here, and it is left out of the list if it no
                ' longer exists.
                If File.Exists(lFilePath) Then

                    lImplicitAttachment = New Attachment(lFilePath)
                    lAttList.Add(lImplicitAttachment)

                End If
            End If

            Dim lMemoryStream As MemoryStream = Nothing
            If Not inUploadedFile Is Nothing Then
                ' The uploaded bytes are wrapped in a MemoryStream under the client's file name.
                ' The stream is closed after SendFax returns.
                lMemoryStream = New MemoryStream(inUploadedFile.FileBytes)
                lImplicitAttachment = New Attachment(lMemoryStream, inUploadedFile.FileName)
                lAttList.Add(lImplicitAttachment)
            End If
            Dim lFaxDB As FaxLogDB = New FaxLogDB
            ' A result of 0 reports completion and 1 reports no recipient. Any other value leaves
            ' Status unchanged.
            Select Case lFaxDB.SendFax(lFaxParam, lToFax, lToAddr, lAttList)
                Case 0
                    Status.Text = Resources.MainResource.SendFaxComplete
                Case 1
                    Status.Text = Resources.MainResource.SendFaxNoRecipient
            End Select
            If Not lMemoryStream Is Nothing Then
                lMemoryStream.Close()
                lMemoryStream.Dispose()
            End If
        Catch ex As Exception
            UtilDevex.ShowEx(Status, ex, Resources.MainResource.ErrorColon)
        End Try
    End Sub

    ''' <summary>
    ''' Sending with an upload runs here, and its message is kept in Session("SendStatus") until the
    ''' StatusPanel "result" callback shows and clears it.
    ''' </summary>
    Protected Sub AttachmentFile_FileUploadComplete(ByVal sender As Object, ByVal e As DevExpress.Web.ASPxUploadControl.FileUploadCompleteEventArgs) Handles AttachmentFile.FileUploadComplete
        If e.IsValid Then
            Send(e.UploadedFile)
            Session.Item("SendStatus") = Status.Text
        End If
    End Sub

    ''' <summary>
    ''' "send" sends without an upload, and "result" shows and then clears the stored upload
    ''' message. Other parameters do nothing.
    ''' </summary>
    Protected Sub StatusPanel_Callback(ByVal source As Object, ByVal e As DevExpress.Web.ASPxClasses.CallbackEventArgsBase) Handles StatusPanel.Callback
        If e.Parameter = "send" Then
            Send(Nothing)
        ElseIf e.Parameter = "result" Then
            Status.Text = Session.Item("SendStatus")
            Session.Item("SendStatus") = ""
        End If
    End Sub


    ''' <summary>
    ''' Index 0 of ContactGroupList means all contacts, and the query is scoped by the user's
    ''' usertype and oid. Selection is cleared after rebinding.
    ''' </summary>
    Public Sub DisplayContacts()
        Try
            Dim lIsAll As Boolean = False
            If ContactGroupList.SelectedIndex = 0 Then
                lIsAll = True
            End If
            UtilDevex.PopulateGridView(SelectGridView, aConfigDB.GetContactsByGroup("", "", 0, lIsAll, CStr(aUserRow("usertype")), CInt(aUserRow("oid"))), "oid")
            SelectGridView.Selection.UnselectAll()
        Catch ex As Exception
            UtilDevex.ShowEx(SelectGridView, ex)
        End Try
    End Sub

    ''' <summary>
    ''' The picker grid is rebound after every callback so it always shows current data.
    ''' </summary>
    Private Sub SelectGridView_AfterPerformCallback(ByVal sender As Object, ByVal e As DevExpress.Web.ASPxGridView.ASPxGridViewAfterPerformCallbackEventArgs) Handles SelectGridView.AfterPerformCallback
        DisplayContacts()
    End Sub
    ''' <summary>
    ''' The selected grid is rebound after every callback, including the "del" and "sel" edits
    ''' below.
    ''' </summary>
    Private Sub DataGridView_AfterPerformCallback(ByVal sender As Object, ByVal e As DevExpress.Web.ASPxGridView.ASPxGridViewAfterPerformCallbackEventArgs) Handles DataGridView.AfterPerformCallback
        DisplaySelectedContacts()
    End Sub

    ''' <summary>
    ''' "del" blanks matching entries in place instead of removing them, so other positions stay the
    ''' same. "sel" appends only oids not already present, which keeps duplicates out.
    ''' </summary>
    Private Sub DataGridView_CustomCallback(ByVal sender As Object, ByVal e As DevExpress.Web.ASPxGridView.ASPxGridViewCustomCallbackEventArgs) Handles DataGridView.CustomCallback
        Select Case e.Parameters
            Case "del"
                Dim lList As List(Of String) = QuaroRel.UtilCommon.ConvStrToList(CStr(Session.Item("GlobalFaxContacts")), False)
                Dim lOid As String
                For Each lOid In Me.DataGridView.GetSelectedFieldValues(New String() {"oid"})
                    If lList.Contains(lOid) Then
                        lList(lList.IndexOf(lOid)) = ""
                    End If
                Next
                Session.Item("GlobalFaxContacts") = QuaroRel.UtilCommon.ConvListToStr(lList)
                DataGridView.Selection.UnselectAll()
            Case "sel"
                Dim lList As List(Of String) = QuaroRel.UtilCommon.ConvStrToList(CStr(Session.Item("GlobalFaxContacts")), False)
                Dim lOid As String
                For Each lOid In Me.SelectGridView.GetSelectedFieldValues(New String() {"oid"})
                    If Not lList.Contains(lOid) Then
                        lList.Add(lOid)
                    End If
                Next
                Session.Item("GlobalFaxContacts") = QuaroRel.UtilCommon.ConvListToStr(lList)
        End Select

    End Sub
    ''' <summary>
    ''' Both grids share this handler. The isgroup filter combo is rebuilt with a blank entry
    ''' meaning no filter, plus Y and N mapped to the check column's checked and unchecked values
    ''' and its value type, so filters compare against the stored values.
    ''' </summary>
    Private Sub SelectGridView_AutoFilterCellEditorInitialize(sender As Object, e As DevExpress.Web.ASPxGridView.ASPxGridViewEditorEventArgs) Handles SelectGridView.AutoFilterCellEditorInitialize, DataGridView.AutoFilterCellEditorInitialize
        Select Case e.Column.FieldName
            Case "isgroup"
                Dim lComboBox As ASPxComboBox = e.Editor
                lComboBox.Items.Clear()
                Dim lColumn As GridViewDataCheckColumn = e.Column
                lComboBox.ValueType = lColumn.PropertiesCheckEdit.ValueType
                lComboBox.Items.Add(String.Empty, "")
                lComboBox.Items.Add("Y", lColumn.PropertiesCheckEdit.ValueChecked)
                lComboBox.Items.Add("N", lColumn.PropertiesCheckEdit.ValueUnchecked)
                lComboBox.DropDownWidth = New System.Web.UI.WebControls.Unit(40)
        End Select
    End Sub
End Class
