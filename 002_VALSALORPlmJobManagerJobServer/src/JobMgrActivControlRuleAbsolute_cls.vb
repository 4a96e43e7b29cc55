Imports System.Drawing.Design
Imports System.ComponentModel
Imports VALSALOR.Tools.OrderedPropertyGrid

''' <summary>
''' defines a jobManager activ control rule for absolute error value
''' </summary>
''' <remarks></remarks>
<Serializable()>
Public Class JobMgrActivControlRuleAbsolute_cls


  ''' <summary>
  ''' true defines that this JobMgr Activ Control rule for absolute error value is active 
  ''' </summary>
  ''' <remarks></remarks>
  <PropertyOrder(110),
DisplayName("1-JobMgr Activ Control Rule Absolute ERR is active"),
  Description("Defines if this JobMgr Activ Control rule for absolute error is active or not")>
  Public Property Active As Boolean = False


  ''' <summary>
  ''' defines the absolute error value thresold, which must be reached or exceeded
  ''' when calulating the JobMgr activ control 
  ''' </summary>
  ''' <remarks></remarks>
  <PropertyOrder(120),
DisplayName("2-Absolute ERR threshold N"),
  Description("Defines the absolue error count threshold when this rule will be triggered")>
  Public Property AbsuleERRValue As Integer = 1000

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
  ''' This is the one-line summary a property grid shows for the collapsed rule. For example,
  ''' "Active: True // Absolute ERR count: 1000 // 2 rules selected".
  ''' </summary>
  Public Overrides Function ToString() As String
    Return $"Active: {Active.ToString} // Absolute ERR count: {AbsuleERRValue.ToString} // {JobMgrActivStatusRuleDBTblIds.Count} rules selected"
  End Function


End Class
