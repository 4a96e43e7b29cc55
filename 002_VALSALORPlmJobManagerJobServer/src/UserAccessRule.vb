' A serializable rule that ties a set of user name patterns, taken from a chosen source, to a
' semicolon-separated group filter. Its properties carry Category, DisplayName, PropertyOrder and
' Description attributes, so a property grid shows them in two categories in a fixed order. A new
' rule has an empty name and group filter, OS as its source and Nothing for UserNames.
' UserAccessRules reads these properties when it matches the current OS user.
Imports System.ComponentModel
Imports VALSALOR.Tools.OrderedPropertyGrid

<Serializable()>
Public Class UserAccessRule

#Region "General Properties"

    ''' <summary>
    ''' The property attributes below share these category strings, so a property grid groups the
    ''' properties under these exact texts.
    ''' </summary>
    Const Cat01 As String = "User Access Rule"
    Const Cat02 As String = "User Name from OS: Filters"

    Private _RuleName As String
    Private _UserNameFrom As UserNameFromEnum
    ''' <summary>
    ''' Stays Nothing until it is assigned, and UserAccessRules skips any rule whose UserNames is
    ''' Nothing.
    ''' </summary>
    Private _UserNames As String()
    Private _GroupFilterOS As String

#End Region '"General Properties"

#Region "Constructors Region"

    ''' <summary>
    ''' The empty GroupFilterOS lets a blank rule go through Trim in UserAccessRules without failing
    ''' on Nothing.
    ''' </summary>
    Public Sub New()
        RuleName = ""
        UserNameFrom = UserNameFromEnum.OS
        GroupFilterOS = ""
    End Sub

#End Region 'Constructors Region

#Region "Properties Region"

    'User Access Rule
    <Category(Cat01),
     DisplayName("01 - Rule Name"),
     PropertyOrder(10),
     Description("defines the name of current User Access Rule")>
    Public Property RuleName() As String
        Get
            Return _RuleName
        End Get
        Set(ByVal value As String)
            _RuleName = value
        End Set
    End Property

    <Category(Cat01),
     DisplayName("02 - User Name from"),
     PropertyOrder(20),
     Description(
     "defines the user name source" & vbCrLf &
     "OS         -> operating system user name will be used and compared against the defined user names in '02 - User Names' in this rule" & vbCrLf &
     "              filters have to be defined under 'User Name from OS: Filters' in this rule" & vbCrLf &
     "              if user name matches the defined filters in 'User Name from OS: Filters' will be set in JobManager for the current site" & vbCrLf &
     "TeamCenter -> filters for groups etc will be used from Team Center by the user names that are defined under '02 - User Names' in this rule" & vbCrLf &
     "              it is not neccessary to defin filters under 'User Name from OS: Filters' in this rule")>
    Public Property UserNameFrom() As UserNameFromEnum
        Get
            Return _UserNameFrom
        End Get
        Set(ByVal value As UserNameFromEnum)
            _UserNameFrom = value
        End Set
    End Property

    <Category(Cat01),
     DisplayName("03 - User Names"),
     PropertyOrder(30),
     Description(
     "defines the user names that should be compared against" & vbCrLf &
     "define one user name per line, wildcards * can also be used" & vbCrLf &
     "All Users should match: *" & vbCrLf &
     "Environment variable can be set with %var% -> %username% will match current os user name")>
    Public Property UserNames() As String()
        Get
            Return _UserNames
        End Get
        Set(ByVal value As String())
            _UserNames = value
        End Set
    End Property

    'User Name OS: Filters
    <Category(Cat02),
     DisplayName("04 - Group Filter"),
     PropertyOrder(40),
     Description(
     "defines the group filter that will be used for this site, when current OS User matches one of the user names definied in '03 - User Names' in this rule" & vbCrLf &
     "you can define multiple groups by separating them with ';' and also use wildcards '*'" & vbCrLf &
     "Example: groupX;groupY;groupZ")>
    Public Property GroupFilterOS() As String
        Get
            Return _GroupFilterOS
        End Get
        Set(ByVal value As String)
            _GroupFilterOS = value
        End Set
    End Property


#End Region 'Properties Region

#Region "Methods Region"

    ''' <summary>
    ''' A rule named "Site A" gives "Rule: Site A", and an empty name gives "Rule: ".
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Format("Rule: {0}", RuleName)
    End Function

#End Region 'Methods Region

End Class
