' Publishes carry-forward positions from the validated upload lines in
' theFileUploadForm.lstValidationFine, one request per usable line, through three functions that
' read different column layouts. Each function splits every line on commas and skips a line when
' both of its count columns are zero. It then normalises the instrument, strike and expiry so they
' match a contract table row, and takes that row's Token. Next it fills a new OMNM for the
' om_publish_cf_positions_fu request with account or group, counts, values and form settings. It
' queues the message with oNestNexusEngine.addRq and a callback that needs no response, and drops
' lines with no matching contract without a message.
Option Strict Off
Option Explicit On
Imports com.prideren.omne.om
Partial Module modRequest


    ''' <summary>
    ''' Looks contracts up in BCX_CO_ContractTable, tags each request bse_com and scales counts by
    ''' the contract's lot size and precision; unlike the other two functions it never calls
    ''' Progress_Bar.
    ''' </summary>
    Public Function ReqBCXPS03File_cf()
        Dim oCallBack As New modCallBack.CRqCbNoResponseNeeded
        Dim Unique1 As New Object
        Dim oDataArray() As String
        Dim oExpiryDate As Object
        Dim lExchangeCode As Long
        Dim strToken As String
        Dim iPrecision As Integer
        Dim iLotSize As Integer
        Dim fLength3 As Double
        ' The count is read once, so the loop covers only the lines present when the call starts.
        Dim iCount As Integer = theFileUploadForm.lstValidationFine.Items.Count
        fLength3 = theFileUploadForm.lstValidationFine.Items.Count
        strRemarks = ""

        Dim LoopCounter As Integer
        Dim strFileData As String
        Dim strToken2 As String
        Dim strToday2 As String
        Dim drRowsContractData() As DataRow

        ' One request name serves the whole batch; each iteration wraps its own OMNM around
        ' omReq.OMgetRqMsg().
        Dim omReq As New OMRequest("om_publish_cf_positions_fu")
        For LoopCounter = 0 To iCount - 1
            Dim oNM As New OMNM(omReq.OMgetRqMsg())
            strFileData = theFileUploadForm.lstValidationFine.Items.Item(LoopCounter)
            ' This layout reads index 3 (compared with P), 4 (client), 5 to 9 (instrument, symbol,
            ' expiry, strike, option type), 24 and 26 (counts) and 28 (value multiplier), so a
            ' line needs at least 27 fields to pass the skip check.
            oDataArray = Split(strFileData, ",")

            ' Val returns 0 for blank or non-numeric text, so such counts also count as zero and
            ' the row jumps to nxt.
            If Val(oDataArray(24)) = 0 And Val(oDataArray(26)) = 0 Then
                GoTo nxt
            End If
            ' Only the first three characters decide: futures look up with StrikePrice -1 and
            ' OptionType XX, while options use the column 8 text unscaled.
            If Mid(oDataArray(5), 1, 3) = "FUT" Then
                strToken = -1
                oDataArray(9) = "XX"
            ElseIf Mid(oDataArray(5), 1, 3) = "OPT" Then
                strToken = oDataArray(8)
            End If
            ' Spaces become hyphens, so an expiry written with spaces splits the same way as a
            ' hyphenated one; it must yield at least three parts or index 2 fails.
            oDataArray(7) = Replace(oDataArray(7), " ", "-")
            oExpiryDate = Split(Trim(oDataArray(7)), "-")
            ' A four-digit year is kept; a two-digit year gets the first two digits of the current
            ' year in front and the result is upper-cased; other lengths are left unchanged.
            If Len(oExpiryDate(2)) <> 4 Then
                If Len(oExpiryDate(2)) = 2 Then
                    strToday2 = Mid(Year(Now), 1, 2)
                    oExpiryDate(2) = strToday2 & oExpiryDate(2)
                    oDataArray(7) = UCase(oExpiryDate(0) & "-" & UCase(oExpiryDate(1)) & "-" & oExpiryDate(2))
                End If
            End If
            drRowsContractData = BCX_CO_ContractTable.Select("InstrumentName='" & Trim(oDataArray(5)) & " ' AND Symbol='" & Trim(oDataArray(6)) & "' AND ExpiryDate='" & Trim(oDataArray(7)) & "' AND StrikePrice ='" & strToken & "' and OptionType='" & Trim(oDataArray(9)) & "'")
            If drRowsContractData.Length > 0 Then
                ' When several rows match, the first one supplies Token, Precision and LotSize.
                strToken2 = drRowsContractData(0).Item("Token").ToString()
                iPrecision = Integer.Parse(drRowsContractData(0).Item("Precision").ToString())
                iLotSize = CInt(drRowsContractData(0).Item("LotSize"))
                ' P books the position to UserFirmID. Any other value uses the upper-cased client
                ' code from column 4, with -BrokerCode appended when chkPostFixBroker is ticked,
                ' in both 54001 and the account- value of 64050.
                If Trim(oDataArray(3)) = "P" Then
                    oNM.OMaddData(54001, Trim(UserFirmID))
                    oNM.OMaddData(64050, "account-" & Trim(UserFirmID))
                Else
                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        oNM.OMaddData(54001, Trim(UCase(oDataArray(4))) & "-" & BrokerCode)
                        oNM.OMaddData(64050, "account-" & Trim(UCase(oDataArray(4))) & "-" & BrokerCode)
                    Else
                        oNM.OMaddData(54001, Trim(UCase(oDataArray(4))))
                        oNM.OMaddData(64050, "account-" & Trim(UCase(oDataArray(4))))
                    End If
                End If

                oNM.OMaddData(63001, "bse_com")
                oNM.OMaddData(10100, Trim(strToken2))
                ' Each side sends units (lots × LotSize) and a value scaled by 10^Precision. For
                ' example, 2 lots, LotSize 50, column 28 of 100.5 and Precision 2 give 100 units
                ' and 100 × 100.5 × 100 = 1,005,000. A zero side sends the text 0 for both fields.
                If Not Val(oDataArray(24)) = 0 Then
                    oNM.OMaddData(64770, Val(oDataArray(24)) * iLotSize)
                    oNM.OMaddData(64772, (Val(oDataArray(24)) * iLotSize) * Val(oDataArray(28)) * 10 ^ iPrecision)
                Else
                    oNM.OMaddData(64770, "0")
                    oNM.OMaddData(64772, "0")
                End If
                If Not Val(oDataArray(26)) = 0 Then
                    oNM.OMaddData(64771, Val(oDataArray(26)) * iLotSize)
                    oNM.OMaddData(64773, (Val(oDataArray(26)) * iLotSize) * Val(oDataArray(28)) * 10 ^ iPrecision)
                Else
                    oNM.OMaddData(64771, "0")
                    oNM.OMaddData(64773, "0")
                End If
                ' The product code comes from the form's cmbProductCode, so the whole batch shares
                ' it.
                oNM.OMaddData(64030, Trim(theFileUploadForm.cmbProductCode.Text))
                oNM.OMaddData(54211, "cf pos")
                ' Each message is stamped with the time it is built, not a time taken from the
                ' file.
                oNM.OMaddData(50100, getDateBOE(Now))
                oNM.OMaddData(63059, "1")
                oNM.OMaddData(54247, Trim(SourceUserId))
                oNM.OMaddData(64056, UserIdBroker)

                ' Queues the message with the shared no-response callback and Unique1; nothing
                ' from the result is inspected here.
                Dim oRq As OMRequest = oNestNexusEngine.addRq(oNM, oCallBack, Unique1)
                oNM = Nothing

            Else
                oNM = Nothing
            End If
' Skipped rows land here, so the loop moves straight on to the next line.
nxt:
        Next ' LoopCounter

    End Function

    ''' <summary>
    ''' Looks contracts up in ContractTable, tags requests nse_fo and sends counts as read, without
    ''' lot size or contract precision.
    ''' </summary>
    Public Function ReqPS03File_cf()
        Dim oCallBack As New modCallBack.CRqCbNoResponseNeeded
        Dim Unique1 As New Object
        Dim oDataArray() As String
        Dim oExpiryDate As Object
        Dim lExchangeCode As Long
        Dim fLength3 As Double
        Dim iCount As Integer = theFileUploadForm.lstValidationFine.Items.Count
        fLength3 = theFileUploadForm.lstValidationFine.Items.Count

        Dim LoopCounter As Integer
        Dim strToken As Long
        Dim strFileData As String
        Dim strToken2 As String
        Dim strToday2 As String

        Dim drRowsContractData() As DataRow
        Dim omReq As New OMRequest("om_publish_cf_positions_fu")
        For LoopCounter = 0 To iCount - 1
            Dim oNM As New OMNM(omReq.OMgetRqMsg())
            ' The bar advances before the skip checks, so it reaches fLength3 even when rows are
            ' skipped.
            Progress_Bar(fLength3, LoopCounter + 1)
            strFileData = theFileUploadForm.lstValidationFine.Items.Item(LoopCounter)
            ' This layout reads index 6 (compared with P), 7 (client), 8 to 12 (instrument,
            ' symbol, expiry, strike, option type), 28 and 30 (counts), 32 (value multiplier), and
            ' 35 and 36. A line that passes the first check therefore needs at least 37 fields.
            oDataArray = Split(strFileData, ",")
            If Val(oDataArray(28)) = 0 And Val(oDataArray(30)) = 0 Then
                GoTo nxt
            End If
            ' A nonzero value in column 35 or 36 excludes the row even when it has counts.
            If Not Val(oDataArray(35)) = 0 Or Not Val(oDataArray(36)) = 0 Then
                GoTo nxt
            End If

            If Mid(oDataArray(8), 1, 3) = "FUT" Then
                strToken = -1
                oDataArray(12) = "XX"
            ElseIf Mid(oDataArray(8), 1, 3) = "OPT" Then
                ' Option strikes become hundredths for the lookup, e.g. 1500.25 becomes 150025;
                ' CLng rounds any remaining fraction.
                strToken = CLng(Val(oDataArray(11)) * 100)
            End If

            ' Spaces are not converted here, so the expiry must already be hyphenated.
            oExpiryDate = Split(Trim(oDataArray(10)), "-")
            If Len(oExpiryDate(2)) <> 4 Then
                If Len(oExpiryDate(2)) = 2 Then
                    strToday2 = Mid(Year(Now), 1, 2)
                    oExpiryDate(2) = strToday2 & oExpiryDate(2)
                    ' A one-digit day is zero-padded so it matches a two-digit day in the table.
                    If Len(oExpiryDate(0)) = 1 Then
                        oExpiryDate(0) = "0" & oExpiryDate(0)
                    End If
                    oDataArray(10) = UCase(oExpiryDate(0) & "-" & oExpiryDate(1) & "-" & oExpiryDate(2))
                End If
            End If

            drRowsContractData = ContractTable.Select("InstrumentName='" & Trim(oDataArray(8)) & " ' AND Symbol='" & Trim(oDataArray(9)) & "' AND ExpiryDate='" & Trim(oDataArray(10)) & "' AND StrikePrice ='" & Val(strToken) & "' and OptionType='" & Trim(oDataArray(12)) & "'")
            If drRowsContractData.Length > 0 Then
                ' The same Select runs a second time only to read Token from the first matching
                ' row.
                strToken2 = ContractTable.Select("InstrumentName='" & Trim(oDataArray(8)) & " ' AND Symbol='" & Trim(oDataArray(9)) & "' AND ExpiryDate='" & Trim(oDataArray(10)) & "' AND StrikePrice ='" & Val(strToken) & "' and OptionType='" & Trim(oDataArray(12)) & "'")(0).Item("Token").ToString

                ' P routes to the firm account. Otherwise column 7, upper-cased and optionally
                ' suffixed with -BrokerCode, fills both 54001 and the account- value of 64050.
                If Trim(oDataArray(6)) = "P" Then
                    oNM.OMaddData(54001, Trim(UserFirmID))
                    oNM.OMaddData(64050, "account-" & Trim(UserFirmID))
                Else
                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        oNM.OMaddData(54001, Trim(UCase(oDataArray(7))) & "-" & BrokerCode)
                    Else
                        oNM.OMaddData(54001, Trim(UCase(oDataArray(7))))
                    End If
                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        oNM.OMaddData(64050, "account-" & Trim(UCase(oDataArray(7))) & "-" & BrokerCode)
                    Else
                        oNM.OMaddData(64050, "account-" & Trim(UCase(oDataArray(7))))
                    End If
                End If

                oNM.OMaddData(63001, "nse_fo")
                oNM.OMaddData(10100, Trim(strToken2))
                ' Values are count × column 32 × 100, e.g. 75 × 210.4 × 100 = 1,578,000; a zero
                ' side sends the text 0.
                If Not Val(oDataArray(28)) = 0 Then
                    oNM.OMaddData(64770, Val(oDataArray(28)))
                    oNM.OMaddData(64772, Val(oDataArray(28)) * Val(oDataArray(32)) * 100)
                Else
                    oNM.OMaddData(64770, "0")
                    oNM.OMaddData(64772, "0")
                End If
                If Not Val(oDataArray(30)) = 0 Then
                    oNM.OMaddData(64771, Val(oDataArray(30)))
                    oNM.OMaddData(64773, Val(oDataArray(30)) * Val(oDataArray(32)) * 100)
                Else
                    oNM.OMaddData(64771, "0")
                    oNM.OMaddData(64773, "0")
                End If
                oNM.OMaddData(64030, Trim(theFileUploadForm.cmbProductCode.Text))
                oNM.OMaddData(54211, "cf pos")
                oNM.OMaddData(64056, UserIdBroker)
                oNM.OMaddData(50100, getDateBOE(Now))
                oNM.OMaddData(54247, Trim(SourceUserId))
                oNM.OMaddData(63059, "1")

                ' Queues the message with the shared no-response callback; nothing from the result
                ' is inspected here.
                Dim oRq As OMRequest = oNestNexusEngine.addRq(oNM, oCallBack, Unique1)
                oNM = Nothing
            Else
                oNM = Nothing
            End If

nxt:
        Next
    End Function

    ''' <summary>
    ''' Uses the same layout, filters, strike and expiry handling and value arithmetic as
    ''' ReqPS03File_cf, but it publishes against a group rather than an account and reads the
    ''' product code from each row.
    ''' </summary>
    Public Function ReqPS04File_cf()
        Dim oCallBack As New modCallBack.CRqCbNoResponseNeeded
        Dim Unique1 As New Object
        Dim oDataArray() As String
        Dim oExpiryDate As Object
        Dim lExchangeCode As Long
        Dim fLength3 As Double
        Dim iCount As Integer = theFileUploadForm.lstValidationFine.Items.Count
        fLength3 = theFileUploadForm.lstValidationFine.Items.Count

        Dim LoopCounter As Integer
        Dim strToken As Long
        Dim strFileData As String
        Dim strToken2 As String
        Dim strToday2 As String
        Dim strSource As String

        Dim drRowsContractData() As DataRow
        Dim omReq As New OMRequest("om_publish_cf_positions_fu")
        For LoopCounter = 0 To iCount - 1
            Dim oNM As New OMNM(omReq.OMgetRqMsg())
            Progress_Bar(fLength3, LoopCounter + 1)
            strFileData = theFileUploadForm.lstValidationFine.Items.Item(LoopCounter)
            oDataArray = Split(strFileData, ",")
            If Val(oDataArray(28)) = 0 And Val(oDataArray(30)) = 0 Then
                GoTo nxt
            End If
            If Not Val(oDataArray(35)) = 0 Or Not Val(oDataArray(36)) = 0 Then
                GoTo nxt
            End If

            If Mid(oDataArray(8), 1, 3) = "FUT" Then
                strToken = -1
                oDataArray(12) = "XX"
            ElseIf Mid(oDataArray(8), 1, 3) = "OPT" Then
                strToken = CLng(Val(oDataArray(11)) * 100)
            End If

            oExpiryDate = Split(Trim(oDataArray(10)), "-")
            If Len(oExpiryDate(2)) <> 4 Then
                If Len(oExpiryDate(2)) = 2 Then
                    strToday2 = Mid(Year(Now), 1, 2)
                    oExpiryDate(2) = strToday2 & oExpiryDate(2)
                    If Len(oExpiryDate(0)) = 1 Then
                        oExpiryDate(0) = "0" & oExpiryDate(0)
                    End If
                    oDataArray(10) = UCase(oExpiryDate(0) & "-" & oExpiryDate(1) & "-" & oExpiryDate(2))
                End If
            End If

            drRowsContractData = ContractTable.Select("InstrumentName='" & Trim(oDataArray(8)) & " ' AND Symbol='" & Trim(oDataArray(9)) & "' AND ExpiryDate='" & Trim(oDataArray(10)) & "' AND StrikePrice ='" & Val(strToken) & "' and OptionType='" & Trim(oDataArray(12)) & "'")
            If drRowsContractData.Length > 0 Then
                strToken2 = ContractTable.Select("InstrumentName='" & Trim(oDataArray(8)) & " ' AND Symbol='" & Trim(oDataArray(9)) & "' AND ExpiryDate='" & Trim(oDataArray(10)) & "' AND StrikePrice ='" & Val(strToken) & "' and OptionType='" & Trim(oDataArray(12)) & "'")(0).Item("Token").ToString

                ' M maps to the firm's own group; otherwise column 5 names the group. 64052 keeps
                ' column 5's case while the group- value in 64050 is upper-cased.
                If Trim(oDataArray(4)) = "M" Then
                    oNM.OMaddData(64052, Trim(UserFirmID))
                    oNM.OMaddData(64050, "group-" & Trim(UserFirmID))
                Else
                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        oNM.OMaddData(64052, Trim(oDataArray(5)) & "-" & BrokerCode)
                    Else
                        oNM.OMaddData(64052, Trim(oDataArray(5)))
                    End If
                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        oNM.OMaddData(64050, "group-" & Trim(UCase(oDataArray(5))) & "-" & BrokerCode)
                    Else
                        oNM.OMaddData(64050, "group-" & Trim(UCase(oDataArray(5))))
                    End If
                End If
                oNM.OMaddData(63001, "nse_fo")
                oNM.OMaddData(10100, Trim(strToken2))
                If Not Val(oDataArray(28)) = 0 Then
                    oNM.OMaddData(64770, Val(oDataArray(28)))
                    oNM.OMaddData(64772, Val(oDataArray(28)) * Val(oDataArray(32)) * 100)
                Else
                    oNM.OMaddData(64770, "0")
                    oNM.OMaddData(64772, "0")
                End If
                If Not Val(oDataArray(30)) = 0 Then
                    oNM.OMaddData(64771, Val(oDataArray(30)))
                    oNM.OMaddData(64773, Val(oDataArray(30)) * Val(oDataArray(32)) * 100)
                Else
                    oNM.OMaddData(64771, "0")
                    oNM.OMaddData(64773, "0")
                End If
                ' The product code is read from column 37 of each row, so lines that reach here
                ' need at least 38 fields.
                oNM.OMaddData(64030, Trim(oDataArray(37)))
                oNM.OMaddData(54211, "cf pos")
                oNM.OMaddData(64056, UserIdBroker)
                oNM.OMaddData(50100, getDateBOE(Now))
                oNM.OMaddData(54247, Trim(SourceUserId))
                oNM.OMaddData(63059, "1")

                ' Queues the message with the shared no-response callback and Unique1.
                Dim oRq As OMRequest = oNestNexusEngine.addRq(oNM, oCallBack, Unique1)
                oNM = Nothing
            Else
                oNM = Nothing
            End If

' Both skip checks jump here to continue with the next line.
nxt:
        Next
    End Function

End Module
