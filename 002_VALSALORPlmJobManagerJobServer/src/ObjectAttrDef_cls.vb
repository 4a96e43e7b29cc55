' Describes one numbered attribute column: an active flag, a header name, a description and the
' names of .sql files for item, revision and dataset data. Number drives both the stable column
' key and the visible header caption, each formatted with at least two digits. Each *_NE property
' keeps a file name that is shown in the grid and serialized. Its companion without the suffix is
' marked XmlIgnore and Browsable(False), so it is neither saved nor shown. ObjectAttrDefConverter
' lets a grid render an instance as the single line built by ToString.
Option Compare Text

Imports VALSALOR.Tools
Imports VALSALOR.Tools.OrderedPropertyGrid
Imports System.ComponentModel
Imports System.Xml.Serialization

Public Class ObjectAttrDef_cls

  Const Cat1 As String = "01-Header"
  Const Cat2 As String = "02-SQL"

  <PropertyOrder(10)>
  <Browsable(False)>
  Public Property Number As Integer

  <PropertyOrder(11)>
  <Category(Cat1)>
  <Description("Define if O.Attr is active")>
  Public Property Activ As Boolean = False

  <PropertyOrder(12)>
  <Category(Cat1)>
  <Description("Define O.Attr Colume.Header Text (is visible in GUI)")>
  Public Property Name As String

  <Browsable(False)>
  Public ReadOnly Property DataGridColHeaderCaption As String
    Get
      ' Number 3 with Name "Weight" gives "O.Attr.03 (Weight)", while an empty or Nothing Name
      ' gives "O.Attr.03". Number 123 gives "O.Attr.123". IIf returns Object, hence the ToString.
      Return "O.Attr." & Me.Number.ToString("00") &
              IIf(Me.Name <> "", " (" & Me.Name & ")", "").ToString()
    End Get
  End Property

  <PropertyOrder(13)>
  <Category(Cat1)>
  <Description("Description")>
  Public Property Descript As String

  ''' <summary>
  ''' Appended to each SQL file description so the grid help explains sharing one file across
  ''' definitions.
  ''' </summary>
  Const HintInfo As String = "#Hint for Attr def using same .sql file values are readed only 1 time and will be equal"

  <PropertyOrder(21)>
  <Category(Cat2)>
  <Description("Define .sql Filename for Item Data" & vbNewLine &
                HintInfo)>
  <DisplayName("SQL File Name for Item Data")>
  Public Property SQL_CommandText_Item_NE As String
  ''' <summary>
  ''' Marked XmlIgnore, so any value here is lost on every save and load.
  ''' </summary>
  <Browsable(False)>
  <XmlIgnore>
  Public Property SQL_CommandText_Item As String


  <PropertyOrder(22)>
  <Category(Cat2)>
  <Description("Define .sql Filename for Revision Data" & vbNewLine &
                HintInfo)>
  <DisplayName("SQL File Name for Revision Data")>
  Public Property SQL_CommandText_Rev_NE As String
  <XmlIgnore>
  <Browsable(False)>
  Public Property SQL_CommandText_Rev As String

  <PropertyOrder(23)>
  <Category(Cat2)>
  <Description("Define .sql Filename for Dataset Data" & vbNewLine &
                HintInfo)>
  <DisplayName("SQL File Name for Dataset Data")>
  Public Property SQL_CommandText_DS_NE As String
  <Browsable(False)>
  <XmlIgnore>
  Public Property SQL_CommandText_DS As String

  <Browsable(False)>
  Public ReadOnly Property DataGridColumeKey As String
    Get
      ' Number 3 gives "ObjectAttr03". Unlike the caption, the key does not change when Name is
      ' edited.
      Return "ObjectAttr" & Me.Number.ToString("00")
    End Get
  End Property

  Public Overrides Function ToString() As String
    ' The caption already holds the name, so the result reads like "O.Attr.03 (Weight)
    ' [Descr:…][Activ:…]", with the flag text from JF_Tools.BoolToTxt.
    Return String.Format("{0} [Descr:{2}][Activ:{3}]", Me.DataGridColHeaderCaption, Me.Name, Me.Descript, JF_Tools.BoolToTxt(Me.Activ))
  End Function

End Class

''' <summary>
''' Built on PropertySorter, so the grid gets that class's property ordering plus the one-line text
''' form below.
''' </summary>
Public Class ObjectAttrDefConverter
  Inherits PropertySorter

  Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As Type) As Boolean
    ' Claims conversion to the ObjectAttrDef_cls type itself and defers every other target type to
    ' the base class.
    If destinationType Is GetType(ObjectAttrDef_cls) Then
      Return True
    End If

    Return MyBase.CanConvertTo(context, destinationType)
  End Function

  Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
    ' Only a string target with an ObjectAttrDef_cls value uses ToString; any other pair goes to
    ' the base converter.
    If destinationType Is GetType(String) AndAlso TypeOf value Is ObjectAttrDef_cls Then
      Dim attrDef As ObjectAttrDef_cls = CType(value, ObjectAttrDef_cls)
      Return attrDef.ToString
    End If
    Return MyBase.ConvertTo(context, culture, value, destinationType)
  End Function

End Class
