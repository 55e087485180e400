Imports ObleTo
Imports QuaroRel.UtilCommon

''' <summary>
''' Data access for the configuration database, built on the GenericDB base class. The fields aSQL,
''' aDT and aRow are scratch state shared by every method, and each call overwrites them. A caller
''' must read a result before calling another method on the same instance, and concurrent use of one
''' instance would let calls clobber each other's query text and rows.
''' </summary>
Public Class ConfigDB
    Inherits QuaroRel.GenericDB
    Dim aSQL As String
    Dim aDT As DataTable
    Dim aRow As DataRow


    ''' <summary>
    ''' Passes the "System.Data.OleDb" provider name along with the connection string, so every
    ''' later GetDT, ExecSQL and UpdateDT call on this instance goes through OLE DB.
    ''' </summary>
    Public Sub New()
        ' Use the OleDB driver
        SetConnStr(UtilElleVia.ConfigDBConnStr, "System.Data.OleDb")
    End Sub

#Region "Contact"
    Dim aContactTableName As String = "fl_contact"
    Dim aContactLinkTableName As String = "fl_contactlink"
    ''' <summary>
    ''' An empty inGroupOID lists all contacts that pass the owner filter; otherwise the contact
    ''' table is joined to the link table and only members of that group are kept. inFieldNotBlank
    ''' names a column that must be non-empty, and inShowOpt can keep only individuals or only
    ''' groups. Any other inShowOpt value adds no isgroup condition. A non-numeric group OID throws
    ''' from Long.Parse before any SQL runs.
    ''' </summary>
    Public Function GetContactsByGroup(ByVal inGroupOID As String, ByVal inFieldNotBlank As String, ByVal inShowOpt As Integer, ByVal inGlobal As Boolean, ByVal inUserType As String, ByVal inUserOID As Integer) As DataTable
        ' GetContactFilterSQL writes aSQL as a side effect, so its result is captured in aWhere
        ' before aSQL is rebuilt on the next lines.
        Dim aWhere As String = GetContactFilterSQL(inGlobal, inUserType, inUserOID, aContactTableName)
        If inGroupOID.Equals("") Then
            aSQL = "SELECT * FROM " & aContactTableName & " WHERE " & aWhere
            If inFieldNotBlank <> "" Then
                aSQL &= " AND " & ContactColumn(inFieldNotBlank) & " <> ''"
            End If
        Else
            ' The filter is built with the table prefix because both joined tables are in the FROM
            ' list, and Long.Parse keeps the group OID numeric inside the SQL text.
            aSQL = "SELECT " & aContactTableName & ".* FROM " & aContactTableName & ", " & aContactLinkTableName & " WHERE " & aContactTableName & ".oid = " & aContactLinkTableName & ".contactoid  AND " & aContactLinkTableName & ".contactgroupoid = " & Long.Parse(inGroupOID).ToString & " AND " & aWhere
            If inFieldNotBlank <> "" Then
                aSQL &= " AND " & ContactColumn(inFieldNotBlank) & " <> ''"
            End If
        End If
        Select Case inShowOpt
            Case ContactRecipientOpt.IndividualsOnly
                aSQL &= " AND NOT " & aContactTableName & ".isgroup"
            Case ContactRecipientOpt.GroupsOnly
                aSQL &= " AND " & aContactTableName & ".isgroup"
        End Select
        aSQL &= " ORDER BY fullname"
        Return GetDT(aSQL)
    End Function
    ''' <summary>
    ''' Unlike the six-argument overload, this one applies no owner filter. Without a group it
    ''' excludes group rows; with a group it returns every linked contact, groups included.
    ''' </summary>
    Public Function GetContactsByGroup(ByVal inGroupOID As String, ByVal inFieldNotBlank As String) As DataTable
        If inGroupOID.Equals("") Then
            aSQL = "SELECT * FROM " & aContactTableName & " WHERE NOT isgroup "
            If inFieldNotBlank <> "" Then
                aSQL &= " AND " & ContactColumn(inFieldNotBlank) & " <> ''"
            End If
        Else
            aSQL = "SELECT " & aContactTableName & ".* FROM " & aContactTableName & ", " & aContactLinkTableName & " WHERE " & aContactTableName & ".oid = " & aContactLinkTableName & ".contactoid  AND " & aContactLinkTableName & ".contactgroupoid = " & Long.Parse(inGroupOID).ToString
            If inFieldNotBlank <> "" Then
                aSQL &= " AND " & ContactColumn(inFieldNotBlank) & " <> ''"
            End If
        End If
        aSQL &= " ORDER BY fullname"
        Return GetDT(aSQL)
    End Function
    ''' <summary>
    ''' Each OID in the comma list becomes one link row, and inIsGroup decides which side inOID sits
    ''' on. For example, inOID 7 with "3,5" and inIsGroup True adds (contactgroupoid 7, contactoid
    ''' 3) and (7, 5); with False it adds (contactoid 7, contactgroupoid 3) and (7, 5). An inOID of
    ''' -1 is replaced by the table's highest OID, so links can be attached to the contact just
    ''' inserted.
    ''' </summary>
    Public Sub AddContactLinks(ByVal inOID As Long, ByVal inListStr As String, ByVal inIsGroup As Boolean)
        Dim aID As String
        If inOID = -1 Then
            inOID = GetMaxOID(aContactTableName)
        End If
        aDT = GetEmptyDT(aContactLinkTableName, "oid")
        Dim alst As List(Of String) = ConvListFromStr(inListStr, ",")
        ' An empty list skips UpdateDT entirely, so no database write happens.
        If alst.Count > 0 Then
            For Each aID In alst
                aRow = aDT.NewRow
                aRow.BeginEdit()
                If inIsGroup Then
                    aRow.Item("contactgroupoid") = inOID
                    ' A non-numeric entry throws FormatException partway through the loop, before
                    ' UpdateDT is reached, so none of the rows are saved.
                    aRow.Item("contactoid") = Long.Parse(aID)
                Else
                    aRow.Item("contactoid") = inOID
                    aRow.Item("contactgroupoid") = Long.Parse(aID)
                End If
                aDT.Rows.Add(aRow)
            Next
            UpdateDT(aDT)
        End If
    End Sub
    ''' <summary>
    ''' Negative OIDs such as -1 are ignored. Otherwise every link row whose contactoid (or
    ''' contactgroupoid when inIsGroup) equals inOID is deleted.
    ''' </summary>
    Public Sub ClearContactLinks(ByVal inOID As Long, ByVal inIsGroup As Boolean)
        If inOID > -1 Then
            Dim aField As String = "contactoid"
            If inIsGroup Then
                aField = "contactgroupoid"
            End If
            DeleteList(aContactLinkTableName, aField, inOID.ToString, "")
        End If
    End Sub
    Public Sub ClearContactGroupMembers(ByVal inGroupOID As String)
        Dim aGroupOID As String = Long.Parse(inGroupOID).ToString
        ' Members are deleted before their link rows, because this subquery reads the link table
        ' to find them; reversing the two steps would leave the members in place.
        aSQL = "DELETE FROM " & aContactTableName & " WHERE oid IN (SELECT contactoid FROM " & aContactLinkTableName & " WHERE contactgroupoid = " & aGroupOID & ")"
        ExecSQL(aSQL)
        DeleteList(aContactLinkTableName, "contactgroupoid", aGroupOID, "")
    End Sub
    ''' <summary>
    ''' Accepts a column name with or without a case-insensitive "fl_contact." prefix and checks the
    ''' bare name against the live table schema. For example, "fl_contact.faxno" is checked as
    ''' "faxno" but returned as "fl_contact.faxno". A name that is not a column throws
    ''' ArgumentException, so only existing column names reach the SQL text.
    ''' </summary>
    Private Function ContactColumn(ByVal inField As String) As String
        Dim aName As String = inField.Trim()
        If aName.StartsWith(aContactTableName & ".", StringComparison.OrdinalIgnoreCase) Then
            aName = aName.Substring(aContactTableName.Length + 1)
        End If
        If Not GetEmptyDT(aContactTableName, "oid").Columns.Contains(aName) Then
            Throw New ArgumentException("Unknown contact field: " & inField)
        End If
        Return inField.Trim()
    End Function
    ''' <summary>
    ''' Rebuilds a comma list from parsed Long values, so "4,9" comes back as "4,9". Any non-numeric
    ''' entry throws instead of reaching the SQL text.
    ''' </summary>
    Private Function ToOIDList(ByVal inListStr As String) As String
        Dim aParts As New List(Of String)
        For Each aID As String In ConvListFromStr(inListStr, ",")
            aParts.Add(Long.Parse(aID).ToString)
        Next
        Return String.Join(",", aParts.ToArray())
    End Function
    Public Sub ClearContactTempNote(ByVal inTempNote As String)
        ' Single quotes in the note are doubled so the value stays inside the SQL string literal.
        aSQL = "UPDATE " & aContactTableName & " SET tempnote = '' WHERE tempnote = '" & Replace(inTempNote, "'", "''") & "'"
        ExecSQL(aSQL)
    End Sub
    ''' <summary>
    ''' For global contacts the condition is just the boolean column. Otherwise it requires
    ''' non-global rows owned by the given user type and OID. For example, (False, "Local", 12,
    ''' "fl_contact") yields "NOT fl_contact.contactglobal And fl_contact.contactusertype = "
    ''' followed by the quoted "Local", then " And fl_contact.contactuseroid = 12". An empty table
    ''' name leaves the columns unprefixed.
    ''' </summary>
    Public Function GetContactFilterSQL(ByVal inGlobal As Boolean, ByVal inUserType As String, ByVal inUserOID As Integer, ByVal inTableName As String) As String
        Dim aPrefix As String = ""
        If inTableName <> "" Then
            aPrefix = inTableName & "."
        End If
        If inGlobal Then
            aSQL = aPrefix & "contactglobal"
        Else
            aSQL = "NOT " & aPrefix & "contactglobal And " & aPrefix & "contactusertype = " & Quoted(inUserType.ToString) & " And " & aPrefix & "contactuseroid = " & inUserOID.ToString
        End If
        Return aSQL
    End Function
    Public Function GetContactGroup(ByVal inGlobal As Boolean, ByVal inUserType As String, ByVal inUserOID As Integer) As DataTable
        aSQL = "SELECT * FROM " & aContactTableName & " WHERE " & GetContactFilterSQL(inGlobal, inUserType, inUserOID, "") & " AND isGroup  ORDER BY fullname"
        Return GetDT(aSQL)
    End Function
    Public Function GetContactCompany(ByVal inFaxNo As String) As String
        ' Takes the company of the first contact whose fax number matches, or returns "" when none
        ' matches.
        aDT = GetDT("SELECT company FROM " & aContactTableName & " WHERE faxno = " & Quoted(inFaxNo))
        If aDT.Rows.Count > 0 Then
            Return CStr(aDT.Rows(0).Item(0))
        End If
        Return ""
    End Function
#End Region

    Dim aLocalUserTableName As String = "fl_user"
    Dim aLDAPUserTableName As String = "fl_ldapuser"
    Dim aScanFolderTableName As String = "fl_scanfolder"
    Dim aLicenseTableName As String = "fl_license"

    Public Function GetNameFromEmail(ByVal inEmail As String) As String
        aDT = GetDT("SELECT username FROM " & aLocalUserTableName & " WHERE email = " & Quoted(inEmail))
        If aDT.Rows.Count > 0 Then
            Return CStr(aDT.Rows(0).Item(0))
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Fetches the users that LDAPMgr reads for the given domain row, then removes those whose
    ''' userid already appears in fl_ldapuser, so only users not yet imported are returned. The
    ''' return type is undeclared, so callers receive an Object holding the DataTable.
    ''' </summary>
    Public Function GetLDAPUsersFromDomain(ByVal inRow As DataRow)
        Dim aLDAPMgr As New QuaroRel.LDAPMgr
        Dim aList As String = ""
        Dim aUsersDT As DataTable = aLDAPMgr.GetUsers(inRow)
        If aUsersDT.Rows.Count > 0 Then
            'remove the ones already in the LDAPUsers table
            aDT = GetDTAll(aLDAPUserTableName)
            For Each aRow In aDT.Rows
                ' Builds a list like 'a','b', from quoted userids; the trailing comma is trimmed
                ' before the list is used in the DataTable.Select IN filter.
                aList &= Quoted(CStr(aRow.Item("userid"))) & ","
            Next
            If aList.Length > 0 Then
                aList = Left(aList, aList.Length - 1)
                Dim aRows() As DataRow = aUsersDT.Select("userid IN (" & aList & ")")
                ' The Select result is an array detached from the Rows collection, so removing
                ' rows while iterating it does not disturb the enumeration.
                For Each inRow In aRows
                    aUsersDT.Rows.Remove(inRow)
                Next
            End If
        End If
        Return aUsersDT
    End Function
    Public Function GetLoginLocalUser(ByVal inUserID As String, ByVal inPassword As String) As DataRow
        ' aRow is reset first so that a stale row from an earlier call is never returned when
        ' nothing matches. The same pattern is used in the next two lookups.
        aRow = Nothing
        aSQL = "SELECT * FROM " & aLocalUserTableName & " WHERE Usertype = " & Quoted("Local") & " AND userid = " & Quoted(inUserID) & " AND userpassword =  " & Quoted(inPassword)
        aDT = GetDT(aSQL)
        If aDT.Rows.Count > 0 Then
            aRow = aDT.Rows(0)
        End If
        Return aRow
    End Function
    Public Function GetLocalUserFromEmail(ByVal inEmail As String) As DataRow
        aRow = Nothing
        ' Surrounding spaces are trimmed from the email before the comparison.
        aSQL = "SELECT * FROM " & aLocalUserTableName & " WHERE Usertype = " & Quoted("Local") & " AND email = " & Quoted(Trim(inEmail))
        aDT = GetDT(aSQL)
        If aDT.Rows.Count > 0 Then
            aRow = aDT.Rows(0)
        End If
        Return aRow
    End Function
    Public Function GetLoginLDAPUser(ByVal inUserID As String) As DataRow
        aRow = Nothing
        aSQL = "SELECT * FROM " & aLDAPUserTableName & " WHERE Usertype = " & Quoted("AD") & " AND userid = " & Quoted(inUserID)
        aDT = GetDT(aSQL)
        If aDT.Rows.Count > 0 Then
            aRow = aDT.Rows(0)
        End If
        Return aRow
    End Function
    Public Function GetLDAPImpersonateRow(ByVal inLDAPRow As DataRow) As DataRow
        ' If fl_impersonate holds any row, its first row replaces the LDAP user's row; otherwise
        ' the caller's row is returned unchanged.
        aRow = GetFirstRow("fl_impersonate")
        If Not aRow Is Nothing Then
            Return aRow
        Else
            Return inLDAPRow
        End If
    End Function
    Public Function GetAllLocalLDAPUserCount() As Long
        Return GetCount("fl_user") + GetCount("fl_ldapuser")
    End Function
    Public Function GetLicenseInfo() As Hashtable
        aRow = GetFirstRow(aLicenseTableName)
        If Not aRow Is Nothing Then
            ' The license key and the combined local plus LDAP user count are passed to
            ' UtilLicense; when no license row exists, only an empty key is passed.
            Return UtilLicense.GetLicenseDetails(FixNull(aRow.Item("licensekey")), CInt(GetAllLocalLDAPUserCount), 0, "5")
        Else
            Return UtilLicense.GetLicenseDetails("")
        End If
    End Function
#Region "Routing"
    ''' <summary>
    ''' Joins fl_user to the given routing table through its useroid column. The line and remote ID
    ''' tables also return their routing key; any other table returns only the user columns.
    ''' </summary>
    Public Function GetRoutingDT(ByVal inTable As String) As DataTable
        Select Case inTable
            Case "fl_routingline"
                aSQL = "SELECT line, username, email, fl_user.oid  FROM fl_user," & inTable & " WHERE fl_user.oid = " & inTable & ".useroid  ORDER BY username"
            Case "fl_routingremoteid"
                aSQL = "SELECT remoteid, username, email, fl_user.oid  FROM fl_user," & inTable & " WHERE fl_user.oid = " & inTable & ".useroid  ORDER BY username"
            Case Else
                aSQL = "SELECT username, email, fl_user.oid  FROM fl_user," & inTable & " WHERE fl_user.oid = " & inTable & ".useroid  ORDER BY username"
        End Select
        aDT = GetDT(aSQL)
        Return aDT
    End Function

    ''' <summary>
    ''' One output row is built per distinct line. Then every user routed to that line is listed as
    ''' "name (email)", with entries separated by " , ".
    ''' </summary>
    Public Function GetLineRouting() As DataTable
        Dim aDT1 As New DataTable
        aDT1.Columns.Add("line")
        aDT1.Columns.Add("linedesc")
        aDT1.Columns.Add("users")
        aSQL = "SELECT DISTINCT line FROM fl_routingline"
        aDT = GetDT(aSQL)
        Dim aNewRow As DataRow
        For Each aRow In aDT.Rows
            aNewRow = aDT1.NewRow
            aNewRow.Item("line") = aRow.Item("line")
            aNewRow.Item("linedesc") = "Line " & aRow.Item("line")
            aDT1.Rows.Add(aNewRow)
        Next
        If aDT1.Rows.Count > 0 Then
            aDT = GetRoutingDT("fl_routingline")
            Dim aRows() As DataRow
            Dim aList As String
            For Each aNewRow In aDT1.Rows
                aList = ""
                ' The line value is compared unquoted, as a number, whereas GetRemoteIDRouting
                ' quotes its text key.
                aRows = aDT.Select("line = " & aNewRow.Item("line"))
                For Each aRow In aRows
                    aList &= aRow.Item("username") & " (" & aRow.Item("email") & ") , "
                Next
                ' Each entry ends in ") , ", and removing the last two characters drops the final
                ' ", ". For example, two users give "A (ea) , B (eb) " with one trailing space
                ' left.
                If aList.Length > 0 Then aList = Left(aList, aList.Length - 2)
                aNewRow.Item("users") = aList
            Next
        End If
        Return aDT1
    End Function
    ''' <summary>
    ''' Same pattern as GetLineRouting, but keyed by remote ID, with no description column.
    ''' </summary>
    Public Function GetRemoteIDRouting() As DataTable
        Dim aDT1 As New DataTable
        aDT1.Columns.Add("remoteid")
        aDT1.Columns.Add("users")
        aSQL = "SELECT DISTINCT remoteid FROM fl_routingremoteid"
        aDT = GetDT(aSQL)
        Dim aNewRow As DataRow
        For Each aRow In aDT.Rows
            aNewRow = aDT1.NewRow
            aNewRow.Item("remoteid") = aRow.Item("remoteid")
            aDT1.Rows.Add(aNewRow)
        Next
        If aDT1.Rows.Count > 0 Then
            aDT = GetRoutingDT("fl_routingremoteid")
            Dim aRows() As DataRow
            Dim aList As String
            For Each aNewRow In aDT1.Rows
                aList = ""
                aRows = aDT.Select("remoteid = " & Quoted(CStr(aNewRow.Item("remoteid"))))
                For Each aRow In aRows
                    aList &= aRow.Item("username") & " (" & aRow.Item("email") & ") , "
                Next
                If aList.Length > 0 Then aList = Left(aList, aList.Length - 2)
                aNewRow.Item("users") = aList
            Next
        End If
        Return aDT1
    End Function
    ''' <summary>
    ''' Returns two fixed rows: pos 0 for fl_routingall users and pos 1 for fl_routingnot users. A
    ''' row whose table has no users keeps a null users value.
    ''' </summary>
    Public Function GetDefaultRouting() As DataTable
        Dim aDT1 As New DataTable
        aDT1.Columns.Add("pos")
        aDT1.Columns.Add("desc")
        aDT1.Columns.Add("users")
        Dim aNewRow As DataRow = aDT1.NewRow
        aNewRow.Item("pos") = "0"
        aNewRow.Item("desc") = "All faxes"
        aDT1.Rows.Add(aNewRow)
        aNewRow = aDT1.NewRow
        aNewRow.Item("pos") = "1"
        aNewRow.Item("desc") = "Faxes not routed"
        aDT1.Rows.Add(aNewRow)

        Dim aUserList As String = ""
        aDT = GetRoutingDT("fl_routingall")
        If aDT.Rows.Count > 0 Then
            For Each aRow In aDT.Rows
                aUserList &= aRow.Item("username") & " (" & aRow.Item("email") & ") , "
            Next
            aUserList = Left(aUserList, aUserList.Length - 2)
            aDT1.Rows(0).Item("users") = aUserList
        End If

        aUserList = ""
        aDT = GetRoutingDT("fl_routingnot")
        If aDT.Rows.Count > 0 Then
            For Each aRow In aDT.Rows
                aUserList &= aRow.Item("username") & " (" & aRow.Item("email") & ") , "
            Next
            aUserList = Left(aUserList, aUserList.Length - 2)
            aDT1.Rows(1).Item("users") = aUserList
        End If
        Return aDT1
    End Function
#End Region

#Region "SendLine"
    Public Function GetSendLineDT() As DataTable
        aSQL = "SELECT line, username, email, fl_user.oid  FROM fl_user,fl_sendline WHERE fl_user.oid = fl_sendline.useroid  ORDER BY line, username"
        Return GetDT(aSQL)
    End Function
    ''' <summary>
    ''' Lines are collected in first-seen order, which is ascending because GetSendLineDT sorts by
    ''' line. Each collected line comes from at least one row, so its user list is never empty and
    ''' trimming two characters is always possible.
    ''' </summary>
    Public Function GetSendLine() As DataTable
        Dim aDT1 As New DataTable
        aDT1.Columns.Add("line")
        aDT1.Columns.Add("linedesc")
        aDT1.Columns.Add("users")
        aDT = GetSendLineDT()
        Dim aList As New List(Of Integer)
        For Each aRow In aDT.Rows
            If Not aList.Contains(CInt(aRow.Item("line"))) Then
                aList.Add(CInt(aRow.Item("line")))
            End If
        Next
        For Each aLine As Integer In aList
            Dim aNewRow As DataRow = aDT1.NewRow
            aNewRow.Item("line") = aLine.ToString
            aNewRow.Item("linedesc") = "Line " & aLine.ToString

            Dim aUserList As String = ""
            Dim aRows() As DataRow = aDT.Select("line = " & aNewRow.Item("line"))
            For Each aRow In aRows
                aUserList &= aRow.Item("username") & " (" & aRow.Item("email") & ") , "
            Next
            aUserList = Left(aUserList, aUserList.Length - 2)
            aNewRow.Item("users") = aUserList
            aDT1.Rows.Add(aNewRow)
        Next
        Return aDT1
    End Function
#End Region

#Region "Monitor"
    ''' <summary>
    ''' Every column is untyped (string), and port is the primary key, so two modems with the same
    ''' port would make Rows.Add throw a ConstraintException.
    ''' </summary>
    Public Function GetBlankMonitor() As DataTable
        Dim aDT1 As New DataTable
        Dim aKey(0) As DataColumn
        aDT1.Columns.Add("port")
        aDT1.Columns.Add("pos")
        aDT1.Columns.Add("line")
        aDT1.Columns.Add("status")
        aDT1.Columns.Add("percent")
        aDT1.Columns.Add("pagesent")
        aDT1.Columns.Add("speed")
        aDT1.Columns.Add("faxno")
        aDT1.Columns.Add("remoteid")
        aKey(0) = aDT1.Columns(0)
        aDT1.PrimaryKey = aKey
        Return aDT1
    End Function
    ''' <summary>
    ''' Makes one row per modem in line order, with pos counting up from 0 and the live transfer
    ''' fields blank. The status text comes from the send and receive flags, checking both together
    ''' first, then send alone, then receive alone.
    ''' </summary>
    Public Function GetMonitor() As DataTable
        Dim aPos As Integer = 0
        Dim aNewRow As DataRow
        Dim aDT1 As DataTable = GetBlankMonitor()
        aDT = GetDTSort("fl_modem", "line")
        For Each aRow In aDT.Rows
            aNewRow = aDT1.NewRow
            aNewRow.Item("pos") = aPos
            aNewRow.Item("line") = aRow.Item("line")
            aNewRow.Item("port") = aRow.Item("port")
            aNewRow.Item("percent") = ""
            aNewRow.Item("pagesent") = ""
            aNewRow.Item("speed") = ""
            aNewRow.Item("faxno") = ""
            aNewRow.Item("remoteid") = ""
            If CBool(aRow.Item("send") And aRow.Item("receive")) Then
                aNewRow.Item("status") = "Send/Receive mode"
            ElseIf CBool(aRow.Item("send")) Then
                aNewRow.Item("status") = "Send mode"
            ElseIf CBool(aRow.Item("receive")) Then
                aNewRow.Item("status") = "Receive mode"
            Else
                aNewRow.Item("status") = "Disabled"
            End If
            aDT1.Rows.Add(aNewRow)
            aPos += 1
        Next
        Return aDT1
    End Function
#End Region
    ''' <summary>
    ''' Returns False when fl_svctoweb has no row.
    ''' </summary>
    Public Function FaxStatusHanderAdded() As Boolean
        Dim aAdded = False
        aRow = GetFirstRow("fl_svctoweb")
        If Not aRow Is Nothing Then
            aAdded = CBool(aRow.Item("faxstatushandler"))
        End If
        Return aAdded
    End Function
    ''' <summary>
    ''' The first row is located only to get its OID and is then reloaded through GetDTByOID, which
    ''' supplies a table UpdateDT can save. When the table is empty, the lookup uses OID -1, and the
    ''' flag is written only if that lookup returns a row.
    ''' </summary>
    Public Sub UpdateFaxStatusHander(ByVal inAdded As Boolean)
        Dim aOID As Integer
        aRow = GetFirstRow("fl_svctoweb")
        If aRow Is Nothing Then
            aOID = -1
        Else
            aOID = CInt(aRow.Item("oid"))
        End If
        aDT = GetDTByOID("fl_svctoweb", CStr(aOID))
        If aDT.Rows.Count > 0 Then
            aRow = aDT.Rows(0)
            aRow.BeginEdit()
            aRow.Item("faxstatushandler") = inAdded
            aRow.EndEdit()
            UpdateDT(aDT)
        End If
    End Sub
    ''' <summary>
    ''' Follows the same reload-by-OID pattern as UpdateFaxStatusHander. The build value is written
    ''' only when it differs from the stored one, and the version is also set only on the -1 OID
    ''' path. The returned message is "" when nothing changed.
    ''' </summary>
    Public Function UpdateProductBuild() As String
        Dim aMsg As String = ""
        Dim aOID As Integer
        aRow = GetFirstRow("fl_version")
        If aRow Is Nothing Then
            aOID = -1
        Else
            aOID = CInt(aRow.Item("oid"))
        End If
        aDT = GetDTByOID("fl_version", CStr(aOID))
        If aDT.Rows.Count > 0 Then
            aRow = aDT.Rows(0)
            If FixNull(aRow.Item("build")) <> "20110325" Then
                aRow.BeginEdit()
                aRow.Item("build") = "20110325"
                If aOID = -1 Then
                    aRow.Item("version") = "2.0.0.0"
                End If
                aRow.EndEdit()
                UpdateDT(aDT)
                aMsg = "fl_version - product build updated - 20110325"
            End If
        End If
        Return aMsg
    End Function
#Region "Mail"
    Public Function GetMailTemplate(ByVal inType As String) As DataTable
        ' The template type is parsed as a Long, and an empty linedesc column is appended for
        ' callers to fill in.
        aSQL = "SELECT * FROM fl_mailtemplate WHERE TYPE = " & Long.Parse(inType).ToString & " ORDER BY line"
        aDT = GetDT(aSQL)
        aDT.Columns.Add("linedesc", GetType(String))
        Return aDT
    End Function
    Public Function MailTemplateExist(ByVal inType As String, ByVal inLine As String, ByVal inOID As String) As Boolean
        Dim aExist As Boolean = False
        aSQL = "SELECT oid FROM fl_mailtemplate WHERE TYPE = " & Long.Parse(inType).ToString & " AND line = " & Long.Parse(inLine).ToString & " AND OID NOT IN (" & ToOIDList(inOID) & ")"
        aDT = GetDT(aSQL)
        If aDT.Rows.Count > 0 Then
            aExist = True
        End If
        Return aExist
    End Function
    ''' <summary>
    ''' Type "0", "1" or "2" picks the receive, send-success or send-failure file in the template
    ''' folder. The file's first line becomes the subject and the rest becomes the content of every
    ''' listed template. File read errors arrive through the aError argument and are thrown as
    ''' exceptions, and an empty list does nothing.
    ''' </summary>
    Public Sub SetDefaultMailTemplate(ByVal inType As String, ByVal inListStr As String)
        If inListStr <> "" Then
            Dim aContent As String = ""
            Dim aFilePath As String = UtilElleVia.GetTemplatePath
            Select Case inType
                Case "0"
                    aFilePath &= "receive.txt"
                Case "1"
                    aFilePath &= "sendsuccess.txt"
                Case "2"
                    aFilePath &= "sendfailure.txt"
            End Select
            Dim aError As String = ""
            Dim aSubj As String = QuaroRel.UtilProc.GetFileContentsFirstLine(aFilePath, aError)
            If aError = "" Then
                aContent = QuaroRel.UtilProc.GetFileContentsAfterFirstLine(aFilePath, aError)
                If aError = "" Then
                    aSQL = "UPDATE fl_mailtemplate SET subject = " & Quoted(aSubj) & " ,  content = " & Quoted(aContent) & " WHERE oid IN (" & ToOIDList(inListStr) & ") "
                    ExecSQL(aSQL)
                Else
                    Throw New Exception(aError)
                End If
            Else
                Throw New Exception(aError)
            End If
        End If
    End Sub
#End Region

#Region "Coverpage"
    Public Function GetCoverpageDT() As DataTable
        aSQL = "SELECT filename, isdefault, username, email, fl_user.oid  FROM fl_user,fl_coverpage WHERE fl_user.oid = fl_coverpage.useroid  ORDER BY filename, username"
        Return GetDT(aSQL)
    End Function
    ''' <summary>
    ''' Merges file names assigned to users with those from rows whose useroid is -1, drops blanks
    ''' and duplicates, and sorts the result. An assigned file lists its users and takes isdefault
    ''' from its first matching row. A file that only appears unassigned gets an empty user list and
    ''' the isdefault value of its unassigned row.
    ''' </summary>
    Public Function GetCoverpage() As DataTable
        Dim aDT1 As New DataTable
        aDT1.Columns.Add("filename")
        aDT1.Columns.Add("isdefault")
        aDT1.Columns.Add("users")
        aDT = GetCoverpageDT()
        ' Uses the GetDT overload that takes a table name, a filter and a sort, rather than SQL
        ' text.
        Dim aDT2 As DataTable = GetDT("fl_coverpage", "useroid = -1", "filename")
        Dim aList As New List(Of String)
        Dim aFileName As String
        'get filenames
        For Each aRow In aDT.Rows
            aFileName = FixNull(aRow.Item("filename"))
            If aFileName <> "" Then
                If Not aList.Contains(aFileName) Then
                    aList.Add(aFileName)
                End If
            End If
        Next
        For Each aRow In aDT2.Rows
            aFileName = FixNull(aRow.Item("filename"))
            If aFileName <> "" Then
                If Not aList.Contains(aFileName) Then
                    aList.Add(aFileName)
                End If
            End If
        Next
        aList.Sort()
        For Each aFileName In aList
            Dim aNewRow As DataRow = aDT1.NewRow
            aNewRow.Item("filename") = aFileName
            Dim aUserList As String = ""
            Dim aIsDefault As Boolean = False
            Dim aRows() As DataRow = aDT.Select("filename = " & Quoted(aFileName))
            If aRows.Length > 0 Then
                For Each aRow In aRows
                    aUserList &= aRow.Item("username") & " (" & aRow.Item("email") & ") , "
                Next
                aUserList = Left(aUserList, aUserList.Length - 2)
                aIsDefault = CBool(aRows(0).Item("isdefault"))
            Else
                aRows = aDT2.Select("filename = " & Quoted(aFileName))
                If aRows.Length > 0 Then
                    aUserList = ""
                    aIsDefault = CBool(aRows(0).Item("isdefault"))
                End If
            End If
            aNewRow.Item("users") = aUserList
            aNewRow.Item("isdefault") = aIsDefault
            aDT1.Rows.Add(aNewRow)
        Next
        Return aDT1
    End Function
#End Region

End Class
