' Test helper: the application folder as the service sees it (UtilElleVia.GetAppPath, the folder
' above the test binaries) with fresh data files, the settings a user enters on the site, empty
' working and fax-engine folders, the fax engine and the settings FaxMgr loads, as OnStart leaves
' them once the licence lets it go on. Tests run one at a time: the service keeps its state in globals.
Imports System.Net
Imports System.Net.Mail
Imports System.Net.Sockets
Imports System.Reflection
Imports LumiSoft.Net.SMTP.Server
Imports QuaroRel

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public MustInherit Class FaxServer
    Implements IDisposable

    Protected ReadOnly App As String = UtilElleVia.GetAppPath()
    Protected ReadOnly Config As New ConfigDB
    Protected ReadOnly FaxLog As New FaxLogDB
    Protected ReadOnly Mails As New ElleViaAtt.SendMailDB
    Protected ReadOnly Users As New Dictionary(Of String, Integer)
    Private aService As Service

    Protected Sub New()
        For Each aDir As String In {"working", "faxman", "log"}
            If Directory.Exists(App & aDir) Then Directory.Delete(App & aDir, True)
        Next
        Directory.CreateDirectory(App & "db")
        For Each aFile As String In Directory.GetFiles(Path.Combine(TestData.NewAppFolder(), "db"))
            File.Copy(aFile, App & "db/" & Path.GetFileName(aFile), True)
        Next
        Call New FluidMail().CheckFolders()
        Dim aPort As New TcpListener(IPAddress.Loopback, 0)
        aPort.Start()
        SetRow(Config, "fl_sys_config", "SmtpPort", CType(aPort.LocalEndpoint, IPEndPoint).Port)
        aPort.Stop()
        SetRow(Config, "fl_fmserver", "faxid", "ElleVia", "companyname", "Example Ltd", "coveroption", 2, "noticereceived", 1, "noticesentsuccess", 1, "noticesentfailure", 1,
            "sentokfiletype", 2, "sentfailfiletype", 0, "rcvokfiletype", 2)
        Add(Config, "fl_smtp_domain", "domainname", "fax.example.org")
        SetRow(Config, "fl_mailserver", "fr_email", "fax@example.org", "fr_name", "Fax Server")
        For Each aLine As Integer In {1, 2}
            Add(Config, "fl_modem", "line", aLine, "port", aLine, "send", True, "receive", True)
        Next
        For Each aName As String In {"alice", "bob", "carol", "dave"}
            Users(aName) = Add(Config, "fl_user", "userid", aName, "username", aName, "email", aName & "@example.org", "usertype", "Local", "userrole", "User")
        Next
        Add(Config, "fl_routingline", "line", 1, "useroid", Users("bob"))
        Add(Config, "fl_routingremoteid", "remoteid", "5559999", "useroid", Users("carol"))
        Add(Config, "fl_routingall", "useroid", Users("dave"))
        fx = New DataTech.FaxManNet.FaxMan
    End Sub

    ''' <summary>Loads the settings as OnStart does, after a test has changed them.</summary>
    Protected Sub Start()
        Dim aSettings As New FaxMgr
    End Sub

    ''' <summary>A new row as the site's pages add one: GetDTByOID(-1), then UpdateDT. Returns its oid.</summary>
    Protected Shared Function Add(ByVal inDB As GenericDB, ByVal inTable As String, ByVal ParamArray inValues() As Object) As Integer
        Return SetRow(inDB, inTable, inValues, "-1")
    End Function

    ''' <summary>Sets columns of the first row.</summary>
    Protected Shared Sub SetRow(ByVal inDB As GenericDB, ByVal inTable As String, ByVal ParamArray inValues() As Object)
        SetRow(inDB, inTable, inValues, CStr(inDB.GetFirstRow(inTable)("oid")))
    End Sub

    Private Shared Function SetRow(ByVal inDB As GenericDB, ByVal inTable As String, ByVal inValues() As Object, ByVal inOID As String) As Integer
        Dim aDT As DataTable = inDB.GetDTByOID(inTable, inOID)
        For i As Integer = 0 To inValues.Length - 1 Step 2
            aDT.Rows(0)(CStr(inValues(i))) = inValues(i + 1)
        Next
        inDB.UpdateDT(aDT)
        Return CInt(aDT.Rows(0)("oid"))
    End Function

    Protected Function Rows(ByVal inDB As GenericDB, ByVal inTable As String) As DataRow()
        Return inDB.GetDTSort(inTable, "oid").Rows.Cast(Of DataRow).ToArray()
    End Function

    ''' <summary>A one-page document made with System.Drawing (a PDF through ConvertMgr).</summary>
    Protected Function Document(ByVal inName As String) As String
        Dim aTif As String = App & "working/upload/" & Path.ChangeExtension(inName, "tif")
        Using aPage As New Drawing.Bitmap(800, 1000)
            Using g As Drawing.Graphics = Drawing.Graphics.FromImage(aPage)
                g.Clear(Drawing.Color.White)
                g.FillRectangle(Drawing.Brushes.Black, 100, 100, 600, 80)
            End Using
            aPage.Save(aTif, Drawing.Imaging.ImageFormat.Tiff)
        End Using
        Return If(inName.EndsWith(".pdf"), ConvertMgr.ConvertTif2PDFAuto(aTif, ""), aTif)
    End Function

    ''' <summary>The service's SMTP side on the port fl_sys_config gives, as OnStart sets it up.</summary>
    Protected ReadOnly Property Smtp As Service
        Get
            If aService Is Nothing Then aService = New Service()
            Return aService
        End Get
    End Property

    Protected Class Service
        Inherits FluidMail
        Private ReadOnly aServer As New SMTP_Server

        Public Sub New()
            Dim aRow As DataRow = New ConfigDB().GetFirstRow("fl_sys_config")
            GetType(FluidMail).GetField("aRow", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(Me, aRow)
            aServer.Port = CInt(aRow("SmtpPort"))
            aServer.MaxMessageSize = 20971520
            AddHandler aServer.StoreMessage, AddressOf smtp_NewMailEvent
            AddHandler aServer.AuthUser, AddressOf server_AuthenticateUser
            aServer.Enabled = True
        End Sub

        Public ReadOnly Property Port As Integer
            Get
                Return aServer.Port
            End Get
        End Property

        Public Sub Send(ByVal inMail As MailMessage, Optional ByVal inUser As String = Nothing)
            Using aClient As New SmtpClient("localhost", aServer.Port)
                If inUser IsNot Nothing Then aClient.Credentials = New NetworkCredential(inUser, inUser)
                aClient.Send(inMail)
            End Using
        End Sub

        Public Sub [Stop]()
            aServer.Dispose()
        End Sub
    End Class

    Public Sub Dispose() Implements IDisposable.Dispose
        If aService IsNot Nothing Then aService.Stop()
    End Sub

End Class
