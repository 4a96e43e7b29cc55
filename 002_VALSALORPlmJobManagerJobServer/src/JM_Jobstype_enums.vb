''' <summary>
''' Members after NotSetUntilNow take 1 to 4 in order; reordering them changes stored numbers.
''' </summary>
Public Enum DBProvider_enum
    NotSetUntilNow = 0
    OracleClient ' = 1
    SqlClient '= 2
    FileSys ' = 3
    OtherDBProvider ' = 4
End Enum


''' <summary>
''' Flags: TCEng Or TCUA is 3, marking both.
''' </summary>
<Flags()>
Public Enum TCArchitecture_enum
    ''' <summary>
    ''' not Set
    ''' </summary>
    NotSet = 0
    TCEng = 1
    TCUA = 2
End Enum

''' <summary>
''' fullUpdate is 11, following full = 10.
''' </summary>
Public Enum ImportLevelType_enum
    full = 10
    fullUpdate
End Enum


Public Enum ObjectClass_enum
    unknown = -1
    DS = 0 'Datensatz, ds
    IR = 1 ' Item Revision, product structure, pstruct 
    I = 2 ' Item, Artikel
    Nativ = 4 ' Native Object Teilezeichnung
End Enum


Public Enum ImpUpdCond_enum
    LastModDate ' = 0
    ReleaseDate ' = 1
End Enum
