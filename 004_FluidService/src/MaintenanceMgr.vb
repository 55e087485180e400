' Handles housekeeping for logged messages and for the database backup. The constructor loads the
' system configuration, which FluidService reads for its debug flag and timer periods, along with
' the auto-delete sender settings. MaintMessage walks those settings, asks TransmissionMgr which
' messages each one makes deletable, and deletes them in one call per setting. IsDueForBackUp and
' BackUpFile wrap LogMgr, and BackUpFile also stamps fl_dbserver with the backup time when LogMgr
' reports success.
Imports ZaltaVo

Partial Public Class MaintenanceMgr

    Private aMessage As Message
    Private aTransmissionMgr As New TransmissionMgr
    Private aTransmissionOptionMgr As New TransmissionOptionMgr
    Private aTransmissionOption As DataRow
    Private aSysConfigMgr As New SysConfigMgr
    Public aSysConfig As SysConfig
    Private aLogMgr As New LogMgr
    Private aDeleteSenderList As Collection
    Private aDeleteList As Collection

    Public Sub New()
        ' The sender list is read only here, so MaintMessage keeps using the settings loaded when
        ' this object was built.
        aSysConfig = aSysConfigMgr.GetSysConfig()
        aDeleteSenderList = aTransmissionOptionMgr.GetDeleteSender()
        UtilServiceMessage.DebugMaintLog("MaintenanceMgr:aDeleteSenderList.count:" & aDeleteSenderList.Count)
    End Sub

    Public Sub MaintMessage()
        Try
            Dim ahashtable As Hashtable
            For Each ahashtable In aDeleteSenderList
                aDeleteList = aTransmissionMgr.HasDeleteMessage(ahashtable)
                ' Settings that match no messages are skipped, so DeleteMessage is only called
                ' with a non-empty list.
                If aDeleteList.Count > 0 Then
                    aTransmissionMgr.DeleteMessage(aDeleteList)
                End If
            Next
        Catch ex As Exception
            UtilServiceMessage.ErrMaintLog("MaintenanceMgr:MaintMessage():" & ex.Message)
        End Try
    End Sub

    Public Sub MaintMessage_bak()
        Try
            aMessage = aTransmissionMgr.GetMaintenanceMessage()
            If Not aMessage Is Nothing Then
                aTransmissionOption = aMessage.TransmissionOption
                If aTransmissionOption Is Nothing Then
                    Exit Sub
                End If
                UtilServiceMessage.DebugMaintLog("MaintenanceMgr:MaintMessage():aTransmissionOption.AutoDelete:" & aTransmissionOption("AutoDelete"))
                If CBool(aTransmissionOption("AutoDelete")) = True Then
                    Dim tsTimeSpan As TimeSpan = Now.Subtract(aMessage.LogDate)
                    ' Example: AutoDeleteHour 2 and AutoDeleteMin 30 give 150 minutes, so a
                    ' message logged 151 minutes ago is deleted, while one logged 149 minutes ago
                    ' is kept.
                    Dim AutoDeleteTotalMin As Integer = aTransmissionOption("AutoDeleteHour") * 60 + aTransmissionOption("AutoDeleteMin")
                    UtilServiceMessage.DebugMaintLog("MaintenanceMgr:MaintMessage():tsTimeSpan:" & tsTimeSpan.TotalMinutes & " | aTransmissionOption.AutoDeleteTotalMin:" & AutoDeleteTotalMin)
                    If tsTimeSpan.TotalMinutes >= AutoDeleteTotalMin Then
                        DeleteMessage(aMessage.Oid)
                        UtilServiceMessage.DebugMaintLog("MaintenanceMgr:MaintMessage():Message Deleted " & aMessage.Oid)
                    End If

                End If
            End If
        Catch ex As Exception
            UtilServiceMessage.ErrMaintLog("MaintenanceMgr:MaintMessage():" & ex.Message)
        End Try
    End Sub

    Private Sub DeleteMessage(ByVal inListOid As String)
        aLogMgr.DeleteSMSOut(inListOid)
    End Sub

    Public Function IsDueForBackUp() As Boolean
        ' A due backup is still refused while LogMgr reports a pending SMS.
        If aLogMgr.IsDueForBackUp() And Not aLogMgr.HasPendingSMS() Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function BackUpFile() As String
        ' last_backup_dte is set only when LogMgr's result text contains this success phrase; any
        ' other result leaves it unchanged.
        If aLogMgr.BackUpFile().Contains("Database access file backup.") Then
            aSysConfigMgr.ExecSQL("UPDATE fl_dbserver SET last_backup_dte = NOW")
        End If
        Return True
    End Function
End Class
