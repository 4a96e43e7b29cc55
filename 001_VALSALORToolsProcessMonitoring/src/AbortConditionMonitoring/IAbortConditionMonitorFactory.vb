' Factory contract that turns a process and its termination trigger rules into an abort condition
' monitor.
Imports VALSALOR.Tools.ProcessMonitoring.Configuration
Imports System.Diagnostics


Namespace AbortConditionMonitoring


Public Interface IAbortConditionMonitorFactory

Function GetAbortConditionMonitor(process As Process, triggerRules As TerminationTriggerRules) As IAbortConditionMonitor


End Interface
End Namespace
