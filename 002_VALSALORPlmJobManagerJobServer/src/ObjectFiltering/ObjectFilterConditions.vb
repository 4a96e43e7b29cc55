' Holds one set of object filter settings as properties whose values live in the base class's
' store, read with GetValue and written with SetValue under each property's name. Several text
' setters make line ends uniform (CrLf) before storing. When both RevRule rank values are set,
' their getters reorder the pair so that, after a read, Rank1From is not below Rank2To. Attributes
' on each property give its declared default, a short ToString label or exclusion, and reset
' markers. GetClone copies the whole object through an XML round trip, and RangeFromTo_cls is a
' plain nested holder for an optional from/to pair with computed presence checks; Option Compare
' Text makes string comparisons in this code ignore case.
Option Compare Text

Imports System.ComponentModel
Imports System.Xml.Serialization

Imports VALSALOR.PlmJobManager.JobServer.Common

Namespace ObjectFiltering

    '''  <summary>
    ''' collection of filter-conditions
    '''  </summary>
    Public Class ObjectFilterConditions
        Inherits VALSALOR.Tools.PropertyChangedNotifyingBase

        '*** Filter settings for Object selection

        <DefaultValue(100)> <ToStringSettingsAttribute(Exclude:=True)>
        Public Property SelectTopN As Int32?
            Get
                ' Nullable, so Nothing is a separate state from any count, including the
                ' DefaultValue of 100.
                Return GetValue(Of Int32?)("SelectTopN")
            End Get
            Set(value As Int32?)
                ' SetValue is called without a name, so the base class picks the entry. Every
                ' string key passed to GetValue matches its property's own name, so renaming a
                ' property means renaming its key string too, or the getter reads a different
                ' entry.
                SetValue(value)
            End Set
        End Property

        '@Pub/Priv => Must also syn with the class "CImportCadFobExtraInfos_cls". Changes may be applied there as well ;)
        <ToStringSettingsAttribute(Exclude:=True), ExcludeFromResetToDefaultValueAttribute>
        Public Property ProcessStateColumn As String
            Get
                ' Uses the untyped GetValue overload, so the stored value reaches the caller
                ' through VB's conversion to the String return type, unlike ProcessState, which
                ' asks for String directly.
                Return GetValue("ProcessStateColumn")
            End Get
            Set(value As String)
                SetValue(value)
            End Set
        End Property

        '@Pub/Priv => Must also syn with the class "CImportCadFobExtraInfos_cls". Changes may be applied there as well ;)
        <ToStringSettingsAttribute("PS")>
        Public Property ProcessState As String
            Get
                Return GetValue(Of String)("ProcessState")
            End Get
            Set(value As String)
                SetValue(value)
            End Set
        End Property

        '@Pub/Priv => Must also syn with the class "CImportCadFobExtraInfos_cls". Changes may be applied there as well ;)
        <ToStringSettingsAttribute(Exclude:=True), ExcludeFromResetToDefaultValueAttribute>
        Public Property ObjectGroupIds As List(Of Guid)
            Get
                Return GetValue(Of List(Of Guid))("ObjectGroupIds")
            End Get
            Set(value As List(Of Guid))
                SetValue(value)
            End Set
        End Property

        ''' <summary>
        ''' Its DefaultValue is ObjectClass_enum.unknown, and the ExcludeFromResetToDefaultValue
        ''' marker sets it apart from plain filter fields such as ObjectTypes.
        ''' </summary>
        <ToStringSettingsAttribute(Exclude:=True), DefaultValue(ObjectClass_enum.unknown), ExcludeFromResetToDefaultValueAttribute>
        Public Property ObjectClass As ObjectClass_enum
            Get
                Return GetValue(Of ObjectClass_enum)("ObjectClass")
            End Get
            Set(value As ObjectClass_enum)
                SetValue(value)
            End Set
        End Property

        '@Public/Priv. +ObjectSelection, excludes+ObListFile+ExcelFile
        <ToStringSettingsAttribute("O.Types")>
        Public Property ObjectTypes As String
            Get
                Return GetValue(Of String)("ObjectTypes")
            End Get
            Set(value As String)
                SetValue(value)
            End Set
        End Property

        '@Public/Priv, mutually exc. with   ObListFile/ExcelFile 
        <ToStringSettingsAttribute("O.Sel"), ExcludeFromResetToDefaultValue>
        Public Property ObjectSelection As String
            Get
                ' The nameless GetValue pairs with the nameless SetValue in the setter; both leave
                ' the key to the base class.
                Return GetValue
            End Get
            Set(value As String)
                ' Null and empty strings skip the rewrite and are stored exactly as they come in.
                If Not String.IsNullOrEmpty(value) Then
                    ' Line ends are made uniform in two steps: drop every CR, then turn each LF
                    ' into CrLf. Example: "A" & CrLf & "B" & Cr & "C" & Lf & "D" becomes "A" &
                    ' CrLf & "BC" & CrLf & "D"; a lone CR is removed and joins its two lines. A
                    ' second pass leaves the result unchanged, so setting the same text twice
                    ' stores the same string.
                    value = Replace(value, ControlChars.Cr, "")
                    ' This must run after the CR removal. In the other order, the CR removal would
                    ' strip the CRs this step adds and leave bare LFs.
                    value = Replace(value, ControlChars.Lf, ControlChars.CrLf)
                End If
                SetValue(value)
            End Set
        End Property

        '@Pub/Priv
        <ToStringSettingsAttribute(Exclude:=True), ExcludeFromResetToDefaultValue>
        Public Property ObjectSelectionList As String
            Get
                Return GetValue
            End Get
            Set(value As String)
                ' Uses the same CR/LF rewrite as ObjectSelection, so text with LF-only or CrLf
                ' line ends is stored the same way.
                If Not String.IsNullOrEmpty(value) Then
                    value = Replace(value, ControlChars.Cr, "")
                    value = Replace(value, ControlChars.Lf, ControlChars.CrLf)
                End If
                SetValue(value)
            End Set
        End Property

        '@Pub/Priv
        <ToStringSettingsAttribute(Exclude:=True), ExcludeFromResetToDefaultValue>
        Public Property ObjectSelectionFile As String
            Get
                ' Stored as given. Unlike the selection text properties, this setter does no
                ' line-end rewrite.
                Return GetValue("ObjectSelectionFile")
            End Get
            Set(value As String)
                SetValue(value)
            End Set
        End Property

        ''' <summary>
        ''' Another text property normalized to CrLf line ends, so a multi-line value is stored the
        ''' same whatever line ends the source used.
        ''' </summary>
        <ToStringSettingsAttribute("O.Name"), ExcludeFromResetToDefaultValue>
        Public Property ObjectName As String
            Get
                Return GetValue
            End Get
            Set(value As String)
                If Not String.IsNullOrEmpty(value) Then
                    value = Replace(value, ControlChars.Cr, "")
                    value = Replace(value, ControlChars.Lf, ControlChars.CrLf)
                End If
                SetValue(value)
            End Set
        End Property

        ''' <summary>
        ''' ObjectFs_NE gets the same CR/LF rewrite as ObjectName before it is stored.
        ''' </summary>
        <ToStringSettingsAttribute("O.FS_NE"), ExcludeFromResetToDefaultValue>
        Public Property ObjectFs_NE As String
            Get
                Return GetValue
            End Get
            Set(value As String)
                If Not String.IsNullOrEmpty(value) Then
                    value = Replace(value, ControlChars.Cr, "")
                    value = Replace(value, ControlChars.Lf, ControlChars.CrLf)
                End If
                SetValue(value)
            End Set
        End Property

        <ToStringSettingsAttribute(""), DefaultValue(0)>
        Public Property UgMasterType As UgMasterType
            Get
                Return GetValue(Of UgMasterType)("UgMasterType")
            End Get
            Set(value As UgMasterType)
                SetValue(value)
            End Set
        End Property

        '@Pub/Priv => Must also syn with the class "CImportCadFobExtraInfos_cls". Changes may be applied there as well ;)
        <ToStringSettingsAttribute("P.Res"), DefaultValue(ProcessResultFilter.All)>
        Public Property ProcessResults_Status As ProcessResultFilter
            Get
                ' Defaults to ProcessResultFilter.All. The two flags after it are independent
                ' Booleans, and nothing in this class makes WarningsOnly or LastResultOnly depend
                ' on the status chosen.
                Return GetValue(Of ProcessResultFilter)("ProcessResults_Status")
            End Get
            Set(value As ProcessResultFilter)
                SetValue(value)
            End Set
        End Property

        <ToStringSettingsAttribute("P.WRNOnly")>
        Public Property ProcessResults_WarningsOnly As Boolean
            Get
                Return GetValue(Of Boolean)("ProcessResults_WarningsOnly")
            End Get
            Set(value As Boolean)
                SetValue(value)
            End Set
        End Property

        '@Pub/Priv => Must also syn with the class "CImportCadFobExtraInfos_cls". Changes may be applied there as well ;)
        <ToStringSettingsAttribute("P.LastRes"), DefaultValue(True)>
        Public Property ProcessResults_LastResultOnly As Boolean
            Get
                Return GetValue(Of Boolean)("ProcessResults_LastResultOnly")
            End Get
            Set(value As Boolean)
                SetValue(value)
            End Set
        End Property

        '@ImpMaterialProperties/ExportPartInfo/PromoteObjects  => MultiOb
        <DefaultValue("*"), ToStringSettingsAttribute("FromSite", False, False, Exclude:=True), ExcludeFromResetToDefaultValue>
        Public Property Sites_FromSite As String
            Get
                ' Declares "*" as its DefaultValue, the same as Sites_OwningSite, but it is also
                ' excluded from the ToString label set and from reset to default.
                Return GetValue("Sites_FromSite")
            End Get
            Set(value As String)
                SetValue(value)
            End Set
        End Property

        '@ExportPartInfo/PromoteObjects    => MultiOb  
        <ToStringSettingsAttribute("OwnSite"), ResetAlso("Sites_MultiSiteSelection"), DefaultValue("*")>
        Public Property Sites_OwningSite As String
            Get
                ' ResetAlso names Sites_MultiSiteSelection, linking that property to this one for
                ' whatever reads the attribute. The getter and setter themselves touch only this
                ' value.
                Return GetValue("Sites_OwningSite")
            End Get
            Set(value As String)
                SetValue(value)
            End Set
        End Property

        '@ExportPartInfo/PromoteObjects
        <DefaultValue(SelObjectsBy_MultiSObj_enum.SR_Obj)> <ToStringSettingsAttribute("MultiSite")>
        Public Property Sites_MultiSiteSelection As SelObjectsBy_MultiSObj_enum
            Get
                Return GetValue(Of SelObjectsBy_MultiSObj_enum)("Sites_MultiSiteSelection")
            End Get
            Set(value As SelObjectsBy_MultiSObj_enum)
                SetValue(value)
            End Set
        End Property

        ''' <summary>
        ''' The ObjectData_ strings from here down to ObjectData_IrPuid pass straight through to the
        ''' store, with no line-end rewrite or trimming, unlike ObjectName.
        ''' </summary>
        <ToStringSettingsAttribute("O.Desc")>
        Public Property ObjectData_NameOrDescription As String
            Get
                Return GetValue("ObjectData_NameOrDescription")
            End Get
            Set(value As String)
                SetValue(value)
            End Set
        End Property
        <ToStringSettingsAttribute("O.RelState")>
        Public Property ObjectData_ReleaseState As String
            Get
                Return GetValue("ObjectData_ReleaseState")
            End Get
            Set(value As String)
                SetValue(value)
            End Set
        End Property
        <ToStringSettingsAttribute("O.IrType")>
        Public Property ObjectData_IrType As String
            Get
                Return GetValue("ObjectData_IrType")
            End Get
            Set(value As String)
                SetValue(value)
            End Set
        End Property
        <ToStringSettingsAttribute("O.Vol")>
        Public Property ObjectData_Volume As String
            Get
                Return GetValue("ObjectData_Volume")
            End Get
            Set(value As String)
                SetValue(value)
            End Set
        End Property
        <ToStringSettingsAttribute("O.Save.Vers")>
        Public Property ObjectData_SaveVersion As String
            Get
                Return GetValue("ObjectData_SaveVersion")
            End Get
            Set(value As String)
                SetValue(value)
            End Set
        End Property
        <ToStringSettingsAttribute("O.MultiCadAP")>
        Public Property ObjectMultiCadAP As String
            Get
                Return GetValue("ObjectMultiCadAP")
            End Get
            Set(value As String)
                SetValue(value)
            End Set
        End Property
        <ToStringSettingsAttribute("O.Puid")>
        Public Property ObjectData_Puid As String
            Get
                Return GetValue("ObjectData_Puid")
            End Get
            Set(value As String)
                SetValue(value)
            End Set
        End Property
        <ToStringSettingsAttribute("O.Ir.Puid")>
        Public Property ObjectData_IrPuid As String
            Get
                Return GetValue("ObjectData_IrPuid")
            End Get
            Set(value As String)
                SetValue(value)
            End Set
        End Property
        <ToStringSettingsAttribute("O.RevRule.Latest")>
        Public Property ObjectData_RevRuleLatest As Boolean?
            Get
                ' A nullable Boolean, so it holds three states: True, False and Nothing, and
                ' Nothing is kept apart from False.
                Return GetValue(Of Boolean?)("ObjectData_RevRuleLatest")
            End Get
            Set(value As Boolean?)
                SetValue(value)
            End Set
        End Property
        ''' <summary>
        ''' Reading this property reads Rank2To first, which orders the two stored values, so both
        ''' ranks read the same in any order, as in XML serialization and GetClone.
        ''' </summary>
        <ToStringSettingsAttribute("O.RevRule.Rank from:0..-n")>
        Public Property ObjectData_RevRuleRank1From As Int32?
            Get
                Dim rank2To = ObjectData_RevRuleRank2To
                ' Example: stored From = -5 and To = -1. The Rank2To read swaps them, so this
                ' returns -1 and To is left at -5.
                Return GetValue(Of Int32?)("ObjectData_RevRuleRank1From")
            End Get
            Set(value As Int32?)
                ' Stores the value as given. Ordering happens only when a getter runs, so the
                ' store can hold From below To until the next read.
                SetValue(value)
            End Set
        End Property

        ''' <summary>
        ''' Its getter normalizes the pair. When both are set and From is lower than To, the two
        ''' stored values are exchanged, so From ends greater than or equal to To, matching the
        ''' 0..-n and -n..0 labels.
        ''' </summary>
        <ToStringSettingsAttribute("O.RevRule.Rank to:-n..0")>
        Public Property ObjectData_RevRuleRank2To As Int32?
            Get
                ' Both values are read straight from the store, not through the properties. This
                ' keeps the check from recursing into the Rank1From getter, which itself calls
                ' this getter. If either value is Nothing, the pair is left untouched.
                If GetValue(Of Int32?)("ObjectData_RevRuleRank1From").HasValue And GetValue(Of Int32?)("ObjectData_RevRuleRank2To").HasValue Then
                    ' Example: From = -3 and To = 0 pass this test, so afterwards From = 0 and To
                    ' = -3. From = 0 and To = -3 fail it, as do equal values, and nothing changes.
                    If GetValue(Of Int32?)("ObjectData_RevRuleRank1From") < GetValue(Of Int32?)("ObjectData_RevRuleRank2To") Then
                        ' Both originals are captured before either write, so the second
                        ' assignment still gets the old To value and not the one just written.
                        Dim rank1From = GetValue(Of Int32?)("ObjectData_RevRuleRank1From").Value, rank2To = GetValue(Of Int32?)("ObjectData_RevRuleRank2To").Value
                        ' Both writes go through the property setters and so through SetValue like
                        ' any other change. Those setters never read a getter, which keeps the
                        ' swap from re-entering itself.
                        Me.ObjectData_RevRuleRank2To = rank1From
                        ObjectData_RevRuleRank1From = rank2To
                    End If
                End If
                ' Returns the value read again from the store, so callers see the result after any
                ' swap.
                Return GetValue(Of Int32?)("ObjectData_RevRuleRank2To")
            End Get
            Set(value As Int32?)
                SetValue(value)
            End Set
        End Property

        ''' <summary>
        ''' Holds a RangeFromTo_cls whose two ends are plain auto-properties. Changing Range1From or
        ''' Range2To on the returned object does not pass through this class's SetValue; only
        ''' assigning a whole object does. Unlike the RevRule pair, no order is enforced between its
        ''' two ends.
        ''' </summary>
        <ToStringSettingsAttribute("O.Ds.Ver")>
        Public Property ObjectDs_Ver As RangeFromTo_cls
            Get
                Return GetValue(Of RangeFromTo_cls)("ObjectDs_Ver")
            End Get
            Set(value As RangeFromTo_cls)
                SetValue(value)
            End Set
        End Property
        ''' <summary>
        ''' Same RangeFromTo_cls holder as ObjectDs_Ver. Nothing here means no object at all, which
        ''' is a separate state from an object whose two ends are both empty.
        ''' </summary>
        <ToStringSettingsAttribute("O.Ds.KeepLim")>
        Public Property ObjectDs_VerKeepLimt As RangeFromTo_cls
            Get
                Return GetValue(Of RangeFromTo_cls)("ObjectDs_VerKeepLimt")
            End Get
            Set(value As RangeFromTo_cls)
                SetValue(value)
            End Set
        End Property
        <ToStringSettingsAttribute("O.Ds.Ver(n)")>
        Public Property ObjectDs_VersN As RangeFromTo_cls
            Get
                Return GetValue(Of RangeFromTo_cls)("ObjectDs_VersN")
            End Get
            Set(value As RangeFromTo_cls)
                SetValue(value)
            End Set
        End Property

        ''' <summary>
        ''' The ObjectOwning_ strings are stored as given, with no line-end rewrite, trimming or
        ''' splitting of lists such as PrjIds.
        ''' </summary>
        <ToStringSettingsAttribute("Own.LastModUser")>
        Public Property ObjectOwning_LastModUser As String
            Get
                Return GetValue("ObjectOwning_LastModUser")
            End Get
            Set(value As String)
                SetValue(value)
            End Set
        End Property
        <ToStringSettingsAttribute("Own.User")>
        Public Property ObjectOwning_OwningUser As String
            Get
                Return GetValue("ObjectOwning_OwningUser")
            End Get
            Set(value As String)
                SetValue(value)
            End Set
        End Property
        <ToStringSettingsAttribute("Own.Group")>
        Public Property ObjectOwning_OwningGroup As String
            Get
                Return GetValue("ObjectOwning_OwningGroup")
            End Get
            Set(value As String)
                SetValue(value)
            End Set
        End Property
        <ToStringSettingsAttribute("Own.PrjIds")>
        Public Property ObjectOwning_PrjIds As String
            Get
                Return GetValue("ObjectOwning_PrjIds")
            End Get
            Set(value As String)
                SetValue(value)
            End Set
        End Property
        <ToStringSettingsAttribute("Own.PFM")>
        Public Property ObjectOwning_PartFamilyMember As String
            Get
                Return GetValue("ObjectOwning_PartFamilyMember")
            End Get
            Set(value As String)
                SetValue(value)
            End Set
        End Property

        ''' <summary>
        ''' '@Pub/Priv         mutually exc.: CreateDateBefr/RelBefore/MoDateBefore/ReleaseStateIs
        ''' </summary>
        <ExcludeFromResetToDefaultValue, ToStringSettingsAttribute(Exclude:=True)>
        Public Property ProcessedDate_Before As Date
            Get
                ' Date is a value type, so this date cannot be Nothing. Whether it applies is
                ' carried by ProcessedDate_BeforeEnabled, which is stored on its own and is not
                ' checked here.
                Return GetValue(Of Date)("ProcessedDate_Before")
            End Get
            Set(value As Date)
                SetValue(value)
            End Set
        End Property

        ''' <summary>
        ''' Toggles use of ProcessedDate_Before. Setting one does not change the other, so a date
        ''' set while the flag is off is kept for when it is turned on.
        ''' </summary>
        <ToStringSettingsAttribute(Exclude:=True)>
        Public Property ProcessedDate_BeforeEnabled As Boolean
            Get
                Return GetValue(Of Boolean)("ProcessedDate_BeforeEnabled")
            End Get
            Set(value As Boolean)
                SetValue(value)
            End Set
        End Property

        '@Pub/Priv
        <ExcludeFromResetToDefaultValue, ToStringSettingsAttribute(Exclude:=True)>
        Public Property ProcessedDate_After As Date
            Get
                ' Same Date plus Enabled pattern as the Before bound. Nothing here checks that
                ' After lies before Before, so an empty window can be stored.
                Return GetValue(Of Date)("ProcessedDate_After")
            End Get
            Set(value As Date)
                SetValue(value)
            End Set
        End Property

        <ToStringSettingsAttribute(Exclude:=True)>
        Public Property ProcessedDate_AfterEnabled As Boolean
            Get
                Return GetValue(Of Boolean)("ProcessedDate_AfterEnabled")
            End Get
            Set(value As Boolean)
                SetValue(value)
            End Set
        End Property
        '@Pub/Priv   
        <ExcludeFromResetToDefaultValue, ToStringSettingsAttribute(Exclude:=True)>
        Public Property ModifiedDate_Before As Date
            Get
                ' The Modified, Created and Exported dates below repeat the same pattern. Each
                ' Enabled flag is an independent Boolean, and no pair of bounds is checked against
                ' each other.
                Return GetValue(Of Date)("ModifiedDate_Before")
            End Get
            Set(value As Date)
                SetValue(value)
            End Set
        End Property
        <ToStringSettingsAttribute(Exclude:=True)>
        Public Property ModifiedDate_BeforeEnabled As Boolean
            Get
                Return GetValue(Of Boolean)("ModifiedDate_BeforeEnabled")
            End Get
            Set(value As Boolean)
                SetValue(value)
            End Set
        End Property
        '@Pub/Priv
        <ExcludeFromResetToDefaultValue, ToStringSettingsAttribute(Exclude:=True)>
        Public Property ModifiedDate_After As Date
            Get
                Return GetValue(Of Date)("ModifiedDate_After")
            End Get
            Set(value As Date)
                SetValue(value)
            End Set
        End Property
        <ToStringSettingsAttribute(Exclude:=True)>
        Public Property ModifiedDate_AfterEnabled As Boolean
            Get
                Return GetValue(Of Boolean)("ModifiedDate_AfterEnabled")
            End Get
            Set(value As Boolean)
                SetValue(value)
            End Set
        End Property

        '@Pub/Priv   
        <ExcludeFromResetToDefaultValue, ToStringSettingsAttribute(Exclude:=True)>
        Public Property CreatedDate_Before As Date
            Get
                Return GetValue(Of Date)("CreatedDate_Before")
            End Get
            Set(value As Date)
                SetValue(value)
            End Set
        End Property
        <ToStringSettingsAttribute(Exclude:=True)>
        Public Property CreatedDate_BeforeEnabled As Boolean
            Get
                Return GetValue(Of Boolean)("CreatedDate_BeforeEnabled")
            End Get
            Set(value As Boolean)
                SetValue(value)
            End Set
        End Property
        '@Pub/Priv
        <ExcludeFromResetToDefaultValue, ToStringSettingsAttribute(Exclude:=True)>
        Public Property CreatedDate_After As Date
            Get
                Return GetValue(Of Date)("CreatedDate_After")
            End Get
            Set(value As Date)
                SetValue(value)
            End Set
        End Property
        <ToStringSettingsAttribute(Exclude:=True)>
        Public Property CreatedDate_AfterEnabled As Boolean
            Get
                Return GetValue(Of Boolean)("CreatedDate_AfterEnabled")
            End Get
            Set(value As Boolean)
                SetValue(value)
            End Set
        End Property

        '@Pub/Priv   
        <ExcludeFromResetToDefaultValue, ToStringSettingsAttribute(Exclude:=True)>
        Public Property ExportedDate_Before As Date
            Get
                Return GetValue(Of Date)("ExportedDate_Before")
            End Get
            Set(value As Date)
                SetValue(value)
            End Set
        End Property
        <ToStringSettingsAttribute(Exclude:=True)>
        Public Property ExportedDate_BeforeEnabled As Boolean
            Get
                Return GetValue(Of Boolean)("ExportedDate_BeforeEnabled")
            End Get
            Set(value As Boolean)
                SetValue(value)
            End Set
        End Property
        '@Pub/Priv
        <ExcludeFromResetToDefaultValue, ToStringSettingsAttribute(Exclude:=True)>
        Public Property ExportedDate_After As Date
            Get
                Return GetValue(Of Date)("ExportedDate_After")
            End Get
            Set(value As Date)
                SetValue(value)
            End Set
        End Property
        <ToStringSettingsAttribute(Exclude:=True)>
        Public Property ExportedDate_AfterEnabled As Boolean
            Get
                Return GetValue(Of Boolean)("ExportedDate_AfterEnabled")
            End Get
            Set(value As Boolean)
                SetValue(value)
            End Set
        End Property

        <ToStringSettingsAttribute("Asm.LvlN.Min")>
        Public Property Assembly_LevelCountMin As Int32?
            Get
                ' Nullable bounds, where Nothing leaves that side open. Unlike the RevRule rank
                ' pair, Min and Max are not reordered here, so Min = 10 and Max = 2 are stored and
                ' returned as they are.
                Return GetValue(Of Int32?)("Assembly_LevelCountMin")
            End Get
            Set(value As Int32?)
                SetValue(value)
            End Set
        End Property
        <ToStringSettingsAttribute("Asm.LvlN.Max")>
        Public Property Assembly_LevelCountMax As Int32?
            Get
                Return GetValue(Of Int32?)("Assembly_LevelCountMax")
            End Get
            Set(value As Int32?)
                SetValue(value)
            End Set
        End Property
        ''' <summary>
        ''' The component-count bounds follow the same rules as the level-count bounds above:
        ''' nullable, independent and never swapped.
        ''' </summary>
        <ToStringSettingsAttribute("Asm.CompN.Min")>
        Public Property Assembly_ComponentCountMin As Int32?
            Get
                Return GetValue(Of Int32?)("Assembly_ComponentCountMin")
            End Get
            Set(value As Int32?)
                SetValue(value)
            End Set
        End Property
        <ToStringSettingsAttribute("Asm.CompN.Max")>
        Public Property Assembly_ComponentCountMax As Int32?
            Get
                Return GetValue(Of Int32?)("Assembly_ComponentCountMax")
            End Get
            Set(value As Int32?)
                SetValue(value)
            End Set
        End Property
        <ToStringSettingsAttribute("Asm.Presice")>
        Public Property Assembly_PresiceImPresiceAll As Boolean?
            Get
                ' A nullable Boolean with three states, where Nothing is distinct from False.
                Return GetValue(Of Boolean?)("Assembly_PresiceImPresiceAll")
            End Get
            Set(value As Boolean?)
                SetValue(value)
            End Set
        End Property

        <ToStringSettingsAttribute("Exp.ToSites")>
        Public Property Exported_ToSites As String
            Get
                ' Stored as one string and not split or checked here.
                Return GetValue(Of String)("Exported_ToSites")
            End Get
            Set(value As String)
                SetValue(value)
            End Set
        End Property
        <ToStringSettingsAttribute("Exp.ModAfterLastExport")>
        Public Property Exported_ModifiedAfterLastExportOrNorExported As Boolean
            Get
                Return GetValue(Of Boolean)("Exported_ModifiedAfterLastExportOrNorExported")
            End Get
            Set(value As Boolean)
                SetValue(value)
            End Set
        End Property

        <ToStringSettingsAttribute("P.PacketName")>
        Public Property ProcessPacketName As String
            Get
                ' ProcessPacketName and the next four process text properties share
                ' ObjectSelection's CR/LF rewrite, so their stored text always uses CrLf between
                ' lines.
                Return GetValue
            End Get
            Set(value As String)
                If Not String.IsNullOrEmpty(value) Then
                    value = Replace(value, ControlChars.Cr, "")
                    value = Replace(value, ControlChars.Lf, ControlChars.CrLf)
                End If
                SetValue(value)
            End Set
        End Property

        <ToStringSettingsAttribute("P.OnComputer")>
        Public Property ProcessOnComputer As String
            Get
                Return GetValue
            End Get
            Set(value As String)
                If Not String.IsNullOrEmpty(value) Then
                    value = Replace(value, ControlChars.Cr, "")
                    value = Replace(value, ControlChars.Lf, ControlChars.CrLf)
                End If
                SetValue(value)
            End Set
        End Property

        <ToStringSettingsAttribute("P.ResCode")>
        Public Property ProcessResultCode As String
            Get
                Return GetValue
            End Get
            Set(value As String)
                If Not String.IsNullOrEmpty(value) Then
                    value = Replace(value, ControlChars.Cr, "")
                    value = Replace(value, ControlChars.Lf, ControlChars.CrLf)
                End If
                SetValue(value)
            End Set
        End Property

        <ToStringSettingsAttribute("P.ResMsg")>
        Public Property ProcessResultMsg As String
            Get
                Return GetValue
            End Get
            Set(value As String)
                If Not String.IsNullOrEmpty(value) Then
                    value = Replace(value, ControlChars.Cr, "")
                    value = Replace(value, ControlChars.Lf, ControlChars.CrLf)
                End If
                SetValue(value)
            End Set
        End Property

        <ToStringSettingsAttribute("P.ResMsg.Ext")>
        Public Property ProcessResultExtendedData As String
            Get
                Return GetValue
            End Get
            Set(value As String)
                If Not String.IsNullOrEmpty(value) Then
                    value = Replace(value, ControlChars.Cr, "")
                    value = Replace(value, ControlChars.Lf, ControlChars.CrLf)
                End If
                SetValue(value)
            End Set
        End Property

        <ToStringSettingsAttribute("X.WithErr")>
        Public Property Extra_ImportObjectErrNotNull As Boolean
            Get
                ' The Extra_ flags are plain Booleans with no DefaultValue attribute. Each is
                ' stored separately, and none excludes another in this class.
                Return GetValue(Of Boolean)("Extra_ImportObjectErrNotNull")
            End Get
            Set(value As Boolean)
                SetValue(value)
            End Set
        End Property
        <ToStringSettingsAttribute("X.WithFsHits")>
        Public Property Extra_ObjectsWithFsHitCounts As Boolean
            Get
                Return GetValue(Of Boolean)("Extra_ObjectsWithFsHitCounts")
            End Get
            Set(value As Boolean)
                SetValue(value)
            End Set
        End Property

        <ToStringSettingsAttribute("X.SelViaSyncTrigger")>
        Public Property Extra_ObjectSyncTrigger As Boolean
            Get
                Return GetValue(Of Boolean)("Extra_ObjectSyncTrigger")
            End Get
            Set(value As Boolean)
                SetValue(value)
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the full qualified Category names of sections to be included while report-creation 
        ''' </summary>
        ''' <remarks>
        ''' Holds the full qualified section category names with the categories like {ObjectData} and section names like {General}:
        ''' <list type="bullet">
        ''' <item>Lines must be separated with a CrLf(Chr(13)&Chr(10)).</item>
        ''' <item>Names could be e.g.: '{ObjectData}{General}' for sections from category {ObjectData} with name {General}</item>
        ''' <item>Both, category and section name must be wrapped within curly brackets!</item>
        ''' <item>Names may contain <b>Wildcards</b> like '{ObjectData}{G*}' that would include all section names that begin with {G}</item>
        ''' </list>
        ''' </remarks>
        <System.ComponentModel.DefaultValue("")>
        <ToStringSettingsAttribute("DIS_Include")>
        Public Property DIS_Include As String
            Get
                ' The text is stored as given. Unlike ObjectSelection, this setter does not turn
                ' LF or lone CR into CrLf, so the CrLf separation the remarks ask for is up to the
                ' caller.
                Return GetValue(Of String)("DIS_Include")
            End Get
            Set(value As String)
                SetValue(value)
            End Set
        End Property
        ''' <summary>
        ''' Gets or sets the full qualified Category names of sections to be excluded while report-creation 
        ''' </summary>
        ''' <remarks>
        ''' Holds the full qualified section category names with the categories like {ObjectData} and section names like {General}:
        ''' <list type="bullet">
        ''' <item>Lines must be separated with a CrLf(Chr(13)&Chr(10)).</item>
        ''' <item>Names could be e.g.: '{ObjectData}{General}' for sections from category {ObjectData} with name {General}</item>
        ''' <item>Both, category and section name must be wrapped within curly brackets!</item>
        ''' <item>Names may contain <b>Wildcards</b> like '{ObjectData}{G*}' that would include all section names that begin with {G}</item>
        ''' </list>
        ''' </remarks>
        <System.ComponentModel.DefaultValue("")>
        <ToStringSettingsAttribute("DIS_Exclude")>
        Public Property DIS_Exclude As String
            Get
                ' Same storage as DIS_Include. If a section name matches both lists, nothing in
                ' this class decides which one wins.
                Return GetValue(Of String)("DIS_Exclude")
            End Get
            Set(value As String)
                SetValue(value)
            End Set
        End Property

        ''' <summary>
        ''' Holds the setting "DataItem_Selection_Type" to be included in the report
        ''' <list type="bullet">
        ''' <item>If "*" is set, all DataItems will be included in the report</item>
        ''' <item>Additional Subtypes could be added here, separated by a comma, like {3DType, ObType}</item>
        ''' </list>
        ''' </summary>
        <System.ComponentModel.DefaultValue("*")>
        <ToStringSettingsAttribute("", False, False)>
        Public Property DISType As String
            Get
                ' Defaults to "*" by DefaultValue. The comma-separated list is kept as one string
                ' and is not split, trimmed or checked here.
                Return GetValue(Of String)("DISType")
            End Get
            Set(value As String)
                SetValue(value)
            End Set
        End Property

        ''' <summary>
        ''' Or is a keyword in VB, so the enum member is written as [Or]. The property has the same
        ''' name as its enum type.
        ''' </summary>
        <System.ComponentModel.DefaultValue(DISOperator.[Or])>
        <ToStringSettingsAttribute("", False, False)>
        Public Property DISOperator As DISOperator
            Get
                Return GetValue(Of DISOperator)("DISOperator")
            End Get
            Set(value As DISOperator)
                SetValue(value)
            End Set
        End Property

        Public Function GetClone() As ObjectFilterConditions
            ' Copies by writing this object to XML and reading it back. The clone therefore gets
            ' new RangeFromTo_cls objects and a new ObjectGroupIds list, not shared references.
            ' Only what the XML form carries comes across.
            Return VALSALOR.Tools.JF_Tools.ObjectFromXml(Of ObjectFilterConditions)(VALSALOR.Tools.JF_Tools.ObjectToXml(Of ObjectFilterConditions)(Me))
        End Function

        ''' <summary>
        ''' An optional from/to pair of Int32 values that does not derive from the notifying base.
        ''' Its presence checks are computed on each read from the two nullable ends, so they always
        ''' match the current values.
        ''' </summary>
        Public Class RangeFromTo_cls
            Public Property Range1From As Int32?
            Public Property Range2To As Int32?

            Public ReadOnly Property Range1or2HasValue As Boolean
                Get
                    ' True when at least one end is set. Or here is VB's non-short-circuit Or,
                    ' which evaluates both operands; both are plain property reads.
                    Return Me.Range1FromHasValue Or Me.Range2ToHasValue
                End Get
            End Property
            Public ReadOnly Property Range1FromHasValue As Boolean
                Get
                    Return Me.Range1From.HasValue
                End Get
            End Property
            Public ReadOnly Property Range2ToHasValue As Boolean
                Get
                    Return Me.Range2To.HasValue
                End Get
            End Property
            Public ReadOnly Property HasValueOnlyRange1From As Boolean
                Get
                    ' Example: Range1From = 4 and Range2To = Nothing give True here and for
                    ' Range1or2HasValue, and False for HasValueOnlyRange2To and
                    ' HasValueRange1and2. With both ends Nothing, every check in this class is
                    ' False.
                    Return Me.Range1FromHasValue And Not Me.Range2ToHasValue
                End Get
            End Property
            Public ReadOnly Property HasValueOnlyRange2To As Boolean
                Get
                    Return Me.Range2ToHasValue And Not Me.Range1FromHasValue
                End Get
            End Property
            Public ReadOnly Property HasValueRange1and2 As Boolean
                Get
                    ' Whenever Range1or2HasValue is True, exactly one of HasValueOnlyRange1From,
                    ' HasValueOnlyRange2To and HasValueRange1and2 is True.
                    Return Me.Range2ToHasValue And Me.Range1FromHasValue
                End Get
            End Property

            Public Overrides Function ToString() As String
                ' A missing end prints as an empty string, since Nullable ToString returns an
                ' empty string when no value is set. Example: Range1From = Nothing and Range2To =
                ' 5 give "R1from::False // R2to:5:True".
                Return String.Format("R1from:{0}:{1} // R2to:{2}:{3}", Me.Range1From.ToString, Me.Range1FromHasValue, Me.Range2To.ToString, Me.Range2ToHasValue)
            End Function

        End Class

    End Class

End Namespace
