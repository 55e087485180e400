' Replacement for System.Data.OleDb.OleDbConnection on Jet (Access) files: takes the code's Jet
' connection string and opens the data file with SQLite.
Public Class OleDbConnection
    Inherits DbConnection

    Friend ReadOnly Inner As New SqliteConnection()
    Private aConnStr As String = ""

    Public Sub New()
    End Sub

    Public Sub New(ByVal inConnStr As String)
        ConnectionString = inConnStr
    End Sub

    ' Data Source becomes a Linux path; Provider, Mode, Jet OLEDB:* and empty keys go; a missing file fails as in Jet.
    Friend Shared Function SqliteConnStr(ByVal inConnStr As String) As String
        Dim aJet As New DbConnectionStringBuilder With {.ConnectionString = inConnStr}
        Dim aResult As New DbConnectionStringBuilder
        For Each aKey As String In aJet.Keys
            Dim aValue As String = CStr(aJet(aKey))
            Dim aName As String = aKey.ToLowerInvariant()
            If aValue = "" OrElse aName = "provider" OrElse aName = "mode" OrElse aName.StartsWith("jet oledb:") Then Continue For
            aResult(aKey) = If(aName = "data source", aValue.Replace("\", "/"), aValue)
        Next
        aResult("FailIfMissing") = "True"
        Return aResult.ConnectionString
    End Function

    Public Overrides Property ConnectionString As String
        Get
            Return aConnStr
        End Get
        Set(ByVal value As String)
            aConnStr = If(value, "")
            Inner.ConnectionString = SqliteConnStr(aConnStr)
        End Set
    End Property

    Public Overrides ReadOnly Property DataSource As String
        Get
            ' Unlike OleDbConnection, this gives the rewritten path, with each \ turned into /.
            Return CStr(New DbConnectionStringBuilder With {.ConnectionString = Inner.ConnectionString}("data source"))
        End Get
    End Property

    Public Overrides ReadOnly Property Database As String
        Get
            Return Inner.Database
        End Get
    End Property

    Public Overrides ReadOnly Property ServerVersion As String
        Get
            ' Reports SQLite's version, not a Jet one.
            Return Inner.ServerVersion
        End Get
    End Property

    Public Overrides ReadOnly Property State As ConnectionState
        Get
            Return Inner.State
        End Get
    End Property

    Public Overrides Sub Open()
        Inner.Open()
    End Sub

    Public Overrides Sub Close()
        Inner.Close()
    End Sub

    Public Overrides Sub ChangeDatabase(ByVal databaseName As String)
        Inner.ChangeDatabase(databaseName)
    End Sub

    Protected Overrides Function BeginDbTransaction(ByVal isolationLevel As IsolationLevel) As DbTransaction
        ' Gives SQLite's own transaction, where OleDbConnection gives an OleDbTransaction.
        Return Inner.BeginTransaction(isolationLevel)
    End Function

    Protected Overrides Function CreateDbCommand() As DbCommand
        Return New OleDbCommand("", Me)
    End Function

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then Inner.Dispose()
        MyBase.Dispose(disposing)
    End Sub
End Class
