Imports ZaltaVo

''' <summary>
''' The SMS send and receive core. FluidMgr sets cModemProfile (and cMessage for ProcessMsg) just
''' before each call. All modems share FluidMgr.objSMS, which is moved to the profile's port when needed.
''' </summary>
Module FluidConnect

    Public cModemProfile As ModemProfile
    Public cMessage As Message

    ''' <summary>
    ''' Connects the modem and stores the outcome in its ModemStatus.
    ''' </summary>
    Public Sub StartConnect()
        Try
            Connect()
            cModemProfile.ModemStatus = cModemProfile.Port & UtilConstants.CCONNECT_OK
        Catch ex As Exception
            UtilServiceMessage.ErrLog("FluidConnect:StartConnect():" & ex.Message)
            cModemProfile.ModemStatus = cModemProfile.Port & UtilConstants.CNO_CONNECTION
        End Try
        FluidMgr.aModemMgr.UpdateModem(cModemProfile)
        cModemProfile.IsEngaged = False
    End Sub

    ''' <summary>
    ''' Sends cMessage as its transmission option says: SMS through the modem, e-mail, copies to the
    ''' route users. A retry waits RetryHour/RetryMin after the last attempt. The result goes to
    ''' TransmissionMgr.UpdateTransmission, which sets the status and sends the reports.
    ''' </summary>
    Public Sub ProcessMsg()
        Dim aOption As DataRow = cMessage.TransmissionOption
        Try
            If cMessage.Retries > 0 AndAlso Now < cMessage.UpdateDate.AddHours(UtilCommon.FixNullInteger(aOption("RetryHour"))).AddMinutes(UtilCommon.FixNullInteger(aOption("RetryMin"))) Then
                cModemProfile.IsEngaged = False
                Exit Sub
            End If
            cMessage.User = cMessage.LicUser
            cMessage.ProcessRecipient()
            cMessage.ProcessSubject()
            cMessage.ProcessBodyMessage()
            If FluidMgr.aValidation.IsCreditExceeded(cMessage.Sender) Then Throw New Exception("Credit exceeded.")
            If CBool(aOption("SendSMS")) Then
                Connect()
                FluidMgr.objSMS.SendSMS(cMessage.ProcessedRecipient, cMessage.ProcessedMessage)
                cMessage.Remark = "SMS sent through " & cModemProfile.Port & "."
            Else
                cMessage.Remark = "No SMS Send Configure in Transmission Option."
            End If
            If CBool(aOption("SendEmail")) Then FluidMgr.aValidation.SendTransEmail(cMessage)
            If CBool(aOption("RouteUserChk")) And UtilServiceConstants.FixNull(aOption("RouteUser")) <> "" Then
                Dim aSender As User = cMessage.User
                Dim aUserMgr As New UserMgr
                For Each aRow As DataRow In aUserMgr.GetUsersOidStr(aOption("RouteUser"), False).Rows
                    cMessage.RouteUserEmail = aRow("email")
                    cMessage.User = aUserMgr.GetUser(CStr(aRow("oid")))
                    FluidMgr.aValidation.SendTransEmail(cMessage)
                Next
                cMessage.RouteUserEmail = ""
                cMessage.User = aSender
            End If
            cMessage.NoError = True
        Catch ex As Exception
            UtilServiceMessage.ErrLog("FluidConnect:ProcessMsg():" & ex.Message)
            cMessage.NoError = False
            cMessage.Remark = "Error:" & ex.Message
        End Try
        FluidMgr.aTransmissionMgr.UpdateTransmission(cMessage)
        cModemProfile.IsEngaged = False
    End Sub

    ''' <summary>
    ''' Reads the modem's inbox into fl_smsin, where the incoming filters queue the routed SMS. Each SMS
    ''' is then mailed to the users to notify and answered, as the receive option says, and deleted
    ''' from the modem.
    ''' </summary>
    Public Sub ReceiveMsg()
        If Not cModemProfile.ModemActive Then Exit Sub
        Try
            Connect()
            With FluidMgr.objSMS.Inbox
                .Refresh()
                If .Count = 0 Then Exit Sub
                Call New ReceiveMgr().RecordReceiveMessage(cModemProfile.Port)
                Dim aReceiveOption As ReceiveOption = New ReceiveOptionMgr().GetReceiveOption()
                For i As Integer = 1 To .Count
                    If aReceiveOption.RouteIncoming Then FluidMgr.aValidation.SendRcvEmail("SMS from " & .Message(i).Phone, .Message(i).Text, aReceiveOption.IncomingUserList)
                    If aReceiveOption.AutoReplySMS Then FluidMgr.objSMS.SendSMS(.Message(i).Phone, aReceiveOption.AutoReplyText)
                    .Delete(i)
                Next
            End With
        Catch ex As Exception
            UtilServiceMessage.ErrLog("FluidConnect:ReceiveMsg():" & ex.Message)
        End Try
    End Sub

    Private Sub Connect()
        If Not cModemProfile.ModemActive Then Throw New Exception("Modem " & cModemProfile.Port & " is not active.")
        With FluidMgr.objSMS
            If .IsConnected And .Port = cModemProfile.Port Then Exit Sub
            .Disconnect()
            .Port = cModemProfile.Port
            .BaudRate = cModemProfile.BaudRate
            .DataBits = cModemProfile.DataBits
            .Parity = cModemProfile.Parity
            .StopBits = cModemProfile.StopBits
            .FlowControl = cModemProfile.FlowControl
            .PIN = cModemProfile.Pin
            .Connect()
        End With
    End Sub

End Module
