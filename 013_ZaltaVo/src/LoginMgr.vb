Imports DevExpress.Web.ASPxClasses
Imports FlShared
Imports QuaroRel

''' <summary>
''' Logging in (the fl_user or fl_ldapuser row goes into Session("User"), the licence details
''' into Session("LicenseInfo")) and the check at the top of every page.
''' </summary>
Public Module LoginMgr

    ''' <summary>Local login first; LDAP users too when the setting enables LDAP.</summary>
    Public Function Login(ByVal inSession As HttpSessionState, ByVal inUserID As String, ByVal inPassword As String) As Boolean
        Dim aConfigDB As New FlShared.ConfigDB
        Dim aUser As DataRow = aConfigDB.GetLoginLocalUser(inUserID, inPassword)
        Dim aSetting As DataRow = aConfigDB.GetFirstRow(SettingTB)
        If aUser Is Nothing AndAlso aSetting IsNot Nothing AndAlso QuaroRel.UtilCommon.GetDBBoolean(aSetting("enableldap")) Then
            aUser = aConfigDB.GetLoginLDAPUser(inUserID)
            Dim aServer As DataRow = aConfigDB.GetFirstRow(LDAPServerInfoTB)
            If aUser IsNot Nothing AndAlso (aServer Is Nothing OrElse Not New LDAPMgr().GetLoginUser(aServer, inUserID, inPassword)) Then aUser = Nothing
        End If
        If aUser Is Nothing Then Return False
        inSession(CurUser) = aUser
        inSession(CurLicenseInfo) = aConfigDB.GetLicenseInfo()
        Return True
    End Function

    ''' <summary>SMS gateway login (fl_user of data\fluidcfg.mdb): the ZaltaVo.User goes into Session("User").
    ''' Returns the page to open: LoginTasks, or the licence page while the licence does not allow; "" if refused.</summary>
    Public Function LoginSMS(ByVal inSession As HttpSessionState, ByVal inUserID As String, ByVal inPassword As String) As String
        Dim aUser As User = New UserMgr().GetUser(inUserID, inPassword)
        If aUser Is Nothing Then Return ""
        If Not New LicenseInfoMgr().GetLicenseInfo()("canproceed") Then Return ConfigureLicensePg
        inSession(CurUser) = aUser
        Return "LoginTasks.aspx"
    End Function

    ''' <summary>Without a logged-in user the page goes to the session-out page.</summary>
    Public Sub CheckCurUser(ByVal inSession As HttpSessionState, ByVal inResponse As HttpResponse, ByVal inIsCallback As Boolean)
        If inSession(CurUser) Is Nothing Then SendTo(SessionOutPg, inResponse, inIsCallback)
    End Sub

    ''' <summary>As CheckCurUser; a user who is not Admin goes to the session-out page too.</summary>
    Public Sub CheckAdminCurUser(ByVal inSession As HttpSessionState, ByVal inResponse As HttpResponse, ByVal inIsCallback As Boolean)
        If inSession(CurUser) Is Nothing OrElse CType(inSession(CurUser), DataRow)("userrole") <> "Admin" Then SendTo(SessionOutPg, inResponse, inIsCallback)
    End Sub

    Private Sub SendTo(ByVal inUrl As String, ByVal inResponse As HttpResponse, ByVal inIsCallback As Boolean)
        If inIsCallback Then
            ASPxWebControl.RedirectOnCallback(inUrl)
        Else
            inResponse.Redirect(inUrl)
        End If
    End Sub

End Module
