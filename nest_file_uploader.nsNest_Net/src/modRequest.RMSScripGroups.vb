' Turns the rows of the upload form's lstValidationFine list into messages for the
' om_add_scrip_groups, om_delete_scrip_group or om_assign_scrip_groups request and queues each one
' on oNestNexusEngine.addRq. Every function walks the list in order and advances Progress_Bar. For
' each row it starts a fresh OMNM from one OMRequest template, fills numeric tags from the row,
' then appends the source user, the broker user and a "row,total" tag before sending. All messages
' from one call share a single modCallBack.CRqCb callback and a single state object. Only the add
' path resolves trading symbols against the scrip and contract tables, and it lists the rows it
' cannot resolve in lstUpdationFailure instead of sending them.
#If Not _MINIREQ_ Then
Imports com.prideren.omne.ose
Imports com.prideren.omne.om
#End If

Module modRequest

    ''' <summary>
    ''' Each row is a pipe-separated line. Field 0 is the group, field 1 is a comma list and field 2
    ''' is the segment. Fields 3, 4, 5, 9 and 10 are used as symbol, instrument, expiry, strike and
    ''' option type. Fields 6–8 and 11–17 are copied straight to tags. Fields 0–2 are read with no
    ''' bounds check, so every row needs at least three fields.
    ''' </summary>
    Function ReqAddRMSScripGroup()
        Dim oRqCb As New modCallBack.CRqCb
        Dim oRqState As Object = New Object()
        Dim oRq As OMRequest
        Dim oRqMsgx As OMNM
        Dim dblTotalCount As Double
        Dim dblProcessedCount As Integer
        ' Holds the strike value used in the contract lookups and sent under tag 66: -1 for
        ' futures, otherwise the strike scaled per segment.
        Dim lngIndex As Long
        Dim lngIndexMax As Integer
        Dim strInputLine As String
        Dim strInputs() As String
        Dim strDateArr() As String
        Dim timestamp As DateTime
        Dim blnNext As Boolean
        Dim strIDX As String
        Dim drRes() As DataRow
        Dim strTradeSymbol As String

        lngIndexMax = theFileUploadForm.lstValidationFine.Items.Count
        dblTotalCount = theFileUploadForm.lstValidationFine.Items.Count
        ' One template serves every row, and each row starts its message from oRq.OMgetRqMsg().
        oRq = New OMRequest("om_add_scrip_groups")

        For dblProcessedCount = 0 To lngIndexMax - 1
            strInputLine = CStr(theFileUploadForm.lstValidationFine.Items(dblProcessedCount))

            ' Progress gets the 1-based row number, so the third row of ten reports 3 of 10.
            Progress_Bar(dblTotalCount, dblProcessedCount + 1)

            strInputs = Split(strInputLine, "|")
            ' blnNext turns True once the row qualifies for a symbol path. While it stays False,
            ' the raw-field block further down runs instead.
            blnNext = False
            oRqMsgx = New OMNM(oRq.OMgetRqMsg())
            oRqMsgx.OMaddData(64283, Trim(strInputs(0)))
            ' Commas in field 1 become pipes, so "A,B" is sent as "A|B".
            oRqMsgx.OMaddData(10025, Replace(strInputs(1), ",", "|"))
            oRqMsgx.OMaddData(63001, Trim(strInputs(2)))
            ' For a bse_cm row with at least 4 fields, field 3 is a
            ' Scripcode that is swapped for its TradingSymbol. An unknown code is reported and the
            ' row is skipped.
            If Trim(strInputs(2)) = "bse_cm" AndAlso UBound(strInputs) >= 3 AndAlso Trim(strInputs(3)) <> "" Then
                drRes = SCRIPmasTable.Select("Scripcode='" + Trim(strInputs(3)) + "'")
                If drRes.Length > 0 Then
                    strTradeSymbol = drRes(0)("TradingSymbol")
                    oRqMsgx.OMaddData(63100, Trim(strTradeSymbol))
                    blnNext = True

                Else
                    theFileUploadForm.lstUpdationFailure.Items.Add("Invalid Scripcode : Row no. " & (dblProcessedCount + 1) & ", " & strInputLine)
                    GoTo Next_Row
                End If
            ElseIf Trim(strInputs(2)) = "nse_cm" AndAlso UBound(strInputs) >= 4 AndAlso Trim(strInputs(3)) <> "" AndAlso Trim(strInputs(4)) <> "" Then
                ' For nse_cm the symbol is built without a lookup: fields "ABC" and "EQ" give
                ' "ABC-EQ". With fewer fields or a blank one, blnNext stays False and the raw path
                ' sends them.
                oRqMsgx.OMaddData(63100, (Trim(strInputs(3)) + "-" + Trim(strInputs(4))))
                blnNext = True
            End If
            ' Any other segment takes the contract-lookup path only when the row has at least 11
            ' fields and fields 3, 4, 5, 9 and 10 are all non-blank. Otherwise it falls through to
            ' the raw path.
            If (Trim(strInputs(2)) <> "bse_cm" And Trim(strInputs(2)) <> "nse_cm") Then
                If UBound(strInputs) >= 10 Then
                    If Trim(strInputs(3)) <> "" And (Trim(strInputs(4)) <> "") And (Trim(strInputs(5)) <> "") And Trim(strInputs(9)) <> "" And Trim(strInputs(10)) <> "" Then
                        ' blnNext is set before any lookup. A segment outside the six handled
                        ' below therefore sends no tag 63100 and also skips the raw block.
                        blnNext = True
                        ' Strike scaling keys on the first three characters of field 4. FUT gives
                        ' -1, and OPT multiplies the strike by 10000000 for cde_fo, 10000 for
                        ' mcx_sx and 100 otherwise.
                        If Mid(strInputs(4), 1, 3) = "FUT" Then
                            lngIndex = -1
                        ElseIf Mid(strInputs(4), 1, 3) = "OPT" Then
                            If Trim(strInputs(2)) = "cde_fo" Then
                                ' Example: Val("82.5") * 10000000 = 825000000, which fits in the
                                ' Long.
                                lngIndex = Val(strInputs(9)) * 10000000
                            ElseIf Trim(strInputs(2)) = "mcx_sx" Then
                                lngIndex = Val(strInputs(9)) * 10000
                            Else
                                lngIndex = Val(strInputs(9)) * 100
                            End If

                        End If
                        ' This check runs after the scaling above, so bse_fo always uses strike ×
                        ' 100, replacing even the FUT value of -1.
                        If Trim(strInputs(2)) = "bse_fo" Then
                            lngIndex = Val(strInputs(9)) * 100

                        End If
                        ' Field 5 is read as slash-separated day/month/year. The month comes from
                        ' characters 4–5, which assumes a two-digit day. strIDX is compared with
                        ' ExpiryDate as text, so its layout must match the table's.
                        strDateArr = Split(Trim(strInputs(5)), "/")
                        strIDX = strDateArr(0) + "-" + GetMonth(CInt(Mid(strInputs(5), 4, 2))) + "-" + strDateArr(2)
                        ' Any exception in the lookups shows a message, and Exit For ends the
                        ' whole upload, so neither this row nor any later row is sent.
                        Try
                            ' Each lookup filters by instrument, symbol, expiry, strike and option
                            ' type and takes TradingSymbol from the first match. No match lists
                            ' the row in lstUpdationFailure and skips it.
                            If Trim(strInputs(2)) = "nse_fo" Then
                                drRes = ContractTable.Select("InstrumentName='" + Trim(strInputs(4)) + " '" + " AND Symbol='" + Trim(strInputs(3)) + "'" + " AND ExpiryDate='" + Trim(strIDX) + "'" + " AND StrikePrice ='" + Trim(CStr(lngIndex)) + "'" & " and OptionType='" + Trim(strInputs(10)) + "'")
                                If drRes.Length > 0 Then
                                    ' The same filter runs a second time here to read
                                    ' TradingSymbol from its first row.
                                    strTradeSymbol = ContractTable.Select("InstrumentName='" + Trim(strInputs(4)) + " '" + " AND Symbol='" + Trim(strInputs(3)) + "'" + " AND ExpiryDate='" + Trim(strIDX) + "'" + " AND StrikePrice ='" + Trim(CStr(lngIndex)) + "'" & " and OptionType='" + Trim(strInputs(10)) + "'")(0).Item("TradingSymbol").ToString()
                                    oRqMsgx.OMaddData(63100, Trim(strTradeSymbol))
                                Else
                                    theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the Contract file : Row no. " & (dblProcessedCount + 1) & ", " & strInputLine)
                                    GoTo Next_Row
                                End If
                            ElseIf Trim(strInputs(2)) = "ncx_fo" Then
                                drRes = ncdexContractTable.Select("InstrumentName='" + Trim(strInputs(4)) + " '" + " AND Symbol='" + Trim(strInputs(3)) + "'" + " AND ExpiryDate='" + Trim(strIDX) + "'" + " AND StrikePrice ='" + Trim(CStr(lngIndex)) + "'" & " and OptionType='" + Trim(strInputs(10)) + "'")
                                If drRes.Length > 0 Then
                                    strTradeSymbol = ncdexContractTable.Select("InstrumentName='" + Trim(strInputs(4)) + " '" + " AND Symbol='" + Trim(strInputs(3)) + "'" + " AND ExpiryDate='" + Trim(strIDX) + "'" + " AND StrikePrice ='" + Trim(CStr(lngIndex)) + "'" & " and OptionType='" + Trim(strInputs(10)) + "'")(0).Item("TradingSymbol").ToString()
                                    oRqMsgx.OMaddData(63100, Trim(strTradeSymbol))
                                Else
                                    theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the ncdex_contract file : Row no. " & (dblProcessedCount + 1) & ", " & strInputLine)
                                    GoTo Next_Row
                                End If
                            ElseIf Trim(strInputs(2)) = "mcx_fo" Then
                                drRes = mcxContractTable.Select("InstrumentName='" + Trim(strInputs(4)) + " '" + " AND Symbol='" + Trim(strInputs(3)) + "'" + " AND ExpiryDate='" + Trim(strIDX) + "'" + " AND StrikePrice ='" + Trim(CStr(lngIndex)) + "'" & " and OptionType='" + Trim(strInputs(10)) + "'")
                                If drRes.Length > 0 Then
                                    strTradeSymbol = drRes(0)("TradingSymbol")
                                    oRqMsgx.OMaddData(63100, Trim(strTradeSymbol))
                                Else
                                    theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the MCXScrips.bcp file : Row no. " & (dblProcessedCount + 1) & ", " & strInputLine)
                                    GoTo Next_Row
                                End If
                            ElseIf Trim(strInputs(2)) = "cde_fo" Then
                                drRes = CDContractTable.Select("InstrumentName='" + Trim(strInputs(4)) + " '" + " AND Symbol='" + Trim(strInputs(3)) + "'" + " AND ExpiryDate='" + Trim(strIDX) + "'" + " AND StrikePrice ='" + Trim(CStr(lngIndex)) + "'" & " and OptionType='" + Trim(strInputs(10)) + "'")
                                If drRes.Length > 0 Then
                                    strTradeSymbol = drRes(0)("TradingSymbol")
                                    oRqMsgx.OMaddData(63100, Trim(strTradeSymbol))
                                Else
                                    theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the cd_contract file : Row no. " & (dblProcessedCount + 1) & ", " & strInputLine)
                                    GoTo Next_Row
                                End If
                            ElseIf Trim(strInputs(2)) = "mcx_sx" Then
                                ' For mcx_sx and bse_fo the strike text comes from Val(lngIndex)
                                ' joined with &. For a whole number this gives the same digits as
                                ' CStr.
                                drRes = mcxsxContractTable.Select("InstrumentName='" + Trim(strInputs(4)) + " '" + " AND Symbol='" + Trim(strInputs(3)) + "'" + " AND ExpiryDate='" + Trim(strIDX) + "'" + " AND StrikePrice ='" & Val(lngIndex) & "'" & " and OptionType='" + Trim(strInputs(10)) + "'")
                                If drRes.Length > 0 Then
                                    strTradeSymbol = drRes(0)("TradingSymbol")
                                    oRqMsgx.OMaddData(63100, Trim(strTradeSymbol))
                                Else
                                    theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the cd_contract file : Row no. " & (dblProcessedCount + 1) & ", " & strInputLine)
                                    GoTo Next_Row
                                End If
                            ElseIf Trim(strInputs(2)) = "bse_fo" Then
                                drRes = BFOContractTable.Select("InstrumentName='" + Trim(strInputs(4)) + " '" + " AND Symbol='" + Trim(strInputs(3)) + "'" + " AND ExpiryDate='" + Trim(strIDX) + "'" + " AND StrikePrice ='" & Val(lngIndex) & "'" & " and OptionType='" + Trim(strInputs(10)) + "'")
                                If drRes.Length > 0 Then
                                    strTradeSymbol = drRes(0)("TradingSymbol")
                                    oRqMsgx.OMaddData(63100, Trim(strTradeSymbol))
                                Else
                                    theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the BFO_Contract.csv file : Row no. " & (dblProcessedCount + 1) & ", " & strInputLine)
                                    GoTo Next_Row
                                End If
                            End If
                        Catch ex As Exception
                            MsgBox("Upload the Contract file. This file is not uploaded")
                            Exit For
                        End Try
                    End If
                End If
            End If
            ' Raw path. It runs for bse_cm with a blank or missing field 3, for nse_cm missing
            ' field 3 or 4, and for other segments with fewer than 11 fields or a blank required
            ' field.
            If blnNext = False Then
                If UBound(strInputs) >= 3 Then
                    If Trim(strInputs(3)) <> "" Then
                        oRqMsgx.OMaddData(3, Trim(strInputs(3)))
                    End If
                End If

                If UBound(strInputs) >= 4 Then
                    If Trim(strInputs(4)) <> "" Then

                        ' nse_cm sends field 4 under 10610; every other segment sends it under
                        ' 10106.
                        If Trim(strInputs(2)) = "nse_cm" Then
                            oRqMsgx.OMaddData(10610, Trim(strInputs(4)))
                        Else
                            oRqMsgx.OMaddData(10106, Trim(strInputs(4)))
                        End If
                    End If
                End If

                If UBound(strInputs) >= 5 Then
                    If Trim(strInputs(5)) <> "" Then
                        strDateArr = Split(Trim(strInputs(5)), "/")
                        Try
                            ' The date is built as year, month, day. On failure a message is
                            ' shown, and the row is reported and skipped.
                            timestamp = New DateTime(CInt(strDateArr(2)), CInt(twoDigit(strDateArr(1))), CInt(twoDigit(strDateArr(0))))
                            ' The parsed DateTime is turned back into text, and that text is what
                            ' getDateBOE reads.
                            strIDX = timestamp
                        Catch ex As Exception
                            MsgBox(ex.Message)
                            theFileUploadForm.lstUpdationFailure.Items.Add("Invalid Expiry Date : Row no. " & (dblProcessedCount + 1) & ", " & strInputLine)
                            GoTo Next_Row
                        End Try
                        ' Tag 46002 is getDateBOE's result plus a segment offset: +86399 for
                        ' bse_fo, +106199 for mcx_fo, and -315513000 + 52200 (net -315460800) for
                        ' any other segment. The last test always holds once mcx_fo is ruled out.
                        If Trim(strInputs(2)) = "bse_fo" Then
                            oRqMsgx.OMaddData(46002, CStr(getDateBOE(Trim(strIDX)) + 86399))
                        ElseIf Trim(strInputs(2)) = "mcx_fo" Then
                            oRqMsgx.OMaddData(46002, CStr(getDateBOE(Trim(strIDX)) + 106199))
                        ElseIf Trim(strInputs(2)) <> "mcx_fo" Then
                            oRqMsgx.OMaddData(46002, CStr(getDateBOE(Trim(strIDX)) - 315513000 + 52200))
                        End If
                    End If
                End If

                ' FUT takes precedence with -1. For bse_fo, IF and SF send 0, while IO and SO send
                ' the strike times 100. Any other instrument code sends 0, as on the first row.
                If UBound(strInputs) >= 9 Then
                    If Trim(strInputs(9)) <> "" Then
                        ' Example: bse_fo with field 4 "IO" and strike "250" sends 25000, while
                        ' "IF" sends 0.
                        lngIndex = 0
                        If Mid(strInputs(4), 1, 3) = "FUT" Then
                            lngIndex = -1
                        ElseIf Trim(strInputs(2)) = "bse_fo" Then
                            If Trim(strInputs(4)) = "IF" Or Trim(strInputs(4)) = "SF" Then
                                lngIndex = 0
                            ElseIf Trim(strInputs(4)) = "IO" Or Trim(strInputs(4)) = "SO" Then
                                lngIndex = Val(strInputs(9)) * 100
                            End If
                        ElseIf Mid(strInputs(4), 1, 3) = "OPT" Then
                            If Trim(strInputs(2)) = "cde_fo" Then
                                lngIndex = Val(strInputs(9)) * 10000000
                            ElseIf Trim(strInputs(2)) = "mcx_sx" Then
                                lngIndex = Val(strInputs(9)) * 10000
                            Else
                                lngIndex = Val(strInputs(9)) * 100
                            End If
                        End If

                        oRqMsgx.OMaddData(66, CStr(lngIndex))
                    End If
                End If

                ' Field 10 goes under 63006 only on the raw path. The lookup path uses it as
                ' OptionType instead.
                If UBound(strInputs) >= 10 Then
                    If Trim(strInputs(10)) <> "" Then
                        oRqMsgx.OMaddData(63006, Trim(strInputs(10)))
                    End If
                End If
            End If

            ' Fields 6–8 and 11–17 are added on every path that reaches here, each only if the row
            ' is long enough and the field is non-blank.
            If UBound(strInputs) >= 6 Then
                If Trim(strInputs(6)) <> "" Then
                    oRqMsgx.OMaddData(64284, Trim(strInputs(6)))
                End If
            End If

            If UBound(strInputs) >= 7 Then
                If Trim(strInputs(7)) <> "" Then
                    oRqMsgx.OMaddData(64285, Trim(strInputs(7)))
                End If
            End If

            If UBound(strInputs) >= 8 Then
                If Trim(strInputs(8)) <> "" Then
                    oRqMsgx.OMaddData(63015, Trim(strInputs(8)))
                End If
            End If
            If UBound(strInputs) >= 11 Then
                If Trim(strInputs(11)) <> "" Then
                    oRqMsgx.OMaddData(10430, Trim(strInputs(11)))
                End If
            End If
            If UBound(strInputs) >= 12 Then
                If Trim(strInputs(12)) <> "" Then
                    oRqMsgx.OMaddData(41288, Trim(strInputs(12)))
                End If
            End If
            If UBound(strInputs) >= 13 Then
                If Trim(strInputs(13)) <> "" Then
                    oRqMsgx.OMaddData(41289, Trim(strInputs(13)))
                End If
            End If
            If UBound(strInputs) >= 14 Then
                If Trim(strInputs(14)) <> "" Then
                    oRqMsgx.OMaddData(41386, Trim(strInputs(14)))
                End If
            End If
            If UBound(strInputs) >= 15 Then
                If Trim(strInputs(15)) <> "" Then
                    oRqMsgx.OMaddData(41387, Trim(strInputs(15)))
                End If
            End If
            If UBound(strInputs) >= 16 Then
                If Trim(strInputs(16)) <> "" Then
                    oRqMsgx.OMaddData(41399, Trim(strInputs(16)))
                End If
            End If
            If UBound(strInputs) >= 17 Then
                If Trim(strInputs(17)) <> "" Then
                    oRqMsgx.OMaddData(41458, Trim(strInputs(17)))
                End If
            End If

            ' Every message ends with the source user, the broker user and tag 32760. That tag
            ' holds the zero-based row index and the row count, e.g. "2,10" for the third of ten
            ' rows.
            oRqMsgx.OMaddData(54247, Trim(SourceUserId))
            oRqMsgx.OMaddData(64056, UserIdBroker)
            oRqMsgx.OMaddData(32760, dblProcessedCount & "," & lngIndexMax)
            ' Rows skipped by GoTo never reach addRq, but the indexes in tag 32760 of later rows
            ' still count them.
            Dim oRes As OMRequest = oNestNexusEngine.addRq(oRqMsgx, oRqCb, oRqState)

' Every skipped row lands here, so the loop moves on to the next row.
Next_Row:
            oRqMsgx = Nothing

        Next

    End Function

    ''' <summary>
    ''' Each list line is sent whole under tag 64283, the tag the add request uses for field 0. It
    ''' is not split on pipes, and no line is rejected before sending.
    ''' </summary>
    Function ReqDeleteRMSScripGroup()
        Dim oRqCb As New modCallBack.CRqCb
        Dim oRqState As Object = New Object()
        Dim oRq As OMRequest
        Dim oRqMsgx As OMNM
        Dim dblTotalCount As Double
        Dim dblProcessedCount As Integer
        Dim lngIndexMax As Integer
        Dim strInputLine As String

        lngIndexMax = theFileUploadForm.lstValidationFine.Items.Count
        dblTotalCount = theFileUploadForm.lstValidationFine.Items.Count
        oRq = New OMRequest("om_delete_scrip_group")

        For dblProcessedCount = 0 To lngIndexMax - 1
            strInputLine = CStr(theFileUploadForm.lstValidationFine.Items(dblProcessedCount))

            Progress_Bar(dblTotalCount, dblProcessedCount + 1)

            oRqMsgx = New OMNM(oRq.OMgetRqMsg())
            ' With chkPostFixBroker checked, "GRP1" is sent as "GRP1-" followed by BrokerCode.
            If theFileUploadForm.chkPostFixBroker.Checked Then
                oRqMsgx.OMaddData(64283, Trim(strInputLine) + "-" + BrokerCode)

            Else
                oRqMsgx.OMaddData(64283, Trim(strInputLine))

            End If


            oRqMsgx.OMaddData(54247, Trim(SourceUserId))
            oRqMsgx.OMaddData(64056, UserIdBroker)
            oRqMsgx.OMaddData(32760, dblProcessedCount & "," & lngIndexMax)
            Dim oRes As OMRequest = oNestNexusEngine.addRq(oRqMsgx, oRqCb, oRqState)
            oRqMsgx = Nothing

        Next

    End Function

    ''' <summary>
    ''' Field 0 is upper-cased and sent under 13034, and each following field goes under 64283, so
    ''' one message can carry that tag several times. For example, "u1|G1|G2" sends "U1", "G1" and
    ''' "G2". A line with only field 0 carries no 64283.
    ''' </summary>
    Function ReqAssignRMSScripGroup()
        Dim oRqCb As New modCallBack.CRqCb
        Dim oRqState As Object = New Object()
        Dim oRq As OMRequest
        Dim oRqMsgx As OMNM
        Dim dblTotalCount As Double
        Dim dblProcessedCount As Integer
        Dim lngIndexMax As Integer
        Dim strInputLine As String
        Dim strInputs() As String
        Dim lngCount As Integer

        lngIndexMax = theFileUploadForm.lstValidationFine.Items.Count
        dblTotalCount = theFileUploadForm.lstValidationFine.Items.Count
        oRq = New OMRequest("om_assign_scrip_groups")

        For dblProcessedCount = 0 To lngIndexMax - 1
            strInputLine = CStr(theFileUploadForm.lstValidationFine.Items(dblProcessedCount))

            Progress_Bar(dblTotalCount, dblProcessedCount + 1)

            strInputs = Split(strInputLine, "|")
            oRqMsgx = New OMNM(oRq.OMgetRqMsg())
            ' When checked, the broker suffix applies to the field-0 value and to every group
            ' field alike.
            If theFileUploadForm.chkPostFixBroker.Checked Then
                oRqMsgx.OMaddData(13034, Trim(UCase(strInputs(0))) + "-" + BrokerCode)
            Else
                oRqMsgx.OMaddData(13034, Trim(UCase(strInputs(0))))
            End If

            ' Group fields are trimmed but not upper-cased or checked for blanks, so an empty
            ' field between pipes is still sent.
            For lngCount = 1 To UBound(strInputs)
                If theFileUploadForm.chkPostFixBroker.Checked Then
                    oRqMsgx.OMaddData(64283, Trim(strInputs(lngCount)) + "-" + BrokerCode)
                Else
                    oRqMsgx.OMaddData(64283, Trim(strInputs(lngCount)))
                End If

            Next

            oRqMsgx.OMaddData(54247, Trim(SourceUserId))
            oRqMsgx.OMaddData(64056, UserIdBroker)
            oRqMsgx.OMaddData(32760, dblProcessedCount & "," & lngIndexMax)
            Dim oRes As OMRequest = oNestNexusEngine.addRq(oRqMsgx, oRqCb, oRqState)
            oRqMsgx = Nothing

        Next

    End Function

End Module
