Imports DevExpress.Web.ASPxCallbackPanel
Imports DevExpress.Web.ASPxEditors
Imports DevExpress.Web.ASPxGridView
Imports Xunit

' The Services page on the service manager stand-in (stubs/ServiceManager): its application folder is
' the one above this output folder, whose core/ is made a link to this folder, so that ElleVia and the
' ElleVia Attendant (row 1) built beside the tests are the installed services.
Partial Public Class SiteTests

    Private Shared Sub LinkCore()
        Dim aCore As String = FlShared.UtilElleVia.GetAppPath() & "core"
        If Not IO.Directory.Exists(aCore) Then Process.Start("ln", "-s """ & AppDomain.CurrentDomain.BaseDirectory & """ """ & aCore & """").WaitForExit()
    End Sub

    Private Class TestServices
        Inherits Services
        Protected Overrides ReadOnly Property SupportAutoEvents As Boolean = False

        Public Sub New()
            LinkCore()
            DataGridView = New ASPxGridView With {.KeyFieldName = "oid"}
            Status = New Label
            EditStatus = New Label
            EditStatusPanel = New ASPxCallbackPanel
            OID = New HiddenField
            SaveButton = New ASPxButton
            DisplayName = New ASPxLabel
            RadioLocalSystem = New ASPxRadioButton
            RadioAccount = New ASPxRadioButton
            AccountName = New ASPxTextBox
            AccountPassword = New ASPxTextBox
            Dim aContext As HttpContext = NewContext()
            LoginMgr.Login(aContext.Session, "admin", "admin")
            ProcessRequest(aContext)
        End Sub

        ''' <summary>The Attendant's row ticked and the grid's callback raised, as the page's Start and Stop
        ''' images do; gives the row's status as the page reads it next.</summary>
        Public Function Act(ByVal inAction As String) As Integer
            DataGridView.Selection.SetSelectionByKey(1, True)
            DataGridView.RaisePostBackEvent(inAction)
            Return CInt(GetServiceDT().Rows(1)("scstatus"))
        End Function

        Public Function Logon(ByVal inAccount As String) As String
            DisplayRecord(1)
            RadioLocalSystem.Checked = inAccount = ""
            RadioAccount.Checked = inAccount <> ""
            AccountName.Text = inAccount
            SaveRecord()
            DisplayRecord(1)
            Return If(RadioLocalSystem.Checked, "LocalSystem", AccountName.Text) & "|" & CStr(GetServiceDT().Rows(1)("startname"))
        End Function
    End Class

    <Fact>
    Public Sub ServicesPageStartsAndStopsTheAttendantOfThisFolder()
        Dim aPage As New TestServices
        Try
            Assert.Equal(ServiceProcess.ServiceControllerStatus.Running, CType(aPage.Act("startsvc"), ServiceProcess.ServiceControllerStatus))
            Assert.Equal(ServiceProcess.ServiceControllerStatus.Stopped, CType(New TestServices().Act("stopsvc"), ServiceProcess.ServiceControllerStatus))
        Finally
            QuaroRel.UtilService.StopSvcWMI("ElleVia Attendant")
        End Try
    End Sub

    <Fact>
    Public Sub ServicesPageSavesTheLogonAccountAndBackToLocalSystem()
        IO.File.Delete(FlShared.UtilElleVia.GetAppPath() & "services.txt")
        Assert.Equal(".\faxuser|.\faxuser", New TestServices().Logon("faxuser"))
        Assert.Equal("LocalSystem|LocalSystem", New TestServices().Logon(""))
    End Sub

End Class
