''' <summary>
''' The kind of target an activity status applies to, numbered from UNK at zero up to Site at four
''' in declaration order.
''' </summary>
Public Enum JobControlActivStatusTypeEnum
    UNK = 0
    JobRule
    JobComputer
    JobGroup
    Site
End Enum
