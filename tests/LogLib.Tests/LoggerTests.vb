Imports System.IO
Imports Xunit

Public Class LoggerTests

    <Fact>
    Public Sub InfoAppendsDatedLineOnlyInDebugMode()
        ' A folder that does not exist yet, so the first debug write must create it.
        Dim aFolder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"), "logs")
        Dim aLogger As New Logger With {.LogPath = aFolder}

        ' DebugMode starts off, so this call writes nothing, not even the file.
        aLogger.Info("not written", "INFO", "svc.log")
        Assert.False(File.Exists(Path.Combine(aFolder, "svc.log")))

        aLogger.DebugMode = True
        aLogger.Info("first", "INFO", "svc.log")
        aLogger.Info("second", "ERROR", "svc.log")

        Dim aLines As String() = File.ReadAllLines(Path.Combine(aFolder, "svc.log"))
        Assert.Equal(2, aLines.Length)
        Assert.EndsWith(" INFO first", aLines(0))
        Assert.EndsWith(" ERROR second", aLines(1))
        ' The text before the level must parse as a date, so each line is date, level, message.
        Assert.True(Date.TryParse(aLines(1).Substring(0, aLines(1).Length - " ERROR second".Length), New Date))
    End Sub

    <Fact>
    Public Sub FailedWriteReleasesTheLogFileForTheNextWrite()
        Dim aFolder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"), "logs")
        Dim aLogger As New Logger With {.LogPath = aFolder, .DebugMode = True}

        ' A Nothing message writes no line and must not leave the file open; Single below shows
        ' only the second call wrote.
        aLogger.Info(Nothing, "INFO", "svc.log")
        aLogger.Info("after", "INFO", "svc.log")

        Assert.EndsWith(" INFO after", File.ReadAllLines(Path.Combine(aFolder, "svc.log")).Single())
    End Sub

End Class
