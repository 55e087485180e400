' Replacement for System.Data.OleDb.OleDbFactory: the provider factory of the Jet (Access) replacement.
Public NotInheritable Class OleDbFactory
    Inherits DbProviderFactory

    Public Shared ReadOnly Instance As New OleDbFactory()

    Private Sub New()
    End Sub

    Public Overrides Function CreateConnection() As DbConnection
        Return New OleDbConnection()
    End Function

    Public Overrides Function CreateCommand() As DbCommand
        Return New OleDbCommand()
    End Function

    Public Overrides Function CreateDataAdapter() As DbDataAdapter
        Return New OleDbDataAdapter()
    End Function

    Public Overrides Function CreateCommandBuilder() As DbCommandBuilder
        Return New OleDbCommandBuilder()
    End Function

    Public Overrides Function CreateParameter() As DbParameter
        ' Gives a SqliteParameter, where OleDbFactory gives an OleDbParameter.
        Return New SqliteParameter()
    End Function
End Class
