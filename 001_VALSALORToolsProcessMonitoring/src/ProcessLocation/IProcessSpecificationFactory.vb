Imports VALSALOR.Tools.ProcessMonitoring.Configuration


Namespace ProcessLocation


''' <summary>
''' Interface Definition for Process Specification Classes factories 
''' </summary>
Public Interface IProcessSpecificationFactory


    ''' <summary>
    ''' Function to return a Process Specification Class instance
    ''' </summary>
    ''' <param name="processSpecificationConfiguration">Configuration data with the parameters for the process specification</param>
    Function GetProcessSpecification(processSpecificationConfiguration As VALSALOR.Tools.ProcessMonitoring.Configuration.ProcessSpecification) As IProcessSpecification


End Interface
End Namespace
