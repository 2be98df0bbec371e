' Turns the validated PS03 rows held in the upload form's lstValidationFine list into position
' messages and passes each one to oNestNexusEngine.addRq, one request per row. Each row is split
' on commas and dropped when both field 24 and field 26 are zero. Otherwise it is matched against
' a loaded contract table by instrument, symbol, expiry, strike and option type to get token, lot
' size and precision, then filled with account, quantity and value tags. ReqBINXPS03File and
' ReqBCXPS03File report rejects in the form's lists, drive the progress bar and write summary
' logs, while ReqBINXPS03File_cf repeats the BINX mapping silently with other quantity tags and a
' CRqCbNoResponseNeeded callback. All three read module state such as the contract tables,
' UserFirmID, BrokerCode, SourceUserId and UserIdBroker, which must be filled before a call.
Imports nest_file_uploader.modGeneral
Imports com.prideren.omne.om

Partial Module modRequest

    ''' <summary>
    ''' Sends one request per BINX row, with a single CRqCb and context object shared by every addRq
    ''' call. Rows are read by position: 0 goes into tag 32760, 3 picks firm or client account, 4 is
    ''' the client code, 5 to 9 identify the contract, 24 and 26 are the buy and sell quantities,
    ''' and 28 scales the value tags.
    ''' </summary>
    Function ReqBINXPS03File()
        Dim rqCb1 As New CRqCb
        Dim oContext As New Object
        Dim arrNEWdata() As String, noOfRows As Double, ele As Object, strStrike As String
        ' icount and noOfRows hold the same count. On an empty list the loop runs zero times, and
        ' the summary still logs 0 records uploaded.
        Dim icount As Integer = theFileUploadForm.lstValidationFine.Items.Count
        noOfRows = theFileUploadForm.lstValidationFine.Items.Count
        strRemarks = ""
        Dim rowCount As Integer
        Dim noOfErrs As Integer = 0
        ' One request template serves all rows. Each iteration builds a fresh OMNM from its
        ' message, so tags never carry over from one row to the next.
        Dim varRequest As New OMRequest("om_publish_cf_positions_fu")
        Dim vardata As String
        Dim vartoken As String
        Dim iNewCash As Integer, iNewCashErr As Integer
        For rowCount = 0 To icount - 1
            ' The progress bar gets the total and the 1-based row number, so the last row reports
            ' icount of icount.
            Progress_Bar(noOfRows, rowCount + 1)
            Dim portCf As New OMNM(varRequest.OMgetRqMsg)
            vardata = CStr(theFileUploadForm.lstValidationFine.Items(rowCount))
            ' Split has no quoting, so a comma inside a field shifts every later index. A row
            ' needs at least 27 fields for the zero check and 29 once field 28 is read.
            arrNEWdata = Split(vardata, ",")
            ' Val returns 0 for blank or non-numeric text, so such quantities count as zero. When
            ' both are zero nothing is sent: the row goes to lstValidationError between a reason
            ' line and a dashed separator, and iNewCashErr counts it.
            If Val(arrNEWdata(24)) = 0 And Val(arrNEWdata(26)) = 0 Then
                iNewCashErr = iNewCashErr + 1
                theFileUploadForm.lstValidationError.Items.Add("Buy and Sell Qty are ZERO")
                theFileUploadForm.lstValidationError.Items.Add(theFileUploadForm.lstValidationFine.Items(rowCount))
                theFileUploadForm.lstValidationError.Items.Add("----------------------------------------------")
                ' The log calls are made from this loop only when the final row is rejected. An
                ' accepted final row instead carries its index and icount in tag 32760.
                If rowCount + 1 = icount Then
                    UpdateLog(rowCount & "," & icount)
                    WritetoFullLog("Upload")
                End If
            Else
                ' Futures (FUT or CPF prefix) are looked up with strike -1 and option type forced
                ' to XX. Options (OPT or CPO) use the strike from field 8.
                If Mid(arrNEWdata(5), 1, 3) = "FUT" Or Mid(arrNEWdata(5), 1, 3) = "CPF" Then
                    strStrike = -1
                    arrNEWdata(9) = "XX"
                ElseIf Mid(arrNEWdata(5), 1, 3) = "OPT" Or Mid(arrNEWdata(5), 1, 3) = "CPO" Then
                    strStrike = arrNEWdata(8)
                End If
                ' Every criterion is a string comparison built from the trimmed row fields. When
                ' several contract rows match, only the first is used.
                Dim drContractRow() As DataRow = BINXContractTable.Select("InstrumentName='" & Trim(arrNEWdata(5)) & " ' AND Symbol='" & Trim(arrNEWdata(6)) & "' AND ExpiryDate='" & Trim(arrNEWdata(7)) & "' AND StrikePrice ='" & strStrike & "' and OptionType='" & Trim(arrNEWdata(9)) & "'")
                If drContractRow.Length > 0 Then
                    vartoken = drContractRow(0)("Token").ToString
                    Dim iLot As Long
                    ' LotSize multiplies the file quantities, so a file quantity of 3 with lot
                    ' size 25 is sent as 75.
                    iLot = drContractRow(0)("LotSize")
                    '=====Price Num Denom Percise============================
                    Dim iPriceNum, iPriceDen, iGenNum, iGenDen As Double
                    Dim iPrecise As Integer
                    ' Each of these five contract values falls back to 1 when its column is empty
                    ' or zero. For Precision that means 10 ^ 1, so a missing precision scales the
                    ' value tags by 10.
                    If drContractRow(0)("PriceNum") = "" OrElse drContractRow(0)("PriceNum") = 0 Then
                        iPriceNum = 1
                    Else
                        iPriceNum = drContractRow(0)("PriceNum")
                    End If
                    If drContractRow(0)("PriceDen") = "" OrElse drContractRow(0)("PriceDen") = 0 Then
                        iPriceDen = 1
                    Else
                        iPriceDen = drContractRow(0)("PriceDen")
                    End If

                    If drContractRow(0)("GeneralNum") = "" OrElse drContractRow(0)("GeneralNum") = 0 Then
                        iGenNum = 1
                    Else
                        iGenNum = drContractRow(0)("GeneralNum")
                    End If
                    If drContractRow(0)("GeneralDen") = "" OrElse drContractRow(0)("GeneralDen") = 0 Then
                        iGenDen = 1
                    Else
                        iGenDen = drContractRow(0)("GeneralDen")
                    End If

                    If drContractRow(0)("Precision") = "" OrElse drContractRow(0)("Precision") = 0 Then
                        iPrecise = 1
                    Else
                        iPrecise = drContractRow(0)("Precision")
                    End If

                    ' A P in field 3 books the row to the firm account from UserFirmID. Any other
                    ' value uses the client code in field 4, upper-cased and trimmed, with
                    ' -BrokerCode appended when chkPostFixBroker is ticked. For client ab12 and
                    ' broker code B7 that gives AB12-B7 and account-AB12-B7.
                    If Trim(arrNEWdata(3)) = "P" Then
                        portCf.OMaddData(54001, Trim(UserFirmID))
                        portCf.OMaddData(64050, "account-" & Trim(UserFirmID))
                    Else
                        If theFileUploadForm.chkPostFixBroker.Checked = True Then
                            portCf.OMaddData(54001, Trim(UCase(arrNEWdata(4))) & "-" & BrokerCode)
                            portCf.OMaddData(64050, "account-" & Trim(UCase(arrNEWdata(4))) & "-" & BrokerCode)
                        Else
                            portCf.OMaddData(54001, Trim(UCase(arrNEWdata(4))))
                            portCf.OMaddData(64050, "account-" & Trim(UCase(arrNEWdata(4))))
                        End If
                    End If
                    portCf.OMaddData(63001, "binx_fo")
                    portCf.OMaddData(10100, Trim(vartoken))
                    ' Quantity tags get the file quantity times the lot size. Value tags get
                    ' quantity times lot times field 28 times 10 ^ precision. Example: buy 2, lot
                    ' 50, field 28 = 101.5 and precision 2 give 100 and 2 * 50 * 101.5 * 100 =
                    ' 1015000. A side with zero quantity sends 0 in both its tags.
                    If Val(arrNEWdata(24)) <> 0 Then
                        portCf.OMaddData(54041, CStr(Val(arrNEWdata(24)) * iLot))     ' buy
                        portCf.OMaddData(54043, CStr((Val(arrNEWdata(24)) * iLot * Val(arrNEWdata(28))) * (10 ^ iPrecise)))
                    Else
                        portCf.OMaddData(54041, "0")
                        portCf.OMaddData(54043, "0")
                    End If
                    If Val(arrNEWdata(26)) <> 0 Then
                        portCf.OMaddData(54042, CStr(Val(arrNEWdata(26)) * iLot))     ' sell
                        portCf.OMaddData(54044, CStr((Val(arrNEWdata(26)) * iLot * Val(arrNEWdata(28))) * (10 ^ iPrecise)))
                    Else
                        portCf.OMaddData(54042, "0")
                        portCf.OMaddData(54044, "0")
                    End If
                    ' Product type comes from the text the form's product combo shows at send
                    ' time, not from the file.
                    portCf.OMaddData(64030, Trim(theFileUploadForm.cmbProductCode.Text))    ' prdct type
                    portCf.OMaddData(54211, "NP")
                    ' The date tag is taken from Now while each row is built, not from any file
                    ' field.
                    portCf.OMaddData(50100, getDateBOE(Now))
                    portCf.OMaddData(63059, "1")
                    portCf.OMaddData(54247, Trim(SourceUserId))
                    portCf.OMaddData(64056, UserIdBroker)
                    ' Tag 32760 carries field 0 plus the zero-based row index and the total row
                    ' count. These are the same pair the rejection branches pass to UpdateLog, for
                    ' example ref,9,10 for the last of ten rows.
                    portCf.OMaddData(32760, Trim(arrNEWdata(0)) & "," & rowCount & "," & icount)
                    ' iNewCash counts rows handed to addRq, not rows the engine later confirms.
                    iNewCash = iNewCash + 1
                    ' rqCb1 and oContext are the same objects for every request in this run.
                    Dim rRqBINX = oNestNexusEngine.addRq(portCf, rqCb1, oContext)
                    portCf = Nothing
                Else
                    ' When no contract matches, nothing is sent. The row is listed in
                    ' lstUpdationFailure with the same reason, row and separator layout as the
                    ' zero-quantity case.
                    portCf = Nothing
                    theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the BINX Contract file uploaded")
                    theFileUploadForm.lstUpdationFailure.Items.Add(theFileUploadForm.lstValidationFine.Items(rowCount))
                    theFileUploadForm.lstUpdationFailure.Items.Add("----------------------------------------------")
                    If rowCount + 1 = icount Then
                        UpdateLog(rowCount & "," & icount)
                        WritetoFullLog("Upload")
                    End If
                End If
            End If
        Next
        ' The uploaded-count line is written only when no row was accepted, so the count it shows
        ' is always 0.
        If iNewCash = 0 Then
            WriteLog("PS03 File Upload - BINX : " & iNewCash & "  Records Uploaded", "")
        End If
        ' The zero-quantity summary appears only if at least one row was skipped for that reason.
        If iNewCashErr > 0 Then
            WriteLog("PS03 File Upload - BINX : Both Buy Qty and Sell Qty are ZERO: " & iNewCashErr & " Rows", "")
        End If
    End Function

    ''' <summary>
    ''' Repeats the BINX row mapping with a CRqCbNoResponseNeeded callback and no feedback on the
    ''' form: no progress bar, no error or failure list entries, no counters and no logs.
    ''' </summary>
    Function ReqBINXPS03File_cf()
        Dim rqCb1 As New CRqCbNoResponseNeeded
        Dim oContext As New Object
        Dim arrNEWdata() As String, noOfRows As Double, ele As Object, strStrike As String
        Dim icount As Integer = theFileUploadForm.lstValidationFine.Items.Count
        noOfRows = theFileUploadForm.lstValidationFine.Items.Count
        strRemarks = ""
        Dim rowCount As Integer
        Dim noOfErrs As Integer = 0
        Dim varRequest As New OMRequest("om_publish_cf_positions_fu")
        Dim vardata As String
        Dim vartoken As String
        Dim iNewCash As Integer, iNewCashErr As Integer
        For rowCount = 0 To icount - 1

            Dim portCf As New OMNM(varRequest.OMgetRqMsg)
            vardata = CStr(theFileUploadForm.lstValidationFine.Items(rowCount))
            arrNEWdata = Split(vardata, ",")
            ' The empty Then branch drops rows where both quantities are zero without recording
            ' them.
            If Val(arrNEWdata(24)) = 0 And Val(arrNEWdata(26)) = 0 Then
            Else
                If Mid(arrNEWdata(5), 1, 3) = "FUT" Or Mid(arrNEWdata(5), 1, 3) = "CPF" Then
                    strStrike = -1
                    arrNEWdata(9) = "XX"
                ElseIf Mid(arrNEWdata(5), 1, 3) = "OPT" Or Mid(arrNEWdata(5), 1, 3) = "CPO" Then
                    strStrike = arrNEWdata(8)
                End If
                Dim drContractRow() As DataRow = BINXContractTable.Select("InstrumentName='" & Trim(arrNEWdata(5)) & " ' AND Symbol='" & Trim(arrNEWdata(6)) & "' AND ExpiryDate='" & Trim(arrNEWdata(7)) & "' AND StrikePrice ='" & strStrike & "' and OptionType='" & Trim(arrNEWdata(9)) & "'")
                If drContractRow.Length > 0 Then
                    vartoken = drContractRow(0)("Token").ToString
                    Dim iLot As Long
                    iLot = drContractRow(0)("LotSize")
                    '=====Price Num Denom Percise============================
                    Dim iPriceNum, iPriceDen, iGenNum, iGenDen As Double
                    Dim iPrecise As Integer
                    If drContractRow(0)("PriceNum") = "" OrElse drContractRow(0)("PriceNum") = 0 Then
                        iPriceNum = 1
                    Else
                        iPriceNum = drContractRow(0)("PriceNum")
                    End If
                    If drContractRow(0)("PriceDen") = "" OrElse drContractRow(0)("PriceDen") = 0 Then
                        iPriceDen = 1
                    Else
                        iPriceDen = drContractRow(0)("PriceDen")
                    End If

                    If drContractRow(0)("GeneralNum") = "" OrElse drContractRow(0)("GeneralNum") = 0 Then
                        iGenNum = 1
                    Else
                        iGenNum = drContractRow(0)("GeneralNum")
                    End If
                    If drContractRow(0)("GeneralDen") = "" OrElse drContractRow(0)("GeneralDen") = 0 Then
                        iGenDen = 1
                    Else
                        iGenDen = drContractRow(0)("GeneralDen")
                    End If

                    If drContractRow(0)("Precision") = "" OrElse drContractRow(0)("Precision") = 0 Then
                        iPrecise = 1
                    Else
                        iPrecise = drContractRow(0)("Precision")
                    End If

                    If Trim(arrNEWdata(3)) = "P" Then
                        portCf.OMaddData(54001, Trim(UserFirmID))
                        portCf.OMaddData(64050, "account-" & Trim(UserFirmID))
                    Else
                        If theFileUploadForm.chkPostFixBroker.Checked = True Then
                            portCf.OMaddData(54001, Trim(UCase(arrNEWdata(4))) & "-" & BrokerCode)
                            portCf.OMaddData(64050, "account-" & Trim(UCase(arrNEWdata(4))) & "-" & BrokerCode)
                        Else
                            portCf.OMaddData(54001, Trim(UCase(arrNEWdata(4))))
                            portCf.OMaddData(64050, "account-" & Trim(UCase(arrNEWdata(4))))
                        End If
                    End If
                    portCf.OMaddData(63001, "binx_fo")
                    portCf.OMaddData(10100, Trim(vartoken))
                    ' Uses the same arithmetic as ReqBINXPS03File but writes tags 64770 to 64773.
                    ' Example: sell 4, lot 25, field 28 = 10 and precision 1 give 100 and 4 * 25 *
                    ' 10 * 10 = 10000.
                    If Val(arrNEWdata(24)) <> 0 Then
                        portCf.OMaddData(64770, CStr(Val(arrNEWdata(24)) * iLot))     ' buy
                        portCf.OMaddData(64772, CStr((Val(arrNEWdata(24)) * iLot * Val(arrNEWdata(28))) * (10 ^ iPrecise)))
                    Else
                        portCf.OMaddData(64770, "0")
                        portCf.OMaddData(64772, "0")
                    End If
                    If Val(arrNEWdata(26)) <> 0 Then
                        portCf.OMaddData(64771, CStr(Val(arrNEWdata(26)) * iLot))     ' sell
                        portCf.OMaddData(64773, CStr((Val(arrNEWdata(26)) * iLot * Val(arrNEWdata(28))) * (10 ^ iPrecise)))
                    Else
                        portCf.OMaddData(64771, "0")
                        portCf.OMaddData(64773, "0")
                    End If
                    portCf.OMaddData(64030, Trim(theFileUploadForm.cmbProductCode.Text))    ' prdct type
                    ' Tag 54211 is cf pos here instead of NP, and no 32760 tag is added, so these
                    ' requests carry no row index.
                    portCf.OMaddData(54211, "cf pos")
                    portCf.OMaddData(50100, getDateBOE(Now))
                    portCf.OMaddData(63059, "1")
                    portCf.OMaddData(54247, Trim(SourceUserId))
                    portCf.OMaddData(64056, UserIdBroker)
                    Dim rRqBINX = oNestNexusEngine.addRq(portCf, rqCb1, oContext)
                    portCf = Nothing
                Else
                    ' An unmatched contract is dropped with no failure entry, unlike the other two
                    ' functions.
                    portCf = Nothing

                End If
            End If
        Next

    End Function

    ''' <summary>
    ''' BSE commodity counterpart of ReqBINXPS03File. It looks rows up in BCX_CO_ContractTable,
    ''' sends bse_com as tag 63001, recognises only FUT and OPT prefixes, and normalises the expiry
    ''' date before the lookup.
    ''' </summary>
    Function ReqBCXPS03File()
        Dim rqCb1 As New CRqCb
        Dim oContext As New Object
        Dim arrNEWdata() As String, noOfRows As Double, ele As Object, strStrike As String
        Dim icount As Integer = theFileUploadForm.lstValidationFine.Items.Count
        noOfRows = theFileUploadForm.lstValidationFine.Items.Count
        strRemarks = ""
        Dim rowCount As Integer
        Dim noOfErrs As Integer = 0
        Dim varRequest As New OMRequest("om_publish_cf_positions_fu")
        Dim vardata As String
        Dim vartoken As String
        Dim iNewCash As Integer, iNewCashErr As Integer
        For rowCount = 0 To icount - 1
            Progress_Bar(noOfRows, rowCount + 1)
            Dim portCf As New OMNM(varRequest.OMgetRqMsg)
            vardata = CStr(theFileUploadForm.lstValidationFine.Items(rowCount))
            arrNEWdata = Split(vardata, ",")
            If Val(arrNEWdata(24)) = 0 And Val(arrNEWdata(26)) = 0 Then
                iNewCashErr = iNewCashErr + 1
                theFileUploadForm.lstValidationError.Items.Add("Buy and Sell Qty are ZERO")
                theFileUploadForm.lstValidationError.Items.Add(theFileUploadForm.lstValidationFine.Items(rowCount))
                theFileUploadForm.lstValidationError.Items.Add("----------------------------------------------")
                If rowCount + 1 = icount Then
                    UpdateLog(rowCount & "," & icount)
                    WritetoFullLog("Upload")
                End If
            Else
                ' Only FUT and OPT are recognised here; CPF and CPO get neither branch.
                If Mid(arrNEWdata(5), 1, 3) = "FUT" Then
                    strStrike = -1
                    arrNEWdata(9) = "XX"
                ElseIf Mid(arrNEWdata(5), 1, 3) = "OPT" Then
                    strStrike = arrNEWdata(8)

                End If
                ' All spaces become dashes, so the expiry splits into day, month and year. At
                ' least three parts are needed, or arrDateParts(2) fails.
                arrNEWdata(7) = Replace(arrNEWdata(7), " ", "-", 1, , vbBinaryCompare)
                Dim arrDateParts As Object = Split(Trim(arrNEWdata(7)), "-")
                ' A two-digit year is prefixed with the first two digits of the current year.
                ' Example: 15 jan 25 becomes 15-jan-25, then 15-JAN-2025. Four-digit years keep
                ' the dashed form without upper-casing, and other lengths pass through unchanged.
                If Len(arrDateParts(2)) <> 4 Then
                    If Len(arrDateParts(2)) = 2 Then
                        Dim sCentury = Mid(Year(Now), 1, 2)
                        arrDateParts(2) = sCentury & arrDateParts(2)
                        arrNEWdata(7) = UCase(arrDateParts(0) & "-" & arrDateParts(1) & "-" & arrDateParts(2))
                    End If
                End If
                Dim drContractRow() As DataRow = BCX_CO_ContractTable.Select("InstrumentName='" & Trim(arrNEWdata(5)) & " ' AND Symbol='" & Trim(arrNEWdata(6)) & "' AND ExpiryDate='" & Trim(arrNEWdata(7)) & "' AND StrikePrice ='" & strStrike & "' and OptionType='" & Trim(arrNEWdata(9)) & "'")
                If drContractRow.Length > 0 Then
                    'Execute bcx 
                    vartoken = drContractRow(0)("Token").ToString

                    ' Unlike the BINX path there is no fallback here. Precision must parse as
                    ' integer text and LotSize must convert to Integer, or the call throws and the
                    ' remaining rows are not processed.
                    Dim pricePrecise As Integer = Integer.Parse(drContractRow(0)("Precision").ToString)
                    Dim iLot As Integer = CInt(drContractRow(0)("LotSize"))


                    If Trim(arrNEWdata(3)) = "P" Then
                        portCf.OMaddData(54001, Trim(UserFirmID))
                        portCf.OMaddData(64050, "account-" & Trim(UserFirmID))
                    Else
                        If theFileUploadForm.chkPostFixBroker.Checked = True Then
                            portCf.OMaddData(54001, Trim(UCase(arrNEWdata(4))) & "-" & BrokerCode)
                            portCf.OMaddData(64050, "account-" & Trim(UCase(arrNEWdata(4))) & "-" & BrokerCode)
                        Else
                            portCf.OMaddData(54001, Trim(UCase(arrNEWdata(4))))
                            portCf.OMaddData(64050, "account-" & Trim(UCase(arrNEWdata(4))))
                        End If
                    End If
                    ' Apart from the bse_com marker and the contract table, the message fields
                    ' match the BINX upload, including tag 32760 for row tracking.
                    portCf.OMaddData(63001, "bse_com")
                    portCf.OMaddData(10100, Trim(vartoken))         'token
                    If Val(arrNEWdata(24)) <> 0 Then
                        portCf.OMaddData(54041, CStr(Val(arrNEWdata(24)) * iLot))     ' buy
                        portCf.OMaddData(54043, CStr((Val(arrNEWdata(24)) * iLot * Val(arrNEWdata(28))) * (10 ^ pricePrecise)))
                    Else
                        portCf.OMaddData(54041, "0")
                        portCf.OMaddData(54043, "0")
                    End If
                    If Val(arrNEWdata(26)) <> 0 Then
                        portCf.OMaddData(54042, CStr(Val(arrNEWdata(26)) * iLot))     ' sell
                        portCf.OMaddData(54044, CStr((Val(arrNEWdata(26)) * iLot * Val(arrNEWdata(28))) * (10 ^ pricePrecise)))
                    Else
                        portCf.OMaddData(54042, "0")
                        portCf.OMaddData(54044, "0")
                    End If
                    portCf.OMaddData(64030, Trim(theFileUploadForm.cmbProductCode.Text))    ' prdct type
                    portCf.OMaddData(54211, "NP")
                    portCf.OMaddData(50100, getDateBOE(Now))
                    portCf.OMaddData(63059, "1")
                    portCf.OMaddData(54247, Trim(SourceUserId))
                    portCf.OMaddData(64056, UserIdBroker)
                    portCf.OMaddData(32760, Trim(arrNEWdata(0)) & "," & rowCount & "," & icount)
                    iNewCash = iNewCash + 1
                    Dim rRqBCX = oNestNexusEngine.addRq(portCf, rqCb1, oContext)
                    portCf = Nothing
                Else
                    portCf = Nothing
                    theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the BCX Contract file uploaded")
                    theFileUploadForm.lstUpdationFailure.Items.Add(theFileUploadForm.lstValidationFine.Items(rowCount))
                    theFileUploadForm.lstUpdationFailure.Items.Add("----------------------------------------------")
                    If rowCount + 1 = icount Then
                        UpdateLog(rowCount & "," & icount)
                        WritetoFullLog("Upload")
                    End If
                End If
            End If
        Next
        ' The summary rules are the same as in ReqBINXPS03File, but the lines carry a BSE-COM
        ' label.
        If iNewCash = 0 Then
            WriteLog("PS03 File Upload BSE-COM : " & iNewCash & "  Records Uploaded", "")
        End If
        If iNewCashErr > 0 Then
            WriteLog("PS03 File Upload  BSE-COM : Both Buy Qty and Sell Qty are ZERO: " & iNewCashErr & " Rows", "")
        End If
    End Function


End Module
