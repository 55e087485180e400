Imports System.Data.Common

''' <summary>
''' Fixes the provider to System.Data.OleDb, which makes SetConnStr use the JetOleDb factory.
''' </summary>
Public Class AccessDB
    Inherits GenericDB
    Public Overloads Sub SetConnStr(ByVal inConnStr As String)
        SetConnStr(inConnStr, "System.Data.OleDb")
    End Sub

End Class
