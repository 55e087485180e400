' An admin page that loads system settings into form controls on the first request and writes them
' back when Save is clicked. When web sessions are enabled, Page_Load first checks that the
' session user is an admin. It then calls Display, which fills the controls from SysConfigMgr.
' SaveConfigBtn_Click validates the page and builds a fresh SysConfig. PopulateSysConfig copies
' the controls into that object, and UpdateSysConfig stores it. The aSysConfig field links the
' click handler and PopulateSysConfig, so it must be assigned before PopulateSysConfig runs.
Imports System
Imports ObleTo
Imports FlWeb

Partial Public Class SystemConfiguration
    Inherits System.Web.UI.Page

    Private aSysConfigMgr As New SysConfigMgr()
    ''' <summary>
    ''' Assigned by Display or SaveConfigBtn_Click. PopulateSysConfig writes into it without
    ''' creating it.
    ''' </summary>
    Private aSysConfig As SysConfig

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' The access checks run only when WEB_SESSION is set. Otherwise any visitor reaches
            ' Display.
            If UtilConstants.WEB_SESSION Then
                UtilCommon.aSessionUser = CType(Session.Item("User"), User)

                If UtilCommon.aSessionUser Is Nothing Then
                    ' Response.Redirect(url) ends the response by throwing ThreadAbortException,
                    ' so a null user never reaches the role check below.
                    Response.Redirect("Out.aspx")
                End If
                ' String.Equals is case-sensitive, so only the exact role text "Admin" gets
                ' through.
                If Not UtilCommon.aSessionUser.UserRole.Equals("Admin") Then
                    Response.Redirect("Out.aspx")
                End If
            End If

            ' On a postback the controls keep their posted values, so the user's edits are not
            ' overwritten before the click handler reads them.
            If Not Page.IsPostBack Then
                Display()
            End If
        Catch ex As System.Threading.ThreadAbortException
            ' The abort raised by Response.Redirect is rethrown so the general handler below does
            ' not report it as an error.
            Throw
        Catch ex As Exception
            UtilWeb.ShowEx(Status, ex)
        End Try
    End Sub

    Protected Sub Display()
        aSysConfig = aSysConfigMgr.GetSysConfig()
        DebugCBox.Checked = aSysConfig.Debug
        ' Numeric settings are shown as text, and PopulateSysConfig parses them back with CInt.
        ProcMsgTimingTBox.Text = CStr(aSysConfig.ProcMsgTiming)
        DefaultEmailTBox.Text = aSysConfig.DefaultEmail
        UseIntSMTPCBox.Checked = aSysConfig.UseIntSMTP
        UsePOP3CBox.Checked = aSysConfig.UsePOP3
        SmtpPortTBox.Text = CStr(aSysConfig.SmtpPort)
        NeedAuthCBox.Checked = aSysConfig.NeedAuth
        SmtpRemDupSenderCBox.Checked = aSysConfig.SmtpRemDupSender
        Pop3PortTBox.Text = CStr(aSysConfig.Pop3Port)
        Pop3TimingTBox.Text = CStr(aSysConfig.Pop3Timing)
    End Sub

    Protected Sub SaveConfigBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveConfigBtn.Click
        Page.Validate()
        If Not Page.IsValid Then
            Return
        End If
        ' A new object is used because the one loaded by Display is not kept across postbacks. Any
        ' property that PopulateSysConfig does not set keeps the new object's default.
        aSysConfig = New SysConfig()
        PopulateSysConfig()
        aSysConfigMgr.UpdateSysConfig(aSysConfig)
    End Sub

    Protected Sub PopulateSysConfig()
        aSysConfig.Debug = DebugCBox.Checked
        ' CInt throws on non-numeric text, and nothing here catches it. Decimal text is rounded to
        ' even, so "2.5" becomes 2.
        aSysConfig.ProcMsgTiming = CInt(ProcMsgTimingTBox.Text)
        ' No control exists for MaintTiming, so every save writes 1000 whatever value was stored
        ' before.
        aSysConfig.MaintTiming = 1000
        aSysConfig.DefaultEmail = DefaultEmailTBox.Text
        aSysConfig.UseIntSMTP = UseIntSMTPCBox.Checked
        aSysConfig.UsePOP3 = UsePOP3CBox.Checked
        aSysConfig.SmtpPort = CInt(SmtpPortTBox.Text)
        aSysConfig.NeedAuth = NeedAuthCBox.Checked
        aSysConfig.SmtpRemDupSender = SmtpRemDupSenderCBox.Checked
        aSysConfig.Pop3Port = CInt(Pop3PortTBox.Text)
        aSysConfig.Pop3Timing = CInt(Pop3TimingTBox.Text)
    End Sub
End Class
