Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb

''' <summary>
''' Defines the operations that ConfigDB calls on whichever store it picks. Connection setup,
''' queries, edits through DataTables, list-based deletes and updates, duplicate checks and file
''' maintenance are all declared here.
''' </summary>
Public MustInherit Class AbstractDB

    Public MustOverride Sub SetConnStr(ByVal aConnectionStr As String)
    Public MustOverride ReadOnly Property isConnSet() As Boolean
   

    Public MustOverride Function TestConnection() As Boolean
    Public MustOverride Sub OpenConn()
    Public MustOverride Sub CloseConn()
    Public MustOverride Function GetDT(ByVal aSQL As String) As DataTable
    Public MustOverride Function GetDS(ByVal aSQL As String) As DataSet
    Public MustOverride Function GetDTAll(ByVal aTable As String) As DataTable
    Public MustOverride Function GetDTSort(ByVal aTable As String, ByVal aOrder As String) As DataTable
    Public MustOverride Function GetEmptyDT(ByVal aTable As String, ByVal aOIDName As String) As DataTable
    ''' <summary>
    ''' Saves changes made to a DataTable that this same instance returned earlier.
    ''' </summary>
    Public MustOverride Sub UpdateDT(ByVal aDT As DataTable)
    ''' <summary>
    ''' aListStr is the text that goes inside an IN (...) clause. aExtra adds a further condition.
    ''' </summary>
    Public MustOverride Sub DeleteList(ByVal aTable As String, ByVal aOID As String, ByVal aListStr As String, ByVal aExtra As String)
    Public MustOverride Sub UpdateList(ByVal aTable As String, ByVal aOID As String, ByVal aListStr As String, ByVal aSetStr As String, ByVal aExtraStr As String)
    Public MustOverride Sub ExecSQL(ByVal strSQL As String)
    ''' <summary>
    ''' Builds an " IN (...) " clause from every value of one column of a table.
    ''' </summary>
    Public MustOverride Function GetInSQLPart(ByVal aTableName As String, ByVal aFieldName As String)
    Public MustOverride Function GetKeySQL(ByVal aTableName As String, ByVal aKeyField As String, ByVal aKeyValue As String, ByVal aDataType As String) As String
    ''' <summary>
    ''' Returns True when no other row, meaning one whose key differs from aIDKeyValue, already
    ''' holds aFieldValue.
    ''' </summary>
    Public MustOverride Function NotDuplicated(ByVal aTableName As String, ByVal aFieldName As String, ByVal aFieldValue As String, ByVal aIDKeyName As String, ByVal aIDKeyValue As String) As Boolean
  
    ''' <summary>
    ''' Holds the message of the last failure, such as the one TestConnection records.
    ''' </summary>
    Public MustOverride Property DBStatus() As String
   
    Public MustOverride Function CompactDB() As String

    Public MustOverride Function BackUpFile() As String

End Class
