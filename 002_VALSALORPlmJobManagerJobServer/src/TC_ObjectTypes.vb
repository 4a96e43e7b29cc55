' Describes the object types the job manager works with and maps each one to a GUI label, a print
' name and a key used in SQL selections. DatsetObjectTyp covers SAP DocTypes with an optional
' DTypes list. TCDatsetObjectTyp adds dataset and named-reference types and, when built with
' arguments, creates a matching DatsetObjectTyp in DataSetObjectType. Both implement
' IDatsetObjectTyp through Name, NameForSelectInGui and ObjectTypeNameForSQLSelect, and both
' return their GUI label from ToString. DatsetObjectTypesList_cls gathers both kinds, and
' DatsetObjectTypes holds two predefined entries.
Imports System.Data
Imports System.ComponentModel
Imports VALSALOR.Tools.OrderedPropertyGrid

''' <summary>
''' An SAP DocType entry as edited in a property grid; the number prefixes in DisplayName match
''' PropertyOrder.
''' </summary>
<Serializable()> _
Public Class DatsetObjectTyp : Implements IDatsetObjectTyp
    Const Category01 As String = "SAP DocType/DType definition"
    <DisplayName("2-DocType")> _
    <Description("Defines the DocType" & vbCrLf & _
                 "When SelectionRange is DocType this definition will be used" & vbCrLf & _
                 "#Example: UGM,UGP,M3D")> _
    <Category(Category01)> _
    <PropertyOrder(2)> _
    Public Property Name As String Implements IDatsetObjectTyp.Name
    <DisplayName("3-ObjectType")> _
    <Description("Please define the name for the Job.Mgr Gui" & vbCrLf & _
                 "#Example:M3D (Modell oder Baugruppe),SAP.MM01 (Zeichnung mit Baugruppenstruktur)")> _
    <Category(Category01)> _
    <PropertyOrder(3)> _
    Public Property NameForSelectInGui As String Implements IDatsetObjectTyp.NameForSelectInGui
    <DisplayName("4-NamePrint")> _
    <Description("#Example: M3D,D2D")> _
    <Category(Category01)> _
    <PropertyOrder(4)> _
    Public Property NamePrint As String
    <DisplayName("5-ObjectType SearchKey")> _
    <Description("Defines ObjectType in SAP SQL" & vbCrLf & _
                 "#Example: M3D,D2D")> _
    <Category(Category01)> _
    <PropertyOrder(5)> _
    Public Property ObjectTypeNameForSQLSelect As String Implements IDatsetObjectTyp.ObjectTypeNameForSQLSelect

    ''' <summary>
    ''' No constructor creates this list, so it stays Nothing until assigned.
    ''' </summary>
    <DisplayName("6-DTypes")> _
    <Description("Defines the DTypes for the Selection" & vbCrLf & _
                 "If Selection Range is DocType this list can be empty" & vbCrLf & _
                 "If Selection Range is DType this list will be used for the selection" & vbCrLf & _
                 "#Example: MM01,NM01")> _
    <Category(Category01)> _
    <PropertyOrder(6)> _
    Public Property DTypes As DTypes

    ''' <summary>
    ''' Has no grid attributes and no constructor sets it, so it stays Nothing until assigned.
    ''' </summary>
    Public Property DS_Types As String

    ''' <summary>
    ''' Leaves the four name strings empty, while DTypes and DS_Types stay Nothing.
    ''' </summary>
    Sub New()
        Name = ""
        NameForSelectInGui = ""
        NamePrint = ""
        ObjectTypeNameForSQLSelect = ""
    End Sub
    ''' <summary>
    ''' Chains to the three-argument constructor, which first copies the GUI label into NamePrint,
    ''' and then overrides it; UGMASTER below thus gets NamePrint Master instead of master
    ''' (UGMASTER).
    ''' </summary>
    Sub New(Name_p As String, NameForSelectInGui_p As String, ObjectTypeNameForSQLSelect_p As String, NamePrint_p As String)
        Me.New(Name_p, NameForSelectInGui_p, ObjectTypeNameForSQLSelect_p)
        NamePrint = NamePrint_p
    End Sub

    Sub New(Name_p As String, NameForSelectInGui_p As String, ObjectTypeNameForSQLSelect_p As String)
        Name = Name_p
        NameForSelectInGui = NameForSelectInGui_p
        ' Without an explicit print name the GUI label doubles as NamePrint.
        NamePrint = NameForSelectInGui_p
        ObjectTypeNameForSQLSelect = ObjectTypeNameForSQLSelect_p
    End Sub

    ''' <summary>
    ''' Lists and combo boxes show the GUI label.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return NameForSelectInGui
    End Function
End Class

''' <summary>
''' A List(Of DType) under its own name, used as the type of DatsetObjectTyp.DTypes.
''' </summary>
<System.Serializable()>
Public Class DTypes : Inherits System.Collections.Generic.List(Of DType)
    Public Overrides Function ToString() As String
        Return "test"
    End Function
End Class

''' <summary>
''' Wraps one DType code in sw, backed by _DType; ToString returns the code, so lists display it.
''' </summary>
<System.Serializable()>
Public Class DType
    Private _DType As String

    Public Property sw As String
        Get
            Return _DType
        End Get
        Set(value As String)
            _DType = value
        End Set
    End Property

    Sub New()
        sw = ""
    End Sub

    Public Overrides Function ToString() As String
        Return sw
    End Function
End Class

''' <summary>
''' A dataset object type entry with an active flag plus dataset and named-reference types, carrying
''' an optional matching DatsetObjectTyp.
''' </summary>
<Serializable()> _
Public Class TCDatsetObjectTyp : Implements IDatsetObjectTyp
    Const Category01 As String = "ObjectType"
    ''' <summary>
    ''' Filled only by the constructors with arguments; it is Nothing after the parameterless one.
    ''' </summary>
    Public DataSetObjectType As DatsetObjectTyp

    ''' <summary>
    ''' False after the parameterless constructor and True after the constructors with arguments.
    ''' </summary>
    <DisplayName("3-isActive")> _
<Description("Defines whether this ObjectType is active" & vbCrLf & _
             "#Example: True,False")> _
<Category(Category01)> _
<PropertyOrder(3)> _
    Public Property isActive As Boolean

    <DisplayName("2-ObjectType")> _
    <Description("Defines the ObjectType" & vbCrLf & _
                 "#Example: UGM,UGP")> _
    <Category(Category01)> _
    <PropertyOrder(2)> _
Public Property Name As String Implements IDatsetObjectTyp.Name

    <DisplayName("4-ObjectTypeName in Gui")> _
    <Description("Please define the name for the Job.Mgr Gui" & vbCrLf & _
                 "#Example: master (UGMASTER),i-deas.SP (i-deas Singlepart)")> _
    <Category(Category01)> _
    <PropertyOrder(4)> _
    Public Property NameForSelectInGui As String Implements IDatsetObjectTyp.NameForSelectInGui

    <DisplayName("5-Name Print")> _
    <Description("#Example: UGMASTER,IDEASPART")> _
    <Category(Category01)> _
    <PropertyOrder(5)> _
    Public Property NamePrint As String

    <DisplayName("6-ObjectType SearchKey")> _
    <Description("Defines ObjectType in SQL" & vbCrLf & _
                 "#Example: UGMASTER,IDEASPART")> _
    <Category(Category01)> _
    <PropertyOrder(6)> _
    Public Property ObjectTypeNameForSQLSelect As String Implements IDatsetObjectTyp.ObjectTypeNameForSQLSelect

    <DisplayName("7-TC Dataset Type")> _
  <Description("Defines Types of Dataset that will be imported into JobMgr." & vbCrLf & _
               "Import will be done only for Datasets that contains below IR" & vbCrLf & _
               "#Example: UGMASTER,IdeasPart")> _
  <Category(Category01)> _
  <PropertyOrder(7)> _
    Public Property TC_Dataset_Type As String

    <DisplayName("8-TC NamedRed Type")> _
    <Description("Defines Defines file types that containing in the document content in Named reference" & vbCrLf & _
                 "Replace in sql file" & vbCrLf & _
                 "#Example: UGPART,IdeasPart,IdeasAssembly")> _
    <Category(Category01)> _
    <PropertyOrder(8)> _
    Public Property TC_NamedRef_Type As String

    ''' <summary>
    ''' Set only by the constructors with arguments.
    ''' </summary>
    Public Property DS_Types As String

    Sub New()
        Name = ""
        NameForSelectInGui = ""
        NamePrint = ""
        ObjectTypeNameForSQLSelect = ""
        TC_Dataset_Type = ""
        TC_NamedRef_Type = ""
    End Sub

    ''' <summary>
    ''' Chains to the six-argument constructor, then replaces the NamePrint that it copied from the
    ''' GUI label.
    ''' </summary>
    Sub New(DS_Types_p As String, Name_p As String, NameForSelectInGui_p As String, ObjectTypeNameForSQLSelect_p As String, NamePrint_p As String, TC_Dataset_Type_p As String, TC_NamedRef_Type_p As String)
        Me.New(DS_Types_p, Name_p, NameForSelectInGui_p, ObjectTypeNameForSQLSelect_p, TC_Dataset_Type_p, TC_NamedRef_Type_p)
        NamePrint = NamePrint_p
    End Sub


    Sub New(DS_Types_p As String, Name_p As String, NameForSelectInGui_p As String, ObjectTypeNameForSQLSelect_p As String, TC_Dataset_Type_p As String, TC_NamedRef_Type_p As String)
        Me.Name = Name_p
        Me.NameForSelectInGui = NameForSelectInGui_p
        Me.NamePrint = NameForSelectInGui_p
        Me.ObjectTypeNameForSQLSelect = ObjectTypeNameForSQLSelect_p
        Me.TC_Dataset_Type = TC_Dataset_Type_p
        Me.TC_NamedRef_Type = TC_NamedRef_Type_p
        Me.isActive = True
        Me.DS_Types = DS_Types_p
        ' Built last from the values set above; it is a separate object, so later assignments to
        ' this instance's Name, labels or NamePrint do not reach it.
        DataSetObjectType = New DatsetObjectTyp(Me.Name, Me.NameForSelectInGui, Me.ObjectTypeNameForSQLSelect, Me.NamePrint)
    End Sub

    Public Overrides Function ToString() As String
        Return NameForSelectInGui
    End Function

End Class

''' <summary>
''' Holds standard DatsetObjectTyp entries and TC entries in two lists that do not depend on each
''' other.
''' </summary>
Public Class DatsetObjectTypesList_cls
    Public Items As New List(Of DatsetObjectTyp) 'Standard object types
    Public TC_Objecttypes As New List(Of TCDatsetObjectTyp)

    ''' <summary>
    ''' Joins the SQL keys of Items only, not of TC_Objecttypes, with commas; for example UGMASTER
    ''' and UGPART give UGMASTER,UGPART, and an empty list gives an empty string. The trims strip
    ''' every leading and trailing comma, so empty keys at either end vanish, while an empty key in
    ''' the middle leaves a double comma.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim Result As String = ""
        For Each dsObjectType In Items
            Result &= dsObjectType.ObjectTypeNameForSQLSelect & ","
        Next
        Return (Result.TrimEnd(CChar(",")).TrimStart(CChar(",")))
    End Function


End Class


''' <summary>
''' Each shared entry is one instance reused by all callers; ReadOnly fixes only the field, so
''' changing a property changes that entry everywhere.
''' </summary>
Public Class DatsetObjectTypes
    ''' <summary>
    ''' Arguments in order: Name, GUI label, SQL key, print name.
    ''' </summary>
    Public Shared ReadOnly UGMASTER As New DatsetObjectTyp("UGMASTER", "master (UGMASTER)", "UGMASTER", "Master")
    Public Shared ReadOnly UGPART As New DatsetObjectTyp("UGPART", "spec. (UGPART)", "UGPART", "Spec.")
    Sub New(Optional ObjectType_p As String = Nothing)

    End Sub
End Class
