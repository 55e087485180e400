' Test helper shared by test projects (linked in with <Compile Include="../Shared/TestData.vb" Link="TestData.vb" />):
' data files made from the shipped schema by scripts/create-data.sh, in a fresh temporary application folder.
Imports System.Runtime.CompilerServices

Public Module TestData

    ''' <summary>Runs scripts/create-data.sh into a new temporary folder and returns that folder:
    ''' db/*.mdb for the fax side, web/data/fluidcfg.mdb, fluidlog.mdb and fluidlogempty.mdb.</summary>
    Public Function NewAppFolder() As String
        Dim aFolder As String = IO.Path.Combine(IO.Path.GetTempPath(), "data-" & Guid.NewGuid().ToString("N"))
        Dim aInfo As New ProcessStartInfo("sh") With {.UseShellExecute = False, .RedirectStandardError = True}
        aInfo.Arguments = """" & IO.Path.Combine(RepoRoot(), "scripts", "create-data.sh") & """ """ & aFolder & """"
        Using aProcess As Process = Process.Start(aInfo)
            Dim aError As String = aProcess.StandardError.ReadToEnd()
            aProcess.WaitForExit()
            If aProcess.ExitCode <> 0 Then Throw New InvalidOperationException("create-data.sh: " & aError)
        End Using
        Return aFolder
    End Function

    Private Function RepoRoot(<CallerFilePath> Optional ByVal inHere As String = "") As String
        Return IO.Path.GetFullPath(IO.Path.Combine(IO.Path.GetDirectoryName(inHere), "..", ".."))
    End Function

End Module
