''' <summary>
''' A post action choice with UnKnown at zero as the unset value, followed by Update and
''' ImportUpdateWithNeedUpdate.
''' </summary>
Public Enum PostActionEnum
    UnKnown

    Update
    ImportUpdateWithNeedUpdate
End Enum
