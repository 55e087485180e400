' Admin page for listing and editing mail templates of a single type, "0", "1" or "2", read from
' the "type" query string on first load and kept in ViewState for every later callback. Display
' loads that type's rows, gives each row a readable line label and binds them to the grid keyed by
' oid. Grid callbacks delete the selected rows or call SetDefaultMailTemplate on them, and the
' grid re-displays after each callback. The edit panel loads one record into the editor fields,
' and the status panel either clears its message or saves.
Imports FlShared
Imports QuaroRel
Imports FlWeb

Partial Public Class MailTemplates
    Inherits System.Web.UI.Page

    Dim aConfigDB As New FlShared.ConfigDB
    ''' <summary>
    ''' The table and row are shared by Display, DisplayRecord and SaveRecord and are reloaded on
    ''' each request.
    ''' </summary>
    Dim aDT As DataTable
    Dim aRow As DataRow
    Dim aTable As String = "fl_mailtemplate"
    ''' <summary>
    ''' This is the ViewState key that holds the template type, so the type survives postbacks and
    ''' callbacks.
    ''' </summary>
    Dim aViewStateName As String = "MailTemplateType"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim i As Integer

        Try
            ' The admin check runs on every request, callbacks included, before anything else.
            LoginMgr.CheckAdminCurUser(Session, Response, IsCallback)

            Localizer.AddDelPrompt(Embed)
            Localizer.AddUseIntTemplatePrompt(Embed)

            If Not IsPostBack And Not IsCallback Then
                Dim vType As String = Request("type")
                ' Any other value clears the stored type and throws, so Display is skipped and the
                ' grid shows the error instead.
                If vType = "0" Or vType = "1" Or vType = "2" Then
                    ViewState(aViewStateName) = Request("type")
                Else
                    ViewState(aViewStateName) = ""
                    Throw New Exception("Invalid mail template type")
                End If

                If Not Session("LicenseInfo") Is Nothing Then
                    ' The first item has value "0" and is followed by 1..maxline, so an item's
                    ' index equals its line number: maxline 3 gives items 0, 1, 2 and 3.
                    Line.Items.Add(Resources.MainResource.DefaultText, "0")
                    For i = 1 To Session("LicenseInfo")("maxline")
                        Line.Items.Add(Resources.MainResource.Line & CStr(i), CStr(i))
                    Next
                End If

                Display()
            End If
        Catch ex As Exception
            UtilDevex.ShowEx(DataGridView, ex)
        End Try
    End Sub

    Sub Display()
        Try
            'get mail template data
            aDT = aConfigDB.GetMailTemplate(ViewState(aViewStateName))

            'just to show the line label
            For Each aRow In aDT.Rows
                If aRow("line") = 0 Then
                    aRow("linedesc") = Resources.MainResource.DefaultText

                Else
                    aRow("linedesc") = Resources.MainResource.Line & aRow("line").ToString
                End If
            Next

            'populate grid
            UtilDevex.PopulateGridView(DataGridView, aDT, "oid")

        Catch ex As Exception
            UtilDevex.ShowEx(DataGridView, ex)
        End Try
    End Sub

    Sub DisplayRecord(ByVal inOID As Long)
        Try
            aRow = aConfigDB.GetRowByOID(aTable, inOID)
            If Not aRow Is Nothing Then

                ' The oid is kept in the hidden field so that SaveRecord can update the same row.
                OID.Value = aRow("oid")
                If Not UtilCommon.FixNull(aRow("line")) = "" Then
                    ' This relies on index equalling line number, as built in Page_Load.
                    Line.SelectedIndex = aRow("line")
                End If
                Subject.Text = UtilCommon.FixNull(aRow("subject"))
                Me.Content.Text = UtilCommon.FixNull(aRow("content"))

            Else
                EditStatus.Text = Resources.MainResource.NoDataReturned
                SaveButton.Visible = False
            End If

        Catch ex As Exception
            UtilDevex.ShowEx(EditStatus, ex, Resources.MainResource.ErrorColon)
            SaveButton.Visible = False
        End Try
    End Sub

    Sub SaveRecord()
        Try
            ' The close flag is cleared first, so the client closes the editor only when it is set
            ' to "1" below.
            EditStatusPanel.JSProperties("cpClose") = ""

            ' When a template already matches this type, line and OID, only a message is shown and
            ' nothing is written.
            If aConfigDB.MailTemplateExist(ViewState(aViewStateName), Line.Value, OID.Value) Then
                EditStatus.Text = Resources.MainResource.EmailTemplateAlreadyExist
            Else
                aDT = aConfigDB.GetDTByOID(aTable, OID.Value)
                ' When no row matches the OID, nothing is updated, yet the close flag is still
                ' set.
                If aDT.Rows.Count > 0 Then
                    aRow = aDT.Rows(0)
                    aRow.BeginEdit()

                    aRow("line") = Line.Value
                    aRow("subject") = Trim(Subject.Text)
                    aRow("content") = Trim(Me.Content.Text)
                    aRow("type") = ViewState(aViewStateName)

                    aRow.EndEdit()
                    aConfigDB.UpdateDT(aDT)
                End If

                EditStatusPanel.JSProperties("cpClose") = "1"
            End If

        Catch ex As Exception
            UtilDevex.ShowEx(EditStatus, ex, Resources.MainResource.ErrorColon)
        End Try
    End Sub

    Protected Sub EditPanel_Callback(ByVal source As Object, ByVal e As DevExpress.Web.ASPxClasses.CallbackEventArgsBase) Handles EditPanel.Callback
        ' The callback parameter is the row's oid, converted implicitly to Long.
        DisplayRecord(e.Parameter)
    End Sub

    Protected Sub EditStatusPanel_Callback(ByVal source As Object, ByVal e As DevExpress.Web.ASPxClasses.CallbackEventArgsBase) Handles EditStatusPanel.Callback
        If e.Parameter = "clear" Then
            UtilDevex.ClearText(EditStatus)
        Else
            SaveRecord()
        End If
    End Sub

    Private Sub DataGridView_AfterPerformCallback(ByVal sender As Object, ByVal e As DevExpress.Web.ASPxGridView.ASPxGridViewAfterPerformCallbackEventArgs) Handles DataGridView.AfterPerformCallback
        ' The grid is rebound after every grid callback, so deletions and default changes show at
        ' once.
        Display()
    End Sub

    Private Sub DataGridView_CustomCallback(ByVal sender As Object, ByVal e As DevExpress.Web.ASPxGridView.ASPxGridViewCustomCallbackEventArgs) Handles DataGridView.CustomCallback
        Select Case e.Parameters
            Case "del"
                ' The selected oids are passed as one key string, and the selection is cleared
                ' afterwards.
                aConfigDB.DeleteList(aTable, "oid", UtilDevex.GetGridSelectedKeyStr(DataGridView, "oid", False), "")
                DataGridView.Selection.UnselectAll()
            Case "useinttemplate"
                aConfigDB.SetDefaultMailTemplate(ViewState(aViewStateName), UtilDevex.GetGridSelectedKeyStr(DataGridView, "oid", False))
                DataGridView.Selection.UnselectAll()
        End Select
    End Sub

End Class
