' Stand-in for the fax engine's enums (DataTech.FaxManNet): error and status codes in the order
' UtilFM lists them; Log states 4 sent, 8 failed, 16 received as ElleVia's queries use them.
Namespace DataTech.FaxManNet

    Public Enum FaxError
        FE_OK
        FE_FAILED_CMD_ACK
        FE_NO_FAX_CLASS
        FE_INIT_MODEM_ERROR
        FE_BAD_FDIS
        FE_PER_FLID
        FE_BAD_DIAL
        FE_NO_CONNECT
        FE_BAD_CSI
        FE_BAD_DIS
        FE_SCRIPT_STATE_ERROR
        FE_BUSY_ERROR
        FE_NO_DIAL_TONE
        FE_BAD_RECV_CONNECT
        FE_CANCELED
        FE_BAD_PTS
        FE_ABNORMAL_FHNG
        FE_BAD_DCS
        FE_GENERAL_ERROR
        FE_INVALID_FAXFILE
        FE_BAD_DLL_VERSION
        FE_IO_TIMEOUT
        FE_NO_MPS_RESPONSE
        FE_NO_EOP_RESPONSE
        FE_NO_PTS_RESPONSE
        FE_NOTIFY_BADOPEN
        FE_KILLED_BY_ENGINE
        FE_NO_ANSWER
    End Enum

    Public Enum FaxStatus
        FS_ERROR
        FS_OK
        FS_INIT
        FS_WSEND
        FS_MODEM_INIT
        FS_DIALING
        FS_WAITCONNECT
        FS_CONN_RECVD
        FS_NEGOTIATE
        FS_WAIT_CSI
        FS_WAIT_DIS
        FS_SEND_DIS
        FS_WAIT_CONNECT
        FS_NEG_COMPLETE
        FS_PAGEDATA
        FS_ENDPAGE
        FS_PORTSHUT
        FS_ABORTING
        FS_COMPLETE
        FS_RECEIVE_INIT
        FS_RCV_WAITCALL
        FS_RCV_ANSWER
        FS_NEGOTIATING
        FS_RECEIVING
        FS_RECEIVE_PAGE
    End Enum

    ''' <summary>Where a fax stands: queued, waiting to retry, sent, failed or received.</summary>
    Public Enum FaxLog
        Queued = 1
        RecipientRetry = 2
        Sent = 4
        Failed = 8
        Received = 16
    End Enum

End Namespace
