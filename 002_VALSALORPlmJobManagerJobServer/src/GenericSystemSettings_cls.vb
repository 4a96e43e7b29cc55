' Holds five script definitions that a property grid shows under one category, each edited through
' GenericScriptEditor and placed by PropertyOrderAttribute. The settings move to and from XML text
' through the JF_Tools helpers. GetFromXmlData is the load path and always returns an instance: on
' empty input, on a Nothing result or on any exception it falls back to a new object with every
' script left at Nothing. GetAsXml is the save path, so a saved string fed back to GetFromXmlData
' restores the same object.
Imports System.ComponentModel
Imports VALSALOR.Tools
Imports VALSALOR.Tools.OrderedPropertyGrid
Imports VALSALOR.PlmJobManager.JobServer.ProcessGroupConfig

<Serializable()>
Public Class GenericSystemSettings_cls

#Region "Categories"

  ''' <summary>
  ''' All five script properties share this category, and the "1 - " prefix keeps its place when the
  ''' grid sorts categories by name.
  ''' </summary>
  Const Category01 As String = "1 - Script Settings"

#End Region

#Region "Members - Private"

#End Region

#Region "Members - Properties"

  ''' <summary>
  ''' Description fills the grid's help pane, DisplayName replaces the property name, and the Editor
  ''' attribute opens GenericScriptEditor instead of a plain text box.
  ''' </summary>
  <Description("Please define a custom Script using to check the DataSource" & vbNewLine &
               "#Example: ")>
  <DisplayName("01-Generic Data-Soruce Check")>
  <Category(Category01)>
  <PropertyOrderAttribute(1)>
  <Editor(GetType(GenericScriptEditor), GetType(System.Drawing.Design.UITypeEditor))>
  Public Property Script_GenericDataSourceCheck As GenericScript_Def
  <Description("Please define a custom Script for the MetaDataImport" & vbNewLine &
               "#Example: ")>
  <DisplayName("02-Import MetaData")>
  <Category(Category01)>
  <PropertyOrderAttribute(2)>
  <Editor(GetType(GenericScriptEditor), GetType(System.Drawing.Design.UITypeEditor))>
  Public Property Script_ImportUpdateMetaDataScript As GenericScript_Def

  <Description("Please define a custom Script for viewing all components of an assembly" & vbNewLine &
               "#Example: ")>
  <DisplayName("03-View all Components of Assembly")>
  <Category(Category01)>
  <PropertyOrderAttribute(3)>
  <Editor(GetType(GenericScriptEditor), GetType(System.Drawing.Design.UITypeEditor))>
  Public Property Script_ViewingAllComponents As GenericScript_Def
  <Description("Please define a custom Script for Import/Update defined/selected Objects" & vbNewLine &
                "#Example: ")>
  <DisplayName("04-Import/Update Data of Object")>
  <Category(Category01)>
  <PropertyOrderAttribute(4)>
  <Editor(GetType(GenericScriptEditor), GetType(System.Drawing.Design.UITypeEditor))>
  Public Property Script_ImportUpdateSelectedObject As GenericScript_Def
  <Description("Please define a custom Script for viewing and importing/updating all components of an assembly" & vbNewLine &
                "#Example: ")>
  <DisplayName("05-View and Import/Update all Components of Assembly")>
  <Category(Category01)>
  <PropertyOrderAttribute(5)>
  <Editor(GetType(GenericScriptEditor), GetType(System.Drawing.Design.UITypeEditor))>
  Public Property Script_ViewAndImportAllComponents As GenericScript_Def


#End Region

#Region "Methods - Shared Functions"

  ''' <summary>
  ''' Never returns Nothing, so callers can read properties without a null check even when the
  ''' stored text is missing or broken.
  ''' </summary>
  Public Shared Function GetFromXmlData(ByVal xmlData_p As String) As GenericSystemSettings_cls
    Dim Result As GenericSystemSettings_cls = Nothing
    ' Nothing and "" both skip parsing and go straight to the default instance below.
    If Not String.IsNullOrEmpty(xmlData_p) Then
      ' Any parse exception is swallowed, so malformed XML quietly yields default settings rather
      ' than an error.
      Try
        Result = JF_Tools.ObjectFromXml(Of GenericSystemSettings_cls)(xmlData_p)
      Catch ex As Exception

      End Try
    End If
    ' Covers three cases: empty input, a thrown exception, and a helper that returned Nothing.
    If Result Is Nothing Then
      Result = New GenericSystemSettings_cls
    End If
    Return Result
  End Function

#End Region

#Region "Methods - Functions"

  ''' <summary>
  ''' Produces the text that GetFromXmlData reads back.
  ''' </summary>
  Public Function GetAsXml() As String
    Return JF_Tools.ObjectToXml(Of GenericSystemSettings_cls)(Me)
  End Function

#End Region



End Class
