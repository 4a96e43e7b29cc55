Namespace MyAppl_Standards.GlobalConstants

''' <summary>
''' Shared string constants; the slash-ended prefix is built from the shorter one, keeping both in
''' step.
''' </summary>
Public Module Values
    Public Const DBPreNameP1_gcon = "@DB"
    Public Const FsRevName_gcon = "FS"
    Public Const FsPreNameP1_gcon = "@FS"
    Public Const FsPreName_gcon = FsPreNameP1_gcon & "/"

End Module
End Namespace
