/*
 * Builds ProcessStartInfo objects that run the Cassini Web Server 2 executable to register or
 * unregister a web application. Both builders take the executable path from
 * GetCassiniWebServer2FullPath, which joins the relative install path onto the folder that
 * UtilProc.GetProgramFilesPath returns. Each sets the process to run hidden, and the caller must
 * start the process itself.
 */
using Microsoft.VisualBasic;
using System.Diagnostics;
using System.IO;
using QuaroRel;

namespace FlWeb
{
    public static class UtilCassini
    {
        private const string CassiniWebServer2Path = @"UltiDev\Cassini Web Server for ASP.NET 2.0\UltiDevCassinWebServer2.exe";        


        public static string GetCassiniWebServer2FullPath()
        {
            return Path.Combine(UtilProc.GetProgramFilesPath(), CassiniWebServer2Path);
        }

        /// <summary>
        /// /register physical-path app-guid path-in-app port (port can be N/A)
        /// </summary>
        public static ProcessStartInfo GetRegisterCassiniInfo(string inInstalledPath, string inAppGUID, string inStartPage, string inAppPort)
        {
            ProcessStartInfo psi = new ProcessStartInfo();
            psi.FileName = GetCassiniWebServer2FullPath();            
            // Only the physical path is wrapped in double quotes, since it may contain spaces, and
            // the literal N/A is appended after the port.
            psi.Arguments = string.Format(@"/register ""{0}"" {1} {2} {3} N/A", inInstalledPath, inAppGUID, inStartPage, inAppPort);
            psi.CreateNoWindow = true;
            // CreateNoWindow only takes effect when UseShellExecute is false.
            psi.UseShellExecute = false;
            return psi;
        }

        /// <summary>
        /// /unregister 
        /// </summary>
        public static ProcessStartInfo GetUnregisterCassiniInfo(string inAppGUID)
        {
            ProcessStartInfo psi = new ProcessStartInfo();
            psi.FileName = GetCassiniWebServer2FullPath();
            psi.Arguments = string.Format(@"/unregister {0}", inAppGUID);
            psi.CreateNoWindow = true;
            psi.UseShellExecute = false;
            return psi;
        }


    }
}
