' Replacement for System.Data.OleDb.OleDbDataAdapter on Jet (Access) files: fills and updates through
' OleDbCommand; an inserted row gets the key SQLite gave it.
Public Class OleDbDataAdapter
    Inherits DbDataAdapter

    Friend Builder As OleDbCommandBuilder
    Private aKeyColumn As String

    Public Sub New()
    End Sub

    Public Sub New(ByVal inSQL As String, ByVal inConn As OleDbConnection)
        SelectCommand = New OleDbCommand(inSQL, inConn)
    End Sub

    Protected Overrides Sub OnRowUpdating(ByVal value As RowUpdatingEventArgs)
        If Builder IsNot Nothing Then Builder.OnRowUpdating(value)
    End Sub

    ''' <summary>
    ''' OleDbDataAdapter raises a RowUpdated event here and never fills in a new key; this stub
    ''' raises no event.
    ''' </summary>
    Protected Overrides Sub OnRowUpdated(ByVal value As RowUpdatedEventArgs)
        If value.StatementType <> StatementType.Insert OrElse value.Status <> UpdateStatus.Continue Then Return
        If aKeyColumn Is Nothing Then
            aKeyColumn = ""
            Using aReader As DbDataReader = SelectCommand.ExecuteReader(CommandBehavior.SchemaOnly Or CommandBehavior.KeyInfo)
                For Each aRow As DataRow In aReader.GetSchemaTable().Rows
                    If CBool(aRow("IsKey")) AndAlso CBool(aRow("IsAutoIncrement")) Then aKeyColumn = CStr(aRow("ColumnName"))
                Next
            End Using
        End If
        If value.Row.Table.Columns.Contains(aKeyColumn) Then
            Dim aCommand As DbCommand = value.Command.Connection.CreateCommand()
            aCommand.CommandText = "SELECT last_insert_rowid()"
            value.Row(aKeyColumn) = aCommand.ExecuteScalar()
        End If
    End Sub
End Class
