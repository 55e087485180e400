' Custom setup action that RunInstaller(True) exposes to installer tools. Install starts an
' external web-server tool that registers the assembly's folder as a web application under a fixed
' GUID, start page and optional port. It then uses the DP_TargetDir parameter to update the system
' config and write database server details into the config database. Rollback and Uninstall both
' start that tool to unregister the same GUID. Errors inside each Try block appear in a message
' box and are not rethrown.
Imports System.ComponentModel
Imports System.Configuration.Install
Imports System.IO
Imports System.Diagnostics
Imports System.Runtime.InteropServices
Imports ZaltaVo

<RunInstaller(True)> Public Class MyInstallerClass
    Inherits System.Configuration.Install.Installer

    'Installer overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Contained components are released only on an explicit dispose, but the base Dispose
        ' always runs.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    Friend WithEvents ServiceController1 As System.ServiceProcess.ServiceController
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ServiceController1 = New System.ServiceProcess.ServiceController

    End Sub
    ''' <summary>
    ''' Install registers this GUID, and Rollback and Uninstall remove it, so changing it would
    ''' leave earlier registrations in place.
    ''' </summary>
    Const AppGUID As String = "77E9B21F-3CC7-487F-91DF-AF320747135A"
    Const DefaultAppPort As String = "" ' pick a random free port, Sorry can not pick it since it will cause firewall dialog box to show up for every build!
    Const DefaultStartPage As String = "default.aspx"

    Const CassiniService As String = "UltiDev Cassini Web Server for ASP.NET 2.0"

    Private aSysConfigMgr As ZaltaVo.SysConfigMgr = New ZaltaVo.SysConfigMgr
    Private aSysConfig As ZaltaVo.SysConfig

    Private aMgr As ZaltaVo.DBServerInfoMgr = New ZaltaVo.DBServerInfoMgr
    Private aDBServer As ZaltaVo.DBServer

    ''' <summary>
    ''' Install sets this field before PopulateDBServerInfo reads it, so that order must be kept.
    ''' </summary>
    Private install_path As String = ""
    Private aUser As ZaltaVo.UserMgr = New ZaltaVo.UserMgr
    Private aCmdCollection As Collection
    Sub New()
        MyBase.New()
        'This call is required by the Component Designer.
        InitializeComponent()
    End Sub

    Public Overrides Sub [Install](ByVal stateSaver As IDictionary)
        ' The base Install runs first, so the standard installer steps finish before the custom
        ' ones start.
        MyBase.Install(stateSaver)
        Dim inAppPort As String = Context.Parameters("APPPORT")
        If inAppPort = "" Then
            inAppPort = ""
        End If
        ' This yields /register "folder" GUID default.aspx port N/A. The folder is this assembly's
        ' directory, not DP_TargetDir, and an empty port leaves that slot blank.
        Dim lStartInfo As ProcessStartInfo = UtilCassini.GetRegisterCassiniInfo(UtilDir.GetInstalledPath(), _
                                                                                AppGUID, _
                                                                                DefaultStartPage, _
                                                                                inAppPort)
        ' The tool is not waited on, and this call sits outside the Try, so a failure to start it
        ' goes back to the installer.
        Dim lProcess As Process = Process.Start(lStartInfo)

        Dim errorMSg As String = ""
        Try
            ' If DP_TargetDir is missing, ToString on Nothing throws, and every config step below
            ' is skipped.
            install_path = Context.Parameters("DP_TargetDir").ToString()

            '##################################################
            'system config
            aSysConfigMgr.SetConnectionStr(install_path)
            ' The config is read, one flag is set and the whole record is written back.
            aSysConfig = aSysConfigMgr.GetSysConfig
            aSysConfig.UseIntSMTP = True
            aSysConfigMgr.UpdateSysConfig(aSysConfig)


            aDBServer = New ZaltaVo.DBServer
            Me.PopulateDBServerInfo()
            aMgr.SetConnStr("Provider=Microsoft.Jet.OLEDB.4.0; Mode=ReadWrite|Share Deny None; Data Source=" + install_path + "\data\fluidcfg.mdb;Jet OLEDB:Database Password=YOUR_DB_PASSWORD;")
            ' Both table checks run before UpdateServerInfo writes the record that
            ' PopulateDBServerInfo filled.
            aMgr.CheckTableIntegrity()
            aUser.SetConnStr("Provider=Microsoft.Jet.OLEDB.4.0; Mode=ReadWrite|Share Deny None; Data Source=" + install_path + "\data\fluidcfg.mdb;Jet OLEDB:Database Password=YOUR_DB_PASSWORD;")
            aUser.CheckTableIntegrity()
            aMgr.UpdateServerInfo(aDBServer)

        Catch ex As Exception
            ' The error is reported but swallowed, so setup carries on as if this step had
            ' succeeded.
            MsgBox(ex.Message, , "Fluid Install Error")
        End Try
    End Sub

    Protected Sub PopulateDBServerInfo()
        'Local file database
        aDBServer.UserID = ""
        aDBServer.Password = ""
        aDBServer.DBType = ZaltaVo.UtilConstants.ACCESS_FLAG
        ' The path is joined by plain concatenation, so whether a separator appears before data
        ' depends on how install_path ends.
        aDBServer.Server = install_path + "data\fluidlog.mdb"
    End Sub

    Public Overrides Sub Rollback(ByVal savedState As IDictionary)
        MyBase.Rollback(savedState)
        Try
            ' Unlike in Install, starting the tool here is inside the Try, so a failure shows a
            ' message and the rollback carries on.
            Dim lStartInfo As ProcessStartInfo = UtilCassini.GetUnregisterCassiniInfo(AppGUID)
            Dim lProcess As Process = Process.Start(lStartInfo)
        Catch ex As Exception
            MsgBox(ex.Message, , "Fluid Rollback Error")
        End Try
    End Sub

    Public Overrides Sub Uninstall(ByVal stateSaver As IDictionary)
        MyBase.Uninstall(stateSaver)

        Try
            Dim lStartInfo As ProcessStartInfo = UtilCassini.GetUnregisterCassiniInfo(AppGUID)
            Dim lProcess As Process = Process.Start(lStartInfo)
        Catch ex As Exception
            MsgBox(ex.Message, , "Fluid Uninstall Error")
        End Try

    End Sub

    ' This execute windows command is not tested or used
    Private Sub RunCmd(ByVal aCmdCollection As Collection)
        Try
            Dim aProcess As Process = New Process
            Dim afrom As String = ""

            aProcess.StartInfo.FileName = "cmd.exe"
            ' Redirecting the standard streams requires UseShellExecute to be False.
            aProcess.StartInfo.UseShellExecute = False
            aProcess.StartInfo.CreateNoWindow = True
            aProcess.StartInfo.RedirectStandardOutput = True
            aProcess.StartInfo.RedirectStandardInput = True
            aProcess.StartInfo.RedirectStandardError = True

            aProcess.StartInfo.WorkingDirectory = Context.Parameters("DP_TargetDir").ToString()
            aProcess.Start()
            Dim sIn As StreamWriter = aProcess.StandardInput

            sIn.AutoFlush = True
            Dim iIndex As Integer
            ' A VB Collection is 1-based, so the loop runs from 1 to Count.
            For iIndex = 1 To aCmdCollection.Count
                sIn.Write(aCmdCollection.Item(iIndex) & System.Environment.NewLine)
            Next
            ' The exit line ends the shell, which lets WaitForExit return.
            sIn.Write("exit" + System.Environment.NewLine)

            aProcess.WaitForExit()
            If aProcess.HasExited = False Then
                aProcess.Kill()
            End If

            sIn.Flush()

        Catch ex As Exception
            Console.Write(ex.Message)
        End Try

    End Sub

End Class
