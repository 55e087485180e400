' Turns the recipients of an incoming CDO message into a list of SMS addresses. GetRecipients
' extracts plain addresses from To, CC and BCC. GetGroupIfAny then replaces any address whose
' local part matches a contact group alias with the group's mobile numbers. It keeps any other
' address only if its local part passes the phone pattern. ProcessRecipList trims the result and
' can drop duplicates. A domain counts as SMS when it appears in domain list 1 from SMTPDomainMgr.
Imports CDO
Imports System.Text.RegularExpressions
Imports LumiSoft.Net

Public Class ProcessMgr
    Dim aConfigDB As New ZaltaVo.AccessDB
    Friend aLogger As New LogLib.Logger

    Const ContactGroupTB As String = "fl_contactgroup"

    Dim aDT As DataTable
    Dim aRow As DataRow

#Region "MAIN LOOP"

    Public Function ProcessRecipList(ByVal aMsg As CDO.Message, ByVal aSysConfig As ZaltaVo.SysConfig) As Collection
        '==========================================================
        'Get Recipients
        'Process Recipient
        '==========================================================

        Dim xRecipList As Collection

        xRecipList = GetRecipients(aMsg)
        ' SmtpRemDupSender decides whether repeated addresses are collapsed; entries are trimmed
        ' either way.
        xRecipList = RemoveDuplicatesIfAny(xRecipList, aSysConfig.SmtpRemDupSender)

        Return xRecipList
    End Function

    Public Function ProcessRecipient(ByVal email As String) As Boolean

        'return true if recipient is valid

        Dim xPhoneNumber As String

        ' Blank input is rejected here because the phone pattern below also matches an empty
        ' string.
        If email.Trim = "" Then
            Return False
        End If

        xPhoneNumber = PhoneNumber(email).Trim

        If xPhoneNumber = "" Then
            Return False
        End If

        Return isValidPhoneNumber(xPhoneNumber)

    End Function

    Private Function isValidPhoneNumber(ByVal phoneNumber As String) As Boolean

        ' Allows an optional leading part such as "(+1)" and then digits, spaces, hyphens,
        ' underscores and parentheses, so "(+1) 555-0100" passes and "555abc" fails.
        Dim pattern As String = "^(\(?\+?[0-9]*\)?)?[0-9_\- \(\)]*$"
        Dim rx As New Regex(pattern)
        Dim result As Boolean = False

        result = rx.IsMatch(phoneNumber, 0)

        Return result

    End Function

    Public Function PhoneNumber(ByVal email As String) As String

        'converts email address to sms number
        If email.Contains("@") = False Then
            ' Input without "@" is treated as a number already and returned unchanged.
            Return email
        End If

        Dim xPart As String() = Split(email, "@")

        If IsSMSDomain(xPart(1)) Then
            Return xPart(0)
        Else
            Return ""
        End If

    End Function

    Public Function GetFirstSMSDomain() As String
        Dim aSMTPDomainMgr As New ZaltaVo.SMTPDomainMgr
        Dim aColl As New Collection
        Dim aSMTPDomain As ZaltaVo.SMTPDomain

        aColl = aSMTPDomainMgr.GetSMTPDomainList(1)

        ' Collection is 1-based, so Item(1) is the first SMS domain.
        aSMTPDomain = aColl.Item(1)

        Return aSMTPDomain.DomainName

    End Function

    Public Function IsSMSDomain(ByVal domainname As String) As Boolean

        Dim aSMTPDomainMgr As New ZaltaVo.SMTPDomainMgr
        Dim aColl As New Collection
        Dim aSMTPDomain As ZaltaVo.SMTPDomain

        aColl = aSMTPDomainMgr.GetSMTPDomainList(1)

        For Each aSMTPDomain In aColl
            If String.Equals(aSMTPDomain.DomainName, domainname, StringComparison.OrdinalIgnoreCase) Then
                Return True
            End If
        Next

        Return False

    End Function

    Private Function RemoveDuplicatesIfAny(ByVal RecipList As Collection, ByVal RemoveDuplicate As Boolean) As Collection

        Dim xRecip As String
        Dim NewRecipList As New Collection

        For Each xRecip In RecipList
            'Check If Exists
            If RemoveDuplicate Then
                If NewRecipList.Contains(xRecip.Trim) = False Then
                    NewRecipList.Add(xRecip.Trim, xRecip.Trim)
                End If
            Else
                NewRecipList.Add(xRecip.Trim)
            End If
        Next
        Return NewRecipList
    End Function


#End Region

#Region "FROM AND RECIP RETRIEVAL"

    Public Function ExtractEmailAddresses(ByVal source As String) As String

        Dim mc As MatchCollection = Regex.Matches(source, "(?<![^\s,;<])([+a-zA-Z0-9_\-\.]+)@([a-zA-Z0-9_\-\.]+)\.([a-zA-Z]{2,5})(?![^\s,;>])")
        ' With no matches the array is empty and "" is returned.
        Dim result(mc.Count - 1) As String
        Dim xResult As String = ""
        Dim i As Integer

        For i = 0 To result.Length - 1
            result(i) = mc(i).Value.Replace("<", "").Replace(">", "")

            If xResult = "" Then
                xResult = result(i)
            Else
                xResult = xResult & ";" & result(i)
            End If

        Next

        Return xResult

    End Function

    Public Function GetRecipients(ByVal aMsg As CDO.Message) As Collection
        '==================================================
        'Add To, CC, and BCC
        '==================================================

        Dim xRecips As String = ""
        Dim xRecip As String
        Dim xRecipList As String()
        Dim aRecipList As Collection

        'Combine 3 groups with comma
        'Added Processing to Extract email only

        If aMsg.To <> "" Then xRecips = ExtractEmailAddresses(aMsg.To)
        If aMsg.CC <> "" Then xRecips = xRecips & "," & ExtractEmailAddresses(aMsg.CC)
        If aMsg.BCC <> "" Then xRecips = xRecips & "," & ExtractEmailAddresses(aMsg.BCC)

        ' Commas become semicolons; the leading comma left when To is empty and the added trailing
        ' ";" create blank entries, which the loop skips.
        xRecips = Replace(xRecips, ",", ";") & ";"
        xRecipList = Split(xRecips, ";")

        aRecipList = New Collection

        For Each xRecip In xRecipList
            If xRecip.Trim <> "" Then
                GetGroupIfAny(xRecip, aRecipList)
            End If
        Next

        aLogger.Info("ProcessMgr:GetRecipients:" & aRecipList.Count, "INFO", "fl_smtp_debug.log")

        Return aRecipList

    End Function

    Private Sub GetGroupIfAny(ByVal aRecip As String, ByVal aRecipList As Collection)

        Dim blfound As Boolean = False
        Dim aColl As New Collection
        Dim xHash As Hashtable
        Dim aHash As Hashtable
        Dim xDT As DataTable
        Dim xRow As DataRow
        Dim xSMSDomain As String

        ' This runs outside the Try, so its exceptions reach the caller.
        xSMSDomain = GetFirstSMSDomain()

        Try

            ' The whole group table is reloaded for each recipient, into the shared aDT field.
            aDT = aConfigDB.GetDTSort(ContactGroupTB, "groupname")

            For Each aRow In aDT.Rows

                xHash = New Hashtable
                xHash.Item("emailalias") = FluidMailConstants.FixNull(aRow.Item("emailalias"))
                xHash.Item("oid") = aRow.Item("oid")
                aColl.Add(xHash)

            Next

            For Each aHash In aColl

                aLogger.Info("ProcessMgr:GetGroupIfAny:" & Trim(PhoneNumber(aRecip)), "INFO", "fl_smtp_debug.log")

                ' Every group whose alias matches is expanded, not just the first.
                If Trim(aHash.Item("emailalias")).ToLower = Trim(PhoneNumber(aRecip)).ToLower Then

                    blfound = True

                    '--obtain group members
                    xDT = aConfigDB.GetDT("SELECT * FROM fl_contact, fl_contactlink WHERE fl_contact.oid = fl_contactlink.contactoid and fl_contactlink.contactgroupoid = " & aHash.Item("oid"))

                    For Each xRow In xDT.Rows
                        ' Members get the first SMS domain, whatever domain the recipient used.
                        aRecipList.Add(xRow("mobileno") & "@" & xSMSDomain)
                    Next

                End If

            Next

            ' An address that names no group is kept only when its local part fits the phone
            ' pattern.
            If blfound = False Then
                If isValidPhoneNumber(PhoneNumber(aRecip)) Then
                    aRecipList.Add(aRecip)
                Else
                    aLogger.Info("ProcessMgr:GetGroupIfAny:InvalidPhoneNumber:" & aRecip, "INFO", "fl_smtp_debug.log")
                End If
            End If

        Catch ex As Exception

            ' Errors are logged and swallowed; members added before the failure stay in the list.
            aLogger.Info("ProcessMgr:GetGroupIfAny:" & ex.Message.ToString, "INFO", "fl_smtp_debug.log")

        End Try

    End Sub

#End Region


End Class
