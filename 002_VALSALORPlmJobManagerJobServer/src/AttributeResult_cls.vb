''' <summary>
''' this is a class for Attribute result
''' this class is used to handle recieved attributes and attributecahnges in notification
''' </summary>
''' <remarks></remarks>
Public Class AttributeResult_cls

    ''' <summary>
    ''' creates a new attribute result
    ''' </summary>
    ''' <param name="ObjectDataObj_p">RECEIEVED ObjectData_X</param>
    ''' <param name="AttributeTitle_p">RECEIEVED AttributeTitle</param>
    ''' <param name="ValuePre_p">RECEIEVED attrValue or attrValueBefore</param>
    ''' <param name="ValuePost_p">RECEIEVED attrValueAfter</param>
    ''' <remarks></remarks>
    Public Sub New(ObjectDataObj_p As ObjectData_cls, AttributeTitle_p As String, ValuePre_p As String, ValuePost_p As String)
        'save some infos
        ObjectDataObj = ObjectDataObj_p
        ' Passing Nothing here replaces the "" defaults of the properties, so readers of
        ' AttributeTitle, ValuePre and ValuePost must still allow Nothing.
        AttributeTitle = AttributeTitle_p
        ' For a plain received attribute only ValuePre carries data; ValuePost keeps whatever the
        ' caller passed.
        ValuePre = ValuePre_p
        ValuePost = ValuePost_p
    End Sub

    ''' <summary>
    ''' the ObjectData_cls that belongs to the attribute
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ObjectDataObj As ObjectData_cls

    ''' <summary>
    ''' Attribute Title
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property AttributeTitle As String = ""

    ''' <summary>
    ''' value pre...attrValue or attrValueBefore
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ValuePre As String = ""

    ''' <summary>
    ''' value post attrValueAfter
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ValuePost As String = ""


End Class
