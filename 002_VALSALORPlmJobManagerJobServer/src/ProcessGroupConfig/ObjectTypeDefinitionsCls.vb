Imports System.ComponentModel
Imports JFCollectionEditor

Namespace ProcessGroupConfig
''' <summary>
''' Modal property-grid editor for the planner object types. The user edits the full TC_Objecttypes
''' list, and only the active entries are copied into Items.
''' </summary>
Public Class ObjectTypeDefinitions_Editor_cls
    Inherits System.Drawing.Design.UITypeEditor

    Public Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal value As Object) As Object

        '--- Save actual collection into List<Type>, Type is the editable value of the PropertyGrid Class ---
        Dim ResultCollection As New DatsetObjectTypesList_cls

        ' value must be a DatsetObjectTypesList_cls that is not Nothing; Nothing fails when
        ' TC_Objecttypes is read.
        Dim DatsetObjectTypesListO As DatsetObjectTypesList_cls = VALSALOR.Tools.JF_Tools.CloneObject(value) 'Springt noch ein mal raus und setzt value
        Dim ActualCollectionValue As List(Of TCDatsetObjectTyp) = DatsetObjectTypesListO.TC_Objecttypes

        '--- Link CollektionEditorForm with the list of values ---
        Dim TypeEditor As New JFCollectionEditorForm
        TypeEditor.JFCollectionEditorInitialize(ActualCollectionValue, ".jsObjectTypeDef", CollectionEditorDefaultSettingsDir_DP, "", False, False, False)

        '--- Open CollectionEditorForms, Wait for changes ---
        If TypeEditor.ShowDialog() = DialogResult.OK Then

            '-- Save new settings back into corect format ---
            ActualCollectionValue = CType(TypeEditor.ValueGet(), List(Of TCDatsetObjectTyp))

            'Copy all Teamcenter Types to Mehat Type IF Active
            For Each TCObjectTyp In ActualCollectionValue
                If TCObjectTyp.isActive = True Then
                    Dim MehatType = New DatsetObjectTyp(TCObjectTyp.Name, TCObjectTyp.NameForSelectInGui, TCObjectTyp.ObjectTypeNameForSQLSelect, TCObjectTyp.NamePrint)

                    ' Contains keeps Items free of entries equal to one already added. A freshly
                    ' built DatsetObjectTyp only matches if that type compares by value.
                    If Not ResultCollection.Items.Contains(MehatType) Then
                        ResultCollection.Items.Add(MehatType)
                    End If
                End If
                'And save every collectionvalue to the resultcollection
                ResultCollection.TC_Objecttypes.Add(TCObjectTyp)
            Next
        Else
            'Return the unchanged original value
            ResultCollection = CType(value, DatsetObjectTypesList_cls)
        End If

        ' ValueGet is read before this, because the edited list comes from the form.
        TypeEditor.Dispose()

        ' The base EditValue hands the value back unchanged. On OK that is a new instance, so the
        ' grid sees a changed reference; on Cancel it is the original.
        Return MyBase.EditValue(context, provider, ResultCollection)

    End Function

    Public Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
        Return System.Drawing.Design.UITypeEditorEditStyle.Modal
    End Function
End Class

''' <summary>
''' SAP variant edits Items directly with no active filter. TC_Objecttypes is not copied into the
''' result.
''' </summary>
Public Class SAPObjectTypeDefinitions_Editor_cls
    Inherits System.Drawing.Design.UITypeEditor

    Public Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal value As Object) As Object

        '--- Save actual collection into List<Type>, Type is the editable value of the PropertyGrid Class ---
        Dim ResultCollection As New DatsetObjectTypesList_cls

        Dim DatsetObjectTypesListO As DatsetObjectTypesList_cls = VALSALOR.Tools.JF_Tools.CloneObject(value) 'Springt noch ein mal raus und setzt value
        Dim ActualCollectionValue As List(Of DatsetObjectTyp) = DatsetObjectTypesListO.Items

        '--- Link CollektionEditorForm with the list of values ---
        Dim TypeEditor As New JFCollectionEditorForm
        TypeEditor.JFCollectionEditorInitialize(ActualCollectionValue, ".jsObjectTypeDef", CollectionEditorDefaultSettingsDir_DP, "", False, False, False)

        '--- Open CollectionEditorForms, Wait for changes ---
        If TypeEditor.ShowDialog() = DialogResult.OK Then

            '-- Save new settings back into corect format ---
            ActualCollectionValue = CType(TypeEditor.ValueGet(), List(Of DatsetObjectTyp))

            For Each ObjectTyp In ActualCollectionValue
                ResultCollection.Items.Add(ObjectTyp)

            Next
        Else
            'Return the unchanged original value
            ResultCollection = CType(value, DatsetObjectTypesList_cls)
        End If

        TypeEditor.Dispose()

        Return MyBase.EditValue(context, provider, ResultCollection)

    End Function

    Public Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
        Return System.Drawing.Design.UITypeEditorEditStyle.Modal
    End Function
End Class
End Namespace
