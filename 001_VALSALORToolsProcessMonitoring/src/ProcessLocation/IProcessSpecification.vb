Imports System.Diagnostics


Namespace ProcessLocation


''' <summary>
''' Interface Definition for definition of a process, which checks 
''' a running process if it matches a given specification    
''' </summary>
Public Interface IProcessSpecification


    ''' <summary>
    ''' Returns True if the process given as parameter matches
    ''' the definition
    ''' </summary>
    ''' <param name="process">Process object to check</param>
    ''' <returns>True if the given process matches the definition, False otherwise</returns>
    Function Matches(process As Process) As Boolean


End Interface
End Namespace
