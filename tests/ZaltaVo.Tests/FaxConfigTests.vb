Imports DevExpress.Web.ASPxEditors
Imports Xunit

' The fax server configuration pages' jobs outside the pages: LDAP login and the LDAP user list
' against Debian's slapd (started here on 127.0.0.1), the fax-service check that guards the device
' pages, the send-line and cover-page lists, the Receive Options page on fresh data, the save of the
' cover-page and contact-group popups.
Partial Public Class SiteTests

    ''' <summary>slapd on a free port of 127.0.0.1 with a directory of AD-style accounts; slapd takes
    ''' only a DN as bind name, so each account name is its DN.</summary>
    Private Class Slapd
        Implements IDisposable
        ''' <summary>
        ''' Each instance gets its own folder for the schema, config, LDIF, database and pid file;
        ''' Dispose does not remove it.
        ''' </summary>
        Public ReadOnly Dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "slapd-" & Guid.NewGuid().ToString("N"))
        Public ReadOnly Port As Integer

        Public Sub New(ByVal ParamArray inUsers As String())
            ' The mdb directory named in slapd.conf must exist before slapadd writes to it.
            IO.Directory.CreateDirectory(Dir & "/db")
            ' This schema adds the attribute types and the user class that the LDIF entries below
            ' use.
            IO.File.WriteAllText(Dir & "/ad.schema", "attributetype ( 1.2.840.113556.1.4.221 NAME 'sAMAccountName' EQUALITY caseIgnoreMatch SYNTAX 1.3.6.1.4.1.1466.115.121.1.15 )" & vbLf &
                "attributetype ( 1.2.840.113556.1.4.782 NAME 'objectCategory' EQUALITY caseIgnoreMatch SYNTAX 1.3.6.1.4.1.1466.115.121.1.15 )" & vbLf &
                "objectclass ( 1.2.840.113556.1.5.9 NAME 'user' SUP inetOrgPerson STRUCTURAL MUST sAMAccountName MAY ( objectCategory $ name ) )" & vbLf)
            ' The schema files are included from the system install; rootdn and rootpw are the
            ' admin bind that SaveServer stores, and pidfile is what Dispose reads to stop the
            ' server.
            IO.File.WriteAllText(Dir & "/slapd.conf", String.Join(vbLf, {"include /etc/ldap/schema/core.schema", "include /etc/ldap/schema/cosine.schema",
                "include /etc/ldap/schema/inetorgperson.schema", "include " & Dir & "/ad.schema", "pidfile " & Dir & "/slapd.pid", "modulepath /usr/lib/ldap",
                "moduleload back_mdb", "database mdb", "suffix ""dc=ellevia,dc=test""", "rootdn ""cn=admin,dc=ellevia,dc=test""", "rootpw secret", "directory " & Dir & "/db"}) & vbLf)
            ' The base entry comes first because every user entry is created beneath it.
            Dim aLdif As String = "dn: dc=ellevia,dc=test" & vbLf & "objectClass: dcObject" & vbLf & "objectClass: organization" & vbLf & "o: test" & vbLf & "dc: ellevia" & vbLf
            For Each aUser As String In inUsers
                ' Each entry starts after a blank line. sAMAccountName holds the full DN, so the
                ' name a user logs in with is also the bind DN. name is "<id> name" and the
                ' password is "<id>-pw", which the tests below rely on.
                aLdif &= vbLf & "dn: uid=" & aUser & ",dc=ellevia,dc=test" & vbLf & "objectClass: user" & vbLf & "uid: " & aUser & vbLf & "cn: " & aUser & vbLf & "sn: " & aUser & vbLf &
                    "name: " & aUser & " name" & vbLf & "mail: " & aUser & "@example.org" & vbLf & "sAMAccountName: uid=" & aUser & ",dc=ellevia,dc=test" & vbLf &
                    "objectCategory: person" & vbLf & "userPassword: " & aUser & "-pw" & vbLf
            Next
            IO.File.WriteAllText(Dir & "/data.ldif", aLdif)
            ' slapadd loads the entries offline, so the directory is filled before slapd opens it.
            Run("/usr/sbin/slapadd", "-f " & Dir & "/slapd.conf -l " & Dir & "/data.ldif")
            ' Port 0 lets the system pick a free loopback port; the listener is stopped at once so
            ' that slapd can bind that port.
            Dim aFree As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
            aFree.Start()
            Port = CType(aFree.LocalEndpoint, Net.IPEndPoint).Port
            aFree.Stop()
            ' Run waits for the process to exit, so this returns once slapd has detached to the
            ' background; the server keeps running until Dispose.
            Run("/usr/sbin/slapd", "-f " & Dir & "/slapd.conf -h ldap://127.0.0.1:" & Port & "/")
        End Sub

        ''' <summary>
        ''' Runs the program without a shell and throws with its exit code when the code is nonzero;
        ''' its output is not captured.
        ''' </summary>
        Private Shared Sub Run(ByVal inFile As String, ByVal inArgs As String)
            Using aProcess As Process = Process.Start(New ProcessStartInfo(inFile, inArgs) With {.UseShellExecute = False})
                aProcess.WaitForExit()
                If aProcess.ExitCode <> 0 Then Throw New InvalidOperationException(inFile & " failed: " & aProcess.ExitCode)
            End Using
        End Sub

        ''' <summary>fl_ldapserver as the Login Mode page saves it (server from its settings, admin bind).</summary>
        Public Sub SaveServer()
            ' The domain string is host:port followed by the base DN, and the bind matches the
            ' rootdn and rootpw in slapd.conf.
            Call New TestLoginMode().Save("127.0.0.1:" & Port & "/dc=ellevia,dc=test", "cn=admin,dc=ellevia,dc=test", "secret")
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Stops the server by the pid that slapd wrote to its pidfile.
            Process.GetProcessById(CInt(IO.File.ReadAllText(Dir & "/slapd.pid").Trim())).Kill()
        End Sub
    End Class

    ''' <summary>
    ''' The page runs without its markup, so Save creates the controls SaveRecord reads and fills
    ''' them in directly.
    ''' </summary>
    Private Class TestLoginMode
        Inherits LoginMode

        Public Sub Save(ByVal inDomain As String, ByVal inUserID As String, ByVal inPassword As String)
            ' An OID of "-1" is the same key AddLDAPUser passes to GetDTByOID for a row that is
            ' not stored yet.
            OID = New HiddenField With {.Value = "-1"}
            LDAPOID = New HiddenField With {.Value = "-1"}
            PasswordFlag = New HiddenField With {.Value = "1"}
            EnableLDAP = New ASPxCheckBox With {.Checked = True}
            DomainName = New ASPxTextBox With {.Text = inDomain}
            UserID = New ASPxTextBox With {.Text = inUserID}
            UserPassword = New ASPxTextBox With {.Text = inPassword}
            Status = New Label
            SaveRecord()
            ' The status text is the only sign of a successful save that this code checks.
            Assert.Equal("Data saved.", Status.Text)
        End Sub
    End Class

    ''' <summary>
    ''' Registers the directory DN as a site user of type AD with the Normal role; it relies on
    ''' GetDTByOID("-1") returning one row ready to fill.
    ''' </summary>
    Private Shared Sub AddLDAPUser(ByVal inUserID As String)
        Dim aDB As New FlShared.ConfigDB
        Dim aDT As DataTable = aDB.GetDTByOID("fl_ldapuser", "-1")
        aDT.Rows(0)("userid") = inUserID
        aDT.Rows(0)("usertype") = "AD"
        aDT.Rows(0)("username") = inUserID
        aDT.Rows(0)("userrole") = "Normal"
        aDB.UpdateDT(aDT)
    End Sub

    <Fact>
    Public Sub LogsInAnLDAPUserOnlyWithTheDirectoryPassword()
        ' Both the server row and the registered user must exist before Login, and Login has to
        ' bind against the directory to check the password.
        Using aLdap As New Slapd("eve")
            aLdap.SaveServer()
            AddLDAPUser("uid=eve,dc=ellevia,dc=test")
            Dim aSession As HttpSessionState = NewContext().Session
            Assert.False(LoginMgr.Login(aSession, "uid=eve,dc=ellevia,dc=test", "wrong"))
            Assert.True(LoginMgr.Login(aSession, "uid=eve,dc=ellevia,dc=test", "eve-pw"))
            ' The session user row is the one AddLDAPUser stored, so its usertype is AD.
            Assert.Equal("AD", CType(aSession("User"), DataRow)("usertype"))
        End Using
    End Sub

    <Fact>
    Public Sub ListsTheDirectoryUsersNotYetTaken()
        ' The accounts are created in the order zoe, eve, max, and max is registered as a site
        ' user before the list is read.
        Using aLdap As New Slapd("zoe", "eve", "max")
            aLdap.SaveServer()
            AddLDAPUser("uid=max,dc=ellevia,dc=test")
            Dim aDB As New FlShared.ConfigDB
            Dim aUsers As DataTable = aDB.GetLDAPUsersFromDomain(aDB.GetFirstRow("fl_ldapserver"))
            ' The expected order is eve before zoe, not the order of creation, and max is left out
            ' because it is already taken.
            Assert.Equal({"eve name", "zoe name"}, aUsers.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("username"))))
            ' userid is the full DN and email comes from the mail attribute.
            Assert.Equal("uid=zoe,dc=ellevia,dc=test", aUsers.Rows(1)("userid"))
            Assert.Equal("zoe@example.org", aUsers.Rows(1)("email"))
        End Using
    End Sub

    Private Class TestReceiveOptions
        Inherits FMReceiveOptions

        ''' <summary>The settings as Display shows them, from the row it finds (-1 for none).</summary>
        Public Function Shown() As String
            ' Every call builds new controls, so each call shows what is stored at that moment and
            ' not the state of an earlier call.
            OID = New HiddenField
            NoticeReceived = New ASPxComboBox
            RcvOkFileType = New ASPxComboBox
            ' The combo boxes get items 0 to 2 so that the stored values and the 2 that Save picks
            ' are among their items.
            For i As Integer = 0 To 2
                NoticeReceived.Items.Add(CStr(i), i)
                RcvOkFileType.Items.Add(CStr(i), i)
            Next
            RcvOkFileName = New ASPxTextBox
            RcvOkDel = New ASPxCheckBox
            RcvOkDelDay = New ASPxTextBox
            RcvOkDelHour = New ASPxTextBox
            RcvOkDelMin = New ASPxTextBox
            Status = New Label
            Display()
            ' Empty text fields leave runs of spaces, so fresh data reads "1 0 0  False   ": OID
            ' 1, both combos 0, no file name, not ticked, and three empty delete fields.
            Return String.Join(" ", OID.Value, NoticeReceived.Value, RcvOkFileType.Value, RcvOkFileName.Text, RcvOkDel.Checked, RcvOkDelDay.Text, RcvOkDelHour.Text, RcvOkDelMin.Text)
        End Function

        Public Sub Save()
            ' Shown loads the stored row and its OID into the controls first, so SaveRecord writes
            ' to that row.
            Shown()
            NoticeReceived.Value = 2
            RcvOkFileType.Value = 2
            RcvOkFileName.Text = "fax-{id}"
            RcvOkDel.Checked = True
            ' Only the day is set, and the hour and minute fields are left as Display filled them.
            RcvOkDelDay.Text = "3"
            SaveRecord()
            Assert.Equal("Data saved.", Status.Text)
        End Sub
    End Class

    <Fact>
    Public Sub ReceiveOptionsSaveIsReadBackOnFreshData()
        Assert.Equal("1 0 0  False   ", New TestReceiveOptions().Shown())
        Call New TestReceiveOptions().Save()
        ' The OID is still 1, so the row was updated in place and not added; the empty hour and
        ' minute read back as 0 0.
        Assert.Equal("1 2 2 fax-{id} True 3 0 0", New TestReceiveOptions().Shown())
    End Sub

    <Fact>
    Public Sub FaxServiceCheckSeesOnlyTheElleViaOfThisFolder()
        Assert.Contains("does not exist", QuaroRel.UtilProc.CheckSvcRun("NoSuchService"))
        ' LinkCore makes the service folder point at this test output, so the service started
        ' below is the one built here.
        LinkCore()
        ' The sh process carries a mono-service command line for an executable in another folder;
        ' the check is expected to ignore it and still report Stopped.
        Using aOther As Process = Process.Start(New ProcessStartInfo("sh", "-c ""sleep 30; :"" sh /usr/lib/mono/4.5/mono-service.exe /elsewhere/core/ElleVia.exe") With {.UseShellExecute = False})
            Assert.Equal("Stopped", FlShared.UtilElleVia.CheckElleViaSvc())
            aOther.Kill()
        End Using
        Try
            ' Starting the service makes the check report Running, which FaxServiceStatus turns
            ' into an empty message; Finally stops it so that later tests do not find it running.
            QuaroRel.UtilProc.StartSvc("ElleVia")
            Assert.Equal("", Localizer.FaxServiceStatus(FlShared.UtilElleVia.CheckElleViaSvc()))
        Finally
            QuaroRel.UtilService.StopSvcWMI("ElleVia")
        End Try
    End Sub

    <Fact>
    Public Sub ListsSendLinesAndCoverPagesWithTheirUsers()
        Dim aDB As New FlShared.ConfigDB
        aDB.ExecSQL("INSERT INTO fl_user (userid, username, email, usertype) VALUES ('ann', 'Ann', 'ann@example.org', 'Local')")
        Dim aDT As DataTable = aDB.GetEmptyDT("fl_sendline", "line")
        aDT.Rows.Add(Nothing, 2, 1)
        aDT.Rows.Add(Nothing, 2, 2)
        aDT.Rows.Add(Nothing, 1, 2)
        aDB.UpdateDT(aDT)
        Dim aLines As DataTable = aDB.GetSendLine()
        Assert.Equal({"Line 1", "Line 2"}, aLines.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("linedesc"))))
        ' One row per line in line order; each user appears as "name (email) ", joined with ", ".
        ' User 1 is the seeded Administrator with no email.
        Assert.Equal("Administrator () , Ann (ann@example.org) ", aLines.Rows(1)("users"))

        aDT = aDB.GetEmptyDT("fl_coverpage", "oid")
        ' Each row is a key, a file name, a default flag and a user oid; useroid -1 gives the page
        ' no users.
        aDT.Rows.Add(Nothing, "sales.htm", True, 2)
        aDT.Rows.Add(Nothing, "plain.htm", False, -1)
        aDB.UpdateDT(aDT)
        Dim aPages As DataTable = aDB.GetCoverpage()
        ' The list is expected in file-name order, with plain.htm before sales.htm even though
        ' sales.htm was inserted first; isdefault comes back as the text True or False.
        Assert.Equal({"plain.htm", "sales.htm"}, aPages.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("filename"))))
        Assert.Equal({"False", ""}, {aPages.Rows(0)("isdefault"), aPages.Rows(0)("users")})
        Assert.Equal({"True", "Ann (ann@example.org) "}, {aPages.Rows(1)("isdefault"), aPages.Rows(1)("users")})
    End Sub

    Private Class TestCoverpages
        Inherits Coverpages

        ''' <summary>Opens the cover page in the popup and saves it unchanged; the popup's close flag.</summary>
        Public Function OpenAndSave(ByVal inFileName As String) As String
            OldFileName = New HiddenField
            FileName = New ASPxTextBox
            IsDefault = New ASPxCheckBox
            SelectGridView = New DevExpress.Web.ASPxGridView.ASPxGridView
            EditStatus = New Label
            SaveButton = New ASPxButton
            EditStatusPanel = New DevExpress.Web.ASPxCallbackPanel.ASPxCallbackPanel
            ' DisplayRecord loads the stored row into the popup's controls, and SaveRecord then
            ' writes it back with nothing changed.
            DisplayRecord(inFileName)
            SaveRecord()
            ' The page sets cpClose on the callback panel for the browser; "1" closes the popup.
            Return EditStatusPanel.JSProperties("cpClose")
        End Function
    End Class

    <Fact>
    Public Sub DefaultCoverPageSavedUnchangedStaysTheDefault()
        Dim aDB As New FlShared.ConfigDB
        ' A stored default page whose flag must survive an unchanged save; both the close flag and
        ' the stored value are checked.
        aDB.ExecSQL("INSERT INTO fl_coverpage (filename, isdefault, useroid) VALUES ('sales.htm', 1, -1)")
        Assert.Equal("1", New TestCoverpages().OpenAndSave("sales.htm"))
        Assert.True(CBool(aDB.GetFirstRow("fl_coverpage")("isdefault")))
    End Sub

    Private Class TestContactGroups
        Inherits ContactGroups

        ''' <summary>The popup's close flag and status after saving the group under the key.</summary>
        Public Function Save(ByVal inOID As String, ByVal inName As String) As String()
            OID = New HiddenField With {.Value = inOID}
            GroupName = New ASPxTextBox With {.Text = inName}
            EditStatus = New Label
            EditStatusPanel = New DevExpress.Web.ASPxCallbackPanel.ASPxCallbackPanel
            SaveRecord()
            Return {EditStatusPanel.JSProperties("cpClose"), EditStatus.Text}
        End Function
    End Class

    <Fact>
    Public Sub ContactGroupDeletedMeanwhileIsNotSavedAndThePopupStaysOpen()
        ' No group has OID 999, so the save is refused with "No data returned." and cpClose stays
        ' empty, leaving the popup open.
        Assert.Equal({"", "No data returned."}, New TestContactGroups().Save("999", "Sales"))
    End Sub

End Class
