' Option Compare Text makes every string comparison in this class case-insensitive. Key=value data
' is split into item name, revision, dataset name and several raw values. Assigning
' NxTcMgrDataToParse triggers a parse, and equality looks only at item, revision and dataset name.
Option Compare Text

Imports VALSALOR.Tools

<Serializable()>
Public Class NxTcMgrIntgrParseIds_cls
    Implements IEquatable(Of NxTcMgrIntgrParseIds_cls)

    ''' <summary>
    ''' NxTcMgr DataToParse
    ''' </summary>
    ''' <remarks></remarks>
    Private NxTcMgrDataToParse_lp As String

    ''' <summary>
    ''' Item name and revision are stored on this object, which ResetToDefaultValues clears in place
    ''' rather than replacing.
    ''' </summary>
    Public Ir As New Ir_cls
    Public DataSetName As String
    Public PHvalueIsItemIdpuid As String
    Public PRHvalueIsRevIdpuid As String
    Public RTvalue As String
    Public ATvalue As String
    Public AUIDvalue As String

    ''' <summary>
    ''' Standart Constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ResetToDefaultValues()
    End Sub

    ''' <summary>
    ''' No reset runs here. Fields are filled only if the setter's comparison sees a change and
    ''' calls Parse.
    ''' </summary>
    Public Sub New(ByRef TCNxIntrDataToParse_p As String)
        NxTcMgrDataToParse = TCNxIntrDataToParse_p
    End Sub

    ''' <summary>
    ''' Reset all values to their default values
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ResetToDefaultValues()
        Ir.ResetToDefaultData()
        DataSetName = ""
        PHvalueIsItemIdpuid = ""
        PRHvalueIsRevIdpuid = ""
        RTvalue = ""
        ATvalue = ""
        AUIDvalue = ""
    End Sub


    Public Property NxTcMgrDataToParse() As String
        Get
            Return NxTcMgrDataToParse_lp
        End Get
        Set(ByVal value As String)
            ' The comparison is case-insensitive, and VB treats Nothing as equal to "". A change
            ' only in letter case therefore stores the new text without reparsing.
            If value <> NxTcMgrDataToParse_lp Then
                Parse(value)
            End If
            NxTcMgrDataToParse_lp = value
        End Set
    End Property

    Public Sub Parse(ByRef TCNxIntrDataToParse_p As String)
        If String.IsNullOrEmpty(TCNxIntrDataToParse_p) Then
            ' An empty or Nothing input clears every parsed field instead of parsing.
            ResetToDefaultValues()
            Exit Sub
        End If

        ' Each key is looked up independently, so the order of the pairs in the input does not
        ' matter.
        Ir.ItemName = StringParamParseValue(TCNxIntrDataToParse_p, "PN=")
        Ir.Rev = StringParamParseValue(TCNxIntrDataToParse_p, "PRN=")
        DataSetName = StringParamParseValue(TCNxIntrDataToParse_p, "AN=")
        PHvalueIsItemIdpuid = StringParamParseValue(TCNxIntrDataToParse_p, "PH=")
        PRHvalueIsRevIdpuid = StringParamParseValue(TCNxIntrDataToParse_p, "PRH=")
        RTvalue = StringParamParseValue(TCNxIntrDataToParse_p, "RT=")
        ATvalue = StringParamParseValue(TCNxIntrDataToParse_p, "AT=")
        AUIDvalue = StringParamParseValue(TCNxIntrDataToParse_p, "AUID=")
    End Sub

    Public Overrides Function ToString() As String
        Return $"DataSource:{NxTcMgrDataToParse}{vbCrLf}ItemId:'{Ir.ItemName}'//RevId:'{Ir.Rev}'//DSName:'{DataSetName}'//PH ItemId.puid:'{PHvalueIsItemIdpuid}'//PRH RevId.puid:'{PRHvalueIsRevIdpuid}'//RT:'{RTvalue}'//AT:'{ATvalue}'//AUID:'{AUIDvalue}'"
    End Function

    ''' <summary>
    ''' Two parses count as equal when item, revision and dataset name match case-insensitively. The
    ''' PH, PRH, RT, AT and AUID values are not compared.
    ''' </summary>
    Public Overloads Function Equals(other As NxTcMgrIntgrParseIds_cls) As Boolean Implements IEquatable(Of NxTcMgrIntgrParseIds_cls).Equals
        Dim result As Boolean = False

        If other.Ir.ItemName = Ir.ItemName And
           other.Ir.Rev = Ir.Rev And
           other.DataSetName = DataSetName Then result = True

        Return result
    End Function

End Class
