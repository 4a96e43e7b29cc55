' A Flags enum with And as bit 1 and Or as bit 2; the brackets escape the keywords.
Namespace ObjectFiltering
<Flags()>
Public Enum DISOperator
    [And] = &H1&
    [Or] = &H2&
End Enum

End Namespace
