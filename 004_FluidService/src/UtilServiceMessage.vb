' Funnels logging through one shared LogLib.Logger: the Err and Debug methods only pick a level
' tag and one of three log files from UtilServiceConstants. SetDebugMode is where the logger's
' debug flag is set and its path is pointed at the application folder. WriteEventLog writes to the
' Windows event log instead. AddErrorMessage and DeleteErrorMessages maintain the fl_sms_error
' table through their own AccessDB, setting its connection string on every call.
Imports mCoreLib.mdlJMail
Imports ZaltaVo

Public Module UtilServiceMessage

    Private aErrDB As New AccessDB
    Public aLogger As LogLib.Logger = New LogLib.Logger()

    Public Sub WriteEventLog(ByVal EvtLogMsg As String, ByVal LogType As EventLogEntryType)
        ' Uses a fixed source name and event id 9000. The source must already be registered, or
        ' the service account must be able to create it.
        System.Diagnostics.EventLog.WriteEntry("Fluid SMS System Message", EvtLogMsg, LogType, 9000)
    End Sub

    Public Sub SetDebugMode(ByVal value As Boolean)
        aLogger.DebugMode = value
        aLogger.LogPath = UtilServiceConstants.App_Path()
    End Sub

    Public Sub ErrLog(ByVal EvtLogMsg As String)
        aLogger.Info(EvtLogMsg, UtilServiceConstants.ERR, UtilServiceConstants.SYS_LOG)
    End Sub

    Public Sub ErrMaintLog(ByVal EvtLogMsg As String)
        aLogger.Info(EvtLogMsg, UtilServiceConstants.ERR, UtilServiceConstants.MAINT_LOG)
    End Sub

    Public Sub ErrPOPLog(ByVal EvtLogMsg As String)
        aLogger.Info(EvtLogMsg, UtilServiceConstants.ERR, UtilServiceConstants.POP3_LOG)
    End Sub
    Public Sub DebugMaintLog(ByVal EvtLogMsg As String)
        aLogger.Info(EvtLogMsg, UtilServiceConstants.INFO, UtilServiceConstants.MAINT_LOG)
    End Sub

    Public Sub DebugLog(ByVal EvtLogMsg As String)
        aLogger.Info(EvtLogMsg, UtilServiceConstants.INFO, UtilServiceConstants.SYS_LOG)
    End Sub

    Public Sub DebugPOPLog(ByVal EvtLogMsg As String)
        aLogger.Info(EvtLogMsg, UtilServiceConstants.INFO, UtilServiceConstants.POP3_LOG)
    End Sub

    Public Sub AddErrorMessage(ByVal err As String)
        aErrDB.SetConnStr(UtilConstants.ConfigDBConnStr)
        Dim dt As DataTable
        Dim dr As DataRow
        Dim strSQL As String
        strSQL = "SELECT * FROM fl_sms_error"
        dt = aErrDB.GetDT(strSQL)
        ' Only one row is kept: an existing first row is overwritten, otherwise a row is added, so
        ' the table holds the latest error.
        If (dt.Rows.Count > 0) Then
            dr = dt.Rows(0)
            dr("ErrorMessage") = err
            dr("ErrorDteTime") = Now()
        Else
            dr = dt.NewRow
            dr("ErrorMessage") = err
            dr("ErrorDteTime") = Now()
            dt.Rows.Add(dr)
        End If
        aErrDB.UpdateDT(dt)
    End Sub

    Public Sub DeleteErrorMessages()
        aErrDB.SetConnStr(UtilConstants.ConfigDBConnStr)
        Dim strSQL As String
        strSQL = "DELETE FROM fl_sms_error"
        aErrDB.ExecSQL(strSQL)
    End Sub

End Module
