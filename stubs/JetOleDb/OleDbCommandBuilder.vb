' Replacement for System.Data.OleDb.OleDbCommandBuilder on Jet (Access) files: builds the adapter's
' INSERT, UPDATE and DELETE; UPDATE and DELETE find the row by its key alone.
Public Class OleDbCommandBuilder
    Inherits DbCommandBuilder

    Public Sub New()
        ' The real builder keeps the default, CompareAllSearchableValues.
        ConflictOption = ConflictOption.OverwriteChanges
        QuotePrefix = "["
        QuoteSuffix = "]"
    End Sub

    Public Sub New(ByVal inAdapter As OleDbDataAdapter)
        Me.New()
        DataAdapter = inAdapter
    End Sub

    Friend Sub OnRowUpdating(ByVal inArgs As RowUpdatingEventArgs)
        RowUpdatingHandler(inArgs)
    End Sub

    Protected Overrides Sub ApplyParameterInfo(ByVal parameter As DbParameter, ByVal row As DataRow, ByVal statementType As StatementType, ByVal whereClause As Boolean)
        parameter.DbType = CType(row(SchemaTableColumn.ProviderType), DbType)
    End Sub

    Protected Overrides Function GetParameterName(ByVal parameterOrdinal As Integer) As String
        Return "@param" & parameterOrdinal
    End Function

    Protected Overrides Function GetParameterName(ByVal parameterName As String) As String
        Return "@" & parameterName
    End Function

    ''' <summary>
    ''' The real builder writes positional ? placeholders instead.
    ''' </summary>
    Protected Overrides Function GetParameterPlaceholder(ByVal parameterOrdinal As Integer) As String
        Return "@param" & parameterOrdinal
    End Function

    Protected Overrides Sub SetRowUpdatingHandler(ByVal adapter As DbDataAdapter)
        CType(adapter, OleDbDataAdapter).Builder = If(adapter Is DataAdapter, Nothing, Me)
    End Sub
End Class
