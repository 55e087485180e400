Imports DevExpress.Web.ASPxGridView
Imports FlShared
Imports ObleTo
Imports FlWeb
Imports ZaltaVo.Resources

Public Class License
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Set only in Page_Load when a license row exists, and otherwise left as Nothing;
    ''' StatusPanel_Callback relies on that Nothing to let trial and save callbacks through before
    ''' any license is stored.
    ''' </summary>
    Dim aUserRow As DataRow
    Dim aLicenseInfo As Hashtable
    Dim aConfigDB As New FlShared.ConfigDB
    Dim aDT As DataTable
    Dim aRow As DataRow
    Dim aTable As String = "fl_license"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' With an empty license table the login check is skipped, so a fresh install can reach
            ' this page and start a trial; OID -1 marks that no stored row is known.
            If aConfigDB.GetCount(aTable) = 0 Then
                If Not Page.IsPostBack And Not Page.IsCallback Then
                    OID.Value = "-1"
                    Status.Text = "No license key available"
                    TrialButton.Visible = True
                End If
            Else
                TrialButton.Visible = False
                ' This check also runs on callbacks, so the session values below are loaded before
                ' StatusPanel_Callback checks the role.
                LoginMgr.CheckCurUser(Session, Response, Page.IsCallback)
                aUserRow = CType(Session("User"), DataRow)
                aLicenseInfo = CType(Session("LicenseInfo"), Hashtable)

                If Not Page.IsPostBack And Not Page.IsCallback Then
                    Display()
                    ' Non-admins can still see the license details, but they get no key entry and
                    ' no save button.
                    If aUserRow("userrole") <> "Admin" Then
                        SaveButton.Visible = False
                        LicenseEntryTable.Visible = False
                    End If
                End If
            End If

        Catch ex As Exception
            UtilDevex.ShowEx(Status, ex, MainResource.ErrorColon)
        End Try
    End Sub

    Sub Display()
        Try
            Dim aLicenseInfo As Hashtable
            aLicenseInfo = UtilLicense.GetLicenseDetails(Trim(LicenseKey.Text))
            ' OID defaults to -1 and is replaced by the oid of the first stored row; later saves
            ' update the row that this value selects.
            OID.Value = "-1"
            aRow = aConfigDB.GetFirstRow(aTable)
            If aRow IsNot Nothing Then
                OID.Value = CStr(aRow.Item("oid"))
                aLicenseInfo = UtilLicense.GetLicenseDetails(CStr(aRow.Item("licensekey")))
                LicenseStatusLabel.Text = CStr(aLicenseInfo.Item("licstatustext"))
                MaxUserLabel.Text = CStr(aLicenseInfo.Item("maxusertext"))
                ' The current user count is shown next to the licensed maximum so the two can be
                ' compared.
                UserCountLabel.Text = aConfigDB.GetCount("fl_user").ToString
                MaxLineLabel.Text = CStr(aLicenseInfo.Item("maxlinetext"))
            Else
                Status.Text = MainResource.EnterValidLicenseKey
            End If

        Catch ex As Exception
            UtilDevex.ShowEx(Status, ex, MainResource.ErrorColon)
        End Try
    End Sub

    Sub SaveTrial()
        Try
            Dim aLicInfo As Hashtable = New Hashtable
            Dim aLicKey As String
            Dim aDate As Date = Today
            aDate = aDate.AddDays(30)
            aLicInfo.Item("pdtcode") = "5"
            aLicInfo.Item("version") = "02"
            aLicInfo.Item("lictype") = "1"
            ' Stored as a six-character yymmdd string: the last two digits of the year, then the
            ' month and the day, each padded by PadZero to width 2, so day 9 becomes 09.
            aLicInfo.Item("enddate") = aDate.Year.ToString.Substring(2, 2) & UtilEncrypt.PadZero(aDate.Month.ToString, 2) & UtilEncrypt.PadZero(aDate.Day.ToString, 2)
            aLicInfo.Item("maxuser") = 5
            aLicInfo.Item("maxline") = 4
            aLicKey = UtilLicense.GenLicenseKey(aLicInfo)
            ' The trial key is written only into an existing row matched by OID; if no row
            ' matches, nothing is saved and no redirect happens.
            aDT = aConfigDB.GetDTByOID(aTable, OID.Value)
            If aDT.Rows.Count > 0 Then
                aRow = aDT.Rows(0)
                aRow.BeginEdit()
                aRow.Item("licensekey") = aLicKey
                aRow.EndEdit()
                aConfigDB.UpdateDT(aDT)
                DevExpress.Web.ASPxClasses.ASPxWebControl.RedirectOnCallback("Login.aspx")
                Exit Sub
            End If
        Catch ex As Exception
            UtilDevex.ShowEx(Status, ex, MainResource.ErrorColon)
        End Try
    End Sub

    Sub SaveRecord()
        Try
            Dim aLicenseInfo As Hashtable
            aLicenseInfo = UtilLicense.GetLicenseDetails(Trim(LicenseKey.Text), aConfigDB.GetAllLocalLDAPUserCount, 0, "5")
            ' Cleared first, so the client sees 1 only after a save that refreshes the display.
            StatusPanel.JSProperties("cpShowLicense") = ""
            ' Checks run in order: the key must be valid, then not expired, then the current user
            ' count must not exceed maxuser; the first failure sets its own status message and
            ' nothing is written.
            If CBool(aLicenseInfo.Item("validlic")) Then
                If Not aLicenseInfo.Item("expiredlic") Then
                    ' Equal counts pass: 5 users with maxuser 5 are accepted, and 6 are rejected.
                    If aConfigDB.GetCount("fl_user") <= aLicenseInfo.Item("maxuser") Then
                        aDT = aConfigDB.GetDTByOID(aTable, OID.Value)
                        If aDT.Rows.Count > 0 Then
                            aRow = aDT.Rows(0)
                            aRow.BeginEdit()
                            aRow.Item("licensekey") = Trim(LicenseKey.Text)
                            aRow.EndEdit()
                            aConfigDB.UpdateDT(aDT)
                        End If

                        ' OID -1 means the page opened with no stored license, so the user is sent
                        ' to the login page instead of refreshing the display.
                        If OID.Value = "-1" Then
                            DevExpress.Web.ASPxClasses.ASPxWebControl.RedirectOnCallback("Login.aspx")
                            Exit Sub
                        Else
                            Call Display()
                            Status.Text = MainResource.DataSaved
                            StatusPanel.JSProperties("cpShowLicense") = "1"
                        End If
                    Else
                        Status.Text = MainResource.LicenseUserLimitExceeded
                    End If
                Else
                    Status.Text = MainResource.LicenseKeyExpired
                End If
            Else
                Status.Text = MainResource.LicenseKeyInvalid
            End If
        Catch ex As Exception
            UtilDevex.ShowEx(Status, ex, MainResource.ErrorColon)
        End Try
    End Sub

    Protected Sub StatusPanel_Callback(ByVal source As Object, ByVal e As DevExpress.Web.ASPxClasses.CallbackEventArgsBase) Handles StatusPanel.Callback
        ' The clear request is handled before the role check, so any user can clear the status
        ' text.
        If e.Parameter = "clear" Then
            UtilDevex.ClearText(Status)
        ElseIf aUserRow IsNot Nothing AndAlso aUserRow("userrole") <> "Admin" Then
            Exit Sub
        ElseIf e.Parameter = "trial" Then
            Call SaveTrial()
        Else
            Call SaveRecord()
        End If
        If e.Parameter = "clear" Then Exit Sub
    End Sub

    Protected Sub LicensePanel_Callback(ByVal source As Object, ByVal e As DevExpress.Web.ASPxClasses.CallbackEventArgsBase) Handles LicensePanel.Callback
        ' Reloads the labels from the first stored license row.
        Call Display()
    End Sub


End Class
