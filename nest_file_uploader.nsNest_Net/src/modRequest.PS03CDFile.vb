' Converts the rows in the upload form's validated list into position messages and passes each one
' to oNestNexusEngine.addRq, one request per row. Each function splits a row on commas, skips rows
' whose buy and sell quantities are both zero, looks up the contract in a preloaded DataTable, and
' fills an OMNM built from the request message of an "om_publish_cf_positions_fu" OMRequest. The
' account fields come either from module-level firm values or from the row's client code, and a
' checkbox on the form decides whether BrokerCode is appended. Two of the three functions write
' unmatched rows to the failure list, and any exception stops the loop and shows its message.
Imports com.prideren.omne.om
Imports nest_file_uploader.nsXML_Creators.CXMLFuaPositionTableCreator.enPositionTable
Imports nest_file_uploader.nsFiles.CWriter

Partial Module modRequest

#Region "Deprecated"
#Region "Carry Forward Deprecated Code"

    ''' <summary>
    ''' Handles the CD layout: quantities in fields 28 and 30, instrument type in 8, symbol in 9,
    ''' expiry in 10, strike in 11, option type in 12, price in 32, and the value sent as
    ''' StGtclOrdId in 37. The function is declared without an As clause, so it returns Object;
    ''' because nothing is assigned to it, the caller always receives Nothing.
    ''' </summary>
    Function ReqPS03CDFile() 'CDS Contracts Carry Forward
        Try
            ' Every addRq call in the loop receives this same callback instance and the same
            ' oContext.
            Dim creqCB As New CRqCb
            Dim oContext As New Object
            Dim records As Integer
            Dim delimitedstring As String
            Dim delimit() As String
            Dim lotsize As Double
            Dim produtcode As String

            Dim line, j As Integer
            Dim Ticker, token As String
            Dim PriceMultiplier As Double
            Dim TickerRow() As DataRow
            Dim Precision, PriceMultiplier_num As Integer
            Dim StrikePrice As Long
            Dim expDate As String
            Dim expDateSplit As Object
            Dim Year_Cd01 As String
            Dim Position_Cf As String
            Dim CrossCurrencyRate As Double
            Dim CrossCurrencyRows() As DataRow
            ' Counts the rows skipped because both quantities are zero, so a single log line can
            ' report them after the loop.
            Dim positions_cnt As Integer = 0
            '------------------------------------------------------------------------------------------'

            Dim ASgtFuReqPosition As New OMRequest("om_publish_cf_positions_fu")
            ' records is read once, so the loop bound does not change while rows are being sent.
            records = theFileUploadForm.lstValidationFine.Items.Count
            ' Despite its name, lotsize holds the row count and serves only as the progress bar's
            ' total.
            lotsize = theFileUploadForm.lstValidationFine.Items.Count

            ' j is zero-based, so the progress bar receives j + 1 and the last row reports records
            ' of records.
            For j = 0 To records - 1
                Dim posMsg As New OMNM(ASgtFuReqPosition.OMgetRqMsg)
                delimitedstring = theFileUploadForm.lstValidationFine.Items(j)

                '------------------------------Progress Bar -------------------------------'

                Progress_Bar(lotsize, j + 1)

                ' Fields are found by position only. A row with fewer fields than the highest
                ' index read raises an exception that ends the whole loop, after the earlier rows
                ' have already been passed to addRq.
                delimit = Split(delimitedstring, ",")

                ' Val reads leading numeric text and returns 0 for blank or non-numeric fields, so
                ' those rows are skipped here as well.
                If Val(delimit(28)) = 0 And Val(delimit(30)) = 0 Then
                    positions_cnt = positions_cnt + 1
                    Continue For
                End If

                ' Futures are looked up with StrikePrice -1 and OptionType "XX", so futures rows
                ' in the contract table must carry those values. The row's own option type field
                ' is overwritten.
                If Mid(delimit(8), 1, 3) = "FUT" Then
                    StrikePrice = -1
                    delimit(12) = "XX"

                ElseIf Mid(delimit(8), 1, 3) = "OPT" Then
                    ' The strike is scaled by 10000000 before matching. For example, a strike
                    ' field of 72.5 becomes 725000000, so the table's StrikePrice column must hold
                    ' values on that scale.
                    StrikePrice = Val(delimit(11)) * 10000000
                End If

                ' The expiry must have three hyphen-separated parts with the year last; with fewer
                ' parts, the index on the next line throws.
                expDateSplit = Split(Trim(delimit(10)), "-")

                ' Only a two-digit year is widened. A four-digit year, or a year of any other
                ' length, goes to the lookup unchanged.
                If Len(expDateSplit(2)) <> 4 Then
                    If Len(expDateSplit(2)) = 2 Then
                        ' Takes the first two digits of the current year, so with century digits
                        ' CC a year part YY becomes CCYY. The rebuilt expiry is also upper-cased,
                        ' which happens only in this branch.
                        Dim currentYear As String = Mid(Year(Now), 1, 2)
                        expDateSplit(2) = currentYear & expDateSplit(2)
                        delimit(10) = UCase(expDateSplit(0) & "-" & expDateSplit(1) & "-" & expDateSplit(2))
                    End If
                End If
                ' Every condition must match. When several contract rows match, only the first is
                ' used below.
                TickerRow = CDContractTable.Select("InstrumentName='" & Trim(delimit(8)) & " ' AND Symbol='" & Trim(delimit(9)) & "' AND ExpiryDate='" & Trim(delimit(10)) & "' AND StrikePrice ='" & Val(StrikePrice) & "' and OptionType='" & Trim(delimit(12)) & "'")

                If TickerRow.Length > 0 Then
                    token = TickerRow(0)("Token").ToString
                    ' Precision is the power of ten applied to the MTM values below. A non-integer
                    ' text here makes Integer.Parse throw, which ends the loop.
                    Precision = Integer.Parse(TickerRow(0)("Precision").ToString)
                    PriceMultiplier_num = CInt(TickerRow(0)("Multiplier"))
                    ' When field 6 is "P", the position is sent under the firm's own id; any other
                    ' value uses the client code from field 7.
                    If Trim(delimit(6)) = "P" Then
                        posMsg.OMaddData(enFcmid, Trim(UserFirmID))
                        posMsg.OMaddData(StactBacctid, "account-" & Trim(UserFirmID))

                    Else

                        'User assigned the FCM id with firm id
                        If theFileUploadForm.chkPostFixBroker.Checked = True Then
                            ' With the checkbox ticked, a client code "ab12" becomes "AB12-"
                            ' followed by BrokerCode. The account id below gets the same suffix
                            ' after "account-".
                            posMsg.OMaddData(enFcmid, Trim(UCase(delimit(7))) & "-" & BrokerCode)
                        Else
                            posMsg.OMaddData(enFcmid, Trim(UCase(delimit(7))))
                        End If

                        If theFileUploadForm.chkPostFixBroker.Checked = True Then
                            posMsg.OMaddData(StactBacctid, "account-" & Trim(UCase(delimit(7))) & "-" & BrokerCode)
                        Else
                            posMsg.OMaddData(StactBacctid, "account-" & Trim(UCase(delimit(7))))
                        End If
                    End If

                    ' The exchange id is the same for every row of this layout, and the token from
                    ' the contract lookup goes into StprodType.
                    posMsg.OMaddData(StexchangetoLogon, "cde_fo")
                    posMsg.OMaddData(StprodType, Trim(token))

                    ' When the module flag is set, the price is divided by a reference rate found
                    ' by instrument, symbol and expiry. If no rate row is found, the price is used
                    ' unchanged.
                    If boolCrossCurrencyt Then
                        CrossCurrencyRows = CrossCurrencyTable.Select("InstrumentName='" & Trim(delimit(8)) & " ' AND Symbol='" & Trim(delimit(9)) & "' AND ExpiryDate='" & Trim(delimit(10)) & "'")
                        If CrossCurrencyRows.Length > 0 Then
                            ' This tests characters 4 to 6 of the symbol, so a symbol such as
                            ' "USDJPY" takes this branch.
                            If Mid(delimit(9), 4, 3) = "JPY" Then
                                ' In this branch the stored rate is divided by 100 first: a rate
                                ' of 55 gives 0.55, and a price of 80 then becomes about 145.45.
                                ' The rate text is converted to a number implicitly, so a
                                ' non-numeric rate throws.
                                CrossCurrencyRate = CrossCurrencyRows(0)("RBIRefferencyRate").ToString / 100
                                PriceMultiplier = Val(delimit(32)) / CrossCurrencyRate
                            Else
                                PriceMultiplier = Val(delimit(32)) / CrossCurrencyRows(0)("RBIRefferencyRate").ToString
                            End If
                        Else
                            PriceMultiplier = Val(delimit(32))
                        End If
                    Else
                        PriceMultiplier = Val(delimit(32))
                    End If

                    If Val(delimit(28)) <> 0 Then
                        posMsg.OMaddData(StbuyQty, Val(delimit(28)))
                        ' The MTM value is quantity × price × 10^Precision × 1000. For 10 at 82.5
                        ' with Precision 4, that is 10 × 82.5 × 10000 × 1000 = 8,250,000,000.
                        posMsg.OMaddData(StMtmbuyQty, Val(delimit(28)) * Val(PriceMultiplier) * (10 ^ Precision) * 1000)
                    Else
                        ' A zero side is still sent, as the text "0", so the message always
                        ' contains both the buy and the sell fields.
                        posMsg.OMaddData(StbuyQty, "0")
                        posMsg.OMaddData(StMtmbuyQty, "0")
                    End If

                    If Val(delimit(30)) <> 0 Then
                        posMsg.OMaddData(StsellQty, Val(delimit(30)))
                        posMsg.OMaddData(StMtmsellQty, Val(delimit(30)) * Val(PriceMultiplier) * (10 ^ Precision) * 1000)
                    Else
                        posMsg.OMaddData(StsellQty, "0")
                        posMsg.OMaddData(StMtmsellQty, "0")
                    End If

                    ' Each row must have at least 38 fields for this index to exist.
                    posMsg.OMaddData(StGtclOrdId, Trim(delimit(37)))
                    posMsg.OMaddData(StComplianceId, "NP")
                    posMsg.OMaddData(SteStrategyDesc, UserIdBroker)
                    posMsg.OMaddData(Stislandid, Trim(SourceUserId))
                    ' getDateBOE is applied to the current time when the message is built, not to
                    ' any date in the row.
                    posMsg.OMaddData(StClamt, getDateBOE(Now))
                    posMsg.OMaddData(Stisnrioseq, "1")
                    ' Sends the zero-based row index and the total, for example "4,10" for the
                    ' fifth of ten rows. Skipped rows still use up an index, so the indexes sent
                    ' can have gaps.
                    posMsg.OMaddData(StTotalRows, j & "," & records)

                    Dim ms As OMRequest = oNestNexusEngine.addRq(posMsg, creqCB, oContext)
                    posMsg = Nothing
                Else
                    posMsg = Nothing
                    ' Each unmatched row adds three entries to the failure list: a reason, the
                    ' original row text and a separator.
                    theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the CD-Contract file uploaded")
                    theFileUploadForm.lstUpdationFailure.Items.Add(theFileUploadForm.lstValidationFine.Items(j))
                    theFileUploadForm.lstUpdationFailure.Items.Add("----------------------------------------------")
                End If
            Next
            ' Zero-quantity rows are reported only as this count; they are not listed in the
            ' failure list.
            If positions_cnt > 0 Then
                WriteLog("Buy and Sell Qty are ZERO in " & positions_cnt & " rows", "")
            End If
        Catch ex As Exception
            ' An exception in any row ends processing of all remaining rows and is shown in a
            ' message box; nothing is returned to signal the failure.
            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same steps as ReqPS03CDFile for the same CD layout, with these differences: it
    ''' passes a CRqCbNoResponseNeeded instance as the callback, writes the quantities under numeric
    ''' keys, sets the compliance value to "cf pos", sends no row count, and neither logs skipped
    ''' rows nor lists unmatched ones.
    ''' </summary>
    Function ReqPS03CDFile_cf() 'CDS Contracts Carry Forward
        Try
            Dim creqCB As New CRqCbNoResponseNeeded
            Dim oContext As New Object
            Dim records As Integer
            Dim delimitedstring As String
            Dim delimit() As String
            Dim lotsize As Double

            Dim line, j As Integer
            Dim Ticker, token As String
            Dim PriceMultiplier As Double
            Dim TickerRow() As DataRow
            Dim Precision, PriceMultiplier_num As Integer
            Dim StrikePrice As Long
            Dim expDate As String
            Dim expDateSplit As Object
            Dim Year_Cd01 As String
            Dim Position_Cf As String
            Dim CrossCurrencyRate As Double
            Dim CrossCurrencyRows() As DataRow
            '------------------------------------------------------------------------------------------'

            Dim ASgtFuReqPosition As New OMRequest("om_publish_cf_positions_fu")
            records = theFileUploadForm.lstValidationFine.Items.Count
            lotsize = theFileUploadForm.lstValidationFine.Items.Count

            For j = 0 To records - 1
                Dim posMsg As New OMNM(ASgtFuReqPosition.OMgetRqMsg)
                delimitedstring = theFileUploadForm.lstValidationFine.Items(j)

                '------------------------------Progress Bar -------------------------------'

                Progress_Bar(lotsize, j + 1)

                delimit = Split(delimitedstring, ",")

                ' Zero-quantity rows are dropped silently here; no count is kept.
                If Val(delimit(28)) = 0 And Val(delimit(30)) = 0 Then
                    Continue For
                End If

                If Mid(delimit(8), 1, 3) = "FUT" Then
                    StrikePrice = -1
                    delimit(12) = "XX"

                ElseIf Mid(delimit(8), 1, 3) = "OPT" Then
                    StrikePrice = Val(delimit(11)) * 10000000
                End If

                expDateSplit = Split(Trim(delimit(10)), "-")

                If Len(expDateSplit(2)) <> 4 Then
                    If Len(expDateSplit(2)) = 2 Then
                        Dim currentYear As String = Mid(Year(Now), 1, 2)
                        expDateSplit(2) = currentYear & expDateSplit(2)
                        delimit(10) = UCase(expDateSplit(0) & "-" & expDateSplit(1) & "-" & expDateSplit(2))
                    End If
                End If
                TickerRow = CDContractTable.Select("InstrumentName='" & Trim(delimit(8)) & " ' AND Symbol='" & Trim(delimit(9)) & "' AND ExpiryDate='" & Trim(delimit(10)) & "' AND StrikePrice ='" & Val(StrikePrice) & "' and OptionType='" & Trim(delimit(12)) & "'")

                If TickerRow.Length > 0 Then
                    token = TickerRow(0)("Token").ToString
                    Precision = Integer.Parse(TickerRow(0)("Precision").ToString)
                    PriceMultiplier_num = CInt(TickerRow(0)("Multiplier"))
                    If Trim(delimit(6)) = "P" Then
                        posMsg.OMaddData(enFcmid, Trim(UserFirmID))
                        posMsg.OMaddData(StactBacctid, "account-" & Trim(UserFirmID))

                    Else

                        'User assigned the FCM id with firm id
                        If theFileUploadForm.chkPostFixBroker.Checked = True Then
                            posMsg.OMaddData(enFcmid, Trim(UCase(delimit(7))) & "-" & BrokerCode)
                        Else
                            posMsg.OMaddData(enFcmid, Trim(UCase(delimit(7))))
                        End If

                        If theFileUploadForm.chkPostFixBroker.Checked = True Then
                            posMsg.OMaddData(StactBacctid, "account-" & Trim(UCase(delimit(7))) & "-" & BrokerCode)
                        Else
                            posMsg.OMaddData(StactBacctid, "account-" & Trim(UCase(delimit(7))))
                        End If
                    End If

                    posMsg.OMaddData(StexchangetoLogon, "cde_fo")
                    posMsg.OMaddData(StprodType, Trim(token))

                    If boolCrossCurrencyt Then
                        CrossCurrencyRows = CrossCurrencyTable.Select("InstrumentName='" & Trim(delimit(8)) & " ' AND Symbol='" & Trim(delimit(9)) & "' AND ExpiryDate='" & Trim(delimit(10)) & "'")
                        If CrossCurrencyRows.Length > 0 Then
                            If Mid(delimit(9), 4, 3) = "JPY" Then
                                CrossCurrencyRate = CrossCurrencyRows(0)("RBIRefferencyRate").ToString / 100
                                PriceMultiplier = Val(delimit(32)) / CrossCurrencyRate
                            Else
                                PriceMultiplier = Val(delimit(32)) / CrossCurrencyRows(0)("RBIRefferencyRate").ToString
                            End If
                        Else
                            PriceMultiplier = Val(delimit(32))
                        End If
                    Else
                        PriceMultiplier = Val(delimit(32))
                    End If

                    If Val(delimit(28)) <> 0 Then
                        ' Key 64770 receives the field 28 quantity and 64772 its MTM; 64771 and
                        ' 64773 do the same for field 30. The MTM formula is the same as in
                        ' ReqPS03CDFile.
                        posMsg.OMaddData(64770, Val(delimit(28)))
                        posMsg.OMaddData(64772, Val(delimit(28)) * Val(PriceMultiplier) * (10 ^ Precision) * 1000)
                    Else
                        posMsg.OMaddData(64770, "0")
                        posMsg.OMaddData(64772, "0")
                    End If

                    If Val(delimit(30)) <> 0 Then
                        posMsg.OMaddData(64771, Val(delimit(30)))
                        posMsg.OMaddData(64773, Val(delimit(30)) * Val(PriceMultiplier) * (10 ^ Precision) * 1000)
                    Else
                        posMsg.OMaddData(64771, "0")
                        posMsg.OMaddData(64773, "0")
                    End If

                    posMsg.OMaddData(StGtclOrdId, Trim(delimit(37)))
                    posMsg.OMaddData(StComplianceId, "cf pos")
                    posMsg.OMaddData(SteStrategyDesc, UserIdBroker)
                    posMsg.OMaddData(Stislandid, Trim(SourceUserId))
                    posMsg.OMaddData(StClamt, getDateBOE(Now))
                    posMsg.OMaddData(Stisnrioseq, "1")
                    ' Each matched row is queued through the shared engine with the callback
                    ' created above.
                    Dim ms As OMRequest = oNestNexusEngine.addRq(posMsg, creqCB, oContext)
                    posMsg = Nothing
                Else
                    ' Unmatched rows are discarded without any entry in the failure list.
                    posMsg = Nothing
                End If

            Next

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Handles the DGCX layout: a date in field 0, account type in 3, client code in 4, instrument
    ''' type in 5, contract identifier in 6, maturity in 7, quantities in lots in 24 and 26, and
    ''' price in 28. Contracts are found by their unique identifier instead of by instrument, symbol
    ''' and expiry.
    ''' </summary>
    Function ReqPS03DGCXFile() 'DGCX Contracts
        Try
            Dim creqCB As New CRqCb
            Dim oContext As New Object
            Dim records As Integer
            Dim delimitedstring As String
            Dim delimit() As String, ClearingAmounts As Object
            Dim lotsize As Double

            Dim line, j As Integer
            Dim Ticker, token As String
            Dim TickerRow() As DataRow
            Dim Precision As Integer
            Dim StrikePrice As Long
            Dim expDate As String
            Dim Position_Cf As String
            Dim positions_cnt As Integer = 0
            Dim lotsize_Val As String
            '------------------------------------------------------------------------------------------'

            Dim ASgtFuReqPosition As New OMRequest("om_publish_cf_positions_fu")
            records = theFileUploadForm.lstValidationFine.Items.Count
            lotsize = theFileUploadForm.lstValidationFine.Items.Count

            For j = 0 To records - 1
                Dim posMsg As New OMNM(ASgtFuReqPosition.OMgetRqMsg)

                '------------------------------Progress Bar -------------------------------'

                Progress_Bar(lotsize, j + 1)
                delimitedstring = theFileUploadForm.lstValidationFine.Items(j)
                delimit = Split(delimitedstring, ",")
                ' Zero-quantity rows are counted and skipped before the maturity check, so they
                ' never reach the failure list.
                If Val(delimit(24)) = 0 And Val(delimit(26)) = 0 Then
                    positions_cnt = positions_cnt + 1
                    Continue For
                End If

                If Mid(delimit(5), 1, 3) = "FUT" Then
                    StrikePrice = 0
                    delimit(9) = ""

                ElseIf Mid(delimit(5), 1, 3) = "OPT" Then
                    StrikePrice = Val(delimit(8))
                End If

                ' Both fields are converted to Date using the current culture's rules, so text
                ' that is not a valid date throws and ends the whole loop.
                Dim outMaturity As Date = delimit(7)
                Dim inFrontDate As Date = delimit(0)
                ' Only a maturity strictly later than the field 0 date continues. A maturity equal
                ' to or earlier than that date counts as expired, so two equal dates fail.
                If outMaturity > inFrontDate Then
                Else
                    posMsg = Nothing
                    theFileUploadForm.lstUpdationFailure.Items.Add("Position Settlement date Expired")
                    theFileUploadForm.lstUpdationFailure.Items.Add(theFileUploadForm.lstValidationFine.Items(j))
                    theFileUploadForm.lstUpdationFailure.Items.Add("----------------------------------------------")
                    Continue For
                End If
                ' Only the first row with a matching identifier is used, and LotSize and Precision
                ' come from that row.
                TickerRow = DGCXContractTable.Select("UniqueIdentifier='" & Trim(delimit(6)) & "'")

                If TickerRow.Length > 0 Then
                    token = TickerRow(0)("Token").ToString
                    ' lotsize_Val stays a string, and Visual Basic converts it to a number in each
                    ' multiplication below, so a non-numeric LotSize throws.
                    lotsize_Val = TickerRow(0)("LotSize").ToString
                    Precision = CInt(TickerRow(0)("Precision").ToString)

                    If Trim(delimit(3)) = "P" Then
                        posMsg.OMaddData(enFcmid, Trim(UserFirmID))
                        posMsg.OMaddData(StactBacctid, "account-" & Trim(UserFirmID))
                    Else
                        'User assigned the FCM id with firm id
                        If theFileUploadForm.chkPostFixBroker.Checked = True Then
                            posMsg.OMaddData(enFcmid, Trim(UCase(delimit(4))) & "-" & BrokerCode)
                        Else
                            posMsg.OMaddData(enFcmid, Trim(UCase(delimit(4))))
                        End If

                        If theFileUploadForm.chkPostFixBroker.Checked = True Then
                            posMsg.OMaddData(StactBacctid, "account-" & Trim(UCase(delimit(4))) & "-" & BrokerCode)
                        Else
                            posMsg.OMaddData(StactBacctid, "account-" & Trim(UCase(delimit(4))))
                        End If
                    End If
                    Dim ExcCode As String
                    ExcCode = "dgx_fo"
                    posMsg.OMaddData(StexchangetoLogon, ExcCode)
                    posMsg.OMaddData(StprodType, Trim(token))

                    If Val(delimit(24)) <> 0 Then
                        ' Quantities are sent in units, lots times lot size: 3 lots with a LotSize
                        ' of 100 gives 300.
                        posMsg.OMaddData(StbuyQty, Val(delimit(24)) * lotsize_Val)
                        ' The field 28 price is used for both sides. For 3 lots at 1.5 with
                        ' Precision 2 and LotSize 100: 3 × 1.5 × 100 × 100 = 45000. Unlike the CD
                        ' layout, there is no factor of 1000 and no currency conversion.
                        posMsg.OMaddData(StMtmbuyQty, Val(delimit(24)) * Val(delimit(28)) * (10 ^ Precision) * lotsize_Val)
                    Else
                        posMsg.OMaddData(StbuyQty, "0")
                        posMsg.OMaddData(StMtmbuyQty, "0")
                    End If

                    If Val(delimit(26)) <> 0 Then
                        posMsg.OMaddData(StsellQty, Val(delimit(26)) * lotsize_Val)
                        posMsg.OMaddData(StMtmsellQty, Val(delimit(26)) * Val(delimit(28)) * (10 ^ Precision) * lotsize_Val)
                    Else
                        posMsg.OMaddData(StsellQty, "0")
                        posMsg.OMaddData(StMtmsellQty, "0")
                    End If

                    ' The order id takes the product code currently shown on the form, so it is
                    ' the same for every row rather than a value from the row.
                    posMsg.OMaddData(StGtclOrdId, Trim(theFileUploadForm.cmbProductCode.Text))
                    posMsg.OMaddData(StComplianceId, "NP")
                    posMsg.OMaddData(SteStrategyDesc, UserIdBroker)
                    posMsg.OMaddData(Stislandid, Trim(SourceUserId))
                    posMsg.OMaddData(StClamt, getDateBOE(Now))
                    posMsg.OMaddData(Stisnrioseq, "1")
                    ' Uses the same "index,total" format as ReqPS03CDFile, with a zero-based
                    ' index.
                    posMsg.OMaddData(StTotalRows, j & "," & records)
                    Dim ms As OMRequest = oNestNexusEngine.addRq(posMsg, creqCB, oContext)
                    posMsg = Nothing
                Else
                    posMsg = Nothing
                    ' Here the reason and the row text share a single entry, and no separator is
                    ' added.
                    theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the Contract file uploaded " & theFileUploadForm.lstValidationFine.Items(j))
                End If
            Next

            ' Expired and unmatched rows are not included in this count.
            If positions_cnt > 0 Then
                WriteLog("Buy and Sell Qty are ZERO in " & positions_cnt & " rows", "")
            End If
        Catch ex As Exception
            ' As in the other functions, an exception abandons the remaining rows after its
            ' message is shown.
            MsgBox(ex.Message)
        End Try
    End Function

#End Region
#End Region
End Module
