' Appends timestamped lines to a named file under LogPath, but only while DebugMode is on. Info
' builds the file path from LogPath and the file name. It appends if the file exists; otherwise it
' creates the directory and the file first. Exceptions raised inside either write block are passed
' to WriteEventLog instead of reaching the caller.
Imports System.Diagnostics
Imports System.IO

'Default class for the Log library that can be used to log information in a log file.
<CLSCompliant(True)> Public Class Logger

  Dim aDebugMode As Boolean = False
  Dim aLogpath As String = ""

  Public Property DebugMode() As Boolean
    Get
      Return aDebugMode
    End Get
    Set(ByVal Value As Boolean)
      aDebugMode = Value
    End Set
  End Property

  Public Property LogPath() As String
    Get
      Return aLogpath
    End Get
    Set(ByVal Value As String)
      'i.e. C:logs
      aLogpath = Value
    End Set
  End Property

  'Writes to logs
  Public Sub Info(ByVal info As Object, ByVal InfoLvl As String, ByVal aFileName As String)

    'Check for debug mode
    If Not aDebugMode Then
      ' With DebugMode False, which is the default, no file is touched and nothing is reported.
      Exit Sub
    End If

    Dim aPath As String = LogPath
    'i.e. Logs
    Dim aFile As String = aPath & "/" & aFileName
    ' An empty LogPath, which is the default, makes this constructor throw outside the Try blocks
    ' below.
    Dim aDirInfo As New DirectoryInfo(aPath)

    If (File.Exists(aFile)) Then
      Try
        ' Append mode keeps existing lines; each call adds one line holding the time, the level,
        ' then info.ToString.
        Using fs As New FileStream(aFile, FileMode.Append, FileAccess.Write), sw As New StreamWriter(fs)

          sw.WriteLine(DateTime.Now & " " & InfoLvl & " " & info.ToString)

          sw.Close()
          fs.Close()
        End Using
      Catch d As DirectoryNotFoundException
        WriteEventLog(d.ToString, EventLogEntryType.Error)
      Catch c As FileNotFoundException
        WriteEventLog(c.ToString, EventLogEntryType.Error)
      Catch e As Exception
        WriteEventLog(e.ToString, EventLogEntryType.Error)
      End Try
    Else
      Try
        ' CreateDirectory returns the existing folder if it is already there, so this branch also
        ' serves when only the file is missing.
        aDirInfo = Directory.CreateDirectory(aDirInfo.FullName)
        Using fs As FileStream = File.Create(aFile), sw As New StreamWriter(fs)

          sw.WriteLine(DateTime.Now & " " & InfoLvl & " " & info.ToString)

          sw.Close()
          fs.Close()
        End Using
      Catch f As FileNotFoundException
        WriteEventLog(f.ToString, EventLogEntryType.Error)
      Catch e As DirectoryNotFoundException
        WriteEventLog(e.ToString, EventLogEntryType.Error)
      Catch ex As Exception
        WriteEventLog(ex.ToString, EventLogEntryType.Error)
      End Try
    End If
  End Sub

  Public Sub WriteEventLog(ByVal EvtLogMsg As String, ByVal LogType As EventLogEntryType)
    ' Every entry uses the same fixed source name and event ID; only the message and entry type
    ' vary.
    EventLog.WriteEntry("Fluid", EvtLogMsg, LogType, 9001)
  End Sub

  Public Function App_Path() As String
    ' Returns the application domain's base directory; Info does not use it.
    App_Path = AppDomain.CurrentDomain.BaseDirectory
  End Function

End Class
