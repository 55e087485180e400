Imports FlShared
Imports FlWeb

''' <summary>
''' The login page, also the logout page (FlShared OutPg): opening it ends the session; a user id
''' and password that LoginMgr accepts lead to the main frame.
''' </summary>
Public Class Login
    Inherits System.Web.UI.Page

    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents UserID As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Password As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents LoginButton As Global.System.Web.UI.WebControls.Button
    Protected WithEvents Status As Global.System.Web.UI.WebControls.Label
    Protected WithEvents SmsGateway As Global.System.Web.UI.WebControls.CheckBox

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Only the first GET ends the session, so opening the page logs out; the login postback
        ' must keep its session, or the user LoginMgr stores in it would be lost.
        If Not IsPostBack Then Session.Abandon()
    End Sub

    Protected Sub LoginButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LoginButton.Click
        Try
            ' When the SMS gateway box is checked, login goes through LoginSMS, which returns the
            ' page to open, or "" when refused.
            If SmsGateway.Checked Then
                ' The user id is trimmed, but the password is passed exactly as typed.
                Dim aPage As String = LoginMgr.LoginSMS(Session, Trim(UserID.Text), Password.Text)
                ' Passing False stops Redirect from ending the response, so it throws no
                ' ThreadAbortException that the Catch below would show as a login error.
                If aPage <> "" Then Response.Redirect(aPage, False) Else Status.Text = Resources.MainResource.InvalidUser
            ElseIf LoginMgr.Login(Session, Trim(UserID.Text), Password.Text) Then
                Response.Redirect(MainPg, False)
            Else
                Status.Text = Resources.MainResource.InvalidUser
            End If
        Catch ex As Exception
            ' Any other failure during login is shown in the Status label, after the localized
            ' error prefix.
            UtilDevex.ShowEx(Status, ex, Resources.MainResource.ErrorColon)
        End Try
    End Sub

End Class
