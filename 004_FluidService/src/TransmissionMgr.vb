' Moves outbound rows of fl_smsout through their life cycle. GetTransmissionMessage loads the next
' PENDING row with an empty TransMode, past the shared FluidMgr.lasttransoid cursor, into a
' Message. After sending, UpdateTransmission rereads that row, decides its new status with retry
' counting, writes it back and lets ProcessAction update credit and send reports.
' GetMaintenanceMessage walks finished rows with FluidMgr.lastoid, and HasDeleteMessage feeds
' DeleteMessage the finished rows old enough to purge. The fields dt, dr and aMessage carry state
' between calls, so PopulateMessage and PopulateMessageRow act on whatever row the last query left
' in dr.
Imports ZaltaVo

Friend Class TransmissionMgr

    ' Summary: Updates the message table after processing for any error 
    ' Module Attached With: Independent Transmission job
    '
    Private dt As DataTable
    Private dr As DataRow
    Private aMessage As Message
    Private aTransmissionOption As TransmissionOption
    Private aTransmissionOptionMgr As TransmissionOptionMgr = New TransmissionOptionMgr
    Private aPOPMgr As POPMgr = New POPMgr
    Private aDeleteList As Collection
    Private Const SUCCESS_MSG As String = "SUCCESS"
    Private Const FAILURE_MSG As String = "FAILURE"
    Private Const PENDING_MSG As String = "PENDING"
    Private Const NOTUSE_MSG As String = "NOT USE"
    Private Const TRANS_REPORT As String = " Transmission Report"

    ''' <summary>
    ''' Collects oids of finished rows for the sender's transmission option whose LogDate is more
    ''' than AutoDeleteMin minutes old ('n' is the minute interval of DateAdd). With AutoDeleteMin
    ''' 30, a row logged at 10:00 qualifies after 10:30. The list is created before the query runs,
    ''' so a failed query is logged and an empty collection is returned.
    ''' </summary>
    Public Function HasDeleteMessage(ByVal aSenderHash As Hashtable) As Collection
        Dim strSQL As String = "SELECT oid FROM fl_smsout WHERE status in ('SUCCESS','FAILURE','INVALID_USER','NOT USE') and TransmissionOid = " & aSenderHash("transmission_option_oid") & " and Now() > DateAdd('n'," & _
                aSenderHash("AutoDeleteMin") & ",logdate);"
        Try
            aDeleteList = New Collection
            dt = FluidMgr.aLogDB.aDB.GetDT(strSQL)
            For Each dr In dt.Rows
                aDeleteList.Add(dr("oid"))
            Next
        Catch ex As Exception
            UtilServiceMessage.ErrLog("TransmissionMgr:HasDeleteMessage():" & ex.Message & " | " & strSQL)
        End Try
        Return aDeleteList
    End Function

    ''' <summary>
    ''' Issues one DELETE per oid. An error stops the loop, so the remaining rows stay until a later
    ''' run, and the failing statement is logged.
    ''' </summary>
    Public Sub DeleteMessage(ByVal aDeleteList As Collection)
        Dim strSQL As String = "DELETE FROM fl_smsout WHERE oid = "
        Dim strMsgNo As String
        Try
            For Each strMsgNo In aDeleteList
                strSQL = "DELETE FROM fl_smsout WHERE oid = " & strMsgNo
                UtilServiceMessage.DebugMaintLog("Message " & strMsgNo & "is deleted")
                FluidMgr.aLogDB.aDB.ExecSQL(strSQL)
            Next
        Catch ex As Exception
            UtilServiceMessage.ErrLog("TransmissionMgr:DeleteMessage():" & ex.Message & " | " & strSQL)
        End Try
    End Sub

    Public Function GetTransmissionMessage() As Message
        Dim strSQL As String
        ' The oid > cursor condition makes successive calls step forward through pending rows
        ' instead of returning the same one again.
        strSQL = "SELECT * FROM fl_smsout WHERE Status = 'PENDING' and (TransMode = '' or TransMode is null) and oid > " & FluidMgr.lasttransoid
        Try
            dt = FluidMgr.aLogDB.aDB.GetDT(strSQL)
            If (dt.Rows.Count > 0) Then
                UtilServiceMessage.DebugLog("TransmissionMgr:GetTransmissionMessage():row Count:" & dt.Rows.Count)
                aMessage = New Message
                dr = dt.Rows(0)
                ' PopulateMessage moves both cursors to this row's oid, so the next call starts
                ' after it.
                PopulateMessage()
                dr.BeginEdit()
                dr("TransMode") = "A"
                dr.CancelEdit()
                FluidMgr.aLogDB.aDB.UpdateDT(dt)
                Return aMessage
            Else
                ' Once nothing is left past the cursor, it resets to 0. The next call then rescans
                ' from the start and picks up rows that UpdateTransmission set back to PENDING.
                FluidMgr.lasttransoid = 0
            End If
        Catch ex As Exception
            UtilServiceMessage.ErrLog("TransmissionMgr:GetTransmissionMessage():" & ex.Message)
        End Try
        Return Nothing
    End Function

    Public Function GetMaintenanceMessage() As Message
        Dim strSQL As String
        ' Reads through the maintenance database connection with the separate lastoid cursor; no
        ' row is changed here.
        strSQL = "SELECT * FROM fl_smsout WHERE Status in ('SUCCESS','FAILURE','INVALID_USER','NOT USE') and oid > " & FluidMgr.lastoid
        Try
            dt = FluidMgr.aMaintLogDB.aDB.GetDT(strSQL)
            UtilServiceMessage.DebugMaintLog("TransmissionMgr:GetMaintenanceMessage():MessageCount:" & dt.Rows.Count)
            If (dt.Rows.Count > 0) Then
                aMessage = New Message
                dr = dt.Rows(0)
                PopulateMessage()
                Return aMessage
            Else
                FluidMgr.lastoid = 0
            End If
        Catch ex As Exception
            UtilServiceMessage.ErrMaintLog("TransmissionMgr:GetMaintenanceMessage():" & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Rereads the row by oid so the update applies to current data. If the row is gone, nothing is
    ''' written and no action is taken.
    ''' </summary>
    Public Sub UpdateTransmission(ByVal aMessage As Message)
        Dim strSQL As String = "SELECT * FROM fl_smsout WHERE oid = " & aMessage.Oid
        Try
            dt = FluidMgr.aLogDB.aDB.GetDT(strSQL)
            If (dt.Rows.Count > 0) Then
                dr = dt.Rows(0)
                dr.BeginEdit()
                ' A clean send is SUCCESS, or NOT USE when Remark holds the no-SMS-configured
                ' text. A failed send goes back to PENDING while Retries is below FailureRetries,
                ' otherwise it becomes FAILURE. With FailureRetries 3, the stored Retries go 1, 2,
                ' 3 and the fourth failure becomes FAILURE, so there are four attempts in all.
                If (aMessage.NoError) Then
                    If (aMessage.Remark.Contains("No SMS Send Configure in Transmission Option.")) Then
                        aMessage.Status = NOTUSE_MSG
                    Else
                        aMessage.Status = SUCCESS_MSG
                    End If
                Else
                    If (aMessage.Retries < aMessage.TransmissionOption("FailureRetries")) Then
                        aMessage.Status = PENDING_MSG
                        aMessage.Retries += 1
                    Else
                        aMessage.Status = FAILURE_MSG
                    End If
                End If
                ' Runs between BeginEdit and EndEdit on the shared dr, which still holds this
                ' message's row from the query above.
                PopulateMessageRow(aMessage)
                dr.EndEdit()

                FluidMgr.aLogDB.aDB.UpdateDT(dt)
                UtilServiceMessage.DebugLog("TransmissionMgr:UpdateTransmission():Transmission Update in Database. Latest Status:" & aMessage.Status)
                ' Runs only after UpdateDT returned, so credit updates and report emails follow a
                ' status that is already saved.
                ProcessAction(aMessage)
            End If
        Catch ex As Exception
            UtilServiceMessage.ErrLog("TransmissionMgr:UpdateTransmission():" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Acts only on the two final outcomes. SUCCESS updates the sender's used credit, then mails a
    ''' success report if the option asks for one. FAILURE may mail a failure report and, when
    ''' SendFailToServer is set, forwards the message and records the routing in its remark. PENDING
    ''' and NOT USE do nothing here.
    ''' </summary>
    Private Sub ProcessAction(ByVal aMessage As Message)
        If (aMessage.Status = SUCCESS_MSG) Then
            'Update User Credit
            FluidMgr.UpdateUsedCredit(aMessage.Sender)
            If (aMessage.TransmissionOption("SuccessTransReport")) Then
                UtilServiceMessage.DebugLog("TransmissionMgr:ProcessAction():Process Success Transmission.")
                FluidMgr.aValidation.SendEmail(aMessage.Sender, aMessage.Sender, "SUCCESS Transmission Report", aMessage.Remark & vbCrLf & "Content: " & aMessage.ProcessedMessage, _
                        aMessage.TransmissionOption("SuccessTransReportMSvrOid"))
            End If
        ElseIf (aMessage.Status = FAILURE_MSG) Then
            UtilServiceMessage.DebugLog("TransmissionMgr:ProcessAction():FailureTransReport:" & aMessage.TransmissionOption("FailureTransReport"))
            If (aMessage.TransmissionOption("FailureTransReport")) Then
                FluidMgr.aValidation.SendEmail(aMessage.Sender, aMessage.Sender, "FAILURE Transmission Report", aMessage.Remark & vbCrLf & "Content: " & aMessage.ProcessedMessage, _
                        aMessage.TransmissionOption("FailureTransReportMSvrOid"))
            End If
            UtilServiceMessage.DebugLog("TransmissionMgr:ProcessAction():SendFailToServer:" & aMessage.TransmissionOption("SendFailToServer"))
            If (aMessage.TransmissionOption("SendFailToServer")) Then
                FluidMgr.aValidation.SendTransEmail(aMessage)
                FluidMgr.RemarkUpdate(FAILURE_MSG, "Routed to Failure Server", aMessage)
            End If
        End If
    End Sub

    Private Sub PopulateMessageRow(ByVal aMessage As Message)
        dr("Retries") = aMessage.Retries
        dr("Remark") = UtilServiceConstants.FixNull(aMessage.Remark)
        dr("UpdateDate") = Now()
        dr("ProcessedRecipient") = aMessage.ProcessedRecipient
        dr("ProcessedSubject") = aMessage.ProcessedSubject
        dr("ProcessedMessage") = aMessage.ProcessedMessage
        dr("Status") = aMessage.Status
        ' Clearing TransMode lets a row set back to PENDING match GetTransmissionMessage's filter
        ' again.
        dr("TransMode") = ""
        ' Storing the option's oid makes later loads of this row take the lookup-by-oid branch in
        ' PopulateMessage.
        dr("TransmissionOid") = aMessage.TransmissionOption("oid")
    End Sub

    Private Sub PopulateMessage()
        ' Both cursors are set from any loaded row, so each getter also moves the other's cursor.
        FluidMgr.lasttransoid = dr("oid")
        FluidMgr.lastoid = dr("oid")
        aMessage.Oid = dr("oid")
        aMessage.BodyMessage = UtilServiceConstants.FixNull(dr("Message"))
        aMessage.LogDate = dr("LogDate")
        aMessage.Charset = UtilServiceConstants.FixNull(dr("Charset"))
        aMessage.Recipient = UtilServiceConstants.FixNull(dr("Recipient"))
        aMessage.EmailTo = UtilServiceConstants.FixNull(dr("EmailTo"))
        aMessage.EmailCc = UtilServiceConstants.FixNull(dr("EmailCc"))
        aMessage.EmailBcc = UtilServiceConstants.FixNull(dr("EmailBcc"))
        aMessage.Remark = UtilServiceConstants.FixNull(dr("Remark"))
        aMessage.Retries = dr("Retries")
        aMessage.Subject = UtilServiceConstants.FixNull(dr("Subject"))
        aMessage.Sender = UtilServiceConstants.FixNull(dr("Sender"))
        aMessage.Status = UtilServiceConstants.FixNull(dr("Status"))
        aMessage.MimeMessage = UtilServiceConstants.FixNull(dr("Mimemessage"))
        aMessage.TransMode = UtilServiceConstants.FixNull(dr("TransMode"))
        aMessage.UpdateDate = dr("UpdateDate")
        aMessage.TransmissionOptionOid = UtilCommon.FixNullInteger(dr("TransmissionOid"))
        ' A TransmissionOid of 0 means the row has no option yet, so one is found by sender. For a
        ' stored oid with no matching option row, TransmissionOption is left unset.
        If (aMessage.TransmissionOptionOid = 0) Then
            aMessage.TransmissionOption = aTransmissionOptionMgr.GetTransmissionOption(dr("Sender"))
        Else
            Dim optionDt As DataTable = aTransmissionOptionMgr.GetTransmissionOptionByOid(aMessage.TransmissionOptionOid)
            If (optionDt.Rows.Count() > 0) Then
                aMessage.TransmissionOption = optionDt.Rows(0)
            End If
        End If
    End Sub

End Class
