''' <summary>define a generic object header class that will be passed around </summary>
''' <remarks></remarks>
Public Class ObjectHeaderData_cls

    ''' <summary>
    ''' Public fields without validation or defaults. Every string starts as Nothing, so readers
    ''' must handle fields that were never set.
    ''' </summary>
    Public Id As System.Guid
    Public Puid As System.String
    Public FromSiteID As System.String  '#2.5.18 discribe impersonation mode: 
    Public ObjectId As System.String
    Public ObjectName As System.String
    Public ObjectFs_NE As System.String
    Public ObjectCliName As System.String
    Public ObjectClass As System.String  '#3.13.33
    Public ObjectPuid As System.String  '#3.13.33
    Public ProcessPacketName As System.String
    Public ProcessOnComputer As System.String
    Public ProcessResultCode As System.String
    Public ProcessResultMsg As System.String
    Public ProcessResultExtendedData As System.String

End Class
