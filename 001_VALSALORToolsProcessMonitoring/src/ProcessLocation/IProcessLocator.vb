Imports System.Diagnostics


Namespace ProcessLocation
''' <summary>
''' Interface Definition for Process Locator classes  
''' </summary>
Public Interface IProcessLocator
    ''' <summary>
    ''' The untimed FindProcess overload waits without limit, so this event is how a caller observes
    ''' a wait that has not ended.
    ''' </summary>
    Event WaitingForUpcomingProcess(sender As Object, e As WaitingForUpcomingProcessEventArgs)
    ''' <summary>
    ''' Shares ProcessLocatedEventArgs with IProcessMonitor.ProcessLocated, so it can be re-raised
    ''' as is.
    ''' </summary>
    Event ProcessLocated(sender As Object, e As ProcessLocatedEventArgs)



    ''' <summary>
    ''' Unlimited waiting for a given process name in the Windows System
    ''' </summary>
    ''' <param name="processSpecification">The process name to find</param>
    ''' <returns>Process object if the process has been found, Nothing otherwise</returns>
    Function FindProcess(processSpecification As IProcessSpecification,
                         ByRef fileMonitor_p As IFileMonitor) As Process

    ''' <summary>
    ''' Limited waiting for a given process name in the Windows System
    ''' </summary>
    ''' <param name="processSpecification">The process specification to find</param>
    ''' <param name="waitForProcess">Maximum time span to wait for the process starting up</param>
    ''' <returns>Process object if the process has been found, Nothing otherwise</returns>
    Function FindProcess(processSpecification As IProcessSpecification,
                         waitForProcess As TimeSpan,
                         ByRef fileMonitor_p As IFileMonitor) As Process

End Interface
End Namespace
