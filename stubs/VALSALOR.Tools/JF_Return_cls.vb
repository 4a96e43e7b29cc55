' Stand-in for the maker's library VALSALOR.Tools (JF_Return_cls, JF_ErrHandler_cls): written from 002's callers.

Namespace VALSALOR.Tools

    ''' <summary>
    ''' Result object: everything is OK until an error message or an exception is set.
    ''' </summary>
    Public Class JF_Return_cls

        Public Property ErrMsg As String = ""
        Public Property ErrMsg_enum As JF_ErrHandler_cls.Appl_ErrMsg_Enum = JF_ErrHandler_cls.Appl_ErrMsg_Enum.NoError
        Public Property Ex As Exception
        Public Property ResultBol As Boolean

        Public ReadOnly Property ResultIsEverythingOk As Boolean
            Get
                Return String.IsNullOrEmpty(ErrMsg) AndAlso Ex Is Nothing
            End Get
        End Property

    End Class

    Public Class JF_ErrHandler_cls

        Public Enum Appl_ErrMsg_Enum
            NoError
            [Error]
            NX_InstalatationErr
        End Enum

        ''' <summary>
        ''' One log line: "[kind] text: ExceptionType: message".
        ''' </summary>
        Public Shared Function MyAppl_ExToStr(kind As Appl_ErrMsg_Enum, ex As Exception, text As String) As String
            Dim sb As New System.Text.StringBuilder()
            sb.Append("[").Append(kind.ToString()).Append("]")
            If Not String.IsNullOrEmpty(text) Then sb.Append(" ").Append(text)
            If ex IsNot Nothing Then sb.Append(": ").Append(ex.GetType().Name).Append(": ").Append(ex.Message)
            Return sb.ToString()
        End Function

    End Class

End Namespace
