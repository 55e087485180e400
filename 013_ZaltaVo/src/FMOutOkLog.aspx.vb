Imports FlWeb.UtilDevex
Imports FlShared
Imports QuaroRel
Imports System.Net.Mail
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.OleDb
Imports System.IO
Imports System.Web
Imports System.Web.Caching

Partial Public Class FMOutOkLog
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Lists the signed-in user's successfully sent faxes for a date range, and lets the user
    ''' export them to CSV or resend selected ones by email through a local SMTP server. Page_Load
    ''' reloads the session user row on every request before any grid or panel callback handler
    ''' runs, and those handlers depend on that row. Display rebinds the grid after each grid
    ''' callback. Admin users can also delete selected entries or convert them to PDF through grid
    ''' custom callbacks.
    ''' </summary>
    Dim aUserRow As DataRow
    Dim aLogDB As New FaxLogDB
    Dim aConfigDB As New FlShared.ConfigDB
    Dim aDT As DataTable
    Dim aRow As DataRow
    Dim aTable As String = "fl_outfax"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            CheckCurUser(Session, Response, IsCallback)
            aUserRow = CType(Session("User"), DataRow)
            AddDelPrompt(Embed)
            AddConvertPDFPrompt(Embed)
            ' The buttons are hidden only when the page first renders; the role is checked again
            ' on the server in DataGridView_CustomCallback.
            If Not IsPostBack And Not IsCallback Then
                If Not aUserRow("userrole") = "Admin" Then
                    DelButton.Visible = False
                    ConvButton.Visible = False
                End If
                Display()
            End If
        Catch ex As Exception
            DataGridView.ShowEx(ex)
        End Try
    End Sub

    Private Sub Display()
        Try
            ' A user with no email address gets an explanatory empty-grid message and no query is
            ' run.
            If aUserRow("email").Equals("") Then
                DataGridView.SettingsText.EmptyDataRow = Resources.MainResource.EmailAddrNotConf
            Else
                Dim aDateFrom As DateTime = DateFrom.GetDate
                Dim aDateTo As DateTime = DateTo.GetDateDayEnd
                ' Only log rows with status "SUCCESS" are bound, keyed by "oid" so selections map
                ' back to fl_outfax rows.
                DataGridView.PopulateGridView(aLogDB.GetFaxOut(aDateFrom, aDateTo, aUserRow, "SUCCESS"), "oid")
            End If
        Catch ex As Exception
            DataGridView.ShowEx(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Grid callbacks such as paging and sorting do not go through the first-load branch of
    ''' Page_Load, so the data is rebound here after each one.
    ''' </summary>
    Private Sub DataGridView_AfterPerformCallback(ByVal sender As Object, ByVal e As DevExpress.Web.ASPxGridView.ASPxGridViewAfterPerformCallbackEventArgs) Handles DataGridView.AfterPerformCallback
        Display()
    End Sub

    Private Sub DataGridView_CustomCallback(ByVal sender As Object, ByVal e As DevExpress.Web.ASPxGridView.ASPxGridViewCustomCallbackEventArgs) Handles DataGridView.CustomCallback
        ' Non-admin requests are ignored here, even if the client sends "del" or "convpdf".
        If Not aUserRow("userrole") = "Admin" Then Exit Sub
        Select Case e.Parameters
            Case "del"
                aLogDB.DeleteLogs(DataGridView.GetGridSelectedKeyStr(), "send")
                ' Selection is cleared so later actions do not act on keys that were deleted or
                ' already converted.
                DataGridView.Selection.UnselectAll()
            Case "convpdf"
                aLogDB.ConvPDF(DataGridView.GetGridSelectedKeyStr(), "send")
                DataGridView.Selection.UnselectAll()
        End Select
    End Sub

    Private Sub DataGridView_CustomColumnDisplayText(sender As Object, e As DevExpress.Web.ASPxGridView.ASPxGridViewColumnDisplayTextEventArgs) Handles DataGridView.CustomColumnDisplayText
        ' When Display bound nothing, as in the missing-email case, the field lookups below are
        ' skipped.
        If DataGridView.DataSource Is Nothing Then Exit Sub
        Select Case e.Column.ToString
            Case Resources.MainResource.Dur
                If Not e.GetFieldValue("duration") Is Nothing Then
                    ' The seconds become a TimeSpan string, and leading zeros and colons are
                    ' trimmed: 75 gives "00:01:15", then ":01:15", then "01:15".
                    e.DisplayText = (TimeSpan.FromSeconds(CType(e.GetFieldValue("duration"), Double))).ToString.TrimStart("0"c).TrimStart(":"c)
                End If
        End Select
    End Sub

    Protected Sub ExportButton_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ExportButton.Click
        ' The grid is rebound first so the exporter has rows to write; the file column is hidden
        ' so it is left out of the CSV.
        Display()
        DataGridView.Columns(Resources.MainResource.File).Visible = False
        DataGridViewExporter.FileName = Resources.MainResource.SentFaxesExportFileName
        DataGridViewExporter.WriteCsvToResponse(Localizer.GetCSVExportOptions())
    End Sub

    Protected Sub EditStatusPanel_Callback(source As Object, e As DevExpress.Web.ASPxClasses.CallbackEventArgsBase) Handles EditStatusPanel.Callback
        SaveResend()
    End Sub

    Public Sub SaveResend()
        Try
            ' Reset on every call so the client closes the dialog only when this run sent at least
            ' one mail.
            EditStatusPanel.JSProperties("cpClose") = ""
            Dim aSuccess As Boolean = False
            If DataGridView.Selection.Count > 0 Then
                Dim aDomain As String = ""
                aRow = aConfigDB.GetFirstRow("fl_smtp_domain")
                If Not aRow Is Nothing Then aDomain = FixNull(aRow("domainname"))
                ' The domain is required because each recipient address is built as number@domain.
                If aDomain = "" Then
                    EditStatus.Text = Resources.MainResource.FaxServerIntSMTPDomainNotConf
                    Exit Sub
                End If
                aRow = aConfigDB.GetFirstRow("fl_sys_config")
                If aRow Is Nothing Then
                    EditStatus.Text = Resources.MainResource.FaxServerNotConf
                    Exit Sub
                End If

                Dim aEmailFrom As String = FixNull(aUserRow("email"))
                Dim aNosText As String = Trim(Nos.Text)
                Dim aNosTab As New List(Of Hashtable)
                If Not aNosText.Equals("") Then
                    ' Numbers are separated by semicolons, and blank entries are skipped.
                    Dim aNos = Split(aNosText, ";")
                    For Each aNo As String In aNos
                        If Trim(aNo) = "" Then Continue For
                        Dim hash As New Hashtable
                        hash("faxno") = aNo
                        aNosTab.Add(hash)
                    Next
                End If

                Dim aDT As DataTable
                ' The selected rows are reloaded from fl_outfax by their oid keys to get each
                ' stored file path.
                aDT = aLogDB.GetKeyListDT("fl_outfax", "oid", DataGridView.GetGridSelectedKeyStr("oid"))

                Dim aRowSMTP As DataRow = aConfigDB.GetFirstRow("fl_sys_config")
                ' One mail is sent for every pair of selected fax and number, so 2 faxes and 3
                ' numbers give 6 mails. Rows whose file is missing are skipped without a message.
                For Each aRow As DataRow In aDT.Rows
                    For Each aNo As Hashtable In aNosTab
                        If FixNull(aRow("filepath")) <> "" AndAlso System.IO.File.Exists(CType(aRow("filepath"), String)) Then
                            Using aMail As New MailMessage(), aSmtp As New SmtpClient()
                                'Attachments
                                aMail.Attachments.Add(New Attachment(CType(aRow("filepath"), String)))
                                'Send to
                                aMail.From = New MailAddress(aEmailFrom)
                                aMail.To.Add(New MailAddress(aNo("faxno") & "@" & aDomain))
                                aMail.Subject = ""
                                aMail.Body = ""

                                ' Mail goes to localhost on the port stored in fl_sys_config.
                                aSmtp.Host = "localhost"
                                aSmtp.Port = FixNull(aRowSMTP("smtpport"))
                                aSmtp.Send(aMail)
                                ' Each attachment is disposed after sending, inside the Using
                                ' block for the message.
                                For Each aAttach As Attachment In aMail.Attachments
                                    aAttach.Dispose()
                                Next
                                ' Set after any one send succeeds, even if later sends fail and
                                ' raise the exception caught below.
                                aSuccess = True
                            End Using
                        End If
                    Next

                Next
            Else
                EditStatus.Text = "No faxes are selected"
            End If
            If aSuccess Then
                EditStatusPanel.JSProperties("cpClose") = "1"
            End If
        Catch ex As Exception
            EditStatus.ShowEx(ex, Resources.MainResource.ErrorColon)
        End Try
    End Sub

End Class
