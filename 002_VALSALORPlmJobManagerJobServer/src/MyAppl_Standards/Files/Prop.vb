' Computes the MD5 hash of the file at the given path with the shared hash helper and returns it
' as dash-separated hex pairs, or an empty string if hashing throws.
Imports VALSALOR.Tools
Imports Jf.InfoSys

Namespace MyAppl_Standards.Files
    Public Class Prop


        Public Shared Function HashCode(File_DPNE_p As String) As String
            Try
                Return BitConverter.ToString(JF_HashCodes_Rev2015_01.ComputeHashcode(File_DPNE_p, JF_HashCodes_Rev2015_01.HashcodeAlgorithm.MD5))
            Catch ex As Exception
                Return String.Empty
            End Try
        End Function

    End Class

End Namespace
