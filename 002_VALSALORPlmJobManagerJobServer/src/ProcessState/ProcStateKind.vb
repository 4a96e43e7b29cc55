' The kind of a process state; Normal is zero and so the value of an unset field.
Namespace ProcessState
Public Enum ProcStateKind
    Normal
    QueryOnly
    VisualSeparator
End Enum
End Namespace
