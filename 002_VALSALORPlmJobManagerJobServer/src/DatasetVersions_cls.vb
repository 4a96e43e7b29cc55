Imports System.Xml.Serialization

''' <summary>
''' Only entries with Sequence &gt; 0 take part in any check or lookup here. Entries left at the
''' default -1 are ignored.
''' </summary>
Public Class DatasetVersions_cls

  Public Property DatasetVersions As New List(Of DatasetVersion_cls)

  Public Function HasAtLeast2DatasetVersions() As Boolean
    If (From dsVer As DatasetVersion_cls In DatasetVersions Where dsVer.Sequence > 0).Count >= 2 Then
      Return True
    Else
      Return False
    End If
  End Function

  ''' <summary>
  ''' When lastVersionNumber_p is 0 or less, this is always True.
  ''' </summary>
  Public Function HasAtLeastNDatasetVersions(lastVersionNumber_p As Integer) As Boolean
    If (From dsVer As DatasetVersion_cls In DatasetVersions Where dsVer.Sequence > 0).Count >= lastVersionNumber_p Then
      Return True
    Else
      Return False
    End If
  End Function

  Public Function SecondLastDatasetVersionGet() As DatasetVersion_cls
    ' The query sorts newest first, so index 0 is the highest Sequence. The sort is stable, so
    ' entries with equal Sequence keep their list order.
    Dim lastDsVer = (From dsVer As DatasetVersion_cls In DatasetVersions Where dsVer.Sequence > 0 Order By dsVer.Sequence Descending)
    If lastDsVer IsNot Nothing AndAlso lastDsVer.Count >= 2 Then
      ' Index 1 is the second-newest entry. For Sequences 5, 3 and 8 this returns 5.
      Return lastDsVer(1)  'pos 2.
    Else
      Return Nothing
    End If
  End Function

  ''' <summary>
  ''' lastVersionNumber_p is counted from 1, so 1 gives the newest entry. When fewer qualifying
  ''' entries exist, the result is Nothing.
  ''' </summary>
  Public Function NLastDatasetVersionGet(lastVersionNumber_p As Integer) As DatasetVersion_cls
    Dim lastDsVer = (From dsVer As DatasetVersion_cls In DatasetVersions Where dsVer.Sequence > 0 Order By dsVer.Sequence Descending)
    If lastDsVer IsNot Nothing AndAlso lastDsVer.Count >= lastVersionNumber_p Then
      ' For Sequences 5, 3 and 8 with N = 3, index 2 gives Sequence 3.
      Return lastDsVer(lastVersionNumber_p - 1)  'pos N.
    Else
      Return Nothing
    End If
  End Function

End Class

''' <summary>
''' -1 marks a value that is not set. Such entries fail the Sequence &gt; 0 filter in
''' DatasetVersions_cls.
''' </summary>
Public Class DatasetVersion_cls

  ''' <summary>
  ''' defines the connected dataset uid 
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Property DataSetPuid As String = ""

  ''' <summary>
  ''' defines the Puid of the DatasetVersion created based on the Dataset which is based on choosed dataset version downloaded 
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Property DataSetVersion_Puid As String = ""

  ''' <summary>
  ''' defines the sequence number or count value of the dataset version 
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Property Sequence As Integer = -1

  ''' <summary>
  ''' defines the highest revision in use by the dataset template 
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Property HighestRev As Integer = -1

  ''' <summary>
  ''' defines the rolling keep limit valud defined by the dataset template
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Property KeepLimit As Integer = -1


  Public Overrides Function ToString() As String
    Return $"DataSetPuid:{DataSetPuid} //DataSetVersion_Puid:{DataSetVersion_Puid} //Sequence:{Sequence.ToString} //HighestRev:{HighestRev.ToString} //KeepLimit:{KeepLimit.ToString}"
  End Function
End Class

Public Class Attchments_cls
  Inherits List(Of attachment)
  Public Class attachment
    Public Property attachment_file_DPNE As String
  End Class
End Class
