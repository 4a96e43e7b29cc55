''' <summary>
''' Holds a set of UGII_ version strings, each empty by default, and derives display forms from
''' them: the full version without its leading v, a product-and-version label, a label that adds the
''' minor version, and a detail part cut from the full description. Instances are serializable, and
''' CopyData copies every settable value from another instance. NXVersionInfo_Tests only fills one
''' instance with sample values.
''' </summary>
<Serializable()>
Public Class NXVersionInfo_cls

#Region "New"

    Sub New()

        ' Starting from empty strings keeps the derived properties, which call TrimStart, ToUpper
        ' and Contains on these values, from failing on Nothing.
        ResetToDefaultValues()
    End Sub

    Public Sub ResetToDefaultValues()
        Me.UGII_FULL_VERSION = ""
        Me.UGII_FULL_VERSION_AllDetails = ""
        Me.UGII_MAJOR_VERSION = ""
        Me.UGII_MINOR_VERSION = ""
        Me.UGII_PRODUCT_NAME = ""
        Me.UGII_SUBMINOR_VERSION = ""
        Me.UGII_VERSION = ""


    End Sub

    ''' <summary>
    ''' A Nothing argument throws at the first read. The derived properties need no copying because
    ''' they are computed on each read.
    ''' </summary>
    Public Sub CopyData(ByRef NXVersionInfo_Obj_p As NXVersionInfo_cls)
        With NXVersionInfo_Obj_p
            Me.UGII_FULL_VERSION = .UGII_FULL_VERSION
            Me.UGII_FULL_VERSION_AllDetails = .UGII_FULL_VERSION_AllDetails
            Me.UGII_MAJOR_VERSION = .UGII_MAJOR_VERSION
            Me.UGII_MINOR_VERSION = .UGII_MINOR_VERSION
            Me.UGII_PRODUCT_NAME = .UGII_PRODUCT_NAME
            Me.UGII_SUBMINOR_VERSION = .UGII_SUBMINOR_VERSION
            Me.UGII_VERSION = .UGII_VERSION
        End With
    End Sub

#End Region

#Region "Property"

    Public Property UGII_PRODUCT_NAME As String
    Public Property UGII_VERSION As String
    Public Property UGII_FULL_VERSION As String
    Public ReadOnly Property UGII_FULL_VERSION_NoV As String
        Get
            Return UGII_FULL_VERSION.TrimStart("v"c, "V"c)
        End Get
    End Property

    Public Property UGII_FULL_VERSION_AllDetails As String
    Public Property UGII_MAJOR_VERSION As String
    Public Property UGII_MINOR_VERSION As String
    Public Property UGII_SUBMINOR_VERSION As String

    Public ReadOnly Property NX_VERSION As String
        Get
            ' For example, product "NX" and version "v10" give "NX V10".
            NX_VERSION = String.Format("{0} {1}", UGII_PRODUCT_NAME, UGII_VERSION.ToUpper)
        End Get
    End Property
    Public ReadOnly Property NX_VERSION_forSAPECTR As String
        Get
            ' For example, "NX", "v10" and minor "0" give "NX V10.0".
            NX_VERSION_forSAPECTR = String.Format("{0} {1}.{2}", UGII_PRODUCT_NAME, UGII_VERSION.ToUpper, UGII_MINOR_VERSION) ' als beispiel 9.0
        End Get
    End Property

    Public ReadOnly Property UGII_FULL_VERSION_Detail As String
        Get
            ' A Static local in an instance property is kept per instance between calls. So when
            ' AllDetails does not contain the version, the last detail found is returned instead
            ' of an empty string.
            Static FullVersionDetail_lp As String = ""
            If Me.UGII_FULL_VERSION_AllDetails.Contains(UGII_FULL_VERSION_NoV) Then
                FullVersionDetail_lp = Tools.JF_ToolsString.StringFindNextWordBetweenWord(Me.UGII_FULL_VERSION_AllDetails, Me.UGII_FULL_VERSION_NoV, ".", 1, 0, "").Trim
            End If
            Return FullVersionDetail_lp
        End Get
    End Property


#End Region

#Region "Methods"

    Public Overrides Function ToString() As String
        ' Reading UGII_FULL_VERSION_Detail here can update its stored value.
        Return String.Format("[UGII_FULL_VERSION:{0}][Det.All:{1}][Det.Ver:{2}]", UGII_FULL_VERSION, UGII_FULL_VERSION_AllDetails, UGII_FULL_VERSION_Detail)

    End Function

#End Region


End Class

Public Class NXVersionInfo_Tests

    Public Shared Sub RunTest()

        Dim NXVersionInfo_bo As New NXVersionInfo_cls
        NXVersionInfo_bo.UGII_FULL_VERSION_AllDetails = "NX 10.0.3.5 MP4 Revised, 08Aug16.  See Hotfix letter for detailed list of fixes."
        NXVersionInfo_bo.UGII_FULL_VERSION = "v10.0.3.5"
        NXVersionInfo_bo.UGII_FULL_VERSION_AllDetails = "NX 10.0.3.5 MP4 Revised, 08Aug16  See Hotfix letter for detailed list of fixes."
        NXVersionInfo_bo.UGII_FULL_VERSION = "v10.0.3.5"

    End Sub

End Class
