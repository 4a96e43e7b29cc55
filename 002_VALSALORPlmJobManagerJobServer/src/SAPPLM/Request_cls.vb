' Builds request documents for PLM document services and returns each one as an XML string; none
' of these methods sends anything. Each public method fills a new DSCData_cls with a service
' process name and the shared Version, adds flag PARAMETERs, then adds named TABLEs. Every table
' pairs header NAME entries with rows (SAPDIS) whose VALUE Idx values match the header column
' positions. The check-out and check-in builders both turn a status filter string into an
' ALLOWED_DOC_STATUS table through createDictFromString. Option Compare Text makes the = string
' comparisons in this file case-insensitive, but it does not affect Dictionary keys or
' List.IndexOf.
Option Compare Text

Imports VALSALOR.Tools

Namespace SAPPLM
Public Class Request_cls
    ''' <summary>
    ''' Written into every request this class builds, so all service calls from here carry the same
    ''' version number.
    ''' </summary>
    Private Const Version As Short = 1

    ''' <summary>
    ''' Sends one SELECTION_RANGE row per entry in ObjectTypes_p, each pairing the same
    ''' SelectionRange_p as FIELD_NAME with the object type as FIELD_VALUE. For example, two types
    ''' give two rows that share one field name. An empty list still sends the table, with headers
    ''' and no rows. pagingFrom_p falls back to its default when the caller passes no paging start.
    ''' </summary>
    Public Shared Function MetaDataSelect(preferredBlockSize_p As Short, SelectionRange_p As String, ObjectTypes_p As List(Of String), Optional additionalData_p As String = "", Optional pagingFrom_p As String = "00000000000000") As String

        Dim inbound As New DSCData_cls
        inbound.Process = "addplm.proc.service.PlmServiceFunctionDocumentMetaDataSelect"
        inbound.Version = Version

        ' Both paging parameters are always sent, so the service receives a start position and a
        ' block size even on the first call.
        Dim param = New PARAMETER
        param.NAME = "PAGING_START_FROM"
        param.VALUE = pagingFrom_p
        Dim param2 = New PARAMETER
        param2.NAME = "PAGING_PREFERRED_BLOCK_SIZE"
        param2.VALUE = preferredBlockSize_p

        inbound.PARAMETERS.PARAMETER.Add(param)
        inbound.PARAMETERS.PARAMETER.Add(param2)

        Dim table As New TABLE
        table.NAME = "SELECTION_RANGE"

        Dim name1 As New NAME
        name1.Text = "FIELD_NAME"
        name1.Idx = 0
        Dim name2 As New NAME
        name2.Text = "FIELD_VALUE"
        name2.Idx = 1

        table.HEADER.NAME.Add(name1)
        table.HEADER.NAME.Add(name2)

        inbound.TABLES.TABLE.Add(table)

        For Each item In ObjectTypes_p
            Dim sapDIS = New SAPDIS
            Dim key = New VALUE
            key.Idx = 0
            key.Text = SelectionRange_p
            Dim value = New VALUE
            value.Text = item
            value.Idx = 1
            sapDIS.VALUE.Add(key)
            sapDIS.VALUE.Add(value)
            table.ROWS.SAPDIS.Add(sapDIS)
        Next

        ' Nothing or an empty string leaves out the whole ADDITIONAL_DATA table, not just its row;
        ' otherwise the table carries exactly one single-column row.
        If Not String.IsNullOrEmpty(additionalData_p) Then
            Dim table2 = New TABLE
            table2.NAME = "ADDITIONAL_DATA"

            Dim name3 = New NAME
            name3.Text = "FIELD_KEY"
            name3.Idx = 0

            table2.HEADER.NAME.Add(name3)

            Dim sapDIS = New SAPDIS
            Dim key = New VALUE
            key.Text = additionalData_p
            key.Idx = 0

            sapDIS.VALUE.Add(key)
            table2.ROWS.SAPDIS.Add(sapDIS)

            inbound.TABLES.TABLE.Add(table2)
        End If

        Return ObjectToXml(Of DSCData_cls)(inbound)
    End Function

    ''' <summary>
    ''' Builds a DOCUMENTS table with one SAPKEY row per key, in list order. The optional
    ''' ADDITIONAL_DATA table is built the same way as in MetaDataSelect.
    ''' </summary>
    Public Shared Function MetaDataGet(sapKey As List(Of String), Optional additionalData As String = "") As String
        Dim inbound As New DSCData_cls
        inbound.Process = "addplm.proc.service.PlmServiceFunctionDocumentMetaDataGet"
        inbound.Version = Version

        Dim table As New TABLE
        table.NAME = "DOCUMENTS"

        Dim name As New NAME
        name.Text = "SAPKEY"
        name.Idx = 0
        table.HEADER.NAME.Add(name)
        inbound.TABLES.TABLE.Add(table)
        For Each item In sapKey
            Dim sapDIS = New SAPDIS
            Dim Value = New VALUE
            Value.Text = item
            Value.Idx = 0
            sapDIS.VALUE.Add(Value)
            table.ROWS.SAPDIS.Add(sapDIS)
        Next

        If Not String.IsNullOrEmpty(additionalData) Then
            Dim table2 = New TABLE
            table2.NAME = "ADDITIONAL_DATA"
            Dim name1 = New NAME
            name1.Idx = 0
            name1.Text = "FIELD_KEY"
            table2.HEADER.NAME.Add(name1)

            Dim sapDIS = New SAPDIS
            Dim Value = New VALUE
            Value.Text = additionalData
            Value.Idx = 0
            sapDIS.VALUE.Add(Value)
            table2.ROWS.SAPDIS.Add(sapDIS)
            inbound.TABLES.TABLE.Add(table2)
        End If

        Return ObjectToXml(Of DSCData_cls)(inbound)
    End Function

    ''' <summary>
    ''' Uses the same DOCUMENTS/SAPKEY layout as MetaDataGet under a different process name.
    ''' </summary>
    Public Shared Function ExistsCheck(getCheckInDates As Boolean, sapKey As List(Of String)) As String
        Dim inbound As New DSCData_cls
        inbound.Process = "addplm.proc.service.PlmServiceFunctionDocExistsCheck"
        inbound.Version = Version

        ' When the flag is False the parameter is left out rather than sent empty, so "X" is the
        ' only value the service ever sees.
        If getCheckInDates Then
            Dim param = New PARAMETER
            param.NAME = "GET_CHECKINDATES"
            param.VALUE = "X"
            inbound.PARAMETERS.PARAMETER.Add(param)
        End If

        Dim table As New TABLE
        table.NAME = "DOCUMENTS"

        Dim name As New NAME
        name.Text = "SAPKEY"
        name.Idx = 0
        table.HEADER.NAME.Add(name)
        inbound.TABLES.TABLE.Add(table)
        For Each item In sapKey
            Dim sapDIS = New SAPDIS
            Dim Value = New VALUE
            Value.Text = item
            Value.Idx = 0
            sapDIS.VALUE.Add(Value)
            table.ROWS.SAPDIS.Add(sapDIS)
        Next

        Return ObjectToXml(Of DSCData_cls)(inbound)
    End Function

    ''' <summary>
    ''' Each document row repeats the same CheckOutPath_p and CachePath_p, so every key in one
    ''' request shares a checkout directory and a cache directory.
    ''' </summary>
    Public Shared Function SAPCheckOutCommandGen(SetCheckOutStatus_p As Boolean, SAPkeys_Obj As List(Of String), CheckOutPath_p As String, CachePath_p As String, Get_Attributes_p As Boolean, Optional IncludeExcludeStateAsString As String = Nothing) As String
        Dim inbound As New DSCData_cls
        inbound.Process = "addplm.proc.service.PlmServiceFunctionDocCheckout"
        inbound.Version = Version

        If SetCheckOutStatus_p = True Then
            Dim param = New PARAMETER
            param.NAME = "CHECKOUT_SET"
            param.VALUE = "X"
            inbound.PARAMETERS.PARAMETER.Add(param)
        End If

        If Get_Attributes_p = True Then
            Dim param = New PARAMETER
            param.NAME = "GET_ATTRIBUTES"
            param.VALUE = "X"
            inbound.PARAMETERS.PARAMETER.Add(param)

        End If

        ' Nothing yields Nothing and an empty string yields an empty dictionary; in both cases the
        ' ALLOWED_DOC_STATUS table is not added at all.
        Dim StateFilter = createDictFromString(IncludeExcludeStateAsString)

        If Not StateFilter Is Nothing AndAlso StateFilter.Count > 0 Then
            Dim table0 = New TABLE
            table0.NAME = "ALLOWED_DOC_STATUS"
            Dim name7 As New NAME
            name7.Text = "STATUS"
            name7.Idx = 0

            Dim name8 As New NAME
            name8.Text = "OPTION"
            name8.Idx = 1

            table0.HEADER.NAME.Add(name7)
            table0.HEADER.NAME.Add(name8)
            inbound.TABLES.TABLE.Add(table0)

            For Each item In StateFilter
                Dim sapDIS = New SAPDIS
                Dim Value = New VALUE
                Value.Text = item.Key
                Value.Idx = 0
                Dim Value2 = New VALUE
                Value2.Text = item.Value
                Value2.Idx = 1
                sapDIS.VALUE.Add(Value)
                sapDIS.VALUE.Add(Value2)
                table0.ROWS.SAPDIS.Add(sapDIS)
            Next
        End If

        Dim table As New TABLE
        table.NAME = "DOCUMENTS_CHECKOUT"
        Dim name1 As New NAME
        name1.Text = "SAPKEY"
        name1.Idx = 0
        Dim name2 As New NAME
        name2.Text = "CHECKOUTDIR"
        name2.Idx = 1
        Dim name3 As New NAME
        name3.Text = "COMP_CACHEDIR"
        name3.Idx = 2
        table.HEADER.NAME.Add(name1)
        table.HEADER.NAME.Add(name2)
        table.HEADER.NAME.Add(name3)
        inbound.TABLES.TABLE.Add(table)
        ' Column order must match the header Idx values 0 to 2: key, checkout directory, cache
        ' directory.
        For Each item In SAPkeys_Obj
            Dim sapDIS = New SAPDIS
            Dim Value = New VALUE
            Value.Text = item
            Value.Idx = 0
            Dim Value2 = New VALUE
            Value2.Text = CheckOutPath_p
            Value2.Idx = 1
            Dim Value3 = New VALUE
            Value3.Text = CachePath_p
            Value3.Idx = 2
            sapDIS.VALUE.Add(Value)
            sapDIS.VALUE.Add(Value2)
            sapDIS.VALUE.Add(Value3)
            table.ROWS.SAPDIS.Add(sapDIS)
        Next
        Return ObjectToXml(Of DSCData_cls)(inbound)
    End Function


    ''' <summary>
    ''' Caller-supplied parameters and tables are appended first, so in the final document they come
    ''' before ALLOWED_DOC_STATUS and DOCUMENTS_CHECKIN. Items in additionalParameters_p and
    ''' additionalTables_p are added by reference rather than rebuilt.
    ''' </summary>
    Public Shared Function SAPCheckIn(IgnoreChecks As Boolean, SAP_Objs As List(Of SAPObjectForCI_cls), additionalParameters_p As PARAMETERS, additionalTables_p As List(Of TABLE), Optional IncludeExcludeStateAsString As String = Nothing) As String
        Dim inbound As New DSCData_cls
        inbound.Process = "addplm.proc.service.PlmServiceFunctionDocCheckin"
        inbound.Version = Version

        If IgnoreChecks = True Then
            Dim param = New PARAMETER
            param.NAME = "IGNORE_CHECKS"
            param.VALUE = "X"

            inbound.PARAMETERS.PARAMETER.Add(param)
        End If

        'Add Addition Parameters:
        If Not additionalParameters_p Is Nothing AndAlso additionalParameters_p.PARAMETER.Count > 0 Then
            inbound.PARAMETERS.PARAMETER.AddRange(additionalParameters_p.PARAMETER)
        End If
        'Add additional Tables
        If Not additionalTables_p Is Nothing AndAlso additionalTables_p.Count > 0 Then
            inbound.TABLES.TABLE.AddRange(additionalTables_p)
        End If

        ' The same filter handling as SAPCheckOutCommandGen: a filter that parses to no entries
        ' adds no ALLOWED_DOC_STATUS table.
        Dim StateFilter = createDictFromString(IncludeExcludeStateAsString)

        If Not StateFilter Is Nothing AndAlso StateFilter.Count > 0 Then
            Dim table0 = New TABLE
            table0.NAME = "ALLOWED_DOC_STATUS"
            Dim name7 As New NAME
            name7.Text = "STATUS"
            name7.Idx = 0

            Dim name8 As New NAME
            name8.Text = "OPTION"
            name8.Idx = 1

            table0.HEADER.NAME.Add(name7)
            table0.HEADER.NAME.Add(name8)
            inbound.TABLES.TABLE.Add(table0)

            For Each item In StateFilter
                Dim sapDIS = New SAPDIS
                Dim Value = New VALUE
                Value.Text = item.Key
                Value.Idx = 0
                Dim Value2 = New VALUE
                Value2.Text = item.Value
                Value2.Idx = 1
                sapDIS.VALUE.Add(Value)
                sapDIS.VALUE.Add(Value2)
                table0.ROWS.SAPDIS.Add(sapDIS)
            Next
        End If

        Dim table As New TABLE
        table.NAME = "DOCUMENTS_CHECKIN"
        Dim name1 As New NAME
        name1.Text = "SAPKEY"
        name1.Idx = 0
        Dim name2 As New NAME
        name2.Text = "FILENAME"
        name2.Idx = 1
        Dim name3 As New NAME
        name3.Text = "CAD_VERSION"
        name3.Idx = 2
        Dim name4 As New NAME
        name4.Text = "CAD_VERSION_EXT"
        name4.Idx = 3

        table.HEADER.NAME.Add(name1)
        table.HEADER.NAME.Add(name2)
        table.HEADER.NAME.Add(name3)
        table.HEADER.NAME.Add(name4)
        inbound.TABLES.TABLE.Add(table)


        'Due to BAPI limitation, components of Assembly has to be the first and main Assembly ist the last position:
        'Sort Components first, the Assembly last
        Dim whitelist = {"m3d"}.ToList()

        ' Builds the sort key as the type's position in whitelist followed by the lower-cased
        ' type. "M3D" gives "0m3d" and "ASM" gives "99asm", and "0" sorts before "9", so
        ' whitelisted types come first. Adding a type to whitelist puts it ahead of all non-listed
        ' types, in list order.
        Dim getSortName As Func(Of String, String) = Function(ObjectType As String)
                                                          Dim objtypeWithSortOrder = whitelist.IndexOf(ObjectType.ToLower())
                                                          ' 99 places every non-listed type after the listed
                                                          ' ones. The type name is appended to the key, so
                                                          ' non-listed types still group together
                                                          ' alphabetically.
                                                          If objtypeWithSortOrder < 0 Then objtypeWithSortOrder = 99
                                                          Return String.Format("{0}{1}", objtypeWithSortOrder, ObjectType.ToLower())
                                                      End Function

        ' ObjectType must not be Nothing, because ToLower is called on it. Ties on type are broken
        ' by APLevel and then by Components. OrderBy is a stable sort, so items equal on all three
        ' keys keep their input order.
        Dim sortedResult = SAP_Objs.OrderBy(Function(o) getSortName(o.ObjectType.ToLower())).ThenBy(Function(c) c.APLevel).ThenBy(Function(x) x.Components)

        ' Rows are written in sorted order, not caller order. The column order must match the
        ' header Idx values 0 to 3.
        For Each item In sortedResult
            Dim sapDIS = New SAPDIS
            Dim value1 = New VALUE
            value1.Text = item.SAPKey
            value1.Idx = 0
            Dim value2 = New VALUE
            value2.Text = item.Filepath
            value2.Idx = 1
            Dim value3 = New VALUE
            value3.Text = item.App_Version
            value3.Idx = 2
            Dim value4 = New VALUE
            value4.Text = item.App_Version_Ext
            value4.Idx = 3

            sapDIS.VALUE.Add(value1)
            sapDIS.VALUE.Add(value2)
            sapDIS.VALUE.Add(value3)
            sapDIS.VALUE.Add(value4)
            table.ROWS.SAPDIS.Add(sapDIS)
        Next

        Return ObjectToXml(Of DSCData_cls)(inbound)
    End Function

    ''' <summary>
    ''' Parses "include!NOT!exclude", where each side is a semicolon list. Include entries map to
    ''' "I" and exclude entries map to "E". For example, "A;B!NOT!C;A" gives a=I, b=I, c=E. The
    ''' second "a" is ignored because the first mapping wins.
    ''' </summary>
    Public Shared Function createDictFromString(IncludeExcludeStateAsString As String) As Dictionary(Of String, String)
        Dim StateFilter As New Dictionary(Of String, String)
        ' A Nothing input returns Nothing rather than an empty dictionary; callers check for both.
        If IncludeExcludeStateAsString Is Nothing Then Return Nothing

        ' Lower-casing the input makes both the marker and the status names case-insensitive. Any
        ' text after a second marker is ignored, because only parts 0 and 1 are read.
        Dim StateFilterParts = IncludeExcludeStateAsString.ToLower.Split({"!NOT!".ToLower}, StringSplitOptions.None)

        Dim StateFilterInc = StateFilterParts(0).Split(";")
        For Each item In StateFilterInc
            ' Skips empty entries from doubled or trailing semicolons. Entries are not trimmed, so
            ' "a; b" stores " b" with its leading space.
            If item = "" Then Continue For

            If StateFilter.ContainsKey(item) = False Then
                StateFilter.Add(item, "I")
            End If
        Next
        If StateFilterParts.Length > 1 Then
            Dim StateFilterExc = StateFilterParts(1).Split(";")
            For Each item In StateFilterExc
                If item = "" Then Continue For

                ' A status already listed as included is not changed to excluded; include wins
                ' when a status appears on both sides.
                If StateFilter.ContainsKey(item) = False Then
                    StateFilter.Add(item, "E")
                End If
            Next
        End If
        Return StateFilter
    End Function

    ''' <summary>
    ''' Builds the same DOCUMENTS/SAPKEY single-column layout as ExistsCheck for the check-out
    ''' cancel process. The generic type argument of ObjectToXml is inferred here rather than
    ''' written out.
    ''' </summary>
    Public Shared Function CancelCheckOut(SAP_Objs As List(Of String))
        Dim inbound As New DSCData_cls
        inbound.Process = "addplm.proc.service.PlmServiceFunctionDocCheckoutCancel"
        inbound.Version = Version

        Dim table As New TABLE
        table.NAME = "DOCUMENTS"
        Dim name1 As New NAME
        name1.Text = "SAPKEY"
        name1.Idx = 0
        table.HEADER.NAME.Add(name1)
        inbound.TABLES.TABLE.Add(table)
        For Each item In SAP_Objs
            Dim row1 = New SAPDIS()
            Dim value1 = New VALUE()
            value1.Text = item
            value1.Idx = 0
            row1.VALUE.Add(value1)
            table.ROWS.SAPDIS.Add(row1)
        Next
        Return ObjectToXml(inbound)
    End Function

    ''' <summary>
    ''' Takes exactly one key, so the DOCUMENTS table always holds a single row.
    ''' </summary>
    Public Shared Function ReadComponents(sap_key As String)
        Dim dsc = New DSCData_cls() With {
            .Process = "addplm.proc.service.PlmServiceFunctionComponentsRead",
            .Version = Version
            }

        Dim t As TABLE = New TABLE

        t.NAME = "DOCUMENTS"
        Dim n As NAME = New NAME()
        n.Text = "SAPKEY"
        n.Idx = 0
        t.HEADER.NAME.Add(n)
        dsc.TABLES.TABLE.Add(t)

        ' The Idx of 0 matches the single SAPKEY header column.
        Dim r = New SAPDIS()
        Dim value = New VALUE()
        value.Text = sap_key
        value.Idx = 0
        r.VALUE.Add(value)

        t.ROWS.SAPDIS.Add(r)
        Return ObjectToXml(dsc)
    End Function
End Class
End Namespace
