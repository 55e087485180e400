''' <summary>
''' Holds shared constants: table names, status strings matching the Status values used in
''' fl_smsout, log level tags and the three log file names that UtilServiceMessage writes to. It
''' also has two helpers. App_Path returns the application domain's base directory, which
''' SetDebugMode uses as the log folder. FixNull turns DBNull or Nothing into "" and anything else
''' into its ToString text, so code reading nullable columns always gets a string. Because Or
''' evaluates both sides, both reference tests run every time.
''' </summary>
Public Module UtilServiceConstants

    Public Const DEBUG_MODE As Integer = 1

    'Product Deployment
    Public Const ProductCode As String = "2"
    Public Const MainProductVersion As String = "02"
    Public Const ProductVersion As String = "2.1.1"
    Public Const ProductBuild As String = "20091213"

    Public Const AppTitle As String = "Fluid SMS Gateway 2.0"
    Public Const TIMING As Integer = 8000

    Public Const ADServerInfoTB As String = "fl_adserver"
    Public Const MailServerInfoTB As String = "fl_mailserver"
    Public Const DBServerInfoTB As String = "fl_dbserver"
    Public Const UserTB As String = "fl_user"
    Public Const SMSInLogTB As String = "fl_smsin"
    Public Const SMSOutLogTB As String = "fl_smsout"
    Public Const ConfSettingsTB As String = "abc"

    'License
    Public Const INVALID_KEY As String = "License key is invalid!"
    Public Const CLICENSE_ISSUE As String = "License Issue. Please refer License Module for Details."

    Public Const AUTO_REPLY_SUBJECT As String = "FLUID AUTO SMS"
    Public Const AUTO_REPLY_REMARK As String = "FLUID SMS"

    Public Const SUCCESS_STATUS As String = "SUCCESS"
    Public Const PENDING_STATUS As String = "PENDING"
    Public Const FAILURE_STATUS As String = "FAILURE"

    Public Const ISO_CHAR As String = "ISO-8859"
    Public Const US_ASCII As String = "US_ASCII"
    Public Const UTF_CHAR As String = "UTF"
    Public Const dbpwd As String = "YOUR_DB_PASSWORD;"

    'Log Status
    Public Const INFO As String = "INFO"
    Public Const WARN As String = "WARN"
    Public Const ERR As String = "ERR"
    Public Const SYS_LOG As String = "fl_debug.log"
    Public Const MAINT_LOG As String = "fl_maint_debug.log"
    Public Const POP3_LOG As String = "fl_pop3_debug.log"

    Public Function App_Path() As String
        Return AppDomain.CurrentDomain.BaseDirectory
    End Function

    Public Function FixNull(ByVal dbvalue As Object) As String
        If dbvalue Is System.DBNull.Value Or dbvalue Is Nothing Then
            Return ""
        Else
            Return dbvalue.ToString
        End If
    End Function

End Module
