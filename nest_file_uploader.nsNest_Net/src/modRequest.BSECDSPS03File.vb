' Two functions turn each comma-separated record in the form's validated list into a positions
' message built from the om_publish_cf_positions_fu request, and submit it through
' oNestNexusEngine.addRq. For each record, both look up a contract row in bse_CDContractTable by
' instrument, symbol, expiry, strike and option type, and take the token and precision from it.
' Both optionally convert the price by a cross-currency reference rate and scale traded values by
' ten to the power of that precision. ReqBSECDSPS03File drives the progress bar, lists
' zero-quantity and unmatched records on the form and logs summary counts. ReqBSECDSPS03File_cf
' skips those records silently, uses a callback that needs no response, and fills different
' quantity and value fields.
Imports nest_file_uploader.nsNest_Net.modCallBack
Imports nest_file_uploader.nsNest_Net.modValidation
Imports nest_file_uploader.nsNest_Net.modExchange

Imports com.prideren.omne.om
Imports com.prideren.omne.oe
Imports com.prideren.omne.ose
Imports com.prideren.rto
Imports com.prideren.sdf


Partial Module modRequest

    Function ReqBSECDSPS03File()
        Dim theRqCb As New CRqCb
        Dim oContext As Object = New Object

        Dim strData() As String
        Dim objTok As Object
        Dim lngStrike As Long
        Dim shortIncrement As Integer
        Dim intMult As Integer
        ' total and progress1 hold the same record count; progress1 goes to Progress_Bar along
        ' with the 1-based position i+1.
        Dim total As Integer = theFileUploadForm.lstValidationFine.Items.Count
        Dim progress1 As Double = theFileUploadForm.lstValidationFine.Items.Count
        strRemarks = ""
        Dim i As Integer
        Dim theRec As String
        Dim theToken As String
        Dim MonthYear As String
        Dim totalrecord As Integer
        Dim count_qty As Integer
        Dim newrate As Double

        Dim rows() As DataRow
        Dim currencyrows() As DataRow
        Dim refferencyrate As Double

        ' Only the request template is built once; each iteration creates its own OMNM from oNm2's
        ' request message and discards it after submission.
        Dim oNm2 As New OMRequest("om_publish_cf_positions_fu")
        Dim Rq As OMRequest

        For i = 0 To total - 1
            Progress_Bar(progress1, i + 1)
            Dim oNM1 As New OMNM(oNm2.OMgetRqMsg())
            theRec = theFileUploadForm.lstValidationFine.Items.Item(i)
            strData = Split(theRec, ",")
            ' Fields 28 and 30 are the buy and sell quantities, and Val gives 0 for blank or
            ' non-numeric text, so such records also count here. A rejected record adds three
            ' lines to the error list: reason, record and separator. UpdateLog and WritetoFullLog
            ' are called when the last record ends here or on a contract mismatch; the submit path
            ' does not call them.
            If Val(strData(28)) = 0 And Val(strData(30)) = 0 Then
                count_qty = count_qty + 1
                theFileUploadForm.lstValidationError.Items.Add("Buy and Sell Qty are ZERO")
                theFileUploadForm.lstValidationError.Items.Add(theFileUploadForm.lstValidationFine.Items.Item(i))
                theFileUploadForm.lstValidationError.Items.Add("----------------------------------------------")
                If (i + 1) = total Then
                    UpdateLog(i & "," & total)
                    WritetoFullLog("Upload")
                End If
                GoTo Skiprecord
            End If

            ' Strikes are encoded to match the contract table. Futures get -1 with option type
            ' "XX". OPTCUR strikes are multiplied by 10,000,000, so 82.5 gives 825,000,000. Other
            ' OPT strikes are multiplied by 100, so 82.5 gives 8250.
            If Mid(strData(8), 1, 3) = "FUT" Then
                lngStrike = -1
                strData(12) = "XX"
            Else
                If Trim(strData(8)) = "OPTCUR" Then
                    lngStrike = Val(strData(11)) * 100000 * 100
                ElseIf Mid(strData(8), 1, 3) = "OPT" Then
                    lngStrike = Val(strData(11)) * 100
                End If
            End If
            ' The expiry must split into at least three parts on "-" after spaces become hyphens.
            ' A two-digit year gets the current century's first two digits, so "27 MAR 25" becomes
            ' "27-MAR-2025" in the 2020s. Four-digit years and other lengths are left as they are.
            strData(10) = Replace(strData(10), " ", "-")
            objTok = Split(Trim(strData(10)), "-")
            If Len(objTok(2)) <> 4 Then
                If Len(objTok(2)) = 2 Then
                    MonthYear = Mid(Year(Now()), 1, 2)
                    objTok(2) = MonthYear & objTok(2)
                    strData(10) = UCase(objTok(0) & "-" & objTok(1) & "-" & objTok(2))
                End If
            End If
            ' StrikePrice is compared as the text of lngStrike, and only the first matching row is
            ' used.
            rows = bse_CDContractTable.Select("InstrumentName='" & Trim(strData(8)) & " ' AND Symbol='" & Trim(strData(9)) & "' AND ExpiryDate='" & Trim(strData(10)) & "' AND StrikePrice ='" & Val(lngStrike) & "' and OptionType='" & Trim(strData(12)) & "'")

            If rows.Length > 0 Then
                theToken = rows(0).Item("Token").ToString
                ' Precision must parse as an integer, otherwise Integer.Parse throws; it becomes
                ' the power-of-ten exponent for traded values.
                shortIncrement = Integer.Parse(rows(0).Item("Precision").ToString)
                intMult = rows(0).Item("Multiplier")
                ' A "P" in field 6 books the position to the firm's own account. Otherwise the
                ' uppercased client code from field 7 is used, with "-" and BrokerCode appended
                ' when the checkbox is ticked. For example, "abc12" with broker code "XY" gives
                ' "ABC12-XY" and "account-ABC12-XY".
                If Trim(strData(6)) = "P" Then
                    oNM1.OMaddData(54001, Trim(UserFirmID))
                    oNM1.OMaddData(64050, "account-" & Trim(UserFirmID))
                Else
                    If theFileUploadForm.chkPostFixBroker.Checked Then
                        oNM1.OMaddData(54001, Trim(UCase(strData(7))) & "-" & BrokerCode)
                        oNM1.OMaddData(64050, "account-" & Trim(UCase(strData(7))) & "-" & BrokerCode)
                    Else
                        oNM1.OMaddData(54001, Trim(UCase(strData(7))))
                        oNM1.OMaddData(64050, "account-" & Trim(UCase(strData(7))))
                    End If

                End If
                oNM1.OMaddData(63001, "bcs_fo")
                oNM1.OMaddData(10100, Trim(theToken))
                ' With cross-currency on and a row matching instrument, symbol and expiry, the
                ' price in field 32 is divided by RBIRefferencyRate. For symbols whose characters
                ' 4–6 are "JPY", the rate is divided by 100 first, so rate 60 and price 1.2 give
                ' 2. Without a matching row, the price is used unchanged.
                If boolCrossCurrencyt Then
                    currencyrows = CrossCurrencyTable.Select("InstrumentName='" & Trim(strData(8)) & " ' AND Symbol='" & Trim(strData(9)) & "' AND ExpiryDate='" & Trim(strData(10)) & "'")
                    If currencyrows.Length > 0 Then
                        If Mid(strData(9), 4, 3) = "JPY" Then
                            refferencyrate = currencyrows(0).Item("RBIRefferencyRate").ToString / 100
                            newrate = Val(strData(32)) / refferencyrate
                        Else
                            newrate = Val(strData(32)) / currencyrows(0).Item("RBIRefferencyRate").ToString
                        End If

                    Else
                        newrate = Val(strData(32))
                    End If
                Else
                    newrate = Val(strData(32))
                End If

                ' Traded value is quantity × rate × 10^Precision: 10 lots at 83.25 with precision
                ' 4 give 8,325,000. A zero side sends "0" for both its quantity and value.
                If Val(strData(28)) <> 0 Then 'buy qty
                    oNM1.OMaddData(54041, Val(strData(28)))
                    oNM1.OMaddData(54043, Val(strData(28)) * Val(newrate) * 10 ^ shortIncrement)
                Else
                    oNM1.OMaddData(54041, "0")
                    oNM1.OMaddData(54043, "0")
                End If

                If Val(strData(30)) <> 0 Then 'sell qty
                    oNM1.OMaddData(54042, Val(strData(30)))
                    oNM1.OMaddData(54044, Val(strData(30)) * Val(newrate) * 10 ^ shortIncrement)
                Else
                    oNM1.OMaddData(54042, "0")
                    oNM1.OMaddData(54044, "0")
                End If


                oNM1.OMaddData(64030, Trim(strData(37))) 'open net 
                oNM1.OMaddData(54211, "NP")
                oNM1.OMaddData(50100, getDateBOE(Now()))
                oNM1.OMaddData(63059, "1")
                oNM1.OMaddData(54247, Trim(SourceUserId))
                oNM1.OMaddData(64056, UserIdBroker)
                ' Field 32760 carries the record's first field, its zero-based index and the batch
                ' total joined by commas, tying the message to its place in the batch.
                oNM1.OMaddData(32760, Trim(strData(0)) & "," & i & "," & total)
                totalrecord = totalrecord + 1
                ' totalrecord counts requests handed to addRq, not confirmed ones; each one
                ' carries theRqCb and the shared oContext.
                Rq = oNestNexusEngine.addRq(oNM1, theRqCb, oContext)
                oNM1 = Nothing
            Else
                oNM1 = Nothing
                ' No contract row matched, so the record goes to the failure list in the same
                ' three-line form instead of being submitted.
                theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the BSE-CD Contract file uploaded")
                theFileUploadForm.lstUpdationFailure.Items.Add(theFileUploadForm.lstValidationFine.Items.Item(i))
                theFileUploadForm.lstUpdationFailure.Items.Add("----------------------------------------------")
                If (i + 1) = total Then
                    UpdateLog(i & "," & total)
                    WritetoFullLog("Upload")
                End If
            End If
Skiprecord:
        Next

        ' The record count is logged only when nothing was submitted; the zero-quantity count is
        ' logged whenever it is non-zero.
        If totalrecord = 0 Then
            WriteLog("PS03 File Upload - BSE CDE : " & totalrecord & "  Records Uploaded", "")
        End If
        If count_qty > 0 Then
            WriteLog("PS03 File Upload - BSE CDE : Both Buy Qty and Sell Qty are ZERO: " & count_qty & " Rows", "")
        End If
    End Function

    ''' <summary>
    ''' Follows the same parsing, lookup and pricing steps as ReqBSECDSPS03File, without progress
    ''' updates, form lists, logging or the 32760 batch tag.
    ''' </summary>
    Function ReqBSECDSPS03File_cf()
        Dim theRqCb As New CRqCbNoResponseNeeded
        Dim oContext As Object = New Object

        Dim strData() As String
        Dim objTok As Object
        Dim lngStrike As Long
        Dim shortIncrement As Integer
        Dim intMult As Integer
        Dim total As Integer = theFileUploadForm.lstValidationFine.Items.Count
        Dim progress1 As Double = theFileUploadForm.lstValidationFine.Items.Count
        strRemarks = ""
        Dim i As Integer
        Dim theRec As String
        Dim theToken As String
        Dim MonthYear As String

        Dim newrate As Double

        Dim rows() As DataRow
        Dim currencyrows() As DataRow
        Dim refferencyrate As Double

        Dim oNm2 As New OMRequest("om_publish_cf_positions_fu")
        Dim Rq As OMRequest

        For i = 0 To total - 1
            Dim oNM1 As New OMNM(oNm2.OMgetRqMsg())
            theRec = theFileUploadForm.lstValidationFine.Items.Item(i)
            strData = Split(theRec, ",")
            ' Records with both quantities zero fall through to the next iteration without any
            ' trace.
            If Not (Val(strData(28)) = 0 And Val(strData(30)) = 0) Then
                If Mid(strData(8), 1, 3) = "FUT" Then
                    lngStrike = -1
                    strData(12) = "XX"
                Else
                    If Trim(strData(8)) = "OPTCUR" Then
                        lngStrike = Val(strData(11)) * 100000 * 100
                    ElseIf Mid(strData(8), 1, 3) = "OPT" Then
                        lngStrike = Val(strData(11)) * 100
                    End If
                End If
                strData(10) = Replace(strData(10), " ", "-")
                objTok = Split(Trim(strData(10)), "-")
                If Len(objTok(2)) <> 4 Then
                    If Len(objTok(2)) = 2 Then
                        MonthYear = Mid(Year(Now()), 1, 2)
                        objTok(2) = MonthYear & objTok(2)
                        strData(10) = UCase(objTok(0) & "-" & objTok(1) & "-" & objTok(2))
                    End If
                End If
                rows = bse_CDContractTable.Select("InstrumentName='" & Trim(strData(8)) & " ' AND Symbol='" & Trim(strData(9)) & "' AND ExpiryDate='" & Trim(strData(10)) & "' AND StrikePrice ='" & Val(lngStrike) & "' and OptionType='" & Trim(strData(12)) & "'")

                If rows.Length > 0 Then
                    theToken = rows(0).Item("Token").ToString
                    shortIncrement = Integer.Parse(rows(0).Item("Precision").ToString)
                    intMult = rows(0).Item("Multiplier")
                    If Trim(strData(6)) = "P" Then
                        oNM1.OMaddData(54001, Trim(UserFirmID))
                        oNM1.OMaddData(64050, "account-" & Trim(UserFirmID))
                    Else
                        If theFileUploadForm.chkPostFixBroker.Checked Then
                            oNM1.OMaddData(54001, Trim(UCase(strData(7))) & "-" & BrokerCode)
                            oNM1.OMaddData(64050, "account-" & Trim(UCase(strData(7))) & "-" & BrokerCode)
                        Else
                            oNM1.OMaddData(54001, Trim(UCase(strData(7))))
                            oNM1.OMaddData(64050, "account-" & Trim(UCase(strData(7))))
                        End If


                    End If
                    oNM1.OMaddData(63001, "bcs_fo")
                    oNM1.OMaddData(10100, Trim(theToken))
                    If boolCrossCurrencyt Then
                        currencyrows = CrossCurrencyTable.Select("InstrumentName='" & Trim(strData(8)) & " ' AND Symbol='" & Trim(strData(9)) & "' AND ExpiryDate='" & Trim(strData(10)) & "'")
                        If currencyrows.Length > 0 Then
                            If Mid(strData(9), 4, 3) = "JPY" Then
                                refferencyrate = currencyrows(0).Item("RBIRefferencyRate").ToString / 100
                                newrate = Val(strData(32)) / refferencyrate
                            Else
                                newrate = Val(strData(32)) / currencyrows(0).Item("RBIRefferencyRate").ToString
                            End If

                        Else
                            newrate = Val(strData(32))
                        End If
                    Else
                        newrate = Val(strData(32))
                    End If

                    ' Quantities and values go into 64770–64773 here, instead of 54041–54044 in
                    ' the other function.
                    If Val(strData(28)) <> 0 Then 'buy qty
                        oNM1.OMaddData(64770, Val(strData(28)))
                        oNM1.OMaddData(64772, Val(strData(28)) * Val(newrate) * 10 ^ shortIncrement)
                    Else
                        oNM1.OMaddData(64770, "0")
                        oNM1.OMaddData(64772, "0")
                    End If

                    If Val(strData(30)) <> 0 Then 'sell qty
                        oNM1.OMaddData(64771, Val(strData(30)))
                        oNM1.OMaddData(64773, Val(strData(30)) * Val(newrate) * 10 ^ shortIncrement)
                    Else
                        oNM1.OMaddData(64771, "0")
                        oNM1.OMaddData(64773, "0")
                    End If


                    oNM1.OMaddData(64030, Trim(strData(37))) 'open net 
                    ' The position type is "cf pos" here, where the other function sends "NP".
                    oNM1.OMaddData(54211, "cf pos")
                    oNM1.OMaddData(50100, getDateBOE(Now()))
                    oNM1.OMaddData(63059, "1")
                    oNM1.OMaddData(54247, Trim(SourceUserId))
                    oNM1.OMaddData(64056, UserIdBroker)

                    Rq = oNestNexusEngine.addRq(oNM1, theRqCb, oContext)
                    oNM1 = Nothing
                Else
                    ' A record with no contract match is dropped without being listed or counted.
                    oNM1 = Nothing
                End If

            End If

        Next
    End Function

End Module
