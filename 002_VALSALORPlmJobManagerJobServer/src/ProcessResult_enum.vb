' The result codes OK, WRN and ERR are 1, 2 and 4, and XML stores them as those numbers.
Imports System.Xml.Serialization

Public Enum ProcessResult_enum
    <XmlEnum("1")>
    OK = 1

    <XmlEnum("2")>
    WRN = 2

    <XmlEnum("4")>
    ERR = 4

End Enum
