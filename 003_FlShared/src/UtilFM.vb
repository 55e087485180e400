Imports DataTech.FaxManNet
Imports QuaroRel

''' <summary>
''' Turns FaxMan enum values into the readable text used in logs and messages.
''' </summary>
Public Module UtilFM

    ''' <summary>
    ''' Any code not listed returns an empty string rather than throwing, so callers should
    ''' treat an empty string as an unknown code.
    ''' </summary>
    Public Function GetFMFaxError(ByVal inFaxError As DataTech.FaxManNet.FaxError) As String
        ' The result starts empty and the Select Case below has no Case Else, so any FaxError
        ' value without a matching Case reaches the return unchanged as an empty string.
        Dim aFMFaxError As String = ""
        ' Each Case tests one enum value, and Visual Basic runs only the first matching branch
        ' with no fall-through, so each code sets the text once.
        Select Case inFaxError
            ' FE_OK also returns text, so a non-empty result does not by itself mean the fax
            ' failed.
            Case FaxError.FE_OK
                aFMFaxError = "Fax was successful"

            Case FaxError.FE_FAILED_CMD_ACK
                aFMFaxError = "Failed Command Acknowledgement"

            Case FaxError.FE_NO_FAX_CLASS
                aFMFaxError = "Modem doesnt support fax classes"

            Case FaxError.FE_INIT_MODEM_ERROR
                aFMFaxError = "Error occurred initializing modem"

            Case FaxError.FE_BAD_FDIS
                aFMFaxError = "Bad FDIS command received"

            Case FaxError.FE_PER_FLID
                aFMFaxError = "Error setting FLID command"

            Case FaxError.FE_BAD_DIAL
                aFMFaxError = "Error when Dialing"

            ' This text is close to the FE_BAD_RECV_CONNECT text, so a log search on "connect"
            ' matches both. Use the enum value when the two cases must be told apart.
            Case FaxError.FE_NO_CONNECT
                aFMFaxError = "Failed to connect to remote fax device"

            Case FaxError.FE_BAD_CSI
                aFMFaxError = "Bad CSI from remote fax machine"

            Case FaxError.FE_BAD_DIS
                aFMFaxError = "Bad DIS from remote fax machine"

            Case FaxError.FE_SCRIPT_STATE_ERROR
                aFMFaxError = "Bad script state"

            ' Some of these texts end with a space, so trim them before comparing or joining.
            Case FaxError.FE_BUSY_ERROR
                ' For example, FE_BUSY_ERROR returns the 14-character text "Line was Busy ", and
                ' Trim turns it into the 13-character "Line was Busy".
                aFMFaxError = "Line was Busy "

            Case FaxError.FE_NO_DIAL_TONE
                aFMFaxError = "No Dialtone"

            Case FaxError.FE_BAD_RECV_CONNECT
                aFMFaxError = "Failed to connect with remote fax machine"

            Case FaxError.FE_CANCELED
                aFMFaxError = "Fax was cancelled"

            Case FaxError.FE_BAD_PTS
                aFMFaxError = "Bad PTS from remote fax machine"

            Case FaxError.FE_ABNORMAL_FHNG
                aFMFaxError = "Bad FHNG from modem"

            Case FaxError.FE_BAD_DCS
                aFMFaxError = "Bad DCS from remote fax machine"

            Case FaxError.FE_GENERAL_ERROR
                aFMFaxError = "General Error"

            Case FaxError.FE_INVALID_FAXFILE
                aFMFaxError = "Invalid Faxfile(s) specified with fax"

            Case FaxError.FE_BAD_DLL_VERSION
                aFMFaxError = "Bad DLL Interface version"

            Case FaxError.FE_IO_TIMEOUT
                aFMFaxError = "Timeout occurred communicating with modem "

            Case FaxError.FE_NO_MPS_RESPONSE
                ' The retry count here is fixed text only. Nothing in this function counts or
                ' checks how many times the signal was sent.
                aFMFaxError = "No Respnse to MPS signal repeated 3 times"

            Case FaxError.FE_NO_EOP_RESPONSE
                aFMFaxError = "No Respnse to EOP signal repeated 3 times"

            Case FaxError.FE_NO_PTS_RESPONSE
                ' This text speaks of training rather than PTS, so a text search for "PTS" finds
                ' only FE_BAD_PTS and not this code.
                aFMFaxError = "Failed to Train with remote fax machine"

            Case FaxError.FE_NOTIFY_BADOPEN
                aFMFaxError = "Failed to open COMM port"

            Case FaxError.FE_KILLED_BY_ENGINE
                aFMFaxError = "Fax job was killed by fax engine"

            Case FaxError.FE_NO_ANSWER
                aFMFaxError = "Remote fax did not answer "

        End Select
        ' The function has a single exit point, so a new code needs only a new Case added above
        ' End Select.
        Return aFMFaxError
    End Function

    ''' <summary>
    ''' Any status not listed returns an empty string, and nothing is thrown.
    ''' </summary>
    Public Function GetFMFaxStatus(ByVal inFaxStatus As DataTech.FaxManNet.FaxStatus) As String
        ' This follows the same pattern as GetFMFaxError: it starts empty, has no Case Else, and
        ' returns whatever the matching branch assigns.
        Dim aFMFaxStatus As String = ""

        Select Case inFaxStatus
            Case FaxStatus.FS_ERROR
                aFMFaxStatus = "An Error ocurred during sending or receiving"

            ' This text covers both sending and receiving, so it cannot show which direction the
            ' job ran. The caller must track that itself.
            Case FaxStatus.FS_OK
                aFMFaxStatus = "Fax was sent or received OK"

            Case FaxStatus.FS_INIT
                aFMFaxStatus = "Initializing Modem"

            Case FaxStatus.FS_WSEND
                aFMFaxStatus = "Waiting to start sending"

            Case FaxStatus.FS_MODEM_INIT
                aFMFaxStatus = "Sending Init string to modem"

            Case FaxStatus.FS_DIALING
                aFMFaxStatus = "Dialing"

            ' FS_WAITCONNECT and FS_WAIT_CONNECT return the same text, so the message alone
            ' cannot tell them apart.
            Case FaxStatus.FS_WAITCONNECT
                aFMFaxStatus = "Waiting for Connect"

            Case FaxStatus.FS_CONN_RECVD
                aFMFaxStatus = "Received Connect"

            ' FS_NEGOTIATE gives plain "Negotiating", while FS_NEGOTIATING further down names
            ' receive parameters. Their similar names lead to different texts.
            Case FaxStatus.FS_NEGOTIATE
                aFMFaxStatus = "Negotiating"

            Case FaxStatus.FS_WAIT_CSI
                aFMFaxStatus = "Waiting for the CSI"

            Case FaxStatus.FS_WAIT_DIS
                aFMFaxStatus = "Waiting for the DIS"

            Case FaxStatus.FS_SEND_DIS
                aFMFaxStatus = "Sending the DIS"

            ' This text is identical to the FS_WAITCONNECT text, so keep both in step if one
            ' changes.
            Case FaxStatus.FS_WAIT_CONNECT
                aFMFaxStatus = "Waiting for Connect"

            Case FaxStatus.FS_NEG_COMPLETE
                aFMFaxStatus = "Negotiation complete"

            Case FaxStatus.FS_PAGEDATA
                ' This text always says sending. Receive-side page transfer is reported by
                ' FS_RECEIVING as "Receiving page data".
                aFMFaxStatus = "Sending page data"

            Case FaxStatus.FS_ENDPAGE
                aFMFaxStatus = "End of Page"

            Case FaxStatus.FS_PORTSHUT
                aFMFaxStatus = "Port Shut"

            Case FaxStatus.FS_ABORTING
                aFMFaxStatus = "Fax is being aborted"

            ' The FS_OK text above also describes a finished job, so callers that detect the end
            ' of a job by its message need to check both texts.
            Case FaxStatus.FS_COMPLETE
                aFMFaxStatus = "Fax is complete"

            ' The statuses from here to the end of the Select mention receiving, calls or
            ' answering in their texts, which separates them from the send-side texts above.
            Case FaxStatus.FS_RECEIVE_INIT
                aFMFaxStatus = "Initializing modem for receive"

            Case FaxStatus.FS_RCV_WAITCALL
                aFMFaxStatus = "Waiting for call"

            Case FaxStatus.FS_RCV_ANSWER
                aFMFaxStatus = "Answering call"

            Case FaxStatus.FS_NEGOTIATING
                aFMFaxStatus = "Negotiating receive parameters"

            Case FaxStatus.FS_RECEIVING
                aFMFaxStatus = "Receiving page data"

            Case FaxStatus.FS_RECEIVE_PAGE
                aFMFaxStatus = "End of received page"

        End Select
        ' A caller that joins these texts into one log line should guard against the empty result,
        ' or the output will contain blank gaps.
        Return aFMFaxStatus
    End Function

End Module
