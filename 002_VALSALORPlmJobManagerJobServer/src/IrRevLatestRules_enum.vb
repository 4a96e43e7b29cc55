''' <summary>
''' No explicit values: Rul1 is 0 and therefore the default, Rul2 is 1.
''' </summary>
Public Enum IrRevLatestRules_enum

    ''' <summary>
    ''' -> if a ird tc object has more than one pstruct only the latest pstruct will be used for the infosys database
    ''' </summary>
    Rul1_LatestByCreationDate

    Rul2_LatestByAlphaRevOrder

End Enum
