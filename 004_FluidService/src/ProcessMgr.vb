Imports ZaltaVo

Public Class ProcessMgr
    ''' <summary>
    ''' The fields aDT and aRow are shared by the class and overwritten on every GetGroupIfAny call,
    ''' so their contents last only until the next call.
    ''' </summary>
    Dim aConfigDB As New AccessDB
    Dim aLogger As New LogLib.Logger
    Const ContactGroupTB As String = "fl_contactgroup"
    Dim aDT As DataTable
    Dim aRow As DataRow
    ''' <summary>
    ''' Expands the message's To, CC and BCC recipients through contact groups, then trims each
    ''' entry and drops duplicates only when SmtpRemDupSender is set.
    ''' </summary>
    Friend Function ProcessRecipList(ByVal aMsg As CDO.Message, ByVal aSysConfig As SysConfig) As Collection
        ProcessRecipList = GetRecipients(aMsg)
        ProcessRecipList = RemoveDuplicatesIfAny(ProcessRecipList, aSysConfig.SmtpRemDupSender)
    End Function

    ''' <summary>
    ''' Passes only when the address gives a non-blank phone number and that number fits the phone
    ''' pattern. A string without "@" is checked as it is. An address on a domain that is not an SMS
    ''' domain gives "" and so fails.
    ''' </summary>
    Public Function ProcessRecipient(ByVal email As String) As Boolean
        If email.Trim = "" Then
            Return False
        End If

        Dim phoneno As String
        phoneno = PhoneNumber(email).Trim
        If phoneno = "" Then
            Return False
        End If

        Return isValidPhoneNumber(phoneno)
    End Function
    ''' <summary>
    ''' The pattern allows an optional "(", "+", digits and ")" prefix, then any run of digits,
    ''' underscores, hyphens, spaces and parentheses. For example, "+65 9123-4567" matches but "12a"
    ''' does not. Both parts may be empty, which is why ProcessRecipient rejects blanks first.
    ''' </summary>
    Private Function isValidPhoneNumber(ByVal phoneNumber As String) As Boolean

        Dim rExpression As String

        rExpression = "^(\(?\+?[0-9]*\)?)?[0-9_\- \(\)]*$" ' accepts (987654321), (987987654321), (987987654321)

        Dim rgx As New System.Text.RegularExpressions.Regex(rExpression)

        Dim IsValid As Boolean = False

        IsValid = rgx.IsMatch(phoneNumber, 0)

        Return IsValid

    End Function


    ''' <summary>
    ''' Split takes the text after the first "@" as the domain. For "6591234567@D", the result is
    ''' "6591234567" when D is an SMS domain and "" otherwise.
    ''' </summary>
    Public Function PhoneNumber(ByVal email As String) As String
        If email.Contains("@") = False Then
            Return email
        End If
        Dim ar() As String
        ar = Split(email, "@")
        'check if it is SMS Gateway Domain
        If IsSMSDomain(ar(1)) Then
            Return ar(0)
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' The Collection is 1-based, so Item(1) is the first domain, and an empty list makes it throw.
    ''' GetGroupIfAny calls this before its Try block, so that exception reaches its caller.
    ''' </summary>
    Public Function GetFirstSMSDomain() As String
        Dim oSMTPDomainMgr As New SMTPDomainMgr
        Dim aSMTPCol As New Collection
        aSMTPCol = oSMTPDomainMgr.GetSMTPDomainList(1)
        Dim aSMTPDomain As SMTPDomain = aSMTPCol.Item(1)
        Return aSMTPDomain.DomainName
    End Function

    ''' <summary>
    ''' Compares with OrdinalIgnoreCase and fetches the domain list again on every call, which
    ''' includes each PhoneNumber call.
    ''' </summary>
    Public Function IsSMSDomain(ByVal domainname As String) As Boolean

        Dim oSMTPDomainMgr As New SMTPDomainMgr
        Dim aSMTPCol As New Collection
        aSMTPCol = oSMTPDomainMgr.GetSMTPDomainList(1)
        Dim aSMTPDomain As SMTPDomain
        For Each aSMTPDomain In aSMTPCol
            If String.Equals(aSMTPDomain.DomainName, domainname, StringComparison.OrdinalIgnoreCase) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' With deduplication on, the trimmed text is also the Collection key, and Collection keys
    ''' compare without case, so "A@x" and "a@x" keep only the first. With it off, entries are added
    ''' without keys and duplicates remain.
    ''' </summary>
    Private Function RemoveDuplicatesIfAny(ByVal RecipList As Collection, ByVal RemoveDuplicate As Boolean) As Collection
        Dim aTempCol As New Collection
        Dim aRecip As String
        For Each aRecip In RecipList
            If RemoveDuplicate Then
                If Not aTempCol.Contains(aRecip.Trim) Then
                    aTempCol.Add(aRecip.Trim, aRecip.Trim)
                End If
            Else
                aTempCol.Add(aRecip.Trim)
            End If
        Next
        Return aTempCol

    End Function

    Public Function ExtractEmailAddresses(ByVal source As String) As String
        Dim retVal As String = ""

        Const pattern As String = "(?<![^\s,;<])([+a-zA-Z0-9_\-\.]+)@([a-zA-Z0-9_\-\.]+)\.([a-zA-Z]{2,5})(?![^\s,;>])"

        Dim ArrEmailAdd As System.Text.RegularExpressions.MatchCollection = System.Text.RegularExpressions.Regex.Matches(source, pattern)
        Dim i As Integer
        ' When nothing matches, the upper bound is -1, which gives an empty array, so the loop is
        ' skipped and "" is returned.
        Dim EmailAddress(ArrEmailAdd.Count - 1) As String
        For i = 0 To EmailAddress.Length - 1
            EmailAddress(i) = ArrEmailAdd(i).Value.Replace("<", "").Replace(">", "")
            If retVal = "" Then
                retVal = EmailAddress(i)
            Else
                retVal = retVal & ";" & EmailAddress(i)
            End If
        Next
        Return retVal

    End Function
    Friend Function GetRecipients(ByVal aMsg As CDO.Message) As Collection
        Dim wholeString As String = ""
        If Not aMsg.To = "" Then
            wholeString = ExtractEmailAddresses(aMsg.To)

        End If
        If Not aMsg.CC = "" Then
            wholeString = wholeString & "," & ExtractEmailAddresses(aMsg.CC)
        End If
        If Not aMsg.BCC = "" Then
            wholeString = wholeString & "," & ExtractEmailAddresses(aMsg.BCC)
        End If

        wholeString = Replace(wholeString, ",", ";") & ";"
        Dim aArray() As String
        aArray = Split(wholeString, ";")
        Dim aRecip As String

        Dim aColLoop As New Collection
        For Each aRecip In aArray
            If Not aRecip.Trim = "" Then
                Call GetGroupIfAny(aRecip, aColLoop)
            End If
        Next

        UtilServiceMessage.DebugPOPLog("ProcessMgr:GetRecipients:" & aColLoop.Count)
        Return aColLoop
    End Function
    ''' <summary>
    ''' Appends the recipient, or the members of every group whose emailalias equals its PhoneNumber
    ''' result, to aRecipList. If an exception occurs, it is only logged: the recipient may then be
    ''' missing or only partly expanded.
    ''' </summary>
    Private Sub GetGroupIfAny(ByVal aRecip As String, ByVal aRecipList As Collection)
        Dim lFound As Boolean = False
        Dim aList As New Collection
        Dim aSMSDomain As String = GetFirstSMSDomain()
        Try
            aDT = aConfigDB.GetDTSort(ContactGroupTB, "groupname")
            For Each aRow In aDT.Rows
                Dim aHash As New Hashtable
                aHash.Item("emailalias") = UtilServiceConstants.FixNull(aRow.Item("emailalias"))
                aHash.Item("oid") = aRow.Item("oid")
                aList.Add(aHash)
            Next
            For Each aCodeHash As Hashtable In aList
                ' PhoneNumber is evaluated twice for each group, and each evaluation reloads the
                ' SMS domain list.
                UtilServiceMessage.DebugPOPLog("ProcessMgr:GetGroupIfAny:" & Trim(PhoneNumber(aRecip)))
                If Trim(CStr(aCodeHash.Item("emailalias"))).ToLower = Trim(PhoneNumber(aRecip)).ToLower Then
                    lFound = True
                    Dim aDT2 As DataTable = aConfigDB.GetDT("SELECT * FROM fl_contact, fl_contactlink WHERE fl_contact.oid = fl_contactlink.contactoid and fl_contactlink.contactgroupoid = " & aCodeHash.Item("oid"))
                    For Each aRow2 As DataRow In aDT2.Rows
                        ' Each linked contact is addressed as mobileno@ the first SMS domain,
                        ' which was fetched once before the loop.
                        aRecipList.Add(aRow2.Item("mobileno") & "@" & aSMSDomain)
                    Next
                End If
            Next
            If lFound = False Then
                aRecipList.Add(aRecip)
            End If
        Catch Ex As Exception
            UtilServiceMessage.DebugPOPLog("ProcessMgr:GetGroupIfAny:" & Ex.Message.ToString)
        End Try
    End Sub


End Class
