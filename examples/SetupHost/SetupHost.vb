' Example: the setup program's part in running the installer custom actions (007, 009), which the
' Windows setup program does and Mono's installutil can't (no InstallContext, no parameters).
' SetupHost [/u|/rollback] <assembly> [NAME=value ...] creates each RunInstaller(True) installer
' of the assembly, gives it an InstallContext whose Parameters hold the NAME=value pairs as given,
' and runs Install then Commit (Rollback when Install throws), or Uninstall, or Rollback.
Module SetupHost

    Function Main(ByVal inArgs() As String) As Integer
        Dim aAction As String = If(inArgs.Length > 0, inArgs(0).ToLower(), "")
        If aAction <> "/u" AndAlso aAction <> "/rollback" Then aAction = ""
        Dim aFirst As Integer = If(aAction = "", 0, 1)
        If inArgs.Length <= aFirst Then
            Console.Error.WriteLine("SetupHost [/u|/rollback] <assembly> [NAME=value ...]")
            Return 2
        End If
        ' The context is filled here: InstallContext's command-line parser lower-cases the values.
        Dim aContext As New InstallContext()
        For Each aPair As String In inArgs.Skip(aFirst + 1)
            Dim aAt As Integer = aPair.IndexOf("="c)
            aContext.Parameters(aPair.Substring(0, aAt)) = aPair.Substring(aAt + 1)
        Next
        For Each aType As Type In Reflection.Assembly.LoadFrom(inArgs(aFirst)).GetTypes()
            Dim aRun As RunInstallerAttribute = Attribute.GetCustomAttribute(aType, GetType(RunInstallerAttribute))
            If aRun Is Nothing OrElse Not aRun.RunInstaller Then Continue For
            Dim aInstaller As Installer = Activator.CreateInstance(aType)
            aInstaller.Context = aContext
            Dim aState As New Hashtable
            Select Case aAction
                Case "/u"
                    aInstaller.Uninstall(aState)
                Case "/rollback"
                    aInstaller.Rollback(aState)
                Case Else
                    Try
                        aInstaller.Install(aState)
                        aInstaller.Commit(aState)
                    Catch ex As Exception
                        Console.Error.WriteLine(aType.FullName & ": install failed, rolling back: " & ex.Message)
                        aInstaller.Rollback(aState)
                        Return 1
                    End Try
            End Select
            Console.WriteLine(aType.FullName & ": " & If(aAction = "", "installed", If(aAction = "/u", "uninstalled", "rolled back")))
        Next
        Return 0
    End Function

End Module
