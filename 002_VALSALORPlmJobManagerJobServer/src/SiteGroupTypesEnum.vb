''' <summary>
''' Starts at 1, so HUB is 2 and 0 matches no member.
''' </summary>
Public Enum SiteGroupTypesEnum
    EachToEach = 1
    HUB
End Enum
