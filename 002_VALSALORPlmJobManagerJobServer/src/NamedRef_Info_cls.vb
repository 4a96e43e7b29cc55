''' <summary>
''' One named reference of a dataset, as NamedRef_FilterCondition_cls tests it for export.
''' </summary>
Public Class NamedRef_Info_cls

    ''' <summary>
    ''' The strings start as "", so the Like tests never meet Nothing.
    ''' </summary>
    Public Sub New()
        IsTCFileObject = False
        NamedReference = ""
        NamedRefTcPFile_name_NE = ""
        NamedRefFileName_NE = ""
    End Sub

    ''' <summary>
    ''' True when the named reference is a file object in TC.
    ''' </summary>
    Public Property IsTCFileObject As Boolean

    ''' <summary>
    ''' Name of the named reference.
    ''' </summary>
    Public Property NamedReference As String

    ''' <summary>
    ''' File name with extension of the file in the TC volume.
    ''' </summary>
    Public Property NamedRefTcPFile_name_NE As String

    ''' <summary>
    ''' Original file name with extension.
    ''' </summary>
    Public Property NamedRefFileName_NE As String

End Class
