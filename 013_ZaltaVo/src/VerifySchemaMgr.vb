''' <summary>
''' When isSQL is true, puts a new SQLDB in its field and queries INFORMATION_SCHEMA for base-table
''' names sorted by name.
''' </summary>
Public Class VerifySchemaMgr

    Private aDB As AbstractDB

    Public Sub GetTables(ByVal isSQL As Boolean)

        If isSQL Then
            aDB = New SQLDB
            Dim aSQL As String = "SELECT TABLE_NAME FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_TYPE = 'BASE TABLE' ORDER BY TABLE_NAME"
            aDB.GetDT(aSQL)
        End If


    End Sub

End Class
