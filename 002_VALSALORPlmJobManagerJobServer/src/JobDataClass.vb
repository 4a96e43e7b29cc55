''' <summary>
''' Data of the job itself, written to the job XML as JobDataObjectsPackage_cls.JobData_Obj, so it
''' has a public parameterless constructor and public read/write properties.
''' </summary>
<Serializable()>
Public Class JobData_cls
    Implements IEquatable(Of JobData_cls)

    ''' <summary>
    ''' 1/1/1900 is the "not set" value, which JobDataObjectsPackage_cls.WriteToXml replaces by the
    ''' time of writing.
    ''' </summary>
    Public Sub New()
        ProcessEntireTimeEnd = #1/1/1900#
    End Sub

    ''' <summary>
    ''' End of the processing of the whole job.
    ''' </summary>
    Public Property ProcessEntireTimeEnd As Date

    Public Overloads Function Equals(other As JobData_cls) As Boolean Implements IEquatable(Of JobData_cls).Equals
        If ReferenceEquals(Nothing, other) Then Return False
        If ReferenceEquals(Me, other) Then Return True
        Return other.ProcessEntireTimeEnd = ProcessEntireTimeEnd
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        If ReferenceEquals(Nothing, obj) Then Return False
        If ReferenceEquals(Me, obj) Then Return True
        If Not Object.Equals(obj.GetType, GetType(JobData_cls)) Then Return False
        Return Equals(DirectCast(obj, JobData_cls))
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return ProcessEntireTimeEnd.GetHashCode And &H7FFFFFFF
    End Function

End Class
