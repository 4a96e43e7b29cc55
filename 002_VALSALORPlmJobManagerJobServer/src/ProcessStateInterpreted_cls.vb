Option Compare Text

''' <summary>
''' Gives the process state an object reaches when its job data is written. The state names follow
''' the ProcState conventions (ProcessState/ProcState.vb): "D" is done, and a ".OK", ".WRN" or
''' ".ERR" suffix carries the result, which the "D*OK", "D*WRN" and "D*ERR" queries select.
''' </summary>
Public Class ProcessStateInterpreted_cls

    Public Sub New()
    End Sub

    ''' <summary>
    ''' "D." plus the default result group of the object's result code, e.g. "ERR-12" gives "D.ERR"
    ''' and "OK-01" gives "D.OK". A code of no default group, such as "" or "UNK-01", gives "D". The
    ''' job data holds nothing this mapping needs.
    ''' </summary>
    Public Function ProcessStateInterpreted(ObjectData_p As ObjectData_cls, JobData_p As JobData_cls) As String
        Const DoneState As String = "D"
        Dim ResultGroup_l As ProcessResult_enum? = Nothing
        If ObjectData_p.ProcessData_Obj IsNot Nothing Then
            ResultGroup_l = ProcessData_cls.ResultGroupGet(ObjectData_p.ProcessData_Obj.ProcessResultCode)
        End If
        If ResultGroup_l.HasValue Then
            Return DoneState & "." & ResultGroup_l.Value.ToString
        End If
        Return DoneState
    End Function

End Class
