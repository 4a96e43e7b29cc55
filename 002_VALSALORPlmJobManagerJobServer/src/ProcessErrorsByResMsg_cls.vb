''' <summary>
''' Tallies result messages into de-duplicated, counted entries. AddEntry splits a message into
''' bracketed "[key:result]" parts and trims each one. It cuts DC and MD results down to a short
''' status and drops any WRN tail that follows an ERR result. It then passes each part to
''' AddErrorMsgToList, which builds a ProcessErrorByResMsgEntry_cls; UniqKey joins site, object
''' class, state column, key and message with "#". A repeated key raises the Count of the stored
''' entry instead of adding a second one. A message with no bracketed part is stored whole under an
''' empty key.
''' </summary>
Public Class ProcessErrorsByResMsg_cls

    ''' <summary>
    ''' Keyed by UniqKey; each value is the first entry seen for that combination, and its Count
    ''' holds the number of occurrences.
    ''' </summary>
    Public Property entires As New Dictionary(Of String, ProcessErrorByResMsgEntry_cls)

    Public Sub AddEntry(ByVal ObjectClass_p As String, ByVal FromSiteID_p As String, ByVal ProcStateCol_p As String, ByVal ResultMsg_p As String)

        'pattern to get the key and result of each partial result
        Dim pattern As String = "\[(?<key>.*?):(?<result>.*?)\]"
        ' Both groups are lazy, so the key stops at the first colon and the result at the first
        ' "]". For example, "[MD:ERR:Ref.nf:x]" gives key "MD" and result "ERR:Ref.nf:x".
        If System.Text.RegularExpressions.Regex.IsMatch(ResultMsg_p, pattern, System.Text.RegularExpressions.RegexOptions.IgnoreCase) Then
            For Each match As System.Text.RegularExpressions.Match In System.Text.RegularExpressions.Regex.Matches(ResultMsg_p, pattern, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                Dim resultkey As String = match.Groups("key").Value.Trim()
                Dim resultValue As String = match.Groups("result").Value.Trim()
                'fix ERR strings without ERR-Key (ResultKey is not valid)
                If resultkey.Length > 31 Then
                    ' A key longer than 31 characters is not treated as a key, so the part is
                    ' recorded under an empty key with the full original message as its text.
                    resultkey = ""
                    resultValue = ResultMsg_p
                Else
                    'fix ERR-MD Ref.nf:ERR:... strings => only for sections MD
                    If resultkey.ToUpper().Equals("DC") Then
                        ' For DC only the Dif.Tif status token is kept, checked in the order ERR,
                        ' WRN, OK. A value holding both ERR and OK therefore counts as ERR, and a
                        ' value holding none of them is left unchanged.
                        If resultValue.Contains("Dif.Tif:ERR") Then
                            resultValue = "Dif.Tif:ERR"
                        ElseIf resultValue.Contains("Dif.Tif:WRN") Then
                            resultValue = "Dif.Tif:WRN"
                        ElseIf resultValue.Contains("Dif.Tif:OK") Then
                            resultValue = "Dif.Tif:OK"
                        End If
                    ElseIf resultkey.ToUpper().Equals("MD") Then
                        ' This keeps the prefix and the text up to the next ":", "," or the end.
                        ' For example, "ERR:Ref.nf:abc:def" becomes "ERR:Ref.nf:abc" and
                        ' "WRN:low,more" becomes "WRN:low".
                        Dim patternMD As String = "(^(ERR:Ref.nf:|WRN:Ref.nf:|ERR:|WRN:).*?)(:|,|$)"
                        If System.Text.RegularExpressions.Regex.IsMatch(resultValue, patternMD, System.Text.RegularExpressions.RegexOptions.IgnoreCase) Then
                            Try
                                resultValue = System.Text.RegularExpressions.Regex.Match(resultValue, patternMD, System.Text.RegularExpressions.RegexOptions.IgnoreCase).Groups(1).Value
                            Catch ex As Exception

                            End Try
                        End If
                    End If
                End If
                ' This runs for every key, including the empty one, and keeps the ERR text before
                ' the first ",WRN:". For example, "ERR:a,WRN:b,WRN:c" becomes "ERR:a".
                Dim patternERR1 As String = "(^ERR:.*?),WRN:.*"
                If System.Text.RegularExpressions.Regex.IsMatch(resultValue, patternERR1, System.Text.RegularExpressions.RegexOptions.IgnoreCase) Then
                    Try
                        resultValue = System.Text.RegularExpressions.Regex.Match(resultValue, patternERR1, System.Text.RegularExpressions.RegexOptions.IgnoreCase).Groups(1).Value
                    Catch ex As Exception

                    End Try
                End If
                ' Each bracketed part is counted on its own, so a message with three parts adds or
                ' increments three entries.
                AddErrorMsgToList(ObjectClass_p, FromSiteID_p, ProcStateCol_p, resultkey, resultValue)
            Next
        Else
            AddErrorMsgToList(ObjectClass_p, FromSiteID_p, ProcStateCol_p, "", ResultMsg_p)
        End If

    End Sub

    Private Sub AddErrorMsgToList(ByVal ObjectClass_p As String, ByVal FromSiteID_p As String, ByVal ProcStateCol_p As String, ByVal ResultKey_p As String, ByVal ErrMessage_p As String)

        Dim PeByRM As New ProcessErrorByResMsgEntry_cls(ObjectClass_p, FromSiteID_p, ProcStateCol_p, ResultKey_p, ErrMessage_p)

        If Me.entires.ContainsKey(PeByRM.UniqKey) Then
            With Me.entires(PeByRM.UniqKey)
                ' The new object built above is used only for its key and is discarded here. Two
                ' identical parts leave a single entry with Count 2.
                .Count += 1
            End With
        Else
            Me.entires.Add(PeByRM.UniqKey, PeByRM)
        End If

    End Sub
End Class

''' <summary>
''' Holds one distinct combination of site, object class, state column, result key and message,
''' together with how often it was seen.
''' </summary>
Public Class ProcessErrorByResMsgEntry_cls

    Sub New(ByVal ObjectClass_p As String, ByVal FromSiteID_p As String, ByVal ProcStateCol_p As String, ByVal ResultKey_p As String, ByVal ErrMessage_p As String)
        ObjectClass = ObjectClass_p
        FromSiteID = FromSiteID_p
        ProcStateCol = ProcStateCol_p
        ResultKey = ResultKey_p
        ErrMessage = ErrMessage_p
        ' Count starts at 1 because an instance is stored only on the first occurrence.
        Count = 1
    End Sub

    Public Property ObjectClass As String = ""
    Public Property FromSiteID As String = ""
    Public Property ProcStateCol As String = ""
    Public Property ResultKey As String = ""
    Public Property ErrMessage As String = ""
    Public Property Count As Integer = 0
    ''' <summary>
    ''' The key is rebuilt from the current property values on every call, so changing a property
    ''' after the entry is stored does not change its dictionary key.
    ''' </summary>
    Public Function UniqKey() As String
        Return String.Format("{0}#{1}#{2}#{3}#{4}", FromSiteID, ObjectClass, ProcStateCol, ResultKey, ErrMessage)
    End Function
End Class
