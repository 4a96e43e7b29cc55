Namespace Common

    ''' <summary>
    ''' How a property appears in the one-line summary (ToString) of a settings object such as
    ''' ObjectFiltering.ObjectFilterConditions: under ShortName, or not at all with Exclude.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Property, AllowMultiple:=False, Inherited:=True)>
    Public Class ToStringSettingsAttribute
        Inherits Attribute

        ''' <summary>
        ''' No short name: the property name stands for it.
        ''' </summary>
        Public Sub New()
            Me.New("")
        End Sub

        Public Sub New(ShortName_p As String)
            Me.New(ShortName_p, False, False)
        End Sub

        ''' <summary>
        ''' ObjectFilterConditions passes ("", False, False) and ("FromSite", False, False). Which
        ''' setting each flag holds is not shown there; here they are ShowIfEmpty and ShowIfDefault,
        ''' both False in the shorter forms, so a summary lists only the values that are set.
        ''' </summary>
        Public Sub New(ShortName_p As String, ShowIfEmpty_p As Boolean, ShowIfDefault_p As Boolean)
            ShortName = ShortName_p
            ShowIfEmpty = ShowIfEmpty_p
            ShowIfDefault = ShowIfDefault_p
        End Sub

        ''' <summary>
        ''' Label of the property in the summary, e.g. "PS" or "O.Types"; "" for the property name.
        ''' </summary>
        Public ReadOnly Property ShortName As String

        ''' <summary>
        ''' Whether the property is shown when its value is empty.
        ''' </summary>
        Public ReadOnly Property ShowIfEmpty As Boolean

        ''' <summary>
        ''' Whether the property is shown when it holds its DefaultValue.
        ''' </summary>
        Public ReadOnly Property ShowIfDefault As Boolean

        ''' <summary>
        ''' True leaves the property out of the summary.
        ''' </summary>
        Public Property Exclude As Boolean

    End Class

End Namespace
