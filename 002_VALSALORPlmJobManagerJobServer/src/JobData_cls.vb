' Defines site volume-mapping rules and the modal property-grid editor that changes them. A
' VolMapSite_cls is a list of VolMap_cls rules with its own Active flag, and its lookups only look
' at active rules. VolMap_Editor_cls edits a clone of that list in a collection dialog and returns
' either the edited clone or the untouched original.
Option Compare Text

Imports VALSALOR.PlmJobManager.JobServer.ObjectFiltering
Imports System.ComponentModel

<Serializable()> Public Class VolMapSite_cls
  Inherits List(Of VolMap_cls)
  Private _Active As Boolean = False


  Public Property Active As Boolean
    Get
      Return _Active
    End Get
    Set(value As Boolean)
      _Active = value
    End Set
  End Property


  ''' <summary>
  ''' Contains uses default string equality, which Option Compare Text does not change, so both
  ''' sides are lowercased; for example "TCVolume1" matches an active rule with VolumeID
  ''' "tcvolume1".
  ''' </summary>
  Public Function ActiveVolumeIDExist(VolumeID_p As String) As Boolean
    Return Me.Where(Function(x) x.Active).Select(
                    Function(it) it.VolumeID.ToLower).Contains(VolumeID_p.ToLower)
  End Function


  ''' <summary>
  ''' Returns the first active match in list order, so a later duplicate VolumeID is never returned;
  ''' returns Nothing when no active rule matches.
  ''' </summary>
  Public Function GetActiveVolMapObjByVolumeID(VolumeID_p As String) As VolMap_cls

    Return Me.FirstOrDefault(Function(x) x.VolumeID.ToLower = VolumeID_p.ToLower AndAlso x.Active)
  End Function


  Public Function GetActivRules() As List(Of VolMap_cls)

    Return Me.Where(Function(rule) rule.Active).ToList

  End Function


  ''' <summary>
  ''' Example: three rules with two of them active gives "3 rules defined / 2 are activ".
  ''' </summary>
  Public Overrides Function ToString() As String
    Return String.Format("{0} rules defined / {1} are activ",
                         Me.Count,
                         Me.GetActivRules.Count)
  End Function
End Class

<Serializable()>
Public Class VolMap_cls

  ''' <summary>
  ''' All four properties share this category so the grid groups them, and PropertyOrderAttribute
  ''' fixes their order inside the group.
  ''' </summary>
  Private Const Category04 As String = "4 - Import eXtendet"

  Private _Active As Boolean
  Private _VolumeID As String
  Private _VolumePath As String
  Private _Note As String

  <DisplayName("01: Rule is activ"),
    Description("Defines if Mapping-Rule is active"),
    CategoryAttribute(Category04),
    VALSALOR.Tools.OrderedPropertyGrid.PropertyOrderAttribute(01)>
  Public Property Active As Boolean
    Get
      Return _Active
    End Get
    Set(value As Boolean)
      _Active = value
    End Set
  End Property


  <DisplayName("02: VolumeID"),
   Description("Defines the VolumeID of the Mapping-Rule" & ControlChars.NewLine & "Exa: tcvolume1 "),
   CategoryAttribute(Category04),
   VALSALOR.Tools.OrderedPropertyGrid.PropertyOrderAttribute(02)>
  Public Property VolumeID As String
    Get
      Return _VolumeID
    End Get
    Set(value As String)
      _VolumeID = value
    End Set
  End Property

  <DisplayName("03: VolumePath"),
   Description("Defines the VolumePath of the Mapping-Rule" & ControlChars.NewLine & "Exa: \\tcvolume1share\ "),
   CategoryAttribute(Category04),
   VALSALOR.Tools.OrderedPropertyGrid.PropertyOrderAttribute(03)>
  Public Property VolumePath As String
    Get
      Return _VolumePath
    End Get
    Set(value As String)
      _VolumePath = value
    End Set
  End Property


  <DisplayName("04: Note"),
   Description("Note"),
   CategoryAttribute(Category04),
   VALSALOR.Tools.OrderedPropertyGrid.PropertyOrderAttribute(04)>
  Public Property Note As String
    Get
      Return _Note
    End Get
    Set(value As String)
      _Note = value
    End Set
  End Property


  ''' <summary>
  ''' A new rule starts active, with an empty path and note and the placeholder VolumeID
  ''' "#VolumeID#".
  ''' </summary>
  Public Sub New()
    Me.Active = True
    Me.VolumeID = ""
    Me.VolumePath = ""
    Me.Note = ""
    Me.VolumeID = "#VolumeID#"
  End Sub

  ''' <summary>
  ''' Example: active rule tcvolume1 with path \\tcvolume1share\ gives "tcvolume1 -
  ''' [Activ:Y][VolPath:\\tcvolume1share\]"; an empty path drops the VolPath part.
  ''' </summary>
  Public Overrides Function ToString() As String

    Dim sActivStr As String = "[Activ:" & If(Me.Active, "Y", "N") & "]"
    Dim sVolPath As String = ""
    If Not String.IsNullOrEmpty(Me.VolumePath) Then
      sVolPath = String.Format("[VolPath:{0}]", Me.VolumePath)
    End If

    Return String.Format("{0} - {1}{2}", Me.VolumeID, sActivStr, sVolPath)
  End Function

End Class


<Serializable()>
Public Class VolMap_Editor_cls
  Inherits Drawing.Design.UITypeEditor

  ''' <summary>
  ''' Shared defaults that every editor dialog receives as its file and import/export folders, so
  ''' set them before the grid opens the editor.
  ''' </summary>
  Public Shared Property defaultFilesDir_DP As String

  Public Shared Property defaultExportImportDir_DP As String

  Public Overrides Function EditValue(context As System.ComponentModel.ITypeDescriptorContext, provider As System.IServiceProvider, value As Object) As Object
    ' Editing a clone means changes made in the dialog reach the caller only when the user
    ' confirms with OK.
    Dim VolMapping_Coll As VolMapSite_cls = VALSALOR.Tools.JF_Tools.CloneObject(value)

    Dim List_ As New List(Of VolMap_cls)
    List_.AddRange(VolMapping_Coll)

    Dim frm As New JFCollectionEditor.JFCollectionEditorForm(List_,
                                                             ".jsLevelContrRules",
                                                             defaultFilesDir_DP,
                                                             defaultExportImportDir_DP,
                                                             "VolumeMapping",
                                                             "VolumeMapping Editor")

    If frm.ShowDialog() = DialogResult.OK Then
      ' Only the contents are replaced, so the cloned site's Active flag survives.
      VolMapping_Coll.Clear()
      List_ = frm.ValueGet()
      VolMapping_Coll.AddRange(List_)
    Else
      ' On cancel the original object goes back and the clone, with any edits, is dropped.
      VolMapping_Coll = value
    End If
    frm.Dispose()

    Return MyBase.EditValue(context, provider, VolMapping_Coll)
  End Function

  Public Overrides Function GetEditStyle(context As System.ComponentModel.ITypeDescriptorContext) As Drawing.Design.UITypeEditorEditStyle
    Return Drawing.Design.UITypeEditorEditStyle.Modal
  End Function
End Class

Public Enum SelObjectsBy_RevRank_enum
  All = 10
  Latest = 20
  NonLatest = 30
End Enum
