Imports System.DirectoryServices

Public Class LDAPMgr

    Public Function LDAPPath(ByVal inServer As String)
        Return "LDAP://" & inServer
    End Function

    Public Function GetDomain(ByVal inRow As DataRow) As String
        Dim aResult As String = ""
        Dim aSearchResult As SearchResult
        ' The connection row supplies the server (domainname) and the bind account (userid,
        ' userpassword), as in GetUsers and GetLoginUser.
        Dim aEntry As DirectoryEntry = New DirectoryEntry(LDAPPath(inRow("domainname")), inRow("userid"), inRow("userpassword"))
        Dim aSearch As DirectorySearcher = New DirectorySearcher(aEntry)
        Dim aResults As SearchResultCollection
        aSearch.Filter = "objectCategory=Domain"
        aSearch.Sort = New SortOption("name", SortDirection.Ascending)
        aSearch.PropertiesToLoad.Add("name")
        aResults = aSearch.FindAll

        For Each aSearchResult In aResults
            ' Each name is prefixed with ~, so domains A and B give ~A~B, and no match gives an
            ' empty string.
            aResult = aResult + "~" + GetLDAPProp(aSearchResult, "name")
        Next

        Return aResult
    End Function

    Public Function GetUsers(ByVal inRow As DataRow) As DataTable
        Dim aResult As DataTable
        Dim aSearchResult As SearchResult
        Dim aSearchResults As SearchResultCollection
        Dim aEntry As DirectoryEntry
        Dim aSearch As DirectorySearcher
        Dim aID As Long = 0
        Dim aRow As DataRow

        If Not inRow Is Nothing Then
            ' search for users
            aEntry = New DirectoryEntry(LDAPPath(inRow("domainname")), inRow("userid"), inRow("userpassword"))
            aSearch = New DirectorySearcher(aEntry)
            ' Matches person-category user objects that have any sAMAccountName.
            aSearch.Filter = "(&(&(objectClass=user)(objectCategory=person))(sAMAccountName=*))"
            ' A non-zero PageSize makes the search paged, so results past the server's size limit
            ' are still returned.
            aSearch.PageSize = 500
            aSearch.PropertiesToLoad.Add("objectGuid")
            aSearch.PropertiesToLoad.Add("samaccountname")
            aSearch.PropertiesToLoad.Add("name")
            aSearch.PropertiesToLoad.Add("givenname")
            aSearch.PropertiesToLoad.Add("sn")
            aSearch.PropertiesToLoad.Add("mail")
            aSearchResults = aSearch.FindAll
            aResult = GetBlankUserDT()
            If Not aSearchResults Is Nothing Then
                For Each aSearchResult In aSearchResults
                    ' add result in result table
                    If IsUserName(aSearchResult) Then
                        aRow = aResult.NewRow
                        ' ids number only the accepted users, in search order, so after the sort
                        ' below they are no longer in sequence.
                        aID += 1
                        GetGUID(aSearchResult)
                        aRow("id") = aID
                        aRow("objectGuid") = GetGUID(aSearchResult)
                        aRow("userid") = GetLDAPProp(aSearchResult, "samaccountname")
                        aRow("username") = GetLDAPProp(aSearchResult, "name")
                        aRow("flname") = GetFLName(aSearchResult)
                        aRow("email") = GetLDAPProp(aSearchResult, "mail")
                        aResult.Rows.Add(aRow)
                    End If
                Next
            End If
            ' sorted by name here: Mono's DirectorySearcher has no Sort
            aResult.DefaultView.Sort = "username"
            ' ToTable copies the rows into a new table in the view's sorted order. Every column is
            ' string-typed, so the sort is by text.
            Return aResult.DefaultView.ToTable()
        Else
            Return Nothing
        End If
    End Function

    Public Function GetLoginUser(ByVal inRow As DataRow, ByVal inUserID As String, ByVal inPassword As String) As Boolean
        Dim aResult As Boolean = False
        Dim aSearchResults As SearchResultCollection
        Dim aEntry As DirectoryEntry
        Dim aSearch As DirectorySearcher

        ' search for users
        aEntry = New DirectoryEntry(LDAPPath(inRow("domainname")), inRow("userid"), inRow("userpassword"))
        aSearch = New DirectorySearcher(aEntry)
        ' This first search, made with the service account, only confirms that an account with
        ' exactly this sAMAccountName exists.
        aSearch.Filter = "(&(&(objectClass=user)(objectCategory=person))(sAMAccountName=" + EscapeLDAPValue(inUserID) + "))"
        aSearch.PageSize = 500
        aSearch.PropertiesToLoad.Add("samaccountname")
        aSearchResults = aSearch.FindAll
        ' An empty password is refused before binding, because a simple bind with an empty
        ' password can succeed without any password being checked.
        If Not aSearchResults Is Nothing AndAlso aSearchResults.Count > 0 AndAlso Not String.IsNullOrEmpty(inPassword) Then
            ' verify the password by binding with the user's own credentials
            Using aUserEntry As New DirectoryEntry(LDAPPath(inRow("domainname")), inUserID, inPassword)
                Try
                    ' RefreshCache forces the bind with the user's own credentials. Any exception,
                    ' a wrong password included, yields False.
                    aUserEntry.RefreshCache()
                    aResult = True
                Catch ex As Exception
                    aResult = False
                End Try
            End Using
        End If

        Return aResult
    End Function

    Private Function EscapeLDAPValue(ByVal inValue As String) As String
        If inValue Is Nothing Then
            Return ""
        End If
        ' Backslash is replaced first so the backslashes added by the later replacements are not
        ' escaped again; for example, a*b becomes a\2ab.
        Return inValue.Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29").Replace(Chr(0), "\00")
    End Function

    Public Function IsUserName(ByVal inResult As SearchResult) As Boolean
        Dim aResult As Boolean = True
        Dim aName As String

        aName = inResult.Properties("name")(0)
        ' Skips mailbox, web-service and built-in accounts. The comparisons are case-sensitive.
        If aName.StartsWith("SystemMailbox{") Then
            aResult = False
        ElseIf aName.StartsWith("IUSR_") Then
            aResult = False
        ElseIf aName.StartsWith("IWAM_") Then
            aResult = False
        ElseIf aName.Equals("Guest") Then
            aResult = False
        ElseIf aName.Equals("krbtgt") Then
            aResult = False
        End If

        Return aResult
    End Function

    Public Function GetLDAPProp(ByVal inResult As SearchResult, ByVal inName As String) As String
        Dim aResult As String = ""

        If inResult.Properties.Contains(inName) Then
            ' Returns only the first value of a multi-valued property, and an empty string when
            ' the property is absent.
            aResult = inResult.Properties(inName)(0)
        End If
        Return aResult

    End Function

    Public Function GetGUID(ByVal inResult As SearchResult) As String
        Dim aResult As String = ""
        Dim aBytes As Byte()
        Dim aGUID As Guid

        If inResult.Properties.Contains("objectGuid") Then
            aBytes = inResult.Properties("objectGuid")(0)
            ' The raw 16 bytes become a Guid, printed in its standard hyphenated form. Without
            ' objectGuid the result is empty.
            aGUID = New Guid(aBytes)
            aResult = aGUID.ToString
        End If

        Return aResult

    End Function

    Public Function GetFLName(ByVal inResult As SearchResult) As String
        Dim aResult As String = ""
        Dim aFirstname As String
        Dim aLastName As String

        aFirstname = ""
        aLastName = ""

        aFirstname = GetLDAPProp(inResult, "givenname")
        aLastName = GetLDAPProp(inResult, "sn")
        ' The outer Trim removes the joining space when either part is missing, so a given name of
        ' Ann alone yields Ann.
        aResult = Trim(Trim(aFirstname) + " " + Trim(aLastName))
        Return aResult

    End Function

    Public Function GetBlankUserDT() As DataTable
        Dim aResult As New DataTable

        ' Columns are added without a type, so all of them are strings, id included.
        aResult.Columns.Add("id")
        aResult.Columns.Add("objectGuid")
        aResult.Columns.Add("userid")
        aResult.Columns.Add("username")
        aResult.Columns.Add("flname")
        aResult.Columns.Add("email")
        Return aResult
    End Function


End Class
