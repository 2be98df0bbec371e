' Turns validated upload rows into risk-limit messages for the nest engine, sending one or two
' messages per row and updating the shared progress bar as it goes. ReqRSSScripGroup reads
' pipe-delimited strings from the upload form's fine-validation list. The other three functions
' read modDataset.File_To_DataTable, skip rows whose first column is "VALIDATE_ERROR", and use a
' per-row count column to decide which optional columns to send. Client and dealer limits are
' queued with addRq against a request template and a shared response-count callback, while scrip
' group and GRS limits go out directly with sendMsg. Each function catches any exception, shows
' its message in a box and stops processing the remaining rows.
Option Strict Off
Option Explicit On

Imports com.prideren.omne.om
Imports com.prideren.omne.ose

Partial Module modRequest

    ''' <summary>
    ''' Sends one scrip-group limit message per entry in lstValidationFine. Each entry must hold at
    ''' least four pipe-separated fields (client, scrip group, level, sequence numbers) and may hold
    ''' a fifth; an entry with fewer than four raises an index error that the Catch reports, ending
    ''' the loop.
    ''' </summary>
    Public Function ReqRSSScripGroup()
        ''#################################################################################################################################
        Try
            Dim LRecordCounter As Integer
            'go through the file
            LRecordCounter = theFileUploadForm.lstValidationFine.Items.Count

            ' Total count handed to Progress_Bar; each pass reports LRow + 1, so the last entry
            ' reports LRecords of LRecords.
            Dim LRecords As Double
            LRecords = theFileUploadForm.lstValidationFine.Items.Count

            Dim LSplitString As String
            Dim LTempArray() As String

            For LRow As Integer = 0 To LRecordCounter - 1
                ' A fresh message is built for every entry, so fields from one row never carry
                ' into the next.
                Dim LsetGroupLimits As OMNM
                LsetGroupLimits = New OMNM
                LSplitString = theFileUploadForm.lstValidationFine.Items(LRow)

                Progress_Bar(LRecords, LRow + 1)
                ' Split keeps empty fields, so "C1|G1||1,2" yields four elements with an empty
                ' level; index 3 exists, index 4 does not.
                LTempArray = (Split(LSplitString, "|"))

                LsetGroupLimits.OMaddData(31003, Trim(LTempArray(0))) 'Client ID
                ' The scrip group text passes through Segments before being sent; the other fields
                ' are only trimmed.
                LsetGroupLimits.OMaddData(63001, Segments(LTempArray(1))) 'ScripGroup
                ' A blank level is left out of the message rather than sent as empty text.
                If Not Trim(LTempArray(2)) = "" Then LsetGroupLimits.OMaddData(10106, Trim(LTempArray(2))) 'Level

                If Not Trim(LTempArray(3)) = "" Then
                    ' Commas in the sequence list become pipes after trimming, so " 1,2,3 " is
                    ' sent as "1|2|3".
                    LTempArray(3) = Replace(Trim(LTempArray(3)), ",", "|")
                    LsetGroupLimits.OMaddData(63525, Trim(LTempArray(3))) 'SequenceNumber Array
                End If

                ' The fifth field is optional: UBound guards the read, so four-field entries fall
                ' to the Else and send 0. Val also turns text into a number by its leading digits,
                ' so "7x" gives 7 and "x" gives 0. The value goes under the same tag 63525 as the
                ' sequence list above.
                If UBound(LTempArray) >= 4 AndAlso Not Trim(LTempArray(4)) = "" Then
                    LsetGroupLimits.OMaddData(63525, Val(LTempArray(4)))
                Else
                    LsetGroupLimits.OMaddData(63525, 0)
                End If
                ' Fixed text under tag 54211; the GRS messages below use the same tag with their
                ' own strings.
                LsetGroupLimits.OMaddData(54211, "set scrip group limits and rules")

                ' Sent immediately with sendMsg; unlike the client and dealer uploads, there is no
                ' response callback or row tag.
                oNestNexusEngine.sendMsg(LsetGroupLimits)
                LsetGroupLimits = Nothing


                ''#################################################################################################################################
            Next LRow

        Catch ex As Exception
            ' Any failure, including a short entry, stops the remaining entries, while entries
            ' already sent stay sent.
            MsgBox(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Queues one client limit request per validated row of File_To_DataTable. Column 6 of each row
    ''' gives how many data columns the row carries, so columns 2, 3 and 4 are read only when that
    ''' count reaches 2, 3 and 4 respectively.
    ''' </summary>
    Public Function ReqStrategyRMSLimitsClient()
        Try
            Dim LRecordCounter As Integer
            Dim LInnerLoopCounter As Integer
            Dim RecordMinusOneCheck As String
            Dim strRecordMinusOneCheck As String

            ' One callback object and one context are shared by every request in this upload, so
            ' responses for all rows arrive at the same Client_EOF instance.
            Dim Client_EOF As CRqCb_Response_count
            Client_EOF = New CRqCb_Response_count
            Dim oContext As Object
            oContext = New Object

            'go through the file
            LRecordCounter = modDataset.File_To_DataTable.Rows.Count()
            ' Starts as the full row count and is lowered by one for each VALIDATE_ERROR row met.
            ' It is kept in a String and decremented through Option Strict Off conversion.
            strRecordMinusOneCheck = modDataset.File_To_DataTable.Rows.Count() 'Checking if layout is correct

            Dim LRecords As Double
            ' One more than the row count is passed as the progress total.
            LRecords = LRecordCounter + 1

            Dim strSubscribeUser As OMRequest
            ' Created once; each row's message is built from its OMgetRqMsg, so all rows share the
            ' om_srms_limits_client_fu request shape.
            strSubscribeUser = New OMRequest("om_srms_limits_client_fu")
            Dim c_req As OMRequest

            For LRow As Integer = 0 To LRecordCounter - 1
                Progress_Bar(LRecords, LRow + 1)

                ' Rows flagged VALIDATE_ERROR in column 0 are not sent; they only lower the
                ' expected total in the Else branch.
                If modDataset.File_To_DataTable.Rows(LRow).Item(0) <> "VALIDATE_ERROR" Then

                    Dim LsetClientLimits As OMNM
                    LsetClientLimits = New OMNM(strSubscribeUser.OMgetRqMsg)

                    ' With the broker postfix box ticked, client c1 and BrokerCode B1 give C1-B1,
                    ' because the code is uppercased before the suffix is added.
                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        LsetClientLimits.OMaddData(54001, Trim(UCase(modDataset.File_To_DataTable.Rows(LRow).Item(0))) & "-" & BrokerCode)  'client code
                    Else
                        LsetClientLimits.OMaddData(54001, Trim(UCase(modDataset.File_To_DataTable.Rows(LRow).Item(0))))  'client code
                    End If

                    If Not Trim((modDataset.File_To_DataTable.Rows(LRow).Item(1))) = "" Then LsetClientLimits.OMaddData(13034, Trim((modDataset.File_To_DataTable.Rows(LRow).Item(1)))) 'Scrip Group

                    ' Extreme loss margin is lowercased and sent only if the row has at least two
                    ' data columns and the cell is not blank. Otherwise the literal "no" is sent,
                    ' so this tag is present on every request.
                    If modDataset.File_To_DataTable.Rows(LRow).Item(6) >= 2 AndAlso Not Trim((modDataset.File_To_DataTable.Rows(LRow).Item(2))) = "" Then
                        LsetClientLimits.OMaddData(64037, Trim(LCase(modDataset.File_To_DataTable.Rows(LRow).Item(2)))) 'Extreme Loss Margin
                    Else
                        LsetClientLimits.OMaddData(64037, "no")
                    End If


                    ' Credit and net limits are omitted, not defaulted, when the count is too low
                    ' or the cell is blank.
                    If modDataset.File_To_DataTable.Rows(LRow).Item(6) >= 3 Then
                        If Not Trim((modDataset.File_To_DataTable.Rows(LRow).Item(3))) = "" Then LsetClientLimits.OMaddData(64031, Trim((modDataset.File_To_DataTable.Rows(LRow).Item(3)))) 'Credit Limit
                    End If

                    If modDataset.File_To_DataTable.Rows(LRow).Item(6) >= 4 Then
                        If Not Trim((modDataset.File_To_DataTable.Rows(LRow).Item(4))) = "" Then LsetClientLimits.OMaddData(64621, Trim((modDataset.File_To_DataTable.Rows(LRow).Item(4)))) 'Net Limit
                    End If


                    LsetClientLimits.OMaddData(54247, Trim(SourceUserId)) 'user id
                    ' Tag 32760 pairs the row index with the expected total. With five rows where
                    ' row 1 is VALIDATE_ERROR, row 0 sends "0,5"; the total then drops to 4, and
                    ' rows 2, 3 and 4 send "2,4", "3,4" and "4,4".
                    LsetClientLimits.OMaddData(32760, CStr(LRow) & "," & strRecordMinusOneCheck)
                    ' The returned request handle is overwritten each pass, and replies are
                    ' handled through Client_EOF.
                    c_req = oNestNexusEngine.addRq(LsetClientLimits, Client_EOF, oContext)
                    LsetClientLimits = Nothing
                    ''#################################################################################################################################
                Else
                    ' Implicit string-to-number conversion: "5" minus 1 is stored back as "4".
                    strRecordMinusOneCheck = strRecordMinusOneCheck - 1
                End If ' else

            Next LRow
            ''End 3
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        ''End 2
    End Function

    '____________________________________________________________________________________________________________________________________________________________________________
    'use to Request file data for set GRS limits
    Public Function ReqGRSLimits(ByVal strType As String)
        ' strType picks which id tag carries column 0: "Broker" uses 64056, "clientgroup" uses
        ' 64052, and any other value sends the messages without an id. Column 10 holds the row's
        ' data-column count and gates columns 2 to 9.
        Try

            Dim LRecordCounter As Integer
            Dim LInnerLoopCounter As Integer
            Dim RecordMinusOneCheck As String
            Dim strRecordMinusOneCheck As String

            'go through the file
            LRecordCounter = modDataset.File_To_DataTable.Rows.Count()
            strRecordMinusOneCheck = modDataset.File_To_DataTable.Rows.Count()

            Dim LRecords As Double
            LRecords = LRecordCounter + 1

            For LRow As Integer = 0 To LRecordCounter - 1
                ' TradeLimits
                Dim LsetGRSLimits As OMNM
                ' TradeLimitsMargins
                Dim LsetGRSWarningMargins As OMNM
                ' Both messages are created for every row, but the warning one is only filled and
                ' sent when one of columns 7 to 9 has text.
                LsetGRSLimits = New OMNM
                LsetGRSWarningMargins = New OMNM
                Progress_Bar(LRecords, LRow + 1)

                If modDataset.File_To_DataTable.Rows(LRow).Item(0) <> "VALIDATE_ERROR" Then

                    ' First message: the trade limits, marked with the "grs warning limit" text.
                    LsetGRSLimits.OMaddData(54211, "grs warning limit")

                    If strType = "Broker" Then
                        If theFileUploadForm.chkPostFixBroker.Checked = True Then
                            LsetGRSLimits.OMaddData(64056, Trim(modDataset.File_To_DataTable.Rows(LRow).Item(0)) & "-" & BrokerCode)
                        Else
                            LsetGRSLimits.OMaddData(64056, Trim(modDataset.File_To_DataTable.Rows(LRow).Item(0)))
                        End If
                    ElseIf strType = "clientgroup" Then
                        If theFileUploadForm.chkPostFixBroker.Checked = True Then
                            LsetGRSLimits.OMaddData(64052, Trim(modDataset.File_To_DataTable.Rows(LRow).Item(0)) & "-" & BrokerCode)
                        Else
                            LsetGRSLimits.OMaddData(64052, Trim(modDataset.File_To_DataTable.Rows(LRow).Item(0)))
                        End If
                    End If


                    ' Column 1 is sent whenever it is non-blank, without checking the count in
                    ' column 10.
                    If Not Trim((modDataset.File_To_DataTable.Rows(LRow).Item(1))) = "" Then LsetGRSLimits.OMaddData(64260, Trim((modDataset.File_To_DataTable.Rows(LRow).Item(1))))
                    ' Each threshold matches the column index, so a count of 4 sends columns 2 to
                    ' 4 and skips columns 5 and 6 even if they hold text.
                    If modDataset.File_To_DataTable.Rows(LRow).Item(10) >= 2 Then
                        If Not Trim((modDataset.File_To_DataTable.Rows(LRow).Item(2))) = "" Then LsetGRSLimits.OMaddData(41324, Trim((modDataset.File_To_DataTable.Rows(LRow).Item(2)))) ''Net Delay Buy
                    End If
                    If modDataset.File_To_DataTable.Rows(LRow).Item(10) >= 3 Then
                        If Not Trim((modDataset.File_To_DataTable.Rows(LRow).Item(3))) = "" Then LsetGRSLimits.OMaddData(41325, Trim((modDataset.File_To_DataTable.Rows(LRow).Item(3)))) ''Net Delay Sell
                    End If
                    If modDataset.File_To_DataTable.Rows(LRow).Item(10) >= 4 Then
                        If Not Trim((modDataset.File_To_DataTable.Rows(LRow).Item(4))) = "" Then LsetGRSLimits.OMaddData(64033, Trim((modDataset.File_To_DataTable.Rows(LRow).Item(4)))) ''Net Inc time sec Buy
                    End If

                    If modDataset.File_To_DataTable.Rows(LRow).Item(10) >= 5 Then
                        If Not Trim((modDataset.File_To_DataTable.Rows(LRow).Item(5))) = "" Then LsetGRSLimits.OMaddData(64048, Trim((modDataset.File_To_DataTable.Rows(LRow).Item(5)))) ''Net Inc perc t0 cut Buy
                    End If

                    If modDataset.File_To_DataTable.Rows(LRow).Item(10) >= 6 Then
                        If Not Trim((modDataset.File_To_DataTable.Rows(LRow).Item(6))) = "" Then LsetGRSLimits.OMaddData(64049, Trim((modDataset.File_To_DataTable.Rows(LRow).Item(6)))) ''Net Red perc t0 cut Buy
                    End If

                    LsetGRSLimits.OMaddData(54247, Trim(SourceUserId))

                    ' Sent directly with no callback, before the warning message is considered.
                    oNestNexusEngine.sendMsg(LsetGRSLimits)

                    LsetGRSLimits = Nothing

                    'for second margin set
                    If Not Trim((modDataset.File_To_DataTable.Rows(LRow).Item(7))) = "" Or _
                    Not Trim((modDataset.File_To_DataTable.Rows(LRow).Item(8))) = "" Or _
                    Not Trim((modDataset.File_To_DataTable.Rows(LRow).Item(9))) = "" Then

                        ' Second message, reached only when at least one of columns 7, 8 or 9 is
                        ' non-blank; it repeats the id logic of the first message.
                        LsetGRSWarningMargins.OMaddData(54211, "warning limits")

                        If strType = "Broker" Then
                            If theFileUploadForm.chkPostFixBroker.Checked = True Then
                                LsetGRSWarningMargins.OMaddData(64056, Trim(modDataset.File_To_DataTable.Rows(LRow).Item(0)) & "-" & BrokerCode)
                            Else
                                LsetGRSWarningMargins.OMaddData(64056, Trim(modDataset.File_To_DataTable.Rows(LRow).Item(0)))
                            End If

                        ElseIf strType = "clientgroup" Then
                            If theFileUploadForm.chkPostFixBroker.Checked = True Then
                                LsetGRSWarningMargins.OMaddData(64052, Trim(modDataset.File_To_DataTable.Rows(LRow).Item(0)) & "-" & BrokerCode)
                            Else
                                LsetGRSWarningMargins.OMaddData(64052, Trim(modDataset.File_To_DataTable.Rows(LRow).Item(0)))
                            End If
                        End If


                        ' A row with text in column 7 but a count below 7 still sends this
                        ' message, carrying only the id and user id.
                        If modDataset.File_To_DataTable.Rows(LRow).Item(10) >= 7 Then
                            If Not Trim((modDataset.File_To_DataTable.Rows(LRow).Item(7))) = "" Then LsetGRSWarningMargins.OMaddData(64035, Trim((modDataset.File_To_DataTable.Rows(LRow).Item(7)))) ''Net Warning Value
                        End If
                        If modDataset.File_To_DataTable.Rows(LRow).Item(10) >= 8 Then
                            If Not Trim((modDataset.File_To_DataTable.Rows(LRow).Item(8))) = "" Then LsetGRSWarningMargins.OMaddData(41328, Trim((modDataset.File_To_DataTable.Rows(LRow).Item(8)))) ''Net Delay Warning Buy
                        End If
                        If modDataset.File_To_DataTable.Rows(LRow).Item(10) >= 9 Then
                            If Not Trim((modDataset.File_To_DataTable.Rows(LRow).Item(9))) = "" Then LsetGRSWarningMargins.OMaddData(41329, Trim((modDataset.File_To_DataTable.Rows(LRow).Item(9)))) ''Net Delay Warning Sell
                        End If

                        LsetGRSWarningMargins.OMaddData(54247, Trim(SourceUserId))

                        oNestNexusEngine.sendMsg(LsetGRSWarningMargins)

                        LsetGRSWarningMargins = Nothing
                    End If

                Else
                    strRecordMinusOneCheck = strRecordMinusOneCheck - 1
                End If
            Next LRow
            ''End 3
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        ''End 2
    End Function


    ''' <summary>
    ''' Queues one limit request per validated row for either dealers or client groups. strType
    ''' chooses both the request template and the id tag, and column 5 of each row is the
    ''' data-column count gating columns 2 and 3.
    ''' </summary>
    Public Function ReqStrategyRMSLimitsdealer(ByVal strType As String)
        Try
            Dim LRecordCounter As Integer
            Dim LInnerLoopCounter As Integer
            Dim RecordMinusOneCheck As String
            Dim strRecordMinusOneCheck As String
            Dim strRequestName As String


            Dim Dealer_EOF As CRqCb_Response_count
            Dealer_EOF = New CRqCb_Response_count
            Dim oContext As Object
            oContext = New Object

            'go through the file
            LRecordCounter = modDataset.File_To_DataTable.Rows.Count()
            strRecordMinusOneCheck = modDataset.File_To_DataTable.Rows.Count() 'Checking if layout is correct

            Dim LRecords As Double
            LRecords = LRecordCounter + 1

            Dim strSubscribeUser As OMRequest
            Dim c_req As OMRequest

            ' Only "dealer" and "clientgroup" set a request name here.
            If strType = "dealer" Then
                strRequestName = "om_srms_limits_dealer_fu"
            ElseIf strType = "clientgroup" Then
                strRequestName = "om_srms_limits_client_group_fu"
            End If
            strSubscribeUser = New OMRequest(strRequestName)

            For LRow As Integer = 0 To LRecordCounter - 1
                ' TradeLimits

                Progress_Bar(LRecords, LRow + 1)

                If modDataset.File_To_DataTable.Rows(LRow).Item(0) <> "VALIDATE_ERROR" Then

                    Dim LsetDealerLimits As OMNM
                    LsetDealerLimits = New OMNM(strSubscribeUser.OMgetRqMsg)

                    ' Dealer ids are uppercased before the optional broker suffix is added; client
                    ' group codes keep their case.
                    If strType = "dealer" Then
                        If theFileUploadForm.chkPostFixBroker.Checked = True Then
                            LsetDealerLimits.OMaddData(31003, Trim(UCase(modDataset.File_To_DataTable.Rows(LRow).Item(0))) & "-" & BrokerCode) 'dealer Id
                        Else
                            LsetDealerLimits.OMaddData(31003, Trim(UCase(modDataset.File_To_DataTable.Rows(LRow).Item(0)))) 'dealer Id
                        End If
                    ElseIf strType = "clientgroup" Then
                        If theFileUploadForm.chkPostFixBroker.Checked = True Then
                            LsetDealerLimits.OMaddData(64052, Trim(modDataset.File_To_DataTable.Rows(LRow).Item(0)) & "-" & BrokerCode) 'clientgroup Code
                        Else
                            LsetDealerLimits.OMaddData(64052, Trim(modDataset.File_To_DataTable.Rows(LRow).Item(0))) 'clientgroup Code
                        End If
                    End If

                    If Not Trim((modDataset.File_To_DataTable.Rows(LRow).Item(1))) = "" Then LsetDealerLimits.OMaddData(13034, Trim((modDataset.File_To_DataTable.Rows(LRow).Item(1)))) 'Scrip Group
                    ' A count of 2 sends the credit limit only; a count of 3 or more also sends
                    ' the net limit.
                    If modDataset.File_To_DataTable.Rows(LRow).Item(5) >= 2 Then
                        If Not Trim((modDataset.File_To_DataTable.Rows(LRow).Item(2))) = "" Then LsetDealerLimits.OMaddData(64031, Trim((modDataset.File_To_DataTable.Rows(LRow).Item(2)))) 'Credit Limit
                    End If
                    If modDataset.File_To_DataTable.Rows(LRow).Item(5) >= 3 Then
                        If Not Trim((modDataset.File_To_DataTable.Rows(LRow).Item(3))) = "" Then LsetDealerLimits.OMaddData(64621, Trim((modDataset.File_To_DataTable.Rows(LRow).Item(3)))) 'Net Limit
                    End If

                    LsetDealerLimits.OMaddData(54247, Trim(SourceUserId)) 'user id
                    ' Same row-index and expected-total tag as the client upload, with the total
                    ' lowered as VALIDATE_ERROR rows are passed.
                    LsetDealerLimits.OMaddData(32760, CStr(LRow) & "," & strRecordMinusOneCheck)
                    ' All rows share Dealer_EOF and oContext as the response callback and context.
                    c_req = oNestNexusEngine.addRq(LsetDealerLimits, Dealer_EOF, oContext)
                    LsetDealerLimits = Nothing
                    ''#################################################################################################################################
                Else
                    strRecordMinusOneCheck = strRecordMinusOneCheck - 1
                End If ' else

            Next LRow
            ''End 3

        Catch ex As Exception
            ' An error mid-loop leaves the rows already queued in place and skips the rest.
            MsgBox(ex.Message)
        End Try
        ''End 2
    End Function

End Module
