''' <summary>
''' Single-bit values 1 to 32; Undefined is 0 and sets no bit.
''' </summary>
Public Enum Sites_ImportType_enum
    Undefined = 0
    DataBaseConnectTest = 1
    SiteDefs = 2
    Datasets_and_Irs = 4
    Datasets_and_Irs_ReSync = 8
    Datasets_Of_IR = 16
    SiteData_LatestRevReOrg = 32
End Enum
