' Holds one named sub-action parameter configuration that is edited in a property grid and saved
' as XML. Setting the action picks the first subaction the factory lists for it. Setting the
' subaction asks the factory for a fresh parameter object, so action must be set before subaction.
' The parameter object has no fixed type and is left out of the XML, so it is flattened to
' "Name:Value" lines in SerializedParameters before saving or cloning and rebuilt from those lines
' after loading. The shared directory paths must be set before file paths or subaction lists are
' resolved.
Imports System.ComponentModel
Imports System.Data
Imports VALSALOR.Tools
Imports VALSALOR.Tools.OrderedPropertyGrid
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO
Imports System.Text
Imports VALSALOR.PlmJobManager.JobServer.Actions
Imports System.Text.RegularExpressions

Namespace SubActions

  <Serializable()> _
  Public Class SubActionSettings_cls
    Implements ICloneable

    <XmlIgnore, Browsable(False)> Public Const Cat01_GeneralSettings As String = "01 General Settings"
    <XmlIgnore, Browsable(False)> Public Const SubActionSettingsDir_D As String = "SubActionSettings"
    ''' <summary>
    ''' Empty by default, and in that case XmlFile_DPNE returns only the bare file name.
    ''' </summary>
    <XmlIgnore, Browsable(False)> Public Shared Property SubActionSettingsDir_DP As String = ""
    <XmlIgnore, Browsable(False)> Public Shared Property BinPublic_ClientServer_DP As String = ""

    <XmlIgnore, Browsable(False)> Public Shared JF_ObjectSerialization_Obj As New JF_ObjectSerialization_cls
    <XmlIgnore, Browsable(False)> Public Shared SubActionSettingsListCurrent As New List(Of SubActionSettings_cls)

    <DisplayName("01 Name"), Description("defines the name of the parameter settings config")> <Category(Cat01_GeneralSettings)> <PropertyOrder(1)> Public Property Name As String
    ''' <summary>
    ''' The name, action and subaction are each cleaned by FileNameRemoveForbiddenChars and joined
    ''' with "_#", so renaming or changing either selection changes the file name.
    ''' </summary>
    <DisplayName("02 Parameter settings xml name"), Description("shows current parameter settings xml file name")> <Category(Cat01_GeneralSettings)> <PropertyOrder(2), XmlIgnore()> Public ReadOnly Property XmlFile_NE As String
      Get
        Return $"{JF_ToolsFile.FileNameRemoveForbiddenChars(Name, "_")}_#{JF_ToolsFile.FileNameRemoveForbiddenChars(ActionPropertyGrid, "_")}_#{JF_ToolsFile.FileNameRemoveForbiddenChars(SubactionPropertyGrid, "_")}.xml"
      End Get
    End Property
    <DisplayName("03 Parameter settings xml file"), Description("shows current parameter settings xml file path")> <Category(Cat01_GeneralSettings)> <PropertyOrder(3), XmlIgnore()> Public ReadOnly Property XmlFile_DPNE As String
      Get
        Return Path.Combine(SubActionSettingsDir_DP, XmlFile_NE)
      End Get
    End Property
    <DisplayName("04 Notes")> <Category(Cat01_GeneralSettings)> <PropertyOrder(4)> <Editor(GetType(System.ComponentModel.Design.MultilineStringEditor), GetType(System.Drawing.Design.UITypeEditor))> Public Property Notes As String = ""
    ''' <summary>
    ''' This is only a grid-facing wrapper and is XML-ignored, while Action holds the stored value.
    ''' </summary>
    <DisplayName("05 Action"), Description("defines the action in the cmd tools")> <Category(Cat01_GeneralSettings)> <PropertyOrder(5), Editor(GetType(Actions_TypeEditor_cls), GetType(System.Drawing.Design.UITypeEditor)), XmlIgnore()> Public Property ActionPropertyGrid As String
      Get
        Return Action
      End Get
      Set(value As String)
        Action = value
        ' Changing the action resets the subaction to the first listed entry, or to "" when there
        ' is none. That reset also replaces Parameters, so any edited values are dropped.
        Dim SubactionList As List(Of String) = SubActionSettingsFactory_cls.GetSubactions(value, BinPublic_ClientServer_DP)
        If SubactionList IsNot Nothing AndAlso SubactionList.Count > 0 Then
          SubactionPropertyGrid = SubactionList(0)
        Else
          SubactionPropertyGrid = ""
        End If
      End Set
    End Property

    ''' <summary>
    ''' Setting this directly, as XmlSerializer does, skips the subaction reset done by
    ''' ActionPropertyGrid.
    ''' </summary>
    <Browsable(False)> Public Property Action As String

    <DisplayName("06 SubAction"), Description("defines the subaction in the cmd tools")> <Category(Cat01_GeneralSettings)> <PropertyOrder(6), Editor(GetType(SubActions_TypeEditor_cls), GetType(System.Drawing.Design.UITypeEditor)), XmlIgnore()> Public Property SubactionPropertyGrid As String
      Get
        Return Subaction
      End Get
      Set(value As String)
        Subaction = value
        ' The new parameter object comes from the current action plus the new subaction, and it
        ' discards earlier values.
        Parameters = SubActionSettingsFactory_cls.SubActionParametersObjGet(ActionPropertyGrid, value)
      End Set
    End Property
    <Browsable(False)> Public Property Subaction As String

    ''' <summary>
    ''' The runtime type is unknown to XmlSerializer, so the values travel through
    ''' SerializedParameters instead.
    ''' </summary>
    <DisplayName("07 Parameters"), Description("defines the parameters for the current subaction")> <Category(Cat01_GeneralSettings)> <PropertyOrder(7), TypeConverter(GetType(ExpandableObjectConverter)), XmlIgnore()> Public Property Parameters As Object


    <Browsable(False)> Public Property SerializedParameters As String

    ''' <summary>
    ''' Every public property is read by reflection and cast with DirectCast to String, so a
    ''' non-String property throws. For example, properties In="a.txt" and Out=Nothing give the
    ''' lines "In:a.txt" and "Out:".
    ''' </summary>
    Public Sub SerializeParametersToString()
      If Parameters Is Nothing Then SerializedParameters = "" : Return
      Dim Prop() As System.Reflection.PropertyInfo = Parameters.GetType.GetProperties
      If Parameters Is Nothing Then SerializedParameters = "" : Return
      Dim s As New StringBuilder
      For Each p As System.Reflection.PropertyInfo In Prop
        Dim PropName As String = p.Name
        Dim Value As String = DirectCast(p.GetValue(Parameters), String)
        s.AppendLine($"{PropName}:{Value}")
      Next
      SerializedParameters = s.ToString
    End Sub
    ''' <summary>
    ''' Builds a fresh factory object for the current action and subaction, then copies stored
    ''' values onto properties with exactly matching names. Stored names with no such property are
    ''' ignored, and properties missing from the text keep their factory values.
    ''' </summary>
    Public Sub DeserializeParametersFromString()
      Parameters = SubActionSettingsFactory_cls.SubActionParametersObjGet(ActionPropertyGrid, SubactionPropertyGrid)

      If Parameters Is Nothing Then Return

      Dim ParamDic As Dictionary(Of String, String) = ParamDictionaryGet()
      For Each d In ParamDic
        Dim prop As System.Reflection.PropertyInfo = Parameters.GetType.GetProperties.Where(Function(p) p.Name.Equals(d.Key)).FirstOrDefault
        If prop IsNot Nothing Then
          prop.SetValue(Parameters, d.Value)
        End If
      Next


    End Sub
    Public Function ParamDictionaryGet() As Dictionary(Of String, String)
      If SerializedParameters Is Nothing Then Return New Dictionary(Of String, String)
      ' Each line is split at its first colon and a trailing CR is dropped, so "Path:C:\x" yields
      ' key "Path" and value "C:\x". Lines without a colon are skipped. A repeated name makes
      ' ToDictionary throw.
      Return Regex.Matches(SerializedParameters, "^(?<ParamName>.+?):(?<Value>.*?)\r?$", RegexOptions.Multiline).OfType(Of Match).ToDictionary(Of String, String)(Function(m) m.Groups("ParamName").Value, Function(m) m.Groups("Value").Value)
    End Function
    ''' <summary>
    ''' The lines "In:a" and "Out:b" become the list -In, a, -Out, b in command-line style pairs.
    ''' </summary>
    Public Function ParamListOfStringGet() As List(Of String)
      Dim ParamList As New List(Of String)
      For Each d In ParamDictionaryGet()
        ParamList.Add($"-{d.Key}")
        ParamList.Add($"{d.Value}")
      Next
      Return ParamList
    End Function

    Public Sub SaveAsXml(WriteToFile_DPNE_p As String)
      ' Flattening must happen first so the current parameter values reach the XML.
      SerializeParametersToString()
      JF_ObjectSerialization_Obj.WriteToXML_DPNE(Me, WriteToFile_DPNE_p, Nothing)
    End Sub
    Public Shared Function ReadFromXml(ReadFromFile_DPNE_p As String, Optional deserializeParameters_p As Boolean = True) As SubActionSettings_cls
      Dim ReturnObj As SubActionSettings_cls = JF_ObjectSerialization_Obj.ReadFromXML_DPNE(Of SubActionSettings_cls)(ReadFromFile_DPNE_p, Nothing)
      ' Parameters are rebuilt from the Action and Subaction values that were read. Passing False
      ' leaves Parameters Nothing and keeps only SerializedParameters.
      If deserializeParameters_p AndAlso ReturnObj IsNot Nothing Then ReturnObj.DeserializeParametersFromString()

      ' A failed read yields an empty instance rather than Nothing.
      If ReturnObj Is Nothing Then ReturnObj = New SubActionSettings_cls

      Return ReturnObj
    End Function
    ''' <summary>
    ''' Returns an existing path unchanged. Otherwise it searches JobRoot\SubActionSettings and all
    ''' its subfolders for the given name, and returns "" when no root is given or nothing is found.
    ''' </summary>
    Public Shared Function SettingsXmlFileDPNEGet(SettingsXmlFile_p As String, Optional JobRoot_DP_p As String = Nothing) As String
      If File.Exists(SettingsXmlFile_p) Then Return SettingsXmlFile_p
      If Not String.IsNullOrEmpty(JobRoot_DP_p) Then
        Dim SettingsFile_NE As String
        Dim SearchFolder_DP As String = Path.Combine(JobRoot_DP_p, SubActionSettingsDir_D)
        SettingsFile_NE = JF_ToolsFile.FileFindFirstFileInSubDir(SearchFolder_DP, SettingsXmlFile_p, FileIO.SearchOption.SearchAllSubDirectories)
        If Not String.IsNullOrEmpty(SettingsFile_NE) Then Return SettingsFile_NE
      End If
      Return ""
    End Function

    Public Overrides Function ToString() As String
      ' The fallback text appears only when both parts are empty. A blank name with subaction
      ' "Sub" gives " / Sub".
      If String.IsNullOrEmpty(Me.SubactionPropertyGrid) And String.IsNullOrEmpty(Me.Name) Then Return "SubAction parameters"
      Return $"{Me.Name} / {Me.SubactionPropertyGrid}"
    End Function

    Public Function Clone() As Object Implements System.ICloneable.Clone
      Try
        Dim RetVal As SubActionSettings_cls
        ' This also refreshes SerializedParameters on the original object.
        SerializeParametersToString()

        Dim serializer = New XmlSerializer(GetType(SubActionSettings_cls))
        Using ms = New MemoryStream()
          serializer.Serialize(ms, Me)
          ms.Seek(0, SeekOrigin.Begin)
          RetVal = serializer.Deserialize(ms)
        End Using

        ' The clone gets its own parameter object rebuilt from the text instead of sharing the
        ' original one.
        RetVal.DeserializeParametersFromString()

        Return RetVal
      Catch ex As Exception
        ' Any failure returns Nothing, so callers must check the result.
        Return Nothing
      End Try
    End Function


  End Class


End Namespace
