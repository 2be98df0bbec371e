' Turns each validated position record listed on the upload form into an OM request message and
' queues it on oNestNexusEngine, one message per record. All three routines share one pipeline:
' split the comma-separated record, skip rows whose fields 24 and 26 are both zero, find the
' contract in mcxContractTable to get its token and lot size, then fill account, quantity and
' value tags and call addRq. ReqmcxPS03File and ReqmcxPS04File report unmatched records in
' lstUpdationFailure and log the zero-quantity count. ReqmcxPS03File_cf skips both kinds of record
' without reporting them. The routines differ in request name, callback type and the tags used for
' account and quantities.
Imports com.prideren.omne.om

Imports omnet.cs_socket.getQuote

Partial Module modRequest

    ''' <summary>
    ''' Publishes each record under the om_publish_cf_positions_fu request with a CRqCb callback,
    ''' reading records from lstValidationFine, so validation must have filled that list before this
    ''' runs.
    ''' </summary>
    Public Sub ReqmcxPS03File()
        Try
            ' One callback object and one context object are shared by every request queued in
            ' this call.
            Dim oCFAllRqCb As New CRqCb
            Dim oCFAllRqCtx As New Object

            Dim strArr As String()
            Dim objRow As DataRow()

            Dim strExpiryDate As String
            Dim strStrikePrice As Long
            Dim nFileLine As Long
            Dim strMonth As String
            Dim strRecord As String
            Dim dblNMsgSent As Double
            Dim nTotalMsgSent As Integer

            Dim iLoopCounter As Integer
            Dim strToken As String
            Dim strYear As String
            Dim lotsize As Long

            ' Counts rows skipped because both quantities are zero; the total is reported once
            ' after the loop.
            Dim filterCount As Integer = 0

            nTotalMsgSent = theFileUploadForm.lstValidationFine.Items.Count
            dblNMsgSent = theFileUploadForm.lstValidationFine.Items.Count
            ' omreq serves only as a template: each iteration builds a fresh OMNM from its request
            ' message, so tags added for one record never carry into the next.
            Dim omreq As New OMRequest("om_publish_cf_positions_fu")

            For iLoopCounter = 0 To nTotalMsgSent - 1
                Dim oNM As New OMNM(omreq.OMgetRqMsg)
                strRecord = CStr(theFileUploadForm.lstValidationFine.Items(iLoopCounter))
                ' Progress is reported as a 1-based count against the total, so the last record
                ' passes two equal values.
                Progress_Bar(dblNMsgSent, iLoopCounter + 1)

                ' Records are plain comma splits with no quoting, and the code reads up to index
                ' 28, so a record with fewer than 29 fields throws and the Catch below ends the
                ' whole upload at that row.
                strArr = Split(strRecord, ",")

                ' Fields 24 and 26 hold lot quantities for the two sides; Val returns 0 for blank
                ' or non-numeric text, so such rows are counted as filtered too.
                If (Val(strArr(24)) = 0 And Val(strArr(26)) = 0) Then
                    filterCount = filterCount + 1
                Else
                    If Mid(Trim(strArr(5)), 1, 3) = "FUT" Then
                        strStrikePrice = -1
                        strArr(9) = "XX"
                    ElseIf Mid(Trim(strArr(5)), 1, 3) = "OPT" Then
                        ' Option strikes are scaled by 100 into a Long and later compared as text,
                        ' e.g. Val("1250.5") * 100 = 125050 matches StrikePrice '125050'.
                        strStrikePrice = Val(strArr(8)) * 100
                    End If
                    ' Futures are matched by abbreviated month and two-digit year rather than full
                    ' expiry; for a date that CDate reads as 25 Jan 2024, strMonth is "JAN" and
                    ' strYear is Mid("2024", 3, 2) = "24".
                    If Mid(Trim(strArr(5)), 1, 3) = "FUT" Then
                        strMonth = UCase(MonthName(Month(CDate(Trim(strArr(7)))), True))

                        strYear = Mid(Year(CDate(Trim(strArr(7)))), 3, 2)

                        objRow = mcxContractTable.Select("InstrumentName='" + Trim(strArr(5)) + " ' AND " + _
                        "Symbol='" + Trim(strArr(6)) + "' AND " + _
                        "Month='" + Trim(UCase(strMonth)) + "' AND " + _
                        "Year ='" + Trim(strYear) + "'")
                    Else
                        ' Other instruments expect field 7 as ddMMMyyyy and match on the rebuilt
                        ' expiry text plus strike and option type, e.g. "25JAN2024" becomes
                        ' "25-JAN-2024".
                        strExpiryDate = Mid(Trim(strArr(7)), 1, 2) + "-" + Mid(Trim(strArr(7)), 3, 3) + "-" + Mid(Trim(strArr(7)), 6, 4)

                        objRow = mcxContractTable.Select("InstrumentName='" + Trim(strArr(5)) + " ' AND " + _
                    "Symbol='" + Trim(strArr(6)) + "' AND " + _
                    "ExpiryDate='" + Trim(strExpiryDate) + "' AND " + _
                    "StrikePrice ='" & Val(strStrikePrice) & "' and " & _
                    "OptionType='" + Trim(strArr(9)) + "'")
                    End If

                    ' Only the first matching contract row is used; its Token and LotSize drive
                    ' the rest of the message.
                    If (objRow.Length > 0) Then
                        strToken = objRow(0)("Token")
                        lotsize = objRow(0)("LotSize")

                        ' Field 3 equal to "P" books the record under the user's own firm ID; any
                        ' other value uses the client code from field 4, upper-cased and, when
                        ' chkPostFixBroker is ticked, suffixed with "-" and BrokerCode, so "ab12"
                        ' becomes "AB12-" followed by the broker code.
                        If Trim(strArr(3)) = "P" Then
                            oNM.OMaddData(54001, Trim(UserFirmID))
                            oNM.OMaddData(64050, "account-" + Trim(UserFirmID))
                        Else
                            If theFileUploadForm.chkPostFixBroker.Checked = True Then
                                oNM.OMaddData(54001, Trim(UCase(strArr(4))) & "-" & BrokerCode)
                            Else
                                oNM.OMaddData(54001, Trim(UCase(strArr(4))))
                            End If
                            If theFileUploadForm.chkPostFixBroker.Checked = True Then
                                oNM.OMaddData(64050, "account-" + Trim(UCase(strArr(4))) & "-" & BrokerCode)
                            Else
                                oNM.OMaddData(64050, "account-" + Trim(UCase(strArr(4))))
                            End If
                        End If
                        oNM.OMaddData(63001, "mcx_fo")
                        oNM.OMaddData(10100, Trim(strToken))

                        ' Lots become units by multiplying by the contract lot size, and value
                        ' multiplies units by field 28 and 100; 3 lots of lot size 10 with field
                        ' 28 at 52.25 give quantity 30 and value 30 * 52.25 * 100 = 156750. A zero
                        ' side is sent as the string "0" instead of a computed number.
                        If Val(strArr(24)) <> 0 Then
                            oNM.OMaddData(54041, Val(strArr(24)) * lotsize)
                            oNM.OMaddData(54043, Val(strArr(24)) * lotsize * Val(strArr(28)) * 100)
                        Else
                            oNM.OMaddData(54041, "0")
                            oNM.OMaddData(54043, "0")
                        End If

                        ' Same conversion for field 26, sent under its own pair of tags.
                        If Val(strArr(26)) <> 0 Then
                            oNM.OMaddData(54042, Val(strArr(26)) * lotsize)
                            oNM.OMaddData(54044, Val(strArr(26)) * lotsize * Val(strArr(28)) * 100)
                        Else
                            oNM.OMaddData(54042, "0")
                            oNM.OMaddData(54044, "0")
                        End If

                        ' The product code is whatever text the form's combo box holds now,
                        ' applied to every record of the batch.
                        oNM.OMaddData(64030, Trim(theFileUploadForm.cmbProductCode.Text))
                        oNM.OMaddData(54211, "NP")
                        oNM.OMaddData(64056, UserIdBroker)
                        oNM.OMaddData(54247, Trim(SourceUserId))
                        oNM.OMaddData(50100, getDateBOE(Now))
                        oNM.OMaddData(63059, "1")
                        ' Tag 32760 carries the zero-based record index and the batch size, e.g.
                        ' "0,120" for the first of 120 records.
                        oNM.OMaddData(32760, CStr(iLoopCounter) & "," & CStr(nTotalMsgSent))
                        ' The returned request object is not used further; responses go to the
                        ' shared callback and context.
                        Dim orq As OMRequest = oNestNexusEngine.addRq(oNM, CType(oCFAllRqCb, com.prideren.omne.ose.RqCb), oCFAllRqCtx)
                        oNM = Nothing
                    Else
                        ' Unmatched records are written as three lines to the failure list: a
                        ' header, the raw record and a separator.
                        oNM = Nothing
                        theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the MCXScrips.bcp file uploaded")
                        theFileUploadForm.lstUpdationFailure.Items.Add(theFileUploadForm.lstValidationFine.Items.Item(iLoopCounter))
                        theFileUploadForm.lstUpdationFailure.Items.Add("----------------------------------------------")
                    End If
                End If
            Next

            ' Logged only when at least one row was skipped.
            If filterCount > 0 Then
                WriteLog("Buy and Sell Qty are ZERO in " & filterCount & " rows", "")
            End If
        Catch ex As Exception
            ' Any exception ends the loop at the failing record and is shown in a message box; no
            ' record after it is sent.
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the same pipeline as ReqmcxPS03File but with CRqCbNoResponseNeeded, quantity tags 64770
    ''' to 64773, the label "cf pos" and no index tag. Zero-quantity and unmatched records are
    ''' skipped without counting or reporting.
    ''' </summary>
    Public Sub ReqmcxPS03File_cf()
        Try
            Dim oCFAllRqCb As New CRqCbNoResponseNeeded
            Dim oCFAllRqCtx As New Object

            Dim strArr As String()
            Dim objRow As DataRow()

            Dim strExpiryDate As String
            Dim strStrikePrice As Long
            Dim nFileLine As Long
            Dim strMonth As String
            Dim strRecord As String
            Dim dblNMsgSent As Double
            Dim nTotalMsgSent As Integer

            Dim iLoopCounter As Integer
            Dim strToken As String
            Dim strYear As String
            Dim lotsize As Long

            nTotalMsgSent = theFileUploadForm.lstValidationFine.Items.Count
            dblNMsgSent = theFileUploadForm.lstValidationFine.Items.Count
            Dim omreq As New OMRequest("om_publish_cf_positions_fu")

            For iLoopCounter = 0 To nTotalMsgSent - 1
                Dim oNM As New OMNM(omreq.OMgetRqMsg)
                strRecord = CStr(theFileUploadForm.lstValidationFine.Items(iLoopCounter))
                Progress_Bar(dblNMsgSent, iLoopCounter + 1)

                strArr = Split(strRecord, ",")

                ' Continue For leaves this iteration's oNM unused; the next iteration creates a
                ' new one.
                If (Val(strArr(24)) = 0 And Val(strArr(26)) = 0) Then
                    Continue For
                End If
                If Mid(Trim(strArr(5)), 1, 3) = "FUT" Then
                    strStrikePrice = -1
                    strArr(9) = "XX"
                ElseIf Mid(Trim(strArr(5)), 1, 3) = "OPT" Then
                    strStrikePrice = Val(strArr(8)) * 100
                End If
                If Mid(Trim(strArr(5)), 1, 3) = "FUT" Then
                    strMonth = UCase(MonthName(Month(CDate(Trim(strArr(7)))), True))

                    strYear = Mid(Year(CDate(Trim(strArr(7)))), 3, 2)

                    objRow = mcxContractTable.Select("InstrumentName='" + Trim(strArr(5)) + " ' AND " + _
                    "Symbol='" + Trim(strArr(6)) + "' AND " + _
                    "Month='" + Trim(UCase(strMonth)) + "' AND " + _
                    "Year ='" + Trim(strYear) + "'")
                Else
                    ' Same ddMMMyyyy rebuild as in ReqmcxPS03File, e.g. "25JAN2024" becomes
                    ' "25-JAN-2024".
                    strExpiryDate = Mid(Trim(strArr(7)), 1, 2) + "-" + Mid(Trim(strArr(7)), 3, 3) + "-" + Mid(Trim(strArr(7)), 6, 4)
                    objRow = mcxContractTable.Select("InstrumentName='" + Trim(strArr(5)) + " ' AND " + _
                    "Symbol='" + Trim(strArr(6)) + "' AND " + _
                    "ExpiryDate='" + Trim(strExpiryDate) + "' AND " + _
                    "StrikePrice ='" & Val(strStrikePrice) & "' and " & _
                    "OptionType='" + Trim(strArr(9)) + "'")
                End If

                ' Only the first matching row's Token and LotSize are used.
                If (objRow.Length > 0) Then
                    strToken = objRow(0)("Token")
                    lotsize = objRow(0)("LotSize")

                    If Trim(strArr(3)) = "P" Then
                        oNM.OMaddData(54001, Trim(UserFirmID))
                        oNM.OMaddData(64050, "account-" + Trim(UserFirmID))
                    Else
                        If theFileUploadForm.chkPostFixBroker.Checked = True Then
                            oNM.OMaddData(54001, Trim(UCase(strArr(4))) & "-" & BrokerCode)
                        Else
                            oNM.OMaddData(54001, Trim(UCase(strArr(4))))
                        End If
                        If theFileUploadForm.chkPostFixBroker.Checked = True Then
                            oNM.OMaddData(64050, "account-" + Trim(UCase(strArr(4))) & "-" & BrokerCode)

                        Else
                            oNM.OMaddData(64050, "account-" + Trim(UCase(strArr(4))))
                        End If

                    End If
                    oNM.OMaddData(63001, "mcx_fo")
                    oNM.OMaddData(10100, Trim(strToken))
                    ' Same lot-to-unit and value arithmetic as in ReqmcxPS03File, under different
                    ' tags.
                    If Val(strArr(24)) <> 0 Then
                        oNM.OMaddData(64770, Val(strArr(24)) * lotsize)
                        oNM.OMaddData(64772, Val(strArr(24)) * lotsize * Val(strArr(28)) * 100)
                    Else
                        oNM.OMaddData(64770, "0")
                        oNM.OMaddData(64772, "0")
                    End If
                    If Val(strArr(26)) <> 0 Then
                        oNM.OMaddData(64771, Val(strArr(26)) * lotsize)
                        oNM.OMaddData(64773, Val(strArr(26)) * lotsize * Val(strArr(28)) * 100)
                    Else
                        oNM.OMaddData(64771, "0")
                        oNM.OMaddData(64773, "0")
                    End If
                    oNM.OMaddData(64030, Trim(theFileUploadForm.cmbProductCode.Text))
                    oNM.OMaddData(54211, "cf pos")
                    oNM.OMaddData(64056, UserIdBroker)
                    oNM.OMaddData(54247, Trim(SourceUserId))
                    oNM.OMaddData(50100, getDateBOE(Now))
                    oNM.OMaddData(63059, "1")
                    ' The shared context goes with every request, and the returned object is not
                    ' kept.
                    Dim orq As OMRequest = oNestNexusEngine.addRq(oNM, CType(oCFAllRqCb, com.prideren.omne.ose.RqCb), oCFAllRqCtx)
                    oNM = Nothing
                Else
                    ' Unmatched records are dropped with no entry in lstUpdationFailure.
                    oNM = Nothing
                End If

            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Publishes under om_upload_ps04_clntwise_publish_fu with a CRqCb callback; the account goes
    ''' into tag 20008 instead of 54001, and tag 20003 is fixed to "64704".
    ''' </summary>
    Public Sub ReqmcxPS04File()
        Try
            Dim oCFAllRqCb As New CRqCb
            Dim oCFAllRqCtx As New Object

            Dim strArr As String()
            Dim objRow As DataRow()

            Dim strExpiryDate As String
            Dim strStrikePrice As Long
            Dim nFileLine As Long
            Dim strMonth As String
            Dim strRecord As String
            Dim dblNMsgSent As Double
            Dim nTotalMsgSent As Integer

            Dim iLoopCounter As Integer
            Dim strToken As String
            Dim strYear As String
            Dim lotsize As Long
            ' Counts zero-quantity rows for the single log line after the loop.
            Dim filterCount As Integer = 0

            nTotalMsgSent = theFileUploadForm.lstValidationFine.Items.Count
            dblNMsgSent = theFileUploadForm.lstValidationFine.Items.Count
            Dim omreq As New OMRequest("om_upload_ps04_clntwise_publish_fu")

            For iLoopCounter = 0 To nTotalMsgSent - 1
                Dim oNM As New OMNM(omreq.OMgetRqMsg)
                strRecord = CStr(theFileUploadForm.lstValidationFine.Items(iLoopCounter))
                Progress_Bar(dblNMsgSent, iLoopCounter + 1)

                strArr = Split(strRecord, ",")


                If (Val(strArr(24)) = 0 And Val(strArr(26)) = 0) Then
                    filterCount = filterCount + 1
                Else
                    If Mid(Trim(strArr(5)), 1, 3) = "FUT" Then
                        strStrikePrice = -1
                        strArr(9) = "XX"
                    ElseIf Mid(Trim(strArr(5)), 1, 3) = "OPT" Then
                        strStrikePrice = Val(strArr(8)) * 100
                    End If
                    If Mid(Trim(strArr(5)), 1, 3) = "FUT" Then
                        strMonth = UCase(MonthName(Month(CDate(Trim(strArr(7)))), True))

                        strYear = Mid(Year(CDate(Trim(strArr(7)))), 3, 2)

                        objRow = mcxContractTable.Select("InstrumentName='" + Trim(strArr(5)) + " ' AND " + _
                        "Symbol='" + Trim(strArr(6)) + "' AND " + _
                        "Month='" + Trim(UCase(strMonth)) + "' AND " + _
                        "Year ='" + Trim(strYear) + "'")
                    Else
                        ' Same ddMMMyyyy expiry rebuild used for the non-futures lookup.
                        strExpiryDate = Mid(Trim(strArr(7)), 1, 2) + "-" + Mid(Trim(strArr(7)), 3, 3) + "-" + Mid(Trim(strArr(7)), 6, 4)

                        objRow = mcxContractTable.Select("InstrumentName='" + Trim(strArr(5)) + " ' AND " + _
                    "Symbol='" + Trim(strArr(6)) + "' AND " + _
                    "ExpiryDate='" + Trim(strExpiryDate) + "' AND " + _
                    "StrikePrice ='" & Val(strStrikePrice) & "' and " & _
                    "OptionType='" + Trim(strArr(9)) + "'")
                    End If

                    ' Only the first matching contract row supplies Token and LotSize.
                    If (objRow.Length > 0) Then
                        strToken = objRow(0)("Token")
                        lotsize = objRow(0)("LotSize")

                        ' Only own-firm records ("P") get a "group-" entry in tag 64050; client
                        ' records send tag 20008 alone.
                        If Trim(strArr(3)) = "P" Then
                            oNM.OMaddData(20008, Trim(UserFirmID))
                            oNM.OMaddData(64050, "group-" + Trim(UserFirmID))
                        Else
                            If theFileUploadForm.chkPostFixBroker.Checked = True Then
                                oNM.OMaddData(20008, Trim(UCase(strArr(4))) & "-" & BrokerCode)
                            Else
                                oNM.OMaddData(20008, Trim(UCase(strArr(4))))
                            End If
                        End If
                        ' Added to every matched record, whatever field 3 holds.
                        oNM.OMaddData(20003, "64704")

                        oNM.OMaddData(63001, "mcx_fo")
                        oNM.OMaddData(10100, Trim(strToken))

                        ' Quantity and value use the same lot-size and field 28 arithmetic as
                        ' ReqmcxPS03File.
                        If Val(strArr(24)) <> 0 Then
                            oNM.OMaddData(54041, Val(strArr(24)) * lotsize)
                            oNM.OMaddData(54043, Val(strArr(24)) * lotsize * Val(strArr(28)) * 100)
                        Else
                            oNM.OMaddData(54041, "0")
                            oNM.OMaddData(54043, "0")
                        End If

                        If Val(strArr(26)) <> 0 Then
                            oNM.OMaddData(54042, Val(strArr(26)) * lotsize)
                            oNM.OMaddData(54044, Val(strArr(26)) * lotsize * Val(strArr(28)) * 100)
                        Else
                            oNM.OMaddData(54042, "0")
                            oNM.OMaddData(54044, "0")
                        End If

                        oNM.OMaddData(64030, Trim(theFileUploadForm.cmbProductCode.Text))
                        oNM.OMaddData(54211, "NP")
                        oNM.OMaddData(64056, UserIdBroker)
                        oNM.OMaddData(54247, Trim(SourceUserId))
                        oNM.OMaddData(50100, getDateBOE(Now))
                        oNM.OMaddData(63059, "1")
                        ' Same index and batch-size pair as in ReqmcxPS03File.
                        oNM.OMaddData(32760, CStr(iLoopCounter) & "," & CStr(nTotalMsgSent))
                        Dim orq As OMRequest = oNestNexusEngine.addRq(oNM, CType(oCFAllRqCb, com.prideren.omne.ose.RqCb), oCFAllRqCtx)
                        oNM = Nothing
                    Else
                        ' Failure reporting follows the same three-line layout as ReqmcxPS03File.
                        oNM = Nothing
                        theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the MCXScrips.bcp file uploaded")
                        theFileUploadForm.lstUpdationFailure.Items.Add(theFileUploadForm.lstValidationFine.Items.Item(iLoopCounter))
                        theFileUploadForm.lstUpdationFailure.Items.Add("----------------------------------------------")
                    End If
                End If
            Next
            ' Logged once at the end, and only when a row was filtered.
            If filterCount > 0 Then
                WriteLog("Buy and Sell Qty are ZERO in " & filterCount & " rows", "")
            End If
        Catch ex As Exception
            ' An exception stops the upload at the failing record and is shown to the user.
            MsgBox(ex.Message)
        End Try
    End Sub

End Module
