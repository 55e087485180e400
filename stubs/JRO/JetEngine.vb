' Stand-in for the COM interop types JRO.JetEngine / JRO.JetEngineClass (Microsoft Jet and
' Replication Objects), with the one member the code calls.
Namespace JRO

    Public Interface JetEngine
        Sub CompactDatabase(ByVal SourceConnection As String, ByVal Destconnection As String)
    End Interface

    Public Class JetEngineClass
        Implements JetEngine

        ''' <summary>Writes a compacted copy of the source data file to the destination's.</summary>
        Public Sub CompactDatabase(ByVal SourceConnection As String, ByVal Destconnection As String) Implements JetEngine.CompactDatabase
            Throw New NotSupportedException("Compacting needs the data-store provider.")
        End Sub
    End Class

End Namespace
