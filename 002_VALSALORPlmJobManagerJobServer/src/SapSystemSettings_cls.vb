' Holds the connection settings for a web service endpoint and the import settings, shown in a
' property grid in two categories. The four address parts and URL start as "." in their backing
' fields. Each getter swaps that marker for a default on first read and stores it, so later reads,
' and any serialization that reads the getter, see the default until a caller assigns something
' else. URLEvaluated chooses between the explicit URL and one built from the four parts. BlockSize
' follows the same pattern but uses "" as its marker. GetFromXmlData always yields an instance,
' and GetAsXml is its save counterpart.
Option Compare Text

Imports System.ComponentModel
Imports VALSALOR.Tools
Imports VALSALOR.Tools.OrderedPropertyGrid
Imports VALSALOR.PlmJobManager.JobServer.ProcessGroupConfig

<Serializable()>
Public Class SAPSystemSettings_cls

#Region "Categories"

  Const Category01 As String = "1 - Basic"
  Const Category02 As String = "2 - Import Settings"

#End Region

#Region "Members - Properties"

  <Description("please define Service protocol" & vbNewLine & "#Example: " & Chr(39) & "http" & Chr(39) & " -or- " & Chr(39) & "https" & Chr(39))>
  <DisplayName("1-Service protocol")>
  <Category(Category01)>
  <PropertyOrderAttribute(1)>
  Public Property ServiceProtocol As String
    Get
      ' The "." marker separates never assigned from assigned, so a caller who sets "" keeps ""
      ' instead of getting "http" back.
      If Me.ServiceProtocol_lp = "." Then
        Me.ServiceProtocol_lp = "http"
      End If
      Return Me.ServiceProtocol_lp
    End Get
    Set(value As String)
      Me.ServiceProtocol_lp = value
    End Set
  End Property
  ''' <summary>
  ''' Starts as the marker, so a new instance reports "http" on first read.
  ''' </summary>
  Private ServiceProtocol_lp As String = "."

  <Description("please define Service Host" & vbNewLine & "#Example: localhost")>
  <DisplayName("2-Service host")>
  <Category(Category01)>
  <PropertyOrderAttribute(2)>
  Public Property ServiceHost As String
    Get
      If Me.ServiceHost_lp = "." Then
        Me.ServiceHost_lp = "localhost"
      End If
      Return Me.ServiceHost_lp
    End Get
    Set(value As String)
      Me.ServiceHost_lp = value
    End Set
  End Property
  Private ServiceHost_lp As String = "."

  <Description("please define Service Port" & vbNewLine & "#Example: 8888")>
  <DisplayName("3-Service Port")>
  <Category(Category01)>
  <PropertyOrderAttribute(3)>
  Public Property ServicePort As String
    Get
      If Me.ServicePort_lp = "." Then
        Me.ServicePort_lp = "8888"
      End If
      Return Me.ServicePort_lp
    End Get
    Set(value As String)
      Me.ServicePort_lp = value
    End Set
  End Property
  Private ServicePort_lp As String = "."

  <Description("please define Service Name" & vbNewLine & "#Example: plmservicefunction?wsdl")>
  <DisplayName("4-Service Name")>
  <Category(Category01)>
  <PropertyOrderAttribute(4)>
  Public Property ServiceName As String
    Get
      If Me.ServiceName_lp = "." Then
        Me.ServiceName_lp = "plmservicefunction?wsdl"
      End If
      Return Me.ServiceName_lp
    End Get
    Set(value As String)
      Me.ServiceName_lp = value
    End Set
  End Property
  Private ServiceName_lp As String = "."

  <Description("define Service URL alternative" & vbNewLine & "#Example: http://localhost:8888/plmservicefunction?wsdl")>
  <DisplayName("5-Service URL (alternative)")>
  <Category(Category01)>
  <PropertyOrderAttribute(5)>
  Public Property URL As String
    Get
      If Me.URL_lp = "." Then
        ' URL defaults to a full address, so URLEvaluated uses it and ignores the four parts until
        ' URL is set to "" or Nothing.
        Me.URL_lp = "http://localhost:8888/plmservicefunction?wsdl"
      End If
      Return Me.URL_lp
    End Get
    Set(value As String)
      Me.URL_lp = value
    End Set
  End Property
  Private URL_lp As String = "."

  <Description("evaluated URL" & vbNewLine & "#Doc: if " & Chr(39) & "5-Service URL (alternative)" & Chr(39) & " is defined then this value is used")>
  <DisplayName("6-Service URL Evaluated")>
  <Category(Category01)>
  <PropertyOrderAttribute(10)>
  Public ReadOnly Property URLEvaluated As String
    Get
      Dim Result As String = ""
      If Not Me.URL = "" Then
        Result = Me.URL
      Else
        Result = String.Format("{0}://{1}:{2}/{3}", Me.ServiceProtocol, Me.ServiceHost, Me.ServicePort, Me.ServiceName)
      End If
      Return Result
    End Get
  End Property

  '---------------------------------------------------------------------------------------------
  '----  Import Settings

  <Description("Please define the prefered Block Size of DIS to import" & vbNewLine &
               "#Example: 100")>
  <DisplayName("1-Block Size")>
  <Category(Category02)>
  <PropertyOrderAttribute(1)>
  Public Property BlockSize As String
    Get
      ' Here "" is the marker, so setting BlockSize to "" or Nothing brings "100" back on the next
      ' read. The value stays text and is not checked as a number here.
      If Me.BlockSize_lp = "" Then
        Me.BlockSize_lp = "100"
      End If
      Return Me.BlockSize_lp
    End Get
    Set(value As String)
      Me.BlockSize_lp = value
    End Set
  End Property
  Private BlockSize_lp As String = ""

  <Description("Please define the Selection Range" & vbNewLine &
               "#Example: DTYPE,DOCTYPE")>
  <DisplayName("2-Selection Range")>
  <Category(Category02)>
  <PropertyOrderAttribute(2)>
  Public Property SelectionRange As SAPSelectionRange_Enum

  <Description("Please define the DTYPES Types which should be import" & vbNewLine &
               "#Info: seperate the types with a ','" & vbNewLine &
               "#Example: MM01,MM04,NM02,NM01,ND01,ND10,NS05")>
  <DisplayName("3-ObjectType List")>
  <Category(Category02)>
  <PropertyOrderAttribute(4)>
  <Editor(GetType(SAPObjectTypeDefinitions_Editor_cls), GetType(System.Drawing.Design.UITypeEditor))>
  Public Property ObjectTypeLists As DatsetObjectTypesList_cls
    Get
      ' The backing field starts as a new list, so this is non-Nothing unless the setter is given
      ' Nothing.
      Return Me.ObjectTypeLists_lp
    End Get
    Set(value As DatsetObjectTypesList_cls)
      Me.ObjectTypeLists_lp = value
    End Set
  End Property
  Private ObjectTypeLists_lp As New DatsetObjectTypesList_cls

  <Description("Please define the additonal data " & vbNewLine &
               "#Example: DIR_CLS:PLM_NUMBER;UGM;017")>
  <DisplayName("4-Additional Data")>
  <Category(Category02)>
  <PropertyOrderAttribute(5)>
  Public Property AdditionalData As String
    Get
      ' Plain pass-through with no default, so the value stays Nothing until it is set or loaded.
      Return Me.AdditionalData_lp
    End Get
    Set(value As String)
      Me.AdditionalData_lp = value
    End Set
  End Property
  Private AdditionalData_lp As String

  <Description("Define the sequence of the ObjectTypes for the CheckIn " & vbNewLine &
               "#Example: D2D,M3D,SDC " & vbNewLine &
               "#Example: D2D will be the first objecttype in the List for the CheckIn")>
  <DisplayName("5-CheckIn Sequence")>
  <Category(Category02)>
  <PropertyOrderAttribute(6)>
  Public Property CheckInSequence As String
    Get
      ' Also starts as Nothing. The sequence text is stored as entered and is not parsed in this
      ' class.
      Return Me.CheckInSequence_lp
    End Get
    Set(value As String)
      Me.CheckInSequence_lp = value
    End Set
  End Property
  Private CheckInSequence_lp As String


#End Region

#Region "Methods - Shared Functions"

  ''' <summary>
  ''' Same load pattern as the generic settings. Empty text, a Nothing result or any parse exception
  ''' gives a new instance whose getters then supply defaults.
  ''' </summary>
  Public Shared Function GetFromXmlData(ByVal xmlData_p As String) As SAPSystemSettings_cls
    Dim Result As SAPSystemSettings_cls = Nothing
    If Not String.IsNullOrEmpty(xmlData_p) Then
      Try
        Result = JF_Tools.ObjectFromXml(Of SAPSystemSettings_cls)(xmlData_p)
      Catch ex As Exception

      End Try
    End If
    If Result Is Nothing Then
      Result = New SAPSystemSettings_cls
    End If
    Return Result
  End Function

#End Region

#Region "Methods - Functions"

  ''' <summary>
  ''' Saving reads each getter, so defaults that were never assigned are written out as real values.
  ''' </summary>
  Public Function GetAsXml() As String
    Return JF_Tools.ObjectToXml(Of SAPSystemSettings_cls)(Me)
  End Function

#End Region

End Class
