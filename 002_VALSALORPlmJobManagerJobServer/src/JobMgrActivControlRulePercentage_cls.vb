Imports System.Drawing.Design
Imports System.ComponentModel
Imports VALSALOR.Tools.OrderedPropertyGrid

''' <summary>
''' defines a jobManager activ control rule for percentage error 
''' </summary>
''' <remarks></remarks>
<Serializable(), TypeConverter(GetType(VALSALOR.Tools.OrderedPropertyGrid.PropertySorter))>
Public Class JobMgrActivControlRulePercentage_cls


  ''' <summary>
  ''' defines if the percentage ERR value based JobMgr Activ control rule is active 
  ''' </summary>
  ''' <remarks></remarks>
  <PropertyOrder(110),
DisplayName("1-JobMgr Activ Control Rule Percentage ERR is active"),
  Description("Defines if this Process Monitor rule for percentage error is active or not")>
  Public Property Active As Boolean = False


  ''' <summary>
  ''' defines the percentage value required when calulating the percentage 
  ''' value based ERR value limit for the JobMgr Activ control
  ''' </summary>
  ''' <remarks></remarks>
  <PropertyOrder(120),
DisplayName("2-Percentage ERR threshold in %"),
  Description("Defines the percentage error rate threshold in % when this rule will be triggered")>
  Public Property PercentageERRValue As Integer = 10


  ''' <summary>
  ''' Ids picked through JobMgrActivStatusSelector. The list starts empty, and its Count is what
  ''' ToString reports as selected rules.
  ''' </summary>
  <PropertyOrder(130),
DisplayName("3-JobMgr Activ Control Rules"),
  Description("Defines JobMgr Activ Control Rules for absolute error value"),
   Editor(GetType(JobMgrActivStatusSelector), GetType(UITypeEditor))>
  Public Property JobMgrActivStatusRuleDBTblIds As New List(Of String)

  ''' <summary>
  ''' This is the one-line summary for the collapsed rule. For example, "Active: False //
  ''' Percentage ERR: 10 % // 0 rules selected".
  ''' </summary>
  Public Overrides Function ToString() As String
    Return $"Active: {Active.ToString} // Percentage ERR: {PercentageERRValue.ToString} % // {JobMgrActivStatusRuleDBTblIds.Count} rules selected"
  End Function

End Class
