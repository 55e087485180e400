Imports System.Security.Cryptography
Imports System.Convert

Public Module UtilPassword

    ' not in use -- for future expansion

    Function GetEncryptedPassword(ByVal inPassword As String)

        Return inPassword

    End Function

    ' not in use -- for future expansion
    Function GetDecryptedPassword(ByVal inPassword As String)

        Return inPassword

    End Function

End Module
