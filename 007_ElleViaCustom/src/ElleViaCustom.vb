' Installer component that the .NET installation tooling runs to set up and tear down the
' application around its own assembly folder. Install registers the web folder with Cassini under
' a fixed application GUID and port, writes a printer INI file, recreates the "FF Int" printer
' through shell commands and starts two services. Uninstall unregisters the same GUID, deletes the
' INI and removes the printer. Both log each step to log\install.txt and catch every exception, so
' a failure ends the remaining steps without being raised to the installer.
Imports System.Collections
Imports System.Configuration.Install
Imports System.Diagnostics
Imports QuaroRel.UtilProc
Imports QuaroRel.UtilCommon
Imports FlWeb.UtilCassini

<System.ComponentModel.RunInstaller(True)> Public Class ElleViaCustom
    Inherits System.Configuration.Install.Installer

#Region " Component Designer generated code "

    'Installer overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

#End Region

    ''' <summary>
    ''' Register and unregister both use this key, so the two calls must share it.
    ''' </summary>
    Const AppGUID As String = "9C5447D3-EDDB-4F52-9CE9-294FE7A0C21D"
    ''' <summary>
    ''' Used when the APPPORT installer parameter is missing or empty.
    ''' </summary>
    Const DefaultAppPort As String = "7786"
    Const DefaultStartPage As String = "default.aspx"
    Const CassiniService As String = "UltiDev Cassini Web Server for ASP.NET 2.0"

    Private i As Integer

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Builds start info to run the system-folder executable with /install, hidden and without the
    ''' shell; its /remove counterpart follows.
    ''' </summary>
    Public Function GetInstallFMSvcInfo() As ProcessStartInfo
        Dim psi As New ProcessStartInfo
        psi.FileName = System.Environment.GetFolderPath(Environment.SpecialFolder.System) + "\faxman4.exe"
        psi.Arguments = String.Format("/install")
        psi.CreateNoWindow = True
        psi.UseShellExecute = False
        Return psi
    End Function

    Public Function GetUnInstallFMSvcInfo() As ProcessStartInfo
        Dim psi As New ProcessStartInfo
        psi.FileName = System.Environment.GetFolderPath(Environment.SpecialFolder.System) + "\faxman4.exe"
        psi.Arguments = String.Format("/remove")
        psi.CreateNoWindow = True
        psi.UseShellExecute = False
        Return psi
    End Function

    Public Overrides Sub Install(ByVal stateSaver As Collections.IDictionary)
        MyBase.Install(stateSaver)

        Dim LogFile As String
        ' AppPath is the parent folder of this assembly, so every path below lives under the
        ' install directory.
        Dim AppPath As String = System.IO.Directory.GetParent(GetAssemblyPath).FullName
        LogFile = AppPath & "\log\install.txt"

        Try
            WriteLog("Install Run", LogFile, "")
            CreateFolder(AppPath & "\log")

            ' A missing key yields Nothing, which VB treats as equal to "", so it also falls back:
            ' with no APPPORT given, AppPort becomes "7786".
            Dim AppPort As String = Context.Parameters("APPPORT")
            If AppPort = "" Then
                AppPort = DefaultAppPort
            End If
            WriteLog("AppPort - " & AppPort, LogFile, "")

            Dim psi As ProcessStartInfo

            '' Cassini ''

            psi = GetRegisterCassiniInfo(AppPath & "\web", AppGUID, DefaultStartPage, AppPort)
            ' Process.Start returns without waiting, so the next log entry records the launch, not
            ' the finished registration.
            Process.Start(psi)
            WriteLog("Cassini registered", LogFile, "")

            Dim FFString As String
            Dim FFIntLogFile, FFIntPrintPath, FFINIPath As String
            Dim sh As Collection

            FFString = ""
            FFIntLogFile = AppPath + "\log\ffintinst.txt"
            FFIntPrintPath = AppPath + "\working\print"
            FFINIPath = AppPath + "\core\ffintinst.ini"

            ' The INI names the printer, the command-line program it hands print jobs to, numeric
            ' print settings, and the log and spool paths under AppPath.
            FFString = "[FaxInstall]" + vbNewLine + "PrinterName=FF Int" + vbNewLine + "AppPath=" + AppPath + "\core\FluidIntPrintCMD.exe" + vbNewLine + _
                        "Resolution=2" + vbNewLine + "PageSize=2" + vbNewLine + "PageOrientation=1" + vbNewLine + _
                        "LogFile=" + FFIntLogFile + vbNewLine + "PrintFilesPath=" + FFIntPrintPath

            ' The file must exist before the faxinstall command below reads it.
            WriteTextToFile(FFString, FFINIPath, False, "")

            'Delete ff int printer if it exists
            sh = New Collection
            sh.Add("DeletePrn4 ""FF Int""")
            sh.Add("faxinstall """ + FFINIPath + """")
            ' Deleting first lets a reinstall re-add the printer cleanly rather than collide with
            ' an existing one.
            RunCommand(sh)
            WriteLog("FF Int added", LogFile, "")

            'Start services
            StartSvc("ElleVia Attendant")
            ' The Attendant service is started before the main service.
            StartSvc("ElleVia")

            WriteLog("Services started", LogFile, "")

        Catch ex As Exception
            ' The exception is logged and not rethrown, so the install still reports success.
            WriteLog("Err - " & GetExMessage(ex), LogFile, "")
        End Try

    End Sub

    Public Overrides Sub Uninstall(ByVal mySavedState As Collections.IDictionary)
        ' The base uninstall runs before this custom cleanup.
        MyBase.Uninstall(mySavedState)

        Dim LogFile As String
        Dim AppPath As String = System.IO.Directory.GetParent(GetAssemblyPath).FullName
        LogFile = AppPath & "\log\install.txt"

        Try
            WriteLog("Uninstall Run", LogFile, "")

            Dim psi As ProcessStartInfo

            'Unregister Cassini web service first
            psi = GetUnregisterCassiniInfo(AppGUID)
            Process.Start(psi)
            WriteLog("Cassini Unregistered", LogFile, "")

            ' Removes the INI written during Install.
            DeleteFile(AppPath & "\core\ffintinst.ini")
            WriteLog("ffint.ini deleted", LogFile, "")

            Dim sh As New Collection
            sh.Add("DeletePrn4 ""FF Int""")
            RunCommand(sh)
            WriteLog("FF Int deleted", LogFile, "")

        Catch ex As Exception
            WriteLog("Err - " & GetExMessage(ex), LogFile, "")
        End Try

    End Sub

End Class
