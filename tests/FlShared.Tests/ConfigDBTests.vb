Imports Xunit

''' <summary>
''' xUnit makes a new instance per test. Field initializers run in order, so Fresh copies a new
''' config.mdb before ConfigDB opens it.
''' </summary>
Public Class ConfigDBTests
    Private ReadOnly aApp As String = AppData.Fresh("config.mdb")
    Private ReadOnly aDB As New ConfigDB

    <Fact>
    Public Sub LogsInLocalUserOnlyWithRightPassword()
        ' The shipped schema holds a local user admin/admin whose username is Administrator.
        Assert.Equal("Administrator", aDB.GetLoginLocalUser("admin", "admin")("username"))
        ' A wrong password gives Nothing rather than a row.
        Assert.Null(aDB.GetLoginLocalUser("admin", "wrong"))
    End Sub

    ' As the contact and group pages save them: a new row through GetDTByOID("-1"), then the links.
    Private Function SaveContact(ByVal inName As String, ByVal inIsGroup As Boolean, Optional ByVal inUserOID As Integer = -1) As Long
        Dim aDT As DataTable = aDB.GetDTByOID("fl_contact", "-1")
        With aDT.Rows(0)
            .Item("fullname") = inName
            ' The fax number is "555" plus the name's length; "Ann" becomes "5553".
            .Item("faxno") = "555" & inName.Length
            .Item("isgroup") = inIsGroup
            ' A contact with no owning user is global. A user's own contact is marked global
            ' False, type "Local", and carries that user's oid.
            .Item("contactglobal") = (inUserOID = -1)
            .Item("contactusertype") = If(inUserOID = -1, "", "Local")
            .Item("contactuseroid") = inUserOID
        End With
        aDB.UpdateDT(aDT)
        ' The new oid is read as the table's highest, which holds because the row was just saved.
        Return aDB.GetMaxOID("fl_contact")
    End Function

    Private Shared Function Names(ByVal inDT As DataTable) As String
        Return String.Join(",", inDT.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("fullname"))))
    End Function

    <Fact>
    Public Sub SavesAndListsContactsAndGroupsWithTheirLinks()
        Dim aAnn As Long = SaveContact("Ann", False)
        Dim aBob As Long = SaveContact("Bob", False)
        SaveContact("Own", False, 1)
        SaveContact("Sales", True)
        ' This is called with -1 right after the group is saved, and the asserts find both members
        ' under the newest oid, which is the group's. The list order Bob,Ann does not decide the
        ' output order.
        aDB.AddContactLinks(-1, aBob & "," & aAnn, True)
        Dim aSales As Long = aDB.GetMaxOID("fl_contact")

        Assert.Equal("Ann,Bob", Names(aDB.GetContactsByGroup(CStr(aSales), "faxno", ContactRecipientOpt.IndividualsOnly, True, "", -1)))
        Assert.Equal("Ann,Bob,Sales", Names(aDB.GetContactsByGroup("", "", ContactRecipientOpt.All, True, "", -1)))
        Assert.Equal("Sales", Names(aDB.GetContactsByGroup("", "", ContactRecipientOpt.GroupsOnly, True, "", -1)))
        Assert.Equal("Sales", Names(aDB.GetContactGroup(True, "", -1)))
        Assert.Equal("Own", Names(aDB.GetContactsByGroup("", "", ContactRecipientOpt.All, False, "Local", 1)))

        aDB.ClearContactLinks(aSales, True)
        ' After ClearContactLinks the group lists no members.
        Assert.Equal(0, aDB.GetContactsByGroup(CStr(aSales), "", 0, True, "", -1).Rows.Count)
    End Sub

    <Fact>
    Public Sub ListsRoutingByLineRemoteIdAndDefault()
        aDB.ExecSQL("INSERT INTO fl_user (userid, username, email, usertype) VALUES ('ann', 'Ann', 'ann@example.org', 'Local')")
        aDB.ExecSQL("UPDATE fl_user SET email = 'admin@example.org' WHERE userid = 'admin'")
        ' Line 3 and "+4499" are routed to a user who no longer exists.
        aDB.ExecSQL("INSERT INTO fl_routingline (line, useroid) VALUES (1, 1), (1, 2), (2, 2), (3, 99)")
        aDB.ExecSQL("INSERT INTO fl_routingremoteid (remoteid, useroid) VALUES ('+4412345', 1), ('+4499', 99)")
        aDB.ExecSQL("INSERT INTO fl_routingnot (useroid) VALUES (2)")

        Dim aLines As DataTable = aDB.GetLineRouting()
        Assert.Equal("Line 1", aLines.Rows(0)("linedesc"))
        ' Each user is written as "name (email) ", and users are joined with ", ", which gives the
        ' space before each comma.
        Assert.Equal("Administrator (admin@example.org) , Ann (ann@example.org) ", aLines.Rows(0)("users"))
        Assert.Equal("Ann (ann@example.org) ", aLines.Rows(1)("users"))
        ' A line whose user is missing still appears, with an empty string for users. The first
        ' default row, by contrast, holds DBNull.
        Assert.Equal({"3", ""}, {aLines.Rows(2)("line"), aLines.Rows(2)("users")})
        Dim aRemote As DataTable = aDB.GetRemoteIDRouting()
        Assert.Equal("+4412345", aRemote.Rows(0)("remoteid"))
        Assert.Equal({"+4499", ""}, {aRemote.Rows(1)("remoteid"), aRemote.Rows(1)("users")})
        Dim aDefault As DataTable = aDB.GetDefaultRouting()
        Assert.True(IsDBNull(aDefault.Rows(0)("users")))
        Assert.Equal("Ann (ann@example.org) ", aDefault.Rows(1)("users"))
    End Sub

    <Fact>
    Public Sub MailTemplatesAreListedCheckedAndResetFromTheTemplateFile()
        ' Rows are inserted out of line order. GetMailTemplate("1") returns only type 1, sorted by
        ' line.
        aDB.ExecSQL("INSERT INTO fl_mailtemplate (type, line, subject, content) VALUES (1, 2, 'two', 'b'), (1, 1, 'one', 'a'), (2, 1, 'fail', 'c')")
        Dim aDT As DataTable = aDB.GetMailTemplate("1")
        Assert.Equal({"one", "two"}, aDT.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("subject"))))
        Dim aLine2 As String = CStr(aDT.Rows(1)("oid"))
        Assert.False(aDB.MailTemplateExist("1", "2", aLine2))
        Assert.True(aDB.MailTemplateExist("1", "2", CStr(aDT.Rows(0)("oid"))))

        Directory.CreateDirectory(aApp & "template")
        File.WriteAllText(aApp & "template/sendsuccess.txt", "Fax {fax_id} sent" & vbCrLf & "Pages: {pages}" & vbCrLf)
        ' SetDefaultMailTemplate reads template/sendsuccess.txt for type 1. Its first line becomes
        ' the subject and the rest, trailing CRLF included, becomes the content.
        aDB.SetDefaultMailTemplate("1", aLine2)
        Dim aRow As DataRow = aDB.GetRowByOID("fl_mailtemplate", CLng(aLine2))
        Assert.Equal("Fax {fax_id} sent", aRow("subject"))
        Assert.Equal("Pages: {pages}" & vbCrLf, aRow("content"))
    End Sub

End Class
