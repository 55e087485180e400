Imports System.Text
Imports System.Security.Cryptography
''' <summary>
''' Helpers used by UtilLicense: digit substitution through a code string, ASCII Base64 conversion,
''' and zero-padding.
''' </summary>
Public Module UtilEncrypt

    ' convert one character up
    Function ShiftChrNumUp(ByVal inChar As String, ByVal inShift As Integer, ByVal inCodeStr As String) As String

        ' shift char
        ShiftChrNumUp = inCodeStr.Substring(Int32.Parse(inChar) + inShift, 1)

    End Function

    ' convert one character down
    Function ShiftChrNumDown(ByVal inChar As String, ByVal inShift As Integer, ByVal inCodeStr As String) As String

        ' shift char
        Dim orgpos As Integer = InStr(inCodeStr, inChar) - 1
        ' Inverts ShiftChrNumUp. It finds the character's 0-based index in the code string and
        ' steps back by the shift. With shift 5, "C" at index 12 gives index 7, which is "7".
        ShiftChrNumDown = inCodeStr.Substring(orgpos - inShift, 1)

    End Function

    ' convert string characters up
    Function ShiftStrNumUp(ByVal inInputStr As String, ByVal inShift As Integer, ByVal inCodeStr As String)

        Dim returnstr As String = ""
        Dim i As Integer

        ' Each input character must be a single digit because ShiftChrNumUp parses it. The output
        ' has the same length as the input.
        For i = 0 To inInputStr.Length - 1
            Dim newchar As String = ShiftChrNumUp(inInputStr.Substring(i, 1), inShift, inCodeStr)
            returnstr = returnstr & newchar
        Next

        Return returnstr

    End Function

    ' convert string characters down
    Function ShiftStrNumDown(ByVal inInputStr As String, ByVal inShift As Integer, ByVal inCodeStr As String)

        Dim returnstr As String = ""
        Dim i As Integer

        ' Applying this with the same shift and code string reverses ShiftStrNumUp character by
        ' character.
        For i = 0 To inInputStr.Length - 1
            Dim newchar As String = ShiftChrNumDown(inInputStr.Substring(i, 1), inShift, inCodeStr)
            returnstr = returnstr & newchar
        Next

        Return returnstr

    End Function

    Function ToBase64String(ByVal inInputStr As String) As String

        Dim inBytes As Byte() = Encoding.ASCII.GetBytes(inInputStr)

        ' A 30-character input produces 40 Base64 characters, which is the key length the license
        ' code expects.
        Return System.Convert.ToBase64String(inBytes)

    End Function

    Function FromBase64String(ByVal inInputStr As String) As String

        Dim outBytes As Byte() = Convert.FromBase64String(inInputStr)
        Return Encoding.ASCII.GetString(outBytes)

    End Function

    Function PadZero(ByVal inInputString As String, ByVal inLength As Long) As String

        ' When the input is already as long as inLength, extralen is zero or negative and the loop
        ' does not run, so nothing is truncated. Padding "7" to length 4 gives "0007".
        Dim extralen As Long = inLength - inInputString.Length
        Dim i As Long
        For i = 1 To extralen
            inInputString = "0" + inInputString
        Next
        Return inInputString

    End Function

End Module
