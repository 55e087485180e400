' Holds the shared string constants the program keys on: OLE DB and SQL Server connection-string
' templates, the matching ADO.NET provider names, user types and roles, source-mapping type and
' date-operator tokens, status and boolean flags, and action names. The templates carry <%...%>
' placeholders that are filled by plain text replacement before use; GetExcelDT in
' UtilDataTransform, for example, swaps <%path%> in MSExcelConn for a workbook path.
Imports System.IO

Public Module UtilConstants

    ' Some shared constants

    ' Connection strings
    Public Const MSAccessConn As String = "Provider=Microsoft.Jet.OLEDB.4.0; Mode=Read|Write; Data Source=<%datafile%>; Jet OLEDB:Database Password=<%password%>;"
    Public Const MSAccessReadConn As String = "Provider=Microsoft.Jet.OLEDB.4.0; Mode=Read; Data Source=<%datafile%>; Jet OLEDB:Database Password=<%password%>;"
    ''' <summary>
    ''' &lt;%server%&gt; and &lt;%serverinstance%&gt; sit side by side with no separator, so any
    ''' backslash before an instance name has to be part of the value put in for
    ''' &lt;%serverinstance%&gt;.
    ''' </summary>
    Public Const MSSQLConn As String = "Data Source=<%server%><%serverinstance%>;Initial Catalog=<%database%>;User Id=<%username%>;Password=<%password%>;"
    Public Const MSExcelConn As String = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=<%path%>;Extended Properties=Excel 8.0;"
    Public Const MSSQLProvider As String = "System.Data.SqlClient"
    Public Const MSAccessProvider As String = "System.Data.OleDb"

    '' User
    Public Const UserLocalType As String = "Local"
    Public Const UserADType As String = "AD"
    Public Const UserAdminRole As String = "Admin"
    Public Const UserNormalRole As String = "Normal"
    Public Const UserSupervisorRole As String = "Supervisor"

    '' Src Mapping
    Public Const TypeSQLDate As String = "SQLDate"
    Public Const TypeAccessDate As String = "AccessDate"
    Public Const TypeSQLDateTime As String = "SQLDateTime"
    Public Const TypeAccessDateTime As String = "AccessDateTime"
    Public Const TypeString As String = "String"
    Public Const TypeInt As String = "Int"
    Public Const TypeBool As String = "Bool"
    Public Const TypeMemo As String = "Memo"
    Public Const DefaultCurDate As String = "Now"
    Public Const OprDateStart As String = "DateStart"
    Public Const OprDateEnd As String = "DateEnd"

    '' Common constants
    Public Const StatusSuccess As String = "1"
    Public Const StatusFailure As String = "0"
    Public Const DBTrue As String = "1"
    Public Const DBFalse As String = ""
    '' Common Error msg
    Public Const NoDataText As String = "No data record(s) are returned."

    ''Call Action
    Public Const ActAdd As String = "Create"
    Public Const ActEdit As String = "Modify"
    Public Const ActDel As String = "Delete"

    ''Call xtion
    Public Const CallDel As String = "Del"
    Public Const CallEdit As String = "Edit"

End Module
