' Flags enum of view types; nested is 1 and flat is implicitly 2.
Namespace ObjectFiltering
  <Flags()>
  Public Enum DISViewType
    nested = 1
    flat
  End Enum
End Namespace
