Imports System
Imports System.ComponentModel
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Xml.Linq
Imports VALSALOR.Tools.OrderedPropertyGrid

Namespace SubActions

	''' <summary>
	''' Represents a parameter of a SubAction including its value.
	''' </summary>
	Public Class SubActionParameter
		Implements INotifyPropertyChanged

		''' <summary>
		''' Creates a new SubActionParameter.
		''' </summary>
		''' <param name="name">The name of the parameter.</param>
		''' <param name="sortOrder">The sort order of the parameter.</param>
		''' <param name="displayName">The display name of the parameter. If <c>null</c>, the parameter name is used as display name.</param>
		''' <param name="description">The description of the parameter.</param>
		''' <param name="defaultValue">The default value of the parameter.</param>
		Public Sub New(ByVal name As String, ByVal sortOrder As Integer, ByVal displayName As String, ByVal description As String, ByVal defaultValue As String)
			' A blank or whitespace-only name also throws ArgumentNullException. ParseFromXml ends
			' here when the Name attribute is missing.
			If String.IsNullOrWhiteSpace(name) Then Throw New ArgumentNullException(NameOf(name), "Name must not be null or empty.")

			If String.IsNullOrWhiteSpace(displayName) Then
				displayName = name
			End If

			_Name = name
			_SortOrder = sortOrder
			_DisplayName = displayName
			_Description = description
			_DefaultValue = defaultValue

			' Goes through the setter, but no handler can be attached yet, so the events raised
			' here reach no one. A Nothing default leaves Value as Nothing.
			Value = defaultValue
		End Sub

		''' <summary>
		''' Creates a SubActionParameter from a Xml XElement.
		''' </summary>
		''' <param name="parameterElement">The &lt;Parameter&gt; XElement.</param>
		''' <param name="sortOrder">optional Number to define the order of the paramters appear in propertyGrid</param>
		Public Shared Function ParseFromXml(ByVal parameterElement As XElement, Optional ByVal sortOrder As Integer = 0) As SubActionParameter
			' Attributes
			Dim name As String = parameterElement.Attribute("Name")?.Value	 ' Ex: IsBlankSeparatedListAttrValue

			' Member
			Dim displayName As String = parameterElement.Element("DisplayName")?.Value    ' Ex: Is blank separated list attribute value
			Dim description As String = parameterElement.Element("Description")?.Value    ' Ex: Check if an attribute value is a blank separated list.
			' A missing element yields Nothing, while a present but empty element yields an empty
			' string.
			Dim defaultValue As String = parameterElement.Element("DefaultValue")?.Value   ' Ex: =SwaActionPar.IsBlankSeparatedListAttrValue.Value

			' Throws when the Name attribute is missing or blank, so no parameter exists without a
			' name.
			Dim parameter As SubActionParameter = New SubActionParameter(name, sortOrder, displayName, description, defaultValue)

			' create an EditorBase and Editortype in XElement for the Grid
			parameter.EditorBaseTypeXElement = parameterElement.Element("EditorBaseType")
			' Either element may be missing. GetEditorAttribute then returns an EditorAttribute
			' without an editor type.
			parameter.EditorTypeXElement = parameterElement.Element("EditorType")        ' Ex: VALSALOR.DSD.Integ.Framework.PropertyGridExt.UITypeStringToListEditor

			Return parameter
		End Function

		''' <summary>
		''' Gets the name of the parameter.
		''' </summary>
		Public ReadOnly Property Name As String

		''' <summary>
		''' Gets a constant number to order the parametres in propertyGrid 
		''' </summary>
		''' 
		Public ReadOnly Property SortOrder As Integer

		''' <summary>
		''' Gets the display name of the parameter.
		''' </summary>
		Public ReadOnly Property DisplayName As String

		''' <summary>
		''' Gets the description of the parameter.
		''' </summary>
		Public ReadOnly Property Description As String

		''' <summary>
		''' Gets the default value of the parameter.
		''' </summary>
		Public ReadOnly Property DefaultValue As String

		''' <summary>
		''' Gets or sets the actual parameter value.
		''' </summary>
		Public Property Value As String
			Get
				Return _value
			End Get
			Set(ByVal value As String)
				If (value Is Nothing) AndAlso (_value Is Nothing) Then Return
				' Ordinal comparison, so a change in case alone counts as a change. Nothing and an
				' empty string differ, so setting one over the other raises both events.
				If String.Equals(_value, value, StringComparison.Ordinal) Then Return
				_value = value
				OnPropertyChanged(NameOf([Value]))
				' Passes the parameter's Name explicitly instead of the caller name. The
				' PropertyDescriptor is named by that same Name, so collection listeners see the
				' descriptor's name.
				OnPropertyChanged([Name])
			End Set
		End Property
		Private _value As String

		''' <summary> Attribute EditorBaseType XElement of <Parameter>
		''' used in GetEditorAttribute()
		''' </summary>
		Private Property EditorBaseTypeXElement() As XElement = Nothing

		''' <summary> Attribute EditorType XElement of <Parameter>
		''' used in GetEditorAttribute()
		''' </summary>
		Private Property EditorTypeXElement() As XElement = Nothing

		''' <summary>
		''' Gets an editor attribute for the parameter which is required for customized ParamsPanels.
		''' </summary>
		''' <returns>An editor attribute for the parameter which is required for customized ParamsPanels.</returns>
		Public Function GetEditorAttribute() As EditorAttribute
			' The first result is kept for the lifetime of the parameter, including the fallback
			' after a failed lookup.
			If (editorAttributeCache IsNot Nothing) Then Return editorAttributeCache
			' An editor is created only when both elements are present.
			If (EditorBaseTypeXElement Is Nothing) OrElse (EditorTypeXElement Is Nothing) Then
				editorAttributeCache = New EditorAttribute()
				Return editorAttributeCache
			End If

			' A missing Namespace, Name or AssemblyName child, or an invalid assembly name,
			' throws. Type.GetType returns Nothing for an unknown type, and the EditorAttribute
			' constructor then fails. All of these cases end in the fallback.
			Try
				' create a type from xml defined basetype of the editor to the BaseType which derives from UITypeEditor.
				Dim editorBaseType As Type = GetTypeFromXElement(EditorBaseTypeXElement)

				' create a type from xml defined Editortype of the editor which derives from baseType UITypeEditor or derived from.
				Dim editorType As Type = GetTypeFromXElement(EditorTypeXElement)

				editorAttributeCache = New EditorAttribute(editorType, editorBaseType)
			Catch ex As Exception
				' Do not fail if the editor is not configured properly.
				editorAttributeCache = New EditorAttribute()
			End Try

			Return editorAttributeCache

		End Function
		Private editorAttributeCache As EditorAttribute = Nothing

		Private Function GetTypeFromXElement(ByVal typeElement As XElement) As Type
			Dim ns As String = typeElement.Element("Namespace").Value
			Dim name As String = typeElement.Element("Name").Value
			Dim asmName = New AssemblyName(typeElement.Element("AssemblyName").Value)
			' Only the simple assembly name is used, so version, culture and public key token from
			' the XML are dropped. Example: Namespace "A.B", Name "Ed" and AssemblyName "Lib" give
			' "A.B.Ed, Lib".
			Return Type.GetType($"{ns}.{name}, {asmName.Name}")
		End Function

		''' <summary>
		''' Returns a string representation of the parameter.
		''' </summary>
		Public Overrides Function ToString() As String
			' A Nothing value shows as empty quotes.
			Return $"{Name}: ""{Value}"""
		End Function

		Public Event PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

		Private Sub OnPropertyChanged(<CallerMemberName> Optional ByVal propertyName As String = Nothing)
			RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
		End Sub

		''' <summary>
		''' PropertyDescriptor for SubAction
		''' Returns infos for running with PropertyGrids 
		''' </summary>
		Friend Class PropertyDescriptor
			Inherits System.ComponentModel.PropertyDescriptor

			''' <summary>
			''' Creates a new PropertyDescriptor.
			''' </summary>
			''' <param name="parameter">The SubActionParameter associated with this PropertyDescriptor.</param>
			Public Sub New(ByVal parameter As SubActionParameter)
				' The descriptor's name is the parameter name. The attributes are supplied by
				' CreateAttributeCollection instead of this constructor.
				MyBase.New(parameter.Name, Nothing)
				_parameter = parameter
			End Sub
			''' <summary>
			''' Every member reads and writes this parameter and ignores the component argument.
			''' </summary>
			Private ReadOnly _parameter As SubActionParameter

			''' <summary>When overridden in a derived class, gets the type of the component this property is bound to.</summary>
			Public Overrides ReadOnly Property ComponentType() As Type
				Get
					Return GetType(SubActionParameter)
				End Get
			End Property

			''' <summary>When overridden in a derived class, gets a value indicating whether this property is read-only.</summary>
			Public Overrides ReadOnly Property IsReadOnly() As Boolean
				Get
					Return False
				End Get
			End Property

			''' <summary>When overridden in a derived class, gets the type of the property.</summary>
			Public Overrides ReadOnly Property PropertyType() As Type
				Get
					' The grid always edits a string. SetValue converts whatever it receives.
					Return GetType(String)
				End Get
			End Property

			''' <summary>Returns whether resetting an object changes its value.</summary>
			''' <returns>true if resetting the component changes its value; otherwise, false.</returns>
			Public Overrides Function CanResetValue(component As Object) As Boolean
				Return True
			End Function

			''' <summary>Resets the value for this property of the component.</summary>
			Public Overrides Sub ResetValue(component As Object)
				' DefaultValue may be Nothing, so a reset can leave Value as Nothing.
				_parameter.Value = _parameter.DefaultValue
			End Sub

			''' <summary>When overridden in a derived class, gets the property value applied to the specified component.</summary>
			''' <returns>The value of a property for a given component.</returns>
			Public Overrides Function GetValue(component As Object) As Object
				Return _parameter.Value
			End Function

			''' <summary>When overridden in a derived class, sets the property value applied to the specified component.</summary>
			Public Overrides Sub SetValue(component As Object, value As Object)
				' Convert.ToString turns Nothing into an empty string. That value differs from a
				' Nothing default and marks the property as changed.
				_parameter.Value = Convert.ToString(value)
			End Sub

			''' <summary>Determines a value indicating whether the value should be persisted.</summary>
			''' <returns>true if the property should be persisted; otherwise, false.</returns>
			Public Overrides Function ShouldSerializeValue(component As Object) As Boolean
				' The PropertyGrid shows the value in bold when this returns true. Because the
				' comparison is ordinal, Nothing and an empty string count as different.
				Return Not String.Equals(_parameter.Value, _parameter.DefaultValue, StringComparison.Ordinal)
			End Function

			''' <summary>Gets the name that can be displayed in a window like a Properties window.</summary>
			''' <returns>A name that can be displayed in a window like a Properties window.</returns>
			Public Overrides ReadOnly Property DisplayName() As String
				Get
					Return _parameter.DisplayName
				End Get
			End Property

			''' <summary>Gets the description of the member, as specified in the <see cref="T:System.ComponentModel.DescriptionAttribute" />.</summary>
			''' <returns>The description of the member, as specified in the <see cref="T:System.ComponentModel.DescriptionAttribute" />.</returns>
			Public Overrides ReadOnly Property Description() As String
				Get
					' A Nothing description gives an empty builder. Example: description "Check x"
					' with default "a" gives "Check x", a line break, then "Default: a". With an
					' empty description it gives only "Default: a".
					Dim strBuilder = New StringBuilder(_parameter.Description)

					If Not String.IsNullOrEmpty(_parameter.DefaultValue) Then
						If strBuilder.Length > 0 Then
							strBuilder.AppendLine()
						End If

						strBuilder.Append("Default: ").Append(_parameter.DefaultValue)
					End If

					Return strBuilder.ToString()
				End Get
			End Property

			''' <summary>Creates an attribute collection containing the custom attributes for this member.</summary>
			''' <returns>An attribute collection containing the custom attributes for this property.</returns>
			Protected Overrides Function CreateAttributeCollection() As AttributeCollection
				' DisplayName and Description here are the overridden properties above, so the
				' description attribute includes the default value line.
				Dim displayNameAttr = New DisplayNameAttribute(DisplayName)
				Dim descriptionAttr = New DescriptionAttribute([Description])
				Dim defaultValueAttr = New DefaultValueAttribute(_parameter.DefaultValue)

				' get an Editor which affects the control in the Grid by setting the "_parameter.Value"
				Dim editorAttr = _parameter.GetEditorAttribute()

				' With SubActionParameters.ParseFromXml, the sort order is the element's position
				' in the XML, starting at 0.
				Dim propertyOrderAttr = New PropertyOrderAttribute(_parameter.SortOrder)

				Return New AttributeCollection(displayNameAttr, descriptionAttr, defaultValueAttr, editorAttr, propertyOrderAttr)
			End Function
		End Class
	End Class
	''' <summary>
	''' Collection of SubActionParameters used for ParamsPanels if the SubAction is running from the JobControl feature:
	''' PropertyGrid gets a Collection of parameter, thus all parameters can changed in the PropertyGrid
	''' </summary>
	Public Class SubActionParameters
		Implements ICustomTypeDescriptor
		Implements INotifyPropertyChanged

		''' <summary />
		Public Sub New()
			' Insertion order decides the order of descriptors and of serialized lines.
			_parameterList = New List(Of SubActionParameter)()
		End Sub
		Private ReadOnly _parameterList As List(Of SubActionParameter)

		''' <summary>
		''' Returns an empty SubActionParameters collection.
		''' </summary>
		Public Shared ReadOnly Property Empty As SubActionParameters
			Get
				' Returns a new instance on each call, so adding to it never affects another
				' caller.
				Return New SubActionParameters()
			End Get
		End Property

		''' <summary>
		''' Returns parameter count.
		''' </summary>
		Public ReadOnly Property Count As Integer
			Get
				Return _parameterList.Count
			End Get
		End Property

		''' <summary>
		''' Adds a parameter to the collection.
		''' </summary>
		''' <param name="parameter">The parameter to be added.</param>
		Public Sub AddParameter(ByVal parameter As SubActionParameter)

			' The name check is ordinal and case-sensitive, so "Mode" and "mode" can both be
			' added. Deserialization matches names case-insensitively and gives both the same
			' value.
			If _parameterList.Any(Function(x) x.Name.Equals(parameter.Name)) Then
				Throw New InvalidOperationException($"Parameter with name {parameter.Name} was added before.")
			End If

			_parameterList.Add(parameter)
			' Each parameter's change events are raised again as this collection's
			' PropertyChanged.
			AddHandler parameter.PropertyChanged, AddressOf OnParameterValueChanged
		End Sub


		''' <summary>
		''' Parses SubActionParameters from a &lt;Parameters&gt; XElement.
		''' </summary>
		Public Shared Function ParseFromXml(ByVal parametersElement As XElement) As SubActionParameters
			Dim collection As SubActionParameters = New SubActionParameters()

			' Only direct children named Parameter are read. With none, the result is an empty
			' collection.
			Dim parameterElements = parametersElement.Elements("Parameter")

			Dim sortOrder As Integer = 0

			For Each parameterElement In parameterElements
				Dim parameter = SubActionParameter.ParseFromXml(parameterElement, sortOrder)
				' The sort order counts 0, 1, 2 and so on in document order. A Parameter without a
				' name, or with a duplicate name, throws, and no collection is returned.
				sortOrder += 1
				collection.AddParameter(parameter)
			Next

			Return collection
		End Function

		''' <summary>
		''' Serializes all parameter values into a string like:
		''' "StringAttrValue:old value
		'''	IsBlankSeparatedListAttrValue:first second
		'''	func="SetStringAttrValue" if="Contains(IsBlankSeparatedListAttrValue, 'first')""
		''' </summary>
		Public Function SerializeParameterValuesToString() As String
			Dim serializedValues As StringBuilder = New StringBuilder()

			For Each parameter As SubActionParameter In _parameterList
				' value can be a empty string
				serializedValues.AppendLine($"{parameter.Name}:{parameter.Value}")
			Next

			Return serializedValues.ToString()
		End Function

		''' <summary>
		''' Deserializes all parameter values from a string for this style (line by line parametervalue):
		''' "StringAttrValue:old value
		'''	IsBlankSeparatedListAttrValue:first second
		'''	func="SetStringAttrValue" if="Contains(IsBlankSeparatedListAttrValue, 'first')""
		''' </summary>
		Public Sub DeserializeParameterValuesFromString(ByVal serializedParameterValues As String)
			' Nothing or empty input leaves all values unchanged.
			If String.IsNullOrEmpty(serializedParameterValues) Then Return

			' Regex for parameter value
			Const pattern As String = "^(?<ParamName>.+?):(?<Value>.*?)\r?$"

			' Returns collection of 2, first Value is key, second value (also Regex.Match) is  the value   
			Dim parameterValues = Regex.Matches(serializedParameterValues, pattern, RegexOptions.Multiline)

			' The lazy name group stops at the first colon, so "Path:C:\x" gives name "Path" and
			' value "C:\x". Lines without a colon, or starting with one, are ignored. Names that
			' repeat, compared case-insensitively, make ToDictionary throw before any value is
			' assigned.
			Dim dictionary = parameterValues.OfType(Of Match).
				      ToDictionary(Function(m) m.Groups("ParamName").Value, Function(m) m.Groups("Value").Value, StringComparer.InvariantCultureIgnoreCase)

			Dim value As String = Nothing

			' Now assign the valueas from string which was read from database to the SubAction parameter list ( member first)

			For Each parameter As SubActionParameter In _parameterList
				' Names in the text without a matching parameter are ignored. Parameters missing
				' from the text keep their current value.
				If dictionary.TryGetValue(parameter.Name, value) Then
					' Value cannot be null, may be String.Empty instead.
					parameter.Value = value
				End If
			Next
		End Sub

		''' <summary>
		''' Returns a string representation of the SubActionParameters.
		''' </summary>
		Public Overrides Function ToString() As String
			' Shown as the collapsed text in the grid, for example "3 Parameters".
			Return $"{_parameterList.Count} Parameters"
		End Function

		Private Sub OnParameterValueChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
			' The original arguments are forwarded, so the property name stays "Value" or the
			' parameter's Name, while the sender becomes the collection.
			RaiseEvent PropertyChanged(Me, e)
		End Sub

#Region "ICustomTypeDescriptor Members"


		''' <summary>Returns a collection of custom attributes for this instance of a component.</summary>
		''' <returns>An attribute collection containing the attributes for this object.</returns>
		Public Function GetAttributes() As AttributeCollection Implements ICustomTypeDescriptor.GetAttributes
			' Passing True skips this ICustomTypeDescriptor implementation. Without it, these
			' calls would lead back into this same method.
			Return TypeDescriptor.GetAttributes(Me, True)
		End Function

		''' <summary>When overridden in a derived class, returns the class name of this instance of a component.</summary>
		''' <returns>The class name of the object, or null if the class does not have a name.</returns>
		Public Function GetClassName() As String Implements ICustomTypeDescriptor.GetClassName
			Return TypeDescriptor.GetClassName(Me, True)
		End Function

		''' <summary>When overridden in a derived class, returns the name of this instance of a component.</summary>
		''' <returns>The name of the object, or null if the object does not have a name.</returns>
		Public Function GetComponentName() As String Implements ICustomTypeDescriptor.GetComponentName
			Return TypeDescriptor.GetComponentName(Me, True)
		End Function

		''' <summary>When overridden in a derived class, returns a type converter for this instance of a component.</summary>
		''' <returns>A <see cref="T:System.ComponentModel.TypeConverter" /> that is the converter for this object, or null if there is no <see cref="T:System.ComponentModel.TypeConverter" /> for this object.</returns>
		Public Function GetConverter() As TypeConverter Implements ICustomTypeDescriptor.GetConverter
			Return TypeDescriptor.GetConverter(Me, True)
		End Function

		''' <summary>When overridden in a derived class, returns the default event for this instance of a component.</summary>
		''' <returns>An <see cref="T:System.ComponentModel.EventDescriptor" /> that represents the default event for this object, or null if the object does not have events.</returns>
		Public Function GetDefaultEvent() As EventDescriptor Implements ICustomTypeDescriptor.GetDefaultEvent
			Return TypeDescriptor.GetDefaultEvent(Me, True)
		End Function

		''' <summary>Returns the default property for this instance of a component.</summary>
		''' <returns>A <see cref="T:System.ComponentModel.PropertyDescriptor" /> that represents the default property for this object, or null if the object does not have properties.</returns>
		Public Function GetDefaultProperty() As PropertyDescriptor Implements ICustomTypeDescriptor.GetDefaultProperty
			Return Nothing
		End Function

		''' <summary>When overridden in a derived class, returns an editor of the specified type for this instance of a component.</summary>
		''' <returns>An instance of the editor that can be used to edit this object, or null if the editor cannot be found.</returns>
		Public Function GetEditor(editorBaseType As Type) As Object Implements ICustomTypeDescriptor.GetEditor
			Return TypeDescriptor.GetEditor(Me, editorBaseType, True)
		End Function

		''' <summary>Returns the events for this instance of a component.</summary>
		''' <returns>An <see cref="T:System.ComponentModel.EventDescriptorCollection" /> that represents the events for this object.</returns>
		Public Overloads Function GetEvents() As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
			Return TypeDescriptor.GetEvents(Me, True)
		End Function

		''' <summary>Returns the events for this instance of a component by using the specified attribute array as a filter.</summary>
		''' <param name="attributes">An array of type <see cref="T:System.Attribute" /> that is used as a filter.</param>
		''' <returns>An <see cref="T:System.ComponentModel.EventDescriptorCollection" /> that represents the events for this component instance that match the given set of attributes.</returns>
		Public Overloads Function GetEvents(attributes As Attribute()) As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
			Return TypeDescriptor.GetEvents(Me, attributes, True)
		End Function


		''' <summary>
		''' The attribute filter is ignored, so every parameter is returned either way.
		''' </summary>
		Public Overloads Function GetProperties() As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
			Return GetProperties(Nothing)
		End Function

		''' <summary>
		''' Returns the properties for this instance of a component by using the attribute array as a filter.
		''' </summary>
		''' <param name="attributes">An array of type <see cref="Attribute"/> that is used as a filter.</param>
		''' <returns>A <see cref="PropertyDescriptorCollection"/> that represents the properties for this component instance that match the given set of attributes.</returns>
		Public Overloads Function GetProperties(attributes As Attribute()) As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties

			' New descriptors are built on every call, one per parameter, in list order.
			Dim descriptorList As List(Of PropertyDescriptor) = New List(Of PropertyDescriptor)()

			For Each parameter As SubActionParameter In _parameterList
				Dim descriptor = New SubActionParameter.PropertyDescriptor(parameter)
				descriptorList.Add(descriptor)
			Next

			Return New PropertyDescriptorCollection(descriptorList.ToArray())
		End Function

		''' <summary>When overridden in a derived class, returns an object that contains the property described by the specified property descriptor.</summary>
		''' <returns>An <see cref="T:System.Object" /> that represents the owner of the specified property.</returns>
		Public Function GetPropertyOwner(pd As PropertyDescriptor) As Object Implements ICustomTypeDescriptor.GetPropertyOwner
			' The collection owns every parameter property. The descriptors ignore the component
			' anyway.
			Return Me
		End Function

#End Region

#Region "INotifyPropertyChanged Members"

		Public Event PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

#End Region

	End Class

End Namespace
