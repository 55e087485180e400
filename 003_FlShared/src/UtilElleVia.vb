' Holds shared constants and path helpers: product identifiers, table names, key names, page names
' and code values. GetAppPath resolves the parent of the running application's folder, and every
' database connection string and working folder is built from it, so moving the install moves them
' all together. Connection strings are made by UtilCommon.GetMSAccessConnStr for files under db\.
' Folder helpers return paths that end in a separator, so file names can be appended directly. The
' extension checks match file names case-insensitively.
Imports QuaroRel
Imports QuaroRel.UtilProc

Public Module UtilElleVia

    ''' <summary>
    ''' CheckElleViaSvc also hands AppTitle to CheckSvcRun.
    ''' </summary>
    Public Const AppTitle = "ElleVia"
    Public Const ProductCode = "5"
    Public Const MainProductVersion = "02"
    Public Const ProductVersion = "2.1"
    Public Const ProductBuild = "20110325"

    ''' <summary>
    ''' These table names are used in SQL and row lookups; ScanFolderLogTB matches the literal table
    ''' name that ScanFolderMgr uses.
    ''' </summary>
    Public Const LDAPServerInfoTB = "fl_ldapserver"
    Public Const FMServerInfoTB = "fl_fmserver"
    Public Const ModemTB = "fl_modem"
    Public Const UserTB = "fl_user"
    Public Const LDAPUserTB = "fl_ldapuser"
    Public Const PrinterTB = "fl_printer"
    Public Const ContactTB = "fl_contact"
    Public Const ContactGroupTB = "fl_contactgroup"
    Public Const ContactLinkTB = "fl_contactlink"
    Public Const ConversionTB = "fl_conversion"
    Public Const ScanFolderTB = "fl_scanfolder"
    Public Const RoutingLineTB = "fl_routingline"
    Public Const RoutingRemoteIDTB = "fl_routingremoteid"
    Public Const RoutingAllTB = "fl_routingall"
    Public Const RoutingNotTB = "fl_routingnot"
    Public Const LicenseTB = "fl_license"
    Public Const VersionTB = "fl_version"
    Public Const SettingTB = "fl_setting"
    Public Const ImpersonateTB = "fl_impersonate"
    Public Const SMTPDomainTB = "fl_smtp_domain"

    Public Const SysConfigTB = "fl_sys_config"
    Public Const MailServerTB = "fl_mailserver"
    Public Const SendLineTB = "fl_sendline"
    Public Const MailTemplateTB = "fl_mailtemplate"
    Public Const CoverpageTB = "fl_coverpage"
    Public Const SvcToWebTB = "fl_svctoweb"
    Public Const HtmlConvertTB = "fl_htmlconvert"

    Public Const FaxInTB = "fl_infax"
    Public Const FaxOutTB = "fl_outfax"
    Public Const FaxOutTempTB = "fl_outtemp"
    Public Const ScanFolderLogTB = "fl_scanfolderlog"
    Public Const FaxIDTB = "fl_faxid"
    Public Const PrintTB = "fl_print"
    Public Const SendMailTB = "fl_sendmail"
    Public Const ReceiveMailTB = "fl_receivemail"

    Public Const DocSrcFaxIn = "FaxIn"
    Public Const DocSrcFaxOut = "FaxOut"

    ''' <summary>
    ''' OutPg and LoginPg hold the same page, so sending a user out and sending them to log in both
    ''' land in the same place.
    ''' </summary>
    Public Const OutPg = "Login.aspx"
    Public Const SessionOutPg = "SessionOut.aspx"
    Public Const MainPg = "MainFrame.aspx"
    Public Const LicensePg = "License.aspx"
    Public Const LoginPg = "Login.aspx"

    Public Const CurConnStrInfo = "ConnStrInfo"
    Public Const CurUser = "User"
    Public Const CurADUsers = "ADUsers"
    Public Const CurContacts = "GlobalFaxContacts"
    Public Const CurLicenseInfo = "LicenseInfo"
    Public Const CurMonitor = "MonitorHT"
    Public Const CurMonitorTime = "MonitorTime"
    Public Const CurServiceTime = "ServiceTime"
    Public Const CurServiceState = "ServiceState"

    Public Const LDAPServerNotConfText = "LDAP Server has not been configured."
    Public Const CannotImpersonateText = "Impersonation function failure."

    Public Const SensorDataLocFileName = "1"
    Public Const SensorDataLocFileContCSVTitle = "2"

    Public Const SensorDTUFileNameNoExt = "1"
    Public Const SensorDTUFileNameExt = "2"

    ''' <summary>
    ''' Login modes and mail template types are kept as strings, so compare them with string values
    ''' rather than numbers.
    ''' </summary>
    Public Const LoginLocal = "1"
    Public Const LoginLDAP = "2"

    ''' <summary>
    ''' CommandFileName carries the ".ffd" extension that IsCmdExt checks for.
    ''' </summary>
    Public Const CommandFileName = "cmd.ffd"
    Public Const IntPrinter = "FF Int"

    Public Const MailTemplateTypeReceive = "0"
    Public Const MailTemplateTypeSendSuccess = "1"
    Public Const MailTemplateTypeSendFailure = "2"

    Public Function GetAppPath() As String
        Dim aPath As String = ""

        ' Inside a web request the request's physical application path is used. With no
        ' HttpContext the AppDomain base directory is used instead, so the same helpers work
        ' outside web pages.
        If System.Web.HttpContext.Current Is Nothing Then
            aPath = System.AppDomain.CurrentDomain.BaseDirectory
        Else
            aPath = System.Web.HttpContext.Current.Request.PhysicalApplicationPath
        End If
        ' Drops the trailing separator and then the last folder. For example,
        ' "C:\FF\web\" becomes "C:\FF\web" and then "C:\FF\". The base path must end with a
        ' separator.
        aPath = Left(aPath, aPath.Length - 1)
        aPath = System.IO.Path.GetDirectoryName(aPath) & System.IO.Path.DirectorySeparatorChar
        Return aPath
    End Function

    ''' <summary>
    ''' Each database file lives in the db folder under the path from GetAppPath; for example, an
    ''' app path of "C:\FF\" gives "C:\FF\db\config.mdb".
    ''' </summary>
    Public Function ConfigDBConnStr() As String
        Return UtilCommon.GetMSAccessConnStr(GetAppPath() & "db\config.mdb", "DB_PASSWORD")
    End Function

    Public Function ScanFolderLogDBConnStr() As String
        ' ScanFolderMgr builds its connection from this string in its constructor.
        Return UtilCommon.GetMSAccessConnStr(GetAppPath() & "db\scanfolderlog.mdb", "")
    End Function

    Public Function FaxLogDBConnStr() As String
        Return UtilCommon.GetMSAccessConnStr(GetAppPath() & "db\faxlog.mdb", "")
    End Function

    Public Function ProcessDBConnStr() As String
        Return UtilCommon.GetMSAccessConnStr(GetAppPath() & "db\process.mdb", "DB_PASSWORD")
    End Function

    Public Function SendMailDBConnStr() As String
        Return UtilCommon.GetMSAccessConnStr(GetAppPath() & "db\sendmail.mdb", "DB_PASSWORD")
    End Function

    Public Function ReceiveMailDBConnStr() As String
        Return UtilCommon.GetMSAccessConnStr(GetAppPath() & "db\receivemail.mdb", "DB_PASSWORD")
    End Function

    Public Function CustomizeDBConnStr() As String
        Return UtilCommon.GetMSAccessConnStr(GetAppPath() & "db\customize.mdb", "CUSTOMIZE_DB_PASSWORD")
    End Function

    Public Function QueueDBConnStr() As String
        Return UtilCommon.GetMSAccessConnStr(GetAppPath() & "db\queue.mdb", "DB_PASSWORD")
    End Function

    Public Function GetLogPath() As String
        Return GetAppPath() & "log\"
    End Function

    Public Function GetWorkingPath() As String
        ' Working subfolders hang off this path; with an app path of "C:\FF\", GetFaxSendPath
        ' returns "C:\FF\working\send\" and GetFaxReceivePendingPath returns
        ' "C:\FF\working\receive_pending\".
        Return GetAppPath() & "working\"
    End Function

    Public Function GetFaxSendPath() As String
        Return UtilElleVia.GetWorkingPath() & "send\"
    End Function

    Public Function GetFaxSendFMPath() As String
        Return UtilElleVia.GetWorkingPath() & "send_fm\"
    End Function

    Public Function GetFaxSendPendingPath() As String
        Return UtilElleVia.GetWorkingPath() & "send_pending\"
    End Function

    Public Function GetFaxSendTempPath() As String
        Return UtilElleVia.GetWorkingPath() & "send_temp\"
    End Function

    Public Function GetFaxReceivePath() As String
        Return UtilElleVia.GetWorkingPath() & "receive\"
    End Function

    Public Function GetFaxReceivePendingPath() As String
        Return GetWorkingPath() & "receive_pending\"
    End Function


    Public Function GetFileUploadPath() As String
        Return GetWorkingPath() & "upload\"
    End Function

    Public Function GetIntPrintPath() As String
        Return GetWorkingPath() & "print\"
    End Function

    Public Function GetTemplatePath() As String
        Return GetAppPath() & "template\"
    End Function

    Public Function GetCoverpagePath() As String
        Return GetAppPath() & "coverpage\"
    End Function

    Public Function GetDocPath() As String
        Return GetAppPath() & "doc\"
    End Function


    Public Function IsFMDefaultExt(ByVal inFileName As String) As Boolean
        Dim aFPExt As String
        Dim aRtn As Boolean = True

        ' A name without an extension matches none of the listed cases and falls to Case Else.
        ' Upper-casing makes the match case-insensitive, so "scan.Pdf" passes and "report.docx"
        ' fails.
        aFPExt = IO.Path.GetExtension(inFileName)
        If aFPExt IsNot Nothing Then
            Select Case aFPExt.ToUpper
                ' This empty case leaves aRtn True, so only the listed extensions return True.
                Case ".PDF", ".TIF", ".TXT", ".BMP", ".PCX", ".DCX", ".HTM", ".HTML"
                Case Else
                    aRtn = False
            End Select
        Else
            aRtn = False
        End If
        Return aRtn
    End Function

    Public Function IsCmdExt(ByVal inFileName As String) As Boolean
        ' The extension is upper-cased with no Nothing check, so inFileName must not be Nothing;
        ' "CMD.FFD" and "cmd.ffd" both return True.
        If IO.Path.GetExtension(inFileName).ToUpper = ".FFD" Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function CheckElleViaSvc() As String
        Dim aRtn As String

        ' CheckSvcRun's string result is returned unchanged.
        aRtn = CheckSvcRun(AppTitle)
        Return aRtn
    End Function

End Module
