''' <summary>
''' This interface defines a file monitor which is able to 
''' search and monitor a logfile. 
''' </summary>

Public Interface IFileMonitor
    Inherits IDisposable

    ''' <summary>
    ''' will be raised a new line is added to the logfile
    ''' </summary>
    Event FileMonitoringEvent(sender As Object, e As FileMonitoringEventArgs)


    ''' <summary>
    ''' Returns or Sets if the Monitoring of a process should 
    ''' be stopped.  This stop is actually a stop of the monitoring 
    ''' in the ProcessMonitor.
    ''' </summary>
    Property StopProcessMonitoring As Boolean


    ''' <summary>
    ''' The contract gives this string no format, default or validation, so an empty or Nothing
    ''' value is left to the implementation. Unlike StopProcessMonitoring, no summary ties it to
    ''' monitoring state, so callers should set it before StartMonitoring if an implementation reads
    ''' it there.
    ''' </summary>
    Property TCServerID As String

    ''' <summary>
    ''' starts to watch the given logfile for new lines.
    ''' Eventhandler will be triggered each time a new line is added.
    ''' </summary>
    ''' <param name="tailFromBeginning">True if reading the log file from the 
    ''' beginning and continue tailing.</param>
    ''' <param name="tailForceSeconds">Tail the file every n seconds in case 
    ''' the file is not continously written.</param>
    ''' <param name="fileWaitSearchTime_sec_p">time to search for the 
    ''' upcoming file start in seconds before stopping the monitoring job.
    ''' if -1, the searching continues until the monitoring job is stopped
    ''' </param>
    Sub StartMonitoring(Optional tailFromBeginning As Boolean = False,
                        Optional tailForceSeconds As Integer = 5000,
                        Optional fileWaitSearchTime_sec_p As Integer = -1,
                        Optional processToMonitorStartTime_p As DateTime = #12:00:00 AM# )


    ''' <summary>
    ''' Stops the file monitoring
    ''' </summary>
    Sub StopMonitoring()
End Interface
