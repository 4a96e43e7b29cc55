' Stand-in for the maker's library Jf.InfoSys: written from 002's callers.

Namespace Jf.InfoSys

    ''' <summary>
    ''' Writes progress information for the user as lines on the console.
    ''' </summary>
    Public Class JF_InfoSys

        ''' <summary>
        ''' Writes count separator lines.
        ''' </summary>
        Public Sub PrintTrennStrich(ByVal count As Integer)
            For i As Integer = 1 To count
                Console.WriteLine(New String("-"c, 80))
            Next
        End Sub

        ''' <summary>
        ''' Writes "label: value". The flag is accepted as the callers pass it.
        ''' </summary>
        Public Sub PrintObject(ByVal label As String, ByVal value As String, ByVal flag As Boolean)
            Console.WriteLine("{0}: {1}", label, value)
        End Sub

        Public Sub PrintInfoLine(ByVal line As String)
            Console.WriteLine(line)
        End Sub

    End Class

End Namespace
