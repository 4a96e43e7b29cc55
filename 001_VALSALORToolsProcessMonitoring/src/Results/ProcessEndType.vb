Namespace Results


''' <summary>
''' Enum with the status of a process or process moni
''' termination
''' </summary>
<Serializable()> Public Enum ProcessEndType
    ''' <summary>
    ''' Marked Serializable, so renumbering changes what stored values mean.
    ''' </summary>
    NoProcessFound = 0
    Normal = 1
    Terminated = 2
    StillRunning = 3
    ProcessMonitorStarted = 4
    ProcessFound = 5
End Enum
End Namespace
