''' <summary>
''' Defines from where to take the user name for the User Access Rules
''' </summary>
''' <remarks></remarks>
Public Enum UserNameFromEnum
    ''' <summary>
    ''' UserAccessRules matches only OS; no member is 0.
    ''' </summary>
    OS = 1
    TeamCenter_NOT_yet_implemented = 2
End Enum
