Imports Xunit

''' <summary>
''' The installer classes run as the setup host calls them: with an InstallContext holding the
''' custom-action parameters. The web server registration program they start is replaced by a
''' script that records its arguments (ProgramFiles points at it).
''' </summary>
Public Class InstallerTests

    ''' <summary>
    ''' A fresh temp folder per test instance, used as ProgramFiles so the installers start the
    ''' recording script in place of the real registration program.
    ''' </summary>
    Private ReadOnly aProgramFiles As String = Path.Combine(Path.GetTempPath(), "pf-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly aCalls As String = Path.Combine(aProgramFiles, "calls.txt")

    Public Sub New()
        ' The folder and file names must match where the installers look under ProgramFiles.
        Dim aFolder As String = Path.Combine(aProgramFiles, "UltiDev", "Cassini Web Server for ASP.NET 2.0")
        Directory.CreateDirectory(aFolder)
        Dim aExe As String = Path.Combine(aFolder, "UltiDevCassinWebServer2.exe")
        ' The script appends its arguments as one line to calls.txt, so each registration call is
        ' recorded.
        File.WriteAllText(aExe, "#!/bin/sh" & vbLf & "echo ""$@"" >> """ & aCalls & """" & vbLf)
        ' The script needs the execute bit to be started as a program.
        Process.Start("chmod", "+x """ & aExe & """").WaitForExit()
        ' Set for the whole process, so the installers read this folder; it stays set after the
        ' test.
        Environment.SetEnvironmentVariable("ProgramFiles", aProgramFiles)
    End Sub

    Private Function CassiniCalls() As String
        ' Polls up to 50 times, 100 ms apart, about 5 seconds, since the program may still be
        ' running when Install returns; if the file never appears, ReadAllText throws and the test
        ' fails.
        For i As Integer = 1 To 50
            If File.Exists(aCalls) Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Return File.ReadAllText(aCalls)
    End Function

    <Fact>
    Public Sub ElleViaCustomWritesPrinterIniAndLogAndUninstallRemovesIt()
        ' APPPORT is the custom-action parameter that carries the site port.
        Dim aInstaller As New ElleViaCustom.ElleViaCustom With {.Context = New InstallContext(Nothing, {"APPPORT=8123"})}
        ' The app folder is the parent of the folder holding the installer assembly; the ini and
        ' the log are written under it.
        Dim aAppPath As String = Directory.GetParent(Path.GetDirectoryName(GetType(ElleViaCustom.ElleViaCustom).Assembly.Location)).FullName
        Dim aIni As String = Path.Combine(aAppPath, "core", "ffintinst.ini")
        Try
            aInstaller.Install(New Hashtable)

            ' The register call carries the web folder, the application id, the start page and the
            ' port from the context.
            Assert.Contains("/register " & aAppPath & "\web 9C5447D3-EDDB-4F52-9CE9-294FE7A0C21D default.aspx 8123 N/A", CassiniCalls())
            Assert.Contains("AppPath=" & aAppPath & "\core\FluidIntPrintCMD.exe", File.ReadAllText(aIni))
            Dim aLog As String = File.ReadAllText(Path.Combine(aAppPath, "log", "install.txt"))
            Assert.Contains("AppPort - 8123", aLog)
            Assert.Contains("FF Int added", aLog)

            ' Uninstall must delete the printer ini and log that it did.
            aInstaller.Uninstall(New Hashtable)
            Assert.False(File.Exists(aIni))
            Assert.Contains("ffint.ini deleted", File.ReadAllText(Path.Combine(aAppPath, "log", "install.txt")))
        Finally
            ' The installer makes log and core beside the test assembly's folder, so they are
            ' removed even when an assertion fails.
            Directory.Delete(Path.Combine(aAppPath, "log"), True)
            Directory.Delete(Path.Combine(aAppPath, "core"), True)
        End Try
    End Sub

    <Fact>
    Public Sub MyInstallerClassTurnsOnInternalSmtpAndWritesLogDbRow()
        ' A folder name with capitals, set into Parameters as the setup host does (Mono's command-line parser lower-cases values).
        Dim aApp As String = TestData.NewAppFolder()
        Directory.Move(aApp, aApp & "-AppUp")
        ' Ends with a separator, so the data paths below can be appended directly.
        Dim aWeb As String = Path.Combine(aApp & "-AppUp", "web") & Path.DirectorySeparatorChar
        Dim aInstaller As New MyInstallerClassDll.MyInstallerClass With {.Context = New InstallContext()}
        aInstaller.Context.Parameters("DP_TargetDir") = aWeb
        Dim aSysConfigMgr As New ZaltaVo.SysConfigMgr
        aSysConfigMgr.SetConnectionStr(aWeb)
        Dim aConfig As ZaltaVo.SysConfig = aSysConfigMgr.GetSysConfig()
        ' Turned off first so the later True shows Install switched it on.
        aConfig.UseIntSMTP = False
        aSysConfigMgr.UpdateSysConfig(aConfig)

        aInstaller.Install(New Hashtable)

        Assert.Contains(" 77E9B21F-3CC7-487F-91DF-AF320747135A default.aspx N/A", CassiniCalls())
        Assert.True(aSysConfigMgr.GetSysConfig().UseIntSMTP)
        Dim aDBMgr As New ZaltaVo.DBServerInfoMgr
        aDBMgr.SetConnStr(ZaltaVo.UtilConstants.ACCESS_DRIVER & aWeb & "data/fluidcfg.mdb;")
        Dim aServer As ZaltaVo.DBServer = aDBMgr.GetServerInfo()
        ' The server path is the target folder plus data\fluidlog.mdb, with the backslash the
        ' installer writes.
        Assert.Equal(aWeb & "data\fluidlog.mdb", aServer.Server)
        Assert.Equal(ZaltaVo.UtilConstants.ACCESS_FLAG, aServer.DBType)
    End Sub

End Class
