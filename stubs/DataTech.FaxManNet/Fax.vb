' Stand-in for the fax engine's Fax, Log and FaxEventArgs (DataTech.FaxManNet): one fax job or
' log entry, as the callers set and read it; the engine keeps each as an XML file.
Namespace DataTech.FaxManNet

    Public Class Fax
        ' Set by the sender before SendFax
        Public Property FaxNumber As String = ""
        Public Property Name As String = ""
        Public Property Company As String = ""
        Public Property Subject As String = ""
        Public Property Comments As String = ""
        Public Property SenderName As String = ""
        Public Property SenderCompany As String = ""
        Public Property SenderFax As String = ""
        Public Property StationID As String = ""
        Public Property Banner As String = ""
        Public Property UserData As String = ""
        Public Property Port As Integer
        Public Property Retries As Integer
        Public Property RetryInterval As Integer
        Public Property SendDateTime As Date
        Public Property FaxFiles As New List(Of String)
        ' Set by the engine
        Public Property FaxId As Integer
        Public Property Log As FaxLog
        Public Property FaxStatus As FaxStatus
        Public Property FaxError As FaxError
        Public Property Files As String = ""
        Public Property SentDateTime As Date
        Public Property SentPort As Integer
        Public Property RemoteID As String = ""
        Public Property TotalPages As Integer
        Public Property PagesSent As Integer
        Public Property PercentageComplete As Integer
        Public Property Speed As Integer
        Public Property Duration As Integer
        Public Property RetryCount As Integer
    End Class

    ''' <summary>The faxes a QueryLog call found.</summary>
    Public Class Log
        Inherits List(Of Fax)
    End Class

    Public Class FaxEventArgs
        Inherits EventArgs
        Public Property Fax As Fax
    End Class

    Public Delegate Sub FaxEventHandler(ByVal sender As Object, ByVal args As FaxEventArgs)

End Namespace
