' Holds one SAP function result read from XML (a FUNCTION root with PARAMETERS, TABLES and
' process/version attributes) and turns its named tables into dictionaries keyed by SAP key. Each
' table accessor finds its table by name, resolves column positions from that table's HEADER into
' the *_idx fields, then reads each row's VALUE list at those positions. Results are cached in
' per-instance Static locals, guarded by NeedUpdate flags that ResetToDefaultValues sets. Object
' messages are merged into the document, check-out and check-in dictionaries, and an attached
' JobDataObjectsPackage_cls links entries to object data. Option Compare Text makes the =
' comparisons below case-insensitive, while Dictionary keys still use the default case-sensitive
' comparer.
Option Compare Text

Imports VALSALOR.PlmJobManager.JobServer.SAPPLM.SAPPLM_classlib
Imports System.Xml.Serialization

Namespace SAPPLM

  ''' <summary>
  ''' XmlSerializer maps the FUNCTION element onto this class through the public PARAMETERS, TABLES,
  ''' Process and Version members; everything else is derived from TABLES on demand.
  ''' </summary>
  <XmlRoot(ElementName:="FUNCTION")> _
  Public Class DSCData_cls

#Region "--Declarations--"
    ''' <summary>
    ''' Names used to pick a table from TABLES.TABLE by its NAME; under Option Compare Text the
    ''' match ignores case. As get-only properties they are not written back by XmlSerializer.
    ''' </summary>
    Public ReadOnly Property DocumentData_tbl_N As String = "DOCUMENTDATA"
    Public ReadOnly Property AdditionalData_tbl_N As String = "ADDITIONAL_DATA"
    Public ReadOnly Property ObjectMessages_tbl_N As String = "OBJECT_MESSAGES"
    Public ReadOnly Property ProcessMessages_tbl_N As String = "PROCESS_MESSAGES"
    Public ReadOnly Property DocumentExistece_tbl_N As String = "DOCUMENT_EXISTENCE"
    Public ReadOnly Property CheckInDates_tbl_N As String = "CHECKINDATES"
    Public ReadOnly Property DocumentCheckOutInfo_tbl_N As String = "DOCUMENTS_CHECKOUT_INFO"
    Public ReadOnly Property BillOfDocuments_tbl_N As String = "BILL_OF_DOCUMENTS"
#End Region

#Region "--fields_id_declaration--"
#Region "--Document Data--"
    Dim SAPKEY_idx As Integer
    Dim DOC_NUMBER_idx As Integer
    Dim DOC_NUMBER_EXTERNAL_idx As Integer
    Dim DOC_PART_idx As Integer
    Dim DOC_TYPE_idx As Integer
    Dim DOC_VERSION_idx As Integer
    Dim DTYPE_idx As Integer
    Dim USER_idx As Integer
    Dim DESCRIPTION_idx As Integer
    Dim STATUS_idx As Integer
    Dim CREATE_DATE_idx As Integer
    Dim CHECKIN_DATE_idx As Integer
    Dim STORAGE_CATEGORY_idx As Integer
    Dim FILENAME_idx As Integer
    Dim FILE_idx As Integer
    Dim STR_LEVELS_idx As Integer
    Dim STR_COMP_FIRST_LEVEL_idx As Integer
    Dim STR_COMP_FIRST_LEVEL_UNIQUE_idx As Integer
    Dim STR_COMP_COMPONENTS_idx As Integer
    Dim STR_COMP_COMPONENTS_UNIQUE_idx As Integer
    Dim CAD_ENVIRONMENT_idx As Integer
    Dim CAD_VERSION_idx As Integer
    Dim CAD_VERSION_EXT_idx As Integer
#End Region

#Region "--OBJECT_MESSAGES--"
    ''' <summary>
    ''' Positions for OBJECT_MESSAGES; resolved again by each method that reads object messages, so
    ''' they always match the header of the current table.
    ''' </summary>
    Dim OM_SAPKey_idx As Integer
    Dim OM_MessageType_idx As Integer
    Dim OM_MessageKey_idx As Integer
    Dim OM_Message_idx As Integer
#End Region

#Region "--PROCESS_MESSAGES--"
    Dim PM_MessageType_idx As Integer
    Dim PM_MessageKey_idx As Integer
    Dim PM_Message_idx As Integer
#End Region

#Region "--DOCUMENTS_CHECKOUT_INFO--"
    Dim CO_SAPKey_idx As Integer
    Dim CO_COPath_idx As Integer
    Dim CO_AttrFile_idx As Integer
#End Region

#Region "--DOCUMENT_EXISTENCE--"
    Dim DE_SAPKey_idx As Integer
    Dim DE_Exists_idx As Integer
#End Region

#Region "--CHECKINDATES--"
    Dim CID_SAPKey_idx As Integer
    Dim CID_CheckInDate_idx As Integer
#End Region
#End Region

    ''' <summary>
    ''' Both are replaced with empty instances by ResetToDefaultValues, so accessors can call
    ''' TABLES.TABLE.Find without a null check on a freshly built object.
    ''' </summary>
    <XmlElement(ElementName:="PARAMETERS")> _
    Public Property PARAMETERS As PARAMETERS

    <XmlElement(ElementName:="TABLES")> _
    Public Property TABLES As TABLES

    <XmlAttribute(AttributeName:="process")> _
    Public Property Process As String

    <XmlAttribute(AttributeName:="version")> _
    Public Property Version As String

    ''' <summary>
    ''' Optional package used only to fill ObjectData on check-out and check-in entries; it stays
    ''' Nothing unless passed in a constructor or AddJobDataObjectsPackage.
    ''' </summary>
    <XmlIgnore> _
    Dim JobDataObjectsPackage_Obj_lp As JobDataObjectsPackage_cls = Nothing

    ''' <summary>
    ''' True means the next SAPDISAsDict call rebuilds its dictionary instead of returning the
    ''' cached one.
    ''' </summary>
    Dim SAPDISAsDict_NeedUpdate As Boolean

''' <summary>
''' Parameterless constructor used by XmlSerializer, which then sets TABLES and the other public
''' members; the NeedUpdate flags set here make the first accessor calls parse the deserialized
''' tables.
''' </summary>
Public Sub New()
    ResetToDefaultValues()
End Sub

''' <summary>
''' ResetToDefaultValues clears the package field, so the assignment must come after it.
''' </summary>
Public Sub New(ByRef JobDataObjectsPackage_Obj_p As JobDataObjectsPackage_cls)
    ResetToDefaultValues()
    JobDataObjectsPackage_Obj_lp = JobDataObjectsPackage_Obj_p
End Sub

''' <summary>
''' Sets every dictionary flag to True but does not clear the Static dictionaries or touch the
''' process-message caches, which are computed only once per instance.
''' </summary>
Sub ResetToDefaultValues()
  TABLES = New TABLES()
  PARAMETERS = New PARAMETERS()
  JobDataObjectsPackage_Obj_lp = Nothing
  SAPDISAsDict_NeedUpdate = True
  ObjectMessages_NeedUpdate = True
  CheckOutInfoDict_NeedUpdate = True
  CheckInInfoDict_NeedUpdate = True
  DocExistsInfoDict_NeedUpdate = True
End Sub

''' <summary>
''' Builds SAP_DIS objects from the DOCUMENTDATA rows, keyed by SAPKey, and attaches each key's
''' object messages. If the table is absent the flag stays True and an empty dictionary is returned,
''' so a later call tries again.
''' </summary>
Function SAPDISAsDict() As Dictionary(Of String, SAP_DIS)
  ' A Static local in an instance method is kept per instance, so each DSCData_cls has its own
  ' cache.
  Static SAP_DocumentsInfoDict_St As New Dictionary(Of String, SAP_DIS)
  If Not (SAPDISAsDict_NeedUpdate) Then
    Return SAP_DocumentsInfoDict_St
  End If

  If Not Me.TABLES.TABLE.Find(Function(x) x.NAME = DocumentData_tbl_N) Is Nothing Then
    GetIDsFromDocumentDataHeaderNames(Me.TABLES.TABLE.Find(Function(x) x.NAME = DocumentData_tbl_N).HEADER)
    For Each SAP_DIS In Me.TABLES.TABLE.Find(Function(x) x.NAME = DocumentData_tbl_N).ROWS.SAPDIS
      Dim SAP_DocumentsInfoObj_p = New SAP_DIS
      ' Any failure while reading a row, such as an index outside the VALUE list, skips just that
      ' row.
      Try
        SAP_DocumentsInfoObj_p.SAPKey = SAP_DIS.VALUE(SAPKEY_idx).Text
        SAP_DocumentsInfoObj_p.DOC_NUMBER = SAP_DIS.VALUE(DOC_NUMBER_idx).Text
        SAP_DocumentsInfoObj_p.DOC_NUMBER_EXTERNAL = SAP_DIS.VALUE(DOC_NUMBER_EXTERNAL_idx).Text
        SAP_DocumentsInfoObj_p.DOC_PART = SAP_DIS.VALUE(DOC_PART_idx).Text
        SAP_DocumentsInfoObj_p.DOC_TYPE = SAP_DIS.VALUE(DOC_TYPE_idx).Text
        SAP_DocumentsInfoObj_p.DOC_VERSION = SAP_DIS.VALUE(DOC_VERSION_idx).Text
        SAP_DocumentsInfoObj_p.DTYPE = SAP_DIS.VALUE(DTYPE_idx).Text
        SAP_DocumentsInfoObj_p.USER = SAP_DIS.VALUE(USER_idx).Text
        SAP_DocumentsInfoObj_p.DESCRIPTION = SAP_DIS.VALUE(DESCRIPTION_idx).Text
        SAP_DocumentsInfoObj_p.CREATE_DATE = SAP_DIS.VALUE(CREATE_DATE_idx).Text
        SAP_DocumentsInfoObj_p.CHECKIN_DATE = SAP_DIS.VALUE(CHECKIN_DATE_idx).Text
        SAP_DocumentsInfoObj_p.STORAGE_CATEGORY = SAP_DIS.VALUE(STORAGE_CATEGORY_idx).Text
        SAP_DocumentsInfoObj_p.FILENAME = SAP_DIS.VALUE(FILENAME_idx).Text
        SAP_DocumentsInfoObj_p.TYPE = SAP_DIS.VALUE(FILE_idx).Text
        SAP_DocumentsInfoObj_p.LEVELS = SAP_DIS.VALUE(STR_LEVELS_idx).Text
        SAP_DocumentsInfoObj_p.COMP_FIRST_LEVEL = SAP_DIS.VALUE(STR_COMP_FIRST_LEVEL_idx).Text
        SAP_DocumentsInfoObj_p.COMP_FIRST_LEVEL_UNIQUE = SAP_DIS.VALUE(STR_COMP_FIRST_LEVEL_UNIQUE_idx).Text
        SAP_DocumentsInfoObj_p.COMP_COMPONENTS = SAP_DIS.VALUE(STR_COMP_COMPONENTS_idx).Text
        SAP_DocumentsInfoObj_p.COMP_COMPONENTS_UNIQUE = SAP_DIS.VALUE(STR_COMP_COMPONENTS_UNIQUE_idx).Text
        SAP_DocumentsInfoObj_p.CAD_ENVIRONMENT = SAP_DIS.VALUE(CAD_ENVIRONMENT_idx).Text
        SAP_DocumentsInfoObj_p.CAD_VERSION = SAP_DIS.VALUE(CAD_VERSION_idx).Text
        SAP_DocumentsInfoObj_p.CAD_VERSION_EXT = SAP_DIS.VALUE(CAD_VERSION_EXT_idx).Text
        ' Add throws on a repeated SAPKey and the catch drops that row, so the first row with a
        ' key wins; the dictionary is not cleared, so earlier entries also survive a rebuild.
        SAP_DocumentsInfoDict_St.Add(SAP_DocumentsInfoObj_p.SAPKey, SAP_DocumentsInfoObj_p)
      Catch ex As Exception

      End Try

    Next
    ' Only keys already in the document dictionary receive their message list; messages for other
    ' keys are ignored here.
    For Each ObjectMessageEntry In Me.ObjectMessagesAsDict
      If SAP_DocumentsInfoDict_St.ContainsKey(ObjectMessageEntry.Key) Then
        SAP_DocumentsInfoDict_St.Item(ObjectMessageEntry.Key).ObjectMessage = ObjectMessageEntry.Value
      End If
    Next
    SAPDISAsDict_NeedUpdate = False
  End If
  Return SAP_DocumentsInfoDict_St
End Function


''' <summary>
''' Replaces the package without resetting any cache, so it only affects dictionaries built after
''' this call; a check-out or check-in dictionary already cached keeps its earlier ObjectData.
''' </summary>
Sub AddJobDataObjectsPackage(ByRef JobDataObjectsPackage_Obj_p As JobDataObjectsPackage_cls)
  JobDataObjectsPackage_Obj_lp = JobDataObjectsPackage_Obj_p
End Sub


''' <summary>
''' Shared by all instances; used only to log failures while linking ObjectData.
''' </summary>
Private Shared Debug_NLog As NLog.Logger = NLog.LogManager.GetCurrentClassLogger

#Region "--SAP Process message--"
  ''' <summary>
  ''' Reads the first PROCESS_MESSAGES row into one SAP_ProcessMessage, or Nothing when that table
  ''' is absent. The result is computed on the first call and returned unchanged afterwards.
  ''' </summary>
  ReadOnly Property SAP_ProcessMessage As SAP_ProcessMessage
    Get
      Static SAP_ProcessMessageObj_st As SAP_ProcessMessage = Nothing
      Static Update_st As Boolean = True
      If Not (Update_st) Then
        Return SAP_ProcessMessageObj_st
      End If
      If Not Me.TABLES.TABLE.Find(Function(x) x.NAME = ProcessMessages_tbl_N) Is Nothing Then

        SAP_ProcessMessageObj_st = New SAP_ProcessMessage
        GetIDFromProcessMessagesHeaderNames(Me.TABLES.TABLE.Find(Function(x) x.NAME = ProcessMessages_tbl_N).HEADER)

        ' Only row 0 is used; further process-message rows are ignored.
        SAP_ProcessMessageObj_st.Message_Type = Me.TABLES.TABLE.Find(Function(x) x.NAME = ProcessMessages_tbl_N).ROWS.SAPDIS(0).VALUE(PM_MessageType_idx).Text
        SAP_ProcessMessageObj_st.Message_Key = Me.TABLES.TABLE.Find(Function(x) x.NAME = ProcessMessages_tbl_N).ROWS.SAPDIS(0).VALUE(PM_MessageKey_idx).Text
        SAP_ProcessMessageObj_st.Message = Me.TABLES.TABLE.Find(Function(x) x.NAME = ProcessMessages_tbl_N).ROWS.SAPDIS(0).VALUE(PM_Message_idx).Text
      Else
        SAP_ProcessMessageObj_st = Nothing
      End If
      ' Update_st is never set back to True, so ResetToDefaultValues has no effect on this cache.
      Update_st = False
      Return SAP_ProcessMessageObj_st
    End Get
  End Property

  ''' <summary>
  ''' "$" marks a value not yet computed; once built, the text is cached for the instance. For
  ''' Message "Doc locked", an empty Message_Key and Message_Type "E", the result is "SAPMsg:Doc
  ''' locked,SAPMsgKey:UNK,SAPMsgType:E"; with no process message it is "".
  ''' </summary>
  ReadOnly Property SAP_ProcessMessageTxt As String
    Get
      Static ProcessMessageTxt_st As String = "$"
      If ProcessMessageTxt_st = "$" Then
        If Me.SAP_ProcessMessageHasErr Then

          ' These writes change the cached SAP_ProcessMessage itself, so later readers of
          ' SAP_ProcessMessage also see "UNK" in those fields.
          If String.IsNullOrEmpty(Me.SAP_ProcessMessage.Message) Then Me.SAP_ProcessMessage.Message = "UNK"
          If String.IsNullOrEmpty(Me.SAP_ProcessMessage.Message_Key) Then Me.SAP_ProcessMessage.Message_Key = "UNK"
          If String.IsNullOrEmpty(Me.SAP_ProcessMessage.Message_Type) Then Me.SAP_ProcessMessage.Message_Type = "UNK"

          ProcessMessageTxt_st = String.Format("SAPMsg:{0},SAPMsgKey:{1},SAPMsgType:{2}", Me.SAP_ProcessMessage.Message, Me.SAP_ProcessMessage.Message_Key, Me.SAP_ProcessMessage.Message_Type)
        Else
          ProcessMessageTxt_st = ""
        End If
      End If
      Return ProcessMessageTxt_st
    End Get
  End Property

  ''' <summary>
  ''' True whenever a PROCESS_MESSAGES table exists; the message type is not examined.
  ''' </summary>
  ReadOnly Property SAP_ProcessMessageHasErr As Boolean
    Get
      If Me.SAP_ProcessMessage Is Nothing Then
        Return False
      Else
        Return True
      End If
    End Get
  End Property
#End Region


  Dim ObjectMessages_NeedUpdate As Boolean
  ''' <summary>
  ''' Groups OBJECT_MESSAGES rows by SAPKey into SAP_ObjectMessages lists, keeping row order within
  ''' each list. Three rows for key A and one for key B give two entries: A with three messages, B
  ''' with one.
  ''' </summary>
  Function ObjectMessagesAsDict() As Dictionary(Of String, SAP_ObjectMessages)
    Static ObjectMessagesDict_st As New Dictionary(Of String, SAP_ObjectMessages)
    If Not ObjectMessages_NeedUpdate Then
      Return ObjectMessagesDict_st
    End If

    If Not Me.TABLES.TABLE.Find(Function(x) x.NAME = ObjectMessages_tbl_N) Is Nothing Then

      GetIDFromObjectMessagesHeaderNames(Me.TABLES.TABLE.Find(Function(x) x.NAME = ObjectMessages_tbl_N).HEADER)

      For Each SAP_DIS In Me.TABLES.TABLE.Find(Function(x) x.NAME = ObjectMessages_tbl_N).ROWS.SAPDIS
        Dim ObjectMessage As New SAP_ObjectMessage
        ObjectMessage.SAPKey = SAP_DIS.VALUE(OM_SAPKey_idx).Text
        ObjectMessage.Message_Type = SAP_DIS.VALUE(OM_MessageType_idx).Text
        ObjectMessage.Message_Key = SAP_DIS.VALUE(OM_MessageKey_idx).Text
        ObjectMessage.Message = SAP_DIS.VALUE(OM_Message_idx).Text
        Dim ObjectMessagesObj As SAP_ObjectMessages
        ' The first row for a key creates its container; later rows append to the same
        ' MessageList.
        If Not ObjectMessagesDict_st.ContainsKey(ObjectMessage.SAPKey) Then
          ObjectMessagesObj = New SAP_ObjectMessages
          ObjectMessagesDict_st.Add(ObjectMessage.SAPKey, ObjectMessagesObj)
        Else
          ObjectMessagesObj = ObjectMessagesDict_st.Item(ObjectMessage.SAPKey)
        End If
        ObjectMessagesObj.MessageList.Add(ObjectMessage)
      Next

      ' Set only when the table exists; without it an empty dictionary is returned and the next
      ' call checks again.
      ObjectMessages_NeedUpdate = False
    End If
    Return ObjectMessagesDict_st
  End Function

#Region "--CheckOutInfo--"
  ''' <summary>
  ''' this function will return an empty dictionary in case of no document is checked out but information is available in other tables 
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Dim CheckOutInfoDict_NeedUpdate As Boolean
  ''' <summary>
  ''' Builds CheckOutInfo entries from DOCUMENTS_CHECKOUT_INFO, adds entries for any key that only
  ''' has object messages, then links ObjectData through ObjectPuid_SAP_Key_map. Without the
  ''' check-out table the flag stays True, so each call clears and rebuilds.
  ''' </summary>
  Function CheckOutInfoDict() As Dictionary(Of String, CheckOutInfo)
    Static SAP_CheckOutInfoDict_St As New Dictionary(Of String, CheckOutInfo)

    If Not CheckOutInfoDict_NeedUpdate Then
      Return SAP_CheckOutInfoDict_St
    End If

    ' Unlike the other caches this one is emptied before each rebuild.
    SAP_CheckOutInfoDict_St.Clear()
    If Not Me.TABLES.TABLE.Find(Function(x) x.NAME = DocumentCheckOutInfo_tbl_N) Is Nothing Then
      GetIDsFromCheckOutHeaderNames(Me.TABLES.TABLE.Find(Function(x) x.NAME = DocumentCheckOutInfo_tbl_N).HEADER)
      For Each SAP_DIS In Me.TABLES.TABLE.Find(Function(x) x.NAME = DocumentCheckOutInfo_tbl_N).ROWS.SAPDIS
        Dim SAP_CheckOutInfo_Obj_p = New CheckOutInfo
        SAP_CheckOutInfo_Obj_p.SAPKey = SAP_DIS.VALUE(CO_SAPKey_idx).Text
        SAP_CheckOutInfo_Obj_p.CheckOutPath = SAP_DIS.VALUE(CO_COPath_idx).Text
        SAP_CheckOutInfo_Obj_p.Attribute_File = SAP_DIS.VALUE(CO_AttrFile_idx).Text
        ' The first row for a SAPKey wins; later duplicates are skipped.
        If Not SAP_CheckOutInfoDict_St.ContainsKey(SAP_CheckOutInfo_Obj_p.SAPKey) Then
          SAP_CheckOutInfoDict_St.Add(SAP_CheckOutInfo_Obj_p.SAPKey, SAP_CheckOutInfo_Obj_p)
        End If


      Next
      CheckOutInfoDict_NeedUpdate = False

    End If

    'get errors from object message if exists
    If Not Me.TABLES.TABLE.Find(Function(x) x.NAME = ObjectMessages_tbl_N) Is Nothing Then
      ' A key with messages but no check-out row gets a new CheckOutInfo whose SAPKey field is
      ' left unset; the key is only in the dictionary key.
      GetIDFromObjectMessagesHeaderNames(Me.TABLES.TABLE.Find(Function(x) x.NAME = ObjectMessages_tbl_N).HEADER)
      For Each ObjectMessageEntry In Me.ObjectMessagesAsDict
        If Not SAP_CheckOutInfoDict_St.ContainsKey(ObjectMessageEntry.Key) Then
          SAP_CheckOutInfoDict_St.Add(ObjectMessageEntry.Key, New CheckOutInfo)
        End If
        SAP_CheckOutInfoDict_St.Item(ObjectMessageEntry.Key).ObjectMessage = ObjectMessageEntry.Value
      Next
    End If


    ' ObjectData gets the first package object whose ObjectPuid maps to the key, or Nothing if
    ' none does. An exception inside the match, such as a Nothing ObjectPuid reaching Split, is
    ' logged and leaves that entry's ObjectData unchanged.
    If Not JobDataObjectsPackage_Obj_lp Is Nothing Then

      For Each CheckOutInfoEntry In SAP_CheckOutInfoDict_St
        Try
          CheckOutInfoEntry.Value.ObjectData = JobDataObjectsPackage_Obj_lp.ObjectDataSet_Obj.Values.FirstOrDefault(Function(x) ObjectPuid_SAP_Key_map(x.ObjectPuid, CheckOutInfoEntry.Key))
        Catch ex As Exception
          Debug_NLog.Debug(ex.Message)
        End Try
      Next
    End If

    Return SAP_CheckOutInfoDict_St
  End Function

#End Region

#Region "--DocExists--"
  ''' <summary>
  ''' return a dictionary of existance information
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Dim DocExistsInfoDict_NeedUpdate As Boolean
  ''' <summary>
  ''' Maps each DOCUMENT_EXISTENCE row to an ExistenceInfo keyed by SAPKey, then adds check-in times
  ''' from CHECKINDATES. The dictionary is not cleared; the first row per key wins.
  ''' </summary>
  Function DocExistsAsDict() As Dictionary(Of String, ExistenceInfo)
    Static SAP_DocExistsDataDict_St As New Dictionary(Of String, ExistenceInfo)
    If Not DocExistsInfoDict_NeedUpdate Then
      Return SAP_DocExistsDataDict_St
    End If
    'create existance dictionary 
    Dim ExistenceInfo_Obj As ExistenceInfo
    If Not Me.TABLES.TABLE.Find(Function(x) x.NAME = DocumentExistece_tbl_N) Is Nothing Then

      GetIDsFromDocumentExistenceHeaderNames(Me.TABLES.TABLE.Find(Function(x) x.NAME = DocumentExistece_tbl_N).HEADER)

      For Each DEX_DIS In Me.TABLES.TABLE.Find(Function(x) x.NAME = DocumentExistece_tbl_N).ROWS.SAPDIS
        ExistenceInfo_Obj = New ExistenceInfo
        ExistenceInfo_Obj.SAPKey = DEX_DIS.VALUE(DE_SAPKey_idx).Text
        ' Any non-empty text in the EXISTS column counts as existing; only empty or missing text
        ' gives False.
        If String.IsNullOrEmpty(DEX_DIS.VALUE(DE_Exists_idx).Text) Then
          ExistenceInfo_Obj.Exists = False
        Else
          ExistenceInfo_Obj.Exists = True
        End If

        If Not SAP_DocExistsDataDict_St.ContainsKey(ExistenceInfo_Obj.SAPKey) Then
          SAP_DocExistsDataDict_St.Add(ExistenceInfo_Obj.SAPKey, ExistenceInfo_Obj)
        End If
      Next
      DocExistsInfoDict_NeedUpdate = False
    End If

    
    ' Only keys already taken from DOCUMENT_EXISTENCE get a date; when that table is absent the
    ' dictionary is empty and this loop changes nothing.
    If Not Me.TABLES.TABLE.Find(Function(x) x.NAME = CheckInDates_tbl_N) Is Nothing Then


      GetIDsFromCheckInDatesHeaderNames(Me.TABLES.TABLE.Find(Function(x) x.NAME = CheckInDates_tbl_N).HEADER)
      For Each CIDT_DIS In Me.TABLES.TABLE.Find(Function(x) x.NAME = CheckInDates_tbl_N).ROWS.SAPDIS

        Dim SAPKEY As String = CIDT_DIS.VALUE(CID_SAPKey_idx).Text
        Dim CheckInDate As String = CIDT_DIS.VALUE(CID_CheckInDate_idx).Text

        If SAP_DocExistsDataDict_St.ContainsKey(SAPKEY) Then
          Try
            ' The text must be exactly 14 digits: four for the year, then two each for month, day,
            ' hour, minute and second.
            SAP_DocExistsDataDict_St.Item(SAPKEY).CheckInDate = DateTime.ParseExact(CheckInDate, "yyyyMMddHHmmss", System.Globalization.DateTimeFormatInfo.InvariantInfo)
          Catch ex As Exception
            ' An empty or unparsable date gets this fixed value instead of an exception.
            SAP_DocExistsDataDict_St.Item(SAPKEY).CheckInDate = #1/1/1900# ' 1-1-1900
          End Try
        End If
      Next
    End If
    
    Return SAP_DocExistsDataDict_St
  End Function

#End Region

  ''' <summary>
  ''' true if the map true ,if at least one of them is empty then false
  ''' </summary>
  ''' <param name="ObjectPuid_p"></param>
  ''' <param name="SAPKey_p"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Shared Function ObjectPuid_SAP_Key_map(ObjectPuid_p As String, SAPKey_p As String) As Boolean
    'chack if equal string
    If ObjectPuid_p = SAPKey_p Then Return True
    ' Split on "/". With a limit of 3, the last part keeps the rest of the string; for example,
    ' "/S/A/B/K" gives "S", "A", "B/K".
    Dim ObjectPuid_p_Array As String() = ObjectPuid_p.Split(New String() {"/"}, 3, System.StringSplitOptions.RemoveEmptyEntries)
    ' A Nothing argument that does not compare equal above makes Split throw; CheckOutInfoDict
    ' catches that per entry.
    Dim SAPKey_p_Array As String() = SAPKey_p.Split(New String() {"/"}, 3, System.StringSplitOptions.RemoveEmptyEntries)
    'check if at least two levels if yes check if last level identical then it the key is identical 
    If ObjectPuid_p_Array.Count > 1 And SAPKey_p_Array.Count > 1 Then 'src: /VALSALOR(ProgramName)/ActivePlant/SAPKEY 
      ' Both sides need at least two parts; then the first parts and the last parts must match,
      ' and any middle part is ignored. "/S/P1/K1" and "/S/P2/K1" match, "S/K" matches "/S/P/K",
      ' but "/S/A/B/K" (last part "B/K") does not match "/S/X/K".
      If ObjectPuid_p_Array(0) = SAPKey_p_Array(0) Then 'check if same server
        If ObjectPuid_p_Array(ObjectPuid_p_Array.Count - 1) = SAPKey_p_Array(SAPKey_p_Array.Count - 1) Then 'check if same key
          Return True
        End If
      End If
    End If

    ' Also reached when either side has fewer than two parts, such as "K1" against "/S/P/K1".
    Return False

  End Function

  ''' <summary>
  ''' True makes the next CheckInInfoDict call rebuild. It is cleared only when OBJECT_MESSAGES
  ''' exists; after that, later calls return the cached dictionary and ignore their key list.
  ''' </summary>
  Dim CheckInInfoDict_NeedUpdate As Boolean

  ''' <summary>
  ''' create CheckInInfo_Obj for all objects in the list and attach error messages if exists 
  ''' </summary>
  ''' <param name="CI_ObjectsSAPKey_p"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Function CheckInInfoDict(CI_ObjectsSAPKey_p As List(Of String)) As Dictionary(Of String, CheckInInfo)
    ' Builds one CheckInInfo per distinct key in the list, adds entries for keys that only have
    ' object messages, and links ObjectData by exact ObjectPuid equality rather than
    ' ObjectPuid_SAP_Key_map.
    Static Dict_St As New Dictionary(Of String, CheckInInfo)
    If Not CheckInInfoDict_NeedUpdate Then
      Return Dict_St
    End If
    Dict_St.Clear()
    For Each ObjectSAPKey_p In CI_ObjectsSAPKey_p
      Dim CheckInInfoObj_p As New CheckInInfo
      CheckInInfoObj_p.SAPKey = ObjectSAPKey_p
      ' Repeated keys in the input list produce a single entry.
      If Not Dict_St.ContainsKey(CheckInInfoObj_p.SAPKey) Then
        Dict_St.Add(CheckInInfoObj_p.SAPKey, CheckInInfoObj_p)
      End If
    Next

    'get errors from object message if exists
    If Not Me.TABLES.TABLE.Find(Function(x) x.NAME = ObjectMessages_tbl_N) Is Nothing Then
      GetIDFromObjectMessagesHeaderNames(Me.TABLES.TABLE.Find(Function(x) x.NAME = ObjectMessages_tbl_N).HEADER)
      For Each ObjectMessageEntry In Me.ObjectMessagesAsDict
        If Not Dict_St.ContainsKey(ObjectMessageEntry.Key) Then
          Dict_St.Add(ObjectMessageEntry.Key, New CheckInInfo)
        End If
        Dict_St.Item(ObjectMessageEntry.Key).ObjectMessage = ObjectMessageEntry.Value
      Next
      CheckInInfoDict_NeedUpdate = False
    End If
    If Not JobDataObjectsPackage_Obj_lp Is Nothing Then
      For Each CheckInInfoEntry In Dict_St
        Try
          ' Under Option Compare Text this equality ignores case, while the dictionary lookups
          ' above do not.
          CheckInInfoEntry.Value.ObjectData = JobDataObjectsPackage_Obj_lp.ObjectDataSet_Obj.Values.FirstOrDefault(Function(x) x.ObjectPuid = CheckInInfoEntry.Key)
        Catch ex As Exception
          Debug_NLog.Debug(ex.Message)
        End Try
      Next
    End If

    Return Dict_St
  End Function
#Region "--fields_id_definitions--"

#Region "--DOCUMENTS_CHECKOUT_INFO Table--"

  ''' <summary>
  ''' get the name type like SAPKEY, ATTRIBUTE_FILE and Checkout path in an efficient way 
  ''' </summary>
  ''' <param name="SAP_Header_Obj_p"></param>
  ''' <remarks></remarks>
  Private Sub GetIDsFromCheckOutHeaderNames(SAP_Header_Obj_p As HEADER)
    ' Each header lookup calls Find by column name; a missing name returns Nothing and .Idx then
    ' throws. The catch stops at the first missing name, so it and every later index keep their
    ' previous values.
    Try
      CO_SAPKey_idx = SAP_Header_Obj_p.NAME.Find(Function(c As NAME) c.Text = "SAPKEY").Idx
      CO_COPath_idx = SAP_Header_Obj_p.NAME.Find(Function(c As NAME) c.Text = "CHECKOUTPATH").Idx
      CO_AttrFile_idx = SAP_Header_Obj_p.NAME.Find(Function(c As NAME) c.Text = "ATTRIBUTE_FILE").Idx
    Catch
      Exit Sub
    End Try
  End Sub
#End Region

#Region "--DOCUMENTS_EXISTENCE Table--"

  ''' <summary>
  ''' get the name type like SAPKEY and EXISTS from the table in an efficient way 
  ''' </summary>
  ''' <param name="SAP_Header_Obj_p"></param>
  ''' <remarks></remarks>
  Private Sub GetIDsFromDocumentExistenceHeaderNames(SAP_Header_Obj_p As HEADER)
    ' The SAPKEY and EXISTS columns; if SAPKEY is missing, EXISTS keeps its previous position too.
    Try
      DE_SAPKey_idx = SAP_Header_Obj_p.NAME.Find(Function(c As NAME) c.Text = "SAPKEY").Idx
      DE_Exists_idx = SAP_Header_Obj_p.NAME.Find(Function(c As NAME) c.Text = "EXISTS").Idx
    Catch ex As Exception
      Exit Sub
    End Try
  End Sub
#End Region

#Region "--CHECKINDATES Table--"

  ''' <summary>
  ''' get the name type like SAPKEY and CHECKINDATE from the table in an efficient way 
  ''' </summary>
  ''' <param name="SAP_Header_Obj_p"></param>
  ''' <remarks></remarks>
  Private Sub GetIDsFromCheckInDatesHeaderNames(SAP_Header_Obj_p As HEADER)
    ' Resolved on every DocExistsAsDict rebuild, before the CHECKINDATES rows are read.
    Try
      CID_SAPKey_idx = SAP_Header_Obj_p.NAME.Find(Function(c As NAME) c.Text = "SAPKEY").Idx
      CID_CheckInDate_idx = SAP_Header_Obj_p.NAME.Find(Function(c As NAME) c.Text = "CHECKINDATE").Idx
    Catch ex As Exception
      Exit Sub
    End Try
  End Sub
#End Region

#Region "--PROCESS_MESSAGES Table--"

  ''' <summary>
  ''' get the name type for PROCESS_MESSAGES  
  ''' </summary>
  ''' <param name="SAP_Header_Obj_p"></param>
  ''' <remarks></remarks>
  Private Sub GetIDFromProcessMessagesHeaderNames(SAP_Header_Obj_p As HEADER)
    ' Needs MESSAGE_TYPE first; if it is absent, MESSAGE_KEY and MESSAGE keep their previous
    ' positions.
    Try
      PM_MessageType_idx = SAP_Header_Obj_p.NAME.Find(Function(c As NAME) c.Text = "MESSAGE_TYPE").Idx
      PM_MessageKey_idx = SAP_Header_Obj_p.NAME.Find(Function(c As NAME) c.Text = "MESSAGE_KEY").Idx
      PM_Message_idx = SAP_Header_Obj_p.NAME.Find(Function(c As NAME) c.Text = "MESSAGE").Idx
    Catch ex As Exception
      Exit Sub
    End Try
  End Sub
#End Region

#Region "--OBJECT_MESSAGES Table--"

  ''' <summary>
  ''' get the name type for OBJECT_MESSAGES  
  ''' </summary>
  ''' <param name="SAP_Header_Obj_p"></param>
  ''' <remarks></remarks>
  Private Sub GetIDFromObjectMessagesHeaderNames(SAP_Header_Obj_p As HEADER)
    ' Called by every reader of OBJECT_MESSAGES before ObjectMessagesAsDict, so the positions
    ' always come from the current header.
    Try
      OM_SAPKey_idx = SAP_Header_Obj_p.NAME.Find(Function(c As NAME) c.Text = "SAPKEY").Idx
      OM_MessageType_idx = SAP_Header_Obj_p.NAME.Find(Function(c As NAME) c.Text = "MESSAGE_TYPE").Idx
      OM_MessageKey_idx = SAP_Header_Obj_p.NAME.Find(Function(c As NAME) c.Text = "MESSAGE_KEY").Idx
      OM_Message_idx = SAP_Header_Obj_p.NAME.Find(Function(c As NAME) c.Text = "MESSAGE").Idx
    Catch ex As Exception
      Exit Sub
    End Try
  End Sub
#End Region

#Region "--DOCUMENTDATA Table--"
  ''' <summary>
  ''' get the name type for SAPKEY, DOC_NUMBER, DOC_PART, DOC_TYPE, DOC_VERSION, DTYPE, USER, DESCRIPTION, STATUS and CREATE_DATE 
  ''' </summary>
  ''' <param name="SAP_Header_Obj_p"></param>
  ''' <remarks></remarks>
  Private Sub GetIDsFromDocumentDataHeaderNames(SAP_Header_Obj_p As HEADER)

    ' Twenty-three columns are resolved in this order; a missing early name such as DOC_PART
    ' leaves it and all later columns at their previous positions, and row reads then fetch
    ' whatever text sits there.
    Try
      SAPKEY_idx = SAP_Header_Obj_p.NAME.Find(Function(c As NAME) c.Text = "SAPKEY").Idx
      DOC_NUMBER_idx = SAP_Header_Obj_p.NAME.Find(Function(c As NAME) c.Text = "DOC_NUMBER").Idx
      DOC_NUMBER_EXTERNAL_idx = SAP_Header_Obj_p.NAME.Find(Function(c As NAME) c.Text = "DOC_NUMBER_EXTERNAL").Idx
      DOC_PART_idx = SAP_Header_Obj_p.NAME.Find(Function(c As NAME) c.Text = "DOC_PART").Idx
      DOC_TYPE_idx = SAP_Header_Obj_p.NAME.Find(Function(c As NAME) c.Text = "DOC_TYPE").Idx
      DOC_VERSION_idx = SAP_Header_Obj_p.NAME.Find(Function(c As NAME) c.Text = "DOC_VERSION").Idx
      DTYPE_idx = SAP_Header_Obj_p.NAME.Find(Function(c As NAME) c.Text = "DTYPE").Idx
      USER_idx = SAP_Header_Obj_p.NAME.Find(Function(c As NAME) c.Text = "USER").Idx
      DESCRIPTION_idx = SAP_Header_Obj_p.NAME.Find(Function(c As NAME) c.Text = "DESCRIPTION").Idx
      STATUS_idx = SAP_Header_Obj_p.NAME.Find(Function(c As NAME) c.Text = "STATUS").Idx
      CREATE_DATE_idx = SAP_Header_Obj_p.NAME.Find(Function(c As NAME) c.Text = "CREATE_DATE").Idx
      CHECKIN_DATE_idx = SAP_Header_Obj_p.NAME.Find(Function(c As NAME) c.Text = "CHECKIN_DATE").Idx
      STORAGE_CATEGORY_idx = SAP_Header_Obj_p.NAME.Find(Function(c As NAME) c.Text = "STORAGE_CATEGORY").Idx
      FILENAME_idx = SAP_Header_Obj_p.NAME.Find(Function(c As NAME) c.Text = "FILENAME").Idx
      ' The header column is named TYPE; SAPDISAsDict stores it in the SAP_DIS TYPE property.
      FILE_idx = SAP_Header_Obj_p.NAME.Find(Function(c As NAME) c.Text = "TYPE").Idx
      STR_LEVELS_idx = SAP_Header_Obj_p.NAME.Find(Function(c As NAME) c.Text = "STR_LEVELS").Idx
      STR_COMP_FIRST_LEVEL_idx = SAP_Header_Obj_p.NAME.Find(Function(c As NAME) c.Text = "STR_COMP_FIRST_LEVEL").Idx
      STR_COMP_FIRST_LEVEL_UNIQUE_idx = SAP_Header_Obj_p.NAME.Find(Function(c As NAME) c.Text = "STR_COMP_FIRST_LEVEL_UNIQUE").Idx
      STR_COMP_COMPONENTS_idx = SAP_Header_Obj_p.NAME.Find(Function(c As NAME) c.Text = "STR_COMP_COMPONENTS").Idx
      STR_COMP_COMPONENTS_UNIQUE_idx = SAP_Header_Obj_p.NAME.Find(Function(c As NAME) c.Text = "STR_COMP_COMPONENTS_UNIQUE").Idx
      CAD_ENVIRONMENT_idx = SAP_Header_Obj_p.NAME.Find(Function(c As NAME) c.Text = "CAD_ENVIRONMENT").Idx
      CAD_VERSION_idx = SAP_Header_Obj_p.NAME.Find(Function(c As NAME) c.Text = "CAD_VERSION").Idx
      CAD_VERSION_EXT_idx = SAP_Header_Obj_p.NAME.Find(Function(c As NAME) c.Text = "CAD_VERSION_EXT").Idx

    Catch ex As Exception
      Exit Sub
    End Try

  End Sub
#End Region
#End Region

End Class
End Namespace
