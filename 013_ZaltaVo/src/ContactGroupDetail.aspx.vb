Imports DevExpress.Web.ASPxClasses
Imports DevExpress.Web.ASPxEditors
Imports DevExpress.Web.ASPxGridView
Imports QuaroRel
Imports FlShared
Imports FlWeb
Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' Code-behind for the page that creates or edits one contact group. The group's member list is
''' kept in Session("GlobalFaxContacts") as a comma-separated list of contact oids. The grid
''' callbacks change that list, and SaveRecord writes it to the database as contact links.
''' </summary>
Public Class ContactGroupDetail
    Inherits System.Web.UI.Page

    Private aConfigDB As New FlShared.ConfigDB
    ''' <summary>
    ''' Groups live in the same "fl_contact" table as single contacts. SaveRecord marks them as
    ''' groups by setting "isgroup" to True.
    ''' </summary>
    Private aDT As DataTable, aRow As DataRow, aTable As String = "fl_contact"
    Private aUserRow As DataRow

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            LoginMgr.CheckCurUser(Session, Response, IsCallback)

            Localizer.AddDelPrompt(Embed)

            aUserRow = CType(Session("User"), DataRow)

            If Not IsPostBack And Not IsCallback Then

                ' A missing "oid" query value becomes -1. Display and SaveRecord treat -1 as a new
                ' group and skip the ownership check for it.
                If Request("oid") = "" Then
                    OID.Value = CType(-1, String)
                Else
                    OID.Value = Request("oid")
                End If

                ' Global groups need the admin check, and the mode is kept in ViewState so that
                ' later postbacks and callbacks, which skip this block, can still read it.
                If Request("global") = "1" Then
                    LoginMgr.CheckAdminCurUser(Session, Response, IsCallback)
                    Me.ViewState("GlobalContact") = True
                Else
                    Me.ViewState("GlobalContact") = False
                    ASPxLabelMain.Text = ZaltaVo.Resources.MainResource.PersonalDistributionList
                    IMG1.Src = "../images/fax_contact.gif"
                End If

                ' The member list is reset on every first load, so members left over from a group
                ' edited earlier in the same session do not carry over.
                Session("GlobalFaxContacts") = ""

                aDT = aConfigDB.GetContactsByGroup(OID.Value, "", 1, CBool(Me.ViewState("GlobalContact")), CType(aUserRow("usertype"), String), CType(aUserRow("oid"), Integer))

                Dim aStr As String = ""
                If aDT.Rows.Count > 0 Then

                    For Each aRow In aDT.Rows
                        aStr &= aRow("oid") & ","
                    Next

                    ' The trailing comma is cut off: rows with oids 4 and 7 give "4,7," and then
                    ' "4,7". The Rows.Count guard keeps this from running on an empty string.
                    aStr = Left(aStr, Len(aStr) - 1)

                End If

                Session("GlobalFaxContacts") = aStr

                Display()

                DisplaySelectedContacts()
            End If
        Catch ex As Exception
            UtilDevex.ShowEx(DataGridView, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the group's name into the form. SaveButton is hidden when the row is missing or the
    ''' current user may not edit it, so a group the user does not own cannot be saved from this
    ''' page.
    ''' </summary>
    Sub Display()
        Try

            Try

                aRow = aConfigDB.GetRowByOID(aTable, CLng(OID.Value))

                If Not aRow Is Nothing AndAlso (CLng(OID.Value) = -1 OrElse CanEditGroup(aRow)) Then
                    ' OID is rewritten from the row that was loaded, so later saves use the oid
                    ' that GetRowByOID returned.
                    OID.Value = CStr(aRow.Item("oid"))
                    GroupName.Text = UtilCommon.FixNull(aRow.Item("fullname"))
                Else
                    Status.Text = Resources.MainResource.NoDataReturned
                    SaveButton.Visible = False
                End If

            Catch ex As Exception
                UtilDevex.ShowEx(Status, ex, Resources.MainResource.ErrorColon)
                SaveButton.Visible = False
            End Try

        Catch ex As Exception
            UtilDevex.ShowEx(DataGridView, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Decides whether the current user owns a group row. A null "contactglobal" always denies. A
    ''' global row is allowed only in global mode. A personal row needs both the owner oid and the
    ''' user type to match the session user: for a row with 12/"U", user 12 of type "U" passes, and
    ''' user 12 of type "A" fails.
    ''' </summary>
    Private Function CanEditGroup(ByVal inRow As DataRow) As Boolean
        If IsDBNull(inRow.Item("contactglobal")) Then Return False
        If CBool(inRow.Item("contactglobal")) Then Return CBool(Me.ViewState("GlobalContact"))
        Return UtilCommon.FixNull(inRow.Item("contactuseroid")) = CStr(aUserRow("oid")) AndAlso UtilCommon.FixNull(inRow.Item("contactusertype")) = CStr(aUserRow("usertype"))
    End Function

    ''' <summary>
    ''' Rebinds the member grid from the session list. An empty list binds an empty source, so the
    ''' grid shows no rows instead of stale ones.
    ''' </summary>
    Sub DisplaySelectedContacts()

        If Session("GlobalFaxContacts") <> "" Then
            UtilDevex.PopulateGridView(DataGridView, aConfigDB.GetKeyListDT(aTable, "oid", CType(Session("GlobalFaxContacts"), String), "fullname", ""), "oid")
        Else
            DataGridView.DataSource = ""
            DataGridView.DataBind()
        End If

    End Sub

    ''' <summary>
    ''' Fills the edit panel with one contact's fields. The oid comes from EditPanel_Callback.
    ''' Missing values go through FixNull before they reach the text boxes.
    ''' </summary>
    Sub DisplayRecord(ByVal inOID As Long)

        Try

            aRow = aConfigDB.GetRowByOID(aTable, inOID)

            If Not aRow Is Nothing Then
                FirstName.Text = UtilCommon.FixNull(aRow.Item("firstname"))
                LastName.Text = UtilCommon.FixNull(aRow.Item("lastname"))
                Company.Text = UtilCommon.FixNull(aRow.Item("company"))
                Department.Text = UtilCommon.FixNull(aRow.Item("department"))
                MobileNo.Text = UtilCommon.FixNull(aRow.Item("mobileno"))
                TelNo.Text = UtilCommon.FixNull(aRow.Item("telno"))
                FaxNo.Text = UtilCommon.FixNull(aRow.Item("faxno"))
                Email.Text = UtilCommon.FixNull(aRow.Item("email"))
                Comments.Text = UtilCommon.FixNull(aRow.Item("comments"))
            Else
                EditStatus.Text = Resources.MainResource.NoDataReturned
            End If

        Catch ex As Exception
            UtilDevex.ShowEx(EditStatus, ex, Resources.MainResource.ErrorColon)
        End Try

    End Sub

    Sub SaveRecord()

        Try

            aDT = aConfigDB.GetDTByOID(aTable, OID.Value)

            ' The same ownership rule as in Display is checked again here, because a save arrives
            ' by callback and does not depend on the button being visible.
            If aDT.Rows.Count > 0 AndAlso (CLng(OID.Value) = -1 OrElse CanEditGroup(aDT.Rows(0))) Then
                aRow = aDT.Rows(0)

                aRow.BeginEdit()

                aRow.Item("isgroup") = True
                aRow.Item("fullname") = Trim(GroupName.Text)

                ' Owner fields are set only when the group is created. An existing group keeps the
                ' owner it already has.
                If OID.Value = -1 Then

                    If Me.ViewState("GlobalContact") Then
                        aRow.Item("contactglobal") = True
                        aRow.Item("contactusertype") = ""
                        aRow.Item("contactuseroid") = -1

                    Else
                        aRow.Item("contactglobal") = False
                        aRow.Item("contactusertype") = aUserRow("usertype")
                        aRow.Item("contactuseroid") = aUserRow("oid")
                    End If

                End If

                aRow.EndEdit()

                aConfigDB.UpdateDT(aDT)

                ' Links are cleared before they are added, so contacts removed from the session
                ' list do not stay linked to the group.
                aConfigDB.ClearContactLinks(CLng(OID.Value), True)
                aConfigDB.AddContactLinks(CLng(OID.Value), CType(Session("GlobalFaxContacts"), String), True)

                Status.Text = Resources.MainResource.DataSaved

            Else
                Status.Text = Resources.MainResource.NoDataReturned
            End If

        Catch ex As Exception
            UtilDevex.ShowEx(Status, ex, Resources.MainResource.ErrorColon)
        End Try

    End Sub

    ''' <summary>
    ''' The callback parameter selects the action. "clear" empties the status text. "done" leaves
    ''' the page. Any other value saves the group.
    ''' </summary>
    Protected Sub StatusPanel_Callback(ByVal source As Object, ByVal e As DevExpress.Web.ASPxClasses.CallbackEventArgsBase) Handles StatusPanel.Callback
        Select Case (CType(e.Parameter, String))
            Case "clear"
                UtilDevex.ClearText(Status)
            Case "done"

                Dim aStr As String = ""

                ' The "global" flag is passed on to the contacts list so that the user returns to
                ' the same mode.
                If Me.ViewState("GlobalContact") Then
                    aStr = "?global=1"
                End If

                ASPxWebControl.RedirectOnCallback("Contacts.aspx" + aStr)
            Case Else

                SaveRecord()
        End Select
    End Sub

    ''' <summary>
    ''' Runs after each grid callback and rebinds the grid from the session list, so changes made by
    ''' CustomCallback show up at once.
    ''' </summary>
    Private Sub DataGridView_AfterPerformCallback(ByVal sender As Object, ByVal e As ASPxGridViewAfterPerformCallbackEventArgs) Handles DataGridView.AfterPerformCallback
        DisplaySelectedContacts()
    End Sub

    Private Sub DataGridView_CustomCallback(ByVal sender As Object, ByVal e As DevExpress.Web.ASPxGridView.ASPxGridViewCustomCallbackEventArgs) Handles DataGridView.CustomCallback
        Select Case (CType(e.Parameters, String))
            ' Selected members are overwritten with empty strings rather than removed from the
            ' list. No entry in the list moves while the loop searches it.
            Case "del"
                Dim aList As List(Of String) = QuaroRel.UtilCommon.ConvStrToList(CType(Session("GlobalFaxContacts"), String), False)
                Dim aItem As String

                For Each aItem In DataGridView.GetSelectedFieldValues("oid")
                    If aList.Contains(aItem) Then
                        aList(aList.IndexOf(aItem)) = ""
                    End If
                Next

                Session("GlobalFaxContacts") = QuaroRel.UtilCommon.ConvListToStr(aList)

                DataGridView.Selection.UnselectAll()

            ' Adds the contacts selected in the picker grid and skips any already present.
            ' Example: the list "4,7" with 7 and 9 selected becomes 4, 7, 9.
            Case "sel"

                Dim aList As List(Of String) = QuaroRel.UtilCommon.ConvStrToList(CType(Session("GlobalFaxContacts"), String), False)
                Dim aItem As String

                For Each aItem In SelectGridView.GetSelectedFieldValues("oid")
                    If Not aList.Contains(aItem) Then
                        aList.Add(aItem)
                    End If
                Next

                Session("GlobalFaxContacts") = QuaroRel.UtilCommon.ConvListToStr(aList)
        End Select
    End Sub

    ''' <summary>
    ''' Refills the picker with every contact available in the current mode, using an empty group
    ''' filter, and clears its selection after each callback.
    ''' </summary>
    Private Sub SelectGridView_AfterPerformCallback(ByVal sender As Object, ByVal e As ASPxGridViewAfterPerformCallbackEventArgs) Handles SelectGridView.AfterPerformCallback
        Try
            UtilDevex.PopulateGridView(SelectGridView, aConfigDB.GetContactsByGroup("", "", 1, CBool(Me.ViewState("GlobalContact")), CType(aUserRow("usertype"), String), CType(aUserRow("oid"), Integer)), "oid")

            SelectGridView.Selection.UnselectAll()
        Catch ex As Exception
            UtilDevex.ShowEx(SelectGridView, ex)
        End Try
    End Sub

    Protected Sub EditPanel_Callback(ByVal source As Object, ByVal e As DevExpress.Web.ASPxClasses.CallbackEventArgsBase) Handles EditPanel.Callback
        DisplayRecord(CLng(e.Parameter))
    End Sub

    ''' <summary>
    ''' For the CSV export, the first and last name columns are shown and the combined Name column
    ''' is hidden. The grid is rebound before writing, and the file is named after the group.
    ''' </summary>
    Protected Sub ExportButton_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ExportButton.Click
        DataGridView.Columns(Resources.MainResource.FirstName).Visible = True
        DataGridView.Columns(Resources.MainResource.LastName).Visible = True
        DataGridView.Columns(Resources.MainResource.Name).Visible = False

        DisplaySelectedContacts()
        DataGridViewExporter.FileName = GroupName.Text
        DataGridViewExporter.WriteCsvToResponse(Localizer.GetCSVExportOptions())
    End Sub

End Class
