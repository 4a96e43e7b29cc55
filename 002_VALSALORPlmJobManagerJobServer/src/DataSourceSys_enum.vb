''' <summary>
''' IS NOT USED IN DATABASE-> see 
''' </summary>
''' <remarks>a new kind of a data source can be added directly in the database (IR_ClientDBTypes table)
''' system will not ignore the source IF Only_Values_from_DataSys_enum are defined (see IR_ClientDBTypes DB Table)</remarks>
Public Enum DataSourceSys_enum
    ''' <summary>
    ''' Single-bit values 1 to 16 allow Or combinations; UNK is 0 and sets no bit.
    ''' </summary>
    UNK = 0
    JMSys = 1
    TCSys = 2
    SAPSys = 4
    FILESys = 8
    XmlData = 16
End Enum
