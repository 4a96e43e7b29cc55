Imports System.Xml.Serialization

Namespace SAPPLM

    ''' <summary>
    ''' Types of the SAP PLM service XML and of the records read from its replies. Request_cls and
    ''' DSCData_cls use them unqualified, so they sit in this module. Inside DSCData_cls (root
    ''' FUNCTION) a request reads:
    ''' <code>
    ''' &lt;FUNCTION process="addplm.proc.service.PlmServiceFunctionDocExistsCheck" version="1"&gt;
    '''   &lt;PARAMETERS&gt;
    '''     &lt;PARAMETER&gt;&lt;NAME&gt;GET_CHECKINDATES&lt;/NAME&gt;&lt;VALUE&gt;X&lt;/VALUE&gt;&lt;/PARAMETER&gt;
    '''   &lt;/PARAMETERS&gt;
    '''   &lt;TABLES&gt;
    '''     &lt;TABLE&gt;
    '''       &lt;NAME&gt;DOCUMENTS&lt;/NAME&gt;
    '''       &lt;HEADER&gt;&lt;NAME idx="0"&gt;SAPKEY&lt;/NAME&gt;&lt;/HEADER&gt;
    '''       &lt;ROWS&gt;&lt;SAPDIS&gt;&lt;VALUE idx="0"&gt;K1&lt;/VALUE&gt;&lt;/SAPDIS&gt;&lt;/ROWS&gt;
    '''     &lt;/TABLE&gt;
    '''   &lt;/TABLES&gt;
    ''' &lt;/FUNCTION&gt;
    ''' </code>
    ''' Upper-case properties are elements of the same name, as PARAMETERS and TABLES in
    ''' DSCData_cls; an index is the lower-case attribute idx, as process and version there; a
    ''' name or value text is the element's text. Lists are repeated elements without a wrapper, and
    ''' the constructors create every list and sub-element, so callers add to them right after New.
    ''' </summary>
    Public Module SAPPLM_classlib

#Region "request and reply XML"

        Public Class PARAMETERS
            Public Sub New()
                PARAMETER = New List(Of PARAMETER)
            End Sub

            <XmlElement(ElementName:="PARAMETER")>
            Public Property PARAMETER As List(Of PARAMETER)
        End Class

        ''' <summary>
        ''' A named value, e.g. GET_CHECKINDATES = "X".
        ''' </summary>
        Public Class PARAMETER
            <XmlElement(ElementName:="NAME")>
            Public Property NAME As String

            <XmlElement(ElementName:="VALUE")>
            Public Property VALUE As String
        End Class

        Public Class TABLES
            Public Sub New()
                TABLE = New List(Of TABLE)
            End Sub

            <XmlElement(ElementName:="TABLE")>
            Public Property TABLE As List(Of TABLE)
        End Class

        ''' <summary>
        ''' A named table: its column names in HEADER, its rows in ROWS.
        ''' </summary>
        Public Class TABLE
            Public Sub New()
                HEADER = New HEADER
                ROWS = New ROWS
            End Sub

            <XmlElement(ElementName:="NAME")>
            Public Property NAME As String

            <XmlElement(ElementName:="HEADER")>
            Public Property HEADER As HEADER

            <XmlElement(ElementName:="ROWS")>
            Public Property ROWS As ROWS
        End Class

        Public Class HEADER
            Public Sub New()
                NAME = New List(Of NAME)
            End Sub

            <XmlElement(ElementName:="NAME")>
            Public Property NAME As List(Of NAME)
        End Class

        ''' <summary>
        ''' A column name and its position, which the VALUE of the same Idx fills in each row.
        ''' </summary>
        Public Class NAME
            <XmlText()>
            Public Property Text As String

            <XmlAttribute(AttributeName:="idx")>
            Public Property Idx As Integer
        End Class

        Public Class ROWS
            Public Sub New()
                SAPDIS = New List(Of SAPDIS)
            End Sub

            <XmlElement(ElementName:="SAPDIS")>
            Public Property SAPDIS As List(Of SAPDIS)
        End Class

        ''' <summary>
        ''' One row of a table.
        ''' </summary>
        Public Class SAPDIS
            Public Sub New()
                VALUE = New List(Of VALUE)
            End Sub

            <XmlElement(ElementName:="VALUE")>
            Public Property VALUE As List(Of VALUE)
        End Class

        ''' <summary>
        ''' A cell: the text of the column whose NAME has the same Idx.
        ''' </summary>
        Public Class VALUE
            <XmlText()>
            Public Property Text As String

            <XmlAttribute(AttributeName:="idx")>
            Public Property Idx As Integer
        End Class

#End Region

#Region "records read from replies"

        ''' <summary>
        ''' One DOCUMENTDATA row, with the object messages of its SAPKEY.
        ''' </summary>
        Public Class SAP_DIS
            Public Property SAPKey As String
            Public Property DOC_NUMBER As String
            Public Property DOC_NUMBER_EXTERNAL As String
            Public Property DOC_PART As String
            Public Property DOC_TYPE As String
            Public Property DOC_VERSION As String
            Public Property DTYPE As String
            Public Property USER As String
            Public Property DESCRIPTION As String
            Public Property CREATE_DATE As String
            Public Property CHECKIN_DATE As String
            Public Property STORAGE_CATEGORY As String
            Public Property FILENAME As String
            Public Property TYPE As String
            Public Property LEVELS As String
            Public Property COMP_FIRST_LEVEL As String
            Public Property COMP_FIRST_LEVEL_UNIQUE As String
            Public Property COMP_COMPONENTS As String
            Public Property COMP_COMPONENTS_UNIQUE As String
            Public Property CAD_ENVIRONMENT As String
            Public Property CAD_VERSION As String
            Public Property CAD_VERSION_EXT As String
            Public Property ObjectMessage As SAP_ObjectMessages
        End Class

        ''' <summary>
        ''' The first PROCESS_MESSAGES row.
        ''' </summary>
        Public Class SAP_ProcessMessage
            Public Property Message_Type As String
            Public Property Message_Key As String
            Public Property Message As String
        End Class

        ''' <summary>
        ''' One OBJECT_MESSAGES row.
        ''' </summary>
        Public Class SAP_ObjectMessage
            Public Property SAPKey As String
            Public Property Message_Type As String
            Public Property Message_Key As String
            Public Property Message As String
        End Class

        ''' <summary>
        ''' The object messages of one SAPKEY, in row order.
        ''' </summary>
        Public Class SAP_ObjectMessages
            Public Sub New()
                MessageList = New List(Of SAP_ObjectMessage)
            End Sub

            Public Property MessageList As List(Of SAP_ObjectMessage)
        End Class

        ''' <summary>
        ''' One DOCUMENTS_CHECKOUT_INFO row, its object messages and the job object it belongs to.
        ''' </summary>
        Public Class CheckOutInfo
            Public Property SAPKey As String
            Public Property CheckOutPath As String
            Public Property Attribute_File As String
            Public Property ObjectMessage As SAP_ObjectMessages
            Public Property ObjectData As ObjectData_cls
        End Class

        ''' <summary>
        ''' One checked-in SAPKEY, its object messages and the job object it belongs to.
        ''' </summary>
        Public Class CheckInInfo
            Public Property SAPKey As String
            Public Property ObjectMessage As SAP_ObjectMessages
            Public Property ObjectData As ObjectData_cls
        End Class

        ''' <summary>
        ''' One DOCUMENT_EXISTENCE row, with the CHECKINDATES date of its SAPKEY.
        ''' </summary>
        Public Class ExistenceInfo
            Public Property SAPKey As String
            Public Property Exists As Boolean
            Public Property CheckInDate As Date
        End Class

#End Region

    End Module

End Namespace
