' Shows the current user's failed outgoing faxes in a date-filtered grid. Users can export them to
' CSV or resend them by e-mail, and admins can also delete or convert them. Page_Load checks the
' session user and fills the grid once; after that, grid callbacks refill it through Display.
' Resend runs through the EditStatusPanel callback, which mails each selected fax's file to each
' entered number at the configured SMTP domain and uses cpClose to tell the client whether to
' close the popup. Every handler reads the user row that Page_Load loads from the session.
Imports FlShared
Imports QuaroRel
Imports FlWeb
Imports DevExpress.Web.ASPxClasses
Imports DevExpress.Web.ASPxCallbackPanel
Imports DevExpress.Web.ASPxGridView
Imports System.Net.Mail

Partial Public Class FMOutFailLog
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Read for the role check, the sender address and as the filter passed to GetFaxOut.
    ''' </summary>
    Dim aUserRow As DataRow
    Dim aLogDB As FaxLogDB = New FaxLogDB
    Dim aConfigDB As FlShared.ConfigDB = New FlShared.ConfigDB
    Dim aDT As DataTable
    Dim aRow As DataRow
    ''' <summary>
    ''' Table that GetKeyListDT reads the selected rows from when resending.
    ''' </summary>
    Dim aTable As String = "fl_outfax"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            LoginMgr.CheckCurUser(Session, Response, IsCallback)
            aUserRow = Session("User")

            Localizer.AddDelPrompt(Embed)
            Localizer.AddConvertPDFPrompt(Embed)
            ' Buttons are hidden and the grid filled only on the first full load; callbacks
            ' refresh the grid through AfterPerformCallback instead.
            If Not IsPostBack And Not IsCallback Then
                If Not aUserRow("userrole") = "Admin" Then
                    DelButton.Visible = False
                    ConvButton.Visible = False
                End If
                Display()
            End If
        Catch ex As Exception
            UtilDevex.ShowEx(DataGridView, ex)
        End Try

    End Sub

    Private Sub Display()
        Try
            ' Without an e-mail address the grid stays unbound and shows the not-configured text
            ' as its empty row.
            If aUserRow("email").Equals("") Then
                DataGridView.SettingsText.EmptyDataRow = Resources.MainResource.EmailAddrNotConf
            Else
                Dim aFrom As Date = UtilDevex.GetDate(DateFrom)
                Dim aTo As Date = UtilDevex.GetDateDayEnd(DateTo)

                ' "FAILURE" limits the query to failed outgoing faxes between the two dates, with
                ' oid as the row key.
                UtilDevex.PopulateGridView(DataGridView, aLogDB.GetFaxOut(aFrom, aTo, aUserRow, "FAILURE"), "oid")
            End If
        Catch ex As Exception
            UtilDevex.ShowEx(DataGridView, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Re-binds after every grid callback, including del and convpdf, so the grid shows the rows as
    ''' they are after the action.
    ''' </summary>
    Private Sub DataGridView_AfterPerformCallback(ByVal sender As Object, ByVal e As DevExpress.Web.ASPxGridView.ASPxGridViewAfterPerformCallbackEventArgs) Handles DataGridView.AfterPerformCallback
        Display()
    End Sub

    Private Sub DataGridView_CustomCallback(ByVal sender As Object, ByVal e As DevExpress.Web.ASPxGridView.ASPxGridViewCustomCallbackEventArgs) Handles DataGridView.CustomCallback

        ' Hiding the buttons does not stop a client from sending the command, so the role is
        ' checked again here and non-admin commands are ignored.
        If Not aUserRow("userrole") = "Admin" Then Return

        Select Case e.Parameters
            Case "del"
                aLogDB.DeleteLogs(UtilDevex.GetGridSelectedKeyStr(DataGridView), "send")
                ' Clearing the selection means the next command starts with no rows selected.
                DataGridView.Selection.UnselectAll()
            Case "convpdf"
                aLogDB.ConvPDF(UtilDevex.GetGridSelectedKeyStr(DataGridView), "send")
                DataGridView.Selection.UnselectAll()
        End Select
    End Sub

    Protected Sub ExportButton_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ExportButton.Click
        ' The grid must be bound before the exporter reads it, and hiding the File column keeps it
        ' out of the CSV.
        Display()

        DataGridView.Columns(Resources.MainResource.File).Visible = False

        DataGridViewExporter.FileName = Resources.MainResource.SentFailuresExportFileName
        DataGridViewExporter.WriteCsvToResponse(Localizer.GetCSVExportOptions)
    End Sub

    Protected Sub EditStatusPanel_Callback(ByVal source As Object, ByVal e As CallbackEventArgsBase) Handles EditStatusPanel.Callback
        SaveResend()
    End Sub

    Sub SaveResend()
        Try
            ' Reset on every call so an earlier success does not close the popup; the client-side
            ' panel reads cpClose after the callback.
            EditStatusPanel.JSProperties("cpClose") = ""
            Dim aSuccess As Boolean = False

            If DataGridView.Selection.Count > 0 Then
                Dim aSMTPDomain As String = ""
                aRow = aConfigDB.GetFirstRow("fl_smtp_domain")
                If Not aRow Is Nothing Then
                    aSMTPDomain = UtilCommon.FixNull(aRow("domainname"))
                End If
                If Not aSMTPDomain = "" Then
                    ' aRow is overwritten here with the system config row, and the send loop reads
                    ' smtpport from this row.
                    aRow = aConfigDB.GetFirstRow("fl_sys_config")
                    If Not aRow Is Nothing Then
                        Dim aFrom As String = UtilCommon.FixNull(aUserRow("email"))
                        Dim aNos As String = Trim(Nos.Text)
                        Dim aLst As List(Of Hashtable) = New List(Of Hashtable)
                        ' With blank Nos, aLst stays empty, so no mail is sent and the popup stays
                        ' open.
                        If Not aNos.Equals("") Then
                            ' For example, "123;;456" splits into "123", "" and "456"; the blank
                            ' entry is skipped, which leaves two numbers.
                            Dim aList As Object = Split(aNos, ";")
                            Dim o As Object
                            For Each o In aList
                                Dim aFaxNo As String = CStr(o)
                                If Not Trim(aFaxNo).Equals("") Then
                                    Dim aNoHT As Hashtable = New Hashtable
                                    aNoHT("faxno") = CStr(aFaxNo)
                                    aLst.Add(aNoHT)
                                End If
                            Next
                        End If

                        Dim aUploadLogDT As DataTable = aLogDB.GetKeyListDT(aTable, "oid", UtilDevex.GetGridSelectedKeyStr(DataGridView, "oid", False), "", "")
                        Dim aUploadLogRow As DataRow
                        ' Every selected row is mailed to every number, so two rows and two
                        ' numbers send four messages. A row whose file path is empty or missing is
                        ' skipped with no status text.
                        For Each aUploadLogRow In aUploadLogDT.Rows
                            For Each aHT As Hashtable In aLst
                                If Not UtilCommon.FixNull(aUploadLogRow("filepath")) = "" AndAlso System.IO.File.Exists(CStr(aUploadLogRow("filepath"))) Then
                                    Dim aMail As MailMessage = New MailMessage
                                    Dim aSMTP As SmtpClient = New SmtpClient
                                    Try
                                        aMail.Attachments.Add(New Attachment(CStr(aUploadLogRow("filepath"))))
                                        aMail.From = New MailAddress(aFrom)
                                        ' The fax number becomes the mailbox name at the SMTP
                                        ' domain, for example 123@ followed by the domain.
                                        aMail.To.Add(New MailAddress(aHT("faxno") & "@" & aSMTPDomain))
                                        aMail.Subject = ""
                                        aMail.Body = ""
                                        aSMTP.Host = "localhost"
                                        aSMTP.Port = CInt(UtilCommon.FixNull(aRow("smtpport")))
                                        ' If a send throws, the Finally block disposes the objects
                                        ' and control moves to the outer Catch. Later messages are
                                        ' not sent, but earlier ones have already gone.
                                        aSMTP.Send(aMail)
                                        aSuccess = True
                                    Finally
                                        Dim aAttach As Attachment
                                        For Each aAttach In aMail.Attachments
                                            aAttach.Dispose()
                                        Next
                                        aMail.Dispose()
                                        aSMTP.Dispose()
                                    End Try
                                End If
                            Next
                        Next
                        ' Only an empty number list gets a message here; numbers with no sendable
                        ' file leave the status text unchanged.
                        If aLst.Count = 0 Then
                            EditStatus.Text = "No fax numbers are entered"
                        End If
                    Else
                        EditStatus.Text = Resources.MainResource.FaxServerNotConf
                    End If
                Else
                    EditStatus.Text = Resources.MainResource.FaxServerIntSMTPDomainNotConf
                End If
            Else
                EditStatus.Text = "No faxes are selected"
            End If

            ' A single successful send is enough to close the popup, even if other rows were
            ' skipped.
            If aSuccess Then EditStatusPanel.JSProperties("cpClose") = "1"
        Catch ex As Exception
            UtilDevex.ShowEx(EditStatus, ex, Resources.MainResource.ErrorColon)
        End Try
    End Sub

End Class
