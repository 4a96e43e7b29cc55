''' <summary>
''' A two-way rule choice whose first member, Rul1_UsePreciseYes, is zero and so is the value of an
''' unset field.
''' </summary>
Public Enum BOMPreciseRule_enum
    Rul1_UsePreciseYes
    Rul2_UsePreciseNO
End Enum
