Imports DataTech.FaxManNet
Imports FlShared

''' <summary>
''' The fax engine's queue as the log pages show it: queued faxes waiting for their time
''' (pending) or on a line now (sending), and cancelling them.
''' </summary>
Public Class FaxmanMgr
    Private aFM As New FaxMan

    Public Function GetPendingFaxes(ByVal inFrom As String, ByVal inTo As String, ByVal inFilter As String, ByVal inUserRow As DataRow) As DataTable
        Return GetQueue(inFrom, inTo, inFilter, inUserRow, True)
    End Function

    Public Function GetSendingFaxes(ByVal inFrom As String, ByVal inTo As String, ByVal inFilter As String, ByVal inUserRow As DataRow) As DataTable
        Return GetQueue(inFrom, inTo, inFilter, inUserRow, False)
    End Function

    Public Sub CancelFaxes(ByVal inFaxIds As List(Of Object))
        For Each aFaxId As Object In inFaxIds
            aFM.DeleteFax(CInt(aFaxId))
        Next
    End Sub

    ''' <summary>
    ''' Queued faxes (or those inFilter selects) set to go on the days inFrom to inTo (yyyy-MM-dd,
    ''' blank for no limit); a user who is not Admin sees only the faxes he sent.
    ''' </summary>
    Private Function GetQueue(ByVal inFrom As String, ByVal inTo As String, ByVal inFilter As String, ByVal inUserRow As DataRow, ByVal inPending As Boolean) As DataTable
        Dim aDT As New DataTable
        aDT.Columns.Add("FaxId", GetType(Integer))
        For Each aCol As String In New String() {"FaxNumber", "Name", "Company", "Subject", "Status", "Pages", "Retries", "Port"}
            aDT.Columns.Add(aCol)
        Next
        aDT.Columns.Add("SendDateTime", GetType(Date))
        For Each aFax As Fax In aFM.QueryLog(If(inFilter = "", "Log=" & FaxLog.Queued & " OR Log=" & FaxLog.RecipientRetry, inFilter))
            If (aFax.Log = FaxLog.RecipientRetry OrElse aFax.FaxStatus = FaxStatus.FS_WSEND) <> inPending Then Continue For
            If inFrom <> "" AndAlso aFax.SendDateTime < Date.Parse(inFrom) Then Continue For
            If inTo <> "" AndAlso aFax.SendDateTime >= Date.Parse(inTo).AddDays(1) Then Continue For
            If inUserRow IsNot Nothing AndAlso inUserRow("userrole") <> "Admin" AndAlso Not aFax.UserData.Contains("<senderemail>" & inUserRow("email") & "</senderemail>") Then Continue For
            aDT.Rows.Add(aFax.FaxId, aFax.FaxNumber, aFax.Name, aFax.Company, aFax.Subject, UtilFM.GetFMFaxStatus(aFax.FaxStatus), aFax.TotalPages, aFax.RetryCount, aFax.Port, aFax.SendDateTime)
        Next
        Return aDT
    End Function
End Class
