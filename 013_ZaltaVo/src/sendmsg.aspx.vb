' An HTTP endpoint that queues an outgoing SMS. It authenticates the user and password request
' values, checks the recipient and the text, and adds a PENDING row to the outbound log through
' LogMgr. Control flows from Page_Load to SendSMS to DumpDB. Each failure writes a plain "ERR:
' nnn" line and ends the response. Success writes nothing.
Imports System.Web.Mail
Imports ObleTo
Imports FlWeb
Imports System.Text.RegularExpressions

Partial Class sendmsg
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        SendSMS()
    End Sub

    Private Sub SendSMS()
        Dim aUserMgr As New UserMgr()
        ' VB's Trim turns a missing request value into "", so an absent parameter is passed as an
        ' empty string.
        Dim aUser As User = aUserMgr.GetUser(Trim(Request.Item("user")), Trim(Request.Item("password")))
        If Not aUser Is Nothing Then
            ' The account's email address becomes the Sender of the queued row.
            DumpDB(aUser.Email)
        Else
            Response.Write("ERR: 001, Authentication failed")
            Response.End()
        End If
    End Sub

    Private Sub DumpDB(ByVal sender As String)
        Dim aLogMgr As New LogMgr()
        Dim aRow As DataRow
        Dim aDataTable As DataTable
        Dim aTo, aCharset, aMsg As String

        Try
            If (Trim(sender) = "") Then
                Response.Write("ERR: 002, Sender email is blank.")
                Response.End()
                Return
            End If
            aTo = Trim(Request.Item("to"))
            If (aTo = "") Then
                Response.Write("ERR: 003, No number to SMS")
                Response.End()
                Return
            End If
            ' The recipient must be digits only. "60123456789" passes, while "+60123" or "012-345"
            ' gets ERR: 004.
            If Not isValidPhoneNumber(aTo) Then
                Response.Write("ERR: 004, Invalid phone number")
                Response.End()
                Return
            End If
            aMsg = Trim(Request.Item("text"))
            If (aMsg = "") Then
                Response.Write("ERR: 005, No text to SMS")
                Response.End()
                Return
            End If

            ' The api_id value is stored as the row's Charset, and US_ASCII is used when it is
            ' absent.
            aCharset = Trim(Request.Item("api_id"))
            If aCharset = "" Then
                aCharset = "US_ASCII"
            End If

            ' The new row comes from the table GetSMSOut returns, so the column names below must
            ' exist in that table.
            aDataTable = aLogMgr.GetSMSOut()
            aRow = aDataTable.NewRow()
            aRow("LogDate") = Now()
            ' Recipient gets a trailing semicolon, so "60123" is stored as "60123;".
            aRow("Recipient") = aTo + ";"
            aRow("EmailTo") = aTo
            aRow("EmailCc") = ""
            aRow("EmailBcc") = ""
            aRow("Message") = aMsg
            aRow("Status") = "PENDING"
            aRow("Sender") = sender
            aRow("Charset") = aCharset
            aRow("Remark") = ""
            aRow("Subject") = ""
            aRow("Retries") = 0
            aRow("Mimemessage") = ""
            aRow("TransMode") = ""
            aRow("UpdateDate") = Now()

            aDataTable.Rows.Add(aRow)
            ' UpdateLog is given the whole table so that the added row is persisted.
            aLogMgr.UpdateLog(aDataTable)
        Catch ex As Exception When Not TypeOf ex Is Threading.ThreadAbortException
            Response.Write("ERR: 006, Unknown exception")
            Response.End()
        End Try
    End Sub

    Private Function isValidPhoneNumber(ByVal phoneNumber As String) As Boolean
        ' In .NET, \d matches any Unicode decimal digit, not only 0-9.
        Dim regexNumPattern As String = "^\d+$"
        Dim regexNum As Regex = New Regex(regexNumPattern)
        Return regexNum.IsMatch(phoneNumber)
    End Function

End Class
