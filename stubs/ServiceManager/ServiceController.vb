' Stand-in for the Windows service manager, as System.ServiceProcess.ServiceController shows it (the
' members the code calls), since Mono's ServiceController throws NotImplementedException on Linux.
' The installed services are the service programs of this application folder, <app>/core/*.exe and
' <app>/web/*.exe (<app>: the folder above the one holding this assembly, bin/ aside), each known by the
' ServiceName its ProjectInstaller registers. A service is Running while a mono-service process runs that
' very program. Start runs it as the README's start commands do (mono-service, lock file <name>.lock
' beside it, MONO_IOMAP=all, MONO_PATH=bin where there is one); Stop sends SIGTERM to the process in that
' lock file, so its OnStop runs. StartName, the logon account, is kept in <app>/services.txt
' (LocalSystem until set); every service runs as the user that starts it, the site's own user.
Imports Mono.Unix
Imports Mono.Unix.Native

Namespace System.ServiceProcess

    Public Enum ServiceControllerStatus
        Stopped = 1
        StartPending = 2
        StopPending = 3
        Running = 4
        ContinuePending = 5
        PausePending = 6
        Paused = 7
    End Enum

    Public Class ServiceController
        Implements IDisposable

        ''' <summary>Service name registered by each program, by its full path.</summary>
        Private Shared ReadOnly aNames As New Dictionary(Of String, String)

        Public Property ServiceName As String

        Public Sub New()
        End Sub

        Public Sub New(ByVal inName As String)
            ServiceName = inName
        End Sub

        Private Shared Function AppFolder() As String
            Dim aDir As String = Path.GetDirectoryName(New Uri(GetType(ServiceController).Assembly.CodeBase).LocalPath)
            If Path.GetFileName(aDir) = "bin" Then aDir = Path.GetDirectoryName(aDir)
            Return Path.GetDirectoryName(aDir)
        End Function

        ''' <summary>The program registered under ServiceName.</summary>
        Private Function Program() As String
            For Each aFolder As String In {"core", "web"}
                Dim aDir As String = Path.Combine(AppFolder(), aFolder)
                If Not Directory.Exists(aDir) Then Continue For
                For Each aExe As String In Directory.GetFiles(aDir, "*.exe")
                    If String.Equals(RegisteredName(aExe), ServiceName, StringComparison.OrdinalIgnoreCase) Then Return aExe
                Next
            Next
            Throw New InvalidOperationException("Service " & ServiceName & " does not exist in " & AppFolder() & ".")
        End Function

        Private Shared Function RegisteredName(ByVal inExe As String) As String
            SyncLock aNames
                If Not aNames.ContainsKey(inExe) Then
                    aNames(inExe) = Nothing
                    Try
                        For Each aType As Type In Reflection.Assembly.LoadFrom(inExe).GetTypes()
                            Dim aRun As Object() = aType.GetCustomAttributes(GetType(ComponentModel.RunInstallerAttribute), False)
                            If aRun.Length = 0 OrElse Not CType(aRun(0), ComponentModel.RunInstallerAttribute).RunInstaller Then Continue For
                            For Each aInstaller As Object In Activator.CreateInstance(aType).Installers
                                If aInstaller.GetType().Name = "ServiceInstaller" Then aNames(inExe) = aInstaller.ServiceName
                            Next
                        Next
                    Catch
                    End Try
                End If
                Return aNames(inExe)
            End SyncLock
        End Function

        ''' <summary>The id of the mono-service process that runs inExe, or 0.</summary>
        Private Shared Function ProcessId(ByVal inExe As String) As Integer
            For Each aDir As String In Directory.GetDirectories("/proc")
                Dim aId As Integer
                If Not Integer.TryParse(Path.GetFileName(aDir), aId) Then Continue For
                Try
                    Dim aArgs As String() = File.ReadAllText(aDir & "/cmdline").Split(ChrW(0))
                    Dim aAt As Integer = Array.FindIndex(aArgs, Function(a) a.EndsWith("mono-service.exe"))
                    If aAt < 0 Then Continue For
                    Dim aProgram As String = aArgs.Skip(aAt + 1).FirstOrDefault(Function(a) a <> "" AndAlso Not a.StartsWith("-"))
                    If aProgram <> "" AndAlso Path.GetFullPath(Path.Combine(UnixPath.ReadLink(aDir & "/cwd"), aProgram)) = inExe Then Return aId
                Catch
                End Try
            Next
            Return 0
        End Function

        Public ReadOnly Property Status As ServiceControllerStatus
            Get
                Return If(ProcessId(Program()) = 0, ServiceControllerStatus.Stopped, ServiceControllerStatus.Running)
            End Get
        End Property

        Public Sub Refresh()
        End Sub

        Public Sub Start()
            Dim aExe As String = Program()
            If ProcessId(aExe) <> 0 Then Throw New InvalidOperationException("An instance of the service " & ServiceName & " is already running.")
            Dim aDir As String = Path.GetDirectoryName(aExe)
            Dim aLock As String = Path.ChangeExtension(aExe, ".lock")
            ' mono-service refuses to start while a lock file is there; one left by a process killed before its
            ' signal handler was set up is stale, since no process runs the program.
            File.Delete(aLock)
            Dim aInfo As New ProcessStartInfo("mono-service", String.Format("-d:""{0}"" -l:""{1}"" ""{2}""", aDir, aLock, aExe))
            aInfo.UseShellExecute = False
            aInfo.EnvironmentVariables("MONO_IOMAP") = "all"
            aInfo.EnvironmentVariables.Remove("MONO_PATH")
            If Directory.Exists(Path.Combine(aDir, "bin")) Then aInfo.EnvironmentVariables("MONO_PATH") = Path.Combine(aDir, "bin")
            Using aProcess As Process = Process.Start(aInfo)
                aProcess.WaitForExit()
                If aProcess.ExitCode <> 0 Then Throw New InvalidOperationException("mono-service could not start " & aExe & ".")
            End Using
            ' Waits while the service starts: mono-service catches SIGTERM once OnStart has run, so that a stop
            ' from then on runs OnStop.
            WaitUntil(Function()
                          Dim aId As Integer = ProcessId(aExe)
                          Return aId = 0 OrElse CatchesTerm(aId)
                      End Function)
        End Sub

        ''' <summary>Polls inDone every 100 ms, for up to 30 s.</summary>
        Private Shared Sub WaitUntil(ByVal inDone As Func(Of Boolean))
            For i As Integer = 1 To 300
                If inDone() Then Exit For
                Threading.Thread.Sleep(100)
            Next
        End Sub

        Private Shared Function CatchesTerm(ByVal inId As Integer) As Boolean
            Try
                Dim aMask As String = File.ReadAllLines("/proc/" & inId & "/status").First(Function(l) l.StartsWith("SigCgt:")).Substring(7).Trim()
                Return (Convert.ToInt64(aMask, 16) And (1L << (Signum.SIGTERM - 1))) <> 0
            Catch
                Return False
            End Try
        End Function

        ''' <summary>Ends the service's process and waits (up to 30 s) until it has ended.</summary>
        Public Sub [Stop]()
            Dim aExe As String = Program()
            Dim aLock As String = Path.ChangeExtension(aExe, ".lock")
            Dim aId As Integer
            If ProcessId(aExe) = 0 OrElse Not File.Exists(aLock) OrElse Not Integer.TryParse(File.ReadAllText(aLock).Trim(), aId) Then
                Throw New InvalidOperationException("The service " & ServiceName & " has not been started.")
            End If
            Syscall.kill(aId, Signum.SIGTERM)
            WaitUntil(Function() ProcessId(aExe) = 0)
        End Sub

        ''' <summary>The account the service logs on as.</summary>
        Public Property StartName As String
            Get
                Program()
                Dim aAccounts As Dictionary(Of String, String) = ReadAccounts()
                Return If(aAccounts.ContainsKey(ServiceName), aAccounts(ServiceName), "LocalSystem")
            End Get
            Set(ByVal value As String)
                Program()
                Dim aAccounts As Dictionary(Of String, String) = ReadAccounts()
                aAccounts(ServiceName) = value
                File.WriteAllLines(AccountsFile(), aAccounts.Select(Function(a) a.Key & vbTab & a.Value))
            End Set
        End Property

        Private Shared Function AccountsFile() As String
            Return Path.Combine(AppFolder(), "services.txt")
        End Function

        Private Shared Function ReadAccounts() As Dictionary(Of String, String)
            Dim aAccounts As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            If File.Exists(AccountsFile()) Then
                For Each aLine As String In File.ReadAllLines(AccountsFile())
                    Dim aParts As String() = aLine.Split(vbTab.ToCharArray(), 2)
                    If aParts.Length = 2 Then aAccounts(aParts(0)) = aParts(1)
                Next
            End If
            Return aAccounts
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

End Namespace
