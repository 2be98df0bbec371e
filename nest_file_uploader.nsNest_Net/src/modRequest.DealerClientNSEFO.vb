' Turns each validated position row on the upload form into a position-publish request and queues
' it on the Nest engine. For each comma-separated row it skips rows whose two quantities are zero,
' builds a strike key and a four-digit-year expiry, and looks up the contract in the table for the
' row's segment. It then scales quantity and price by that contract's fields and adds the tagged
' values to a message. Rows with no matching contract go to the failure list instead. All requests
' share one callback object and one custom tag, and an exception stops the remaining rows and
' shows only a message box.
Option Strict Off
Option Explicit On

Imports OmneStreamEngine.com.omnesys.omne
Imports OmneStreamEngine.com.omnesys.omne.om
Imports System.Data.OleDb
Imports System.Math

Partial Module modRequest
    ''' <summary>
    ''' Rows are read by index, so each row needs at least 13 fields. Field 2 is the segment and
    ''' field 3 the instrument, whose first three letters pick futures or options. Fields 4 to 7 are
    ''' symbol, expiry, strike and option type. Fields 8 and 9 are the buy quantity and price, 10
    ''' and 11 the sell quantity and price, and field 12 is sent as tag 64030.
    ''' </summary>
    Function ReqDealerClientPositionNSEFO()
        Try
            Dim oRqCb As New CRqCb
            Dim omCustomTag As Object
            Dim ArrSplitFileData() As String
            Dim Group_Id As Object
            Dim percent As Double
            Dim CountingRecord As Integer
            Dim BatchCntr As Integer
            Dim Qty As Long
            Dim YearPrefix As String
            Dim DupCheckNse As String
            Dim ArrContractDetail() As DataRow
            Dim nseToken As Long
            Dim StrikePrice As Long
            Dim PriceNum As Double
            Dim PriceDen As Double
            Dim GeneralNum As Double
            Dim GeneralDen As Double
            Dim CDPrecision As Integer
            Dim CDmultiplier As Integer

            omCustomTag = New Object
            ' Both counters hold the row count; percent is passed to Progress_Bar as the total,
            ' and BatchCntr also goes into tag 32760.
            BatchCntr = theFileUploadForm.lstValidationFine.Items.Count
            percent = theFileUploadForm.lstValidationFine.Items.Count
            Dim oRqNSE As OMRequest = New OMRequest("om_publish_cf_positions_fu")
            Dim CheckINWeights As String = ""
            ' INWEIGHTS is read once before the loop and is only consulted for ncx_fo rows.
            fetche_config_value("INWEIGHTS", CheckINWeights)
            For CountingRecord = 0 To BatchCntr - 1
                ' A fresh message is built from the request for every row, so no tags carry over
                ' from the previous row.
                Dim bb As OMNM = New OMNM(oRqNSE.OMgetRqMsg)

                DupCheckNse = theFileUploadForm.lstValidationFine.Items(CountingRecord)
                ' Progress is reported 1-based, so the last row reports the full count.
                Call Progress_Bar(percent, CountingRecord + 1)
                ArrSplitFileData = Split(DupCheckNse, ",")

                ' Val returns 0 for blank or non-numeric text, so a row with empty or zero buy and
                ' sell quantities is also skipped without any failure entry.
                Select Case Val(ArrSplitFileData(8)) = 0 And Val(ArrSplitFileData(10)) = 0
                    Case True
                        GoTo SKIP
                    Case Else
                End Select
                ' The strike key must match the StrikePrice column of the contract tables. For
                ' options, a strike of 83.25 on cde_fo gives 83.25 * 10^7 = 832500000, 150.5 on
                ' mcx_sx gives 1505000, and 18000 elsewhere gives 1800000. The Double result is
                ' converted implicitly to Long.
                If Mid(ArrSplitFileData(3), 1, 3) = "FUT" Then
                    ' Futures are looked up with strike key -1, except mcx_cmfo, which resets it
                    ' to 0 further down.
                    nseToken = -1
                ElseIf Mid(ArrSplitFileData(3), 1, 3) = "OPT" Then
                    If ArrSplitFileData(2) = "cde_fo" Or ArrSplitFileData(2) = "bcs_fo" Then
                        nseToken = Val(ArrSplitFileData(6)) * 10 ^ (7)
                    ElseIf ArrSplitFileData(2) = "mcx_sx" Then
                        nseToken = Val(ArrSplitFileData(6)) * (10000)
                    Else
                        nseToken = Val(ArrSplitFileData(6)) * (10 ^ 2)
                    End If
                End If

                ' A two-digit year gets the first two digits of the current year. In 2025,
                ' "27-mar-25" becomes "27-MAR-2025". Expiries already written with four digits are
                ' left as they are, casing included. Fewer than three dash-separated parts raise
                ' an exception.
                Group_Id = Split(Trim(ArrSplitFileData(5)), "-")
                If Len(Group_Id(2)) <> 4 Then
                    If Len(Group_Id(2)) = 2 Then
                        YearPrefix = Mid(Year(Now), 1, 2)
                        Group_Id(2) = YearPrefix & Group_Id(2)
                        ArrSplitFileData(5) = UCase(Group_Id(0) & "-" & Group_Id(1) & "-" & Group_Id(2))
                    End If
                End If
                Dim strSplit As String = ""
                If ArrSplitFileData(2) = "nse_fo" Then
                    ' The filter appends a trailing space to the instrument name and compares the
                    ' strike key as text, so both must match the table's stored strings exactly.
                    ArrContractDetail = ContractTable.Select("InstrumentName='" & Trim(ArrSplitFileData(3)) & " " & "' AND Symbol='" & Trim(ArrSplitFileData(4)) & "' AND ExpiryDate='" & Trim(ArrSplitFileData(5)) & "' AND StrikePrice ='" & Trim(nseToken) & "' and OptionType='" & Trim(ArrSplitFileData(7)) & "'")

                ElseIf ArrSplitFileData(2) = "ncx_fo" Then
                    ArrContractDetail = ncdexContractTable.Select("InstrumentName='" & Trim(ArrSplitFileData(3)) & " " & "' AND Symbol='" & Trim(ArrSplitFileData(4)) & "' AND ExpiryDate='" & Trim(ArrSplitFileData(5)) & "' AND StrikePrice ='" & Val(nseToken) & "' and OptionType='" & Trim(ArrSplitFileData(7)) & "'")

                ElseIf ArrSplitFileData(2) = "mcx_fo" Then
                    ArrContractDetail = mcxContractTable.Select("InstrumentName='" & Trim(ArrSplitFileData(3)) & " " & "' AND Symbol='" & Trim(ArrSplitFileData(4)) & "' AND ExpiryDate='" & Trim(ArrSplitFileData(5)) & "' AND StrikePrice ='" & Val(nseToken) & "' and OptionType='" & Trim(ArrSplitFileData(7)) & "'")

                ElseIf ArrSplitFileData(2) = "mcx_sx" Then
                    ArrContractDetail = mcxsxContractTable.Select("InstrumentName='" & Trim(ArrSplitFileData(3)) & " " & "' AND Symbol='" & Trim(ArrSplitFileData(4)) & "' AND ExpiryDate='" & Trim(ArrSplitFileData(5)) & "' AND StrikePrice ='" & Val(nseToken) & "' and OptionType='" & Trim(ArrSplitFileData(7)) & "'")

                ElseIf ArrSplitFileData(2) = "cde_fo" Then
                    ArrContractDetail = CDContractTable.Select("InstrumentName='" & Trim(ArrSplitFileData(3)) & " " & "' AND Symbol='" & Trim(ArrSplitFileData(4)) & "' AND ExpiryDate='" & Trim(ArrSplitFileData(5)) & "' AND StrikePrice ='" & Val(nseToken) & "' and OptionType='" & Trim(ArrSplitFileData(7)) & "'")

                ElseIf ArrSplitFileData(2) = "bcs_fo" Then
                    ArrContractDetail = bse_CDContractTable.Select("InstrumentName='" & Trim(ArrSplitFileData(3)) & " " & "' AND Symbol='" & Trim(ArrSplitFileData(4)) & "' AND ExpiryDate='" & Trim(ArrSplitFileData(5)) & "' AND StrikePrice ='" & Val(nseToken) & "' and OptionType='" & Trim(ArrSplitFileData(7)) & "'")

                ElseIf ArrSplitFileData(2) = "mcx_cmfo" Then
                    ' mcx_cmfo futures use strike key 0 instead of -1.
                    If Mid(ArrSplitFileData(3), 1, 3) = "FUT" Then
                        nseToken = 0
                    End If
                    ArrContractDetail = ContractTableMCXFO.Select("InstrumentName='" & Trim(ArrSplitFileData(3)) & " " & "' AND Symbol='" & Trim(ArrSplitFileData(4)) & "' AND ExpiryDate='" & Trim(UCase(ArrSplitFileData(5))) & "' AND StrikePrice ='" & Trim(nseToken) & "' and OptionType='" & Trim(ArrSplitFileData(7)) & "'")

                ElseIf ArrSplitFileData(2) = "bse_com" Then
                    ArrContractDetail = BCX_CO_ContractTable.Select("InstrumentName='" & Trim(ArrSplitFileData(3)) & " " & "' AND Symbol='" & Trim(ArrSplitFileData(4)) & "' AND ExpiryDate='" & Trim(UCase(ArrSplitFileData(5))) & "' AND StrikePrice ='" & Val(nseToken) & "' and OptionType='" & Trim(ArrSplitFileData(7)) & "'")

                ElseIf ArrSplitFileData(2) = "nse_com" Then
                    ArrContractDetail = NSE_CO_ContractTable.Select("InstrumentName='" & Trim(ArrSplitFileData(3)) & " " & "' AND Symbol='" & Trim(ArrSplitFileData(4)) & "' AND ExpiryDate='" & Trim(UCase(ArrSplitFileData(5))) & "' AND StrikePrice ='" & Val(nseToken) & "' and OptionType='" & Trim(ArrSplitFileData(7)) & "'")
                End If
                ' Only the first matching contract row is used. Its Token becomes tag 10100.
                If ArrContractDetail.Length > 0 Then
                    strSplit = ArrContractDetail(0)("Token").ToString
                    If ArrSplitFileData(2) = "mcx_fo" Or ArrSplitFileData(2) = "mcx_sx" Or ArrSplitFileData(2) = "ncx_fo" Then
                        ' For these commodity segments the lot size converts lots to units. Empty
                        ' or zero ratio fields default to 1, so the price divisors below are never
                        ' zero from these fields.
                        Qty = CLng(ArrContractDetail(0)("LotSize"))
                        If ArrContractDetail(0)("PriceNum") = "" OrElse ArrContractDetail(0)("PriceNum") = 0 Then
                            PriceNum = 1
                        Else
                            PriceNum = ArrContractDetail(0)("PriceNum")
                        End If
                        If ArrContractDetail(0)("PriceDen") = "" OrElse ArrContractDetail(0)("PriceDen") = 0 Then
                            PriceDen = 1
                        Else
                            PriceDen = ArrContractDetail(0)("PriceDen")
                        End If
                        If ArrContractDetail(0)("GeneralNum") = "" OrElse ArrContractDetail(0)("GeneralNum") = 0 Then
                            GeneralNum = 1
                        Else
                            GeneralNum = ArrContractDetail(0)("GeneralNum")
                        End If
                        If ArrContractDetail(0)("GeneralDen") = "" OrElse ArrContractDetail(0)("GeneralDen") = 0 Then
                            GeneralDen = 1
                        Else
                            GeneralDen = ArrContractDetail(0)("GeneralDen")
                        End If
                    End If
                    If ArrSplitFileData(2) = "cde_fo" Or ArrSplitFileData(2) = "bcs_fo" Then
                        ' Currency contracts take their decimal precision and multiplier from the
                        ' contract row.
                        CDPrecision = Integer.Parse(ArrContractDetail(0)("Precision").ToString)
                        CDmultiplier = ArrContractDetail(0)("Multiplier")
                    ElseIf ArrSplitFileData(2) = "mcx_sx" Then
                        ' mcx_sx has no precision field here and is fixed at 4 decimals.
                        CDPrecision = 4
                    End If
                    ' With the broker postfix box ticked, the three identity tags all end in "-"
                    ' plus BrokerCode, e.g. "C01-B7".
                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        bb.OMaddData(31003, Trim(UCase(ArrSplitFileData(0))) & "-" & BrokerCode)
                    Else
                        bb.OMaddData(31003, Trim(UCase(ArrSplitFileData(0))))
                    End If
                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        bb.OMaddData(54001, Trim(UCase(ArrSplitFileData(1))) & "-" & BrokerCode)
                    Else
                        bb.OMaddData(54001, Trim(UCase(ArrSplitFileData(1))))
                    End If
                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        bb.OMaddData(64050, "account-" & Trim(UCase(ArrSplitFileData(1))) & "-" & BrokerCode)
                    Else
                        bb.OMaddData(64050, "account-" & Trim(UCase(ArrSplitFileData(1))))
                    End If
                    bb.OMaddData(63001, Trim(ArrSplitFileData(2)))
                    bb.OMaddData(10100, Trim(strSplit))
                    ' In every segment the buy side wins: if both quantities are non-zero, only
                    ' the buy tags (12003 "B", 54041, 54043) are added, and the sell fields are
                    ' ignored.
                    If ArrSplitFileData(2) = "mcx_fo" Then
                        If Val(ArrSplitFileData(8)) <> 0 Then
                            bb.OMaddData(12003, "B")
                            bb.OMaddData(54041, Val(ArrSplitFileData(8)) * (Qty))
                            ' Price is sent in hundredths, divided by the product of the two
                            ' ratios. With a price of 5000, GeneralNum 10 and all other ratio
                            ' fields 1, the result is 5000 * 100 / 10 = 50000.
                            bb.OMaddData(54043, (Val(ArrSplitFileData(9)) * 100) / ((GeneralNum / GeneralDen) * (PriceNum / PriceDen)))
                        ElseIf Val(ArrSplitFileData(10)) <> 0 Then
                            bb.OMaddData(12003, "S")
                            bb.OMaddData(54042, Val(ArrSplitFileData(10)) * (Qty))
                            bb.OMaddData(54044, (Val(ArrSplitFileData(11)) * 100) / ((GeneralNum / GeneralDen) * (PriceNum / PriceDen)))
                        End If

                    ElseIf ArrSplitFileData(2) = "ncx_fo" Then
                        ' With INWEIGHTS "N" the quantity is lots times lot size; with "Y" it is
                        ' sent as given. Any other value adds no side, quantity or price tags, but
                        ' the request is still queued.
                        If UCase(CheckINWeights) = "N" Then
                            If Val(ArrSplitFileData(8)) <> 0 Then
                                bb.OMaddData(12003, "B")
                                bb.OMaddData(54041, Val(ArrSplitFileData(8)) * (Qty))
                                bb.OMaddData(54043, (Val(ArrSplitFileData(9)) * 100) / ((GeneralNum / GeneralDen) * (PriceNum / PriceDen)))
                            ElseIf Val(ArrSplitFileData(10)) <> 0 Then
                                bb.OMaddData(12003, "S")
                                bb.OMaddData(54042, Val(ArrSplitFileData(10)) * (Qty))
                                bb.OMaddData(54044, (Val(ArrSplitFileData(11)) * 100) / ((GeneralNum / GeneralDen) * (PriceNum / PriceDen)))
                            End If
                        ElseIf UCase(CheckINWeights) = "Y" Then
                            If Val(ArrSplitFileData(8)) <> 0 Then
                                bb.OMaddData(12003, "B")
                                bb.OMaddData(54041, Val(ArrSplitFileData(8)))
                                bb.OMaddData(54043, (Val(ArrSplitFileData(9)) * 100) / ((GeneralNum / GeneralDen) * (PriceNum / PriceDen)))
                            ElseIf Val(ArrSplitFileData(10)) <> 0 Then
                                bb.OMaddData(12003, "S")
                                bb.OMaddData(54042, Val(ArrSplitFileData(10)))
                                bb.OMaddData(54044, (Val(ArrSplitFileData(11)) * 100) / ((GeneralNum / GeneralDen) * (PriceNum / PriceDen)))
                            End If
                        End If

                    ElseIf ArrSplitFileData(2) = "cde_fo" Then
                        If Val(ArrSplitFileData(8)) <> 0 Then
                            bb.OMaddData(12003, "B")
                            bb.OMaddData(54041, Val(ArrSplitFileData(8)))
                            ' Price is scaled by 10^precision and divided by multiplier/1000. With
                            ' precision 4 and multiplier 1000, a price of 83.2525 gives 832525.
                            bb.OMaddData(54043, (Val(ArrSplitFileData(9)) * (10 ^ CDPrecision)) / (CDmultiplier / 1000))
                        ElseIf Val(ArrSplitFileData(10)) <> 0 Then
                            bb.OMaddData(12003, "S")
                            bb.OMaddData(54042, Val(ArrSplitFileData(10)))
                            bb.OMaddData(54044, (Val(ArrSplitFileData(11)) * (10 ^ CDPrecision)) / (CDmultiplier / 1000))
                        End If
                    ElseIf ArrSplitFileData(2) = "bcs_fo" Then
                        If Val(ArrSplitFileData(8)) <> 0 Then
                            bb.OMaddData(12003, "B")
                            bb.OMaddData(54041, Val(ArrSplitFileData(8)))
                            ' Here the divisor is the raw multiplier. With precision 4 and
                            ' multiplier 1000, a price of 83.25 gives 83.25 * 10 = 832.5.
                            bb.OMaddData(54043, (Val(ArrSplitFileData(9)) * ((10 ^ CDPrecision) / CDmultiplier)))
                        ElseIf Val(ArrSplitFileData(10)) <> 0 Then
                            bb.OMaddData(12003, "S")
                            bb.OMaddData(54042, Val(ArrSplitFileData(10)))
                            bb.OMaddData(54044, (Val(ArrSplitFileData(11)) * ((10 ^ CDPrecision) / CDmultiplier)))
                        End If
                    ElseIf ArrSplitFileData(2) = "mcx_sx" Then
                        If Val(ArrSplitFileData(8)) <> 0 Then
                            bb.OMaddData(12003, "B")
                            bb.OMaddData(54041, Val(ArrSplitFileData(8)) * (Qty))
                            ' The price uses the fixed 4 decimals over the commodity ratios. With
                            ' all ratios 1, a price of 150.5 gives 1505000. The quantity is
                            ' multiplied by the lot size as for mcx_fo.
                            bb.OMaddData(54043, Val(ArrSplitFileData(9)) * 10 ^ CDPrecision / ((GeneralNum / GeneralDen) * (PriceNum / PriceDen)))
                        ElseIf Val(ArrSplitFileData(10)) <> 0 Then
                            bb.OMaddData(12003, "S")
                            bb.OMaddData(54042, Val(ArrSplitFileData(10)) * (Qty))
                            bb.OMaddData(54044, Val(ArrSplitFileData(11)) * 10 ^ CDPrecision / ((GeneralNum / GeneralDen) * (PriceNum / PriceDen)))
                        End If
                    Else
                        ' nse_fo, mcx_cmfo, bse_com and nse_com send the quantity unchanged and
                        ' the price in hundredths, e.g. 245.5 becomes 24550.
                        If Val(ArrSplitFileData(8)) <> 0 Then
                            bb.OMaddData(12003, "B")
                            bb.OMaddData(54041, Val(ArrSplitFileData(8)))
                            bb.OMaddData(54043, Val(ArrSplitFileData(9)) * 100)
                        ElseIf Val(ArrSplitFileData(10)) <> 0 Then
                            bb.OMaddData(12003, "S")
                            bb.OMaddData(54042, Val(ArrSplitFileData(10)))
                            bb.OMaddData(54044, Val(ArrSplitFileData(11)) * 100)
                        End If
                    End If
                    bb.OMaddData(64030, Trim(ArrSplitFileData(12)))
                    bb.OMaddData(54211, "NP")
                    bb.OMaddData(64056, UserIdBroker)
                    bb.OMaddData(54247, Trim(SourceUserId))
                    bb.OMaddData(50100, getDateBOE(Now))
                    bb.OMaddData(63059, "1")
                    ' The position is zero-based, so the third of ten rows is sent as "2,10".
                    ' Skipped and unmatched rows still use up an index.
                    bb.OMaddData(32760, CountingRecord & "," & BatchCntr)
                    ' Each row is queued as its own request with the shared callback and tag. The
                    ' returned request is not used here.
                    Dim oRqOm As OMRequest = oNestNexusEngine.addRq(bb, oRqCb, omCustomTag)
                    bb = Nothing

                Else
                    bb = Nothing
                    ' Each unmatched row adds three lines to the failure list: a reason, the
                    ' original row text and a separator.
                    theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the Contract file uploaded")
                    theFileUploadForm.lstUpdationFailure.Items.Add(theFileUploadForm.lstValidationFine.Items(CountingRecord))
                    theFileUploadForm.lstUpdationFailure.Items.Add("----------------------------------------------")
                End If

SKIP:
            Next CountingRecord
        Catch ex As Exception
            ' Catching here ends the loop, so the remaining rows are neither queued nor listed as
            ' failures.
            MsgBox(ex.Message)
        End Try
    End Function

End Module
