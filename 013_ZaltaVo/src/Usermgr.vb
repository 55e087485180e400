Option Strict Off
Imports System.ServiceProcess
Imports System.Diagnostics
Imports ZaltaVo.util.UtilCommon
Imports ZaltaVo.util.UtilConstants
''' <summary>
''' Reads and writes user rows in fl_user and group rows in fl_usergroup through data access methods
''' inherited from AccessDB, using the connection string set in the constructor. Lookups load a
''' DataTable into the shared aDT field and point the shared aRow field at its first row, and
''' PopulateUser then copies that row into a User. Updates load the row the same way, change it with
''' PopulateRow or a single assignment, and pass aDT back to UpdateDT. Because every method reuses
''' aDT and aRow, PopulateUser and PopulateRow act only on whatever row the caller last assigned to
''' aRow. CheckTableIntegrity adds any of the fl_user columns these methods use that are missing.
''' </summary>
Public Class UserMgr
    Inherits AccessDB

    Private aSQL As String
    Private aDT As DataTable
    Private aRow As DataRow
    ''' <summary>
    ''' Only CheckTableIntegrity reads this; every other query names fl_user directly.
    ''' </summary>
    Private aTableName As String = "fl_user"

    Public Sub New()
        MyBase.New()
        ' Any exception from SetConnStr is caught and discarded, so construction always completes.
        Try
            Me.SetConnStr(UtilConstants.ConfigDBConnStr)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Builds one Search per filter field: exact match for usertype and userrole, LIKE for
    ''' username, userid and email. GenSQL receives the list with the "WHERE" keyword and returns
    ''' the clause that GetUsers places between the SELECT and the ORDER BY.
    ''' </summary>
    Private Function GetUsersSQL(ByVal inSearchUser As SearchUser)
        Dim list As New Collection
        Dim aSearch As Search
        Dim aSQL As String = ""

        aSearch = New Search("usertype", "=", inSearchUser.UserType, "String")
        list.Add(aSearch)
        aSearch = New Search("userrole", "=", inSearchUser.UserRole, "String")
        list.Add(aSearch)
        aSearch = New Search("username", "LIKE", inSearchUser.UserName, "String")
        list.Add(aSearch)
        aSearch = New Search("userid", "LIKE", inSearchUser.UserID, "String")
        list.Add(aSearch)
        aSearch = New Search("email", "LIKE", inSearchUser.Email, "String")
        list.Add(aSearch)

        aSQL = UtilCommon.GenSQL(list, "WHERE")
        Return aSQL
    End Function

    Public Function GetUserByEmail(ByVal email As String) As User
        Dim sql As String = "SELECT * FROM fl_user WHERE email = '" & Replace(email, "'", "''") & "'"
        aDT = GetDT(sql)
        UtilCommon.aUser = New User
        If aDT.Rows.Count > 0 Then
            aRow = aDT.Rows(0)
            PopulateUser(UtilCommon.aUser)
        Else
            UtilCommon.aUser = Nothing
        End If
        Return UtilCommon.aUser
    End Function

    ''' <summary>
    ''' The query is assembled as "SELECT * FROM fl_user " + the clause from GetUsersSQL + " ORDER
    ''' BY username asc", so the clause must begin with its own keyword.
    ''' </summary>
    Public Function GetUsers(ByVal inSearchUser As SearchUser) As DataTable
        Dim aSQL1 As String
        Dim aSQL2 As String
        Dim aSQL3 As String
        aSQL1 = "SELECT * FROM fl_user "
        aSQL2 = ""
        aSQL3 = " ORDER BY username asc"
        aSQL2 = GetUsersSQL(inSearchUser)
        aSQL = aSQL1 & aSQL2 & aSQL3
        aDT = GetDT(aSQL)
        Return aDT
    End Function

    Public Function GetUsers() As DataTable
        Dim aSQL As String
        aSQL = "SELECT * FROM fl_user"
        aDT = GetDT(aSQL)
        Return aDT
    End Function

    ''' <summary>
    ''' Changes only the pwd column of the row whose oid matches. When no row matches, nothing is
    ''' written and no error is raised.
    ''' </summary>
    Public Sub UpdatePassword(ByVal aUserIn As User)
        aSQL = GetKeySQL("fl_user", "oid", aUserIn.OID, "Int")
        aDT = Me.GetDT(aSQL)
        If aDT.Rows.Count > 0 Then
            aRow = aDT.Rows(0)
            aRow.BeginEdit()
            aRow.Item("pwd") = aUserIn.Password
            aRow.EndEdit()
            Me.UpdateDT(aDT)
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing when no row has this oid, and rethrows any query error to the caller.
    ''' </summary>
    Public Function GetUser(ByVal inOID As String) As User
        Dim aUser As New User
        Try
            aSQL = GetKeySQL("fl_user", "oid", inOID, "Int")
            aDT = GetDT(aSQL)
            If aDT.Rows.Count > 0 Then
                aRow = aDT.Rows(0)
                PopulateUser(aUser)
            Else
                aUser = Nothing
            End If
        Catch ex As Exception
            Throw
        End Try
        Return aUser
    End Function

    ''' <summary>
    ''' Rewrites every mapped column of the existing row through PopulateRow, which also forces
    ''' usertype to "Local".
    ''' </summary>
    Public Sub UpdateLocalUser(ByVal inUser As User)
        aSQL = GetKeySQL("fl_user", "oid", inUser.OID, "Int")
        aDT = GetDT(aSQL)
        If aDT.Rows.Count > 0 Then
            aRow = aDT.Rows(0)
            aRow.BeginEdit()
            PopulateRow(inUser)
            aRow.EndEdit()
            UpdateDT(aDT)
        End If
    End Sub

    ''' <summary>
    ''' The new row takes its shape from the table returned by GetEmptyDT. The oid is not set here
    ''' and is left to the database.
    ''' </summary>
    Public Sub AddLocalUser(ByVal inUser As User)
        aDT = GetEmptyDT("fl_user", "oid")
        aRow = aDT.NewRow
        aRow.BeginEdit()
        PopulateRow(inUser)
        aDT.Rows.Add(aRow)
        UpdateDT(aDT)
    End Sub

    ''' <summary>
    ''' Reads from aRow, so the caller must point aRow at a fl_user row first. The text columns pass
    ''' through FixNull and the credit and transmission columns through FixNullInteger. oid,
    ''' in_notify and bound_credit are assigned directly.
    ''' </summary>
    Private Sub PopulateUser(ByVal aUser As User)
        aUser.OID = aRow.Item("oid")
        aUser.UserID = FixNull(aRow.Item("userid"))
        aUser.Password = FixNull(aRow.Item("pwd"))
        aUser.UserName = FixNull(aRow.Item("username"))
        aUser.Email = FixNull(aRow.Item("email"))
        aUser.UserType = FixNull(aRow.Item("usertype"))
        aUser.UserRole = FixNull(aRow.Item("userrole"))
        aUser.InNotify = aRow.Item("in_notify")
        aUser.TransmissionOid = FixNullInteger(aRow.Item("transmissionoid"))
        aUser.AvailCredit = FixNullInteger(aRow.Item("avail_credit"))
        aUser.UsedCredit = FixNullInteger(aRow.Item("used_credit"))
        aUser.BoundCredit = aRow.Item("bound_credit")
    End Sub

    Private Sub PopulateRow(ByVal inUser As User)
        aRow.Item("userid") = inUser.UserID
        aRow.Item("pwd") = inUser.Password
        aRow.Item("username") = inUser.UserName
        aRow.Item("email") = inUser.Email
        aRow.Item("userrole") = inUser.UserRole
        ' usertype is always stored as "Local", which is the value the login lookup in
        ' GetUser(userid, password) requires.
        aRow.Item("usertype") = "Local"
        aRow.Item("in_notify") = inUser.InNotify
        aRow.Item("transmissionoid") = inUser.TransmissionOid
        aRow.Item("avail_credit") = inUser.AvailCredit
        aRow.Item("used_credit") = inUser.UsedCredit
        aRow.Item("bound_credit") = inUser.BoundCredit
    End Sub

    ''' <summary>
    ''' Passes the user's own oid as the key argument, where NotDupUserIDNew passes "-1", so an edit
    ''' is compared against the user's existing record.
    ''' </summary>
    Public Function NotDupUserIDEdit(ByVal inUser As User) As Boolean
        Return NotDuplicated("fl_user", "userid", inUser.UserID, _
                                   "oid", inUser.OID)
    End Function

    Public Function NotDupUserIDNew(ByVal inUser As User) As Boolean
        Return NotDuplicated("fl_user", "userid", inUser.UserID, _
                                   "oid", "-1")
    End Function

    ''' <summary>
    ''' Adds the condition "NOT oid = " plus the given user's oid. With list "4,5,9" and a user
    ''' whose oid is 5, the extra condition is "NOT oid = 5".
    ''' </summary>
    Public Sub DeleteUser(ByVal inListStr As String, ByVal inUser As User)
        DeleteList("fl_user", "oid", inListStr, "NOT oid = " & inUser.OID)
    End Sub

    ''' <summary>
    ''' Stamps the LastLogin column with the current local time from Now. Nothing happens when the
    ''' oid matches no row.
    ''' </summary>
    Public Sub SetLastLogin(ByVal inUser As User)
        aSQL = GetKeySQL("fl_user", "oid", inUser.OID, "Int")
        aDT = GetDT(aSQL)
        If aDT.Rows.Count > 0 Then
            aRow = aDT.Rows(0)
            aRow.BeginEdit()
            aRow.Item("LastLogin") = Now
            aRow.EndEdit()
            UpdateDT(aDT)
        End If
    End Sub

    ''' <summary>
    ''' A user is found only when usertype is "Local" and both userid and pwd match. Any exception
    ''' returns Nothing after its message is written to Trace, so a failed query looks the same to
    ''' the caller as a wrong password.
    ''' </summary>
    Public Function GetUser(ByVal inUserID As String, ByVal inPassword As String) As User
        Dim aUser As New User
        Try
            aSQL = "SELECT * FROM fl_user WHERE Usertype = " & Quoted("Local") & _
                          " AND userid = " & Quoted(inUserID) & " AND pwd =  " & _
                          Quoted(inPassword)

            aDT = Me.GetDT(aSQL)
            If aDT.Rows.Count > 0 Then
                aRow = aDT.Rows(0)
                PopulateUser(aUser)
            Else
                aUser = Nothing
            End If
        Catch ex As Exception
            aUser = Nothing
            Trace.Write(ex.Message)
        End Try
        Return aUser
    End Function

    ''' <summary>
    ''' The LEFT JOIN keeps users without a matching fl_transmission_option row; their
    ''' TransmissionGpName comes back null.
    ''' </summary>
    Public Function GetAllUsers() As DataTable
        Dim aSQL As String = "SELECT fl_user.*, fl_transmission_option.TransmissionGpName " & _
                             "FROM fl_user LEFT JOIN fl_transmission_option " & _
                             "ON fl_transmission_option.oid = fl_user.transmissionOid"

        aDT = GetDT(aSQL)
        Return aDT
    End Function

    ''' <summary>
    ''' Each comma-separated part goes through Val and then CStr, so "3,abc,7" becomes "3,0,7". An
    ''' empty string adds no WHERE clause and returns all rows, and exclude switches the clause from
    ''' IN to NOT IN.
    ''' </summary>
    Public Function GetUsersOidStr(ByVal oidstr As String, ByVal exclude As Boolean)
        Dim aSQL As String = "SELECT * FROM fl_user"
        If oidstr <> "" Then
            Dim ids As New List(Of String)
            For Each part As String In Split(oidstr, ",")
                ids.Add(CStr(Val(part)))
            Next
            oidstr = Join(ids.ToArray(), ",")
            If exclude = True Then
                aSQL += " WHERE oid NOT in (" & oidstr & ")"
            Else
                aSQL += " WHERE oid in (" & oidstr & ")"
            End If
        End If
        Return GetDT(aSQL)
    End Function


    Public Function GetGroups() As DataTable
        Dim aSQL As String = "SELECT * FROM fl_usergroup order by oid"
        aDT = GetDT(aSQL)
        Return aDT
    End Function

    ''' <summary>
    ''' Expects the Hashtable keys "Name" and "Active". The oid of the new group is not set here.
    ''' </summary>
    Public Sub AddGroup(ByVal aGroup As Hashtable)
        aDT = GetEmptyDT("fl_usergroup", "oid")
        aRow = aDT.NewRow
        aRow.BeginEdit()
        aRow.Item("Name") = aGroup.Item("Name")
        aRow.Item("Active") = aGroup.Item("Active")
        aDT.Rows.Add(aRow)
        UpdateDT(aDT)
    End Sub

    Public Sub UpdateGroup(ByVal aGroup As Hashtable)
        ' Val turns the "oid" entry into a number, so "12" selects oid 12 and a non-numeric value
        ' selects oid 0.
        aDT = GetDT("SELECT * FROM fl_usergroup WHERE oid = " & Val(CStr(aGroup.Item("oid"))))
        If aDT.Rows.Count > 0 Then
            aRow = aDT.Rows(0)
            aRow.BeginEdit()
            aRow.Item("Name") = aGroup.Item("Name")
            aRow.Item("Active") = aGroup.Item("Active")
            aRow.EndEdit()
            UpdateDT(aDT)
        End If
    End Sub

    ''' <summary>
    ''' Checks the Name column of fl_usergroup using the same "-1" key that NotDupUserIDNew passes.
    ''' </summary>
    Public Function NotDupGroupNew(ByVal aGroup As Hashtable) As Boolean
        Return NotDuplicated("fl_usergroup", "Name", CStr(aGroup.Item("Name")), "oid", "-1")
    End Function

    Public Sub DeleteGroup(ByVal oid As String)
        ' Val converts the argument the same way as in UpdateGroup, so a non-numeric value targets
        ' oid 0.
        ExecSQL("DELETE FROM fl_usergroup WHERE oid = " & Val(oid))
    End Sub
    ''' <summary>
    ''' Loads fl_user once and checks that DataTable's columns, so every check is made against the
    ''' schema as it was before any ALTER TABLE in this call. Each missing column is added by its
    ''' own statement, and columns that already exist are left unchanged.
    ''' </summary>
    Public Sub CheckTableIntegrity()
        Dim aSQL As String = ""
        aDT = GetDTAll(aTableName)
        Dim missing As Boolean = Not aDT.Columns.Contains("userid")
        If missing Then
            aSQL = "ALTER TABLE " & aTableName & " ADD COLUMN userid TEXT(255)"
            ExecSQL(aSQL)
        End If
        missing = Not aDT.Columns.Contains("pwd")
        If missing Then
            aSQL = "ALTER TABLE " & aTableName & " ADD COLUMN pwd TEXT(255)"
            ExecSQL(aSQL)
        End If
        missing = Not aDT.Columns.Contains("username")
        If missing Then
            aSQL = "ALTER TABLE " & aTableName & " ADD COLUMN username TEXT(255)"
            ExecSQL(aSQL)
        End If
        missing = Not aDT.Columns.Contains("email")
        If missing Then
            aSQL = "ALTER TABLE " & aTableName & " ADD COLUMN email TEXT(255)"
            ExecSQL(aSQL)
        End If
        missing = Not aDT.Columns.Contains("usertype")
        If missing Then
            aSQL = "ALTER TABLE " & aTableName & " ADD COLUMN usertype TEXT(50)"
            ExecSQL(aSQL)
        End If
        missing = Not aDT.Columns.Contains("userrole")
        If missing Then
            aSQL = "ALTER TABLE " & aTableName & " ADD COLUMN userrole TEXT(50)"
            ExecSQL(aSQL)
        End If
        missing = Not aDT.Columns.Contains("lastlogin")
        If missing Then
            aSQL = "ALTER TABLE " & aTableName & " ADD COLUMN lastlogin DATE"
            ExecSQL(aSQL)
        End If
        missing = Not aDT.Columns.Contains("in_notify")
        If missing Then
            aSQL = "ALTER TABLE " & aTableName & " ADD COLUMN in_notify YES/NO"
            ExecSQL(aSQL)
        End If
        missing = Not aDT.Columns.Contains("transmissionOid")
        If missing Then
            aSQL = "ALTER TABLE " & aTableName & " ADD COLUMN transmissionOid Number"
            ExecSQL(aSQL)
        End If
        ' filterOid and groupid are created here, but PopulateUser and PopulateRow do not map
        ' them.
        missing = Not aDT.Columns.Contains("filterOid")
        If missing Then
            aSQL = "ALTER TABLE " & aTableName & " ADD COLUMN filterOid Number"
            ExecSQL(aSQL)
        End If
        missing = Not aDT.Columns.Contains("groupid")
        If missing Then
            aSQL = "ALTER TABLE " & aTableName & " ADD COLUMN groupid Number"
            ExecSQL(aSQL)
        End If
        missing = Not aDT.Columns.Contains("avail_credit")
        If missing Then
            aSQL = "ALTER TABLE " & aTableName & " ADD COLUMN avail_credit Number"
            ExecSQL(aSQL)
        End If
        missing = Not aDT.Columns.Contains("used_credit")
        If missing Then
            aSQL = "ALTER TABLE " & aTableName & " ADD COLUMN used_credit Number"
            ExecSQL(aSQL)
        End If
        ' bound_credit is created as BIT. PopulateUser assigns it directly without FixNull, so
        ' existing rows hold whatever value the database gives the new column.
        missing = Not aDT.Columns.Contains("bound_credit")
        If missing Then
            aSQL = "ALTER TABLE " & aTableName & " ADD COLUMN bound_credit BIT"
            ExecSQL(aSQL)
        End If
    End Sub


End Class
