Imports System.Security.Cryptography
Imports System.Convert

''' <summary>
''' Builds and reads 40-character license keys. The plain form is a 30-character string of digit
''' fields at fixed positions. Its first 28 characters are substituted through AlphaNumStr by a
''' random shift, and the whole string is then Base64-encoded.
''' </summary>
Public Module UtilLicense

    ''' <summary>
    ''' GetLicenseDetails compares this against the decoded characters at SigPos. Any key whose
    ''' decoded signature differs is reported as invalid.
    ''' </summary>
    Private Const Signature As String = "68"   ' Licence Signature
    ''' <summary>
    ''' This is the Base64 length. The plain string is LicKeyLen - 10 = 30 characters, and 30 bytes
    ''' encode to exactly 40 Base64 characters with no padding, since 30 is divisible by 3.
    ''' </summary>
    Private Const LicKeyLen As Integer = 40    ' Length of License Key

    ' Generic strings
    Private Const AlphaNumStr As String = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ" & "abcdefghijklmnopqrstuvwxyz"

    ' Default value for License expiry date which don't need maintenance 
    Public Const LicNoMaintenance As String = "000101"

    ' Positions for string in License or 0 based 
    Private Const RandNumPos As Integer = 0
    Private Const RandNumLen As Integer = 2
    Private Const EndDatePos As Integer = 2
    Private Const EndDateLen As Integer = 6
    Private Const VerPos As Integer = 8
    Private Const VerLen As Integer = 2
    Private Const SigPos As Integer = 10
    Private Const SigLen As Integer = 2
    Private Const PdtPos As Integer = 12
    Private Const PdtLen As Integer = 1
    Private Const TimeStampPos As Integer = 13
    Private Const TimeStampLen As Integer = 6
    Private Const LicTypePos As Integer = 19
    Private Const LicTypeLen As Integer = 1
    Private Const MaxUserPos As Integer = 20
    Private Const MaxUserLen As Integer = 4
    Private Const MaxLinePos As Integer = 24
    Private Const MaxLineLen As Integer = 2
    ''' <summary>
    ''' Nothing is written here, so it keeps the "00" from the initial padding before being shifted
    ''' like the other fields.
    ''' </summary>
    Private Const UnusedPos As Integer = 26
    Private Const UnusedLen As Integer = 2
    Private Const ShiftNumPos As Integer = 28
    Private Const ShiftNumLen As Integer = 2

    ' License Type 
    Public Const LicTypeEval As String = "1"
    Public Const LicTypeNFR As String = "2"
    Public Const LicTypePerpetual As String = "3"
    Public Const LicTypeTimebased As String = "4"
    Public Const LicTypeLowerLimit As Integer = 1
    Public Const LicTypeUpperLimit As Integer = 4

    ' Maximum Licensed users
    Public Const MaxUserLowerLimit As Integer = 1
    ''' <summary>
    ''' GetLicenseDetails reports a maxuser of exactly 9999 as "Unlimited".
    ''' </summary>
    Public Const MaxUserUpperLimit As Integer = 9999

    ' Maximum Licensed lines
    Public Const MaxLineLowerLimit As Integer = 1
    ''' <summary>
    ''' A maxline of exactly 99 is likewise reported as "Unlimited".
    ''' </summary>
    Public Const MaxLineUpperLimit As Integer = 99

    ' Random number limit for prefix and [shift number]
    Private Const RandNumLowerLimit As Integer = 26
    ''' <summary>
    ''' Random.Next excludes its upper bound, so generated prefixes are 26 to 51 and always two
    ''' digits. The verifier's inclusive check accepts 26 to 52.
    ''' </summary>
    Private Const RandNumUpperLimit As Integer = (2 * RandNumLowerLimit)
    Private Const ShiftNumLowerLimit As Integer = 1
    ''' <summary>
    ''' Generated shifts are 1 to 41. The largest substituted index is 9 + 41 = 50, which stays
    ''' inside the 62-character AlphaNumStr.
    ''' </summary>
    Private Const ShiftNumUpperLimit As Integer = 42

    ' *** GEN ***
    ' ReplaceDate lic key
    ' Date should be in YYMMDD as a string
    ' Eg. "991231"
    ' If inEndDate = LicNoMaintenance then permanent or no maintenance
    ' string length is assume to be valid
    Function GenLicenseKey(ByVal inHashtable As Hashtable) As String

        ' Starts as 30 zeros. Each ReplaceStr keeps that length only when the inserted value is
        ' exactly the field length, so the hashtable values for enddate, version, pdtcode and
        ' lictype must already be 6, 2, 1 and 1 characters.
        Dim genstr As String = PadZero("", LicKeyLen - 10)      ' Pad 0 at front
        Dim newdigit As String

        ' "Generate" two number for 26 - 51 as random number, as prefix
        newdigit = New Random(Now.GetHashCode).Next(RandNumLowerLimit, RandNumUpperLimit).ToString
        ' ReplaceStr takes a String here, so the integer result was converted to text when it was
        ' assigned to newdigit.
        genstr = ReplaceStr(genstr, newdigit, RandNumPos, RandNumLen)

        ' insert endate "990101" - "111231"
        genstr = ReplaceStr(genstr, CStr(inHashtable("enddate")), EndDatePos, EndDateLen)

        ' insert Version
        genstr = ReplaceStr(genstr, CStr(inHashtable("version")), VerPos, VerLen)

        ' insert Signature "68"
        genstr = ReplaceStr(genstr, Signature, SigPos, SigLen)

        ' insert Product Code
        genstr = ReplaceStr(genstr, CStr(inHashtable("pdtcode")), PdtPos, PdtLen)

        ' insert License generated TimeStamp
        genstr = ReplaceStr(genstr, Now.ToString("yyMMdd"), TimeStampPos, TimeStampLen)

        ' insert License Type
        genstr = ReplaceStr(genstr, CStr(inHashtable("lictype")), LicTypePos, LicTypeLen)

        ' insert Max Users "0001" - "9999"
        genstr = ReplaceStr(genstr, PadZero(CStr(inHashtable("maxuser")), MaxUserLen), MaxUserPos, MaxUserLen)

        ' insert MaxLine "01" - "99"
        genstr = ReplaceStr(genstr, PadZero(CStr(inHashtable("maxline")), MaxLineLen), MaxLinePos, MaxLineLen)

        ' Draws the shift from 1 to 41. ShiftChrNumUp parses every character as a single digit, so
        ' every field must be digits at this point. With shift 5, "7" becomes index 12, which is
        ' "C".
        newdigit = New Random(Now.GetHashCode).Next(ShiftNumLowerLimit, ShiftNumUpperLimit)

        ' convert All existing char upwards base on random digit (1-41)

        genstr = ShiftStrNumUp(genstr, newdigit, AlphaNumStr)

        ' insert number of shift at last two char  "01" - "41"
        genstr = ReplaceStr(genstr, PadZero(newdigit, 2), ShiftNumPos, ShiftNumLen)

        ' convert to base64
        Return ToBase64String(genstr)

    End Function

    ' *** GEN ***
    Function ReplaceStr(ByVal inOrigStr As String, ByVal inVal As String, _
                 ByVal inPos As Integer, ByVal inLen As Integer) As String

        ' Remove followed by Insert overwrites the field in place. A value longer or shorter than
        ' inLen changes the total length and moves every later fixed position.
        inOrigStr = inOrigStr.Remove(inPos, inLen)

        ReplaceStr = inOrigStr.Insert(inPos, inVal)

    End Function

    ' *** VERIFY ***
    ' convert component into hashtable for listing
    Function GetLicenseDetails(ByVal inLicenseKey As String) As Hashtable

        ' These defaults are what an invalid key returns: validlic False, expirelic True, zero
        ' counts, empty strings, and enddate left as Date's default.
        Dim licdetails As New Hashtable
        Dim decodechar As String
        Dim validlic As Boolean = False
        Dim expirelic As Boolean = True
        Dim permlic As String = ""
        Dim maxuser As Integer = 0
        Dim maxline As Integer = 0
        Dim pdtcode As String = ""
        Dim version As String = ""
        Dim licstatustext As String = ""
        Dim hasmtn As Boolean = False
        Dim returnstr As String = ""
        Dim tempint As Integer = 0
        Dim currentdate As Date
        Dim inputdate As Date
        Dim shiftnum As Integer = 0
        Dim tempstr As String = ""
        Dim maxliccheck As Boolean = False

        ' Only 40-character keys are decoded. Any other length skips straight to the "Invalid
        ' license key" result. A 40-character key that is not valid Base64 makes
        ' Convert.FromBase64String throw, and that exception is not caught here.
        If inLicenseKey.Length = LicKeyLen Then

            ' convert from base64
            decodechar = FromBase64String(inLicenseKey)

            ' 20040420 change substring to this way
            shiftnum = decodechar.Substring(ShiftNumPos, ShiftNumLen)

            ' The shift field is read before anything else, because positions 28-29 were written
            ' after the substitution and are still plain digits.
            If Int32.TryParse(shiftnum, tempint) Then

                ' Only when the shift is in range are the first 28 characters reversed.
                ' ShiftStrNumDown looks up each character's index in AlphaNumStr and subtracts the
                ' shift, so with shift 5 "C" (index 12) becomes "7".
                If tempint >= ShiftNumLowerLimit And tempint <= ShiftNumUpperLimit Then

                    ' there is shiftnum so convert
                    ' decode all existing char back upwards to number character
                    decodechar = ShiftStrNumDown(decodechar.Substring(0, ShiftNumPos), shiftnum, AlphaNumStr)

                    ' After the previous step decodechar holds only 28 characters, so every later
                    ' Substring must stay within positions 0-27.
                    tempstr = decodechar.Substring(0, RandNumLen)
                    If Int32.TryParse(tempstr, tempint) Then
                        If tempint >= RandNumLowerLimit And tempint <= RandNumUpperLimit Then

                            maxliccheck = False
                            tempstr = decodechar.Substring(EndDatePos, EndDateLen)      ' was 10 to 4

                            ' "000101" marks a license with no maintenance date and is accepted
                            ' directly. Any other value must be a real calendar date.
                            If tempstr = LicNoMaintenance Then
                                maxliccheck = True
                            Else
                                ' GetDateTimeString returns "" for impossible dates such as
                                ' "991332", which rejects the key.
                                tempstr = GetDateTimeString(tempstr)
                                If tempstr <> "" Then
                                    maxliccheck = True
                                End If
                            End If 'If tempstr = LicNoMaintenance Then

                            If maxliccheck Then

                                tempstr = decodechar.Substring(SigPos, SigLen)

                                ' check for Signature
                                If tempstr = Signature Then

                                    ' need to add 20 to 4 digit date when retrieving. 
                                    tempstr = GetDateTimeString(decodechar.Substring(TimeStampPos, TimeStampLen))

                                    ' not valid date format
                                    If tempstr <> "" Then

                                        tempstr = decodechar.Substring(LicTypePos, LicTypeLen)

                                        ' 20031029 check if lictype is within range or 1-4
                                        If Int32.TryParse(tempstr, tempint) Then
                                            ' The type digit must be 1 to 4, which matches the
                                            ' four LicType constants.
                                            If tempint >= LicTypeLowerLimit And tempint <= LicTypeUpperLimit Then
                                                ' get max user
                                                tempstr = decodechar.Substring(MaxUserPos, MaxUserLen)
                                                If Int32.TryParse(tempstr, tempint) Then
                                                    If tempint >= MaxUserLowerLimit And tempint <= MaxUserUpperLimit Then
                                                        maxuser = tempint
                                                        ' get max line
                                                        tempstr = decodechar.Substring(MaxLinePos, MaxLineLen)
                                                        If Int32.TryParse(tempstr, tempint) Then
                                                            If tempint >= MaxLineLowerLimit And tempint <= MaxLineUpperLimit Then
                                                                maxline = tempint
                                                                ' The key counts as valid only after every check
                                                                ' above has passed. Version and product code are
                                                                ' copied without any check.
                                                                validlic = True
                                                                tempstr = decodechar.Substring(EndDatePos, EndDateLen)

                                                                ' GetDateTime prefixes "20" to the year, so "991231"
                                                                ' becomes 31 Dec 2099 and "000101" becomes 1 Jan
                                                                ' 2000.
                                                                inputdate = GetDateTime(tempstr)

                                                                ' Today goes through the same yyMMdd round trip, so
                                                                ' the time of day is dropped and a license ending
                                                                ' today is not yet expired.
                                                                currentdate = GetDateTime(Now.ToString("yyMMdd"))

                                                                permlic = decodechar.Substring(LicTypePos, LicTypeLen)

                                                                ' check expiry
                                                                Select Case permlic

                                                                    ' Evaluation and time-based licenses expire once the
                                                                    ' end date is before today. NFR and perpetual
                                                                    ' licenses never expire by date.
                                                                    Case LicTypeEval, LicTypeTimebased
                                                                        If inputdate < currentdate Then
                                                                            expirelic = True
                                                                        Else
                                                                            expirelic = False
                                                                        End If

                                                                    Case LicTypeNFR, LicTypePerpetual
                                                                        expirelic = False
                                                                End Select

                                                                ' check no maintenance
                                                                Select Case permlic

                                                                    ' For a perpetual license, any end date other than
                                                                    ' the "000101" marker means there is a maintenance
                                                                    ' period.
                                                                    Case LicTypePerpetual

                                                                        If inputdate = GetDateTime(LicNoMaintenance) Then
                                                                            hasmtn = False
                                                                        Else
                                                                            hasmtn = True
                                                                        End If

                                                                    Case Else

                                                                        hasmtn = False
                                                                End Select

                                                                version = decodechar.Substring(VerPos, VerLen)
                                                                pdtcode = decodechar.Substring(PdtPos, PdtLen)

                                                            End If  'If tempint >= MaxLineLowerLimit And tempint <= MaxLineUpperLimit Then
                                                        End If  'If Int32.TryParse(tempstr, tempint) Then
                                                    End If  'If tempint >= MaxUserLowerLimit And tempint <= MaxUserUpperLimit Then
                                                End If  'If Int32.TryParse(tempstr, tempint) Then
                                            End If  'If tempint >= LicTypeLowerLimit And tempint <= LicTypeUpperLimit Then
                                        End If  'If Int32.TryParse(tempstr, tempint) Then
                                    End If 'If tempstr <> "" Then
                                End If 'If tempstr = Signature Then
                            End If 'If maxliccheck Then
                        End If  'If tempint >= RandNumLowerLimit And tempint <= RandNumUpperLimit Then
                    End If  'If Int32.TryParse(tempstr, tempint) Then
                End If  'If tempint >= ShiftNumLowerLimit And tempint <= ShiftNumUpperLimit Then
            End If 'If Int32.TryParse(shiftnum, tempint) Then
        End If  '40 digit only

        ' do processing on error
        If Not validlic Then
            ' Every failed check reaches this same text, so the message does not say which field
            ' was rejected.
            licstatustext = "Invalid license key"
        Else

            Select Case permlic

                Case LicTypeEval
                    If expirelic Then
                        licstatustext = "Evaluation license expired on "
                    Else
                        licstatustext = "Evaluation license expiring on "
                    End If

                Case LicTypeNFR
                    If expirelic Then
                        licstatustext = "Not For Resale license expired on "
                    Else
                        licstatustext = "Not For Resale license expiring on "
                    End If

                Case LicTypePerpetual
                    If hasmtn Then
                        ' Lapsed maintenance changes only the text. expirelic stays False, so a
                        ' perpetual license can still proceed.
                        currentdate = GetDateTime(Now.ToString("yyMMdd"))
                        If inputdate < currentdate Then
                            licstatustext = "Perpetual license, maintenance expired on "
                        Else
                            licstatustext = "Perpetual license, maintenance expiring on "
                        End If

                    Else
                        licstatustext = "Perpetual license, no maintenance"
                    End If

                Case LicTypeTimebased
                    If expirelic Then
                        licstatustext = "Time based license expired on "
                    Else
                        licstatustext = "Time based license expiring on "
                    End If

            End Select

            ' The date is appended in every case except perpetual licenses without maintenance; 31
            ' Dec 2011 reads "31 Dec 2011".
            If permlic <> LicTypePerpetual Then
                licstatustext = licstatustext & Format(inputdate, "dd MMM yyyy")
            Else
                If hasmtn Then
                    licstatustext = licstatustext & Format(inputdate, "dd MMM yyyy")
                End If
            End If

        End If

        ' load into hash table
        licdetails.Add("licensekey", inLicenseKey)
        licdetails.Add("validlic", validlic)
        ' Here exceedlic only mirrors invalidity. The four-argument overload recomputes it against
        ' actual usage.
        licdetails.Add("exceedlic", Not validlic)

        ' must be last date
        licdetails.Add("expirelic", expirelic)
        licdetails.Add("maxuser", maxuser)

        If maxuser = MaxUserUpperLimit Then
            licdetails.Add("maxusertext", "Unlimited")
        Else
            licdetails.Add("maxusertext", maxuser.ToString)
        End If

        licdetails.Add("maxline", maxline)

        If maxline = MaxLineUpperLimit Then
            licdetails.Add("maxlinetext", "Unlimited")
        Else
            licdetails.Add("maxlinetext", maxline.ToString)
        End If

        licdetails.Add("lictype", permlic)
        licdetails.Add("version", version)
        ' For an invalid key this is Date's default value, because inputdate is never assigned.
        licdetails.Add("enddate", inputdate)
        licdetails.Add("pdtcode", pdtcode)
        licdetails.Add("licstatustext", licstatustext)

        Dim canproceed As Boolean = False

        ' Proceeding needs both a valid key and an end date that has not passed.
        If validlic And Not expirelic Then
            'Something that can proceed
            canproceed = True
        End If

        licdetails.Add("canproceed", canproceed)

        Return licdetails

    End Function

    ' return hash with exceed set if exceeding max user
    Function GetLicenseDetails(ByVal inLicenseKey As String, ByVal inExistUser As Integer, ByVal inExistLine As Integer, ByVal inPdtCode As String) As Hashtable

        ' Starts as exceeded and is cleared only when both the user and line limits hold.
        Dim exceedlic As Boolean = True
        Dim licdetails As Hashtable
        licdetails = GetLicenseDetails(inLicenseKey)

        ' check if same product
        If licdetails("pdtcode") = inPdtCode Then

            ' if true, means there should be no exceed limit
            If licdetails("maxuser") >= inExistUser Then
                ' Limits are inclusive. With maxuser 10, ten existing users pass and eleven fail.
                If licdetails("maxline") >= inExistLine Then
                    exceedlic = False
                End If
            End If

            licdetails("exceedlic") = exceedlic
            ' canproceed can only be lowered here. A key that was already unable to proceed is
            ' never enabled by being under its limits.
            If licdetails("canproceed") Then
                licdetails("canproceed") = Not exceedlic
            End If

        Else  ' if different product

            ' A product mismatch marks the key invalid but leaves the other entries, including
            ' exceedlic and expirelic, as the first overload set them.
            licdetails("validlic") = False
            licdetails("licstatustext") = "Invalid license key"
            licdetails("canproceed") = False

        End If

        Return licdetails

    End Function

    ''' <summary>
    ''' Returns the six-character string unchanged when it forms a real date from 2000 to 2099, and
    ''' returns "" otherwise. A short input also fails inside the Try, through Substring, and gives
    ''' "".
    ''' </summary>
    Function GetDateTimeString(ByVal inDateString As String) As String

        ' check if is valid date
        Try
            Dim newdate As New Date(Int32.Parse("20" & inDateString.Substring(0, 2)), _
                                    Int32.Parse(inDateString.Substring(2, 2)), _
                                    Int32.Parse(inDateString.Substring(4, 2)))
            Return inDateString
        Catch ex As Exception
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Returns the parsed date, or Nothing (Date's default value) when the string is not a valid
    ''' yyMMdd date.
    ''' </summary>
    Function GetDateTime(ByVal inDateString As String) As Date

        ' check if is valid date
        Try
            Dim newdate As New Date(Int32.Parse("20" & inDateString.Substring(0, 2)), _
                                    Int32.Parse(inDateString.Substring(2, 2)), _
                                    Int32.Parse(inDateString.Substring(4, 2)))
            Return newdate
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

End Module
