''' <summary>
''' Event arguments of the monitoring contracts' events
''' </summary>
Public Class FileMonitoringEventArgs
    Inherits EventArgs
End Class


''' <summary>
''' Adds no members to EventArgs, so a handler of its event gets no data beyond the sender.
''' </summary>
Public Class SearchingForProcessEventArgs
    Inherits EventArgs
End Class


Public Class ProcessMonitoringLoopEventArgs
    Inherits EventArgs
End Class


Public Class KillingProcessEventArgs
    Inherits EventArgs
End Class


Namespace ProcessLocation
''' <summary>
''' This one is empty too, so any data a handler needs must come from the sender.
''' </summary>
Public Class ProcessLocatedEventArgs
    Inherits EventArgs
End Class


Public Class WaitingForUpcomingProcessEventArgs
    Inherits EventArgs
End Class
End Namespace


Namespace AbortConditionMonitoring
Public Class ProcessMonitoringStartedEventArgs
    Inherits EventArgs
End Class


Public Class AbortConditionMonitorTriggeredEventArgs
    Inherits EventArgs
End Class
End Namespace
