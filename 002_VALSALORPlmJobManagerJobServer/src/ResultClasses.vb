Option Compare Text

Imports VALSALOR.Tools

''' <summary>
''' its an IR
''' </summary>
<Serializable()>
Public Class Ir_cls
    Public Property IrName As String
    Public ReadOnly Property ItemNameRev As String
        Get
            ' VB concatenation treats Nothing as "", so an unset Rev gives "ItemName/".
            Return ItemName & "/" & Rev
        End Get
    End Property

    Public Property ItemName As String

    ''' <summary>
    ''' Master PUID of the Item that belongs to this IR
    ''' </summary>
    Public Property i_puid As String


    Public Property Rev As String

    ''' <summary>
    ''' Pius of IR
    ''' </summary>
    Public Property ir_puid As String

    ''' <summary>
    ''' the value for the rankfunction/index
    ''' </summary>
    Public Property ir_Rank As Integer?

    ''' <summary>
    ''' siteid value of the master TC site
    ''' </summary>
    Public Property ObjectFromSiteID As String

    ''' <summary>
    ''' create date (yyyy_mm)
    ''' </summary>
    Public Property IrCreateDate As Date

    Public ReadOnly Property ItemIdIrId_forOutput As String
        Get
            Dim tmp As String
            ' Under Option Compare Text, a Nothing string also equals "", so unset names take the
            ' "?" branches.
            If ItemName = "" And Rev = "" Then
                tmp = "ItemId?/IrId?"
            ElseIf Rev = "" Then
                tmp = ItemName
            ElseIf ItemName = "" Then
                tmp = "ItemId?/" & Rev
            Else
                tmp = ItemName & "/" & Rev
            End If
            Return tmp
        End Get
    End Property


    Public Overrides Function ToString() As String
        If ObjectFromSiteID <> "" Then
            Return $"{ObjectFromSiteID}:{ItemIdIrId_forOutput}//[iPuid:{i_puid}][irPuid:{ir_puid}][irCrDate:{IrCreateDate}]"
        Else
            ' Placeholder {0} is skipped, so the empty site prefix and its colon are left out.
            Return String.Format("{1}//[iPuid:{2}][irPuid:{3}][irCrDate:{4}]", ObjectFromSiteID, ItemIdIrId_forOutput, i_puid, ir_puid, IrCreateDate)
        End If
    End Function

    Public Sub New()
        ItemName = ""
        Rev = ""
        ResetToDefaultData()
    End Sub

    ''' <summary>
    ''' Copies only these four fields. Site, dates, IrName and puids other than ir_puid keep their
    ''' current values. A Nothing argument throws.
    ''' </summary>
    Public Sub SetMyData(Ir_Obj_p As Ir_cls)
        Me.ItemName = Ir_Obj_p.ItemName
        Me.Rev = Ir_Obj_p.Rev
        Me.ir_puid = Ir_Obj_p.ir_puid
        Me.ir_Rank = Ir_Obj_p.ir_Rank
    End Sub

    Public Sub ResetToDefaultData()
        ItemName = ""
        Rev = ""
        ir_puid = ""
        ObjectFromSiteID = ""
        ' 1/1/1900 is the "no date" value here, as it is in ImportControlSettings_cls.
        IrCreateDate = #1/1/1900#
        IrName = ""
        ir_Rank = Nothing
    End Sub

    Public Function Item_and_Rev_Parse_from_ItemNameRev(ItemNameRev_p As String) As JF_Tools.ResState_Enum
        Dim ResState As JF_Tools.ResState_Enum = JF_Tools.ResState_Enum.Err
        ' Splits at the last "/" only, so "A/B/C" gives Rev "C" and ItemName "A/B". A trailing
        ' slash, as in "A/", gives an empty Rev and ItemName "A". A Nothing argument throws.
        Dim revs As String() = ItemNameRev_p.Split("/"c)
        If revs.Length >= 2 Then
            Rev = revs(revs.Length - 1)
            Me.ItemName = ItemNameRev_p.Substring(0, ItemNameRev_p.Length - Rev.Length - 1)
            ResState = JF_Tools.ResState_Enum.Success
        Else
            Me.ItemName = ItemNameRev_p
            ResState = JF_Tools.ResState_Enum.NothingDone
        End If
        Return ResState
    End Function

End Class
''' <summary>
''' Base class for TC-PLM Obj
''' </summary>
<Serializable()>
Public Class ObjectAttr_cls
    ''' <summary>
    ''' Stays Guid.Empty until a caller assigns a table id.
    ''' </summary>
    Public Property JM_Objects_tbl_Id As Guid = Guid.Empty

    Public Property ObjectPiud As String

    Public Property ObjectClass As ObjectClass_enum

    ''' <summary>
    ''' Textilservice Site of object
    ''' </summary>
    Public Property FromSiteID As String

    ''' <summary>
    ''' TC Site of owning user
    ''' </summary>
    Public Property OwningSiteID As String 'bc4

    ''' <summary>
    ''' bc4? used for Objects from other Sites and have TC-owning-Sites taht are TC-Remote Sites
    ''' </summary>
    Public Property OwningSite_TC_pSite_ID As String 'bc?

    ''' <summary>
    ''' TC property 'bc4'
    ''' </summary>
    Public Property CreateDate As Date?

    ''' <summary>
    ''' TC property 'bc4'
    ''' </summary>
    Public Property LastModDate As Date?

    ''' <summary>
    ''' bc4? last save date of TC object
    ''' </summary>
    Public Property LastSavDate As Date? 'bc? lastsave date of TcObject

    ''' <summary>
    ''' TC property 'Created by'
    ''' </summary>
    Public Property OwningUser As String

    ''' <summary>
    ''' TC property 'Last Mod User'
    ''' </summary>
    Public Property LastModUser As String

    ''' <summary>
    ''' Tc property 'owning_group.name'
    ''' </summary>
    Public Property OwningGroupPuid As String 'main owning PuidGroup No

    ''' <summary>
    ''' Tc property 'owning_group.name'
    ''' </summary>
    Public Property OwningGroup As String 'main owning group

    ''' <summary>
    ''' TC property 'object_desc'
    ''' </summary>
    Public Property Description As String

    ''' <summary>
    ''' Tc property 'object_string'
    ''' </summary>
    Public Property ObjId As String 'main objId
    ''' <summary>
    ''' TC property 'bc4Cliname
    ''' </summary>
    Public Property CliName As String 'main cliename

    ''' <summary>
    ''' Tc property 'bc4Name2' - OLD!:'name3'
    ''' </summary>
    Public Property Name2 As String 'main name2

    ''' <summary>
    ''' TC property 'type'
    ''' </summary>
    Public Property Type As String

    Public Property ReleaseDateWSO As Date?

    ''' <summary>
    ''' TC property 'bc4releasedate'
    ''' </summary>
    Public Property ReleaseDate As Date?

    ''' <summary>
    ''' TC property 'bc4releaseState'
    ''' </summary>
    Public Property ReleaseState As String

    ''' <summary>
    ''' TC property 
    ''' </summary>
    Public Property ExportRecord As String

    ''' <summary>
    ''' TC property
    ''' </summary>
    Public Property ExportRecordDate As Date?
End Class


Public Class EditValues_cls
    Private ValueOld_lp As String
    Private ValueNew_lp As String

    Public Sub New()
        ResetToDefaultData()
    End Sub

    ''' <summary>
    ''' After construction both values are "" rather than Nothing until a caller sets them.
    ''' </summary>
    Public Sub ResetToDefaultData()
        ValueNew = ""
        ValueOld = ""
    End Sub

    Public Property ValueOld As String
        Get
            Return ValueOld_lp
        End Get
        Set(value As String)
            ValueOld_lp = value
        End Set
    End Property


    Public Property ValueNew As String
        Get
            Return ValueNew_lp
        End Get
        Set(value As String)
            ValueNew_lp = value
        End Set
    End Property

End Class


Public Class TaskParameterPacket
    Public Sub New()
        ParameterString = ""
        EnvironVars = New Dictionary(Of String, String)
    End Sub

    Public Sub New(CmdParams As String)
        Me.New()
        ParameterString = CmdParams
    End Sub
    Public Sub New(EnvironmentVariables As IDictionary)
        Me.New()
        SetEnvironVars(EnvironmentVariables)
    End Sub
    ''' <summary>
    ''' Me.New() is not needed because SetEnvironVars assigns its own new dictionary.
    ''' </summary>
    Public Sub New(CmdParams As String, EnvironmentVariables As IDictionary)
        ParameterString = CmdParams
        SetEnvironVars(EnvironmentVariables)
    End Sub

    Public Function Serialize() As String
        Return JF_Tools.ObjectToXml(Of TaskParameterPacket)(Me)
    End Function

    ''' <summary>
    ''' this class cant serialize dictionary's
    ''' </summary>
    ''' <param name="TaskParametersXmlString"></param>
    Public Shared Function DeSerialize(TaskParametersXmlString As String) As TaskParameterPacket
        ' A Nothing result from ObjectFromXml is replaced by an empty packet, so callers never get
        ' Nothing back.
        Dim Pak As TaskParameterPacket = JF_Tools.ObjectFromXml(Of TaskParameterPacket)(TaskParametersXmlString)
        If Pak Is Nothing Then
            Pak = New TaskParameterPacket
        End If
        Return Pak
    End Function

    Public Property ParameterString As String
    ''' <summary>
    ''' The dictionary is not written to XML directly. _xml_EnvironVars carries its contents as a
    ''' DictionaryEntry array.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property EnvironVars As Dictionary(Of String, String)

    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1043:DontUseDataElements")>
    <System.Xml.Serialization.XmlArray("EnvironVars")>
    <System.Xml.Serialization.XmlArrayItem("EnvironVar", GetType(DictionaryEntry))>
    Public Property _xml_EnvironVars As DictionaryEntry()
        Get
            Dim entries As New List(Of DictionaryEntry)
            For Each MyItem In EnvironVars
                Dim MyDictEntry As New DictionaryEntry()
                MyDictEntry.Key = MyItem.Key
                MyDictEntry.Value = MyItem.Value
                entries.Add(MyDictEntry)
            Next
            ' With an empty dictionary this declares arr(-1), a zero-length array, so an empty
            ' EnvironVars element is written.
            Dim arr(entries.Count - 1) As DictionaryEntry
            entries.CopyTo(arr)
            Return arr
        End Get
        Set(value As DictionaryEntry())
            ' Replaces all current entries. Keys are kept exactly as written in the XML. A
            ' duplicate key makes Add throw.
            EnvironVars.Clear()
            For i As Integer = 0 To value.Length - 1
                EnvironVars.Add(value(i).Key.ToString, value(i).Value.ToString)
            Next
        End Set
    End Property
    Public Sub SetEnvironVars()
        ' Takes a snapshot of the current process environment. Later changes to the environment
        ' are not seen.
        SetEnvironVars(Environment.GetEnvironmentVariables)
    End Sub
    Public Sub SetEnvironVars(EnvironmentVariables As IDictionary)
        ' Keys are upper-cased here and the dictionary uses the default case-sensitive comparer,
        ' so look them up upper-cased. Two names that differ only in case would make Add throw.
        EnvironVars = New Dictionary(Of String, String)
        Dim enumerator = EnvironmentVariables.GetEnumerator
        Dim entry As DictionaryEntry
        While enumerator.MoveNext
            entry = CType(enumerator.Current, DictionaryEntry)
            EnvironVars.Add(entry.Key.ToString.ToUpper, entry.Value.ToString)
        End While
    End Sub


End Class

''' <summary>
''' settings for item import control dialog
''' </summary>
Public Class ImportControlSettings_cls
    Public Property Sites_ImportType As Sites_ImportType_enum
    ''' <summary>
    ''' defines if the import setting dialog will be opend before this tsk shoukd be started
    ''' </summary>
    Public Property ImportControlSettingsDialogShow As Boolean

    ''' <summary>
    ''' if true, there are changes that musst be changed in DB
    ''' </summary>
    Public Property SiteDefDataUpdate As Boolean

    Public Property SyncSiteData As Boolean
    Public Property SyncSiteData_Items As Boolean

    ''' <summary>
    ''' false = only IRs that a new will be readed from WSO
    ''' true = all IRs that are not older than 1 Month will be readed from WSO
    ''' </summary>
    Public Property SyncSiteData_IR As Boolean
    Public Property ImportUpdate_SiteData As Boolean
    Public Property SyncSiteData_NeedUpdateRun As Boolean

    ''' <summary>
    ''' UpdRun is stoppd if all DS with lastmoddate until 3h estimated import start date are imported
    ''' </summary>
    Public Property SyncSiteData_NeedUpdateRunAndStop As Boolean

    Public Property ImpUpdCond As ImpUpdCond_enum

    ''' <summary>
    ''' start date/time for all read objects may be moved in past or future to define the new reading start date
    ''' value shod be negativ if date is moved in past by value and positive if date is moved in the future 
    ''' </summary>
    Public Property ImpUpdStartDeltaTime As TimeSpan = New TimeSpan
    Public Property ImportDateBegin As Date?
    Public Property ImportIrLastReleaseDateBegin As Date?
    Public Property ImportDsLastModDateBegin As Date?
    Public Property ImportDateEnd As Date?
    Public Property ImportMethode As ImportMethode_enum

    Public Sub New()
        ResetToDefaultValues()
    End Sub

    Public Sub ResetToDefaultValues()
        Sites_ImportType = Sites_ImportType_enum.Undefined
        ImportControlSettingsDialogShow = False


        SiteDefDataUpdate = True

        SyncSiteData = False

        ''Beh. if=f: nur artikel die änderungen haben werden berable/importierbar
        SyncSiteData_Items = False

        ''Beh. wenn=t: lesen von iRs, die maximal 1 Monat alt sind
        ''Beh. wenn=f: es werdenn nur iRs mit aktuellerem ReleaseDatum andeen Item-DS übertragen  
        SyncSiteData_IR = False

        ImportUpdate_SiteData = False

        ''Beh. wenn=t: es werden die letzten änderungen durhcgeführt bsi zum Tag des JMTask-Starts
        ''Beh. wenn=f: längstens bis 3h vor aktueller Systemzeit
        SyncSiteData_NeedUpdateRun = True


        ''Beh wenn=t: alle Artikel-DS die nach um max. 3h vor Tagesbeginn modifiziert würden werden abgearbeitet.
        SyncSiteData_NeedUpdateRunAndStop = False

        ImportMethode = ImportMethode_enum.ImportUpdate

        ImpUpdCond = ImpUpdCond_enum.LastModDate
        ''Behaviour: 
        ''Abhängig von der gewählten option(Datum) wird berechnet ab wie viel Tagen die Quelle befragt wird
        ''Deltazeit 0:00  < Datum (wird berechnet) = aktuell <= 3 Monate    // Datum +1 Tagbenötigt für Berechnung 
        ''delta zeit negativ: -3min bis zu -1 stunde
        ''Delta zeit positiv: 1:01stunde bis 4:10 stunden
        ImpUpdStartDeltaTime = TimeSpan.Parse("0")


        '''' report last readed release Date(DS Last mod date) for obj's that will be readed in import
        ImportDateBegin = #1/1/1900#
        ImportIrLastReleaseDateBegin = #1/1/1900#
        ImportDsLastModDateBegin = #1/1/1900#
        ImportDateEnd = #1/1/1900#

    End Sub
    Public ReadOnly Property SettingsInfoDateBegin As String
        Get
            Dim tmp As String = ""
            ' A Nothing date makes this comparison Nothing, which If treats as False, so an unset
            ' date also shows "[begin".
            If ImportDateBegin <> #1/1/1900# Then
                tmp &= $"[lmod. from:{JF_ToolsFile.DateTimeFormat(ImportDateBegin, JF_ToolsFile.DateTimeFormat2_enum.DateString, 2)}"
            Else
                tmp &= "[begin"
            End If
            If ImportDateEnd <> #1/1/1900# Then
                tmp &= $"->to:{JF_ToolsFile.DateTimeFormat(ImportDateEnd, JF_ToolsFile.DateTimeFormat2_enum.DateString, 2)}]"
            Else
                ' Both dates left at 1/1/1900 give "[begin->to:newest]".
                tmp &= "->to:newest]"
            End If
            Return tmp
        End Get
    End Property
    Public ReadOnly Property SettingsInfoFull As String
        Get
            ' With the default values this gives "Type:Undefined // Methode:ImportUpdate //
            ' Cond:by.LastModDate // [begin->to:newest]".
            Return $"Type:{Sites_ImportType.ToString} // Methode:{ImportMethode} // Cond:by.{ImpUpdCond} // {SettingsInfoDateBegin}"
        End Get
    End Property
    Public Overrides Function ToString() As String
        Return SettingsInfoFull
    End Function

End Class
