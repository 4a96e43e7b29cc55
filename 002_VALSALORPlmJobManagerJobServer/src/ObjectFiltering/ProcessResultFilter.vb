' OK, WRN and ERR are bits 1, 2 and 4, so OK_ERR is 5 and ALL is 7.
Namespace ObjectFiltering
<Flags()>
Public Enum ProcessResultFilter
    OK = &H1&
    WRN = &H2&
    ERR = &H4&
    OK_ERR = &H4& Or &H1&
    ALL = &H1& Or &H2& Or &H4&
End Enum

End Namespace
