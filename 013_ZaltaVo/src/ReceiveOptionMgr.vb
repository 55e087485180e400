' Loads and saves the single receive-option record in fl_rcv_option together with each user's
' notification flag in fl_user. GetReceiveOption reads the first table row into a ReceiveOption,
' then splits the users into two collections by in_notify. UpdateReceiveOption writes that row
' back, or inserts one when the table is empty, and then saves every user in both collections
' through UserMgr. The populate helpers take no row argument and work on the shared aDT, aRow and
' aUser fields, so each caller must point aRow at the right row first.
Option Explicit On

Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Data.SqlClient

Public Class ReceiveOptionMgr
    Inherits AccessDB
    Private aSQL As String = ""

    Private aDT As DataTable
    Private aRow As DataRow
    Private aReceiveOption As ReceiveOption
    Private aUser As User
    Private aSearch As Search
    Private aUserMgr As UserMgr = New UserMgr()
    Private aTableName As String = "fl_rcv_option"

    Public Sub New()
        MyBase.New()
        Try
            Me.SetConnStr(UtilConstants.ConfigDBConnStr)
        Catch ex As Exception
            'Exception Handling
            Throw
        End Try
    End Sub

    Public Function GetReceiveOption() As ReceiveOption

        aDT = Me.GetDTAll(aTableName)
        aReceiveOption = New ReceiveOption

        ' With no row, the option keeps its defaults: auto reply and routing off, empty text, and
        ' an oid and routing target of 0.
        If aDT.Rows.Count > 0 Then
            aRow = aDT.Rows(0)
            PopulateOption()
        End If

        ' These calls come after PopulateOption because GetUserList reassigns aDT and aRow; called
        ' any earlier, they would change which row the option is read from.
        aReceiveOption.IncomingUserList = GetUserList(True)
        aReceiveOption.UserList = GetUserList(False)

        Return aReceiveOption
    End Function

    Private Sub PopulateOption()
        aReceiveOption.AutoReplySMS = aRow("autoreplysms")
        aReceiveOption.AutoReplyText = UtilCommon.FixNull(aRow("autoreplytext"))
        aReceiveOption.Oid = aRow("oid")
        aReceiveOption.RouteIncoming = aRow("routeincoming")
        aReceiveOption.RouteIncomingMSvrOid = UtilCommon.FixNullIntDefault(aRow("RouteIncomingMSvrOid"))
    End Sub

    Private Sub PopulateUser()
        aUser.OID = aRow("oid")
        aUser.UserID = UtilCommon.FixNull(aRow("userid"))
        aUser.Password = UtilCommon.FixNull(aRow("pwd"))
        aUser.UserName = UtilCommon.FixNull(aRow("username"))
        aUser.Email = UtilCommon.FixNull(aRow("email"))
        aUser.UserType = UtilCommon.FixNull(aRow("usertype"))
        aUser.UserRole = UtilCommon.FixNull(aRow("userrole"))
        aUser.InNotify = aRow("in_notify")
        aUser.TransmissionOid = UtilCommon.FixNullInteger(aRow("transmissionoid"))
    End Sub


    Private Function GetUserList(ByVal notify As Boolean) As Collection
        ' Concatenating a Boolean inserts its text, so GetUserList(True) runs "SELECT * FROM
        ' fl_user WHERE in_notify = True".
        aSQL = "SELECT * FROM fl_user " & _
        "WHERE in_notify = " & notify

        Dim aColl As New Collection
        aDT = Me.GetDT(aSQL)

        ' aRow and aUser are fields, and PopulateUser reads and fills them; a new User is created
        ' for each row so the collection gets separate objects.
        For Each aRow In aDT.Rows
            aUser = New User
            PopulateUser()
            aColl.Add(aUser)
        Next

        Return aColl
    End Function

    Public Sub UpdateReceiveOption(ByVal inReceiveOption As ReceiveOption)

        aDT = Me.GetDTAll(aTableName)

        ' Only the first row is ever edited; when the table is empty a new row is added instead.
        If aDT.Rows.Count > 0 Then
            aRow = aDT.Rows(0)
            aRow.BeginEdit()
            PopulateRow(inReceiveOption)
            aRow.EndEdit()
            Me.UpdateDT(aDT)

        Else
            aRow = aDT.NewRow
            PopulateRow(inReceiveOption)
            aDT.Rows.Add(aRow)
            Me.UpdateDT(aDT)

        End If

        UpdateUserNotification(inReceiveOption)
    End Sub

    Private Sub UpdateUserNotification(ByVal inReceiveOption As ReceiveOption)

        ' Each element is assigned to the User field aUser; a user found in both collections is
        ' saved twice, with the UserList copy saved last.
        For Each aUser In inReceiveOption.IncomingUserList
            aUserMgr.UpdateLocalUser(aUser)
        Next
        
        For Each aUser In inReceiveOption.UserList
            aUserMgr.UpdateLocalUser(aUser)
        Next
    End Sub

    ''' <summary>
    ''' The oid column is not written, so an existing row keeps its key.
    ''' </summary>
    Private Sub PopulateRow(ByVal aReceiveOption As ReceiveOption)
        aRow("autoreplysms") = aReceiveOption.AutoReplySMS
        aRow("autoreplytext") = aReceiveOption.AutoReplyText
        aRow("routeincoming") = aReceiveOption.RouteIncoming
        aRow("RouteIncomingMSvrOid") = aReceiveOption.RouteIncomingMSvrOid
    End Sub

End Class
