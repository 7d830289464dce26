''' <summary>
''' Types of events.
''' </summary>
''' <remarks></remarks>
Public Enum EventTypeEnum
    ''' <summary>
    ''' Only the first member is set explicitly, and each later member takes the previous value plus
    ''' one, so ACIRsaLogMessage is 17.
    ''' </summary>
    ShowControl = 1
    EnableControl
    ControlText
    ACIRsaSetTip
    ACIRsaSetStatus
    ACIRsaTransfered
    ACIRsaTransferedExt
    ACIRsaLastStatus
    ACIRsaLastSend
    ACIRsaLastAttempt
    ACIRsaLastAttemptExt
    ACIRsaUpdateCredential
    ACIRsaReady
    ACIRsaExit
    ACIRsaStartDownload
    ACIRsaStartUpload
    ACIRsaLogMessage
End Enum
