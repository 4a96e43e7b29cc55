' Builds the directory path under which an object's job data is stored, starting from a site root
' folder. For native objects the path continues with the volume and a part of the object's file
' name. For other objects it continues with a fixed-width item prefix folder, an item folder with
' an optional suffix, and a revision folder. Option Compare Text makes the site token test
' case-insensitive.
Option Compare Text

Imports VALSALOR.Tools

Public Class ObjectDataTools_cls

#Region "structures and enums & classes"
#End Region

#Region "class instances"
#End Region

#Region "properties"
#End Region

#Region "constructors"
#End Region

#Region "methods"
    Public Shared Function JobMgrDataOrg_ObjectData_RootDir_DP(ByVal JobMgrDataRoot_DP_p As String,
                                                                   ByVal ObjectData_p As ObjectData_cls,
                                                                   ByVal JobMgrDataOrg_BaseNameItem_Lenth_p As Integer,
                                                                   ByVal JobMgrDataOrg_RootPP1_N_p As String,
                                                                   Optional AddSuffixToItemID As String = Nothing,
                                                                   Optional CharsNotToReplaceInFileName As Char() = Nothing,
                                                                   Optional MFKId_CLIName As Boolean = False) As String
        Dim Return_JobMgrDataOrg_ObjectDataRootDP As String
        Dim BaseNameItem_s As String

        ' The site folder is always the first level under the data root, for both branches.
        Return_JobMgrDataOrg_ObjectDataRootDP = JobMgrDataOrg_ObjectData_GetSiteRootDir_DP(JobMgrDataRoot_DP_p, ObjectData_p, JobMgrDataOrg_RootPP1_N_p)

        If ObjectData_p.IsIntegrationType = IntegrationType_enum.NATIV Then
            Return_JobMgrDataOrg_ObjectDataRootDP = IO.Path.Combine(Return_JobMgrDataOrg_ObjectDataRootDP, ObjectData_p.ObjectFs_Vol)
            ' The last folder is whatever JF_ToolsFile.ParsePath_N returns for ObjectFs_NE.
            Return_JobMgrDataOrg_ObjectDataRootDP = IO.Path.Combine(Return_JobMgrDataOrg_ObjectDataRootDP, JF_ToolsFile.ParsePath_N(ObjectData_p.ObjectFs_NE))
        Else
            Dim itemId As String
            If MFKId_CLIName Then
                ' Only the text before the first "/" of the object id is used. An id without "/"
                ' is used whole.
                itemId = ObjectData_p.ObjectIr.ir_ObjectId.Split("/"c)(0)
            Else
                itemId = ObjectData_p.ObjectCliNameParse_Obj.Item
            End If

            ' Padding with underscores before cutting makes Substring safe for short ids and gives
            ' every prefix folder exactly the requested width. With a length of 3, "AB" becomes
            ' "AB_" and "ABCDE" becomes "ABC". A length of 0 gives an empty name, so the path does
            ' not change.
            BaseNameItem_s = JF_ToolsFile.FileNameRemoveForbiddenChars((itemId & StrDup(JobMgrDataOrg_BaseNameItem_Lenth_p, "_"c)).Substring(0, JobMgrDataOrg_BaseNameItem_Lenth_p), "_", Nothing)
            Return_JobMgrDataOrg_ObjectDataRootDP = IO.Path.Combine(Return_JobMgrDataOrg_ObjectDataRootDP, BaseNameItem_s)

            If AddSuffixToItemID IsNot Nothing Then
                ' The suffix is joined to the item id with "_", for example "ABC" and "v2" give
                ' "ABC_v2". The characters in CharsNotToReplaceInFileName are kept.
                Return_JobMgrDataOrg_ObjectDataRootDP = IO.Path.Combine(Return_JobMgrDataOrg_ObjectDataRootDP, JF_ToolsFile.FileNameRemoveForbiddenChars(itemId & "_" & AddSuffixToItemID, "_", CharsNotToReplaceInFileName))
            Else
                Return_JobMgrDataOrg_ObjectDataRootDP = IO.Path.Combine(Return_JobMgrDataOrg_ObjectDataRootDP, JF_ToolsFile.FileNameRemoveForbiddenChars(itemId, "_", CharsNotToReplaceInFileName))
            End If

            ' The revision always comes from the client-name parse, even when MFKId_CLIName chose
            ' the item id from the object id.
            Return_JobMgrDataOrg_ObjectDataRootDP = IO.Path.Combine(Return_JobMgrDataOrg_ObjectDataRootDP, JF_ToolsFile.FileNameRemoveForbiddenChars(ObjectData_p.ObjectCliNameParse_Obj.Rev, "_", CharsNotToReplaceInFileName))
            'to change the . at end of <root-folder>. to _x\\ 
            Return_JobMgrDataOrg_ObjectDataRootDP = Return_JobMgrDataOrg_ObjectDataRootDP.Replace("." & IO.Path.DirectorySeparatorChar, "_x" & IO.Path.DirectorySeparatorChar)
        End If

        Return Return_JobMgrDataOrg_ObjectDataRootDP
    End Function

    Public Shared Function JobMgrDataOrg_ObjectData_GetSiteRootDir_DP(JobMgrDataRoot_DP_p As String, ObjectData_p As ObjectData_cls, JobMgrDataOrg_RootPP1_N_p As String, Optional ByVal ExtendSite_PP As String = "") As String
        Dim Return_JobMgrDataOrg_ObjectDataRootDP As String = ""

        ' When the special token is given, the object's own site id names the folder; otherwise
        ' the given text is used literally. In both cases forbidden characters become "_".
        If JobMgrDataOrg_RootPP1_N_p = "#ObjectFromSiteID#" Then
            Return_JobMgrDataOrg_ObjectDataRootDP = IO.Path.Combine(JobMgrDataRoot_DP_p, JF_ToolsFile.FileNameRemoveForbiddenChars(ObjectData_p.ObjectFromSiteID, "_"))
        Else
            Return_JobMgrDataOrg_ObjectDataRootDP = IO.Path.Combine(JobMgrDataRoot_DP_p, JF_ToolsFile.FileNameRemoveForbiddenChars(JobMgrDataOrg_RootPP1_N_p, "_"))
        End If

        ' Appended as plain text with no separator added, so the caller must include one if a
        ' subfolder is meant.
        If ExtendSite_PP <> "" Then Return_JobMgrDataOrg_ObjectDataRootDP &= ExtendSite_PP

        Return Return_JobMgrDataOrg_ObjectDataRootDP
    End Function
#End Region

End Class
