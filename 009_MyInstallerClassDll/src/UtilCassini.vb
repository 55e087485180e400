Option Strict Off
Option Explicit On
Imports System.Diagnostics

''' <summary>
''' Builds the command lines for the Cassini web server executable, one to register and one to
''' unregister a site.
''' </summary>
Public Module UtilCassini
    Const CassiniWebServer2Path As String = "UltiDev\Cassini Web Server for ASP.NET 2.0\UltiDevCassinWebServer2.exe"
    Public Function GetCassiniWebServer2FullPath() As String
        ' Resolves under Program Files (x86) when it exists, which is the 32-bit location on
        ' 64-bit Windows.
        Return IO.Path.Combine(UtilDir.GetProgramFilesPath(), CassiniWebServer2Path)
    End Function

    Public Function GetRegisterCassiniInfo(ByVal inInstalledPath As String, _
                                      ByVal inAppGUID As String, _
                                      ByVal inStartPage As String, _
                                      ByVal inAppPort As String) As ProcessStartInfo
        Dim rtn As New ProcessStartInfo
        rtn.FileName = GetCassiniWebServer2FullPath()
        ' Only the install path is quoted, so the GUID, start page and port must not contain
        ' spaces, e.g. /register "C:\My App" <guid> default.aspx 8080 N/A.
        rtn.Arguments = String.Format("/register ""{0}"" {1} {2} {3} N/A", inInstalledPath, inAppGUID, inStartPage, inAppPort)
        rtn.CreateNoWindow = True       'prevent to run executible to add debug listener
        rtn.UseShellExecute = False     'prevent to run executible to add debug listener
        Return rtn
    End Function

    Public Function GetUnregisterCassiniInfo(ByVal inAppGUID As String) As ProcessStartInfo
        Dim rtn As New ProcessStartInfo
        rtn.FileName = GetCassiniWebServer2FullPath()
        rtn.Arguments = String.Format("/unregister {0}", inAppGUID)
        rtn.CreateNoWindow = True       'prevent to run executible to add debug listener
        rtn.UseShellExecute = False     'prevent to run executible to add debug listener
        Return rtn
    End Function
End Module
