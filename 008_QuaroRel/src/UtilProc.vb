Imports System.ServiceProcess

''' <summary>
''' File, folder, log, text, process and service helpers shared by the services, the installers
''' and the web site.
''' </summary>
Public Module UtilProc

#Region "Log and text files"
    ''' <summary>
    ''' Appends a dated line to a log file, creating its folder first. A log that cannot be
    ''' written never stops the caller. inOption is accepted for the callers that pass it and is
    ''' not used.
    ''' </summary>
    Public Sub WriteLog(ByVal inMsg As String, ByVal inFilePath As String, Optional ByVal inOption As String = "")
        Try
            CreateFolder(Path.GetDirectoryName(inFilePath))
            File.AppendAllText(inFilePath, Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & inMsg & Environment.NewLine)
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the text to the file, replacing it unless inAppend is set. inOption is accepted for
    ''' the callers that pass it and is not used.
    ''' </summary>
    Public Sub WriteTextToFile(ByVal inText As String, ByVal inFilePath As String, Optional ByVal inAppend As Boolean = False, Optional ByVal inOption As String = "")
        CreateFolder(Path.GetDirectoryName(inFilePath))
        If inAppend Then
            File.AppendAllText(inFilePath, inText)
        Else
            File.WriteAllText(inFilePath, inText)
        End If
    End Sub

    Public Function GetFileContents(ByVal inFilePath As String, ByRef outError As String) As String
        outError = ""
        Try
            Return File.ReadAllText(inFilePath)
        Catch ex As Exception
            outError = ex.Message
            Return ""
        End Try
    End Function

    ''' <summary>The first line of a text file (a mail template's subject).</summary>
    Public Function GetFileContentsFirstLine(ByVal inFilePath As String, ByRef outError As String) As String
        Dim aText As String = GetFileContents(inFilePath, outError)
        Dim aPos As Integer = aText.IndexOf(vbLf)
        If aPos < 0 Then Return aText
        Return aText.Substring(0, aPos).TrimEnd(vbCr)
    End Function

    ''' <summary>Everything after the first line of a text file (a mail template's body).</summary>
    Public Function GetFileContentsAfterFirstLine(ByVal inFilePath As String, ByRef outError As String) As String
        Dim aText As String = GetFileContents(inFilePath, outError)
        Dim aPos As Integer = aText.IndexOf(vbLf)
        If aPos < 0 Then Return ""
        Return aText.Substring(aPos + 1)
    End Function
#End Region

#Region "Files and folders"
    Public Sub CreateFolder(ByVal inFolder As String)
        If inFolder <> "" AndAlso Not Directory.Exists(inFolder) Then
            Directory.CreateDirectory(inFolder)
        End If
    End Sub

    Public Sub DeleteFile(ByVal inFilePath As String)
        If inFilePath <> "" AndAlso File.Exists(inFilePath) Then
            File.Delete(inFilePath)
        End If
    End Sub

    Public Sub MoveFile(ByVal inSrcFileName As String, ByVal inDestFileName As String)
        If File.Exists(inSrcFileName) Then
            File.Move(inSrcFileName, inDestFileName)
        End If
    End Sub

    Public Sub CopyFile(ByVal inSrcFileName As String, ByVal inDestFileName As String, Optional ByVal inOverwrite As Boolean = False)
        If File.Exists(inSrcFileName) Then
            File.Copy(inSrcFileName, inDestFileName, inOverwrite)
        End If
    End Sub

    ''' <summary>The same path with another extension, given without the dot ("pdf").</summary>
    Public Function ChangeExt(ByVal inFileName As String, ByVal inExt As String) As String
        Return Path.ChangeExtension(inFileName, inExt)
    End Function

    Public Function GetFileName(ByVal inFilePath As String) As String
        Return Path.GetFileName(inFilePath)
    End Function

    ''' <summary>The most recently written file of the folder, or Nothing.</summary>
    Public Function GetLatestFile(ByVal inFolder As String) As FileInfo
        Dim aLatest As FileInfo = Nothing
        If Directory.Exists(inFolder) Then
            For Each aFile As FileInfo In New DirectoryInfo(inFolder).GetFiles()
                If aLatest Is Nothing OrElse aFile.LastWriteTime > aLatest.LastWriteTime Then
                    aLatest = aFile
                End If
            Next
        End If
        Return aLatest
    End Function

    ''' <summary>Deletes the files of the folder last written more than inDays days before inNow.</summary>
    Public Sub DeleteExpFiles(ByVal inFolder As String, ByVal inNow As Date, ByVal inDays As Integer)
        If Directory.Exists(inFolder) Then
            For Each aFile As FileInfo In New DirectoryInfo(inFolder).GetFiles()
                If aFile.LastWriteTime < inNow.AddDays(-inDays) Then
                    aFile.Delete()
                End If
            Next
        End If
    End Sub

    ''' <summary>Deletes the subfolders created more than inDays days before inNow, with their contents.</summary>
    Public Sub DeleteExpFolders(ByVal inFolder As String, ByVal inNow As Date, ByVal inDays As Integer)
        If Directory.Exists(inFolder) Then
            For Each aDir As DirectoryInfo In New DirectoryInfo(inFolder).GetDirectories()
                If aDir.CreationTime < inNow.AddDays(-inDays) Then
                    aDir.Delete(True)
                End If
            Next
        End If
    End Sub

    ''' <summary>The parent of a folder, without a trailing separator.</summary>
    Public Function GetParentFolder(ByVal inFolder As String) As String
        Return Directory.GetParent(inFolder.TrimEnd("\"c, "/"c)).FullName
    End Function

    ''' <summary>The folder of the calling assembly (an installer's DLL).</summary>
    Public Function GetAssemblyPath() As String
        Return Path.GetDirectoryName(Reflection.Assembly.GetCallingAssembly().Location)
    End Function

    Public Function GetProgramFilesPath() As String
        'In 64 bit system, the value is  "C:\Program Files (x86)"
        Dim rtn As String = Environment.GetEnvironmentVariable("ProgramFiles(x86)")
        If rtn = "" Then
            rtn = Environment.GetEnvironmentVariable("ProgramFiles")
        End If
        Return rtn
    End Function
#End Region

#Region "Processes, printing and services"
    ''' <summary>Runs each line of the collection in one command shell.</summary>
    Public Sub RunCommand(ByVal inCmds As Collection)
        Try
            Using aProcess As New Process
                With aProcess.StartInfo
                    .FileName = "cmd.exe"
                    .UseShellExecute = False
                    .CreateNoWindow = True
                    .RedirectStandardInput = True
                    .RedirectStandardOutput = True
                    .RedirectStandardError = True
                End With
                aProcess.Start()
                aProcess.BeginOutputReadLine()
                aProcess.BeginErrorReadLine()
                For i As Integer = 1 To inCmds.Count
                    aProcess.StandardInput.WriteLine(inCmds(i))
                Next
                aProcess.StandardInput.WriteLine("exit")
                aProcess.WaitForExit()
            End Using
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
    End Sub

    ''' <summary>Starts a program with its arguments, in inWorkDir when one is given.</summary>
    Public Sub RunShell(ByVal inExe As String, ByVal inWorkDir As String, ByVal inArgs As String)
        Dim aInfo As New ProcessStartInfo(inExe, inArgs)
        aInfo.UseShellExecute = False
        If inWorkDir <> "" Then aInfo.WorkingDirectory = inWorkDir
        Process.Start(aInfo)
    End Sub

    ''' <summary>Prints a file on the named printer through the program registered for its type.</summary>
    Public Sub PrintTo(ByVal inFilePath As String, ByVal inPrinter As String)
        Dim aInfo As New ProcessStartInfo(inFilePath)
        aInfo.Verb = "PrintTo"
        aInfo.Arguments = """" & inPrinter & """"
        aInfo.UseShellExecute = True
        aInfo.CreateNoWindow = True
        Process.Start(aInfo)
    End Sub

    Public Sub StartSvc(ByVal inSvcName As String)
        Using aSvc As New ServiceController(inSvcName)
            If aSvc.Status <> ServiceControllerStatus.Running Then
                aSvc.Start()
            End If
        End Using
    End Sub

    ''' <summary>The status of a Windows service ("Running", "Stopped", ...), or the error met.</summary>
    Public Function CheckSvcRun(ByVal inSvcName As String) As String
        Try
            Using aSvc As New ServiceController(inSvcName)
                Return aSvc.Status.ToString()
            End Using
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function
#End Region

End Module
