' Models a user-defined variable: a #-wrapped name, an input template and replacing rules, all
' editable in a property grid through the attributes. CustomVarReplace finds the name in a text
' and swaps it for the input. Before the swap, the input's gitter variables are resolved against
' the given object and the replacing rules are applied.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports VALSALOR.Tools.OrderedPropertyGrid

<Serializable()>
Public Class CustomVariable_cls

#Region "Constructors"

    Public Sub New()
        Name_lp = ""
        Input = ""
        ReplacingRules = New ReplacingRules_cls
    End Sub

#End Region

#Region "Properties"

    Private Const Cat01 As String = "Custom Variable"

    <CategoryAttribute(Cat01)>
    <DisplayNameAttribute("01 - Custom Var Name")>
    <PropertyOrderAttribute(10)>
    <DescriptionAttribute("defines the name of the custom variable")>
    Public Property Name() As String
        Get
            Return Name_lp
        End Get
        Set(ByVal value As String)
            ' Wrapping makes the token form consistent, so "Part" and "#Part" both become
            ' "#Part#". Setting an empty string yields "#", because after the first step the value
            ' already ends with "#".
            If Not value.StartsWith("#") Then value = String.Format("#{0}", value)
            If Not value.EndsWith("#") Then value = String.Format("{0}#", value)
            Name_lp = value
        End Set
    End Property

    ''' <summary>
    ''' The constructor writes this backing value directly, bypassing the wrapping. A fresh instance
    ''' therefore has an empty name, which CustomVarReplace treats as no variable.
    ''' </summary>
    Private Property Name_lp As Object

    <CategoryAttribute(Cat01)>
    <DisplayNameAttribute("02 - Input String")>
    <PropertyOrderAttribute(20)>
    <DescriptionAttribute("defines the input string for the custom variable" & vbCrLf &
                          "you can also define gitter variables of the current object" & vbCrLf &
                          "Example: #ObjectClass#" & vbCrLf &
                          "Hint: all properties of class Datasets_and_Irs_cls are allowed, check list box for all available gitter variables")>
    <EditorAttribute(GetType(PropertyGitterVar_Selector_cls), GetType(UITypeEditor))>
    Public Property Input As String

    <CategoryAttribute(Cat01)>
    <DisplayNameAttribute("03 - Replacing Rules")>
    <PropertyOrderAttribute(30)>
    <DescriptionAttribute("defines the replacing rules to edit this custom variable")>
    <EditorAttribute(GetType(ReplacingRulesEditor), GetType(UITypeEditor))>
    Public Property ReplacingRules As ReplacingRules_cls

#End Region


    ''' <summary>
    ''' The instance is shown by its wrapped name wherever ToString is used.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Name
    End Function

    ''' <summary>
    ''' Returns Input_p unchanged unless the variable has a name and Input_p contains it; otherwise
    ''' every occurrence of it is replaced. Gitter variables are resolved before the replacing
    ''' rules run, so the rules work on the filled-in object values.
    ''' </summary>
    Public Function CustomVarReplace(Input_p As String, Object_p As Object) As Object
        Dim Result As String = Input_p
        ' String.Contains and String.Replace compare ordinally, so "#part#" in the text does not
        ' match a name of "#Part#".
        If Name <> "" AndAlso Input_p.Contains(Name) Then
            ' The stored Input acts as a template. Each call works on a copy and leaves the
            ' property unchanged.
            Dim NewInput As String = Input
            'run gitter variablenersetzung
            NewInput = OpenFileRule.GitterVarReplace(NewInput, Object_p)
            'do replacements
            Dim Replaced As String = ReplacingRules.ReplaceExecute(NewInput)
            'insert into result input
            Result = Result.Replace(Name, Replaced)
        End If
        Return Result
    End Function

End Class
