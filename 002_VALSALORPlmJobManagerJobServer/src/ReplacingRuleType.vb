''' <summary>
''' String_Replace is 0 and so the default of an unset field.
''' </summary>
Public Enum ReplacingRuleType
    String_Replace
    RegEx_Replace
End Enum
