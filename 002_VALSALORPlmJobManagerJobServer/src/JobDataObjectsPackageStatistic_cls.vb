''' <summary>
''' Keeps one JobDataObjectsPackage_cls passed to its constructor, and XX walks the values of that
''' package's ObjectDataSet_Obj.
''' </summary>
Public Class JobDataObjectsPackageStatistic_cls
    Private Property JobDataObjectsPackage_Obj As JobDataObjectsPackage_cls = Nothing

    Public Sub New()

    End Sub
    Public Sub New(JobDataObjectsPackage_Obj_p As JobDataObjectsPackage_cls)
        JobDataObjectsPackage_Obj = JobDataObjectsPackage_Obj_p
    End Sub
    Public Sub XX()
        For Each ObjectData_Obj In JobDataObjectsPackage_Obj.ObjectDataSet_Obj.Values

        Next
    End Sub

End Class
