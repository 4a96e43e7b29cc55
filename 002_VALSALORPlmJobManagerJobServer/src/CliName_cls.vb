' Translates dataset type names between three vocabularies (CLI names in the xml files, Tc type
' names, and the part-type text in NX syslog files) and stores object data in a dictionary keyed
' by a composite identifier. Option Compare Text makes every Select Case string comparison below
' case-insensitive, so the enum member names are the exact strings accepted and produced.
' ObjectDataSet_cls derives each key from the stored ObjectData_cls through
' ObjectDataUniqueIdentifier_cls.FromObjectData, so adding, replacing and finding entries all
' depend on that identifier's Equals and GetHashCode agreeing. A lookup that misses can fall back
' to a prefix search for the master entry of the same IR.
Option Compare Text
Option Strict On
Option Explicit On
Option Infer Off
Imports VALSALOR.Tools

Public Module NameMapping

    ''' <summary>
    ''' Selects which of the three translations DataSetTypes_MapTcCliName performs.
    ''' </summary>
    Public Enum UGDataSetTypes_MapTcCli_Enum
        ''' <summary>
        ''' Maps a CLI nameused in the source tcxml file to Tc name given by the TCAPI method GetDatasetType
        ''' </summary>
        Cli_To_Tc

        ''' <summary>
        ''' Maps a TC name given by the TCAPI method GetDatasetType to the dataset part of a CliName used in the target tcxml file
        ''' </summary>
        Tc_To_Cli

        ''' <summary>
        ''' Maps a UgDataType to a name usesd in NX syslog files
        ''' </summary>
        UgDataSetType_To_UgDataSetTypeNamesUsedInNxSyslogFiles
    End Enum

    ''' <summary>
    ''' Each branch compares the lowercased input with enum member names, which Option Compare Text
    ''' makes case-insensitive, and unmatched names fall to a rule-based default instead of failing.
    ''' A Nothing input throws at the first ToLower call.
    ''' </summary>
    Function DataSetTypes_MapTcCliName(UGDataSetTypeName_p As String, Map_Enum_p As UGDataSetTypes_MapTcCli_Enum) As String
        Select Case Map_Enum_p
            Case UGDataSetTypes_MapTcCli_Enum.UgDataSetType_To_UgDataSetTypeNamesUsedInNxSyslogFiles

                Dim LogName_l As String = ""
                ' For example, "Master" matches master and becomes UG_master_part_file, which is
                ' returned as "UG master part file".
                Select Case UGDataSetTypeName_p.ToLower
                    Case UgDataSetTypeNamesCLI_Enum.altrep.ToString
                        LogName_l = UgDataSetTypeNamesNxSyslog_Enum.UG_altrep_file.ToString
                    Case UgDataSetTypeNamesCLI_Enum.manifestation.ToString
                        LogName_l = UgDataSetTypeNamesNxSyslog_Enum.UG_manifestation_file.ToString
                    Case UgDataSetTypeNamesCLI_Enum.scenario.ToString
                        LogName_l = UgDataSetTypeNamesNxSyslog_Enum.UG_scenario_file.ToString
                    Case UgDataSetTypeNamesCLI_Enum.master.ToString
                        LogName_l = UgDataSetTypeNamesNxSyslog_Enum.UG_master_part_file.ToString
                    Case UgDataSetTypeNamesCLI_Enum.specification.ToString
                        LogName_l = UgDataSetTypeNamesNxSyslog_Enum.UG_part_file.ToString
                    Case UgDataSetTypeNamesCLI_Enum.simulation.ToString
                        LogName_l = UgDataSetTypeNamesNxSyslog_Enum.NX_simulation_file.ToString
                    ' Both simulation and motion produce the same syslog text, so this direction
                    ' cannot tell them apart.
                    Case UgDataSetTypeNamesCLI_Enum.motion.ToString
                        LogName_l = UgDataSetTypeNamesNxSyslog_Enum.NX_simulation_file.ToString
                    Case UgDataSetTypeNamesCLI_Enum.cae_geometry.ToString
                        LogName_l = UgDataSetTypeNamesNxSyslog_Enum.CAE_geometry_part_file.ToString
                    Case UgDataSetTypeNamesCLI_Enum.cae_mesh.ToString
                        LogName_l = UgDataSetTypeNamesNxSyslog_Enum.CAE_mesh_part_file.ToString
                    Case UgDataSetTypeNamesCLI_Enum.cae_solution.ToString
                        LogName_l = UgDataSetTypeNamesNxSyslog_Enum.CAE_solution_part_file.ToString
                    Case UgDataSetTypeNamesCLI_Enum.unknown.ToString
                        LogName_l = UgDataSetTypeNamesNxSyslog_Enum.unknown.ToString
                    ' Unlisted names are wrapped as UG text, so "cae_motion" becomes "UG
                    ' cae_motion file" and then "UG cae motion file" after the replacement below.
                    Case Else
                        LogName_l = "UG " & UGDataSetTypeName_p.ToLower & " file"
                End Select

                ' Enum member names cannot contain spaces, so underscores stand in for them and
                ' are turned into spaces here, for listed and unlisted names alike.
                LogName_l = LogName_l.Replace("_", " ")
                Return LogName_l

            Case UGDataSetTypes_MapTcCli_Enum.Cli_To_Tc
                ' Matches ignore case, so "MASTER" and "master" both return "UGMASTER".
                Select Case UGDataSetTypeName_p.ToLower
                    Case UgDataSetTypeNamesCLI_Enum.altrep.ToString
                        Return UgDataSetTypeNamesTc_Enum.UGALTREP.ToString
                    ' cae_motion and motion both map to NXMotion, and the reverse branch returns
                    ' only motion, so cae_motion does not survive a round trip.
                    Case UgDataSetTypeNamesCLI_Enum.cae_motion.ToString
                        Return UgDataSetTypeNamesTc_Enum.NXMotion.ToString
                    Case UgDataSetTypeNamesCLI_Enum.motion.ToString
                        Return UgDataSetTypeNamesTc_Enum.NXMotion.ToString
                    Case UgDataSetTypeNamesCLI_Enum.manifestation.ToString
                        Return UgDataSetTypeNamesTc_Enum.UGMANIFESTATION.ToString
                    Case UgDataSetTypeNamesCLI_Enum.scenario.ToString
                        Return UgDataSetTypeNamesTc_Enum.UGSCENARIO.ToString
                    Case UgDataSetTypeNamesCLI_Enum.master.ToString
                        Return UgDataSetTypeNamesTc_Enum.UGMASTER.ToString
                    Case UgDataSetTypeNamesCLI_Enum.specification.ToString
                        Return UgDataSetTypeNamesTc_Enum.UGPART.ToString
                    Case UgDataSetTypeNamesCLI_Enum.simulation.ToString
                        Return UgDataSetTypeNamesTc_Enum.NXSIMULATION.ToString
                    Case UgDataSetTypeNamesCLI_Enum.cae_geometry.ToString
                        Return UgDataSetTypeNamesTc_Enum.CAEGEOM.ToString
                    Case UgDataSetTypeNamesCLI_Enum.cae_mesh.ToString
                        Return UgDataSetTypeNamesTc_Enum.CAEMESH.ToString
                    Case UgDataSetTypeNamesCLI_Enum.cae_solution.ToString
                        Return UgDataSetTypeNamesTc_Enum.CAESOLUTION.ToString
                    Case UgDataSetTypeNamesCLI_Enum.IdeasPart.ToString
                        Return UgDataSetTypeNamesTc_Enum.IdeasPart.ToString
                    Case UgDataSetTypeNamesCLI_Enum.IdeasAssembly.ToString
                        Return UgDataSetTypeNamesTc_Enum.IdeasAssembly.ToString
                    Case UgDataSetTypeNamesCLI_Enum.IdeasDrawing.ToString
                        Return UgDataSetTypeNamesTc_Enum.IdeasDrawing.ToString
                    Case UgDataSetTypeNamesCLI_Enum.ProPrt.ToString
                        Return UgDataSetTypeNamesTc_Enum.ProPrt.ToString
                    Case UgDataSetTypeNamesCLI_Enum.ProAsm.ToString
                        Return UgDataSetTypeNamesTc_Enum.ProAsm.ToString
                    Case UgDataSetTypeNamesCLI_Enum.ProDrw.ToString
                        Return UgDataSetTypeNamesTc_Enum.ProDrw.ToString
                    Case UgDataSetTypeNamesCLI_Enum.CATPart.ToString
                        Return UgDataSetTypeNamesTc_Enum.CATPart.ToString
                    Case UgDataSetTypeNamesCLI_Enum.CATProduct.ToString
                        Return UgDataSetTypeNamesTc_Enum.CATProduct.ToString
                    Case UgDataSetTypeNamesCLI_Enum.CATDrawing.ToString
                        Return UgDataSetTypeNamesTc_Enum.CATDrawing.ToString
                    Case UgDataSetTypeNamesCLI_Enum.unknown.ToString
                        Return UgDataSetTypeNamesTc_Enum.UNKNOWN.ToString
                    ' Unlisted names are only uppercased, so "drawing" returns "DRAWING".
                    Case Else
                        Return UGDataSetTypeName_p.ToUpper
                End Select

            Case UGDataSetTypes_MapTcCli_Enum.Tc_To_Cli
                ' The lowercased input still matches the uppercase Tc member names because Option
                ' Compare Text ignores case. UGPART maps to specification, not to part.
                Select Case UGDataSetTypeName_p.ToLower
                    Case UgDataSetTypeNamesTc_Enum.UGALTREP.ToString
                        Return UgDataSetTypeNamesCLI_Enum.altrep.ToString
                    Case UgDataSetTypeNamesTc_Enum.NXMotion.ToString
                        Return UgDataSetTypeNamesCLI_Enum.motion.ToString
                    Case UgDataSetTypeNamesTc_Enum.UGMANIFESTATION.ToString
                        Return UgDataSetTypeNamesCLI_Enum.manifestation.ToString
                    Case UgDataSetTypeNamesTc_Enum.UGSCENARIO.ToString
                        Return UgDataSetTypeNamesCLI_Enum.scenario.ToString
                    Case UgDataSetTypeNamesTc_Enum.UGMASTER.ToString
                        Return UgDataSetTypeNamesCLI_Enum.master.ToString
                    Case UgDataSetTypeNamesTc_Enum.UGPART.ToString
                        Return UgDataSetTypeNamesCLI_Enum.specification.ToString
                    Case UgDataSetTypeNamesTc_Enum.NXSIMULATION.ToString
                        Return UgDataSetTypeNamesCLI_Enum.simulation.ToString
                    Case UgDataSetTypeNamesTc_Enum.CAEGEOM.ToString
                        Return UgDataSetTypeNamesCLI_Enum.cae_geometry.ToString
                    Case UgDataSetTypeNamesTc_Enum.CAEMESH.ToString
                        Return UgDataSetTypeNamesCLI_Enum.cae_mesh.ToString
                    Case UgDataSetTypeNamesTc_Enum.CAESOLUTION.ToString
                        Return UgDataSetTypeNamesCLI_Enum.cae_solution.ToString
                    Case UgDataSetTypeNamesTc_Enum.IdeasPart.ToString
                        Return UgDataSetTypeNamesCLI_Enum.IdeasPart.ToString
                    Case UgDataSetTypeNamesTc_Enum.IdeasAssembly.ToString
                        Return UgDataSetTypeNamesCLI_Enum.IdeasAssembly.ToString
                    Case UgDataSetTypeNamesTc_Enum.IdeasDrawing.ToString
                        Return UgDataSetTypeNamesCLI_Enum.IdeasDrawing.ToString
                    Case UgDataSetTypeNamesTc_Enum.UNKNOWN.ToString
                        Return UgDataSetTypeNamesCLI_Enum.unknown.ToString
                    ' Names without a listed case lose a leading UG or NX prefix, so "UGDRAWING"
                    ' gives "drawing" and "NXFOO" gives "foo". The Pro and CAT names have no case
                    ' here, so "ProPrt" returns "proprt".
                    Case Else

                        ' StartsWith is a String method and is not governed by Option Compare
                        ' Text, which is why the input is uppercased before the test.
                        If UGDataSetTypeName_p.ToUpper.StartsWith("UG") Then
                            Return UGDataSetTypeName_p.Substring(2).ToLower
                        ElseIf UGDataSetTypeName_p.ToUpper.StartsWith("NX") Then
                            Return UGDataSetTypeName_p.Substring(2).ToLower
                        Else
                            Return UGDataSetTypeName_p.ToLower
                        End If
                End Select
        End Select
        ' Reached only when Map_Enum_p holds a value outside the three declared members.
        Return ""
    End Function

    Enum UgDataSetPTypeNamesTc_Enum
        IMAN_specification
        IMAN_UG_altrep
        IMAN_UG_scenario
        IMAN_manifestation
        IMAN_Simulation
    End Enum

    ''' <summary>
    ''' last element in UG syslog ist part type an consists of value from UgDataSetPTypeNamesSyslog_Enum
    ''' </summary>
    Enum UgDataSetTypeNamesNxSyslog_Enum
        UG_master_part_file
        UG_part_file  'ug specfication
        UG_altrep_file
        UG_scenario_file
        UG_manifestation_file
        NX_simulation_file
        CAE_geometry_part_file
        CAE_mesh_part_file
        CAE_solution_part_file
        unknown
    End Enum

    ''' <summary>
    ''' The member names serve as the Tc type strings through ToString, so renaming a member changes
    ''' the mapped values.
    ''' </summary>
    Enum UgDataSetTypeNamesTc_Enum
        UGMASTER
        UGPART  'ug specfication
        UGALTREP
        UGSCENARIO
        UGMANIFESTATION
        NXSIMULATION
        CAESOLUTION
        CAEMESH
        CAEGEOM
        NXMotion
        IdeasPart
        IdeasAssembly
        IdeasDrawing
        ProPrt
        ProAsm
        ProDrw
        CATPart
        CATProduct
        CATDrawing
        DirectModel
        DirectModelAssembly
        ''' <summary>
        ''' STEP is bracketed because it is a Visual Basic keyword, and ToString still yields STEP.
        ''' </summary>
        [STEP]
        StepAssemblyFile
        DXF
        PDF
        XML
        UNKNOWN
        zzNoTypeJustAnSeperator
    End Enum

    ''' <summary>
    ''' The member names are the CLI dataset names compared and returned by
    ''' DataSetTypes_MapTcCliName, and master also builds the prefix in CLINameForMasterSearch.
    ''' </summary>
    Enum UgDataSetTypeNamesCLI_Enum  'used, when cli.xml is reated
        master
        specification
        altrep
        scenario
        manifestation
        simulation
        motion
        cae_motion
        cae_geometry
        cae_mesh
        cae_solution
        IdeasPart
        IdeasAssembly
        IdeasDrawing
        ProPrt
        ProAsm
        ProDrw
        CATPart
        CATProduct
        CATDrawing
        unknown
    End Enum
End Module

''' <summary>
''' Dictionary whose key is always derived from the value by FromObjectData, so two ObjectData_cls
''' with equal identifiers occupy one slot.
''' </summary>
Public Class ObjectDataSet_cls
    Inherits VALSALOR.Tools.SerializableDictionary(Of ObjectDataUniqueIdentifier_cls, ObjectData_cls)
    Implements IEquatable(Of ObjectDataSet_cls)

    ''' <summary>
    ''' Keeps the first entry for an identifier: a duplicate returns False and leaves the stored
    ''' object unchanged.
    ''' </summary>
    Public Function AddObjectTry(objectData As ObjectData_cls) As Boolean
        Dim UniqIdentifierNew_l As ObjectDataUniqueIdentifier_cls = ObjectDataUniqueIdentifier_cls.FromObjectData(objectData)

        If Not ContainsKey(UniqIdentifierNew_l) Then
            Add(UniqIdentifierNew_l, objectData)
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Unlike AddObjectTry, a duplicate identifier overwrites the stored object.
    ''' </summary>
    Public Sub AddOrUpdateObject(objectData As ObjectData_cls)
        Dim UniqIdentifier_l As ObjectDataUniqueIdentifier_cls = ObjectDataUniqueIdentifier_cls.FromObjectData(objectData)
        If Not Me.ContainsKey(UniqIdentifier_l) Then
            Me.Add(UniqIdentifier_l, objectData)
        Else
            Me.Item(UniqIdentifier_l) = objectData
        End If
    End Sub

    ''' <summary>
    ''' Tries an exact key match first. For an I-class key whose CLI name has no object id, it then
    ''' takes the first key whose CLI name text starts with that IR's master prefix. On False the
    ''' ByRef argument is left as passed in.
    ''' </summary>
    Public Function ObjectDataTryGet(uniqueIdentifier As ObjectDataUniqueIdentifier_cls, ByRef objectData As ObjectData_cls) As Boolean
        Dim objectData_l As ObjectData_cls = Nothing
        If Not TryGetValue(uniqueIdentifier, objectData_l) Then
            ' AndAlso order matters: CLINameIsIROnly dereferences CLIName, so the Nothing test
            ' must run first.
            If uniqueIdentifier.ObjectClass = ObjectClass_enum.I AndAlso uniqueIdentifier.CLIName IsNot Nothing AndAlso uniqueIdentifier.CLINameIsIROnly Then
                Dim clinameForMasterSearch_l As String = uniqueIdentifier.CLINameForMasterSearch
                For Each keyIdentifier As ObjectDataUniqueIdentifier_cls In Keys
                    ' This StartsWith is case-sensitive despite Option Compare Text. If several
                    ' keys share the prefix, the first one the Keys enumeration yields wins.
                    If keyIdentifier.CLIName IsNot Nothing AndAlso keyIdentifier.CLIName.ToString.StartsWith(clinameForMasterSearch_l) Then
                        objectData_l = Me.Item(keyIdentifier)
                        Exit For
                    End If
                Next
            End If
        End If

        ' A key found with a stored Nothing value is also reported as not found.
        If objectData_l IsNot Nothing Then
            objectData = objectData_l
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Equal counts plus every key of Me being present in other means both key sets are identical,
    ''' so a one-way check is enough. Values are then compared with their own Equals.
    ''' </summary>
    Public Overloads Function Equals(other As ObjectDataSet_cls) As Boolean Implements IEquatable(Of ObjectDataSet_cls).Equals
        If ReferenceEquals(Nothing, other) Then
            Return False
        End If
        If ReferenceEquals(Me, other) Then
            Return True
        End If
        If Me.Count <> other.Count Then
            Return False
        End If

        For Each key As ObjectDataUniqueIdentifier_cls In Me.Keys()
            Dim suchWert As ObjectData_cls = Nothing

            If other.TryGetValue(key, suchWert) Then
                If Not Me.Item(key).Equals(suchWert) Then
                    Return False
                End If
            Else
                Return False
            End If
        Next
        Return True

    End Function

    Public Overloads Overrides Function Equals(obj As Object) As Boolean
        If ReferenceEquals(Nothing, obj) Then
            Return False
        End If
        If ReferenceEquals(Me, obj) Then
            Return True
        End If
        ' Requires the exact runtime type, so an instance of a derived class never equals an
        ' ObjectDataSet_cls.
        If Not Object.Equals(obj.GetType, GetType(ObjectDataSet_cls)) Then
            Return False
        End If
        Return Equals(DirectCast(obj, ObjectDataSet_cls))
    End Function

    ''' <summary>
    ''' Each step computes h = (h + hash) And &amp;HFFFFFFFF, so the order of the values does not
    ''' matter, as in Equals. For value hashes 5 then 7 from h = 0, the result is 5, then 12.
    ''' Values that are Nothing are skipped.
    ''' </summary>
    Public Overloads Overrides Function GetHashCode() As Integer
        Dim toHashCode_l As Long = 0

        For Each objectDataItem_l As ObjectData_cls In Me.Values
            AddHashCode(objectDataItem_l, toHashCode_l)
        Next

        ' Clearing bit 31 keeps CInt from overflowing. A sum of &HFFFFFFFF becomes &H7FFFFFFF.
        ' Keys are not hashed, which stays consistent with Equals because equal sets hold equal
        ' values.
        Return CInt(toHashCode_l And Integer.MaxValue)
    End Function

    Private Shared Sub AddHashCode(ofObject As Object, ByRef toHashCode As Long)
        If Not ofObject Is Nothing Then
            ' A negative GetHashCode is sign-extended to Long, and the mask cuts the sum back to 32
            ' bits.
            toHashCode = (toHashCode + ofObject.GetHashCode) And CLng(UInteger.MaxValue)
        End If
    End Sub

    ''' <summary>
    ''' Order-dependent mix: from h = 0, hashes 5 then 7 give 5, then 5 * 397 Xor 7 = 1990. h stays
    ''' below 2^32, so h * 397 fits in a Long.
    ''' </summary>
    Private Shared Sub AddHashCode(Of T As Structure)(ofObject As T, ByRef toHashCode As Long)
        toHashCode = ((toHashCode * &H18D) Xor ofObject.GetHashCode) And CLng(UInteger.MaxValue)
    End Sub
End Class

''' <summary>
''' Dictionary key for ObjectDataSet_cls: equality and hashing cover the site id, the parsed CLI
''' name, the puid and the object class.
''' </summary>
Public Class ObjectDataUniqueIdentifier_cls
    Implements IEquatable(Of ObjectDataUniqueIdentifier_cls)

    Public Property FromSiteID As String
    Public Property CLIName As ObjectCliName_cls
    Public Property ObjectClass As ObjectClass_enum
    Public Property ObjectPuid As String

    ''' <summary>
    ''' Builds a key from an object's fields. The puid falls back to Objects_tbl_ID text and then to
    ''' the raw CLI name, so a key usually carries some puid.
    ''' </summary>
    Public Shared Function FromObjectData(ObjectData_p As ObjectData_cls) As ObjectDataUniqueIdentifier_cls
        Dim objectDataUniqueIdentifier_l As New ObjectDataUniqueIdentifier_cls
        objectDataUniqueIdentifier_l.FromSiteID = ObjectData_p.ObjectFromSiteID

        'TC puids changed in TC 8:if datasets created when first time opening drawings are saved (all objects were changed when update failed),
        'arbitrary TC puids sometimes getting generated running save in parallel threads caused by TC bug
        'Therefore CliName.ToString is used as unique UgIdentifier for admas id
        If ObjectData_p.ObjectPuid <> "" Then
            ' In Visual Basic a Nothing string equals "", so a Nothing puid also takes the
            ' fallback branch.
            objectDataUniqueIdentifier_l.ObjectPuid = ObjectData_p.ObjectPuid
        Else
            objectDataUniqueIdentifier_l.ObjectPuid = ObjectData_p.Objects_tbl_ID.ToString
            If objectDataUniqueIdentifier_l.ObjectPuid = "" Then
                objectDataUniqueIdentifier_l.ObjectPuid = ObjectData_p.ObjectCliName
            End If
        End If
        ' The Boolean result is ignored. Visual Basic copies the ByRef argument back into the
        ' CLIName property, so CLIName holds whatever TryParse writes, even when parsing fails.
        ObjectCliName_cls.TryParse(ObjectData_p.ObjectCliName, objectDataUniqueIdentifier_l.CLIName)

        ' ObjectClass arrives as text. Matches ignore case under Option Compare Text, so "ds"
        ' gives DS, and any other text gives unknown.
        Select Case ObjectData_p.ObjectClass
            Case ObjectClass_enum.I.ToString
                objectDataUniqueIdentifier_l.ObjectClass = ObjectClass_enum.I
            Case ObjectClass_enum.IR.ToString
                objectDataUniqueIdentifier_l.ObjectClass = ObjectClass_enum.IR
            Case ObjectClass_enum.DS.ToString
                objectDataUniqueIdentifier_l.ObjectClass = ObjectClass_enum.DS
            Case ObjectClass_enum.Nativ.ToString
                objectDataUniqueIdentifier_l.ObjectClass = ObjectClass_enum.Nativ
            Case Else
                objectDataUniqueIdentifier_l.ObjectClass = ObjectClass_enum.unknown
        End Select


        Return objectDataUniqueIdentifier_l

    End Function

    ''' <summary>
    ''' The derived properties are excluded from XML serialization because they are computed from
    ''' CLIName. Each throws if CLIName is Nothing.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore> _
    Public ReadOnly Property CLINameIsIROnly As Boolean
        Get
            ' True when the parsed name carries no object id, meaning it names the IR alone.
            Return String.IsNullOrEmpty(CLIName.ObjectId)
        End Get
    End Property

    <System.Xml.Serialization.XmlIgnore> _
    Public ReadOnly Property CLINameForMasterSearch As String
        Get
            ' Yields the IR name, the split character, then "master". ObjectDataTryGet matches
            ' stored CLI names against it as a prefix.
            Return CLIName.IrNameCLI & CLIName.SplitChar.ToString & UgDataSetTypeNamesCLI_Enum.master.ToString
        End Get
    End Property

    Public Overrides Function ToString() As String
        ' The puid is left out, so two unequal keys can print the same text.
        Return String.Format("{0} {1} {2}", FromSiteID, CLIName, ObjectClass)
    End Function

    Public Overloads Function Equals(ObjectDataUniqueIdentifier_p As ObjectDataUniqueIdentifier_cls) As Boolean Implements IEquatable(Of ObjectDataUniqueIdentifier_cls).Equals
        If ReferenceEquals(Nothing, ObjectDataUniqueIdentifier_p) Then
            Return False
        End If
        If ReferenceEquals(Me, ObjectDataUniqueIdentifier_p) Then
            Return True
        End If

        ' Shared Object.Equals treats two Nothing fields as equal, so partially filled keys still
        ' compare. CLIName equality depends on ObjectCliName_cls.Equals.
        Return Object.Equals(ObjectDataUniqueIdentifier_p.FromSiteID, FromSiteID) AndAlso
               Object.Equals(ObjectDataUniqueIdentifier_p.CLIName, CLIName) AndAlso
               Object.Equals(ObjectDataUniqueIdentifier_p.ObjectPuid, ObjectPuid) AndAlso
               ObjectDataUniqueIdentifier_p.ObjectClass.Equals(ObjectClass)
    End Function

    Public Overloads Overrides Function Equals(obj As Object) As Boolean
        If ReferenceEquals(Nothing, obj) Then
            Return False
        End If
        If ReferenceEquals(Me, obj) Then
            Return True
        End If
        ' Exact type check, as in ObjectDataSet_cls, so derived instances never match.
        If Not Object.Equals(obj.GetType, GetType(ObjectDataUniqueIdentifier_cls)) Then
            Return False
        End If
        Return Equals(DirectCast(obj, ObjectDataUniqueIdentifier_cls))
    End Function

    ''' <summary>
    ''' Hashes the same four fields Equals compares, in a fixed order. The enum goes to the generic
    ''' Structure overload, and the three reference fields go to the Object overload, which skips
    ''' Nothing.
    ''' </summary>
    Public Overloads Overrides Function GetHashCode() As Integer
        Dim toHashCode_l As Long = 0

        AddHashCode(Me.FromSiteID, toHashCode_l)
        AddHashCode(Me.CLIName, toHashCode_l)
        AddHashCode(Me.ObjectPuid, toHashCode_l)
        AddHashCode(Me.ObjectClass, toHashCode_l)

        Return CInt(toHashCode_l And Integer.MaxValue)
    End Function

    Private Shared Sub AddHashCode(ofObject As Object, ByRef toHashCode As Long)
        If Not ofObject Is Nothing Then
            ' Multiply-and-Xor makes field order matter, unlike the additive hash in
            ' ObjectDataSet_cls. A negative field hash is sign-extended before the Xor, and the
            ' mask trims the result back to 32 bits.
            toHashCode = ((toHashCode * &H18D) Xor ofObject.GetHashCode) And CLng(UInteger.MaxValue)
        End If
    End Sub

    Private Shared Sub AddHashCode(Of T As Structure)(ofObject As T, ByRef toHashCode As Long)
        toHashCode = ((toHashCode * &H18D) Xor ofObject.GetHashCode) And CLng(UInteger.MaxValue)
    End Sub
End Class
