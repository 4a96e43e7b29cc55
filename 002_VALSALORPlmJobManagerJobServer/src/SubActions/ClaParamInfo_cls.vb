Namespace SubActions
''' <summary>
''' this is used to store info about CommandlineParameters
''' </summary>
''' <remarks></remarks>
Public Class ClaParamInfo_cls
    ''' <summary>
    ''' The name is stored exactly as given, Nothing included.
    ''' </summary>
    Public Property ParameterName As String
    Public Property IsGlobalParameter As Boolean

    Public Sub New()
    End Sub
    Public Sub New(ByVal parameterName_p As String, ByVal isGlobalParameter_p As Boolean)
        ParameterName = parameterName_p
        IsGlobalParameter = isGlobalParameter_p
    End Sub

    ''' <summary>
    ''' returns a new parameterInfo
    ''' </summary>
    ''' <param name="parameterName_p"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function [Get](ByVal parameterName_p As String) As ClaParamInfo_cls
        ' Get and GetGlobal differ only in IsGlobalParameter: False here, True in GetGlobal.
        Return New ClaParamInfo_cls(parameterName_p, False)
    End Function

    ''' <summary>
    ''' returns a new parameter info as GlobalParameter
    ''' </summary>
    ''' <param name="parameterName_p"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetGlobal(ByVal parameterName_p As String) As ClaParamInfo_cls
        Return New ClaParamInfo_cls(parameterName_p, True)
    End Function

End Class
End Namespace
