' Stand-in for the maker's library JobManagerCSLib: written from 002's callers.

Namespace JobManagerCSLib

    ''' <summary>
    ''' A job running on a client host. Equal by value, as HostInfo_cls compares host snapshots
    ''' (and their running jobs) by value.
    ''' </summary>
    <Serializable()>
    Public Class ExecutingJobInfo_cls
        Public Property Name As String

        Public Overrides Function Equals(obj As Object) As Boolean
            Dim other = TryCast(obj, ExecutingJobInfo_cls)
            Return other IsNot Nothing AndAlso other.GetType() Is Me.GetType() AndAlso String.Equals(other.Name, Name)
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return If(Name Is Nothing, 0, Name.GetHashCode())
        End Function
    End Class

End Namespace

Namespace JobManagerCSLib.HostDrive

    ''' <summary>
    ''' The local drives of a host, carried in the XML-serialised host info.
    ''' </summary>
    <Serializable()>
    Public Class HostDrivesInfo_cls
    End Class

End Namespace

Namespace JobManagerCSLib.HostSystemUsage

    ''' <summary>
    ''' CPU utilization thresholds in percent: below OK is OK, OK to ERR is WARNING, above ERR is
    ''' Danger.
    ''' </summary>
    <Serializable()>
    Public Class HostCPUUtilizationSettings_cls
        Public Property CpuUtilizationCheckOK As Double
        Public Property CpuUtilizationCheckERR As Double
    End Class

    Public Enum HostCPUUtilizationResultEnum
        OK
        WARNING
        Danger
    End Enum

    ''' <summary>
    ''' The rated CPU utilization of a host, averages in percent.
    ''' </summary>
    <Serializable()>
    Public Class HostCPUUtilizationResult_cls
        Public Property CPUUtilizationAverage_Last1Min As Double
        Public Property CPUUtilizationAverage_Last5Min As Double
        Public Property CPUUtilizationAverage_Last15Min As Double
        Public Property Status As HostCPUUtilizationResultEnum
        Public Property Message_Result As String
        Public Property Message_Usage As String
    End Class

    ''' <summary>
    ''' Free memory thresholds in MB: above OK is OK, ERR to OK is WARNING, below ERR is Danger.
    ''' </summary>
    <Serializable()>
    Public Class HostMemoryUsageSettings_cls
        Public Property MemoryUsageCheckOK As Double
        Public Property MemoryUsageCheckERR As Double
    End Class

    Public Enum HostMemoryUsageResultEnum
        OK
        WARNING
        Danger
    End Enum

    ''' <summary>
    ''' The rated memory usage of a host, averages in percent used (-1 when unknown).
    ''' </summary>
    <Serializable()>
    Public Class HostMemoryUsageResult_cls
        Public Property MemoryUsageAverage_Current As Double
        Public Property MemoryUsageAverage_Last1Min As Double
        Public Property MemoryUsageAverage_Last5Min As Double
        Public Property MemoryUsageAverage_Last15Min As Double
        Public Property Status As HostMemoryUsageResultEnum
        Public Property Message_Result As String
        Public Property Message_Usage As String
    End Class

End Namespace
