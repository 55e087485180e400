''' <summary>
''' Holds the shared log level names and the debug log file name, plus FixNull, which turns DBNull
''' or Nothing into an empty string.
''' </summary>
Module FluidMailConstants
    Public Const INFO As String = "INFO"
    Public Const ERR As String = "ERR"
    Public Const LOGNAME As String = "fl_smtp_debug.log"

    Function FixNull(ByVal dbvalue As Object) As String
        If dbvalue Is System.DBNull.Value Or dbvalue Is Nothing Then
            Return ""
        Else
            Return dbvalue.ToString()
        End If
    End Function
End Module
