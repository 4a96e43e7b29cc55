Namespace AbortConditionMonitoring


''' <summary>
''' Process monitor class to monitor a running process and 
''' signal a Trigger to the Caller as soon a given set of
''' conditions is met.  
''' </summary>
Public Interface IAbortConditionMonitor
    Inherits IDisposable


    ''' <summary>
    ''' Uses ProcessMonitoringStartedEventArgs, the same args type as
    ''' IProcessMonitor.ProcessMonitoringStarted, so one handler signature fits both events.
    ''' </summary>
    Event ProcessMonitoringStarted(sender As Object, e As ProcessMonitoringStartedEventArgs)
    ''' <summary>
    ''' StartMonitoringAsync monitors in its own thread, so handlers of this event should not rely
    ''' on running on the caller's thread.
    ''' </summary>
    Event AbortConditionMonitorTriggered(sender As Object, e As AbortConditionMonitorTriggeredEventArgs)


    ''' <summary>
    ''' Start the actual monitoring in an own thread, asynchronously. When a 
    ''' abort condition is met, then the AbortConditionMonitorTriggered event
    ''' is raised.
    ''' </summary>
    Sub StartMonitoringAsync()


    ''' <summary>
    ''' Stop the monitoring. 
    ''' </summary>
    Sub StopMonitoring()


    ''' <summary>
    ''' Returns the Status of the Monitoring Thread 
    ''' </summary>
    ReadOnly Property IsRunning As Boolean


    ''' <summary>
    ''' Returns True if an Abort Condition has been triggered
    ''' </summary>
    ReadOnly Property AbortConditionTriggered As Boolean


    ''' <summary>
    ''' Returns the the reason for the triggered abort condition, if 
    ''' an Abort Condition has been triggered. 
    ''' </summary>
    ReadOnly Property AbortReason As String


    ''' <summary>
    ''' list all active monitoring condition in a collection of strings
    ''' </summary>
    Function GetMonitorConditionsInfo() As List(Of String)

End Interface
End Namespace
