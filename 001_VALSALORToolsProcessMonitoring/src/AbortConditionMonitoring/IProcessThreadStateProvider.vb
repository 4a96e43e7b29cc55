Imports System.Diagnostics

Namespace AbortConditionMonitoring


''' <summary>
''' Interface Definition for Monitors monitoring a process thread
''' </summary>
Public Interface IProcessThreadStateProvider


    ''' <summary>
    ''' Initialize the monitor instance with a process thread reference
    ''' and a process reference. 
    ''' </summary>
    ''' <param name="processThread">A Thread of the monitored process</param>
    ''' <param name="process">A reference to the monitored process</param>
    Sub Initialize(processThread As ProcessThread, process As IProcessStateProvider)


    ''' <summary>
    ''' Returns the average CPU usage of a given thread
    ''' </summary>
    Function GetCpuCoreUsagePercent() As Double

 
    ''' <summary>
    ''' Returns an ID of the monitored thread
    ''' </summary>
    ReadOnly Property ThreadId As Integer


    ''' <summary>
    ''' Returns True if the thread has exited
    ''' </summary>
    ReadOnly Property HasExited As Boolean
End Interface
End Namespace
