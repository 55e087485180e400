Imports System.Text

Public Module UtilEncrypt
    Function ShiftChrNumUp(ByVal inChar As String, ByVal inShift As Integer, ByVal inCodeStr As String) As String
        'This function shift a number character up
        Dim aReturnStr As String

        'Get key string from list
        aReturnStr = inCodeStr.Substring(Integer.Parse(inChar) + inShift, 1)
        Return aReturnStr
    End Function

    Function ShiftChrNumDown(ByVal inChar As String, ByVal inShift As Integer, ByVal inCodeStr As String) As String
        'This function shift a number character down
        Dim aKeyPos As Integer
        Dim aReturnStr As String

        'Computes the relative position of the key string, compared to '0'
        aKeyPos = (InStr(inCodeStr, inChar) - 1)

        'Get key string from list
        aReturnStr = inCodeStr.Substring(aKeyPos - inShift, 1)
        Return aReturnStr
    End Function

    Function ShiftStrNumUp(ByVal inInputStr As String, ByVal inShift As Integer, ByVal inCodeStr As String)
        'This function shift a string of number up
        Dim aIndex As Integer
        Dim aCurChar As String
        Dim aReturnStr As String

        aReturnStr = ""

        'Loop through each character
        For aIndex = 0 To inInputStr.Length - 1
            'Shift the character
            aCurChar = ShiftChrNumUp(inInputStr.Substring(aIndex, 1), inShift, inCodeStr)
            aReturnStr = aReturnStr & aCurChar
        Next

        Return aReturnStr

    End Function

    Function ShiftStrNumDown(ByVal inInputStr As String, ByVal inShift As Integer, ByVal inCodeStr As String)
        'This function shift a string of number down
        Dim aIndex As Integer
        Dim aCurChar As String
        Dim aReturnStr As String

        aReturnStr = ""

        'Loop through each character
        For aIndex = 0 To inInputStr.Length - 1
            'Shift the character
            aCurChar = ShiftChrNumDown(inInputStr.Substring(aIndex, 1), inShift, inCodeStr)
            aReturnStr = aReturnStr & aCurChar
        Next

        Return aReturnStr

    End Function
    Function ToBase64String(ByVal inInputStr As String) As String
        'This function converts a string into base64 string

        Dim byte1() As Byte

        byte1 = Encoding.ASCII.GetBytes(inInputStr)

        Return Convert.ToBase64String(byte1)

    End Function

    Function FromBase64String(ByVal inInputStr As String) As String
        'This function converts a base64 string back into a string

        Dim byte1() As Byte

        byte1 = Convert.FromBase64String(inInputStr)

        Return Encoding.ASCII.GetString(byte1)

    End Function

    Function PadZero(ByVal inInputString As String, ByVal inLength As Long) As String
        'This function pad zeros into front of a string
        Dim SpaceNo As Long, i As Long
        SpaceNo = (inLength - inInputString.Length)

        For i = 1 To SpaceNo
            inInputString = "0" & inInputString
        Next

        Return inInputString

    End Function

End Module
