' Test helper: 003's classes open db/<file> under UtilElleVia.GetAppPath(); Fresh puts there a new
' copy made from the shipped schema (each test class uses its own file, so classes may run at once).
Public Module AppData

    Public Function Fresh(ByVal inFile As String) As String
        Dim aDest As String = UtilElleVia.GetAppPath() & "db/"
        Directory.CreateDirectory(aDest)
        File.Copy(Path.Combine(TestData.NewAppFolder(), "db", inFile), aDest & inFile, True)
        Return UtilElleVia.GetAppPath()
    End Function

    ''' <summary>A row of fl_user as the pages pass it on: role and e-mail.</summary>
    Public Function UserRow(ByVal inRole As String, ByVal inEmail As String) As DataRow
        Dim aDT As New DataTable
        aDT.Columns.Add("userrole")
        aDT.Columns.Add("email")
        Return aDT.Rows.Add(inRole, inEmail)
    End Function

End Module
