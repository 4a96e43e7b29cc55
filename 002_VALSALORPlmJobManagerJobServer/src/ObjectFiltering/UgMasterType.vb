' All is zero, so a mask test for it matches any value; the other members are the bits 1, 2, 4 and
' 8.
Namespace ObjectFiltering
<Flags()>
Public Enum UgMasterType
    All = 0
    SingleParts = &H1&
    AssemblyParts = &H2&
    NP = &H4&
    NPwB = &H8& ' NP with bodys
End Enum
End Namespace
