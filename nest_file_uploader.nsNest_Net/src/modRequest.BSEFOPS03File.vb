' Converts uploaded position records into position-publish messages for the request engine, one
' message per usable row. Each function walks its source rows in order and resolves a contract
' token from a contract table or from the row itself. It then fills a fresh OMNM from the
' 'om_publish_cf_positions_fu' request template with account, token, buy/sell quantity and value,
' product and user fields, and passes it to oNestNexusEngine.addRq with a callback object. The
' rows come either from the DataTable ps03_source_file_dt or from comma-joined strings in
' theFileUploadForm.lstValidationFine, which must already be populated. Rows whose token cannot be
' resolved are never sent.
Option Strict Off
Option Explicit On

Imports com.prideren.omne
Imports com.prideren.rapi.rapiclient
Partial Module modRequest
	
    ''' <summary>
    ''' Reads ps03_source_file_dt directly instead of the validated list box, so it neither moves
    ''' the progress bar nor records failures. strExch selects how the token and exchange segment
    ''' are resolved, strProduct is sent as the product for every row, and strpostfix appends '-'
    ''' &amp; BrokerCode to client accounts. Unlike the other two functions, it also sends rows
    ''' whose buy and sell quantities are both zero, with '0' in the quantity and value tags. It has
    ''' no return type and is never assigned, so it returns Nothing.
    ''' </summary>
    Public Function ReqBSEFOPS03File_cf_Interoperability(ByVal strExch As String, ByVal strProduct As String, ByVal strpostfix As Boolean)
        ' One no-response callback instance and one context object are shared by every request
        ' sent from this call.
        Dim CrqcbEnablePreOperPosition As New modCallBack.CRqCbNoResponseNeeded
        Dim oContext As Object = New Object
        Dim mlngArrIdx As Long
        Dim mlngArrTo As Long
        Dim Token As String
        Dim drContract() As DataRow
        Dim instrumentName As String
        Dim Symbol As String
        Dim expirydate As String
        Dim strikeprice As String
        Dim optiontype As String

        ' Used only as a template: each row gets a new OMNM from OMgetRqMsg, so tags added for one
        ' row never carry over to the next.
        Dim RqFUPs03 As New com.prideren.omne.om.OMRequest("om_publish_cf_positions_fu")
        Dim rowCount As Integer
        Dim progress As Integer

        rowCount = ps03_source_file_dt.Rows.Count

        For progress = 0 To rowCount - 1
            ' Reset per row so that a token resolved for an earlier row cannot be reused when this
            ' row's lookup fails.
            Token = ""
            Dim OMNMFUPs03 As New com.prideren.omne.om.OMNM(RqFUPs03.OMgetRqMsg)

            If strExch = "BSEFO" Then

                instrumentName = ps03_source_file_dt.Rows(progress).Item("InstrumentName")
                Symbol = ps03_source_file_dt.Rows(progress).Item("Symbol")
                expirydate = ps03_source_file_dt.Rows(progress).Item("ExpiryDate")
                strikeprice = ps03_source_file_dt.Rows(progress).Item("StrikePrice")
                optiontype = ps03_source_file_dt.Rows(progress).Item("OptionType")

                ' Matches on all five contract attributes, and only the first matching row is
                ' used. StrikePrice goes through Val, so a file value of '1500.00' is compared as
                ' '1500'.
                drContract = EquityContractTable_Interoperability.Select("InstrumentName='" & Trim(instrumentName) & " ' AND Symbol='" & Trim(Symbol) & "' AND ExpiryDate='" & Trim(expirydate) & "' AND StrikePrice ='" & Val(strikeprice) & "' and OptionType='" & Trim(optiontype) & "'")

                If drContract.Length > 0 Then
                    Token = drContract(0).Item("Token").ToString
                    ' Any non-empty Token column value is treated as a BSE contract. Only when it
                    ' is empty does the second test switch to the NSE_Token column and tag the row
                    ' nse_fo, so exactly one segment tag is added per matched contract.
                    If Token <> "" Or Val(Token) <> 0 Then
                        Token = drContract(0).Item("Token").ToString
                        OMNMFUPs03.OMaddData(63001, "bse_fo")
                    End If
                    If Token = "" And Val(Token) = 0 Then
                        Token = drContract(0).Item("NSE_Token").ToString
                        OMNMFUPs03.OMaddData(63001, "nse_fo")
                    End If
                End If
            ElseIf strExch = "NSEFO" Then
                ' The NSEFO rows carry their own tokens, so no contract lookup happens here.
                ' NSEToken is preferred and Token is the fallback; if both are DBNull, the token
                ' stays empty and the row is skipped.
                If ps03_source_file_dt.Rows(progress).Item("NSEToken") IsNot DBNull.Value Then
                    Token = ps03_source_file_dt.Rows(progress).Item("NSEToken")
                    OMNMFUPs03.OMaddData(63001, "nse_fo")
                ElseIf ps03_source_file_dt.Rows(progress).Item("Token") IsNot DBNull.Value Then
                    Token = ps03_source_file_dt.Rows(progress).Item("Token")
                    OMNMFUPs03.OMaddData(63001, "bse_fo")
                End If
            End If
            ' Only rows with a resolved token are sent. BSEFO rows with no contract match drop out
            ' here without any log entry.
            If Token <> "" Then
                ' Pro 'P' rows are booked to UserfirmId; all other rows use AccountId, upper-cased
                ' and trimmed. Tag 64050 repeats the tag 54001 id with an 'account-' prefix, e.g.
                ' AccountId 'ab12' with strpostfix and BrokerCode 'X' gives 'AB12-X' and
                ' 'account-AB12-X'.
                If Trim(ps03_source_file_dt.Rows(progress).Item("Pro")) = "P" Then
                    OMNMFUPs03.OMaddData(54001, Trim(UserfirmId))
                    OMNMFUPs03.OMaddData(64050, "account-" & Trim(UserFirmID))
                Else
                    If strpostfix = True Then
                        OMNMFUPs03.OMaddData(54001, Trim(UCase(ps03_source_file_dt.Rows(progress).Item("AccountId"))) & "-" & BrokerCode)
                        OMNMFUPs03.OMaddData(64050, "account-" & Trim(UCase(ps03_source_file_dt.Rows(progress).Item("AccountId"))) & "-" & BrokerCode)
                    Else
                        OMNMFUPs03.OMaddData(54001, Trim(UCase(ps03_source_file_dt.Rows(progress).Item("AccountId"))))
                        OMNMFUPs03.OMaddData(64050, "account-" & Trim(UCase(ps03_source_file_dt.Rows(progress).Item("AccountId"))))
                    End If
                End If

                OMNMFUPs03.OMaddData(10100, Trim(Token))

                ' Value is quantity × price × 100, e.g. BuyQty 50 at Price 12.5 gives 62500. A
                ' zero or non-numeric quantity (Val returns 0) sends a literal '0' in both tags
                ' instead.
                If Val(ps03_source_file_dt.Rows(progress).Item("BuyQty")) <> 0 Then
                    OMNMFUPs03.OMaddData(64770, Val(ps03_source_file_dt.Rows(progress).Item("BuyQty")))
                    OMNMFUPs03.OMaddData(64772, Val(ps03_source_file_dt.Rows(progress).Item("BuyQty")) * Val(ps03_source_file_dt.Rows(progress).Item("Price")) * 100)

                Else
                    OMNMFUPs03.OMaddData(64770, "0")
                    OMNMFUPs03.OMaddData(64772, "0")
                End If

                ' The sell side mirrors the buy side with its own tags and the same Price column.
                If Val(ps03_source_file_dt.Rows(progress).Item("SellQty")) <> 0 Then
                    OMNMFUPs03.OMaddData(64771, Val(ps03_source_file_dt.Rows(progress).Item("SellQty")))
                    OMNMFUPs03.OMaddData(64773, Val(ps03_source_file_dt.Rows(progress).Item("SellQty")) * Val(ps03_source_file_dt.Rows(progress).Item("Price")) * 100)
                Else
                    OMNMFUPs03.OMaddData(64771, "0")
                    OMNMFUPs03.OMaddData(64773, "0")
                End If

                ' The remaining tags are identical across rows except the product, which comes
                ' from the caller here but from field 39 of the list line in the other two
                ' functions.
                OMNMFUPs03.OMaddData(64030, Trim(strProduct))
                OMNMFUPs03.OMaddData(54211, "cf pos")
                OMNMFUPs03.OMaddData(64056, UserIdBroker)
                OMNMFUPs03.OMaddData(54247, Trim(SourceUserId))
                OMNMFUPs03.OMaddData(50100, getDateBOE(Now))
                OMNMFUPs03.OMaddData(63059, "1")

                Dim nRQFUPs03 As com.prideren.omne.om.OMRequest
                ' The returned request is kept only in a local; any reply goes to the callback.
                nRQFUPs03 = oNestNexusEngine.addRq(OMNMFUPs03, CrqcbEnablePreOperPosition, oContext)
                OMNMFUPs03 = Nothing
            Else
                OMNMFUPs03 = Nothing
            End If
        Next

    End Function

    ''' <summary>
    ''' Normal-position upload from the validated list box. Each line of lstValidationFine is one
    ''' comma-separated record read at fixed indexes (6 pro flag, 7 account, 14 trading symbol, 30
    ''' buy qty, 32 sell qty, 34 price, 39 product), so every line needs at least 40 fields. Every
    ''' sent row is tagged bse_fo.
    ''' </summary>
    Public Function ReqBSEFOPS03File()

        ' This is a response-expecting callback, unlike the no-response one used by the
        ' carry-forward functions.
        Dim Crqcb As New modCallBack.CRqCb
        Dim oContext As Object = New Object
        Dim mlngArrIdx As Long
        Dim mlngArrTo As Long
        Dim Token As String
        Dim drContract() As DataRow

        Dim arrs() As String
        Dim r As Integer

        Dim RqFUPs03 As New com.prideren.omne.om.OMRequest("om_publish_cf_positions_fu")
        Dim rowCount As Integer
        Dim progress As Integer
        Dim progress_count1 As Double
        rowCount = theFileUploadForm.lstValidationFine.Items.Count
        progress_count1 = theFileUploadForm.lstValidationFine.Items.Count
        For progress = 0 To rowCount - 1
            Dim OMNMFUPs03 As New com.prideren.omne.om.OMNM(RqFUPs03.OMgetRqMsg)
            ' The total is held as a Double for Progress_Bar, and progress + 1 makes the position
            ' one-based, so the last line reports total of total.
            Progress_Bar(progress_count1, progress + 1)
            Dim tmpstr As String = theFileUploadForm.lstValidationFine.Items(progress)
            arrs = Split(tmpstr, ",")
            ' Lines with neither a buy nor a sell quantity are skipped before any lookup and
            ' counted in r for the final log line.
            If (Val(arrs(30)) = 0 And Val(arrs(32)) = 0) Then
                r = r + 1
                Continue For
            End If

            Token = ""
            ' Several contracts can share a trading symbol. The loop takes the first one whose
            ' TradingSymbol does not end in 'S' (Mid from position Len reads the last character);
            ' if all of them end in 'S', the token stays empty and the line is reported as a
            ' mismatch.
            drContract = BFOContractTable.Select("TradingSymbol='" & Trim(arrs(14)) & "'")
            If drContract.Length > 0 Then

                Dim jk As Integer

                For jk = 0 To (drContract.Length - 1)
                    If Mid(drContract(jk).Item("TradingSymbol").ToString, Len(drContract(jk).Item("TradingSymbol").ToString), 1) <> "S" Then
                        Token = drContract(jk).Item("Token").ToString
                        Exit For
                    End If
                Next
            End If

            If Token <> "" Then

                ' Follows the same account rule as the interoperability path, but the broker
                ' suffix depends on chkPostFixBroker, tested separately for tags 54001 and 64050
                ' with matching results.
                If Trim(arrs(6)) = "P" Then
                    OMNMFUPs03.OMaddData(54001, Trim(UserFirmId))
                    OMNMFUPs03.OMaddData(64050, "account-" & Trim(UserFirmId))
                Else
                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        OMNMFUPs03.OMaddData(54001, Trim(UCase(arrs(7))) & "-" & BrokerCode)
                    Else
                        OMNMFUPs03.OMaddData(54001, Trim(UCase(arrs(7))))

                    End If
                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        OMNMFUPs03.OMaddData(64050, "account-" & Trim(UCase(arrs(7))) & "-" & BrokerCode)
                    Else
                        OMNMFUPs03.OMaddData(64050, "account-" & Trim(UCase(arrs(7))))

                    End If

                End If
                OMNMFUPs03.OMaddData(63001, "bse_fo")
                OMNMFUPs03.OMaddData(10100, Trim(Token))

                ' Normal-position quantity and value go into tags 54041–54044 rather than the
                ' 6477x tags used for carry-forward. Value is still qty × price (field 34) × 100.
                If Val(arrs(30)) <> 0 Then
                    OMNMFUPs03.OMaddData(54041, Val(arrs(30)))
                    OMNMFUPs03.OMaddData(54043, Val(arrs(30)) * Val(arrs(34)) * 100)

                Else
                    OMNMFUPs03.OMaddData(54041, "0")
                    OMNMFUPs03.OMaddData(54043, "0")
                End If

                If Val(arrs(32)) <> 0 Then
                    OMNMFUPs03.OMaddData(54042, Val(arrs(32)))
                    OMNMFUPs03.OMaddData(54044, Val(arrs(32)) * Val(arrs(34)) * 100)
                Else
                    OMNMFUPs03.OMaddData(54042, "0")
                    OMNMFUPs03.OMaddData(54044, "0")
                End If

                OMNMFUPs03.OMaddData(64030, Trim(arrs(39)))
                ' Marks the row 'NP' here, versus 'cf pos' in the carry-forward functions.
                OMNMFUPs03.OMaddData(54211, "NP")
                OMNMFUPs03.OMaddData(64056, UserIdBroker)
                OMNMFUPs03.OMaddData(54247, Trim(SourceUserId))
                OMNMFUPs03.OMaddData(50100, getDateBOE(Now))
                OMNMFUPs03.OMaddData(63059, "1")
                ' Sends the zero-based index and the total, e.g. the fifth of ten lines sends
                ' '4,10'. Skipped lines leave gaps in this sequence.
                OMNMFUPs03.OMaddData(32760, progress & "," & rowCount)

                Dim nRQFUPs03 As com.prideren.omne.om.OMRequest
                nRQFUPs03 = oNestNexusEngine.addRq(OMNMFUPs03, Crqcb, oContext)
                OMNMFUPs03 = Nothing
            Else
                OMNMFUPs03 = Nothing
                ' Each unresolved line adds three entries to the failure list: the message, the
                ' original line and a separator.
                theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the BFO SERIES file uploaded")
                theFileUploadForm.lstUpdationFailure.Items.Add(theFileUploadForm.lstValidationFine.Items(progress))
                theFileUploadForm.lstUpdationFailure.Items.Add("----------------------------------------------")
            End If

        Next
        ' Logged once, and only when at least one line was skipped for zero quantities.
        If r > 0 Then
            WriteLog("Buy and Sell Qty are ZERO in " & r & " rows", "")
        End If

    End Function

    ''' <summary>
    ''' Carry-forward upload from the same validated list box, using the same field layout,
    ''' zero-quantity skip and token lookup as ReqBSEFOPS03File. Quantities go into the 6477x tags
    ''' with 'cf pos', the callback expects no response, and no 32760 progress tag is sent.
    ''' </summary>
    Public Function ReqBSEFOPS03File_cf()

        Dim CrqcbEnablePreOperPosition As New modCallBack.CRqCbNoResponseNeeded
        Dim oContext As Object = New Object
        Dim mlngArrIdx As Long
        Dim mlngArrTo As Long
        Dim Token As String
        Dim drContract() As DataRow

        Dim arrs() As String

        Dim RqFUPs03 As New com.prideren.omne.om.OMRequest("om_publish_cf_positions_fu")
        Dim rowCount As Integer
        Dim progress As Integer
        Dim progress_count1 As Double
        rowCount = theFileUploadForm.lstValidationFine.Items.Count
        progress_count1 = theFileUploadForm.lstValidationFine.Items.Count
        For progress = 0 To rowCount - 1
            Dim OMNMFUPs03 As New com.prideren.omne.om.OMNM(RqFUPs03.OMgetRqMsg)
            Progress_Bar(progress_count1, progress + 1)
            Dim tmpstr As String = theFileUploadForm.lstValidationFine.Items(progress)
            arrs = Split(tmpstr, ",")
            ' Skipped silently, because this function keeps no counter or log of zero-quantity
            ' lines.
            If (Val(arrs(30)) = 0 And Val(arrs(32)) = 0) Then
                Continue For
            End If


            Token = ""
            drContract = BFOContractTable.Select("TradingSymbol='" & Trim(arrs(14)) & "'")
            If drContract.Length > 0 Then
                Dim jk As Integer
                For jk = 0 To (drContract.Length - 1)
                    If Mid(drContract(jk).Item("TradingSymbol").ToString, Len(drContract(jk).Item("TradingSymbol").ToString), 1) <> "S" Then
                        Token = drContract(jk).Item("Token").ToString
                        Exit For
                    End If
                Next
            End If


            If Token <> "" Then

                If Trim(arrs(6)) = "P" Then
                    OMNMFUPs03.OMaddData(54001, Trim(UserFirmId))
                    OMNMFUPs03.OMaddData(64050, "account-" & Trim(UserFirmId))
                Else
                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        OMNMFUPs03.OMaddData(54001, Trim(UCase(arrs(7))) & "-" & BrokerCode)
                    Else
                        OMNMFUPs03.OMaddData(54001, Trim(UCase(arrs(7))))

                    End If
                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        OMNMFUPs03.OMaddData(64050, "account-" & Trim(UCase(arrs(7))) & "-" & BrokerCode)
                    Else
                        OMNMFUPs03.OMaddData(64050, "account-" & Trim(UCase(arrs(7))))
                    End If
                End If
                OMNMFUPs03.OMaddData(63001, "bse_fo")
                OMNMFUPs03.OMaddData(10100, Trim(Token))

                If Val(arrs(30)) <> 0 Then
                    OMNMFUPs03.OMaddData(64770, Val(arrs(30)))
                    OMNMFUPs03.OMaddData(64772, Val(arrs(30)) * Val(arrs(34)) * 100)

                Else
                    OMNMFUPs03.OMaddData(64770, "0")
                    OMNMFUPs03.OMaddData(64772, "0")
                End If

                If Val(arrs(32)) <> 0 Then
                    OMNMFUPs03.OMaddData(64771, Val(arrs(32)))
                    OMNMFUPs03.OMaddData(64773, Val(arrs(32)) * Val(arrs(34)) * 100)
                Else
                    OMNMFUPs03.OMaddData(64771, "0")
                    OMNMFUPs03.OMaddData(64773, "0")
                End If

                ' The product comes per line from field 39, not from a caller argument.
                OMNMFUPs03.OMaddData(64030, Trim(arrs(39)))
                OMNMFUPs03.OMaddData(54211, "cf pos")
                OMNMFUPs03.OMaddData(64056, UserIdBroker)
                OMNMFUPs03.OMaddData(54247, Trim(SourceUserId))
                OMNMFUPs03.OMaddData(50100, getDateBOE(Now))
                OMNMFUPs03.OMaddData(63059, "1")

                Dim nRQFUPs03 As com.prideren.omne.om.OMRequest
                nRQFUPs03 = oNestNexusEngine.addRq(OMNMFUPs03, CrqcbEnablePreOperPosition, oContext)
                OMNMFUPs03 = Nothing

            Else
                ' Unresolved lines are dropped without a failure-list entry.
                OMNMFUPs03 = Nothing
            End If
        Next

    End Function


End Module
