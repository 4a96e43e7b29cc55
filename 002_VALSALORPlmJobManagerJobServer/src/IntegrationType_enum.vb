''' <summary>
''' Single-bit values 1 to 8 allow Or combinations; none is 0.
''' </summary>
Public Enum IntegrationType_enum
    ''' <summary>
    ''' from Schedule or Post actions -> IR_C4_Job_ID (, _C4_Job_Name, _C4_Site_ID )
    ''' </summary>
    FromObject = &H1&
    TC = &H2&
    NATIV = &H4&
    SAP = &H8&
End Enum
