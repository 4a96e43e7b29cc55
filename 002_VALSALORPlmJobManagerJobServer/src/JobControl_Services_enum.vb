''' <summary>
''' Members after Inital take powers of two, so they can be ORed together even though the type has
''' no Flags attribute.
''' </summary>
Public Enum JobControl_Services_enum
    Inital = 0
    JobsStop = 1
    JobsReceiveOnly = 2
    JobsReceiveSend = 4
    NotOnThisComputer = 8
    zzResetGuiColor = 16
End Enum
