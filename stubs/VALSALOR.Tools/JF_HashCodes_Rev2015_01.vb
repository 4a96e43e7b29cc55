' Stand-in for the maker's library VALSALOR.Tools (JF_HashCodes_Rev2015_01): written from 002's callers.

Imports System.IO
Imports System.Security.Cryptography

Namespace VALSALOR.Tools

    Public Class JF_HashCodes_Rev2015_01

        Public Enum HashcodeAlgorithm
            MD5
        End Enum

        ''' <summary>
        ''' Hash of the file content. A missing file throws.
        ''' </summary>
        Public Shared Function ComputeHashcode(file_DPNE As String, algorithm As HashcodeAlgorithm) As Byte()
            Using fs = File.OpenRead(file_DPNE)
                Select Case algorithm
                    Case HashcodeAlgorithm.MD5
                        Using md5 = System.Security.Cryptography.MD5.Create()
                            Return md5.ComputeHash(fs)
                        End Using
                    Case Else
                        Throw New ArgumentOutOfRangeException(NameOf(algorithm))
                End Select
            End Using
        End Function

    End Class

End Namespace
