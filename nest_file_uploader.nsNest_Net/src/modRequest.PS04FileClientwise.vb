' Builds and queues position-upload requests, one per input row, on the shared oNestNexusEngine.
' ReqPS04File_clientwise reads comma-separated rows from the form's validated list and resolves
' each one to a contract token through ContractTable. It lowers om_count so that it ends equal to
' the number of requests queued. ReqBSEFOPS03File_Interoperability walks the rows of
' ps03_source_file_dt instead and takes the token from EquityContractTable_Interoperability or
' from the row itself, depending on the exchange. It counts queued requests in iposition_count.
' Both fill each message with the same buy/sell quantity and amount fields, skip rows that have no
' token, and tag each message with its row index and the row total.
Partial Module modRequest
#Region " Request and Callback Function "


    'Send Request for Broker Client Upload for getting porfolio positions 
    Public Function ReqPS04File_clientwise()
        ' Serves only as a template: each row gets a fresh OMNM built from this request's message.
        Dim oReq As New com.prideren.omne.om.OMRequest("om_upload_ps04_clntwise_publish_fu")
        ' One callback instance and one context object are shared by every request queued in the
        ' loop.
        Dim thecallback_count_position As New CRqCb_Response_count_positon
        Dim oContext As Object = New Object
        Dim count_possition As Integer
        ' resp_count restarts at zero and om_count starts at the list size; om_count is lowered
        ' for every row that queues nothing, so after the loop it equals the number of requests
        ' sent.
        resp_count = 0
        om_count = theFileUploadForm.lstValidationFine.Items.Count
        count_possition = theFileUploadForm.lstValidationFine.Items.Count
        Dim bs_split() As String
        Dim final_year As String
        Dim Str_rs As Long
        Dim Client_Approvedcount As Integer
        Dim temp As String

        For loop_count As Integer = 0 To theFileUploadForm.lstValidationFine.Items.Count - 1
            'Progress Bar
            Dim Get_mul As Double
            Get_mul = theFileUploadForm.lstValidationFine.Items.Count
            ' Reports progress as rows done out of the total; for example, row index 4 of 10
            ' reports 5 of 10.
            Progress_Bar(Get_mul, loop_count + 1)
            Dim oNm As New com.prideren.omne.om.OMNM(oReq.OMgetRqMsg())
            temp = theFileUploadForm.lstValidationFine.Items.Item(loop_count)

            ' Fields are read by position; a row reaching the send step must have at least 38
            ' fields, since index 37 is read, or an out-of-range error is raised.
            bs_split = Split(temp, ",", , CompareMethod.Binary)

            'logic for adding count if BUYQTY and SELLQTY are both ZERO
            If Val(bs_split(28)) = 0 And Val(bs_split(30)) = 0 Then
                ' Rows with zero in both quantity fields are counted and skipped with no request;
                ' GoTo los jumps straight to Next.
                Client_Approvedcount = Client_Approvedcount + 1
                GoTo los
            ElseIf Val(bs_split(35)) <> 0 Or Val(bs_split(36)) <> 0 Then
                ' Rows with a non-zero value in field 35 or 36 are also counted and skipped, but
                ' only when the quantity check above did not already catch them.
                Client_Approvedcount = Client_Approvedcount + 1
            Else

                ' Strike and option type feed the contract lookup: futures search with strike -1
                ' and option type XX, and options with the strike times 100, so 245.5 becomes
                ' 24550.
                If Mid(bs_split(8), 1, 3) = "FUT" Then   'new change
                    Str_rs = -1
                    bs_split(12) = "XX"
                ElseIf Mid(bs_split(8), 1, 3) = "OPT" Then   'new changed
                    Str_rs = Val(bs_split(11)) * 100
                End If

                'Date Changed
                Dim s As Object
                ' Expiry is split on hyphens and needs at least three parts; a two-digit year
                ' takes its first two digits from the current year, so 28-MAR-24 becomes
                ' 28-MAR-2024 in a year starting with 20, and the rebuilt date is uppercased
                ' before the lookup.
                s = Split(Trim(bs_split(10)), "-")
                'implemented check of 4 digit expiry year     24.08.20
                If Len(s(2)) <> 4 Then
                    If Len(s(2)) = 2 Then
                        final_year = Mid(CStr(Year(Now)), 1, 2)
                        s(2) = final_year & s(2)
                        bs_split(10) = UCase(s(0) & "-" & s(1) & "-" & s(2))
                    End If
                End If
                Dim rows() As DataRow
                Dim getcontract As String


                ' All five values must match a ContractTable row; the strike is compared as the
                ' text of Val(Str_rs).
                rows = ContractTable.Select("InstrumentName='" & Trim(bs_split(8)) & " ' AND Symbol='" & Trim(bs_split(9)) & "' AND ExpiryDate='" & Trim(bs_split(10)) & "' AND StrikePrice ='" & Val(Str_rs) & "' and OptionType='" & Trim(bs_split(12)) & "'")


                If rows.Length > 0 Then

                    ' The token comes from the first matching row.
                    getcontract = ContractTable.Select("InstrumentName='" & Trim(bs_split(8)) & " ' AND Symbol='" & Trim(bs_split(9)) & "' AND ExpiryDate='" & Trim(bs_split(10)) & "' AND StrikePrice ='" & Val(Str_rs) & "' and OptionType='" & Trim(bs_split(12)) & "'")(0)("Token").ToString

                    'Sender Comp id
                    If Trim(bs_split(4)) = "M" Then
                        ' A row whose field 4 is M is sent under the firm's own ID and group;
                        ' otherwise field 5 is the ID, with -BrokerCode appended when the form's
                        ' postfix box is checked.
                        oNm.OMaddData(20008, Trim(UserFirmID))
                        oNm.OMaddData(64050, "group-" & Trim(UserFirmID))
                    Else
                        If theFileUploadForm.chkPostFixBroker.Checked Then
                            oNm.OMaddData(20008, Trim(UCase(bs_split(5))) & "-" & BrokerCode)
                        Else
                            oNm.OMaddData(20008, Trim(UCase(bs_split(5))))
                        End If
                    End If

                    oNm.OMaddData(20003, "64701")
                    oNm.OMaddData(63001, "nse_fo")
                    oNm.OMaddData(10100, Trim(getcontract))
                    'Net BUY Quantity
                    If Val(bs_split(28)) <> 0 Then
                        ' Amount is quantity times the price in field 32, times 100, so 50 at 12.5
                        ' gives 62500; a zero quantity sends 0 for both fields.
                        oNm.OMaddData(54041, CStr(Val(bs_split(28))))
                        oNm.OMaddData(54043, CStr((Val(bs_split(28)) * Val(bs_split(32))) * 100)) 'Net BUY Amount
                    Else
                        oNm.OMaddData(54041, "0")
                        oNm.OMaddData(54043, "0")
                    End If

                    'Net SELL Quantity
                    If Val(bs_split(30)) <> 0 Then
                        oNm.OMaddData(54042, CStr(Val(bs_split(30))))
                        oNm.OMaddData(54044, CStr((Val(bs_split(30)) * Val(bs_split(32))) * 100))    'Net SELL Amount
                    Else
                        oNm.OMaddData(54042, "0")
                        oNm.OMaddData(54044, "0")
                    End If
                    oNm.OMaddData(64030, Trim(bs_split(37))) 'Source File Id
                    oNm.OMaddData(54211, "NP")
                    oNm.OMaddData(64056, UserIdBroker)  'broker user Id
                    oNm.OMaddData(54247, Trim(SourceUserId))    'source User ID
                    oNm.OMaddData(50100, CStr(getDateBOE(Now)))
                    oNm.OMaddData(63059, "1")
                    ' Carries the zero-based row index and the list total, so the fourth of ten
                    ' rows sends 3,10.
                    oNm.OMaddData(32760, CStr(loop_count) & "," & CStr(count_possition))

                    ' Queues the message with the shared callback and context; the returned
                    ' request is not kept.
                    Dim oRq As com.prideren.omne.om.OMRequest = oNestNexusEngine.addRq(oNm, thecallback_count_position, oContext)

                    oNm = Nothing
                Else
                    ' A row with no matching contract queues nothing, so it is removed from
                    ' om_count and listed as a failure with its full text.
                    om_count = om_count - 1
                    oNm = Nothing
                    theFileUploadForm.lstUpdationFailure.Items.Add(("Mismatch with the Contract file uploaded ") & theFileUploadForm.lstValidationFine.Items.Item(loop_count))

                End If
            End If
los:
        Next
        ' om_count drops here by the number of rows that were skipped.
        If Client_Approvedcount > 0 Then
            ' Removes the rows counted as skipped in the loop, so om_count matches the number of
            ' queued requests.
            om_count = om_count - Client_Approvedcount
            WriteLog("Buy and Sell Qty are ZERO in " & Client_Approvedcount & " rows", "")
        End If
    End Function
    'Function to send the BSE FO Broker Upload PS03 request 

    Public Function ReqBSEFOPS03File_Interoperability(ByVal strExch As String, ByVal strProduct As String, ByVal strpostfix As Boolean)
        ' Serves only as a template for the per-row messages, as in the PS04 upload.
        Dim oReq As New com.prideren.omne.om.OMRequest("om_publish_cf_positions_fu")
        Dim thecallback_count_position As New CRqCb
        Dim oContext As Object = New Object
        Dim count_possition As Integer
        Dim str_token_value As String
        Dim Zero_count As Integer
        Dim strInstrumentName As String
        Dim strSymbol As String
        Dim strExpiryDate As String
        Dim strStrikePrice As String
        Dim strOptionType As String
        ' The loop covers every row of ps03_source_file_dt; count_possition is also the total sent
        ' in each message's row tag.
        count_possition = ps03_source_file_dt.Rows.Count
        For loop_count As Integer = 0 To count_possition - 1
            str_token_value = ""
            Dim oNm As New com.prideren.omne.om.OMNM(oReq.OMgetRqMsg())
            ' For BSEFO the token is looked up in EquityContractTable_Interoperability by the
            ' row's five contract fields; for NSEFO it is read from the row itself. Any other
            ' strExch leaves the token empty, so the row is only logged.
            If strExch = "BSEFO" Then
                strInstrumentName = ps03_source_file_dt.Rows(loop_count).Item("InstrumentName")
                strSymbol = ps03_source_file_dt.Rows(loop_count).Item("Symbol")
                strExpiryDate = ps03_source_file_dt.Rows(loop_count).Item("ExpiryDate")
                strStrikePrice = ps03_source_file_dt.Rows(loop_count).Item("StrikePrice")
                strOptionType = ps03_source_file_dt.Rows(loop_count).Item("OptionType")
                Dim rows() As DataRow = EquityContractTable_Interoperability.Select("InstrumentName='" & Trim(strInstrumentName) & " ' AND Symbol='" & Trim(strSymbol) & "' AND ExpiryDate='" & Trim(strExpiryDate) & "' AND StrikePrice ='" & Val(strStrikePrice) & "' and OptionType='" & Trim(strOptionType) & "'")
                If rows.Length > 0 Then
                    str_token_value = rows(0)("Token").ToString
                    ' A non-empty Token selects the bse_fo segment; when Token is empty, NSE_Token
                    ' is used with nse_fo instead. Val of an empty string is 0, so the second test
                    ' is true only for an empty token.
                    If str_token_value <> "" Or Val(str_token_value) <> 0 Then
                        str_token_value = rows(0)("Token").ToString
                        oNm.OMaddData(63001, "bse_fo")
                    End If
                    If str_token_value = "" And Val(str_token_value) = 0 Then
                        str_token_value = rows(0)("NSE_Token").ToString
                        oNm.OMaddData(63001, "nse_fo")
                    End If
                End If
            ElseIf strExch = "NSEFO" Then
                ' NSEToken takes priority over Token; if both are DBNull, the token stays empty.
                If ps03_source_file_dt.Rows(loop_count).Item("NSEToken") IsNot DBNull.Value Then
                    str_token_value = ps03_source_file_dt.Rows(loop_count).Item("NSEToken")
                    oNm.OMaddData(63001, "nse_fo")
                ElseIf ps03_source_file_dt.Rows(loop_count).Item("Token") IsNot DBNull.Value Then
                    str_token_value = ps03_source_file_dt.Rows(loop_count).Item("Token")
                    oNm.OMaddData(63001, "bse_fo")
                End If
            End If

            ' The contract fields are read again so the mismatch log has them for either exchange.
            strInstrumentName = ps03_source_file_dt.Rows(loop_count).Item("InstrumentName")
            strSymbol = ps03_source_file_dt.Rows(loop_count).Item("Symbol")
            strExpiryDate = ps03_source_file_dt.Rows(loop_count).Item("ExpiryDate")
            strStrikePrice = ps03_source_file_dt.Rows(loop_count).Item("StrikePrice")
            strOptionType = ps03_source_file_dt.Rows(loop_count).Item("OptionType")
            If str_token_value = "" Then
                ' A row without a token is only logged; it queues no request and is not counted.
                WriteLog("Mismatch with the Contract file uploaded :" & strInstrumentName & "," & strSymbol & "," & strExpiryDate & "," & strStrikePrice & "," & strOptionType, "")
            Else
                If str_token_value <> "" Then
                    ' A Pro value of P sends under the firm's own account; otherwise AccountId is
                    ' used, with -BrokerCode appended when strpostfix is true, in both the ID and
                    ' the account- group.
                    If Trim(ps03_source_file_dt.Rows(loop_count).Item("Pro")) = "P" Then
                        oNm.OMaddData(54001, Trim(UserFirmID))
                        oNm.OMaddData(64050, "account-" & Trim(UserFirmID))
                    Else
                        If strpostfix = True Then
                            oNm.OMaddData(54001, Trim(UCase(ps03_source_file_dt.Rows(loop_count).Item("AccountId"))) & "-" & BrokerCode)
                            oNm.OMaddData(64050, "account-" & Trim(UCase(ps03_source_file_dt.Rows(loop_count).Item("AccountId"))) & "-" & BrokerCode)
                        Else
                            oNm.OMaddData(54001, Trim(UCase(ps03_source_file_dt.Rows(loop_count).Item("AccountId"))))
                            oNm.OMaddData(64050, "account-" & Trim(UCase(ps03_source_file_dt.Rows(loop_count).Item("AccountId"))))
                        End If
                    End If
                    oNm.OMaddData(10100, Trim(str_token_value))
                    If Val(ps03_source_file_dt.Rows(loop_count).Item("BuyQty")) <> 0 Then
                        oNm.OMaddData(54041, CStr(Val(ps03_source_file_dt.Rows(loop_count).Item("BuyQty"))))
                        ' Uses the same amount rule as the PS04 upload: quantity times Price times
                        ' 100, with zeros when the quantity is zero.
                        oNm.OMaddData(54043, CStr((Val(ps03_source_file_dt.Rows(loop_count).Item("BuyQty")) * Val(ps03_source_file_dt.Rows(loop_count).Item("Price"))) * 100))
                    Else
                        oNm.OMaddData(54041, "0")
                        oNm.OMaddData(54043, "0")
                    End If

                    If Val(ps03_source_file_dt.Rows(loop_count).Item("SellQty")) <> 0 Then
                        oNm.OMaddData(54042, CStr(Val(ps03_source_file_dt.Rows(loop_count).Item("SellQty"))))
                        oNm.OMaddData(54044, CStr((Val(ps03_source_file_dt.Rows(loop_count).Item("SellQty")) * Val(ps03_source_file_dt.Rows(loop_count).Item("Price"))) * 100))
                    Else
                        oNm.OMaddData(54042, "0")
                        oNm.OMaddData(54044, "0")
                    End If
                    ' strProduct fills the field that the PS04 upload fills from the row's source
                    ' file ID.
                    oNm.OMaddData(64030, Trim(strProduct))
                    oNm.OMaddData(54211, "NP")
                    oNm.OMaddData(64056, UserIdBroker)
                    oNm.OMaddData(54247, Trim(SourceUserId))
                    oNm.OMaddData(50100, CStr(getDateBOE(Now)))
                    oNm.OMaddData(63059, "1")
                    oNm.OMaddData(32760, CStr(loop_count) & "," & CStr(count_possition))
                    ' iposition_count counts queued requests across calls; it is not reset in this
                    ' function.
                    iposition_count = iposition_count + 1
                    Dim oRq As com.prideren.omne.om.OMRequest = oNestNexusEngine.addRq(oNm, thecallback_count_position, oContext)

                    oNm = Nothing
                Else
                    oNm = Nothing
                    theFileUploadForm.lstUpdationFailure.Items.Add(("Mismatch with the BFO SERIES file uploaded"))
                    theFileUploadForm.lstUpdationFailure.Items.Add(theFileUploadForm.lstValidationFine.Items.Item(loop_count))
                    theFileUploadForm.lstUpdationFailure.Items.Add(("----------------------------------------------"))
                End If
            End If
        Next
        If Zero_count > 0 Then
            WriteLog("Buy and Sell Qty are ZERO in " & Zero_count & " rows", "")
        End If
    End Function

#End Region
End Module
