' Each member is written to and read from XML as its number, 1, 2 or 4, rather than its name.
Imports System.Xml.Serialization

Namespace MyAppl_Standards.GlobalConstants
Public Enum ObjectUgMaster_Type
    <XmlEnum("1")>
    UnKown = 1

    <XmlEnum("2")>
    SP = 2

    <XmlEnum("4")>
    AP = 4
End Enum


End Namespace
