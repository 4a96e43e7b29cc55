' Finds JobManager.CmdToolsLib.dll under a folder and loads it once from bytes. It exposes as
' actions the subclasses of CLA_Base_cls that have a non-public static SubActionParameterNamesGet.
' Actions are named by the last namespace segment, and sub-actions by the members of that method's
' enum parameter. SubActionParametersObjGet emits a runtime type with one string property per
' sub-action parameter, copying display name, description and editor attributes from the action or
' CLAGlobal property, then fills defaults. The DLL path, assembly and type lists are cached in
' shared state after the first successful lookup.
Imports System.IO
Imports System.Reflection
Imports System.Reflection.Emit
Imports VALSALOR.Tools

Namespace SubActions
Public Class SubActionSettingsFactory_cls
    ''' <summary>
    ''' Filled on the first successful lookup and never cleared, so later calls with another folder
    ''' reuse these types.
    ''' </summary>
    Public Shared Property actionSettingTypes As List(Of System.Type) = Nothing
    Public Shared Property actionSettingGlobalType As System.Type = Nothing
    ''' <summary>
    ''' The DLL is loaded from these raw bytes rather than from its path, so the load does not hold
    ''' the file open.
    ''' </summary>
    Public Shared Property assemblyBytes As Byte() = Nothing
    Public Shared Property asm As Assembly = Nothing
    ''' <summary>
    ''' Once non-empty, the folder argument of later lookups is no longer searched.
    ''' </summary>
    Public Shared Property CMDToolsDll_DPNE As String = Nothing


    Public Shared Function GetActions(BinPublic_ClientServer_DP_p As String) As List(Of String)
        ' Sorted by full namespace; for example, a type in namespace "A.B.Export" yields the
        ' action name "Export".
        Return CLArgTypesTypesStaticGet(BinPublic_ClientServer_DP_p).OrderBy(Function(claType) claType.Namespace).Select(Function(claType) claType.Namespace.Split(".").Last).ToList()
    End Function
    Public Shared Function GetSubactions(action As String, BinPublic_ClientServer_DP_p As String) As List(Of String)
        ' First throws when no action namespace ends with the given name.
        Dim claType As System.Type = CLArgTypesTypesStaticGet(BinPublic_ClientServer_DP_p).Where(Function(obj) obj.Namespace.EndsWith(action)).First()
        ' Sub-action names are the member names of the enum that SubActionParameterNamesGet takes
        ' as its first parameter.
        Return [Enum].GetNames(SubActionEnumTypeGet(SubActionParameterNamesGetMethodGet(claType))).ToList()
    End Function
    Public Shared Function SubActionParametersObjGet(actionName_p As String, subActionName_p As String) As Object
        Dim subActionParameters_lp = SubActionParametersGet(actionName_p, subActionName_p)
        ' Nothing covers an unknown action, a missing parameter method, an unknown sub-action or a
        ' failure while reading rows.
        If subActionParameters_lp Is Nothing Then Return Nothing
        ' Unlike GetActions, both lookups here use the shared
        ' SubActionSettings_cls.BinPublic_ClientServer_DP folder rather than an argument.
        Dim claType As System.Type = CLArgTypesTypesStaticGet(SubActionSettings_cls.BinPublic_ClientServer_DP).Where(Function(obj) obj.Namespace.EndsWith(actionName_p)).First()
        Dim GlobalType = CLAGlobalTypeStaticGet(SubActionSettings_cls.BinPublic_ClientServer_DP)


        'The Assembly Name
        Dim assemblyName As AssemblyName = New AssemblyName($"{actionName_p}.{subActionName_p}.Parameters")

        'A dynamic assembly get/build needs an AppDomain
        Dim domainCurrent As AppDomain = AppDomain.CurrentDomain
        ' RunAndCollect lets the emitted assembly be unloaded once unreferenced; every call builds
        ' a new assembly and type.
        Dim assemblyBuilder As AssemblyBuilder = domainCurrent.DefineDynamicAssembly(assemblyName, AssemblyBuilderAccess.RunAndCollect)

        'The TypeBuilder and ModuleBuilder
        '   a TypeBuilder is required to create the properties
        '   the ModuleBuilder is required by the TypeBuilder - so we will create it first

        Dim moduleBuilder As ModuleBuilder = assemblyBuilder.DefineDynamicModule("EmitMethods", $"{actionName_p}.{subActionName_p}.Parameters.dll")

        ' For example, sub-action "Import" gives a type named "ImportParameters".
        Dim objTypeBuilder As TypeBuilder = moduleBuilder.DefineType($"{subActionName_p}Parameters", TypeAttributes.Public)

        For Each claParamInfo In subActionParameters_lp
            Dim propertyInfo As PropertyInfo = Nothing
            ' Global parameters take their metadata from CLAGlobal; if that type is absent, they
            ' fall back to the action type.
            If claParamInfo.IsGlobalParameter And GlobalType IsNot Nothing Then
                propertyInfo = GlobalType.GetProperty(claParamInfo.ParameterName)
            Else
                propertyInfo = claType?.GetProperty(claParamInfo.ParameterName)
            End If

            ' If the source property is missing, paramAttribute stays Nothing and the emitted
            ' property still exists but gets no attributes.
            Dim paramAttribute As CLA.Tools.ParamAttribute = propertyInfo?.GetCustomAttribute(Of CLA.Tools.ParamAttribute)()
            ' Every emitted property is String whatever the source type, so defaults below are
            ' stored as their text.
            Dim myProperty As PropertyBuilder = objTypeBuilder.DefineProperty(claParamInfo.ParameterName, PropertyAttributes.None, GetType(String), Nothing)
            CreatePropertyBase(objTypeBuilder, myProperty)


            If paramAttribute IsNot Nothing Then
                If Not String.IsNullOrEmpty(paramAttribute.DisplayName) Then
                    Dim constructorInfo As ConstructorInfo = GetType(ComponentModel.DisplayNameAttribute).GetConstructor({GetType(String)})
                    Dim attributeBuilder = New CustomAttributeBuilder(constructorInfo, New Object() {(paramAttribute.DisplayName)})
                    myProperty.SetCustomAttribute(attributeBuilder)
                End If

                If Not String.IsNullOrEmpty(paramAttribute.UsageDescription) Then
                    ' The description is built by CLA.Tools from the attribute together with the
                    ' source property.
                    Dim infoTextFormated = CLA.Tools.PropertyInfoFormatedStringGet(New CLA.Tools.ParamProperty_Info(paramAttribute, propertyInfo))
                    Dim constructorInfo As ConstructorInfo = GetType(ComponentModel.DescriptionAttribute).GetConstructor({GetType(String)})
                    Dim attributeBuilder = New CustomAttributeBuilder(constructorInfo, New Object() {(infoTextFormated)})
                    myProperty.SetCustomAttribute(attributeBuilder)
                End If
                Dim editorAttr = propertyInfo?.GetCustomAttribute(Of ComponentModel.EditorAttribute)


                If editorAttr IsNot Nothing Then
                    Try


                        ' EditorAttribute keeps type names as strings; Type.GetType resolves them
                        ' only when their assembly can be found.
                        Dim editorBaseType = Type.GetType(editorAttr.EditorBaseTypeName)

                        Dim editorType = Type.GetType(editorAttr.EditorTypeName)
                        If editorType Is Nothing Then
                            ' Retries with the name cut at the first comma, e.g. "Ns.MyEditor,
                            ' MyAsm" becomes "Ns.MyEditor"; a name without a comma makes Substring
                            ' throw, which the catch below absorbs.
                            editorType = Type.GetType(editorAttr.EditorTypeName.Substring(0, editorAttr.EditorTypeName.IndexOf(",")))
                        End If

                        Dim constructorInfo As ConstructorInfo = GetType(ComponentModel.EditorAttribute).GetConstructor({GetType(Type), GetType(Type)})
                        Dim attributeBuilder = New CustomAttributeBuilder(constructorInfo, New Object() {editorType, editorBaseType})
                        myProperty.SetCustomAttribute(attributeBuilder)
                    Catch ex As Exception
                    End Try
                End If

            End If
        Next
        ' After CreateType the type is sealed, so all properties and attributes must be defined
        ' before this point.
        Dim objType As System.Type = objTypeBuilder.CreateType()
        Dim retval = Activator.CreateInstance(objType)
        Dim objectPropertyInfos = objType.GetProperties()
        For Each objectPropertyInfo In objectPropertyInfos
            ' Emitted properties are matched back to parameters by name; with duplicate names, the
            ' first parameter wins.
            Dim claParamInfo = subActionParameters_lp.FirstOrDefault(Function(param) param.ParameterName.Equals(objectPropertyInfo.Name))
            If claParamInfo IsNot Nothing Then
                Dim propertyInfo As PropertyInfo = Nothing
                If claParamInfo.IsGlobalParameter And GlobalType IsNot Nothing Then
                    propertyInfo = GlobalType.GetProperty(claParamInfo.ParameterName)
                Else
                    propertyInfo = claType?.GetProperty(claParamInfo.ParameterName)
                End If
                Dim paramAttribute As CLA.Tools.ParamAttribute = propertyInfo?.GetCustomAttribute(Of CLA.Tools.ParamAttribute)()
                ' Only non-empty defaults are written; other properties stay Nothing.
                If paramAttribute IsNot Nothing AndAlso paramAttribute.DefaultValue IsNot Nothing AndAlso Not String.IsNullOrEmpty(paramAttribute?.DefaultValue) Then
                    Dim defaultParamValueString As String = paramAttribute.DefaultValue.ToString()
                    objectPropertyInfo.SetValue(retval, defaultParamValueString)
                End If
            End If
        Next
        Return retval
    End Function

    Private Shared Sub CreatePropertyBase(typeBuilder As TypeBuilder, propertyBuilder As PropertyBuilder)
        ' The backing field is the property name plus "_lp". The accessors are named "_Get"/"_Set"
        ' rather than get_/set_, but SetGetMethod and SetSetMethod link them, so reflection still
        ' finds them through the property.
        Dim fieldBuilder As FieldBuilder = typeBuilder.DefineField($"{propertyBuilder.Name}_lp", propertyBuilder.PropertyType, FieldAttributes.Private)
        Dim getSetAttr As MethodAttributes = MethodAttributes.Public Or MethodAttributes.HideBySig Or MethodAttributes.SpecialName

        Dim getMethodBuilder As MethodBuilder = typeBuilder.DefineMethod($"{propertyBuilder.Name}_Get", getSetAttr, propertyBuilder.PropertyType, System.Type.EmptyTypes)
        Dim getIl As ILGenerator = getMethodBuilder.GetILGenerator()
        ' The getter loads this, reads the backing field and returns it.
        getIl.Emit(OpCodes.Ldarg_0)
        getIl.Emit(OpCodes.Ldfld, fieldBuilder)
        getIl.Emit(OpCodes.Ret)

        Dim setMethodBuilder As MethodBuilder = typeBuilder.DefineMethod($"{propertyBuilder.Name}_Set", getSetAttr, Nothing, New System.Type() {propertyBuilder.PropertyType})
        Dim setIl As ILGenerator = setMethodBuilder.GetILGenerator()
        ' The setter stores argument 1, the new value, into this instance's backing field.
        setIl.Emit(OpCodes.Ldarg_0)
        setIl.Emit(OpCodes.Ldarg_1)
        setIl.Emit(OpCodes.Stfld, fieldBuilder)
        setIl.Emit(OpCodes.Ret)

        propertyBuilder.SetGetMethod(getMethodBuilder)
        propertyBuilder.SetSetMethod(setMethodBuilder)
    End Sub


    Public Shared Function SubActionParametersGet(actionName_p As String, subActionName_p As String) As IEnumerable(Of ClaParamInfo_cls)
        ' Each missing piece returns Nothing instead of throwing: a null action, no matching type
        ' or no parameter method.
        If actionName_p Is Nothing Then
            Return Nothing
        End If
        ' FirstOrDefault, so an unknown action gives Nothing here, whereas GetSubactions throws.
        Dim claType As System.Type = CLArgTypesTypesStaticGet(SubActionSettings_cls.BinPublic_ClientServer_DP).Where(Function(obj) obj.Namespace.EndsWith(actionName_p)).FirstOrDefault()
        If claType Is Nothing Then
            Return Nothing
        End If
        Dim parameterNamesGetMethod = SubActionParameterNamesGetMethodGet(claType)
        If parameterNamesGetMethod Is Nothing Then
            Return Nothing
        End If
        Return SubActionParameterNamesGetMethodExecute(parameterNamesGetMethod, subActionName_p)
    End Function

    Public Shared Function SubActionParameterNamesGetMethodExecute(methodInfo_obj_p As MethodInfo, subAction_p As String) As IEnumerable(Of ClaParamInfo_cls)
        Dim enumType = SubActionEnumTypeGet(methodInfo_obj_p)
        If enumType Is Nothing Then Return Nothing
        Dim enumField = enumType?.GetField(subAction_p)
        ' A name that is not an enum member returns Nothing.
        If enumField Is Nothing Then Return Nothing
        ' GetValue on a static enum field returns that member's value, which is passed on as
        ' Integer to the parameter method.
        Dim enumValue As Integer = DirectCast(enumField.GetValue(enumType), Integer)
        Dim retList As New List(Of ClaParamInfo_cls)
        Try
            ' The static method is invoked with the sub-action value. Each returned row is copied
            ' by property name into a new ClaParamInfo_cls, so every row must expose all
            ' ClaParamInfo_cls properties.
            Dim rows = DirectCast(methodInfo_obj_p.Invoke(Nothing, {enumValue}), IEnumerable(Of Object))
            For Each row In rows
                Dim paramInfo = New ClaParamInfo_cls
                Dim claParamInfoProperties = GetType(ClaParamInfo_cls).GetProperties()
                For Each claParamsPI In claParamInfoProperties
                    GetType(ClaParamInfo_cls).GetProperty(claParamsPI.Name).SetValue(paramInfo, row.GetType().GetProperty(claParamsPI.Name).GetValue(row))
                Next
                retList.Add(paramInfo)
            Next

            Return (retList)
        Catch ex As Exception
            ' Any failure while invoking or copying yields Nothing, never a partial list.
            Return Nothing
        End Try


    End Function

    Private Shared Function SubActionParameterNamesGetMethodGet(claType As Type) As MethodInfo
        ' Matches only non-public static methods; a public SubActionParameterNamesGet is not
        ' found.
        Return claType.GetMethod("SubActionParameterNamesGet", BindingFlags.NonPublic Or BindingFlags.Static)
    End Function
    Private Shared Function SubActionEnumTypeGet(subActionParameterNamesGet As MethodInfo) As Type
        ' The first parameter's type is taken as the sub-action enum; First throws if the method
        ' takes no parameters.
        Return subActionParameterNamesGet.GetParameters().First().ParameterType
    End Function


    Private Shared Function CLArgTypesTypesStaticGet(BinPublic_ClientServer_DP_p As String) As List(Of Type)
        ' The search runs only while no path is cached, so an empty result triggers a new search
        ' on the next call.
        If String.IsNullOrEmpty(CMDToolsDll_DPNE) Then
            CMDToolsDll_DPNE = VALSALOR.Tools.JF_ToolsFile.FileFindFirstFileInSubDir(BinPublic_ClientServer_DP_p, $"JobManager.CmdToolsLib.dll")
        End If

        ' When the DLL is not found, an empty list is returned and nothing is cached, so a later
        ' call can still succeed.
        If File.Exists(CMDToolsDll_DPNE) Then
            If actionSettingTypes Is Nothing Then
                actionSettingTypes = CLArgTypesGetViaReflection(CMDToolsDll_DPNE)
            End If
            Return actionSettingTypes
        End If
        Return New List(Of Type)
    End Function

    Private Shared Function CLAGlobalTypeStaticGet(BinPublic_ClientServer_DP_p As String) As Type
        If String.IsNullOrEmpty(CMDToolsDll_DPNE) Then
            CMDToolsDll_DPNE = VALSALOR.Tools.JF_ToolsFile.FileFindFirstFileInSubDir(BinPublic_ClientServer_DP_p, $"JobManager.CmdToolsLib.dll")
        End If
        If File.Exists(CMDToolsDll_DPNE) Then
            If actionSettingGlobalType Is Nothing Then
                actionSettingGlobalType = CLAGlobalTypeGetViaReflection(CMDToolsDll_DPNE)
            End If
            Return actionSettingGlobalType
        End If
        ' Without the DLL there is no global type.
        Return Nothing
    End Function
    Private Shared Function CLArgTypesGetViaReflection(dllFile_DPNE_P As String) As List(Of Type)
        If assemblyBytes Is Nothing Then
            assemblyBytes = System.IO.File.ReadAllBytes(dllFile_DPNE_P)
        End If
        If asm Is Nothing Then
            ' asm is shared by both reflection paths, so the DLL is read and loaded only once.
            asm = System.Reflection.Assembly.Load(assemblyBytes)
        End If

        ' As a Static local, the query is built once from the asm loaded on the first call.
        Static actionSettingBaseTypes As IEnumerable(Of Type) = From t As Type In (asm.GetTypes())
                                                               Where TypeInheritsFromCLABase(t) AndAlso SubActionParameterNamesGetMethodGet(t) IsNot Nothing
        Return actionSettingBaseTypes.ToList()
    End Function

    Private Shared Function CLAGlobalTypeGetViaReflection(dllFile_DPNE_P As String) As Type
        If assemblyBytes Is Nothing Then
            assemblyBytes = System.IO.File.ReadAllBytes(dllFile_DPNE_P)
        End If
        If asm Is Nothing Then
            asm = System.Reflection.Assembly.Load(assemblyBytes)
        End If

        ' Also a Static local, set once to the first type named exactly "CLAGlobal"; if there is
        ' none, that Nothing is kept too.
        Static actionSettingBaseGlobalGet As Type = (From t As Type In (asm.GetTypes())
                                                     Where t.Name.Equals("CLAGlobal")).FirstOrDefault()

        Return actionSettingBaseGlobalGet
    End Function


    Private Shared Function TypeInheritsFromCLABase(t As Type) As Boolean
        Dim CLABaseType = GetType(CLA.CLA_Base_cls)
        ' CLAGlobal* types and types whose namespace ends in MyNewNamespace_Name_YYYY_MM are
        ' excluded, even when they derive from the base.
        If t.Name.StartsWith("CLAGlobal") Or (t.Namespace IsNot Nothing AndAlso t.Namespace.EndsWith("MyNewNamespace_Name_YYYY_MM")) Then
            Return False
        End If

        ' The comparison happens after stepping to the base type, so only strict subclasses match;
        ' CLA_Base_cls itself steps to its base type and returns False.
        While t IsNot GetType(Object)
            If t Is Nothing Or t.BaseType Is Nothing Then Return False
            t = t.BaseType
            If t Is CLABaseType Then Return True
        End While

        Return False
    End Function
End Class
End Namespace
