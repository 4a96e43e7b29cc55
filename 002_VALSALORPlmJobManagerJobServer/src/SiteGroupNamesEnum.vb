''' <summary>
''' Dev is 1 and the rest follow: Test 2, Acc 3, Prod 4.
''' </summary>
Public Enum SiteGroupNamesEnum
    Dev = 1
    Test
    Acc
    Prod
End Enum
