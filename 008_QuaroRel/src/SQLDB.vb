''' <summary>
''' Binds the generic database helpers to the System.Data.SqlClient provider through a one-argument
''' SetConnStr.
''' </summary>
Public Class SQLDB
    Inherits GenericDB
    Public Overloads Sub SetConnStr(ByVal inConnStr As String)
        SetConnStr(inConnStr, "System.Data.SqlClient")
    End Sub

End Class
