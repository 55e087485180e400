' Helpers for recipient handling: joining and splitting address lists, removing duplicates,
' reading recipients from a subject, and separating SMS gateway addresses from ordinary email.
' IsSMSDomain is the shared test behind ExtractEmailAddressesFromString, PhoneNumber and
' RemoveSMSDomain. Because it queries the domain list on each call, those methods do one lookup
' per address.
Imports ZaltaVo
Imports System.Text.RegularExpressions

Friend Module UtilServiceCommon

    ''' <summary>
    ''' Round-trips the string through the system default ANSI code page and through UTF-16. UTF-16
    ''' keeps every character, while characters the code page lacks come back changed, so any
    ''' mismatch means the text needs Unicode. "abc" gives False; a character outside the code page
    ''' gives True.
    ''' </summary>
    Public Function IsStringUnicode(ByVal str As String) As Boolean
        Dim enc As System.Text.Encoding = System.Text.Encoding.GetEncoding(0)
        Dim enc2 As System.Text.Encoding = System.Text.Encoding.Unicode

        Dim abyUnicodeString() As Byte
        Dim abyAsciiString() As Byte

        abyUnicodeString = enc.GetBytes(str)
        abyAsciiString = enc2.GetBytes(str)

        Dim acharUnicodeChars() As Char
        Dim acharAsciiChars() As Char
        Dim iLoop As Integer
        Dim boolUnicode As Boolean = False

        acharUnicodeChars = enc.GetChars(abyUnicodeString)
        acharAsciiChars = enc2.GetChars(abyAsciiString)


        For iLoop = 0 To acharUnicodeChars.Length - 1
            If acharUnicodeChars(iLoop) <> acharAsciiChars(iLoop) Then
                boolUnicode = True
                Exit For
            End If
        Next

        Return boolUnicode
    End Function

    ''' <summary>
    ''' Joins the Email of each User in the 1-based Collection with ";". An empty collection gives
    ''' "".
    ''' </summary>
    Public Function GetDelimitedStr(ByVal aCollection As Collection) As String
        Dim result As String = ""
        Dim i As Integer
        Dim aUser As User
        For i = 1 To aCollection.Count
            aUser = aCollection(i)
            If (result = "") Then
                result = aUser.Email
            Else
                result &= ";" & aUser.Email
            End If
        Next
        Return result
    End Function

    Public Function ExtractEmailAddressesFromString(ByVal source As String) As String
        Dim RE As Regex
        Dim Matches As MatchCollection
        Dim real() As String
        Dim reply() As String
        Dim result As String = ""
        Dim ii As Integer
        ' The local part and domain classes both exclude "@", so each match has exactly one "@"
        ' and reply(1) below always exists. The last label must be 2 to 5 letters.
        RE = New Regex("([+a-zA-Z0-9_\-\.]+)@([a-zA-Z0-9_\-\.]+)\.([a-zA-Z]{2,5})")
        Matches = RE.Matches(source)
        ' With no matches this makes an empty array, the loop does not run and "" is returned.
        ReDim real(Matches.Count - 1)
        For ii = 0 To real.Length - 1
            real(ii) = Matches(ii).Value.Replace("SMTP:", "")
            reply = Split(real(ii), "@")
            If (Not IsSMSDomain(reply(1))) Then
                If (result = "") Then
                    result = real(ii)
                Else
                    result &= "," & real(ii)
                End If
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Returns a new Collection of trimmed values in first-seen order. Comparison is exact and
    ''' case-sensitive after trimming, so " 123" and "123 " collapse to one "123" while "A" and "a"
    ''' both stay. Each item is checked against all kept ones, so the cost grows with the square of
    ''' the count.
    ''' </summary>
    Public Function RemoveDuplicates(ByVal aList As Collection) As Collection
        Dim bFound As Boolean
        Dim seen As New Collection
        Dim i As Integer
        For i = 1 To aList.Count
            bFound = False
            For Each item As Object In seen
                If CStr(item) = CStr(aList(i).Trim) Then
                    bFound = True
                    Exit For
                End If
            Next
            If Not bFound Then
                seen.Add(aList(i).Trim)
            End If
        Next
        Return seen
    End Function

    ''' <summary>
    ''' An entry without "@" is taken as a bare number and returned as is. An SMS-domain address
    ''' yields its local part, and any other address yields "".
    ''' </summary>
    Public Function PhoneNumber(ByVal email As String) As String
        Dim reply() As String

        If (Not email.Contains("@")) Then
            Return email
        End If
        reply = Split(email, "@")
        If (IsSMSDomain(reply(1))) Then
            Return reply(0)
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Reads recipients from the text after the first "::". A comma list wins over semicolons, so
    ''' "Hi::111,222" gives {"111","222"}, and parts are not trimmed. Without "::", or with nothing
    ''' after it, the result is a one-element array whose element is Nothing.
    ''' </summary>
    Public Function SubjectAPI(ByVal subject As String) As Array
        Dim arrSendTo As Array
        Dim sendto As String
        Dim start As Integer

        start = subject.IndexOf("::")
        sendto = ""
        arrSendTo = Array.CreateInstance(GetType(System.String), 1)
        If (start > -1) Then
            sendto = subject.Substring(start + 2)
            If (sendto.Length > 0) Then
                If (sendto.Contains(",")) Then
                    arrSendTo = Split(sendto, ",")
                ElseIf (sendto.Contains(";")) Then
                    arrSendTo = Split(sendto, ";")
                Else
                    arrSendTo = Array.CreateInstance(GetType(System.String), 1)
                    arrSendTo(0) = sendto
                End If
            End If
        End If
        Return arrSendTo
    End Function

    Public Function isValidPhoneNumber(ByVal phoneNumber As String) As Boolean
        ' \d* also matches an empty string, and .NET's \d accepts any Unicode decimal digit, not
        ' only 0-9.
        Dim pattern As String = "^\d*$"
        Dim rgx As Regex = New Regex(pattern)
        Dim isvalid As Boolean = False

        isvalid = rgx.IsMatch(phoneNumber)
        Return (isvalid)
    End Function

    ''' <summary>
    ''' Reloads the domain list on every call and compares without regard to case.
    ''' </summary>
    Public Function IsSMSDomain(ByVal domainname As String) As Boolean
        Dim change As SMTPDomain
        Dim aSMTPDomainMgr As New SMTPDomainMgr
        Dim DomainNameCollection As New Collection

        DomainNameCollection = aSMTPDomainMgr.GetSMTPDomainList(1)
        For Each change In DomainNameCollection
            If String.Equals(change.DomainName, domainname, StringComparison.OrdinalIgnoreCase) Then
                Return True
            End If
        Next
        Return False

    End Function

    Public Function RemoveSMSDomain(ByVal emailstr As String) As String
        Dim emaillist As String()
        Dim emailaddr As String()
        Dim result As String
        Dim index As Integer

        Try
            result = ""
            emaillist = Split(emailstr, ",")
            For index = 0 To UBound(emaillist)
                emailaddr = Split(emaillist(index), "@")
                If (UBound(emailaddr) > 0) Then
                    UtilServiceMessage.DebugLog("Email Domain:" & emailaddr(1))
                    If (Not IsSMSDomain(emailaddr(1))) Then
                        If (result = "") Then
                            result = emaillist(index)
                        Else
                            result &= "," & emaillist(index)
                        End If
                    End If
                End If
            Next
            Return result
        Catch ex As Exception
            UtilServiceMessage.ErrLog("UtilServiceCommon:RemoveSMSDomain():" & ex.Message)
        End Try
        Return ""
    End Function

End Module
