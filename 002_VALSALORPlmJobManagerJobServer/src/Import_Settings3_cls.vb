' Holds the default settings for importing data into JobManager; they are edited in a property
' grid and stored as XML. Six Boolean flags, one per CAD family, drive the ObjectTypeLists getter,
' which adds or removes that family's predefined dataset object types every time it is read. The
' read-only string properties read that synced list and build the quoted, comma-separated values
' used in the TC SQL scripts. The constructor creates the user access rules and then applies
' ResetToDefaultValues. GetFromXmlData and GetAsXml convert an instance to and from XML, and
' parsing falls back to defaults when it fails. Option Compare Text makes the string = and <>
' comparisons in this file case-insensitive.
Option Compare Text

Imports VALSALOR.Tools

''' <summary>
''' class for definition of default settings at import into JobManager
''' </summary>
<Serializable()>
Public Class Import_Settings3_cls
  Implements ComponentModel.INotifyPropertyChanged


#Region " --- Definitions --- "

  ''' <summary>
  ''' Category names group the properties in the property grid. The leading digit of each name makes
  ''' an alphabetical category sort show the groups in this numbered order, so keep the prefix when
  ''' renaming a category.
  ''' </summary>
  Const Category01 = "1 - Import DS Types"

  Const Category02 = "2 - Import DS Types TC.SQL Script handling"

  Const Category03 = "3 - Import Multisite settings eXtendet"

  Const Category04 = "4 - Import eXtendet"

  Const Category05 = "5 - Nativ Import eXtendet"

  Const Category06 = "6 - User Access Rules"

#End Region ' --- Definitions ---

  ''' <summary>
  ''' Only the two native-import setters raise this event, and only when their value actually
  ''' changes. Changing any other property raises no notification.
  ''' </summary>
  Public Event PropertyChanged As ComponentModel.PropertyChangedEventHandler Implements ComponentModel.INotifyPropertyChanged.PropertyChanged
  ''' <summary>
  ''' CallerMemberName makes the compiler pass the calling member's name when no argument is given,
  ''' so a bare call from inside a setter names that property. Both existing callers pass the name
  ''' explicitly, which gives the same result.
  ''' </summary>
  Private Sub OnPropertyChanged(<Runtime.CompilerServices.CallerMemberName> Optional ByVal propertyName As String = Nothing)
    RaiseEvent PropertyChanged(Me, New ComponentModel.PropertyChangedEventArgs(propertyName))
  End Sub

  ''' <summary>
  ''' Backing flags for the six CAD families. Each flag decides whether the ObjectTypeLists getter
  ''' adds or removes that family's object types, and whether ImpDsTypes lists the family name.
  ''' </summary>
  Private _ImpDsTypeNx As Boolean
  Private _ImpDsTypeIdeas As Boolean
  Private _ImpDsTypeProE As Boolean
  Private _ImpDsTypeCatia As Boolean
  Private _ImpDsTypeJt As Boolean
  Private _ImpDsTypeStep As Boolean
  ''' <summary>
  ''' Created up front so the ObjectTypeLists getter can query and change it from the very first
  ''' read. The setter replaces the whole object, and the getter then syncs whatever list it holds
  ''' against the family flags.
  ''' </summary>
  Private ObjectTypeLists_lp As New DatsetObjectTypesList_cls

  ''' <summary>
  ''' Multisite settings. The exclusion array may be Nothing, which is the value
  ''' ResetToDefaultValues assigns to mean that no export reasons are listed.
  ''' </summary>
  Private _ImpMultiSiteSiteIdBehavior As Boolean
  Private _ImpMultiSiteEXludeSideIdOnExportRecodesExportReasons() As String

  ''' <summary>
  ''' General import switches. ResetToDefaultValues sets all three, so their defaults come from
  ''' there rather than from an initializer.
  ''' </summary>
  Private _DebugDuringImport As Boolean
  Private _ImportByListDataReadAndImportAlways As Boolean
  Private _DataSetVersionsDoCount As Boolean

  ''' <summary>
  ''' Per the property description, a value of zero or less leaves the parallel hint out. The field
  ''' starts at 0, and ResetToDefaultValues sets it to 0 again.
  ''' </summary>
  Private _OraOptiHint_useMax_parallel_n As Integer = 0
  Private _OraOptiHint_Custom As String = ""

  ''' <summary>
  ''' Switch and threshold for comparing the two release dates. The threshold keeps its initial 1000
  ''' across a reset, because ResetToDefaultValues assigns only the switch.
  ''' </summary>
  Private _IrDateRelStatusObjToIrWSORelDate_CompDo As Boolean = False
  Private _IrDateRelStatusObjToIrWSORelDate_CompValue As Long = 1000

  Private _PFAnalyse As Boolean = True

  ''' <summary>
  ''' Import behaviour switches. DoDataAnalyseOnImport and DoUpdateRank get their true default only
  ''' from these initializers, because ResetToDefaultValues does not assign them.
  ''' </summary>
  Private _ImportRelStatAll As Boolean = False
  Private _NXReleaseVersionGet As Boolean = True
  Private _DoDataAnalyseOnImport As Boolean = True
  Private _DoUpdateRank As Boolean = True
  Private _AnalyseMultiCadDo As Boolean

  ''' <summary>
  ''' Backing values of the two native-import settings. Their setters compare the incoming value
  ''' against these fields and notify only on a change, so they start from these initial values.
  ''' </summary>
  Private NativeCleanupNonExistingObjects_lp As String = True
  Private NativeNXBOM_DoDataRead_lp As String = True

  ''' <summary>
  ''' The constructor fills this before any other default is applied. ResetToDefaultValues leaves it
  ''' untouched, so a reset keeps the configured access rules.
  ''' </summary>
  Private _UserAccessRules As UserAccessRules

#Region " --- Basic init data ---"
  ''' <summary>
  ''' preset
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub New()

    ' The rules object is created here rather than in ResetToDefaultValues, so resetting the other
    ' settings does not discard rules that are already set up.
    Me.UserAccessRules = New UserAccessRules

    ' Defaults are applied through the property setters. With NX as the only family enabled, the
    ' first read of ObjectTypeLists adds just the nine NX object types.
    ResetToDefaultValues()

  End Sub

  ''' <summary>
  ''' Initialises all value of databound class to Default values
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub ResetToDefaultValues()


    'General import lp settings for JobMgr process
    Me.ImpDsTypeNx = True
    ' Every family except NX starts disabled. If their object types are still present in
    ' ObjectTypeLists, the next read of that list removes them.
    Me.ImpDsTypeIdeas = False
    Me.ImpDsTypeProE = False
    Me.ImpDsTypeCatia = False
    Me.ImpDsTypeJt = False
    Me.ImpDsTypeStep = False

    ' Debug output is off by default. Import by list forces a full read and update of the data
    ' unless it is switched off.
    Me.DebugDuringImport = False
    Me.ImportByListDataReadAndImportAlways = True

    'Muli Site Import settings
    Me.ImpMultiSiteSiteIdBehavior = False
    ' Nothing here means there are no excluded export reasons, matching the empty default in the
    ' property description.
    Me.ImpMultiSiteEXludeSideIdOnExportRecodesExportReasons = Nothing

    'Special import definitions
    Me.DataSetVersionsDoCount = True

    'relation analyse
    Me.PFAnalyse = True

    ' By default only the last release status is imported, and the NX release version is fetched.
    Me.ImportRelStatAll = False
    Me.NXReleaseVersionGet = True

    ' Multi-CAD analysis is off by default.
    Me.AnalyseMultiCadDo = False

    ' A hint count of 0 means no parallel hint, and an empty string adds no custom hint.
    Me.OraOptiHint_useMax_parallel_n = 0
    Me.OraOptiHint_Custom = ""
    ' The release-date comparison is off by default. Its threshold is not reset here and keeps its
    ' current value.
    Me.IrDateRelStatusObjToIrWSORelDate_CompDo = False

  End Sub

#End Region ' --- Basic init data ---


#Region " --- PlmDataSetType definitions ---"

  ''' <summary>
  ''' Enables the NX family. After it changes, the next read of ObjectTypeLists adds or removes the
  ''' nine NX object types, and ImpDsTypes starts or stops with 'NX'.
  ''' </summary>
  <ComponentModel.DisplayName("1-NX")>
  <ComponentModel.Description("NX Datasets")>
  <ComponentModel.Category(Category01)>
  <VALSALOR.Tools.OrderedPropertyGrid.PropertyOrderAttribute(1)>
  Public Property ImpDsTypeNx As Boolean
    Get
      Return _ImpDsTypeNx
    End Get
    Set(value As Boolean)
      _ImpDsTypeNx = value
    End Set
  End Property

  ''' <summary>
  ''' Enables the Ideas family. The next read of ObjectTypeLists adds or removes its three object
  ''' types: single part, assembly and drawing.
  ''' </summary>
  <ComponentModel.DisplayName("2-Ideas")>
  <ComponentModel.Description("2 - Ideas Datasets")>
  <ComponentModel.Category(Category01)>
  <VALSALOR.Tools.OrderedPropertyGrid.PropertyOrderAttribute(2)>
  Public Property ImpDsTypeIdeas As Boolean
    Get
      Return _ImpDsTypeIdeas
    End Get
    Set(value As Boolean)
      _ImpDsTypeIdeas = value
    End Set
  End Property

  ''' <summary>
  ''' Enables the ProE family. The next read of ObjectTypeLists adds or removes its three part,
  ''' assembly and drawing object types.
  ''' </summary>
  <ComponentModel.DisplayName("3-ProE")>
  <ComponentModel.Description("ProE Datasets")>
  <ComponentModel.Category(Category01)>
  <VALSALOR.Tools.OrderedPropertyGrid.PropertyOrderAttribute(3)>
  Public Property ImpDsTypeProE As Boolean
    Get
      Return _ImpDsTypeProE
    End Get
    Set(value As Boolean)
      _ImpDsTypeProE = value
    End Set
  End Property

  ''' <summary>
  ''' Enables the Catia family. The next read of ObjectTypeLists adds or removes its three part,
  ''' product and drawing object types.
  ''' </summary>
  <ComponentModel.DisplayName("4-Catia")>
  <ComponentModel.Description("Catia Datasets")>
  <ComponentModel.Category(Category01)>
  <VALSALOR.Tools.OrderedPropertyGrid.PropertyOrderAttribute(4)>
  Public Property ImpDsTypeCatia As Boolean
    Get
      Return _ImpDsTypeCatia
    End Get
    Set(value As Boolean)
      _ImpDsTypeCatia = value
    End Set
  End Property

  ''' <summary>
  ''' Enables the JT family. The next read of ObjectTypeLists adds or removes its two object types.
  ''' </summary>
  <ComponentModel.DisplayName("5-JT")>
  <ComponentModel.Description("JT Datasets")>
  <ComponentModel.Category(Category01)>
  <VALSALOR.Tools.OrderedPropertyGrid.PropertyOrderAttribute(5)>
  Public Property ImpDsTypeJt As Boolean
    Get
      Return _ImpDsTypeJt
    End Get
    Set(value As Boolean)
      _ImpDsTypeJt = value
    End Set
  End Property

  ''' <summary>
  ''' Enables the STEP family. Besides adding or removing its two object types, it also makes the
  ''' dataset type list begin with 'STEP','StepAssembly'.
  ''' </summary>
  <ComponentModel.DisplayName("6-Step")>
  <ComponentModel.Description("Step Datasets")>
  <ComponentModel.Category(Category01)>
  <VALSALOR.Tools.OrderedPropertyGrid.PropertyOrderAttribute(6)>
  Public Property ImpDsTypeStep As Boolean
    Get
      Return _ImpDsTypeStep
    End Get
    Set(value As Boolean)
      _ImpDsTypeStep = value
    End Set
  End Property

  ''' <summary>
  ''' The getter does more than read. It builds fresh descriptors for all predefined object types,
  ''' brings the stored list into line with the six family flags, and only then returns the list.
  ''' Every read can therefore add or remove entries, and a flag change takes effect on the next
  ''' read, not when the flag is set. The grid edits this list through a dedicated editor.
  ''' </summary>
  <ComponentModel.DisplayName("7-ObjectType List")>
  <ComponentModel.Description("Please define the ObjectTypes which should be import" & vbNewLine &
                              "#Example for one Object: 'NX', 'UGMASTER', 'master (UGMASTER)', 'UGMASTER', 'Master', 'UGMASTER', 'UGPART'")>
  <ComponentModel.Category(Category01)>
  <VALSALOR.Tools.OrderedPropertyGrid.PropertyOrderAttribute(4)>
  <ComponentModel.Editor(GetType(ProcessGroupConfig.ObjectTypeDefinitions_Editor_cls), GetType(Drawing.Design.UITypeEditor))>
  Public Property ObjectTypeLists() As DatsetObjectTypesList_cls
    Get

#Region " --- add default Objecttypes--- "

      'NX
      Dim _Objectype_ugmaster_lp As New TCDatsetObjectTyp("NX", "UGMASTER", "master (UGMASTER)", "UGMASTER", "Master", "UGMASTER", "UGPART")
      Dim _Objectype_UGPART_lp As New TCDatsetObjectTyp("NX", "UGPART", "spec. (UGPART)", "UGPART", "Spec.", "UGPART", "UGPART")
      Dim _Objectype_UGALTREP_lp As New TCDatsetObjectTyp("NX", "UGALTREP", "altrep. (UGALTREP)", "UGALTREP", "Altr.", "UGALTREP", "UGPART")
      Dim _Objectype_UGSCENARIO_lp As New TCDatsetObjectTyp("NX", "UGSCENARIO", "scenar.Fem (UGSCENARIO)", "UGSCENARIO", "Scenar.", "UGSCENARIO", "UGPART")
      Dim _Objectype_UGMANIFESTATION_lp As New TCDatsetObjectTyp("NX", "UGMANIFESTATION", "manifes. (UGMANIFESTATION)", "UGMANIFESTATION", "Manif.", "UGMANIFESTATION", "UGPART")
      Dim _Objectype_NXSIMULATION_lp As New TCDatsetObjectTyp("NX", "NXSIMULATION", "simul. (NXSIMULATION)", "NXSIMULATION", "Simul.", "NXSIMULATION", "UGPART")
      Dim _Objectype_CAEGEOM_lp As New TCDatsetObjectTyp("NX", "CAEGEOM", "cae.Geom (CAEGEOM)", "CAEGEOM", "CAEgeom", "CAEGEOM", "UGPART")
      Dim _Objectype_CAEMESH_lp As New TCDatsetObjectTyp("NX", "CAEMESH", "cae.Mesh (CAEMESH)", "CAEMESH", "CAEmesh", "CAEMesh", "UGPART")
      Dim _Objectype_CAESOLUTION_lp As New TCDatsetObjectTyp("NX", "CAESOLUTION", "cae.Solu. (CAESOLUTION)", "CAESOLUTION", "CAESolu.", "CAESolution", "UGPART")

      'Ideas
      Dim _Objectype_ID_SINGLEPART_lp As New TCDatsetObjectTyp("Ideas", NameMapping.UgDataSetTypeNamesTc_Enum.IdeasPart.ToString.ToUpper, "i-deas.SP (i-deas Singlepart)", NameMapping.UgDataSetTypeNamesTc_Enum.IdeasPart.ToString.ToUpper, "id.SP", "IdeasPart", "IdeasPart")
      Dim _Objectype_ID_ASSEMBLY_lp As New TCDatsetObjectTyp("Ideas", NameMapping.UgDataSetTypeNamesTc_Enum.IdeasAssembly.ToString.ToUpper, "i-deas.AS (i-deas Assembly)", NameMapping.UgDataSetTypeNamesTc_Enum.IdeasAssembly.ToString.ToUpper, "id.AS", "IdeasAssembly", "IdeasAssembly")
      Dim _Objectype_ID_DRAWING_lp As New TCDatsetObjectTyp("Ideas", NameMapping.UgDataSetTypeNamesTc_Enum.IdeasDrawing.ToString.ToUpper, "i-deas.DRW (i-deas Drawing)", NameMapping.UgDataSetTypeNamesTc_Enum.IdeasDrawing.ToString.ToUpper, "id.DRW", "IdeasDrawing", "IdeasDrawing")

      'ProE
      Dim _Objectype_PART_lp As New TCDatsetObjectTyp("ProE", NameMapping.UgDataSetTypeNamesTc_Enum.ProPrt.ToString.ToUpper, "ProE.SP (ProE Singlepart)", NameMapping.UgDataSetTypeNamesTc_Enum.ProPrt.ToString.ToUpper, "pe.SP", "ProPrt", "PrtFile")
      Dim _Objectype_ASSEMBLY_lp As New TCDatsetObjectTyp("ProE", NameMapping.UgDataSetTypeNamesTc_Enum.ProAsm.ToString.ToUpper, "ProE.AP (ProE Assembly)", NameMapping.UgDataSetTypeNamesTc_Enum.ProAsm.ToString.ToUpper, "pe.AS", "ProAsm", "AsmFile")
      Dim _Objectype_DRAWING_lp As New TCDatsetObjectTyp("ProE", NameMapping.UgDataSetTypeNamesTc_Enum.ProDrw.ToString.ToUpper, "ProE.DRW (ProE Drawing)", NameMapping.UgDataSetTypeNamesTc_Enum.ProDrw.ToString.ToUpper, "pe.DRW", "ProDrw", "DrwFile")

      'Catia
      Dim _Objectype_CPART_lp As New TCDatsetObjectTyp("Catia", NameMapping.UgDataSetTypeNamesTc_Enum.CATPart.ToString.ToUpper, "Catia.SP (Catia Singlepart)", NameMapping.UgDataSetTypeNamesTc_Enum.CATPart.ToString.ToUpper, "ca.SP", "CATPart", "catpart")
      Dim _Objectype_CPRODUCT_lp As New TCDatsetObjectTyp("Catia", NameMapping.UgDataSetTypeNamesTc_Enum.CATProduct.ToString.ToUpper, "Catia.AP (Catia Assembly)", NameMapping.UgDataSetTypeNamesTc_Enum.CATProduct.ToString.ToUpper, "ca.AP", "CATProduct", "catproduct")
      Dim _Objectype_CDRAWING_lp As New TCDatsetObjectTyp("Catia", NameMapping.UgDataSetTypeNamesTc_Enum.CATDrawing.ToString.ToUpper, "Catia.DRW (Catia Drawing)", NameMapping.UgDataSetTypeNamesTc_Enum.CATDrawing.ToString.ToUpper, "ca.DRW", "CATDrawing", "catdrawing")

      'JT
      Dim _Objectype_JTPART_lp As New TCDatsetObjectTyp("JT", NameMapping.UgDataSetTypeNamesTc_Enum.DirectModel.ToString.ToUpper, "JT.SP (DirectModel)", NameMapping.UgDataSetTypeNamesTc_Enum.DirectModel.ToString.ToUpper, "jt.SP", "DirectModel", "JTPART")
      Dim _Objectype_JTPRODUCT_lp As New TCDatsetObjectTyp("JT", NameMapping.UgDataSetTypeNamesTc_Enum.DirectModelAssembly.ToString.ToUpper, "JT.AP (DirectModelAssembly)", NameMapping.UgDataSetTypeNamesTc_Enum.DirectModelAssembly.ToString.ToUpper, "jt.AP", "DirectModelAssembly", "ConfiguredAssembly")

      'STEP
      Dim _Objectype_STEP_lp As New TCDatsetObjectTyp("STEP", NameMapping.UgDataSetTypeNamesTc_Enum.STEP.ToString.ToUpper, "STEP.SP data eXcange (.stp)", NameMapping.UgDataSetTypeNamesTc_Enum.STEP.ToString.ToUpper, "stp.SP", "STEP", "STEP")
      Dim _Objectype_STEPASSEMBLY_lp As New TCDatsetObjectTyp("STEP", NameMapping.UgDataSetTypeNamesTc_Enum.StepAssemblyFile.ToString.ToUpper, "STEP.Assembly data eXcange (.stp)", NameMapping.UgDataSetTypeNamesTc_Enum.StepAssemblyFile.ToString.ToUpper, "stp.AP", "StepAssembly", "StepAssemblyFile")

#End Region ' --- add default Objecttypes--- 

      'Ojecttypes for NX
      If ImpDsTypeNx Then
        ' A descriptor is added only when no entry with the same Name exists. An entry already in
        ' the list, including one changed in the editor, is kept as it is and not replaced by the
        ' fresh default.
        If Not ObjectTypeLists_lp.TC_Objecttypes.Any(Function(x) x.Name = _Objectype_ugmaster_lp.Name) Then
          ObjectTypeLists_lp.TC_Objecttypes.Add(_Objectype_ugmaster_lp)
          ' Items receives the DataSetObjectType of the same descriptor, keeping the two
          ' collections in step. The removal branch finds this object again by its Name.
          ObjectTypeLists_lp.Items.Add(_Objectype_ugmaster_lp.DataSetObjectType)
        End If
        If Not ObjectTypeLists_lp.TC_Objecttypes.Any(Function(x) x.Name = _Objectype_UGPART_lp.Name) Then
          ObjectTypeLists_lp.TC_Objecttypes.Add(_Objectype_UGPART_lp)
          ObjectTypeLists_lp.Items.Add(_Objectype_UGPART_lp.DataSetObjectType)
        End If
        If Not ObjectTypeLists_lp.TC_Objecttypes.Any(Function(x) x.Name = _Objectype_UGALTREP_lp.Name) Then
          ObjectTypeLists_lp.TC_Objecttypes.Add(_Objectype_UGALTREP_lp)
          ObjectTypeLists_lp.Items.Add(_Objectype_UGALTREP_lp.DataSetObjectType)
        End If
        If Not ObjectTypeLists_lp.TC_Objecttypes.Any(Function(x) x.Name = _Objectype_UGSCENARIO_lp.Name) Then
          ObjectTypeLists_lp.TC_Objecttypes.Add(_Objectype_UGSCENARIO_lp)
          ObjectTypeLists_lp.Items.Add(_Objectype_UGSCENARIO_lp.DataSetObjectType)
        End If
        If Not ObjectTypeLists_lp.TC_Objecttypes.Any(Function(x) x.Name = _Objectype_UGMANIFESTATION_lp.Name) Then
          ObjectTypeLists_lp.TC_Objecttypes.Add(_Objectype_UGMANIFESTATION_lp)
          ObjectTypeLists_lp.Items.Add(_Objectype_UGMANIFESTATION_lp.DataSetObjectType)
        End If
        If Not ObjectTypeLists_lp.TC_Objecttypes.Any(Function(x) x.Name = _Objectype_NXSIMULATION_lp.Name) Then
          ObjectTypeLists_lp.TC_Objecttypes.Add(_Objectype_NXSIMULATION_lp)
          ObjectTypeLists_lp.Items.Add(_Objectype_NXSIMULATION_lp.DataSetObjectType)
        End If
        If Not ObjectTypeLists_lp.TC_Objecttypes.Any(Function(x) x.Name = _Objectype_CAEGEOM_lp.Name) Then
          ObjectTypeLists_lp.TC_Objecttypes.Add(_Objectype_CAEGEOM_lp)
          ObjectTypeLists_lp.Items.Add(_Objectype_CAEGEOM_lp.DataSetObjectType)
        End If
        If Not ObjectTypeLists_lp.TC_Objecttypes.Any(Function(x) x.Name = _Objectype_CAEMESH_lp.Name) Then
          ObjectTypeLists_lp.TC_Objecttypes.Add(_Objectype_CAEMESH_lp)
          ObjectTypeLists_lp.Items.Add(_Objectype_CAEMESH_lp.DataSetObjectType)
        End If
        If Not ObjectTypeLists_lp.TC_Objecttypes.Any(Function(x) x.Name = _Objectype_CAESOLUTION_lp.Name) Then
          ObjectTypeLists_lp.TC_Objecttypes.Add(_Objectype_CAESOLUTION_lp)
          ObjectTypeLists_lp.Items.Add(_Objectype_CAESOLUTION_lp.DataSetObjectType)
        End If
      Else

        ' With the flag off, every TC_Objecttypes entry with this Name is removed, duplicates
        ' included. The Any check only skips the removal work when nothing matches.
        If ObjectTypeLists_lp.TC_Objecttypes.Any(Function(x) x.Name = _Objectype_ugmaster_lp.Name) Then
          ObjectTypeLists_lp.TC_Objecttypes.RemoveAll(Function(x) x.Name = _Objectype_ugmaster_lp.Name)
          ' Items is matched by the DataSetObjectType name, not the descriptor name, because the
          ' add branch stored the DataSetObjectType there.
          ObjectTypeLists_lp.Items.RemoveAll(Function(x) x.Name = _Objectype_ugmaster_lp.DataSetObjectType.Name)
        End If
        If ObjectTypeLists_lp.TC_Objecttypes.Any(Function(x) x.Name = _Objectype_UGPART_lp.Name) Then
          ObjectTypeLists_lp.TC_Objecttypes.RemoveAll(Function(x) x.Name = _Objectype_UGPART_lp.Name)
          ObjectTypeLists_lp.Items.RemoveAll(Function(x) x.Name = _Objectype_UGPART_lp.DataSetObjectType.Name)
        End If
        If ObjectTypeLists_lp.TC_Objecttypes.Any(Function(x) x.Name = _Objectype_UGALTREP_lp.Name) Then
          ObjectTypeLists_lp.TC_Objecttypes.RemoveAll(Function(x) x.Name = _Objectype_UGALTREP_lp.Name)
          ObjectTypeLists_lp.Items.RemoveAll(Function(x) x.Name = _Objectype_UGALTREP_lp.DataSetObjectType.Name)
        End If
        If ObjectTypeLists_lp.TC_Objecttypes.Any(Function(x) x.Name = _Objectype_UGSCENARIO_lp.Name) Then
          ObjectTypeLists_lp.TC_Objecttypes.RemoveAll(Function(x) x.Name = _Objectype_UGSCENARIO_lp.Name)
          ObjectTypeLists_lp.Items.RemoveAll(Function(x) x.Name = _Objectype_UGSCENARIO_lp.DataSetObjectType.Name)
        End If
        If ObjectTypeLists_lp.TC_Objecttypes.Any(Function(x) x.Name = _Objectype_UGMANIFESTATION_lp.Name) Then
          ObjectTypeLists_lp.TC_Objecttypes.RemoveAll(Function(x) x.Name = _Objectype_UGMANIFESTATION_lp.Name)
          ObjectTypeLists_lp.Items.RemoveAll(Function(x) x.Name = _Objectype_UGMANIFESTATION_lp.DataSetObjectType.Name)
        End If
        If ObjectTypeLists_lp.TC_Objecttypes.Any(Function(x) x.Name = _Objectype_NXSIMULATION_lp.Name) Then
          ObjectTypeLists_lp.TC_Objecttypes.RemoveAll(Function(x) x.Name = _Objectype_NXSIMULATION_lp.Name)
          ObjectTypeLists_lp.Items.RemoveAll(Function(x) x.Name = _Objectype_NXSIMULATION_lp.DataSetObjectType.Name)
        End If
        If ObjectTypeLists_lp.TC_Objecttypes.Any(Function(x) x.Name = _Objectype_CAEGEOM_lp.Name) Then
          ObjectTypeLists_lp.TC_Objecttypes.RemoveAll(Function(x) x.Name = _Objectype_CAEGEOM_lp.Name)
          ObjectTypeLists_lp.Items.RemoveAll(Function(x) x.Name = _Objectype_CAEGEOM_lp.DataSetObjectType.Name)
        End If
        If ObjectTypeLists_lp.TC_Objecttypes.Any(Function(x) x.Name = _Objectype_CAEMESH_lp.Name) Then
          ObjectTypeLists_lp.TC_Objecttypes.RemoveAll(Function(x) x.Name = _Objectype_CAEMESH_lp.Name)
          ObjectTypeLists_lp.Items.RemoveAll(Function(x) x.Name = _Objectype_CAEMESH_lp.DataSetObjectType.Name)
        End If
        If ObjectTypeLists_lp.TC_Objecttypes.Any(Function(x) x.Name = _Objectype_CAESOLUTION_lp.Name) Then
          ObjectTypeLists_lp.TC_Objecttypes.RemoveAll(Function(x) x.Name = _Objectype_CAESOLUTION_lp.Name)
          ObjectTypeLists_lp.Items.RemoveAll(Function(x) x.Name = _Objectype_CAESOLUTION_lp.DataSetObjectType.Name)
        End If

      End If

      'Ojecttypes for Ideas
      If ImpDsTypeIdeas Then
        ' Same add-if-missing rule for the Ideas types: existing entries with a matching Name are
        ' left unchanged.
        If Not ObjectTypeLists_lp.TC_Objecttypes.Any(Function(x) x.Name = _Objectype_ID_SINGLEPART_lp.Name) Then
          ObjectTypeLists_lp.TC_Objecttypes.Add(_Objectype_ID_SINGLEPART_lp)
          ObjectTypeLists_lp.Items.Add(_Objectype_ID_SINGLEPART_lp.DataSetObjectType)
        End If
        If Not ObjectTypeLists_lp.TC_Objecttypes.Any(Function(x) x.Name = _Objectype_ID_ASSEMBLY_lp.Name) Then
          ObjectTypeLists_lp.TC_Objecttypes.Add(_Objectype_ID_ASSEMBLY_lp)
          ObjectTypeLists_lp.Items.Add(_Objectype_ID_ASSEMBLY_lp.DataSetObjectType)
        End If
        If Not ObjectTypeLists_lp.TC_Objecttypes.Any(Function(x) x.Name = _Objectype_ID_DRAWING_lp.Name) Then
          ObjectTypeLists_lp.TC_Objecttypes.Add(_Objectype_ID_DRAWING_lp)
          ObjectTypeLists_lp.Items.Add(_Objectype_ID_DRAWING_lp.DataSetObjectType)
        End If
      Else

        ' Ideas off removes its three types from both collections, using the same Name matching as
        ' the add branch.
        If ObjectTypeLists_lp.TC_Objecttypes.Any(Function(x) x.Name = _Objectype_ID_SINGLEPART_lp.Name) Then
          ObjectTypeLists_lp.TC_Objecttypes.RemoveAll(Function(x) x.Name = _Objectype_ID_SINGLEPART_lp.Name)
          ObjectTypeLists_lp.Items.RemoveAll(Function(x) x.Name = _Objectype_ID_SINGLEPART_lp.DataSetObjectType.Name)
        End If
        If ObjectTypeLists_lp.TC_Objecttypes.Any(Function(x) x.Name = _Objectype_ID_ASSEMBLY_lp.Name) Then
          ObjectTypeLists_lp.TC_Objecttypes.RemoveAll(Function(x) x.Name = _Objectype_ID_ASSEMBLY_lp.Name)
          ObjectTypeLists_lp.Items.RemoveAll(Function(x) x.Name = _Objectype_ID_ASSEMBLY_lp.DataSetObjectType.Name)
        End If
        If ObjectTypeLists_lp.TC_Objecttypes.Any(Function(x) x.Name = _Objectype_ID_DRAWING_lp.Name) Then
          ObjectTypeLists_lp.TC_Objecttypes.RemoveAll(Function(x) x.Name = _Objectype_ID_DRAWING_lp.Name)
          ObjectTypeLists_lp.Items.RemoveAll(Function(x) x.Name = _Objectype_ID_DRAWING_lp.DataSetObjectType.Name)
        End If
      End If

      'Ojecttypes for ProE
      If ImpDsTypeProE Then
        ' ProE on: each of its three types is added to both collections unless an entry with the
        ' same Name is already present.
        If Not ObjectTypeLists_lp.TC_Objecttypes.Any(Function(x) x.Name = _Objectype_PART_lp.Name) Then
          ObjectTypeLists_lp.TC_Objecttypes.Add(_Objectype_PART_lp)
          ObjectTypeLists_lp.Items.Add(_Objectype_PART_lp.DataSetObjectType)
        End If
        If Not ObjectTypeLists_lp.TC_Objecttypes.Any(Function(x) x.Name = _Objectype_ASSEMBLY_lp.Name) Then
          ObjectTypeLists_lp.TC_Objecttypes.Add(_Objectype_ASSEMBLY_lp)
          ObjectTypeLists_lp.Items.Add(_Objectype_ASSEMBLY_lp.DataSetObjectType)
        End If
        If Not ObjectTypeLists_lp.TC_Objecttypes.Any(Function(x) x.Name = _Objectype_DRAWING_lp.Name) Then
          ObjectTypeLists_lp.TC_Objecttypes.Add(_Objectype_DRAWING_lp)
          ObjectTypeLists_lp.Items.Add(_Objectype_DRAWING_lp.DataSetObjectType)
        End If
      Else

        ' ProE off removes each of its three types from TC_Objecttypes and from Items.
        If ObjectTypeLists_lp.TC_Objecttypes.Any(Function(x) x.Name = _Objectype_PART_lp.Name) Then
          ObjectTypeLists_lp.TC_Objecttypes.RemoveAll(Function(x) x.Name = _Objectype_PART_lp.Name)
          ObjectTypeLists_lp.Items.RemoveAll(Function(x) x.Name = _Objectype_PART_lp.DataSetObjectType.Name)
        End If
        If ObjectTypeLists_lp.TC_Objecttypes.Any(Function(x) x.Name = _Objectype_ASSEMBLY_lp.Name) Then
          ObjectTypeLists_lp.TC_Objecttypes.RemoveAll(Function(x) x.Name = _Objectype_ASSEMBLY_lp.Name)
          ObjectTypeLists_lp.Items.RemoveAll(Function(x) x.Name = _Objectype_ASSEMBLY_lp.DataSetObjectType.Name)
        End If
        If ObjectTypeLists_lp.TC_Objecttypes.Any(Function(x) x.Name = _Objectype_DRAWING_lp.Name) Then
          ObjectTypeLists_lp.TC_Objecttypes.RemoveAll(Function(x) x.Name = _Objectype_DRAWING_lp.Name)
          ObjectTypeLists_lp.Items.RemoveAll(Function(x) x.Name = _Objectype_DRAWING_lp.DataSetObjectType.Name)
        End If
      End If

      'Ojecttypes for Catia
      If ImpDsTypeCatia Then
        ' Catia on: its part, product and drawing types are added unless their names already
        ' occur.
        If Not ObjectTypeLists_lp.TC_Objecttypes.Any(Function(x) x.Name = _Objectype_CPART_lp.Name) Then
          ObjectTypeLists_lp.TC_Objecttypes.Add(_Objectype_CPART_lp)
          ObjectTypeLists_lp.Items.Add(_Objectype_CPART_lp.DataSetObjectType)
        End If
        If Not ObjectTypeLists_lp.TC_Objecttypes.Any(Function(x) x.Name = _Objectype_CPRODUCT_lp.Name) Then
          ObjectTypeLists_lp.TC_Objecttypes.Add(_Objectype_CPRODUCT_lp)
          ObjectTypeLists_lp.Items.Add(_Objectype_CPRODUCT_lp.DataSetObjectType)
        End If
        If Not ObjectTypeLists_lp.TC_Objecttypes.Any(Function(x) x.Name = _Objectype_CDRAWING_lp.Name) Then
          ObjectTypeLists_lp.TC_Objecttypes.Add(_Objectype_CDRAWING_lp)
          ObjectTypeLists_lp.Items.Add(_Objectype_CDRAWING_lp.DataSetObjectType)
        End If
      Else

        ' Catia off removes the three Catia types from both collections.
        If ObjectTypeLists_lp.TC_Objecttypes.Any(Function(x) x.Name = _Objectype_CPART_lp.Name) Then
          ObjectTypeLists_lp.TC_Objecttypes.RemoveAll(Function(x) x.Name = _Objectype_CPART_lp.Name)
          ObjectTypeLists_lp.Items.RemoveAll(Function(x) x.Name = _Objectype_CPART_lp.DataSetObjectType.Name)
        End If
        If ObjectTypeLists_lp.TC_Objecttypes.Any(Function(x) x.Name = _Objectype_CPRODUCT_lp.Name) Then
          ObjectTypeLists_lp.TC_Objecttypes.RemoveAll(Function(x) x.Name = _Objectype_CPRODUCT_lp.Name)
          ObjectTypeLists_lp.Items.RemoveAll(Function(x) x.Name = _Objectype_CPRODUCT_lp.DataSetObjectType.Name)
        End If
        If ObjectTypeLists_lp.TC_Objecttypes.Any(Function(x) x.Name = _Objectype_CDRAWING_lp.Name) Then
          ObjectTypeLists_lp.TC_Objecttypes.RemoveAll(Function(x) x.Name = _Objectype_CDRAWING_lp.Name)
          ObjectTypeLists_lp.Items.RemoveAll(Function(x) x.Name = _Objectype_CDRAWING_lp.DataSetObjectType.Name)
        End If
      End If

      'Ojecttypes for JT
      If ImpDsTypeJt Then
        ' JT on: both JT types are added to the two collections when missing.
        If Not ObjectTypeLists_lp.TC_Objecttypes.Any(Function(x) x.Name = _Objectype_JTPART_lp.Name) Then
          ObjectTypeLists_lp.TC_Objecttypes.Add(_Objectype_JTPART_lp)
          ObjectTypeLists_lp.Items.Add(_Objectype_JTPART_lp.DataSetObjectType)
        End If
        If Not ObjectTypeLists_lp.TC_Objecttypes.Any(Function(x) x.Name = _Objectype_JTPRODUCT_lp.Name) Then
          ObjectTypeLists_lp.TC_Objecttypes.Add(_Objectype_JTPRODUCT_lp)
          ObjectTypeLists_lp.Items.Add(_Objectype_JTPRODUCT_lp.DataSetObjectType)
        End If
      Else

        ' JT off removes both JT types from the two collections.
        If ObjectTypeLists_lp.TC_Objecttypes.Any(Function(x) x.Name = _Objectype_JTPART_lp.Name) Then
          ObjectTypeLists_lp.TC_Objecttypes.RemoveAll(Function(x) x.Name = _Objectype_JTPART_lp.Name)
          ObjectTypeLists_lp.Items.RemoveAll(Function(x) x.Name = _Objectype_JTPART_lp.DataSetObjectType.Name)
        End If
        If ObjectTypeLists_lp.TC_Objecttypes.Any(Function(x) x.Name = _Objectype_JTPRODUCT_lp.Name) Then
          ObjectTypeLists_lp.TC_Objecttypes.RemoveAll(Function(x) x.Name = _Objectype_JTPRODUCT_lp.Name)
          ObjectTypeLists_lp.Items.RemoveAll(Function(x) x.Name = _Objectype_JTPRODUCT_lp.DataSetObjectType.Name)
        End If
      End If

      'Ojecttypes for STEP
      If ImpDsTypeStep Then
        ' STEP on: the single-file and assembly types are added when missing.
        If Not ObjectTypeLists_lp.TC_Objecttypes.Any(Function(x) x.Name = _Objectype_STEP_lp.Name) Then
          ObjectTypeLists_lp.TC_Objecttypes.Add(_Objectype_STEP_lp)
          ObjectTypeLists_lp.Items.Add(_Objectype_STEP_lp.DataSetObjectType)
        End If
        If Not ObjectTypeLists_lp.TC_Objecttypes.Any(Function(x) x.Name = _Objectype_STEPASSEMBLY_lp.Name) Then
          ObjectTypeLists_lp.TC_Objecttypes.Add(_Objectype_STEPASSEMBLY_lp)
          ObjectTypeLists_lp.Items.Add(_Objectype_STEPASSEMBLY_lp.DataSetObjectType)
        End If
      Else

        ' STEP off removes both STEP types from TC_Objecttypes and Items.
        If ObjectTypeLists_lp.TC_Objecttypes.Any(Function(x) x.Name = _Objectype_STEP_lp.Name) Then
          ObjectTypeLists_lp.TC_Objecttypes.RemoveAll(Function(x) x.Name = _Objectype_STEP_lp.Name)
          ObjectTypeLists_lp.Items.RemoveAll(Function(x) x.Name = _Objectype_STEP_lp.DataSetObjectType.Name)
        End If
        If ObjectTypeLists_lp.TC_Objecttypes.Any(Function(x) x.Name = _Objectype_STEPASSEMBLY_lp.Name) Then
          ObjectTypeLists_lp.TC_Objecttypes.RemoveAll(Function(x) x.Name = _Objectype_STEPASSEMBLY_lp.Name)
          ObjectTypeLists_lp.Items.RemoveAll(Function(x) x.Name = _Objectype_STEPASSEMBLY_lp.DataSetObjectType.Name)
        End If
      End If


      ' Callers receive the list only after the sync above, so what they see always reflects the
      ' current family flags.
      Return ObjectTypeLists_lp
    End Get
    Set(value As DatsetObjectTypesList_cls)
      ' Assigning a list does not sync it. The family flags are applied the next time the getter
      ' runs.
      ObjectTypeLists_lp = value
    End Set
  End Property

  ''' <summary>
  ''' Builds the quoted, comma-separated list of family names plus any extra DS_Types values from
  ''' the active object types.
  ''' </summary>
  <ComponentModel.DisplayName("1 - List of DS.Types to import into JobManger")>
  <ComponentModel.Description("to import into JobManger")>
  <ComponentModel.Category(Category02)>
  <VALSALOR.Tools.OrderedPropertyGrid.PropertyOrderAttribute(1)>
  Public ReadOnly Property ImpDsTypes As String
    Get
      Dim _ImpDsTypes_lp As String = ""

      ' Plain assignment here does the same as appending, because the string is still empty at
      ' this point.
      If ImpDsTypeNx Then _ImpDsTypes_lp = "'NX',"
      If ImpDsTypeIdeas Then _ImpDsTypes_lp += "'Ideas',"
      If ImpDsTypeProE Then _ImpDsTypes_lp += "'ProE',"
      If ImpDsTypeCatia Then _ImpDsTypes_lp += "'Catia',"
      If ImpDsTypeJt Then _ImpDsTypes_lp += "'JT',"
      If ImpDsTypeStep Then _ImpDsTypes_lp += "'STEP',"

      ' Reading ObjectTypeLists syncs the list first. Each active entry then appends its DS_Types
      ' value unless the text built so far already contains it. String.Contains is an ordinal,
      ' case-sensitive substring test, so once 'NX' is in the text, a DS_Types value of NX is not
      ' added again.
      For Each TC_ObjectType_lp As TCDatsetObjectTyp In ObjectTypeLists.TC_Objecttypes
        If TC_ObjectType_lp.DS_Types IsNot Nothing AndAlso Not _ImpDsTypes_lp.Contains(TC_ObjectType_lp.DS_Types) And TC_ObjectType_lp.isActive Then
          _ImpDsTypes_lp &= "'" & TC_ObjectType_lp.DS_Types & "',"
        End If
      Next

      ' TrimEnd removes the trailing comma. For example, with NX and STEP on and nothing new from
      ' the list, 'NX','STEP', is returned as 'NX','STEP'. With no family enabled and no active
      ' entries, the result is an empty string.
      Return _ImpDsTypes_lp.TrimEnd(",")
    End Get
  End Property

  ''' <summary>
  ''' Returns fixed script text, the same pattern the next property's description says to replace in
  ''' SQL files. The property only returns this constant.
  ''' </summary>
  Public ReadOnly Property TCSQL_PDATASETTYPE_pdatasettype_name_1ScriptDefault As String
    Get
      Return "'UGMASTER','UGPART','UGALTREP','#TCSQL_PDATASETTYPE_pdatasettype_name#'"
    End Get
  End Property

  ''' <summary>
  ''' Builds the quoted list of dataset types from the active object types. It reads
  ''' ObjectTypeLists, so the family flags are applied before the loop runs.
  ''' </summary>
  <ComponentModel.DisplayName("2 - TC 'Dataset Types' to import (contained in IR)")>
  <ComponentModel.Description("List shows Type's of Dataset that will be imported into JobMgr." & vbNewLine &
                              "Import will be done only for Datasets that containt below IR" & vbNewLine &
                              "#Doc: Replace in sql files 'UGMASTER','UGPART','UGALTREP','#TCSQL_PDATASETTYPE_pdatasettype_name#'")>
  <ComponentModel.Category(Category02)>
  <VALSALOR.Tools.OrderedPropertyGrid.PropertyOrderAttribute(2)>
  Public ReadOnly Property TCSQL_PDATASETTYPE_pdatasettype_name_2SiteDefault As String
    Get

      Dim _DS_Types_lp As String = ""

      ' With STEP on, 'STEP','StepAssembly', is written first, whatever the object type list
      ' holds.
      If ImpDsTypeStep Then _DS_Types_lp += "'STEP','StepAssembly',"

      For Each TC_ObjectType_lp As TCDatsetObjectTyp In ObjectTypeLists.TC_Objecttypes
        If TC_ObjectType_lp.isActive = True Then
          ' Duplicates are detected by an ordinal substring search on the text built so far. For
          ' example, an active entry whose dataset type is STEP is not added again after 'STEP' is
          ' already present.
          If Not _DS_Types_lp.Contains(TC_ObjectType_lp.TC_Dataset_Type) Then
            _DS_Types_lp &= "'" & TC_ObjectType_lp.TC_Dataset_Type & "',"
          End If
        End If
      Next

      ' Removes the trailing comma. If STEP is off and no entry is active, the result is empty.
      Return _DS_Types_lp.TrimEnd(",")

    End Get
  End Property

  ''' <summary>
  ''' Returns fixed script text, the same pattern the next property's description names for
  ''' replacement in SQL files.
  ''' </summary>
  Public ReadOnly Property TCSQL_PREF_NAMES_pval_0_1ScriptDefault As String
    Get
      Return "'UGPART','#TCSQL_PREF_NAMES_pval_0#'"
    End Get
  End Property

  ''' <summary>
  ''' Builds the quoted list of named-reference file types from the active object types, after
  ''' ObjectTypeLists has applied the family flags.
  ''' </summary>
  <ComponentModel.DisplayName("3 - TC 'NamedRef.Type' (File Types)")>
  <ComponentModel.Description("List shows file types that containing the document content in Named references" & vbNewLine &
                              "#Doc: Replace in sql files 'UGPART','#TCSQL_PREF_NAMES_pval_0#'")>
  <ComponentModel.Category(Category02)>
  <VALSALOR.Tools.OrderedPropertyGrid.PropertyOrderAttribute(4)>
  Public ReadOnly Property TCSQL_PREF_NAMES_pval_0_2SiteDefault As String
    Get
      Dim _pval_0_lp = ""
      For Each TC_ObjectType_lp As TCDatsetObjectTyp In ObjectTypeLists.TC_Objecttypes
        If TC_ObjectType_lp.isActive Then
          ' Uses the same ordinal substring test as the other lists, so a file type shared by
          ' several active entries appears only once.
          If Not _pval_0_lp.Contains(TC_ObjectType_lp.TC_NamedRef_Type) Then
            _pval_0_lp &= "'" & TC_ObjectType_lp.TC_NamedRef_Type & "',"
          End If
        End If
      Next
      ' For example, if the text ends as 'UGPART', the returned value is 'UGPART'. With no active
      ' entry the result is empty.
      Return _pval_0_lp.TrimEnd(",")
    End Get
  End Property

#End Region ' --- PlmDataSetType definitions ---

#Region " --- Multisite eXtent definitions ---"

  ''' <summary>
  ''' Multisite site-id behaviour switch. ResetToDefaultValues sets it to false.
  ''' </summary>
  <ComponentModel.DisplayName("1 - Multisite Import pSiteId behavior")>
  <ComponentModel.Description("if setting are true then vlaue of TC.pSiteId " & vbNewLine &
                              "will be used if Site is not registered in JobMgr. [default:false]")>
  <ComponentModel.Category(Category03)>
  <VALSALOR.Tools.OrderedPropertyGrid.PropertyOrderAttribute(1)>
  Public Property ImpMultiSiteSiteIdBehavior As Boolean
    Get
      Return _ImpMultiSiteSiteIdBehavior
    End Get
    Set(value As Boolean)
      _ImpMultiSiteSiteIdBehavior = value
    End Set
  End Property

  ''' <summary>
  ''' Export reasons that keep a site id off the exported site list. Nothing, the reset value, means
  ''' no reasons are listed.
  ''' </summary>
  <ComponentModel.DisplayName("2 - Export Recorde eXclude via Export Reason")>
  <ComponentModel.Description("if one of defined values matches-like 'ExportRecorde.ExportReason'" & vbNewLine &
                              "then SiteId will not be added to Exported Site List. [default:]!Empty no Value!")>
  <ComponentModel.Category(Category03)>
  <VALSALOR.Tools.OrderedPropertyGrid.PropertyOrderAttribute(1)>
  Public Property ImpMultiSiteEXludeSideIdOnExportRecodesExportReasons As String()
    Get
      Return _ImpMultiSiteEXludeSideIdOnExportRecodesExportReasons
    End Get
    Set(value As String())
      _ImpMultiSiteEXludeSideIdOnExportRecodesExportReasons = value
    End Set
  End Property

#End Region ' --- Multisite eXtent definitions ---

#Region " --- Import definitions ---"

  ''' <summary>
  ''' Debug switch for the import. ResetToDefaultValues sets it to false.
  ''' </summary>
  <ComponentModel.DisplayName("01 - Debug during import [#New: 3.1258;19.08.2016]")>
  <ComponentModel.Description("use debug during import [default:false]")>
  <ComponentModel.Category(Category04)>
  <VALSALOR.Tools.OrderedPropertyGrid.PropertyOrderAttribute(10)>
  Public Property DebugDuringImport As Boolean
    Get
      Return _DebugDuringImport
    End Get
    Set(value As Boolean)
      _DebugDuringImport = value
    End Set
  End Property

  ''' <summary>
  ''' When true, the reset default, import by list always reads and updates the data. When false,
  ''' the site defaults are used.
  ''' </summary>
  <ComponentModel.DisplayName("02 - Import by list:force Import/Update (#New: 3.1276;13.10.2016)")>
  <ComponentModel.Description("If value 'true' then Import will force to read and update Data always. [Default]" & vbNewLine &
                              "If value 'false' then Site defaults is used.")>
  <ComponentModel.Category(Category04)>
  <VALSALOR.Tools.OrderedPropertyGrid.PropertyOrderAttribute(20)>
  Public Property ImportByListDataReadAndImportAlways As Boolean
    Get
      Return _ImportByListDataReadAndImportAlways
    End Get
    Set(value As Boolean)
      _ImportByListDataReadAndImportAlways = value
    End Set
  End Property

  ''' <summary>
  ''' Version counting switch. It defaults to true through ResetToDefaultValues.
  ''' </summary>
  <ComponentModel.DisplayName("03 - DataSet Version count Enable/Disable (#New: 3.1278;26.10.2016)")>
  <ComponentModel.Description("If value 'true' then all existing versions will be count. [Default]" & vbNewLine &
                              "If value 'false' then versions count is disabled (faster)")>
  <ComponentModel.Category(Category04)>
  <VALSALOR.Tools.OrderedPropertyGrid.PropertyOrderAttribute(30)>
  Public Property DataSetVersionsDoCount As Boolean
    Get
      Return _DataSetVersionsDoCount
    End Get
    Set(value As Boolean)
      _DataSetVersionsDoCount = value
    End Set
  End Property

  ''' <summary>
  ''' Number used for the parallel hint. Values of zero or less turn the hint off. The default is 0,
  ''' set by both the initializer and the reset.
  ''' </summary>
  <ComponentModel.DisplayName("04 - use Oracle optimizer hint' '/*+ parallel (n) */' (#New: 3.1401;25.04.2017;R.Holm)")>
  <ComponentModel.Description("If value <= '0' then /*+ parallel (n) */ is not used. [Default]" & vbNewLine &
                              "If value > '0' then /*+ parallel (n) */ is inserted into TC.sql scripts via replace /* #ORA.HINT# */")>
  <ComponentModel.Category(Category04)>
  <VALSALOR.Tools.OrderedPropertyGrid.PropertyOrderAttribute(40)>
  Public Property OraOptiHint_useMax_parallel_n As Integer
    Get
      Return _OraOptiHint_useMax_parallel_n
    End Get
    Set(value As Integer)
      _OraOptiHint_useMax_parallel_n = value
    End Set
  End Property

  ''' <summary>
  ''' Extra optimizer hint text. It is an empty string after a reset.
  ''' </summary>
  <ComponentModel.DisplayName("05 - use additional Oracle optimizer hints #New: 3.1401;25.04.2017;R.Holm)")>
  <ComponentModel.Description("<para />#Doc: see https://docs.oracle.com/cd/B10500_01/server.920/a96533/hintsref.htm")>
  <ComponentModel.Category(Category04)>
  <VALSALOR.Tools.OrderedPropertyGrid.PropertyOrderAttribute(50)>
  Public Property OraOptiHint_Custom As String
    Get
      Return _OraOptiHint_Custom
    End Get
    Set(value As String)
      _OraOptiHint_Custom = value
    End Set
  End Property

  ''' <summary>
  ''' Enables the release-date comparison that uses the threshold below. ResetToDefaultValues sets
  ''' it to false.
  ''' </summary>
  <ComponentModel.DisplayName("06.0 - Compare 'IR release date Obj' -to- 'IR.WSO release date' - on import/update (#New: 3.1463;04.05.2018;P.Varga)")>
  <ComponentModel.Description("If set to true then differenc will be checked" & vbNewLine &
                              " please see also P6.1")>
  <ComponentModel.Category(Category04)>
  <VALSALOR.Tools.OrderedPropertyGrid.PropertyOrderAttribute(60)>
  Public Property IrDateRelStatusObjToIrWSORelDate_CompDo As Boolean
    Get
      Return _IrDateRelStatusObjToIrWSORelDate_CompDo
    End Get
    Set(value As Boolean)
      _IrDateRelStatusObjToIrWSORelDate_CompDo = value
    End Set
  End Property

  ''' <summary>
  ''' Threshold for the release-date comparison. Its 1000 default comes only from the field
  ''' initializer, so a reset does not restore it.
  ''' </summary>
  <ComponentModel.DisplayName("06.1 - defines for P6.0 compair time differenc value (#New: 3.1472;13.07.2018;R.Holm)")>
  <ComponentModel.Description("If time differenc between 'IR release date Obj' and 'IR.WSO release date' " & vbNewLine &
                              " is 'bigger' then this defined value then WRN_202_RelDateIrToStatusObjDif will be set during update import")>
  <ComponentModel.Category(Category04)>
  <VALSALOR.Tools.OrderedPropertyGrid.PropertyOrderAttribute(61)>
  Public Property IrDateRelStatusObjToIrWSORelDate_CompValue As Long
    Get
      Return _IrDateRelStatusObjToIrWSORelDate_CompValue
    End Get
    Set(value As Long)
      _IrDateRelStatusObjToIrWSORelDate_CompValue = value
    End Set
  End Property

  ''' <summary>
  ''' Part family analysis switch. It is true both from its initializer and after a reset.
  ''' </summary>
  <ComponentModel.DisplayName("07 - Partfamily-Analyse on import/update ON/OFF")>
  <ComponentModel.Description("If set to true, Partfamily Analyse will be processd during import." & vbNewLine &
                              "If TC read performance is low please switch off Partfamily Analyse" & vbNewLine &
                              "(#New: 3.1464;13.05.2018;R.Holm)")>
  <ComponentModel.Category(Category04)>
  <VALSALOR.Tools.OrderedPropertyGrid.PropertyOrderAttribute(70)>
  Public Property PFAnalyse As Boolean
    Get
      Return _PFAnalyse
    End Get
    Set(value As Boolean)
      _PFAnalyse = value
    End Set
  End Property

  ''' <summary>
  ''' When false, the reset default, only the last release status is imported.
  ''' </summary>
  <ComponentModel.DisplayName("08 - Import all release states ON/OFF")>
  <ComponentModel.Description("If set to true, all release states will be imported into JobManager and displayes as a list." & vbNewLine &
                              "If set to false (default), only last release status will be imported " & vbNewLine &
                              "(#New: 3.1464;15.05.2018;P.Varga)")>
  <ComponentModel.Category(Category04)>
  <VALSALOR.Tools.OrderedPropertyGrid.PropertyOrderAttribute(80)>
  Public Property ImportRelStatAll As Boolean
    Get
      Return _ImportRelStatAll
    End Get
    Set(value As Boolean)
      _ImportRelStatAll = value
    End Set
  End Property

  ''' <summary>
  ''' NX release version fetch switch. It is true from its initializer and after a reset.
  ''' </summary>
  <ComponentModel.DisplayName("10 - get NX release version on import/update true/false")>
  <ComponentModel.Description("If set to true (default), NX release version will be imported from teamcenter and stored in O.SaveVersion in JobManager." & vbNewLine &
                              "hint: table PNX0APPLICATIONINFOSTORAGE and PUGPARTATTRIBUTES need to be available in teamcenter" & vbNewLine &
                              "#New: 3.1488;19.03.2019;P.Varga)")>
  <ComponentModel.Category(Category04)>
  <VALSALOR.Tools.OrderedPropertyGrid.PropertyOrderAttribute(90)>
  Public Property NXReleaseVersionGet As Boolean
    Get
      Return _NXReleaseVersionGet
    End Get
    Set(value As Boolean)
      _NXReleaseVersionGet = value
    End Set
  End Property

  ''' <summary>
  ''' Message analysis switch. Its true default comes only from the field initializer, because
  ''' ResetToDefaultValues does not assign it.
  ''' </summary>
  <ComponentModel.DisplayName("11 - O.Imp.Msg WRN/ERR analyse true/false")>
  <ComponentModel.Description("If set to true (default), O.Imp.Msg WRN/ERR is analysed during data import" & vbNewLine &
                              "#New: 3.1489;24.04.2019;R.Holm)")>
  <ComponentModel.Category(Category04)>
  <VALSALOR.Tools.OrderedPropertyGrid.PropertyOrderAttribute(91)>
  Public Property DoDataAnalyseOnImport As Boolean
    Get
      Return _DoDataAnalyseOnImport
    End Get
    Set(value As Boolean)
      _DoDataAnalyseOnImport = value
    End Set
  End Property

  ''' <summary>
  ''' Rank analysis switch. Its true default comes only from the field initializer, because
  ''' ResetToDefaultValues does not assign it.
  ''' </summary>
  <ComponentModel.DisplayName("12 - Do Update IR Rank analyse true/false")>
  <ComponentModel.Description("If set to true (default), IR Rank is analysed during data import" & vbNewLine &
                              "If set to false, IR Rank will not be analysed and set to 0" & vbNewLine &
                              "#New: 3.1489;29.04.2019;P.Varga)")>
  <ComponentModel.Category(Category04)>
  <VALSALOR.Tools.OrderedPropertyGrid.PropertyOrderAttribute(92)>
  Public Property DoUpdateRank As Boolean
    Get
      Return _DoUpdateRank
    End Get
    Set(value As Boolean)
      _DoUpdateRank = value
    End Set
  End Property

  ''' <summary>
  ''' Multi-CAD analysis switch. ResetToDefaultValues sets it to false.
  ''' </summary>
  <ComponentModel.DisplayName("13 - Analyse Multi-Cad Assemblies (1 level BOM) true/false")>
  <ComponentModel.Description("If set to true (default is false), it will be analysed on import if an assembly has multicad components (only working for NX assemblies) " & vbNewLine &
                              "If the assembly has an ItemRevision in first BOM level with no UGMaster but with a JT dataset, the AP is marked as 'MultiCad_in1LevelBOM'" & vbNewLine &
                              "If the assembly has an ItemRevision in multi BOM level (not 1 BOM level) with no UGMaster but with a JT dataset, the AP is marked as 'MultiCad_inMultiLevelBOM'" & vbNewLine &
                              "check column 'O.AP.has Multi-CAD' in objects list to determin if the AP is Multi-CAD or not" & vbNewLine &
                              "check column 'O.AP.Multi-CAD IRs' in objects list to see the installed Multi-CAD Item Revisions" & vbNewLine &
                              "(#New: 3.1489;20.08.2019;P.Varga)")>
  <ComponentModel.Category(Category04)>
  <VALSALOR.Tools.OrderedPropertyGrid.PropertyOrderAttribute(93)>
  Public Property AnalyseMultiCadDo As Boolean
    Get
      Return _AnalyseMultiCadDo
    End Get
    Set(value As Boolean)
      _AnalyseMultiCadDo = value
    End Set
  End Property

#End Region ' --- Import definitions ---

#Region " --- Nativ Import definitions ---"

  ''' <summary>
  ''' Native cleanup switch, stored in the native-import backing field declared above.
  ''' </summary>
  <ComponentModel.DisplayName("01 - Native Import Cleanup non existing objects ON/OFF")>
  <ComponentModel.Description("If set to true, all non existing native files will be deleted in the JM.DB " & vbNewLine &
                              "If set to false (default), the import will be triggered without checking if the native file still exists " & vbNewLine &
                              "(#New: 3.1488;30.01.2019;T.Lund)")>
  <ComponentModel.Category(Category05)>
  <VALSALOR.Tools.OrderedPropertyGrid.PropertyOrderAttribute(10)>
  Public Property NativeCleanupNonExistingObjects As Boolean
    Get
      Return NativeCleanupNonExistingObjects_lp
    End Get
    Set(value As Boolean)
      ' The field is updated and PropertyChanged raised only when the value differs. This avoids
      ' redundant notifications to anything bound to the grid.
      If NativeCleanupNonExistingObjects_lp <> value Then
        NativeCleanupNonExistingObjects_lp = value
        OnPropertyChanged(NameOf(NativeCleanupNonExistingObjects))
      End If
    End Set
  End Property

  ''' <summary>
  ''' Switch for the NX BOM analysis on native import, stored in its own backing field.
  ''' </summary>
  <ComponentModel.DisplayName("02 - Use NX BOM Analyse during Import true/false")>
  <ComponentModel.Description("If set to true, then Import Process uses %UGII_BASE_DIR%\NXBIN\ugpc.exe" & vbNewLine &
                              "to analyse and imprt NX Assembly structure Data." & vbNewLine &
                              "Importand: It is needet to have NX installed on Import Computer" & vbNewLine &
                              "(#New: 3.1491;08.03.2020;R.Holm)")>
  <ComponentModel.Category(Category05)>
  <VALSALOR.Tools.OrderedPropertyGrid.PropertyOrderAttribute(11)>
  Public Property NativeNXBOM_DoDataRead As Boolean
    Get
      Return NativeNXBOM_DoDataRead_lp
    End Get
    Set(value As Boolean)
      ' Same change-only update as the cleanup setter. The literal name matches the property, so
      ' listeners receive the same name NameOf would give.
      If NativeNXBOM_DoDataRead_lp <> value Then
        NativeNXBOM_DoDataRead_lp = value
        OnPropertyChanged("NativeNXBOM_DoDataRead")
      End If
    End Set
  End Property


#End Region ' --- Nativ Import definitions ---

#Region " --- User Access Rules ---"

  ''' <summary>
  ''' User access rules, edited in the grid through a dedicated editor. The constructor creates the
  ''' initial instance, and the setter replaces it as a whole.
  ''' </summary>
  <ComponentModel.DisplayName("1 - User Access Rules")>
  <ComponentModel.Description("define User Access Rules, that handle group filters etc..")>
  <ComponentModel.Category(Category06)>
  <VALSALOR.Tools.OrderedPropertyGrid.PropertyOrderAttribute(100)>
  <ComponentModel.Editor(GetType(UserAccessRulesEditor), GetType(Drawing.Design.UITypeEditor))>
  Public Property UserAccessRules() As UserAccessRules
    Get
      Return _UserAccessRules
    End Get
    Set(value As UserAccessRules)
      _UserAccessRules = value
    End Set
  End Property

#End Region ' --- User Access Rules ---

#Region " --- Query data settings ---"

  ''' <summary>
  ''' Always returns an instance. Empty input, input that fails to parse, and a parse result of
  ''' Nothing all give a new instance with constructor defaults.
  ''' </summary>
  Public Shared Function GetFromXmlData(xmlData_p As String) As Import_Settings3_cls

    Dim _JobMgrSettingsData As Import_Settings3_cls = Nothing

    ' Nothing or an empty string skips parsing entirely and goes straight to the default instance
    ' below.
    If Not String.IsNullOrEmpty(xmlData_p) Then
      Try

        ' Any exception from parsing is caught and ignored, so the variable stays Nothing and the
        ' fallback below applies.
        _JobMgrSettingsData = JF_Tools.ObjectFromXml(Of Import_Settings3_cls)(xmlData_p)

      Catch ex As Exception
      End Try
    End If

    ' The fallback runs the constructor, so the caller gets the user access rules object plus the
    ' ResetToDefaultValues settings.
    If _JobMgrSettingsData Is Nothing Then _JobMgrSettingsData = New Import_Settings3_cls

    Return _JobMgrSettingsData

  End Function


  ''' <summary>
  ''' Counterpart of GetFromXmlData. It serialises this instance through the same helper class, so
  ''' the two together round-trip the settings.
  ''' </summary>
  Public Function GetAsXml() As String
    Return JF_Tools.ObjectToXml(Of Import_Settings3_cls)(Me)
  End Function

#End Region ' --- Query data settings ---

End Class
