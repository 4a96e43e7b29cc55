Imports System.IO

''' <summary>
''' Shared by the tests: a fresh folder of their own for the files a job writes.
''' </summary>
Module TestSupport
    Function NewTempDir() As String
        Dim dir = Path.Combine(Path.GetTempPath(), "jobserver-tests", Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function
End Module
