''' <summary>
''' Bit values 1 and 2; no member is 0, so a default field matches neither.
''' </summary>
Public Enum IrSearchMethode_enum
    ''' <summary>
    ''' searches for all IR of the selected Item - includes other Structures then UG-MASTER
    ''' </summary>
    IrsAll = &H1&

    ''' <summary>
    ''' search only for IRs that are containing  the UG-MASTER Product Structure - faster search
    ''' </summary>
    IrsOnlyContainigUGMASTER = &H2&

End Enum
