Namespace Configuration


''' <summary>
''' Configuration data of a process specification, handed to IProcessSpecificationFactory
''' </summary>
<Serializable()> Public Class ProcessSpecification
End Class


''' <summary>
''' Rules on which an abort condition monitor terminates a process, handed to IAbortConditionMonitorFactory
''' </summary>
<Serializable()> Public Class TerminationTriggerRules
End Class


''' <summary>
''' Settings of one monitoring run, handed to IProcessMonitor.Run
''' </summary>
<Serializable()> Public Class MonitoringSettings
End Class
End Namespace
