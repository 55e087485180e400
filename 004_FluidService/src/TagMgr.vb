Imports ZaltaVo
Public Class TagMgr
    Dim aSQL As String
    Dim aDT As DataTable
    Dim aRow As DataRow
    Public Function GetTags() As DataTable
        ' Returns only active tags, sorted by oid.
        aSQL = "SELECT * FROM fl_tags where active = true order by oid"
        Return FluidMgr.aFluidConfigDB.GetDT(aSQL)
    End Function

    Public Function GetContact(ByVal aRecipient As String) As DataTable
        Dim aSQL As String
        ' The leading "%" makes this a suffix match on mobileno. Single quotes are doubled before
        ' the value is embedded.
        aSQL = "SELECT * FROM fl_contact WHERE mobileno LIKE '%" & Replace(UtilServiceCommon.PhoneNumber(aRecipient), "'", "''") & "'"

        aDT = FluidMgr.aFluidConfigDB.GetDT(aSQL)

        Return aDT
    End Function

End Class
