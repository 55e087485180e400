Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports DevExpress.Web.ASPxEditors
Imports DevExpress.Web.Data
Imports DevExpress.Web.ASPxGridView
Imports ObleTo.UtilLicense
Imports System.Web.HttpServerUtility
Imports ZaltaVo.UtilWeb
Imports ZaltaVo.UtilConstants

Partial Public Class LicenseConfig
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' A fresh instance per request, filled either from GetLicenseInfo or GetLicenseDetails, and
    ''' read by Display through keys such as "canproceed" and "lictype".
    ''' </summary>
    Private aMgr As New LicenseInfoMgr
    Private aEditRecord As Hashtable

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Try
            ' License data is loaded only on the first request. A license that already allows
            ' proceeding skips this page and goes to Login.aspx.
            If Not Page.IsPostBack Then
                aEditRecord = aMgr.GetLicenseInfo
                If aEditRecord("canproceed") Then
                    Response.Redirect("Login.aspx")
                End If
                Display()
            End If
        Catch ex As Exception
            ShowEx(Status, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Any exception here, including a record that was never loaded, is caught and ignored, so the
    ''' labels keep their markup values.
    ''' </summary>
    Sub Display()

        Try
            TitleLabel.Text = "Fluid SMS Gateway 2.0"
            EvalButton.Text = EVAL_BTN_MSG
            LicenseTypeLabel.Text = aEditRecord("lictype")
            LicenseStatusLabel.Text = aEditRecord("licstatustext")
            LicenseLineLabel.Text = aEditRecord("maxlinetext")
            LicenseLimitLabel.Text = aEditRecord("maxusertext")
        Catch ex As Exception

        End Try
    End Sub

    Protected Sub SaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveButton.Click

        Try
            aEditRecord = New Hashtable
            ' The trimmed key is checked with product code "2", the same code the evaluation
            ' record uses. Nothing is stored unless "canproceed" is true.
            aEditRecord = GetLicenseDetails(Trim(LicenseKey.Text), 0, 0, "2")
            If aEditRecord("canproceed") Then
                Display()
                aMgr.UpdateLicenseInfo(aEditRecord)
                Status.Text = "Data saved"
                Response.Redirect("Login.aspx")
            Else
                Status.Text = "The license key is invalid"
            End If

        Catch ex As Exception
            ShowEx(Status, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds and stores an evaluation license with product "2", version "02", type "1", 10 users
    ''' and 4 lines, ending 30 days from today, then goes to login.
    ''' </summary>
    Protected Sub EvalButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EvalButton.Click
        Dim aNow As DateTime
        Dim licexp As String
        Dim aRec As Hashtable
        Dim aLicKey As String
        Dim aExpDate As DateTime
        Try
            aExpDate = Now.AddDays(30)
            licexp = aExpDate.Year.ToString.Substring(2, 2) + PadZero(aExpDate.Month.ToString, 2) + PadZero(aExpDate.Day.ToString, 2)
            aRec = New Hashtable
            aNow = Today.AddDays(30)
            aRec("pdtcode") = "2"
            aRec("version") = "02"
            aRec("lictype") = "1"
            ' End date is six characters: the last two digits of the four-digit year, then month
            ' and day, each run through PadZero to width 2.
            aRec("enddate") = aNow.Year.ToString.Substring(2, 2) + PadZero(aNow.Month.ToString, 2) + PadZero(aNow.Day.ToString, 2)
            aRec("maxuser") = 10
            aRec("maxline") = 4
            ' The key is generated from the fields set above and saved with them in one record.
            aLicKey = GenLicenseKey(aRec)
            aRec("licensekey") = aLicKey
            aMgr.UpdateLicenseInfo(aRec)
            Response.Redirect("Login.aspx")
        Catch ex As Exception
            ShowEx(Status, ex)
        End Try
    End Sub
End Class
