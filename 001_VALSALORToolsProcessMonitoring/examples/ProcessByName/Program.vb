Imports VALSALOR.Tools.ProcessMonitoring.ProcessLocation

' Example: a caller's IProcessSpecification that matches a process by its name,
' listing the running processes that match the name given on the command line.
Public Class ProcessNameSpecification
    Implements IProcessSpecification

    Private ReadOnly _name As String

    Public Sub New(name As String)
        _name = name
    End Sub

    Public Function Matches(process As Process) As Boolean Implements IProcessSpecification.Matches
        Try
            Return String.Equals(process.ProcessName, _name, StringComparison.OrdinalIgnoreCase)
        Catch ex As InvalidOperationException ' the process has exited meanwhile
            Return False
        End Try
    End Function
End Class

Module Program
    Function Main(args As String()) As Integer
        If args.Length <> 1 Then
            Console.WriteLine("Usage: ProcessByName.exe <process name>")
            Return 2
        End If
        Dim spec As IProcessSpecification = New ProcessNameSpecification(args(0))
        Dim found = Process.GetProcesses().Where(Function(p) spec.Matches(p)).ToList()
        For Each p In found
            Console.WriteLine("{0} {1}", p.Id, p.ProcessName)
        Next
        Console.WriteLine("{0} process(es) named '{1}'", found.Count, args(0))
        Return If(found.Count > 0, 0, 1)
    End Function
End Module
