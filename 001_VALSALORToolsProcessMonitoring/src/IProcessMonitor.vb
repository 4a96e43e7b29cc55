Imports VALSALOR.Tools.ProcessMonitoring.Configuration
Imports VALSALOR.Tools.ProcessMonitoring.Results
Imports VALSALOR.Tools.ProcessMonitoring.ProcessLocation
Imports System.Diagnostics
Imports VALSALOR.Tools.ProcessMonitoring.AbortConditionMonitoring


''' <summary>
''' A Process Monitor Class monitors a process given by and a Process Specification.
''' If the processes is not running, it waits for the Process to start. 
''' If it has started, it watches if processes meed anyterminations conditions. 
''' If terinations conditions are met, it terminates a process or sub-processes.
''' </summary>
Public Interface IProcessMonitor


    Event SearchingForProcess(sender As Object, e As SearchingForProcessEventArgs)
    Event ProcessLocated(sender As Object, e As ProcessLocatedEventArgs)
    ''' <summary>
    ''' Same name and args type as the event on IAbortConditionMonitor, so a monitor's notification
    ''' can be re-raised here unchanged.
    ''' </summary>
    Event ProcessMonitoringStarted(sender As Object, e As ProcessMonitoringStartedEventArgs)
    Event ProcessMonitoringLoop(sender As Object, e As ProcessMonitoringLoopEventArgs)
    ''' <summary>
    ''' Matches IAbortConditionMonitor.AbortConditionMonitorTriggered, so the trigger can be
    ''' forwarded as is.
    ''' </summary>
    Event AbortConditionMonitorTriggered(sender As Object, e As AbortConditionMonitorTriggeredEventArgs)
    Event KillingProcess(sender As Object, e As KillingProcessEventArgs)


    ''' <summary>
    ''' fileMonitor_p is ByRef, so Run may replace the caller's reference. Read the variable again
    ''' after Run returns instead of keeping an earlier copy.
    ''' </summary>
    Function Run(monitoringSettings As MonitoringSettings,
                 ByRef fileMonitor_p As IFileMonitor,
                 Optional SaveResultsToFile_DPNE_p As String = "") As ProcessMonitoringResults


    ''' <summary>
    ''' Returns the Process Information of the 
    ''' monitored process
    ''' </summary>
    ReadOnly Property MonitoredProcessInfo As Process


    ''' <summary>
    ''' returns the monitor conditions in a list of text lines
    ''' </summary>
    ReadOnly Property MonitorConditionsInfo As List(Of String)


End Interface
