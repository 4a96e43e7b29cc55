Namespace Results


''' <summary>
''' Results of one monitoring run, returned by IProcessMonitor.Run
''' </summary>
<Serializable()> Public Class ProcessMonitoringResults
End Class
End Namespace
