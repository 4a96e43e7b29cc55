Imports System.Xml.Linq
Imports VALSALOR.PlmJobManager.JobServer
Imports VALSALOR.PlmJobManager.JobServer.SAPPLM
Imports VALSALOR.Tools
Imports Xunit

''' <summary>
''' SAP PLM requests and replies as XML, and the SAP system settings.
''' </summary>
Public Class SapPlmTests

    ''' <summary>
    ''' A request as one line: "process|NAME=VALUE|TABLE(col,col)[v,v][v,v]". Checks on the way that
    ''' each column's and each value's idx is its position.
    ''' </summary>
    Private Shared Function Render(xml As String) As String
        ' Render checks the envelope first: the root must be FUNCTION with version "1", and the
        ' process attribute minus its fixed prefix gives the function name, e.g.
        ' "...PlmServiceFunctionDocCheckout" gives "DocCheckout".
        Dim root = XDocument.Parse(xml).Root
        Assert.Equal("FUNCTION", root.Name.LocalName)
        Assert.Equal("1", root.@version)
        Dim parts As New List(Of String) From {root.@process.Replace("addplm.proc.service.PlmServiceFunction", "")}
        parts.AddRange(root.<PARAMETERS>.<PARAMETER>.Select(Function(p) p.<NAME>.Value & "=" & p.<VALUE>.Value))
        ' Tables follow the parameters in document order, each as NAME(header names) followed by
        ' one bracketed group per SAPDIS row, so a table with no rows renders as just its name and
        ' header.
        For Each table In root.<TABLES>.<TABLE>
            Dim text = table.<NAME>.Value & "(" & String.Join(",", Positioned(table.<HEADER>.<NAME>)) & ")"
            For Each row In table.<ROWS>.<SAPDIS>
                text &= "[" & String.Join(",", Positioned(row.<VALUE>)) & "]"
            Next
            parts.Add(text)
        Next
        Return String.Join("|", parts)
    End Function

    ''' <summary>
    ''' ToList runs the selector at once, so every idx check has run before the values are joined; a
    ''' cell whose idx differs from its position fails the test.
    ''' </summary>
    Private Shared Function Positioned(cells As IEnumerable(Of XElement)) As IEnumerable(Of String)
        Return cells.Select(Function(c, i)
                                Assert.Equal(i.ToString, c.@idx)
                                Return c.Value
                            End Function).ToList
    End Function

    <Fact>
    Public Sub Requests_BuiltForTheirInput()
        Dim keys = New List(Of String) From {"K1", "K2"}
        ' The selection value list gives one SELECTION_RANGE row per value, each paired with the
        ' field name, and the paging start is fourteen zeros.
        Assert.Equal("DocumentMetaDataSelect|PAGING_START_FROM=00000000000000|PAGING_PREFERRED_BLOCK_SIZE=100|SELECTION_RANGE(FIELD_NAME,FIELD_VALUE)[DTYPE,MM01][DTYPE,NM01]|ADDITIONAL_DATA(FIELD_KEY)[DIR_CLS:PLM_NUMBER]",
                     Render(Request_cls.MetaDataSelect(100, "DTYPE", New List(Of String) From {"MM01", "NM01"}, "DIR_CLS:PLM_NUMBER")))
        Assert.Equal("DocumentMetaDataGet|DOCUMENTS(SAPKEY)[K1][K2]", Render(Request_cls.MetaDataGet(keys)))
        Assert.Equal("DocExistsCheck|GET_CHECKINDATES=X|DOCUMENTS(SAPKEY)[K1][K2]", Render(Request_cls.ExistsCheck(True, keys)))
        Assert.Equal("DocCheckout|CHECKOUT_SET=X|GET_ATTRIBUTES=X|ALLOWED_DOC_STATUS(STATUS,OPTION)[fr,I][wip,I][ob,E]|DOCUMENTS_CHECKOUT(SAPKEY,CHECKOUTDIR,COMP_CACHEDIR)[K1,C:\co,C:\cache][K2,C:\co,C:\cache]",
                     Render(Request_cls.SAPCheckOutCommandGen(True, keys, "C:\co", "C:\cache", True, "FR;WIP!NOT!ob")))
        Assert.Equal("DocCheckoutCancel|DOCUMENTS(SAPKEY)[K1][K2]", Render(CStr(Request_cls.CancelCheckOut(keys))))
        Assert.Equal("ComponentsRead|DOCUMENTS(SAPKEY)[K1]", Render(CStr(Request_cls.ReadComponents("K1"))))

        ' Check-in: m3d rows first, then the other types by name; within a type by AP level, then
        ' by components.
        Dim ci = Function(key As String, type As String, apLevel As Integer, components As Integer) New SAPObjectForCI_cls With {.SAPKey = key, .Filepath = "C:\ci\" & key & ".prt", .App_Version = "NX12", .App_Version_Ext = "1899", .ObjectType = type, .APLevel = apLevel, .Components = components}
        ' Expected check-in order K1, K3, K4, K2, K5: m3d rows first, whatever their case (K4 is
        ' "M3D"); among them AP level 0 (K1, K3) comes before 1 (K4), and K1 with 2 components
        ' before K3 with 7; then "asm" (K2) before "DRW" (K5).
        Dim objects As New List(Of SAPObjectForCI_cls) From {ci("K5", "DRW", 0, 0), ci("K4", "M3D", 1, 0), ci("K3", "m3d", 0, 7), ci("K2", "asm", 0, 0), ci("K1", "m3d", 0, 2)}
        Dim extraParameters As New PARAMETERS
        extraParameters.PARAMETER.Add(New PARAMETER With {.NAME = "PLANT", .VALUE = "0001"})
        Dim extraTable As New TABLE With {.NAME = "EXTRA"}
        extraTable.HEADER.NAME.Add(New NAME With {.Text = "FIELD_KEY", .Idx = 0})
        ' The True flag gives IGNORE_CHECKS=X; extra parameters follow the built ones, extra
        ' tables come before ALLOWED_DOC_STATUS, and the EXTRA table with no rows keeps its
        ' header.
        Assert.Equal("DocCheckin|IGNORE_CHECKS=X|PLANT=0001|EXTRA(FIELD_KEY)|ALLOWED_DOC_STATUS(STATUS,OPTION)[wip,I]|DOCUMENTS_CHECKIN(SAPKEY,FILENAME,CAD_VERSION,CAD_VERSION_EXT)[K1,C:\ci\K1.prt,NX12,1899][K3,C:\ci\K3.prt,NX12,1899][K4,C:\ci\K4.prt,NX12,1899][K2,C:\ci\K2.prt,NX12,1899][K5,C:\ci\K5.prt,NX12,1899]",
                     Render(Request_cls.SAPCheckIn(True, objects, extraParameters, New List(Of TABLE) From {extraTable}, "wip")))
    End Sub

    <Fact>
    Public Sub Requests_FlagsAndStatusFilters()
        Assert.Equal("DocExistsCheck|DOCUMENTS(SAPKEY)", Render(Request_cls.ExistsCheck(False, New List(Of String))))
        ' With both flags False and an empty status text, neither flag parameter nor a status
        ' table is written; empty directories still give empty cells.
        Assert.Equal("DocCheckout|DOCUMENTS_CHECKOUT(SAPKEY,CHECKOUTDIR,COMP_CACHEDIR)[K1,,]", Render(Request_cls.SAPCheckOutCommandGen(False, New List(Of String) From {"K1"}, "", "", False, "")))
        ' With no status argument and Nothing for extra tables, only the empty DOCUMENTS_CHECKIN
        ' table follows the name.
        Assert.Equal("DocCheckin|DOCUMENTS_CHECKIN(SAPKEY,FILENAME,CAD_VERSION,CAD_VERSION_EXT)", Render(Request_cls.SAPCheckIn(False, New List(Of SAPObjectForCI_cls), New PARAMETERS, Nothing)))

        ' Nothing gives Nothing and "" an empty dictionary; in the next input the empty entry is
        ' skipped, "a" keeps its first mark I, and "e", after a second !NOT!, is not in the
        ' result.
        Assert.Null(Request_cls.createDictFromString(Nothing))
        Assert.Empty(Request_cls.createDictFromString(""))
        Dim filter = Request_cls.createDictFromString("A;;B!not!c;a;d!NOT!e")
        Assert.Equal({"a=I", "b=I", "c=E", "d=E"}, filter.Select(Function(kv) kv.Key & "=" & kv.Value))
    End Sub

    ''' <summary>
    ''' A reply table in the shape of the requests: column names and each row's values are
    ''' comma-separated.
    ''' </summary>
    Private Shared Function ReplyTable(name As String, header As String, ParamArray rows() As String) As XElement
        ' Builds a reply table in the request shape, with each header name and value given an idx
        ' equal to its position.
        Return <TABLE><NAME><%= name %></NAME>
                   <HEADER><%= header.Split(","c).Select(Function(h, i) <NAME idx=<%= i %>><%= h %></NAME>) %></HEADER>
                   <ROWS><%= rows.Select(Function(r) <SAPDIS><%= r.Split(","c).Select(Function(v, i) <VALUE idx=<%= i %>><%= v %></VALUE>) %></SAPDIS>) %></ROWS>
               </TABLE>
    End Function

    ''' <summary>
    ''' The tables go into a DocCheckout FUNCTION envelope and are read through the same XML
    ''' deserialiser used elsewhere in these tests.
    ''' </summary>
    Private Shared Function ReadReply(ParamArray tables() As XElement) As DSCData_cls
        Return JF_Tools.ObjectFromXml(Of DSCData_cls)(<FUNCTION process="addplm.proc.service.PlmServiceFunctionDocCheckout" version="1"><PARAMETERS/><TABLES><%= tables %></TABLES></FUNCTION>.ToString)
    End Function

    Private Const DocumentDataColumns As String = "DOC_NUMBER,DOC_NUMBER_EXTERNAL,DOC_PART,DOC_TYPE,DOC_VERSION,DTYPE,USER,DESCRIPTION,STATUS,CREATE_DATE,CHECKIN_DATE,STORAGE_CATEGORY,FILENAME,TYPE,STR_LEVELS,STR_COMP_FIRST_LEVEL,STR_COMP_FIRST_LEVEL_UNIQUE,STR_COMP_COMPONENTS,STR_COMP_COMPONENTS_UNIQUE,CAD_ENVIRONMENT,CAD_VERSION,CAD_VERSION_EXT,SAPKEY"

    <Fact>
    Public Sub Reply_ReadAndLinkedToTheJobObjects()
        ' Each value is its column name plus "-" plus the key, except SAPKEY, which is the key
        ' itself, so e.g. DOC_NUMBER of K1 reads "DOC_NUMBER-K1".
        Dim docRow = Function(key As String) String.Join(",", DocumentDataColumns.Split(","c).Select(Function(c) If(c = "SAPKEY", key, c & "-" & key)))
        Dim checkedIn = Now.AddDays(-3)
        checkedIn = checkedIn.AddTicks(-(checkedIn.Ticks Mod TimeSpan.TicksPerSecond))
        ' K9 appears only in OBJECT_MESSAGES, K2 has an empty EXISTS value, and K3's check-in date
        ' is not in yyyyMMddHHmmss form.
        Dim reply = ReadReply(ReplyTable("DOCUMENTDATA", DocumentDataColumns, docRow("K1"), docRow("K2")),
                          ReplyTable("OBJECT_MESSAGES", "MESSAGE,SAPKEY,MESSAGE_TYPE,MESSAGE_KEY", "checked out,K1,S,CO-1", "attributes read,K1,I,CO-2", "not found,K9,E,CO-9"),
                          ReplyTable("PROCESS_MESSAGES", "MESSAGE_TYPE,MESSAGE_KEY,MESSAGE", "E,PLM-042,locked"),
                          ReplyTable("DOCUMENTS_CHECKOUT_INFO", "CHECKOUTPATH,ATTRIBUTE_FILE,SAPKEY", "C:\co\K1,C:\co\K1.xml,K1", "C:\co\K2,C:\co\K2.xml,K2"),
                          ReplyTable("DOCUMENT_EXISTENCE", "SAPKEY,EXISTS", "K1,X", "K2,", "K3,X"),
                          ReplyTable("CHECKINDATES", "CHECKINDATE,SAPKEY", checkedIn.ToString("yyyyMMddHHmmss") & ",K1", "2024-01-01,K3"))
        Dim package As New JobDataObjectsPackage_cls
        package.AddObjectTry(New ObjectData_cls With {.ObjectPuid = "K1", .ObjectClass = "DS"})
        ' Only K1 is in the package, so only K1's entries below carry ObjectData.
        reply.AddJobDataObjectsPackage(package)

        Dim docs = reply.SAPDISAsDict
        Assert.Equal({"K1", "K2"}, docs.Keys)
        ' The STR_LEVELS column is read into the LEVELS field.
        Assert.Equal({"DOC_NUMBER-K1", "TYPE-K1", "STR_LEVELS-K1", "CAD_VERSION_EXT-K2"}, {docs("K1").DOC_NUMBER, docs("K1").TYPE, docs("K1").LEVELS, docs("K2").CAD_VERSION_EXT})
        ' Object messages are attached to documents by SAP key; K2 has none, so its ObjectMessage
        ' stays Nothing.
        Assert.Equal({"checked out", "attributes read"}, docs("K1").ObjectMessage.MessageList.Select(Function(m) m.Message))
        Assert.Null(docs("K2").ObjectMessage)
        Assert.Equal({"K1", "K9"}, reply.ObjectMessagesAsDict.Keys)
        Assert.Equal({"K9", "E", "CO-9"}, {reply.ObjectMessagesAsDict("K9").MessageList.Single.SAPKey, reply.ObjectMessagesAsDict("K9").MessageList.Single.Message_Type, reply.ObjectMessagesAsDict("K9").MessageList.Single.Message_Key})

        Assert.True(reply.SAP_ProcessMessageHasErr)
        ' A process message of type E sets the error flag and is rendered as message, key and type
        ' in that order.
        Assert.Equal("SAPMsg:locked,SAPMsgKey:PLM-042,SAPMsgType:E", reply.SAP_ProcessMessageTxt)

        Dim checkOut = reply.CheckOutInfoDict
        ' The check-out dictionary takes K1 and K2 from DOCUMENTS_CHECKOUT_INFO and adds K9, which
        ' has only object messages.
        Assert.Equal({"K1", "K2", "K9"}, checkOut.Keys)
        Assert.Equal({"C:\co\K1", "C:\co\K1.xml"}, {checkOut("K1").CheckOutPath, checkOut("K1").Attribute_File})
        Assert.Equal("K1", checkOut("K1").ObjectData.ObjectPuid)
        Assert.Equal(2, checkOut("K1").ObjectMessage.MessageList.Count)
        Assert.Null(checkOut("K2").ObjectData)
        ' Object ids and SAP keys as paths: the same server and the same key, whatever the plant.
        Assert.True(DSCData_cls.ObjectPuid_SAP_Key_map("/VALSALOR/0001/K2", "/VALSALOR/0002/K2"))
        Assert.Equal("not found", checkOut("K9").ObjectMessage.MessageList.Single.Message)

        ' The check-in dictionary also lists K9, which has only object messages, next to the two
        ' keys given.
        Dim checkIn = reply.CheckInInfoDict(New List(Of String) From {"K1", "K2"})
        Assert.Equal({"K1", "K2", "K9"}, checkIn.Keys)
        Assert.Equal("K1", checkIn("K1").ObjectData.ObjectPuid)
        Assert.Null(checkIn("K2").ObjectMessage)

        Dim exists = reply.DocExistsAsDict
        ' EXISTS "X" reads as True and an empty value as False.
        Assert.Equal({"K1=True", "K2=False", "K3=True"}, exists.Values.Select(Function(e) e.SAPKey & "=" & e.Exists))
        Assert.Equal(checkedIn, exists("K1").CheckInDate)
        ' A check-in date that does not parse in the yyyyMMddHHmmss form falls back to the fixed
        ' default date the test asserts.
        Assert.Equal(New Date(1900, 1, 1), exists("K3").CheckInDate)
    End Sub

    <Fact>
    Public Sub Reply_WithoutProcessMessage_OrWithEmptyFields()
        ' Without a PROCESS_MESSAGES table there is no error and the text is empty; absent tables
        ' give empty dictionaries, not Nothing.
        Dim clean = ReadReply(ReplyTable("DOCUMENT_EXISTENCE", "SAPKEY,EXISTS", "K1,X"))
        Assert.False(clean.SAP_ProcessMessageHasErr)
        Assert.Equal("", clean.SAP_ProcessMessageTxt)
        Assert.Empty(clean.SAPDISAsDict)
        Assert.Empty(clean.CheckOutInfoDict)

        Dim failed = ReadReply(ReplyTable("PROCESS_MESSAGES", "MESSAGE_TYPE,MESSAGE_KEY,MESSAGE", "E,,"),
                           ReplyTable("DOCUMENTDATA", DocumentDataColumns, "100,K1"))
        ' An empty message and an empty key are both shown as UNK.
        Assert.Equal("SAPMsg:UNK,SAPMsgKey:UNK,SAPMsgType:E", failed.SAP_ProcessMessageTxt)
        ' A DOCUMENTDATA row without all columns is left out.
        Assert.Empty(failed.SAPDISAsDict)
    End Sub

    <Fact>
    Public Sub SystemSettings_DefaultsAndXmlRoundTrip()
        Dim defaults As New SAPSystemSettings_cls
        Assert.Equal({"http", "localhost", "8888", "plmservicefunction?wsdl", "100"}, {defaults.ServiceProtocol, defaults.ServiceHost, defaults.ServicePort, defaults.ServiceName, defaults.BlockSize})
        Assert.Equal("http://localhost:8888/plmservicefunction?wsdl", defaults.URLEvaluated)

        ' With URL empty the address is built from the parts; BlockSize is left empty on purpose.
        Dim settings As New SAPSystemSettings_cls With {.URL = "", .ServiceProtocol = "https", .ServiceHost = "sap1", .ServicePort = "50000", .BlockSize = "",
                                                       .SelectionRange = SAPSelectionRange_Enum.DTYPE, .AdditionalData = "DIR_CLS:PLM_NUMBER;UGM;017", .CheckInSequence = "D2D,M3D"}
        Dim docType As New DatsetObjectTyp("M3D", "M3D (model)", "M3D") With {.DTypes = New DTypes}
        docType.DTypes.Add(New DType With {.sw = "MM01"})
        settings.ObjectTypeLists.Items.Add(docType)

        Dim read = SAPSystemSettings_cls.GetFromXmlData(settings.GetAsXml)
        ' After the XML round trip the built address uses the new parts, and the empty BlockSize
        ' comes back as "100".
        Assert.Equal("https://sap1:50000/plmservicefunction?wsdl", read.URLEvaluated)
        Assert.Equal({"", "100", "DIR_CLS:PLM_NUMBER;UGM;017", "D2D,M3D"}, {read.URL, read.BlockSize, read.AdditionalData, read.CheckInSequence})
        Assert.Equal(SAPSelectionRange_Enum.DTYPE, read.SelectionRange)
        Assert.Equal("M3D", read.ObjectTypeLists.ToString)
        Assert.Equal("MM01", read.ObjectTypeLists.Items.Single.DTypes.Single.sw)

        ' Empty text, a truncated document and Nothing all give an object with the default
        ' settings rather than an exception.
        For Each bad In {"", "<SAPSystemSettings_cls><ServiceHost>", Nothing}
            Assert.Equal("http://localhost:8888/plmservicefunction?wsdl", SAPSystemSettings_cls.GetFromXmlData(bad).URLEvaluated)
        Next
    End Sub

End Class
