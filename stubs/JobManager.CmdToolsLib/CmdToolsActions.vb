' Stand-in for the maker's JobManager.CmdToolsLib.dll (command-line tools' actions), read by SubActionSettingsFactory_cls through reflection.
' The factory takes as actions the types deriving from CLA_Base_cls that have a non-public Shared
' SubActionParameterNamesGet(<sub-action enum>); the action's name is the last segment of its
' namespace, the sub-actions are the enum's member names. Global parameters sit on CLAGlobal.

Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Windows.Forms.Design
Imports VALSALOR.Tools.CLA

Namespace JobManager.CmdToolsLib

    ''' <summary>
    ''' One row returned by SubActionParameterNamesGet; the factory copies the two properties by name.
    ''' </summary>
    Public Class ClaParamInfo_cls
        Public Property ParameterName As String
        Public Property IsGlobalParameter As Boolean

        Public Sub New(parameterName_p As String, Optional isGlobalParameter_p As Boolean = False)
            ParameterName = parameterName_p
            IsGlobalParameter = isGlobalParameter_p
        End Sub
    End Class

    ''' <summary>
    ''' Parameters that every action accepts.
    ''' </summary>
    Public Class CLAGlobal
        Inherits CLA_Base_cls

        <Tools.Param(DisplayName:="Log file", UsageDescription:="File the tool appends its log lines to.")>
        Public Property LogFile As String

        <Tools.Param(DisplayName:="Verbose", UsageDescription:="Write detailed log lines.", DefaultValue:=False)>
        Public Property Verbose As Boolean
    End Class

End Namespace

Namespace JobManager.CmdToolsLib.Actions.FileCopy

    Public Class FileCopy_CLA
        Inherits CLA_Base_cls

        Public Enum SubAction_enm
            CopyFiles
            MoveFiles
        End Enum

        <Tools.Param(DisplayName:="Source folder", UsageDescription:="Folder the files are taken from.")>
        Public Property SourceFolder As String

        <Tools.Param(DisplayName:="Target folder", UsageDescription:="Folder the files are written to.")>
        <Editor(GetType(FolderNameEditor), GetType(UITypeEditor))>
        Public Property TargetFolder As String

        <Tools.Param(DisplayName:="File mask", UsageDescription:="Only files matching this mask are taken.", DefaultValue:="*.*")>
        Public Property FileMask As String

        <Tools.Param(DisplayName:="Overwrite", UsageDescription:="Replace files that already exist in the target folder.", DefaultValue:=False)>
        Public Property Overwrite As Boolean

        Friend Shared Function SubActionParameterNamesGet(subAction_p As SubAction_enm) As List(Of ClaParamInfo_cls)
            Dim params As New List(Of ClaParamInfo_cls) From {
                New ClaParamInfo_cls(NameOf(SourceFolder)),
                New ClaParamInfo_cls(NameOf(TargetFolder)),
                New ClaParamInfo_cls(NameOf(FileMask))}
            If subAction_p = SubAction_enm.CopyFiles Then params.Add(New ClaParamInfo_cls(NameOf(Overwrite)))
            params.Add(New ClaParamInfo_cls(NameOf(CLAGlobal.LogFile), True))
            Return params
        End Function
    End Class

End Namespace

Namespace JobManager.CmdToolsLib.Actions.ReportExport

    Public Class ReportExport_CLA
        Inherits CLA_Base_cls

        Public Enum SubAction_enm
            ExportCsv
            ExportXml
        End Enum

        <Tools.Param(DisplayName:="Report file", UsageDescription:="File the job report is written to.")>
        Public Property ReportFile As String

        <Tools.Param(DisplayName:="Separator", UsageDescription:="Column separator of the CSV file.", DefaultValue:=";")>
        Public Property Separator As String

        Friend Shared Function SubActionParameterNamesGet(subAction_p As SubAction_enm) As List(Of ClaParamInfo_cls)
            Dim params As New List(Of ClaParamInfo_cls) From {New ClaParamInfo_cls(NameOf(ReportFile))}
            If subAction_p = SubAction_enm.ExportCsv Then params.Add(New ClaParamInfo_cls(NameOf(Separator)))
            params.Add(New ClaParamInfo_cls(NameOf(CLAGlobal.LogFile), True))
            params.Add(New ClaParamInfo_cls(NameOf(CLAGlobal.Verbose), True))
            Return params
        End Function
    End Class

End Namespace

Namespace JobManager.CmdToolsLib.Actions.LogCleanup

    Public Class LogCleanup_CLA
        Inherits CLA_Base_cls

        Public Enum SubAction_enm
            DeleteOldLogs
            ZipOldLogs
        End Enum

        <Tools.Param(DisplayName:="Log folder", UsageDescription:="Folder holding the job logs.")>
        Public Property LogFolder As String

        <Tools.Param(DisplayName:="Keep days", UsageDescription:="Logs younger than this many days are left alone.", DefaultValue:=30)>
        Public Property KeepDays As Integer

        Friend Shared Function SubActionParameterNamesGet(subAction_p As SubAction_enm) As List(Of ClaParamInfo_cls)
            Return New List(Of ClaParamInfo_cls) From {
                New ClaParamInfo_cls(NameOf(LogFolder)),
                New ClaParamInfo_cls(NameOf(KeepDays)),
                New ClaParamInfo_cls(NameOf(CLAGlobal.Verbose), True)}
        End Function
    End Class

End Namespace
