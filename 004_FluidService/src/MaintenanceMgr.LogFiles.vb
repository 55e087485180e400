' Returns a requested log or chat history file through the maintenance email link. Each public
' method takes the first space-separated word of its parameter string and passes it through
' ToBareFileName. It then adds an extension and hands the name to LinkEmail.RetrieveFile,
' returning whatever text that call gives back. Any exception, including a rejected name, is
' turned into a "Failed to retrieve file" string instead of being thrown, so callers get text back
' either way.
Imports ZaltaVo
Imports mCoreLib.mdlJMail
Imports FluidPOP3
Imports System.Configuration

Partial Public Class MaintenanceMgr

    ' Summary: Called by ValidateSMS class to process maimtenance commands 
    ' Module Attached With: Maintenance Email
    '
    Private log As System.Diagnostics.EventLog
    Private dt As DataTable
    Private dr As DataRow
    Private SMALL_BUFFER As Integer = 200

#Region " Constant Variables "
    Private Const INBOX As String = "Inbox"
    Private Const OUTBOX As String = "Outbox"
    Private Const POP3DEBUG As String = "pop3debug"
#End Region



#Region " Transmission Statement "
    Public Function ProcessTransDebugLog(ByVal Params As String) As String
        Dim [ParamArray]() As String
        Dim strStartDay As String = ""
        Dim strEndDay As String = ""
        Dim strParam As String = ""
        Dim strFileName As String = ""


        ' Only the first word is used, so "Trans extra" asks for "trans.log". With an empty Params
        ' the name stays empty and only the extension is requested.
        If (Params <> "") Then
            [ParamArray] = Split(Params, " ")
            strParam = [ParamArray](0)
        End If
        Try
            ' Lowercasing happens before the check, so "TRANS" and "trans" ask for the same file
            ' name.
            strParam = ToBareFileName(strParam.ToLower)
            strFileName = String.Concat(strParam, ".log")

            With LinkEmail
                Return .RetrieveFile(strFileName)
            End With
        Catch ex As Exception
            ' ex.ToString carries the exception type and stack trace into the reply text, not just
            ' the message.
            Return "Failed to retrieve file. Cause: " & ex.ToString()
        End Try
    End Function
#End Region

#Region " Pop3 Debug Log "
    Public Function ProcessPop3DebugLog(ByVal Params As String) As String
        Dim [ParamArray]() As String
        Dim strDay As String = ""
        Dim strParam As String = ""
        Dim MAX_DAY As Integer = 6
        Dim i As Integer
        Dim strFileName As String
        Dim strCom As String = ConfigurationSettings.AppSettings.Get("DebugPath")

        If (Params <> "") Then
            [ParamArray] = Split(Params, " ")
            strParam = [ParamArray](0)
        End If
        Try
            strParam = ToBareFileName(strParam.ToLower)
            strFileName = String.Concat(strCom, strParam, ".log")


            With LinkEmail
                Dim filename As String = String.Concat(strParam, ".log")

                Return .RetrieveFile(filename)
            End With
        Catch ex As Exception
            Return "Failed to retrieve file. Cause: " & ex.ToString()
        End Try
    End Function
#End Region
#Region " Pop3 Debug Log "
    Public Function ProcessPopUpChatHistoryLog(ByVal Params As String) As String
        Dim [ParamArray]() As String
        Dim strDay As String = ""
        Dim strParam As String = ""
        Dim strFileName As String
        Dim strCom As String = ConfigurationSettings.AppSettings.Get("ChatHistoryPath")

        If (Params <> "") Then
            [ParamArray] = Split(Params, " ")
            strParam = [ParamArray](0)
        End If
        Try
            ' Unlike the two log methods, this name is not lowercased. ChatHistoryPath is joined
            ' to it with no separator added, so the setting must already end with one.
            strFileName = String.Concat(strCom, ToBareFileName(strParam), ".trf")
            With LinkEmail
                Return .RetrieveFile(strFileName)
            End With
        Catch ex As Exception
            Return "Failed to retrieve file. Cause: " & ex.ToString()
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Rejects any name with a directory part. Path.GetFileName strips everything up to the last
    ''' separator, so "logs\a" becomes "a", the two differ and an ArgumentException is thrown, which
    ''' each caller's Catch turns into the failure reply. A plain "a" comes back unchanged.
    ''' </summary>
    Private Function ToBareFileName(ByVal name As String) As String
        If (name <> System.IO.Path.GetFileName(name)) Then
            Throw New ArgumentException("Invalid file name: " & name)
        End If
        Return name
    End Function

End Class
