' Stand-in for the COM interop types JRO.JetEngine / JRO.JetEngineClass (Microsoft Jet and
' Replication Objects), with the one member the code calls; compacting hands on to JetOleDb (SQLite VACUUM INTO).
Namespace JRO

    Public Interface JetEngine
        Sub CompactDatabase(ByVal SourceConnection As String, ByVal Destconnection As String)
    End Interface

    Public Class JetEngineClass
        Implements JetEngine

        ''' <summary>Writes a compacted copy of the source data file to the destination's.</summary>
        Public Sub CompactDatabase(ByVal SourceConnection As String, ByVal Destconnection As String) Implements JetEngine.CompactDatabase
            Using aConn As New JetOleDb.OleDbConnection(SourceConnection)
                aConn.Open()
                Dim aCommand As Common.DbCommand = aConn.CreateCommand()
                aCommand.CommandText = "VACUUM INTO @dest"
                Dim aParam As Common.DbParameter = aCommand.CreateParameter()
                aParam.ParameterName = "@dest"
                aParam.Value = New JetOleDb.OleDbConnection(Destconnection).DataSource
                aCommand.Parameters.Add(aParam)
                aCommand.ExecuteNonQuery()
            End Using
        End Sub
    End Class

End Namespace
