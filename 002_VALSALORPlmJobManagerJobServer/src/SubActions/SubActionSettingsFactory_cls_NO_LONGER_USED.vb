' Uses reflection on a command-tools library found under a given folder to list actions and
' subactions, and to build an object describing one subaction's parameters. The library is
' located, read into memory and loaded once. Its path, bytes, assembly, action types and global
' type are cached in shared properties that every public method goes through. Action types derive
' from CLA_Base_cls and expose a static non-public SubActionParameterNamesGet method whose first
' parameter is the subaction enum; invoking it with an enum value yields parameter records.
' SubActionParametersObjGet turns those records into a freshly emitted type with one string
' property per parameter, decorated from attributes on the matching library property.
Imports System.Reflection

Namespace SubActions
''' <summary>
''' The True flag makes any reference to this class a compile error rather than a warning.
''' </summary>
<Obsolete("Reflection replaced by XML", True)> _
Friend Class SubActionSettingsFactory_cls_NO_LONGER_USED

  ''' <summary>
  ''' Filled on the first lookup that finds the library and never reset, so later calls with a
  ''' different folder still get the first result.
  ''' </summary>
  Private Shared Property actionSettingTypes As List(Of Type) = Nothing
  Private Shared Property actionSettingGlobalType As Type = Nothing
  Private Shared Property assemblyBytes As Byte() = Nothing
  Private Shared Property asm As Reflection.Assembly = Nothing
  ''' <summary>
  ''' Full path of the located dll; the search runs again only while this is still Nothing.
  ''' </summary>
  Private Shared Property CMDToolsDll_DPNE As String = Nothing

#Region "Get Actions, Subactions, Parameters"

  ''' <summary>
  ''' .Namespace.Split("."c).Last
  ''' </summary>
  Public Shared Function GetActions(
    BinPublic_ClientServer_DP_p As String
  ) As List(Of String)
    ' Each action name is the last namespace segment of an action type, e.g. "Tools.Actions.Copy"
    ' gives "Copy"; the order follows the full namespaces, not the short names.
    Return (From claType In CLArgTypesTypesStaticGet(BinPublic_ClientServer_DP_p)
            Order By claType.Namespace
            Select claType.Namespace.Split("."c).Last).ToList
  End Function

  ''' <summary>
  ''' Subaction List
  ''' </summary>
  Public Shared Function GetSubactions(
    action As String,
    BinPublic_ClientServer_DP_p As String
  ) As List(Of String)
    ' The action is matched by namespace suffix, and the first match in list order wins, so "Copy"
    ' also matches a namespace ending in "FileCopy". First throws when nothing matches. The names
    ' returned are those of the enum taken from the first parameter of SubActionParameterNamesGet.
    Return [Enum].GetNames(
      SubActionEnumTypeGet(
        SubActionParameterNamesGetMethodGet(
          (From claType In CLArgTypesTypesStaticGet(BinPublic_ClientServer_DP_p)
           Where claType.Namespace.EndsWith(action)).First
        )
      )
    ).ToList
  End Function

  Public Shared Function SubActionParametersObjGet(actionName_p As String, subActionName_p As String) As Object
    ' Returns Nothing when the action, its parameter method, the subaction enum member or the
    ' invocation cannot be resolved.
    Dim paramsInfo = SubActionParametersGet(actionName_p, subActionName_p)

    If (paramsInfo Is Nothing) Then Return Nothing

    'create class
    Dim typeSample = (From claType In CLArgTypesTypesStaticGet(SubActionSettings_cls.BinPublic_ClientServer_DP)
                      Where claType.Namespace.EndsWith(actionName_p)).First

    ' Properties missing on the action type are looked up on this global type, which may be
    ' Nothing when the dll file is not found.
    Dim typeGlobal = CLAGlobalTypeStaticGet(SubActionSettings_cls.BinPublic_ClientServer_DP)

    ''create a new AssemblyName
    Dim assName As New Reflection.AssemblyName($"{actionName_p}.{subActionName_p}.Parameters")

    '''Create a new AssemblyBuilder
    Dim tb As Reflection.Emit.TypeBuilder =
      AppDomain.CurrentDomain.DefineDynamicAssembly(
                               assName,
                               Reflection.Emit.AssemblyBuilderAccess.RunAndCollect
      ).DefineDynamicModule(
        "EmitMethods",
        $"{actionName_p}.{subActionName_p}.Parameters.dll"
      ).DefineType($"{subActionName_p}Parameters", Reflection.TypeAttributes.Public)

    For Each param In paramsInfo

      Dim pInfo As Reflection.PropertyInfo = Nothing

      ' The action type's own property takes precedence; the global type is only the fallback.
      pInfo = typeSample.GetProperty(param.ParameterName)
      If (pInfo Is Nothing) Then pInfo = typeGlobal?.GetProperty(param.ParameterName)

      ' Nothing when neither type has the property, in which case the emitted property gets no
      ' attributes.
      Dim attribute1 As VALSALOR.Tools.CLA.Tools.ParamAttribute =
        pInfo?.GetCustomAttribute(GetType(VALSALOR.Tools.CLA.Tools.ParamAttribute))

      'create property
      Dim pBuilder As Reflection.Emit.PropertyBuilder =
          tb.DefineProperty(param.ParameterName,
                            Reflection.PropertyAttributes.None,
                            GetType(String),
                            Nothing)
      ' Every emitted property is String, whatever the type of the library property it mirrors.
      CreatePropertyBase(tb, pBuilder)

      'add attributes
      If (attribute1 IsNot Nothing) Then

        'DisplayName
        If Not String.IsNullOrEmpty(attribute1.DisplayName) Then
          Dim displayNameAttribCtors As Type() = {GetType(String)}
          Dim displayNameAttribCtor As Reflection.ConstructorInfo = GetType(System.ComponentModel.DisplayNameAttribute).GetConstructor(displayNameAttribCtors)
          Dim displayNameAttribBuilder As New Reflection.Emit.CustomAttributeBuilder(displayNameAttribCtor, New Object() {attribute1.DisplayName})
          pBuilder.SetCustomAttribute(displayNameAttribBuilder)
        End If

        'Description
        If Not String.IsNullOrEmpty(attribute1.UsageDescription) Then
          ' The description text is rendered from both the attribute and the source property, not
          ' from UsageDescription alone; that field only decides whether a description is added.
          Dim tmp__descr = VALSALOR.Tools.CLA.Tools.PropertyInfoFormatedStringGet(New VALSALOR.Tools.CLA.Tools.ParamProperty_Info(attribute1, pInfo))
          Dim tmp__descr_displayNameAttribCtors As Type() = {GetType(String)}
          Dim tmp__descr_displayNameAttribCtor = GetType(System.ComponentModel.DescriptionAttribute).GetConstructor(tmp__descr_displayNameAttribCtors)
          Dim tmp__descr_displayNameAttribBuilder As New Reflection.Emit.CustomAttributeBuilder(tmp__descr_displayNameAttribCtor, New Object() {tmp__descr})
          pBuilder.SetCustomAttribute(tmp__descr_displayNameAttribBuilder)
        End If

        'EditorAttribute
        Dim editorAttrib As System.ComponentModel.EditorAttribute =
        pInfo?.GetCustomAttribute(GetType(System.ComponentModel.EditorAttribute))
        If (editorAttrib IsNot Nothing) Then
          Try
            ' Type.GetType needs an assembly-qualified name that can be resolved from here. When
            ' the editor type is not found, the retry uses only the text before the first comma.
            Dim atrBaseType = Type.GetType(editorAttrib.EditorBaseTypeName)
            Dim atrEditorType = Type.GetType(editorAttrib.EditorTypeName)
            If (atrEditorType Is Nothing) Then
              ' A name without a comma makes Substring throw, and the empty Catch then drops the
              ' editor attribute for this property.
              atrEditorType = Type.GetType(editorAttrib.EditorTypeName.Substring(0, editorAttrib.EditorTypeName.IndexOf(",")))
            End If

            Dim editorAttribCtors As Type() = {GetType(Type), GetType(Type)}
            Dim editorAttribCtor = GetType(System.ComponentModel.EditorAttribute).GetConstructor(editorAttribCtors)
            Dim editorAttribBuilder As New Reflection.Emit.CustomAttributeBuilder(editorAttribCtor, New Object() {atrEditorType, atrBaseType})
            pBuilder.SetCustomAttribute(editorAttribBuilder)

          Catch ex As Exception
          End Try

        End If

      End If

    Next

    ' After CreateType no more members can be added. The type gets a default public constructor,
    ' which is what Activator.CreateInstance uses.
    Dim resultType As Type = tb.CreateType
    Dim obj As Object = Activator.CreateInstance(resultType)

    'set default value for Subaction / Enum (Action)
    For Each p As Reflection.PropertyInfo In resultType.GetProperties
      ' Generated properties are matched back to their parameter records by exact, case-sensitive
      ' name.
      Dim paramInfo As ClaParamInfo_cls = (From param In paramsInfo
                                           Where param.ParameterName.Equals(p.Name)).FirstOrDefault

      If (paramInfo IsNot Nothing) Then
        Dim pInfo As Reflection.PropertyInfo = Nothing

        pInfo = typeSample.GetProperty(paramInfo.ParameterName)
        If (pInfo Is Nothing) Then pInfo = typeGlobal?.GetProperty(paramInfo.ParameterName)

        Dim attribute1 As VALSALOR.Tools.CLA.Tools.ParamAttribute =
          pInfo?.GetCustomAttribute(GetType(VALSALOR.Tools.CLA.Tools.ParamAttribute))

        ' Only non-empty defaults are written; properties without one stay Nothing. A non-string
        ' default such as 5 is stored as the text "5".
        If (attribute1 IsNot Nothing) AndAlso (attribute1.DefaultValue IsNot Nothing) AndAlso (Not String.IsNullOrEmpty(CStr(attribute1.DefaultValue))) Then
          Dim defaultValueString As String = attribute1.DefaultValue.ToString
          p.SetValue(
                  obj,
                  defaultValueString
          )
        End If

      End If

    Next

    Return obj

  End Function

  ''' <summary>
  ''' typeBuilder/propertyName
  ''' 
  ''' () As String
  ''' {
  '''   get {
  '''     return this.ActionType_ov_lp;
  '''   }
  ''' }
  ''' 
  ''' set {
  '''   this.ActionType_ov_lp = value;
  ''' }
  ''' 
  ''' </summary>
  Private Shared Sub CreatePropertyBase(
    typeBuilder As System.Reflection.Emit.TypeBuilder,
    propertyBuilder As System.Reflection.Emit.PropertyBuilder
  )

    '''create private field
    '''    private string ActionType_ov_lp;
    Dim fieldPrivate As Reflection.Emit.FieldBuilder =
      typeBuilder.DefineField($"{propertyBuilder.Name}_lp",
                              propertyBuilder.PropertyType,
                              Reflection.FieldAttributes.Private)


    '''create get & set method
    Dim getSetAttr As Reflection.MethodAttributes =
        Reflection.MethodAttributes.FamANDAssem Or
        Reflection.MethodAttributes.Family Or
        Reflection.MethodAttributes.HideBySig Or
        Reflection.MethodAttributes.SpecialName


    ''''''''''''''''''
    ''create get method
    ''''''''''''''''''
    Dim methodPropertyGetter As Reflection.Emit.MethodBuilder =
    typeBuilder.DefineMethod(
      $"{propertyBuilder.Name}_Get",
      getSetAttr,
      propertyBuilder.PropertyType,
      System.Type.EmptyTypes
    )

    '      {
    '        get {
    '          return this.ActionType_ov_lp;
    '        }
    '      }

    '        ldarg.0
    '        ldfld      UNKNOWN ActionType_ov_lp
    '        ret

    Dim methodPropertyGetterIL As System.Reflection.Emit.ILGenerator = methodPropertyGetter.GetILGenerator

    ' The getter takes the instance (argument 0) and returns the backing field defined above.
    methodPropertyGetterIL.Emit(System.Reflection.Emit.OpCodes.Ldarg_0)
    methodPropertyGetterIL.Emit(System.Reflection.Emit.OpCodes.Ldfld, fieldPrivate)
    methodPropertyGetterIL.Emit(System.Reflection.Emit.OpCodes.Ret)


    ''''''''''''''''''
    ''create set method
    ''''''''''''''''''
    Dim methodPropertySetter As Reflection.Emit.MethodBuilder =
      typeBuilder.DefineMethod(
        $"{propertyBuilder.Name}_Set",
        getSetAttr,
        Nothing, 'no return type for a set
        {propertyBuilder.PropertyType}
      )

    '      set {
    '        this.ActionType_ov_lp = value;
    '      }

    '        Ldarg.0
    '        Ldarg.1
    '        Stfld      UNKNOWN ActionType_ov_lp
    '        Ret

    Dim methodPropertySetterIL As System.Reflection.Emit.ILGenerator = methodPropertySetter.GetILGenerator

    ' The setter stores argument 1, the incoming value, into the same backing field.
    methodPropertySetterIL.Emit(System.Reflection.Emit.OpCodes.Ldarg_0)
    methodPropertySetterIL.Emit(System.Reflection.Emit.OpCodes.Ldarg_1)
    methodPropertySetterIL.Emit(System.Reflection.Emit.OpCodes.Stfld, fieldPrivate)
    methodPropertySetterIL.Emit(System.Reflection.Emit.OpCodes.Ret)


    ' The accessors were defined with FamANDAssem Or Family, whose access values 2 and 4 combine
    ' to 6, the Public value. The property is therefore public and is found by the parameterless
    ' GetProperties loop in SubActionParametersObjGet. Without these two bindings the methods
    ' would exist but not act as the property's accessors.
    propertyBuilder.SetGetMethod(methodPropertyGetter)
    propertyBuilder.SetSetMethod(methodPropertySetter)

  End Sub

  Private Shared Function SubActionParametersGet(
  actionName_p As String,
  subActionName_p As String
) As IEnumerable(Of ClaParamInfo_cls)
    ' Unlike GetSubactions, an unknown action yields Nothing here instead of an exception, because
    ' FirstOrDefault is used.
    If (actionName_p Is Nothing) Then Return Nothing

    Dim typeSample = (From claType In CLArgTypesTypesStaticGet(SubActionSettings_cls.BinPublic_ClientServer_DP)
                      Where claType.Namespace.EndsWith(actionName_p)).FirstOrDefault

    If (typeSample Is Nothing) Then Return Nothing

    Dim paramsInfoMethod As Reflection.MethodInfo = SubActionParameterNamesGetMethodGet(typeSample)

    If (paramsInfoMethod Is Nothing) Then Return Nothing

    Return SubActionParameterNamesGetMethodExecute(paramsInfoMethod, subActionName_p)

  End Function

  Private Shared Function SubActionParameterNamesGetMethodExecute(
    methodInfo_obj_p As Reflection.MethodInfo,
    subAction_p As String
  ) As IEnumerable(Of ClaParamInfo_cls)

    ' The subaction enum is the type of the parameter method's first parameter.
    Dim enumType As Type = SubActionEnumTypeGet(methodInfo_obj_p)

    If (enumType Is Nothing) Then
      Return Nothing
    End If

    ' The subaction name must equal an enum member name exactly; otherwise Nothing is returned.
    Dim enumField As Reflection.FieldInfo = enumType.GetField(subAction_p)

    If (enumField Is Nothing) Then
      Return Nothing
    End If

    ' The field is static, so the argument passed to GetValue is ignored. Unboxing to Integer
    ' needs an Integer-based enum, and this cast sits outside the Try.
    Dim enumVal = DirectCast(enumField.GetValue(enumType), Integer)

    Dim resultList As New List(Of ClaParamInfo_cls)

    Try

      ' The method is static, so the target is Nothing. The result is read as a sequence of
      ' objects from the library, not as ClaParamInfo_cls.
      Dim res As IEnumerable(Of Object) = CType(methodInfo_obj_p.Invoke(Nothing, {enumVal}), IEnumerable(Of Object))

      For Each r In res
        Dim info As New ClaParamInfo_cls
        For Each pInfo As Reflection.PropertyInfo In GetType(ClaParamInfo_cls).GetProperties
          ' Each ClaParamInfo_cls property is copied from the property of the same name on the
          ' library object. A missing name gives a null reference, which the Catch turns into a
          ' Nothing result.
          pInfo.SetValue(info, r.GetType.GetProperty(pInfo.Name).GetValue(r))
        Next
        resultList.Add(info)
      Next

      Return resultList

    Catch ex As Exception
      Return Nothing
    End Try

  End Function

  Private Shared Function SubActionParameterNamesGetMethodGet(claType As Type) As Reflection.MethodInfo
    ' Only a static non-public method with this exact name marks a type as an action type.
    Return claType.GetMethod("SubActionParameterNamesGet", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic)
  End Function

  Private Shared Function SubActionEnumTypeGet(subActionParameterNamesGet As Reflection.MethodInfo) As Type
    ' First throws if the method has no parameters.
    Return (From param In subActionParameterNamesGet.GetParameters).First.ParameterType
  End Function

#End Region

#Region "Get CMDToolsLib.ActionSetting.AvailableParameters Types"

  Private Shared Function CLArgTypesTypesStaticGet(
    BinPublic_ClientServer_DP_p As String
  ) As List(Of Type)
    ' The folder is searched only once a non-empty folder is given and no path has been cached
    ' yet.
    If (CMDToolsDll_DPNE Is Nothing And Not String.IsNullOrEmpty(BinPublic_ClientServer_DP_p)) Then
      CMDToolsDll_DPNE = VALSALOR.Tools.JF_ToolsFile.FileFindFirstFileInSubDir(BinPublic_ClientServer_DP_p, "JobManager.CmdToolsLib.dll")
    End If

    ' And binds tighter than Or, so the cached list is returned when the dll exists or an assembly
    ' is already loaded. File.Exists returns False for a Nothing or empty path.
    If ((Not String.IsNullOrEmpty(CMDToolsDll_DPNE)) And IO.File.Exists(CMDToolsDll_DPNE) Or asm IsNot Nothing) Then

      If (actionSettingTypes Is Nothing) Then
        ' The first successful lookup caches the list; later calls return the same instance.
        actionSettingTypes = CLArgTypesGetViaReflection(CMDToolsDll_DPNE)
      End If

      Return actionSettingTypes

    Else
      'return new empty list
      Return New List(Of Type)
    End If

  End Function

  Private Shared Function CLAGlobalTypeStaticGet(
    BinPublic_ClientServer_DP_p As String
  ) As Type
    ' Unlike CLArgTypesTypesStaticGet, this does not check the folder for Nothing or empty before
    ' searching.
    If (CMDToolsDll_DPNE Is Nothing) Then
      CMDToolsDll_DPNE = VALSALOR.Tools.JF_ToolsFile.FileFindFirstFileInSubDir(BinPublic_ClientServer_DP_p, "JobManager.CmdToolsLib.dll")
    End If

    If (IO.File.Exists(CMDToolsDll_DPNE)) Then

      If (actionSettingGlobalType Is Nothing) Then
        actionSettingGlobalType = CLAGlobalTypeGetViaReflection(CMDToolsDll_DPNE)
      End If

      Return actionSettingGlobalType

    Else
      'return nothing
      Return Nothing
    End If

  End Function


  ''' <summary>
  ''' A module can hold multiple classes.
  ''' Parameters to public Get and Set in class property, key = parameter name / value = Attributes
  ''' e.g. CL_Arg_Parser.ClientServer_cls
  ''' e.g. CL_Arg_Parser.JMLib_cls/// </summary>
  Private Shared Function CLArgTypesGetViaReflection(dllFile_DPNE_P As String) As List(Of Type)
    'https://stackoverflow.com/questions/1349484/how-to-load-all-assemblies-in-the-bin-folder-from-a-service
    If (assemblyBytes Is Nothing And Not String.IsNullOrEmpty(dllFile_DPNE_P)) Then
      ' The bytes are read once and kept, so the assembly can be loaded from memory.
      assemblyBytes = IO.File.ReadAllBytes(dllFile_DPNE_P)
    End If

    If (asm Is Nothing And assemblyBytes IsNot Nothing) Then
      asm = AssemblyLoad(assemblyBytes)
    End If

    If (asm Is Nothing) Then
      ' Reached when no bytes could be read, for example when the path is empty.
      Throw New Exception("Cannot get CLArg Types by reflection, no assembly available.")
    Else
      ' A Static local in a Shared method is initialised once for the class, so asm.GetTypes runs
      ' only on the first call. The Where filter is re-run on each ToList.
      Static sequence As IEnumerable(Of Type) = (From t As Type In asm.GetTypes
                         Where TypeInheritsFromCLABase(t) AndAlso
                     SubActionParameterNamesGetMethodGet(t) IsNot Nothing)

      Return sequence.ToList
    End If

  End Function

  Private Shared Function CLAGlobalTypeGetViaReflection(dllFile_DPNE_P As String) As Type
    If (assemblyBytes Is Nothing) Then
      assemblyBytes = IO.File.ReadAllBytes(dllFile_DPNE_P)
    End If

    If (asm Is Nothing) Then
      asm = AssemblyLoad(assemblyBytes)
    End If

    ' The first type named exactly "CLAGlobal", in any namespace, is captured once; if none
    ' exists, Nothing stays cached.
    Static CLAType As Type = (From t As Type In asm.GetTypes
                              Where t.Name.Equals("CLAGlobal")).FirstOrDefault

    Return CLAType
  End Function

  Private Shared Function AssemblyLoad(bytes_p As Byte()) As Reflection.Assembly
    ' Loading from a byte array keeps the dll file itself unlocked on disk.
    Dim assembly As Reflection.Assembly = Reflection.Assembly.Load(assemblyBytes)

    ' When the library embeds the Costura loader, its Attach hook is invoked so that references
    ' embedded in the library can be resolved. Otherwise the assembly is returned as is.
    Dim onAssemblyLoad As Type = assembly.GetType("Costura.AssemblyLoader", False)

    If (onAssemblyLoad Is Nothing) Then
      Return assembly
    End If

    Dim attachMethod = onAssemblyLoad?.GetMethod("Attach", Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static)

    If (attachMethod Is Nothing) Then
      Return assembly
    End If

    attachMethod.Invoke(Nothing, New Object() {})

    Return assembly
  End Function

  Private Shared Function TypeInheritsFromCLABase(t As Type) As Boolean
    Dim baseType As Type = GetType(VALSALOR.Tools.CLA.CLA_Base_cls)

    ' CLAGlobal types and types in the namespace ending "MyNewNamespace_Name_YYYY_MM" are never
    ' treated as action types. The If guards types that have no namespace.
    If (t.Name.StartsWith("CLAGlobal") Or
      If(t.Namespace IsNot Nothing, t.Namespace.EndsWith("MyNewNamespace_Name_YYYY_MM"), False)) Then
      Return False
    End If

    ' Walks the base-type chain up to Object and returns True as soon as CLA_Base_cls appears, so
    ' the base class itself does not count. An Object or interface type ends as False.
    Do Until t Is GetType(Object)
      If (t Is Nothing) Or (t.BaseType Is Nothing) Then Return False
      t = t.BaseType
      If (t Is baseType) Then Return True
    Loop

    Return False

  End Function

#End Region

End Class
End Namespace
