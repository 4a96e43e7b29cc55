''' <summary>
''' Two enums: UseDefault is 0 and ItemType 1; RecipientType counts from 0.
''' </summary>
Public Enum MFKId_DefKey_Enum
  UseDefault = 0
  ItemType
End Enum

Public Enum RecipientType
  BcRec
  CcRec
  ToRec
End Enum
