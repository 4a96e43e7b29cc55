Imports VALSALOR.PlmJobManager.Tools_JobServer
Imports VALSALOR.Tools
Imports JobManagerResultSections
Imports Jf.InfoSys

Namespace MyAppl_Standards.ObjectData


    Public Class Prop

        ''' <summary>
        ''' Determine the Integration Type (for the transfer JobManager->Target System)
        ''' </summary>
        Public Shared Function IsIntegrationType(ObjectCLiName_p As String) As IntegrationType_enum
            ' typecheck
            If ObjectCLiName_p.StartsWith("@DB") Then
                Return IntegrationType_enum.TC
            ElseIf ObjectCLiName_p.StartsWith("@FS/") Then
                Return IntegrationType_enum.NATIV
            Else
                Return IntegrationType_enum.FromObject ' that is the case if the ObjectCLiName = a PUID or a Folder
            End If
        End Function


    End Class

End Namespace
