Imports Microsoft.VisualBasic

''' <summary>
''' Const members are fixed when compiled, while the non-Const Public fields are set when the module
''' is first used and can be changed at run time.
''' </summary>
Public Module UtilConstants
    ' this module stores the constants

    'fluid sms version
    Public Const ProductCode As String = "2"
    Public Const MainProductVersion As String = "02"
    Public Const ProductVersion As String = "2.1.3"
    Public Const ProductBuild As String = "20100301"

    Public Const AppTitle As String = "Fluid SMS Gateway 2.0"

    'data type constants
    Public Const MSAccessConn As String = "Provider=Microsoft.Jet.OLEDB.4.0; Mode=Read|Write; Data Source="
    ''' <summary>
    ''' The &lt;%server%&gt;, &lt;%database%&gt;, &lt;%username%&gt; and &lt;%password%&gt; markers
    ''' must be replaced with real values before this string can be used as a connection string.
    ''' </summary>
    Public Const MSSQLConn As String = "Data Source=<%server%>;Initial Catalog=<%database%>;User Id=<%username%>;Password=<%password%>;"
    ''' <summary>
    ''' These flags tell the Access and SQL Server back ends apart.
    ''' </summary>
    Public Const ACCESS_FLAG As Integer = 1
    Public Const SQL_FLAG As Integer = 2

    'connection constants
    Public Const DBCATALOG_CONST As String = "FluidSMS"
    ''' <summary>
    ''' These flags tell Windows authentication and SQL Server login authentication apart.
    ''' </summary>
    Public Const WIN_AUTH_FLAG As Integer = 1
    Public Const SQL_AUTH_FLAG As Integer = 2
    Public Const CONN_SUCCESS_TXT As String = "Database Connection Successful."
    Public Const CONN_UNSUCCESS_TXT As String = "Database Connection Unsuccessful: "

    'sorting constants
    Public Const BLANK_FIELD As String = ""
    ''' <summary>
    ''' Table name constants that SQL text is built from; changing one changes every query that uses
    ''' it.
    ''' </summary>
    Public Const ADServerInfoTB As String = "fl_adserver"
    Public Const MailServerInfoTB As String = "fl_mailserver"
    Public Const DBServerInfoTB As String = "fl_dbserver"
    Public Const UserTB As String = "fl_user"
    Public Const SMSInLogTB As String = "fl_smsin"
    Public Const SMSOutLogTB As String = "fl_smsout"
    Public Const ConfSettingsTB As String = "abc"
    Public Const LicenseTB As String = "fl_license"
    Public Const ContactGroupTB As String = "fl_contactgroup"
    Public Const ContactTB As String = "fl_contact"
    Public Const ContactLinkTB As String = "fl_contactlink"

    'user constants
    Public Const UserLocalType As String = "Local"
    Public Const UserDomainType As String = "Domain"
    Public Const UserAdminRole As String = "Admin"
    Public Const UserNormalRole As String = "Normal"

    'html constants
    Public Const OutPg As String = "Out.aspx"
    Public Const BlankPg As String = "blank.htm"

    'variable constants
    Public Const SortExp As String = "SortExp"
    Public Const SortDir As String = "SortDir"
    Public Const ChkSel As String = "chkboxessel"
    Public Const CurConnStrInfo As String = "ConnStrInfo"
    Public Const CurUser As String = "User"
    Public Const CurConfig As String = "Config"

    'search constants
    Public Const TypeSQLDate As String = "SQLDate"
    Public Const TypeAccessDate As String = "AccessDate"
    Public Const TypeString As String = "String"
    Public Const TypeInt As String = "Int"
    Public Const OprDateStart As String = "DateStart"
    Public Const OprDateEnd As String = "DateEnd"

    'status constants
    Public Const StatusSuccess As String = "1"
    Public Const StatusFailure As String = "0"
    Public Const FMResultSuccess As String = "SUCCESS"
    Public Const FMResultFailure As String = "FAILURE"
    Public Const NoDataText As String = "There is no data found"
    Public Const NoConnText As String = "Database is not set"

    'action constants
    Public Const ActAdd As String = "Create"
    Public Const ActEdit As String = "Modify"
    Public Const ActDel As String = "Delete"

    'license constants
    Public Const LicenseNotConfText As String = "License information has not been configured."
    Public Const CurLicenseInfo As String = "LicenseInfo"
    Public Const ConfigureLicensePg As String = "LicenseConfig.aspx"
    Public Const LoginPg As String = "Login.aspx"

    'license type
    Public Const CLicenseTypeEval As String = "1"
    Public Const CLicenseTypeNFR As String = "2"
    Public Const CLicenseTypeCommercial As String = "3"

    Public Const CUnlimitedLicense As String = "9999" '(unlimited usage)
    Public Const LICENSE_LINE As Integer = 4
    Public Const CDAY_EVAL As Integer = 30

    'old constant names
    'database name
    Public Const dbpwd As String = "DB_PASSWORD_PLACEHOLDER;"
    'DB connection strings
    Public Const ACCESS_DRIVER As String = "Provider=Microsoft.Jet.OLEDB.4.0; Mode=ReadWrite|Share Deny None; Data Source="
    Public Const ACCESS_PASSWORD As String = "Jet OLEDB:Database Password="

    ''' <summary>
    ''' The trailing semicolon closes the Data Source entry so the password key can follow directly
    ''' in ConfigDBConnStr.
    ''' </summary>
    Public Const DATA_PATH As String = "\data\fluidcfg.mdb;"
    Public Const DEFAULT_ACCESS_LOG As String = "data\fluidlog.mdb" ' old log file
    ''' <summary>
    ''' Built once at module start from App_Path, so the configuration database is looked for under
    ''' the data folder of the application base directory.
    ''' </summary>
    Public ConfigDBConnStr As String = ACCESS_DRIVER & App_Path() & DATA_PATH & ACCESS_PASSWORD & dbpwd
    ''' <summary>
    ''' The log database connection carries no password entry, unlike ConfigDBConnStr.
    ''' </summary>
    Public LogDBConnStr As String = ACCESS_DRIVER & App_Path() & "\data\fluidlog.mdb;"

    'inheritance
    Private InConfigDBConnStr As String = ""

    'Function
    'This function returns the application base directory

    Function App_Path() As String
        ' Also used as the working directory for RunCommand.
        Return AppDomain.CurrentDomain.BaseDirectory
    End Function

    'mail type
    Public Const SMS_FLAG As Integer = 1
    Public Const EMAIL_FLAG As Integer = 2
    ''' <summary>
    ''' The day count comes from CDAY_EVAL, so a value of 30 gives "Click Here For 30 Days
    ''' Evaluation".
    ''' </summary>
    Public EVAL_BTN_MSG As String = "Click Here For " & CDAY_EVAL & " Days Evaluation"

    'connection messages
    Public Const CCONNECT_OK As String = " Connected Successfully."
    Public Const CCONNECT_NOK As String = " Connected Failure."
    Public Const CNO_CONNECTION As String = " Connection Error With the Modem."
    Public Const CMODEM_NOT_CONFIGURED As String = " Configuration Error."
    Public Const NO_SIGNAL_DETECTED As String = "No Signal Detected."
    Public Const NO_MODEM_STATUS As String = "No Modem Status."

    'server
    Public Const SMTP_SVR As Integer = 1
    Public Const POP3_SVR As Integer = 2

    ''' <summary>
    ''' A shared, changeable flag, so a change made by one caller is seen by all threads.
    ''' </summary>
    Public WEB_SESSION As Boolean = False
End Module
