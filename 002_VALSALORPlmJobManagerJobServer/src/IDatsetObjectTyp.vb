''' <summary>
''' Contract for three read-write strings: a plain name, a name for selection in a GUI and an object
''' type name for SQL selects.
''' </summary>
Public Interface IDatsetObjectTyp
    Property Name As String
    Property NameForSelectInGui As String
    Property ObjectTypeNameForSQLSelect As String
End Interface
