Namespace ClientCommunication
''' <summary>
''' Numbered 0 to 8 in declaration order; both ends of a connection must use this same order.
''' </summary>
<Serializable()>
Public Enum PaketTyp
    Command
    HostInfo
    JobToExecute
    Message
    WaitTimeNew
    JobResults
    ErrorInformation
    KeepAlive
    JobServerStoped
End Enum

<Serializable()>
Public Enum Command

    ''' <summary>
    ''' CMD_OK is 0 and the others follow in order, matching the trailing comments:
    ''' CMD_SwitchToFinishAndReboot is 6 and CMD_END is 7.
    ''' </summary>
    CMD_OK

    ''' <summary>
    ''' gets send to get HostInfo
    ''' </summary>
    ''' <remarks></remarks>
    CMD_HostInfoRequest  ' = 1

    ''' <summary>
    ''' send the Log Archiv to Server
    ''' </summary>
    ''' <remarks></remarks>
    CMD_JobLogArchivSend

    ''' <summary>
    ''' only used for info
    ''' </summary>
    ''' <remarks></remarks>
    CMD_NoJobToSendAvailable

    CMD_JobServerGeneratesNewJob

    CMD_RebootJobClient
    CMD_SwitchToFinishAndReboot ' = 6

    CMD_END

End Enum


<Serializable()>
Public Enum FileType
    JobZip
    JobResults
    AdditionalFile1
    AdditionalFile2
    AdditionalFile3
End Enum
End Namespace
