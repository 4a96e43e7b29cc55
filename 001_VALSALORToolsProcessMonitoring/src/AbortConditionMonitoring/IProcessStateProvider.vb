Imports System.Diagnostics


Namespace AbortConditionMonitoring


''' <summary>
''' Interface Definition for classes which provide states of a given 
''' running process. 
''' </summary>
Public Interface IProcessStateProvider
    Inherits IDisposable

    ''' <summary>
    ''' Initialize the Provider Instance withb a Process Object instance. This 
    ''' tells the instance, which process to return the process values for. 
    ''' </summary>
    ''' <param name="process">Process Object for which the process values are returned</param>
    ''' <param name="processUsesNCores">Anumber of CPU cores used by the process (for performance counter values) </param>
    Sub Initialize(process As Process, processUsesNCores As Integer)


    ''' <summary>
    ''' Start any internal processing 
    ''' </summary>
    Sub Run()

    ''' <summary>
    ''' Get the average CPU usage of the last abount of time
    ''' </summary>
    Function GetCpuUsagePercent() As Double


    ''' <summary>
    ''' Each returned thread can be passed to IProcessThreadStateProvider.Initialize together with
    ''' this provider.
    ''' </summary>
    Function GetProcessThreads() As IEnumerable(Of ProcessThread)

    ''' <summary>
    ''' Memory is in megabytes, averaged over averageTimespan. CPU usage takes no span, so its
    ''' window is set by the implementation.
    ''' </summary>
    Function GetTotalMemoryUsageMb(averageTimespan As TimeSpan) As Double

    ''' <summary>
    ''' Takes the same span argument as total memory, so both can be read over one window.
    ''' </summary>
    Function GetPrivateMemoryUsageMb(averageTimespan As TimeSpan) As Double

    ''' <summary>
    ''' return the Responding state of a process. 
    ''' </summary>
    ReadOnly Property GuiIsResponding As Boolean


    ''' <summary>
    ''' Return whether the process has exited. 
    ''' </summary>
    ReadOnly Property HasExited As Boolean
End Interface
End Namespace
