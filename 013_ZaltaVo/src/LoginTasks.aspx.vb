Imports ZaltaVo.UtilWeb
Imports System.Web.UI
Imports ZaltaVo.UtilConstants

Partial Public Class LoginTasks
    Inherits System.Web.UI.Page
    Private aUser As User
    Private aMgr As UserMgr
    ''' <summary>
    ''' Records the login time, writes the user back to the session, then routes the user by role:
    ''' "Normal" goes to FMSendSMS.aspx and any other role to SMSMainFrame.aspx.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim aUserRole As String
        Try
            aUser = Session("User")
            If WEB_SESSION Then
                If aUser Is Nothing Then
                    ' Redirect with False does not end the response, so Exit Sub is what stops the
                    ' missing user from reaching SetLastLogin.
                    Response.Redirect("Out.aspx", False)
                    Exit Sub
                End If
            End If
            aMgr = New UserMgr
            aMgr.SetLastLogin(aUser)
            Session("User") = aUser
            aUserRole = aUser.UserRole
            If aUserRole = "Normal" Then
                Response.Redirect("FMSendSMS.aspx", False)
            Else
                Response.Redirect("SMSMainFrame.aspx", False)
            End If

        Catch ex As Exception
            ShowEx(Status, ex)
        End Try
    End Sub

End Class
