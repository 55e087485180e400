Imports Microsoft.VisualBasic

Public Module UtilBratetec
    'this module contains all functions needed for Elleviatro

    Function ToggleDir(ByVal aDir As String)
        'this function toggles the direction
        Dim aReturnDir As String
        If aDir Is Nothing Then
            aReturnDir = "asc"
        Else
            If aDir.Equals("asc") Then
                aReturnDir = "desc"
            Else
                aReturnDir = "asc"
            End If
        End If
        Return aReturnDir
    End Function

    Function GenUniqueFileName(ByVal aOID As Integer, ByVal aFormat As String)
        'This function generate the unique file name which is composed
        'of the recordno, date and time
        Dim aFileName As String

        aFileName = aOID & "_" & Format(Date.Now, "yyyyMMdd_HHmmss") & "." & aFormat

        Return aFileName

    End Function

End Module
