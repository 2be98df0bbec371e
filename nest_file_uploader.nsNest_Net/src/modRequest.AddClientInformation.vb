' Turns each validated client row into one OM request that adds or modifies an account, and queues
' it on oNestNexusEngine. Each row is a pipe-delimited line taken either from the upload form's
' validation list or from the "FileRows" column of FilesTable. A field's position decides its tag:
' some positions get translated labels, comma lists, broker suffixes or paired payment details,
' and the rest go through ArrMNMClientInformation, indexed by position. Add and Modify follow
' separate loops, and Modify sends only columns that carry a value. Module-level state such as
' strAutoLoad, BrokerCode, Str_UserType, UserIdBroker and SourceUserId steers the mapping, and
' om_count receives the row total.
Imports com.prideren.omne.om
Imports OmneStreamEngine
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports NSE.Expander

Partial Module modRequest

#Region "ClientInformation"
    ''' <summary>
    ''' To Add or Modify Client Information
    ''' </summary>
    ''' <param name="strAdd"></param>
    Public Function AddClientInformation(ByVal strAdd As String)
        Dim counter As Integer
        Dim strRqName As String
        Dim strErrorFile As String
        'request
        Dim oCallBack As New CRqCb_client
        Dim oScope As New Object
        Dim obj_NotImpRow As DataRow()
        Dim strFileRows As String
        Dim sngCount As Double
        Dim rowCounter As Integer
        Dim rowCount As Integer
        Dim fileRow As String
        ' Only "Add" and "Modify" choose a request name, and the same strAdd value later selects
        ' which of the two column loops runs.
        If strAdd = "Add" Then
            strRqName = "om_add_account_fu"
        ElseIf strAdd = "Modify" Then
            strRqName = "om_modify_account_fu"
        End If
        ' A single request template is built once per call, and each row below asks it for a fresh
        ' message through OMgetRqMsg.
        Dim action_mess As New OMRequest(strRqName)
        Dim mVarCounter As Long
        Dim str As String
        Dim mVarUserSplit() As String
        Dim arrMVarUserSplit() As String
        Dim strBroker As String
        Dim bit As Integer
        om_count = rowCount

        ' Runs once, before any row is read, with the "ClientInformation" key for this upload
        ' type.
        DeclareArr("ClientInformation")
        ' The row count comes from the form's list by default and is replaced by the FilesTable
        ' row count when strAutoLoad is set, so both sources are walked by the same zero-based
        ' index.
        rowCount = theFileUploadForm.lstValidationFine.Items.Count
        sngCount = theFileUploadForm.lstValidationFine.Items.Count
        If strAutoLoad = True Then
            obj_NotImpRow = FilesTable.Select()
            rowCount = obj_NotImpRow.Length
            sngCount = rowCount
        End If
        ' om_count ends up holding the number of rows that will be walked, blank rows included.
        om_count = rowCount
        For rowCounter = 0 To rowCount - 1
            ' Progress is reported one-based, so the last of 10 rows reports 10 of 10.
            Progress_Bar(sngCount, rowCounter + 1)
            ' strAutoLoad is read again for every row, so each row comes from the same source that
            ' was counted above only while the flag keeps its value during the loop.
            If strAutoLoad = True Then
                fileRow = obj_NotImpRow(rowCounter)("FileRows").ToString
            Else
                If strAutoLoad = False Then
                    fileRow = theFileUploadForm.lstValidationFine.Items(rowCounter)
                End If
            End If
            ' A blank row sends nothing, but it still counts toward progress and toward the row
            ' index placed in tag 32760.
            If fileRow <> "" Then
                ' Each row gets its own message, so tags from one row never carry into the next.
                Dim routemsg As New OMNM(action_mess.OMgetRqMsg())
                ' Fields are zero-based and mVarCounter is the highest index. A row with 40 pipes
                ' gives indices 0 to 40, and both loops below stop at 40, so columns beyond the
                ' row's length are never visited.
                mVarUserSplit = Split(fileRow, "|")
                mVarCounter = UBound(mVarUserSplit)
                ' The broker used for suffixes defaults to BrokerCode. It is replaced by column 33
                ' only for a SUPER_ADMIN user whose column 33 is non-empty, and the upper-bound
                ' guard keeps shorter rows from indexing past the array.
                strBroker = BrokerCode
                If UBound(mVarUserSplit) >= 33 Then
                    If Str_UserType = "SUPER_ADMIN" And mVarUserSplit(33) <> "" Then
                        strBroker = Trim(mVarUserSplit(33))
                    End If
                End If
                If UBound(mVarUserSplit) >= 37 Then
                    If Not mVarUserSplit(37) = "" Then
                        ' Column 37 is rewritten in place before the loops, so in Add mode the
                        ' generic mapping for column 37 also sends the converted date rather than
                        ' the original text.
                        mVarUserSplit(37) = convert_to_mmddyyyy(mVarUserSplit(37))
                        routemsg.OMaddData(64935, Trim(mVarUserSplit(37)))
                    End If
                End If
                ' Column 0 is the account key for tag 54001 and is upper-cased and trimmed. Only
                ' Modify appends the broker: " ab12 " with broker XY becomes "AB12-XY" when the
                ' checkbox is ticked.
                If strAdd = "Add" Then
                    routemsg.OMaddData(54001, Trim(UCase(mVarUserSplit(0))))
                ElseIf strAdd = "Modify" Then
                    If theFileUploadForm.chkPostFixBroker.Checked Then
                        routemsg.OMaddData(54001, Trim(UCase(mVarUserSplit(0))) & "-" & strBroker)
                    Else
                        routemsg.OMaddData(54001, Trim(UCase(mVarUserSplit(0))))
                    End If
                End If

                If strAdd = "Add" Then
                    ' The Add loop starts at 1 because column 0 was sent above. Every position not
                    ' caught by a special branch falls to the generic mapping, blank values
                    ' included.
                    For counter = 1 To mVarCounter
                        If (counter = 16) Then
                            ' Unrecognised codes, including a blank column 16, add no tag 12007 at
                            ' all.
                            Select Case Trim(mVarUserSplit(16))
                                Case "NI"
                                    routemsg.OMaddData(12007, "Non-Institutional")
                                Case "NRI"
                                    routemsg.OMaddData(12007, "NRI")
                                Case "PMS"
                                    routemsg.OMaddData(12007, "PMS")
                                Case "I"
                                    routemsg.OMaddData(12007, "Institutionals")
                                Case "FN"
                                    routemsg.OMaddData(12007, "Foreign Nationals")
                                Case "NDPMS"
                                    routemsg.OMaddData(12007, "NDPMS")
                                Case "Non Individual"
                                    routemsg.OMaddData(12007, "Non Individual")
                            End Select
                        ElseIf (counter = 21) Then
                            ' Single-letter status codes become tag 54003 labels, and any other
                            ' value adds nothing.
                            Select Case Trim(mVarUserSplit(21))
                                Case "A"
                                    routemsg.OMaddData(54003, "Activated")
                                Case "D"
                                    routemsg.OMaddData(54003, "Deactivated")
                                Case "S"
                                    routemsg.OMaddData(54003, "Suspended")
                                Case "Q"
                                    routemsg.OMaddData(54003, "Square-Off")
                            End Select
                        ElseIf (counter = 22) Then
                            If UBound(mVarUserSplit) < 22 Then

                            Else
                                ' The checkbox that suffixes the account key also suffixes column
                                ' 22, so both values carry the same broker.
                                If theFileUploadForm.chkPostFixBroker.Checked Then
                                    routemsg.OMaddData(13034, Trim(UCase(mVarUserSplit(22))) & "-" & strBroker)
                                Else
                                    routemsg.OMaddData(13034, Trim(UCase(mVarUserSplit(22))))
                                End If
                            End If
                        ElseIf (counter = 33) Then
                            If UBound(mVarUserSplit) >= 33 Then
                                ' Tag 64056 takes column 33 for a SUPER_ADMIN with a non-blank
                                ' value and falls back to UserIdBroker otherwise.
                                If Str_UserType = "SUPER_ADMIN" And Trim(mVarUserSplit(33)) <> "" Then
                                    routemsg.OMaddData(64056, Trim(mVarUserSplit(33)))
                                Else
                                    routemsg.OMaddData(64056, UserIdBroker)
                                End If
                            Else
                                routemsg.OMaddData(64056, UserIdBroker)
                            End If
                        ElseIf (counter = 34) Then

                            If UBound(mVarUserSplit) < 34 Then

                            Else
                                ' Column 34 is a comma list, and each non-blank piece becomes its
                                ' own tag 64030 entry. Pieces are trimmed only for the blank test,
                                ' so "A, B" sends "A" and " B".
                                arrMVarUserSplit = Split(mVarUserSplit(34), ",")
                                If UBound(arrMVarUserSplit) >= 0 Then
                                    For bit = 0 To UBound(arrMVarUserSplit)
                                        If Trim(arrMVarUserSplit(bit)) <> "" Then
                                            routemsg.OMaddData(64030, arrMVarUserSplit(bit))
                                        End If
                                    Next
                                End If

                            End If
                        ElseIf (counter = 35) Then

                            If UBound(mVarUserSplit) < 35 Then

                            Else
                                ' Unlike column 34, each piece here is trimmed and passed through
                                ' Segments before being sent as a separate tag 64021 entry, so
                                ' "X,,Y" yields two entries.
                                arrMVarUserSplit = Split(mVarUserSplit(35), ",")
                                If UBound(arrMVarUserSplit) >= 0 Then
                                    For bit = 0 To UBound(arrMVarUserSplit)
                                        If Trim(arrMVarUserSplit(bit)) <> "" Then
                                            routemsg.OMaddData(64021, Segments(Trim(arrMVarUserSplit(bit))))

                                        End If
                                    Next

                                End If

                            End If
                        ElseIf (counter = 40) Then
                            If UBound(mVarUserSplit) < 40 Then
                            Else
                                If UBound(mVarUserSplit) >= 40 Then

                                    If Trim(mVarUserSplit(40)) <> "" Then
                                        ' Commas are turned into pipes before sending, so "a,b"
                                        ' becomes "a|b".
                                        str = Replace(mVarUserSplit(40), ",", "|")
                                        routemsg.OMaddData(42001, Trim(str))
                                    End If
                                End If
                            End If
                        ElseIf (counter = 41) Then
                            If UBound(mVarUserSplit) < 41 Then
                            Else
                                If UBound(mVarUserSplit) >= 41 Then
                                    If Trim(mVarUserSplit(41)) <> "" Then
                                        routemsg.OMaddData(42002, Trim(mVarUserSplit(41)))
                                    End If
                                End If
                            End If
                        ElseIf (counter = 42) Then
                            If UBound(mVarUserSplit) < 42 Then
                            Else
                                If UBound(mVarUserSplit) >= 42 Then
                                    If Trim(mVarUserSplit(42)) <> "" Then
                                        ' Only the exact strings "sms,mail" and "mail,sms" are
                                        ' rewritten to "mail|sms". Anything else, such as "sms,
                                        ' mail" with a space, is sent trimmed but otherwise
                                        ' unchanged.
                                        If mVarUserSplit(42) = "sms,mail" Or mVarUserSplit(42) = "mail,sms" Then
                                            mVarUserSplit(42) = "mail|sms"
                                        End If
                                        routemsg.OMaddData(42003, Trim(mVarUserSplit(42)))
                                    End If
                                End If
                            End If
                        ElseIf (counter = 18) AndAlso Trim(mVarUserSplit(18)) <> "" Then
                            ' Column 18 is sent only together with the payment mode in column 52,
                            ' and only when the row reaches column 52. When column 18 is blank,
                            ' the branch condition fails and column 18 drops through to the
                            ' generic mapping instead.
                            If UBound(mVarUserSplit) >= 52 Then
                                If Trim(mVarUserSplit(52)) <> "" Then
                                    If mVarUserSplit(52) <> "" Then
                                        ' The string is compared against integer cases, so VB
                                        ' converts it to a number: "4" and " 4 " both select NEFT,
                                        ' and a code outside 1 to 5 adds nothing. Non-numeric text
                                        ' raises a conversion error out of this function.
                                        Select Case mVarUserSplit(52)
                                            Case 1
                                                routemsg.OMaddData(64836, "CHEQUE")
                                            Case 2
                                                routemsg.OMaddData(64836, "DIRECT CREDIT")
                                            Case 3
                                                routemsg.OMaddData(64836, "ECS")
                                                ' Modes 3, 4 and 5 also send column 18, under a
                                                ' mode-specific tag (64955, 64832 or 64839). Cheque
                                                ' and direct credit send only the mode label.
                                                If mVarUserSplit(18) <> "" Then
                                                    routemsg.OMaddData(64955, mVarUserSplit(18))
                                                End If
                                            Case 4
                                                routemsg.OMaddData(64836, "NEFT")
                                                If mVarUserSplit(18) <> "" Then
                                                    routemsg.OMaddData(64832, mVarUserSplit(18))
                                                End If
                                            Case 5
                                                routemsg.OMaddData(64836, "RTGS")
                                                If mVarUserSplit(18) <> "" Then
                                                    routemsg.OMaddData(64839, mVarUserSplit(18))
                                                End If
                                        End Select
                                    End If
                                End If
                            End If
                        ElseIf (counter = 71) Then
                            ' In Add mode, column 71 is sent whenever it is non-empty, with commas
                            ' turned into pipes. Unlike Modify, there is no special handling of
                            ' "-1".
                            If UBound(mVarUserSplit) < 71 Then
                            Else
                                If mVarUserSplit(71) <> "" Then
                                    str = Replace(mVarUserSplit(71), ",", "|")
                                    routemsg.OMaddData(61622, Trim(str))
                                End If
                            End If
                        ElseIf (counter = 72) AndAlso Trim(mVarUserSplit(72)) <> "" Then
                            ' A blank column 72 fails the branch condition and falls to the
                            ' generic mapping, and so does a blank column 74.
                            If mVarUserSplit(72) <> "" Then
                                str = Replace(mVarUserSplit(72), ",", "|")
                                routemsg.OMaddData(61648, Trim(str))
                            End If
                        ElseIf (counter = 74) AndAlso Trim(mVarUserSplit(74)) <> "" Then
                            If mVarUserSplit(74) <> "" Then
                                ' Codes 1 to 15 select a holder-type label for tag 64833, and
                                ' other numbers add nothing. As with column 52, non-numeric text
                                ' raises a conversion error.
                                Select Case mVarUserSplit(74)
                                    Case 1
                                        routemsg.OMaddData(64833, "INDIVIDUAL")
                                    Case 2
                                        routemsg.OMaddData(64833, "ON BEHALF OF MINOR")
                                    Case 3
                                        routemsg.OMaddData(64833, "HUF")
                                    Case 4
                                        routemsg.OMaddData(64833, "CORPORATE")
                                    Case 5
                                        routemsg.OMaddData(64833, "NRE")
                                    Case 6
                                        routemsg.OMaddData(64833, "NRO")
                                    Case 7
                                        routemsg.OMaddData(64833, "Limited Liability Partnership")
                                    Case 8
                                        routemsg.OMaddData(64833, "AOP")
                                    Case 9
                                        routemsg.OMaddData(64833, "Public Limited Company")
                                    Case 10
                                        routemsg.OMaddData(64833, "Private Limited Company")
                                    Case 11
                                        routemsg.OMaddData(64833, "Partnership Firm")
                                    Case 12
                                        routemsg.OMaddData(64833, "Body Corporate")
                                    Case 13
                                        routemsg.OMaddData(64833, "Person of Indian Origin")
                                    Case 14
                                        routemsg.OMaddData(64833, "Trust")
                                    Case 15
                                        routemsg.OMaddData(64833, "Society")
                                End Select
                            End If
                        ElseIf (counter = 14) Then

                        ElseIf (counter = 52) AndAlso Trim(mVarUserSplit(52)) <> "" Then
                            ' A non-blank column 52 is skipped here because the column 18 branch
                            ' already uses it, while a blank one falls to the generic mapping.
                            Continue For
                        Else
                            ' Positions without a branch, such as 10, 23, 37 and 53 to 55 in Add
                            ' mode, are sent under the tag ArrMNMClientInformation holds for that
                            ' index. Column 14 never reaches this line because its branch is
                            ' empty, so it is never sent.
                            routemsg.OMaddData(ArrMNMClientInformation(counter), Trim(mVarUserSplit(counter)))
                        End If
                    Next
                Else
                    ' The Modify loop checks each column for a value, so blank fields add no tag
                    ' except where a branch below says otherwise.
                    For counter = 1 To mVarCounter
                        ' And evaluates every operand, so Trim(mVarUserSplit(counter)) runs for
                        ' every column. The index stays valid because counter never exceeds the
                        ' upper bound.
                        If counter = 16 And strAdd = "Modify" And Trim(mVarUserSplit(counter)) <> "" Then
                            Select Case Trim(mVarUserSplit(16))
                                Case "NI"
                                    routemsg.OMaddData(12007, "Non-Institutional")
                                Case "NRI"
                                    routemsg.OMaddData(12007, "NRI")
                                Case "PMS"
                                    routemsg.OMaddData(12007, "PMS")
                                Case "I"
                                    routemsg.OMaddData(12007, "Institutionals")
                                Case "FN"
                                    routemsg.OMaddData(12007, "Foreign Nationals")
                                Case "NDPMS"
                                    routemsg.OMaddData(12007, "NDPMS")
                                Case "Non Individual"
                                    routemsg.OMaddData(12007, "Non Individual")
                            End Select
                        ElseIf counter = 21 And strAdd = "Modify" And Trim(mVarUserSplit(counter)) <> "" Then
                            Select Case Trim(mVarUserSplit(21))
                                Case "A"
                                    routemsg.OMaddData(54003, "Activated")
                                Case "D"
                                    routemsg.OMaddData(54003, "Deactivated")
                                Case "S"
                                    routemsg.OMaddData(54003, "Suspended")
                                Case "Q"
                                    routemsg.OMaddData(54003, "Square-Off")
                            End Select
                        ElseIf (counter = 22) Then
                            If UBound(mVarUserSplit) < 22 Then
                            Else
                                ' As in Add mode, column 22 follows the broker-suffix checkbox.
                                If theFileUploadForm.chkPostFixBroker.Checked Then
                                    routemsg.OMaddData(13034, Trim(UCase(mVarUserSplit(22))) & "-" & strBroker)
                                Else
                                    routemsg.OMaddData(13034, Trim(UCase(mVarUserSplit(22))))
                                End If
                            End If
                        ElseIf (counter = 23) Then
                            If UBound(mVarUserSplit) < 23 Then

                            Else
                                ' Modify also treats column 23 as a broker-suffixed value for tag
                                ' 31003, even when it is blank. With the checkbox ticked and
                                ' broker XY, a blank column 23 sends "-XY", and a blank column 22
                                ' does the same above.
                                If theFileUploadForm.chkPostFixBroker.Checked Then
                                    routemsg.OMaddData(31003, Trim(UCase(mVarUserSplit(23))) & "-" & strBroker)
                                Else
                                    routemsg.OMaddData(31003, Trim(UCase(mVarUserSplit(23))))
                                End If

                            End If
                        ElseIf (counter = 34) Then

                            If UBound(mVarUserSplit) < 34 Then

                            Else
                                arrMVarUserSplit = Split(mVarUserSplit(34), ",")
                                If UBound(arrMVarUserSplit) >= 0 Then
                                    For bit = 0 To UBound(arrMVarUserSplit)
                                        If Trim(arrMVarUserSplit(bit)) <> "" Then
                                            routemsg.OMaddData(64030, arrMVarUserSplit(bit))
                                        End If
                                    Next
                                End If
                            End If
                        ElseIf (counter = 35) Then

                            If UBound(mVarUserSplit) < 35 Then

                            Else
                                arrMVarUserSplit = Split(mVarUserSplit(35), ",")
                                If UBound(arrMVarUserSplit) >= 0 Then
                                    For bit = 0 To UBound(arrMVarUserSplit)
                                        If Trim(arrMVarUserSplit(bit)) <> "" Then
                                            routemsg.OMaddData(64021, Segments(Trim(arrMVarUserSplit(bit))))
                                        End If
                                    Next
                                End If
                            End If
                        ElseIf (counter = 40) Then
                            If UBound(mVarUserSplit) < 40 Then
                            Else
                                If UBound(mVarUserSplit) >= 40 Then
                                    If Trim(mVarUserSplit(40)) <> "" Then
                                        str = Replace(mVarUserSplit(40), ",", "|")
                                        routemsg.OMaddData(42001, Trim(str))
                                    End If
                                End If
                            End If
                        ElseIf (counter = 41) Then
                            If UBound(mVarUserSplit) < 41 Then
                            Else
                                If UBound(mVarUserSplit) >= 41 Then
                                    If Trim(mVarUserSplit(41)) <> "" Then
                                        routemsg.OMaddData(42002, Trim(mVarUserSplit(41)))
                                    End If
                                End If
                            End If
                        ElseIf (counter = 42) Then
                            If UBound(mVarUserSplit) < 42 Then
                            Else
                                If UBound(mVarUserSplit) >= 42 Then
                                    If Trim(mVarUserSplit(42)) <> "" Then
                                        If mVarUserSplit(42) = "sms,mail" Or mVarUserSplit(42) = "mail,sms" Then
                                            mVarUserSplit(42) = "mail|sms"
                                        End If
                                        routemsg.OMaddData(42003, Trim(mVarUserSplit(42)))
                                    End If
                                End If
                            End If
                        ElseIf (counter = 18) Then
                            If Trim(mVarUserSplit(18)) <> "" Then
                                ' Uses the same payment-mode pairing as Add, except that a blank
                                ' column 18 is skipped outright instead of reaching the generic
                                ' mapping.
                                If UBound(mVarUserSplit) >= 52 Then
                                    If Trim(mVarUserSplit(52)) <> "" Then
                                        If mVarUserSplit(52) <> "" Then
                                            Select Case mVarUserSplit(52)
                                                Case 1
                                                    routemsg.OMaddData(64836, "CHEQUE")
                                                Case 2
                                                    routemsg.OMaddData(64836, "DIRECT CREDIT")
                                                Case 3
                                                    routemsg.OMaddData(64836, "ECS")
                                                    If mVarUserSplit(18) <> "" Then
                                                        routemsg.OMaddData(64955, mVarUserSplit(18))
                                                    End If
                                                Case 4
                                                    routemsg.OMaddData(64836, "NEFT")
                                                    If mVarUserSplit(18) <> "" Then
                                                        routemsg.OMaddData(64832, mVarUserSplit(18))
                                                    End If
                                                Case 5
                                                    routemsg.OMaddData(64836, "RTGS")
                                                    If mVarUserSplit(18) <> "" Then
                                                        routemsg.OMaddData(64839, mVarUserSplit(18))
                                                    End If
                                            End Select
                                        End If
                                    End If
                                End If
                            End If
                        ElseIf (counter = 71) Then
                            If UBound(mVarUserSplit) < 71 Then
                            Else
                                ' "-1" acts as a marker: it sends a single space under tag 61622
                                ' instead of the text itself, while a blank column 71 sends
                                ' nothing.
                                If Trim(mVarUserSplit(71)) <> "" AndAlso Trim(mVarUserSplit(71)) <> "-1" Then
                                    str = Replace(mVarUserSplit(71), ",", "|")
                                    routemsg.OMaddData(61622, Trim(str))
                                Else
                                    If Trim(mVarUserSplit(71)) = "-1" Then
                                        routemsg.OMaddData(61622, " ")
                                    End If
                                End If
                            End If
                        ElseIf (counter = 72) Then
                            ' In Modify, a blank column 72 or 74 adds nothing, because the blank
                            ' test sits inside the branch rather than in its condition.
                            If Trim(mVarUserSplit(72)) <> "" Then
                                str = Replace(mVarUserSplit(72), ",", "|")
                                routemsg.OMaddData(61648, Trim(str))
                            End If
                        ElseIf (counter = 74) Then
                            If Trim(mVarUserSplit(74)) <> "" Then
                                If mVarUserSplit(74) <> "" Then
                                    Select Case mVarUserSplit(74)
                                        Case 1
                                            routemsg.OMaddData(64833, "INDIVIDUAL")
                                        Case 2
                                            routemsg.OMaddData(64833, "ON BEHALF OF MINOR")
                                        Case 3
                                            routemsg.OMaddData(64833, "HUF")
                                        Case 4
                                            routemsg.OMaddData(64833, "CORPORATE")
                                        Case 5
                                            routemsg.OMaddData(64833, "NRE")
                                        Case 6
                                            routemsg.OMaddData(64833, "NRO")
                                        Case 7
                                            routemsg.OMaddData(64833, "Limited Liability Partnership")
                                        Case 8
                                            routemsg.OMaddData(64833, "AOP")
                                        Case 9
                                            routemsg.OMaddData(64833, "Public Limited Company")
                                        Case 10
                                            routemsg.OMaddData(64833, "Private Limited Company")
                                        Case 11
                                            routemsg.OMaddData(64833, "Partnership Firm")
                                        Case 12
                                            routemsg.OMaddData(64833, "Body Corporate")
                                        Case 13
                                            routemsg.OMaddData(64833, "Person of Indian Origin")
                                        Case 14
                                            routemsg.OMaddData(64833, "Trust")
                                        Case 15
                                            routemsg.OMaddData(64833, "Society")
                                    End Select
                                End If
                            End If
                        ElseIf (counter = 14) Then

                        ElseIf (counter = 52) Then
                            ' Column 52 is never sent on its own in Modify. A non-blank value is
                            ' used only by the column 18 branch, and a blank one matches this
                            ' branch and adds nothing.
                            If Trim(mVarUserSplit(52)) <> "" Then
                                Continue For
                            End If
                        ElseIf (counter = 53) Then
                            ' Columns 53 to 55 get fixed tags in Modify (64033, 64035 and 64326)
                            ' instead of the generic lookup they use in Add.
                            If Trim(mVarUserSplit(53)) <> "" Then
                                routemsg.OMaddData(64033, Trim(mVarUserSplit(53)))
                            End If
                        ElseIf (counter = 54) Then
                            If Trim(mVarUserSplit(54)) <> "" Then
                                routemsg.OMaddData(64035, Trim(mVarUserSplit(54)))
                            End If
                        ElseIf (counter = 55) Then
                            If Trim(mVarUserSplit(55)) <> "" Then
                                routemsg.OMaddData(64326, Trim(mVarUserSplit(55)))
                            End If
                        Else
                            ' Column 10 is left out of Modify, as is 14, and here the tag taken
                            ' from ArrMNMClientInformation is trimmed, unlike in the Add loop.
                            If (strAdd = "Modify") And (Trim(mVarUserSplit(counter)) <> "") And (counter <> 10) Then
                                routemsg.OMaddData(Trim(ArrMNMClientInformation(counter)), Trim(mVarUserSplit(counter)))
                            End If
                        End If
                    Next
                End If
                ' Tag 64056 falls back to UserIdBroker unless a SUPER_ADMIN row supplies column
                ' 33. For Modify, column 33 itself goes through the generic mapping above. For Add,
                ' a row reaching column 33 already set the tag in the loop.
                If UBound(mVarUserSplit) >= 33 Then
                    If (Str_UserType = "SUPER_ADMIN" And Trim(mVarUserSplit(33)) <> "") Or strAdd = "Add" Then
                    Else
                        routemsg.OMaddData(64056, UserIdBroker)
                    End If
                Else
                    routemsg.OMaddData(64056, UserIdBroker)
                End If

                ' Every request also carries SourceUserId under tag 54247, whatever the mode.
                routemsg.OMaddData(54247, Trim(SourceUserId))
                ' Tag 32760 identifies the row by key, zero-based index and total. For example,
                ' key "AB12" at index 4 of 10 rows gives "AB12,4,10", and the outer Trim touches
                ' only the ends of the joined text.
                routemsg.OMaddData(32760, Trim(mVarUserSplit(0) & "," & rowCounter & "," & rowCount))
                ' The message is queued with the shared callback and scope. The function has no
                ' Return, so callers receive Nothing.
                oNestNexusEngine.addRq(routemsg, oCallBack, oScope)
                ' Drops this row's message reference before the next row builds its own.
                routemsg = Nothing
            End If
        Next
    End Function
#End Region

End Module
