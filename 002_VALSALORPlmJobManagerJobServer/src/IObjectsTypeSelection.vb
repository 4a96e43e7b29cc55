''' <summary>
''' Contract for a component that loads object types for a site, given directly or through a site-ID
''' callback, and exposes the selected types, their SQL names and its display text.
''' </summary>
Public Interface IObjectsTypeSelection

  Sub SiteIdGetter_Set(siteIdGetter As Func(Of String))
  Function ComponentModelComponent_Get() As System.ComponentModel.Component

  Sub LoadOrUpdateObjectTypesForCurrentSite()
  Sub LoadOrUpdateObjectTypesForSite(site As SiteDef_cls)

  Function SelectedObjectTypes_Get() As IEnumerable(Of IDatsetObjectTyp)

  Function SelectedObjectTypeNamesForSQLSelect_Get() As IEnumerable(Of String)

  Function GridDisplayComponent_Get(currentText_p As String) As System.ComponentModel.Component

  Function ComponentText_Get() As String
  Sub ComponentText_Set(Text_p As String)

End Interface
