' Models a named user access rule that holds an array of conditions, each built from a variable
' expression, an operator, a comparison value and Active and include/exclude flags. When a
' condition's VarName changes, the expression is resolved once through
' JF_ToolsString.StringEnvironValuesGet and the result is kept in VarNameHasValue. EvalBoolean
' compares that stored value with VarValue using the chosen operator. Nothing in these classes
' combines Active, IncludeExclude or several conditions; EvalBoolean judges one condition alone.
Imports VALSALOR.Tools
Imports VALSALOR.Tools.OrderedPropertyGrid
Imports System.ComponentModel

Namespace ProcessGroupConfig

    <TypeConverter(GetType(PropertySorter))> _
    Public Class UserAccessRule_cls

        Private Name_lp As String
        <Description("Name of Access Rule" & vbCrLf & _
                     "Hint: the Name can be used to describe this AccessRule")> _
        <PropertyOrder(1)> _
        Public Property Name() As String
            Get
                Return Name_lp
            End Get
            Set(ByVal value As String)
                Name_lp = value
            End Set
        End Property

        ''' <summary>
        ''' The field has no initializer and the constructor does not set it, so AccessConditions is
        ''' Nothing until an array is assigned.
        ''' </summary>
        Private AccessCond_lp As EvalValues_cls()
        <Description("Defines List of Access Conditons in this Rule")> _
        <PropertyOrder(2)> _
        Public Property AccessConditions() As EvalValues_cls()
            Get
                Return AccessCond_lp
            End Get
            Set(ByVal value As EvalValues_cls())
                AccessCond_lp = value
            End Set
        End Property

        Public Sub New()
            Name = "UserName"
        End Sub
        <TypeConverter(GetType(PropertySorter))> _
        Public Class EvalValues_cls

            Private Name_lp As String
            <Description("Name of Access Rule" & vbCrLf & _
                         "Hint: the Name can be used to describe this AccessRule")> _
            <PropertyOrder(1)> _
            Public Property Name() As String
                Get
                    Return Name_lp
                End Get
                Set(ByVal value As String)
                    Name_lp = value
                End Set
            End Property

            Private Active_lp As Boolean
            <Description("is this Condition Active?")> _
            <PropertyOrder(2)> _
            Public Property Active() As Boolean
                Get
                    Return Active_lp
                End Get
                Set(ByVal value As Boolean)
                    Active_lp = value
                End Set
            End Property

            Private InclExclude_Enum_LP As InclExclude_Enum
            <Description("Defines if this Condition is a Include or a Exclude Condition")> _
            <PropertyOrder(2)> _
            Public Property IncludeExclude() As InclExclude_Enum
                Get
                    Return InclExclude_Enum_LP
                End Get
                Set(ByVal value As InclExclude_Enum)
                    InclExclude_Enum_LP = value
                End Set
            End Property

            Private VarName_lp As String
            <Description("Name of Variable Use Example: %UserName% %TceSite%")> _
            <PropertyOrder(11)> _
            Public Property VarName() As String
                Get
                    Return VarName_lp
                End Get
                Set(ByVal value As String)
                    ' Resolution runs only when the text changes, so VarNameHasValue holds the
                    ' value from the time of assignment, not of evaluation. String <> treats
                    ' Nothing and "" as equal.
                    If VarName_lp <> value Then
                        VarNameHasValue = JF_ToolsString.StringEnvironValuesGet(value)
                    End If
                    VarName_lp = value
                End Set
            End Property
            ''' <summary>
            ''' EvalBoolean reads this public field, and it can also be written directly without
            ''' going through VarName.
            ''' </summary>
            Public VarNameHasValue As String

            Private Operater_lp As String
            <Description("Compair operator")> _
            <PropertyOrder(12)> _
            Public Property Operater() As String
                Get
                    Return Operater_lp
                End Get
                Set(ByVal value As String)
                    Operater_lp = value
                End Set
            End Property

            Private VarValue_lp As String
            <Description("Value that will be compared with the Value of VarName")> _
            <PropertyOrder(13)> _
            Public Property VarValue() As String
                Get
                    Return VarValue_lp
                End Get
                Set(ByVal value As String)
                    VarValue_lp = value
                End Set
            End Property

            Public Sub New()
                Name = "?User (Incl.)?"
                ' The new name differs from the Nothing field, so it is resolved right away.
                ' Together with like "*" the defaults form an active include condition that
                ' matches any value.
                VarName = "%UserName%"
                VarValue = "*"
                Operater = "like"
                IncludeExclude = InclExclude_Enum.Include
                Active = True
            End Sub

            Public Enum InclExclude_Enum
                Include = 0
                Exclude = 1
            End Enum


            ''' <summary>
            ''' Both sides are upper-cased for =, &lt;&gt; and like, so those tests ignore case. An
            ''' operator not listed leaves result False.
            ''' </summary>
            Public Function EvalBoolean() As Boolean
                Dim result As Boolean = False
                Select Case Operater
                    Case "="
                        result = (VarNameHasValue.ToUpper = VarValue.ToUpper)
                    Case "<"
                        ' Text that is not numeric falls back to 0 on the variable side and 1 on
                        ' the value side. If both fail, "<" gives 0 < 1, which is True, and ">"
                        ' gives False. "12" against "100" compares as numbers, so "<" is True.
                        result = (JF_Tools.CTypeTryDefault(Of Long)(VarNameHasValue.ToUpper, 0) < JF_Tools.CTypeTryDefault(Of Long)(VarValue.ToUpper, 1))
                    Case ">"
                        result = (JF_Tools.CTypeTryDefault(Of Long)(VarNameHasValue.ToUpper, 0) > JF_Tools.CTypeTryDefault(Of Long)(VarValue.ToUpper, 1))
                    Case "<>"
                        result = (VarNameHasValue.ToUpper <> VarValue.ToUpper)
                    Case "like"
                        ' VB Like wildcards apply: "*" matches any run of characters, "?" one
                        ' character and "#" one digit, so "ADMIN01" Like "ADMIN*" is True.
                        result = VarNameHasValue.ToUpper Like VarValue.ToUpper
                End Select
                Return result
            End Function


        End Class

    End Class

End Namespace
