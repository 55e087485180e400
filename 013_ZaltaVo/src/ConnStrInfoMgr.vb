Imports Microsoft.VisualBasic
Imports System.Web

''' <summary>
''' Builds the connection strings for the configuration and log files in the application's data
''' folder.
''' </summary>
Public Class ConnStrInfoMgr
    Private Const dbpwd = "CONFIG_DB_PASSWORD;"
    ''' <summary>
    ''' These initializers read HttpContext.Current, so constructing this class outside an HTTP
    ''' request throws.
    ''' </summary>
    Private appPath As String = System.Web.HttpContext.Current.Request.ApplicationPath
    Private physicalPath As String = System.Web.HttpContext.Current.Request.MapPath(appPath)
    ''' <summary>
    ''' The configuration file's password comes from the constant above and is appended as the last
    ''' connection string setting.
    ''' </summary>
    Public ConfigDBConnStr As String = "Provider=Microsoft.Jet.OLEDB.4.0; Mode=ReadWrite|Share Deny None; Data Source=" + physicalPath + "\data\fluidcfg.mdb;Jet OLEDB:Database Password=" + dbpwd
    Public LogDBConnStr As String = "Provider=Microsoft.Jet.OLEDB.4.0; Mode=ReadWrite|Share Deny None; Data Source=" + physicalPath + "\data\fluidlog.mdb;"
End Class
