''' <summary>
''' Holds the service's shared state and the work done on each timer tick. StartConnectThread hands
''' each startup modem to FluidConnect. ProcessMsgThread fetches one outgoing message, checks its
''' sender and transmission option, picks a modem by the option's SendMethod and passes both to
''' FluidConnect.ProcessMsg. When no message is returned, it instead gives every listed modem to
''' FluidConnect.ReceiveMsg. FluidConnect takes its inputs through its cModemProfile and cMessage
''' fields, so these must be set before each StartConnect, ProcessMsg or ReceiveMsg call.
''' RemarkUpdate and UpdateUsedCredit write results back to the log and config databases.
''' </summary>
Module FluidMgr

    Public objSMS As New mCore.SMS

    Public aFluidConfigDB As New ZaltaVo.AccessDB
    Public aLogDB As New ZaltaVo.ConfigDB
    Public aMaintLogDB As New ZaltaVo.ConfigDB
    Public aModemMgr As New ZaltaVo.ModemMgr
    Public aModemProfile As ZaltaVo.ModemProfile
    Public aValidation As Validation
    Private aMessage As Message
    Private aModemList As Collection
    Public aTransmissionMgr As New TransmissionMgr

    ''' <summary>
    ''' Oid of the modem last chosen by rotation (SendMethod 2); 0 makes the next lookup start from
    ''' the beginning.
    ''' </summary>
    Public lastModemOid As Integer = 0

    Public lastoid As Long = 0
    Public lasttransoid As Long = 0

    Public Sub StartConnectThread()
        Try

            aModemList = aModemMgr.GetModemList
            UtilServiceMessage.DebugLog("StartConnectThread:Getting Modems List:" & aModemList.Count)
            For Each aModem As ZaltaVo.ModemProfile In aModemList

                UtilServiceMessage.DebugLog("StartConnectThread:aModem.IsEngaged:" & aModem.IsEngaged & ":aModem.ConnectStartUp:" & aModem.ConnectStartUp)
                ' Only modems flagged to connect at startup and not already engaged are taken, and
                ' each is marked engaged before FluidConnect starts with it.
                If aModem.ConnectStartUp = True And aModem.IsEngaged = False Then
                    aModem.IsEngaged = True
                    UtilServiceMessage.DebugLog("StartConnectThread:aModem.Port:" & aModem.Port)
                    UtilServiceMessage.DebugLog("StartConnectThread:aModemProfile.ModemActive" & aModem.ModemActive)
                    ' FluidConnect reads the modem from this shared field, so it has to be
                    ' assigned before StartConnect is called.
                    FluidConnect.cModemProfile = aModem
                    FluidConnect.StartConnect()
                End If

            Next
            aModemList = Nothing

        Catch ex As Exception
            UtilServiceMessage.ErrLog("StartConnectThread:Exception" & ex.Message)
        End Try
    End Sub

    Public Sub ProcessMsgThread()
        Dim aModem As New ZaltaVo.ModemProfile
        Try
            aMessage = aTransmissionMgr.GetTransmissionMessage()
            If Not aMessage Is Nothing Then
                ' A sender that fails validation, or a message with no transmission option, is
                ' marked FAILURE with a remark in fl_smsout and not sent in this call.
                If aValidation.IsUserValid(Trim(aMessage.Sender)) = False Then
                    RemarkUpdate("FAILURE", "Error:Invalid User Email Address.", aMessage)
                    aModem.IsEngaged = False
                    Exit Sub

                End If

                Dim atransmissionoption As DataRow
                atransmissionoption = aMessage.TransmissionOption
                If atransmissionoption Is Nothing Then
                    RemarkUpdate("FAILURE", "Error:No Transmission Profile Assigned.", aMessage)
                    aModem.IsEngaged = False
                    Exit Sub
                End If

                ' SendMethod picks the modem: 1 asks ModemMgr for the priority modem, 2 rotates
                ' through the modems, and 3 uses the modem oid stored in the option's SendModem
                ' column.
                Select Case CInt(atransmissionoption("SendMethod"))
                    Case 1
                        aModem = aModemMgr.GetPriorityModem()
                        UtilServiceMessage.DebugLog("ProcessMsgThread:Priority")
                    Case 2
                        ' Rotation asks for the modem after lastModemOid. Oid 0 means the end
                        ' was passed, so the search restarts from 0 to wrap around. The chosen oid
                        ' is kept for the next call.
                        aModem = aModemMgr.GetNextModem(lastModemOid)
                        ' If lastModemOid belongs to the last modem, the first lookup yields oid
                        ' 0, so the search is repeated from 0 and returns the first modem, say oid
                        ' 3, which then becomes lastModemOid.
                        If aModem.oid = 0 Then
                            lastModemOid = 0
                            aModem = aModemMgr.GetNextModem(lastModemOid)
                        End If
                        lastModemOid = aModem.oid
                        UtilServiceMessage.DebugLog("ProcessMsgThread:Rotation")
                    Case 3
                        aModem = aModemMgr.GetModem(CInt(atransmissionoption("SendModem")))
                        UtilServiceMessage.DebugLog("ProcessMsgThread:Designation")
                End Select

                UtilServiceMessage.DebugLog("ProcessMsgThread:aModemActive:" & aModem.ModemActive)
                ' The message is handed on only when the chosen modem is not engaged; otherwise
                ' nothing is sent with it in this call.
                If aModem.IsEngaged = False Then
                    aModem.IsEngaged = True
                    FluidConnect.cMessage = aMessage
                    FluidConnect.cModemProfile = aModem
                    FluidConnect.ProcessMsg()
                End If
            Else
                ' With no message to send, each modem in the list is given to
                ' FluidConnect.ReceiveMsg in turn on this same thread.
                aModemList = aModemMgr.GetModemList
                For Each ltaModem As ZaltaVo.ModemProfile In aModemList
                    FluidConnect.cModemProfile = ltaModem
                    FluidConnect.ReceiveMsg()
                Next
            End If
        Catch ex As Exception
            ' Exceptions are logged instead of rethrown, so they do not escape into the timer
            ' callback that calls this method.
            UtilServiceMessage.ErrLog("ProcessMsgThread:Exception" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Updates the message's fl_smsout row. Single quotes in status and remark are doubled so they
    ''' stay inside the SQL string literals, and the transmission option's oid is also stored when
    ''' the message has one.
    ''' </summary>
    Public Sub RemarkUpdate(ByVal status As String, ByVal remark As String, ByVal aMessage As Message)
        Dim sqlupdate As String
        sqlupdate = ""
        If Not aMessage.TransmissionOption Is Nothing Then

            sqlupdate = "UPDATE fl_smsout SET Status = '" & Replace(status, "'", "''") & "', remark = '" & Replace(remark, "'", "''") & "', TransmissionOid = " & aMessage.TransmissionOption("oid") & " WHERE oid = " & aMessage.Oid
        Else

            sqlupdate = "UPDATE fl_smsout SET Status = '" & Replace(status, "'", "''") & "', remark = '" & Replace(remark, "'", "''") & "' WHERE oid = " & aMessage.Oid

        End If
        aLogDB.aDB.ExecSQL(sqlupdate)
    End Sub

    Public Sub UpdateUsedCredit(ByVal useremail As String)
        ' Adds one to used_credit on the fl_user row whose email matches, after doubling quotes in
        ' the address; if no row matches, nothing changes.
        aFluidConfigDB.ExecSQL("UPDATE fl_user SET used_credit = used_credit + 1 WHERE email = '" & Replace(useremail, "'", "''") & "'")
    End Sub

End Module
