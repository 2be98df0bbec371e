' Turns each row of the PS03 currency-derivative position table into one OM message on the
' "om_publish_cf_positions_fu" request and hands it to oNestNexusEngine.addRq. Both functions
' resolve the contract token and its Precision, either from the BSE interoperability contract
' table (BSECS) or from token columns already on the row (CD). They then convert the price through
' the cross-currency table when that option is on, and scale the buy and sell values by Precision
' and a per-source multiplier. The two functions run the same per-row pipeline and differ only in
' callback type, value tags, the 54211 text and logging.
Imports com.prideren.omne
Imports com.prideren.omne.om
Imports nest_file_uploader.CRequest
Imports nest_file_uploader.modCallBack
Imports nest_file_uploader.modConstants
Imports nest_file_uploader.modGeneral
Imports nest_file_uploader.nsNest_Net.modDataHandler
Imports nest_file_uploader.nsNest_Net.modString

Partial Module modRequest
    ''' <summary>
    ''' Sends one message per usable row with a CRqCb callback, writes buy/sell quantities and
    ''' values under 54041–54044, and logs rows whose token can't be resolved. Nothing is assigned
    ''' to the return value, so callers always get Nothing.
    ''' </summary>
    Public Function ReqPS03CDFile_Interoperability(ByVal strExch As String, ByVal strProduct As String, ByVal strpostfix As Boolean) As Object
        Try
            Dim obj_cf_Response As CRqCb
            Dim oContext As Object
            obj_cf_Response = New CRqCb
            oContext = New Object
            Dim drr_cmp() As DataRow
            Dim dblPrice_hand As Double
            Dim i_pos As Integer
            Dim dr_ps03 As DataRow
            Dim str_account_id As String
            Dim str_instNM As String
            Dim str_symbol As String
            Dim str_expry_dt As String
            Dim int_prec As Integer
            Dim str_strk As String
            Dim str_opt_typ As String
            Dim str_product_type As String
            Dim drr_bse_cmp() As DataRow
            Dim int_source As Integer
            Dim int_lot_size As Long
            Dim nse_r1token As String
            Dim str_token As String
            Dim drr_crsscurrcy() As DataRow
            Dim int_clisCount As Integer
            Dim OMCntxt As Context
            ' One request object per call serves as the template; every row builds its own OMNM
            ' from its OMgetRqMsg, so no row's fields leak into the next message.
            Dim local_request As New com.prideren.omne.om.OMRequest("om_publish_cf_positions_fu")
            Dim short_cnt As Integer
            Dim nse_token As String
            Dim rate As Double
            Dim int_qty As Integer
            Dim str_cf As String
            Dim str_nse_flg As String
            Dim str_acct As String
            ' Total row count, sent with each message under tag 32760 next to the row index.
            int_clisCount = ps03_source_file_dt.Rows.Count
            For int_ps03i = 0 To (ps03_source_file_dt.Rows.Count - 1)
                str_token = ""
                Dim local_message = New com.prideren.omne.om.OMNM(local_request.OMgetRqMsg)
                str_instNM = ps03_source_file_dt.Rows(int_ps03i).Item("InstrumentName")
                str_symbol = ps03_source_file_dt.Rows(int_ps03i).Item("Symbol")
                str_expry_dt = ps03_source_file_dt.Rows(int_ps03i).Item("ExpiryDate")
                str_strk = ps03_source_file_dt.Rows(int_ps03i).Item("StrikePrice")
                str_opt_typ = ps03_source_file_dt.Rows(int_ps03i).Item("OptionType")
                ' Only "BSECS" and "CD" choose a token source; any other exchange leaves str_token
                ' empty, so every row gets logged as a mismatch.
                If strExch = "BSECS" Then
                    ' Matches on all five instrument fields, with StrikePrice passed through Val,
                    ' so "82.50" and "82.5" give the same filter value. No matching row leaves
                    ' str_token empty.
                    drr_bse_cmp = bse_CDContractTable_Interoperability.Select("InstrumentName='" & Trim(str_instNM) & " ' AND Symbol='" & Trim(str_symbol) & "' AND ExpiryDate='" & Trim(str_expry_dt) & "' AND StrikePrice ='" & Val(str_strk) & "' and OptionType='" & Trim(str_opt_typ) & "'")
                    If drr_bse_cmp.Length > 0 Then
                        ' NSE_Token is tried first. A non-empty, non-zero value routes the row as
                        ' "cde_fo" with a multiplier of 1000; otherwise the contract's own Token
                        ' is used with "bcs_fo" and a multiplier of 1.
                        str_token = drr_bse_cmp(0)("NSE_Token").ToString()

                        If str_token <> "" AndAlso str_token <> 0 Then
                            local_message.OMaddData(63001, "cde_fo")
                            int_source = 1000
                        End If
                        If (str_token = "" OrElse str_token = 0) Then
                            str_token = drr_bse_cmp(0)("Token").ToString()
                            local_message.OMaddData(63001, "bcs_fo")
                            int_source = 1
                        End If
                        ' Precision from the matched contract sets the power of ten applied to the
                        ' values. A non-numeric Precision throws, and the outer Catch then stops
                        ' the whole loop.
                        int_qty = Integer.Parse(drr_bse_cmp(0)("Precision").ToString())
                    End If
                ElseIf strExch = "CD" Then
                    ' For CD the row itself carries the tokens. NSEToken wins over Token, with the
                    ' same tag 63001 text and multiplier as in the BSECS branch. If both are
                    ' DBNull, no token is set.
                    If ps03_source_file_dt.Rows(int_ps03i).Item("NSEToken") Is System.DBNull.Value = False Then
                        str_token = ps03_source_file_dt.Rows(int_ps03i).Item("NSEToken")
                        local_message.OMaddData(63001, "cde_fo")
                        int_source = 1000
                    ElseIf ps03_source_file_dt.Rows(int_ps03i).Item("Token") Is System.DBNull.Value = False Then
                        str_token = ps03_source_file_dt.Rows(int_ps03i).Item("Token")
                        local_message.OMaddData(63001, "bcs_fo")
                        int_source = 1
                    End If
                    ' A blank Precision is skipped rather than parsed, so int_qty keeps its
                    ' current value.
                    If Trim(ps03_source_file_dt.Rows(int_ps03i).Item("Precision").ToString()) <> "" Then int_qty = Integer.Parse(ps03_source_file_dt.Rows(int_ps03i).Item("Precision").ToString())
                End If
                ' Val of an empty string is 0, so this test catches both a missing token and a
                ' zero token. Such rows are logged with their five identifying fields and not
                ' sent.
                If str_token = "" Or Val(str_token) = 0 Then
                    modGeneral.WriteLog("Mismatch with the Contract file uploaded :" & str_instNM & "," & str_symbol & "," & str_expry_dt & "," & str_strk & "," & str_opt_typ, "")
                Else
                    Dim str_instvar As String
                    Dim str_symbolvar As String
                    Dim str_expry_dtvar As String
                    Dim str_acc_type As String
                    str_instvar = str_instNM
                    str_symbolvar = str_symbol
                    str_expry_dtvar = str_expry_dt
                    ' Rows with Pro = "P" are booked to the firm's own ID; all others use the
                    ' row's AccountId, trimmed and upper-cased.
                    If Trim(ps03_source_file_dt.Rows(int_ps03i).Item("Pro")) = "P" Then
                        local_message.OMaddData(54001, Trim(UserFirmID))
                        local_message.OMaddData(64050, "account-" + Trim(UserFirmID))
                    Else
                        ' With strpostfix set, the broker code is appended. For example, AccountId
                        ' " ab12 " with BrokerCode "X" gives "AB12-X" in 54001 and
                        ' "account-AB12-X" in 64050.
                        If strpostfix Then
                            local_message.OMaddData(54001, Trim(UCase(ps03_source_file_dt.Rows(int_ps03i).Item("AccountId"))) + "-" + BrokerCode)
                            local_message.OMaddData(64050, "account-" + Trim(UCase(ps03_source_file_dt.Rows(int_ps03i).Item("AccountId"))) + "-" + BrokerCode)
                        Else
                            local_message.OMaddData(54001, Trim(UCase(ps03_source_file_dt.Rows(int_ps03i).Item("AccountId"))))
                            local_message.OMaddData(64050, "account-" + Trim(UCase(ps03_source_file_dt.Rows(int_ps03i).Item("AccountId"))))
                        End If
                    End If
                    ' The resolved token is written trimmed, whichever branch supplied it.
                    local_message.OMaddData(10100, Trim(str_token))
                    ' With cross-currency on, the price is divided by the RBIRefferencyRate of the
                    ' matching contract. If no contract matches, or the option is off, Price is
                    ' used as is.
                    If boolCrossCurrencyt = True Then
                        drr_crsscurrcy = CrossCurrencyTable.Select("InstrumentName='" & Trim(str_instvar) & " ' AND Symbol='" & Trim(str_symbolvar) & "' AND ExpiryDate='" & Trim(str_expry_dtvar) & "'")
                        If drr_crsscurrcy.Length > 0 Then
                            ' Characters 4–6 of the symbol are checked, as in "USDJPY". For JPY
                            ' the rate is first divided by 100: price 0.75 with rate 60 gives 0.75
                            ' / 0.6 = 1.25.
                            If Mid(str_symbolvar, 4, 3) = "JPY" Then
                                Dim ref_rate As Double = drr_crsscurrcy(0)("RBIRefferencyRate").ToString() / 100
                                dblPrice_hand = Val(ps03_source_file_dt.Rows(int_ps03i).Item("Price")) / ref_rate
                            Else
                                dblPrice_hand = Val(ps03_source_file_dt.Rows(int_ps03i).Item("Price")) / drr_crsscurrcy(0)("RBIRefferencyRate").ToString()
                            End If
                        Else
                            dblPrice_hand = Val(ps03_source_file_dt.Rows(int_ps03i).Item("Price"))
                        End If
                    Else
                        dblPrice_hand = Val(ps03_source_file_dt.Rows(int_ps03i).Item("Price"))
                    End If
                    ' A zero or non-numeric BuyQty sends "0" for both quantity and value, so the
                    ' value is never computed on a zero quantity.
                    If Val(ps03_source_file_dt.Rows(int_ps03i).Item("BuyQty")) <> 0 Then

                        local_message.OMaddData(54041, Val(ps03_source_file_dt.Rows(int_ps03i).Item("BuyQty")))
                        ' Value = qty × price × 10^Precision × multiplier. For example, BuyQty 5,
                        ' price 82.5, Precision 4 and multiplier 1000 give 5 × 82.5 × 10000 × 1000
                        ' = 4,125,000,000. With multiplier 1 the result is 4,125,000.
                        local_message.OMaddData(54043, Val(ps03_source_file_dt.Rows(int_ps03i).Item("BuyQty")) * Val(dblPrice_hand) * (10 ^ int_qty) * int_source)
                    Else
                        local_message.OMaddData(54041, "0")
                        local_message.OMaddData(54043, "0")
                    End If
                    ' The sell side uses the same rule and scaling as the buy side, independently
                    ' of it, so a row may carry both.
                    If Val(ps03_source_file_dt.Rows(int_ps03i).Item("SellQty")) <> 0 Then
                        local_message.OMaddData(54042, Val(ps03_source_file_dt.Rows(int_ps03i).Item("SellQty")))
                        local_message.OMaddData(54044, Val(ps03_source_file_dt.Rows(int_ps03i).Item("SellQty")) * Val(dblPrice_hand) * (10 ^ int_qty) * int_source)
                    Else
                        local_message.OMaddData(54042, "0")
                        local_message.OMaddData(54044, "0")
                    End If
                    local_message.OMaddData(64030, Trim(strProduct))
                    local_message.OMaddData(54211, "NP")
                    local_message.OMaddData(64056, UserIdBroker)
                    local_message.OMaddData(54247, Trim(SourceUserId))
                    local_message.OMaddData(50100, getDateBOE(Now))
                    local_message.OMaddData(63059, "1")
                    ' The zero-based row index and the total row count, comma-joined; the fourth
                    ' of ten rows sends "3,10".
                    local_message.OMaddData(32760, int_ps03i & "," & int_clisCount)
                    ' Counts only rows actually handed to the engine, not logged mismatches.
                    iposition_count += 1

                    ' Each message is queued separately with the same callback and context object,
                    ' so every response for this batch arrives at one CRqCb instance.
                    Dim oom As com.prideren.omne.om.OMRequest = oNestNexusEngine.addRq(local_message, CType(obj_cf_Response, com.prideren.omne.ose.RqCb), oContext)

                    local_message = Nothing
                End If
            Next
            If short_cnt > 0 Then
                modGeneral.WriteLog("Buy and Sell Qty are ZERO in " & short_cnt & " rows", "")
            End If

        Catch ex As Exception
            ' Any exception ends the loop at the failing row and shows its text. Messages already
            ' passed to addRq for earlier rows are not taken back.
            MsgBox(ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Runs the same per-row pipeline with a CRqCbNoResponseNeeded callback and writes the
    ''' quantities and values under 64770–64773. Rows without a token are dropped without logging,
    ''' and neither tag 32760 nor iposition_count is touched.
    ''' </summary>
    Public Function ReqPS03CDFile_cf_Interoperability(ByVal strExch As String, ByVal strProduct As String, ByVal strpostfix As Boolean) As Object
        Try
            Dim obj_cf_Response As CRqCbNoResponseNeeded
            Dim oContext As Object
            obj_cf_Response = New CRqCbNoResponseNeeded
            oContext = New Object
            Dim drr_cmp() As DataRow
            Dim dblPrice_hand As Double
            Dim i_pos As Integer
            Dim dr_ps03 As DataRow
            Dim str_account_id As String
            Dim str_instNM As String
            Dim str_symbol As String
            Dim str_expry_dt As String
            Dim int_prec As Integer
            Dim str_strk As String
            Dim str_opt_typ As String
            Dim str_product_type As String
            Dim drr_bse_cmp() As DataRow
            Dim int_source As Integer
            Dim int_lot_size As Long
            Dim nse_r1token As String
            Dim str_token As String
            Dim drr_crsscurrcy() As DataRow
            Dim int_clisCount As Integer
            Dim OMCntxt As Context
            int_clisCount = ps03_source_file_dt.Rows.Count
            ' As in the first function, this request is only a template; each row's message is
            ' created from it inside the loop.
            Dim local_request As New com.prideren.omne.om.OMRequest("om_publish_cf_positions_fu")
            Dim short_cnt As Integer
            Dim nse_token As String
            Dim rate As Double
            Dim int_qty As Integer
            Dim str_cf As String
            Dim str_nse_flg As String
            For int_ps03i = 0 To (ps03_source_file_dt.Rows.Count - 1)
                str_token = ""
                Dim local_message = New com.prideren.omne.om.OMNM(local_request.OMgetRqMsg)
                str_instNM = ps03_source_file_dt.Rows(int_ps03i).Item("InstrumentName")
                str_symbol = ps03_source_file_dt.Rows(int_ps03i).Item("Symbol")
                str_expry_dt = ps03_source_file_dt.Rows(int_ps03i).Item("ExpiryDate")
                str_strk = ps03_source_file_dt.Rows(int_ps03i).Item("StrikePrice")
                str_opt_typ = ps03_source_file_dt.Rows(int_ps03i).Item("OptionType")
                If strExch = "BSECS" Then
                    drr_bse_cmp = bse_CDContractTable_Interoperability.Select("InstrumentName='" & Trim(str_instNM) & " ' AND Symbol='" & Trim(str_symbol) & "' AND ExpiryDate='" & Trim(str_expry_dt) & "' AND StrikePrice ='" & Val(str_strk) & "' and OptionType='" & Trim(str_opt_typ) & "'")
                    If drr_bse_cmp.Length > 0 Then
                        str_token = drr_bse_cmp(0)("NSE_Token").ToString()

                        If str_token <> "" AndAlso str_token <> 0 Then
                            local_message.OMaddData(63001, "cde_fo")
                            int_source = 1000
                        End If
                        If (str_token = "" OrElse str_token = 0) Then
                            str_token = drr_bse_cmp(0)("Token").ToString()
                            local_message.OMaddData(63001, "bcs_fo")
                            int_source = 1
                        End If
                        int_qty = Integer.Parse(drr_bse_cmp(0)("Precision").ToString())
                    End If
                ElseIf strExch = "CD" Then
                    If ps03_source_file_dt.Rows(int_ps03i).Item("NSEToken") Is System.DBNull.Value = False Then
                        str_token = ps03_source_file_dt.Rows(int_ps03i).Item("NSEToken")
                        local_message.OMaddData(63001, "cde_fo")
                        int_source = 1000
                    ElseIf ps03_source_file_dt.Rows(int_ps03i).Item("Token") Is System.DBNull.Value = False Then
                        str_token = ps03_source_file_dt.Rows(int_ps03i).Item("Token")
                        local_message.OMaddData(63001, "bcs_fo")
                        int_source = 1
                    End If
                    If Trim(ps03_source_file_dt.Rows(int_ps03i).Item("Precision").ToString()) <> "" Then int_qty = Integer.Parse(ps03_source_file_dt.Rows(int_ps03i).Item("Precision").ToString())
                End If
                ' Rows with an empty or zero token are skipped silently here, unlike the first
                ' function, which logs them.
                If str_token = "" Or Val(str_token) = 0 Then
                Else

                    Dim str_instvar As String
                    Dim str_symbolvar As String
                    Dim str_expry_dtvar As String
                    Dim str_acc_type As String
                    str_instvar = str_instNM
                    str_symbolvar = str_symbol
                    str_expry_dtvar = str_expry_dt
                    If Trim(ps03_source_file_dt.Rows(int_ps03i).Item("Pro")) = "P" Then
                        local_message.OMaddData(54001, Trim(UserFirmID))
                        local_message.OMaddData(64050, "account-" + Trim(UserFirmID))
                    Else
                        If strpostfix Then
                            local_message.OMaddData(54001, Trim(UCase(ps03_source_file_dt.Rows(int_ps03i).Item("AccountId"))) + "-" + BrokerCode)
                            local_message.OMaddData(64050, "account-" + Trim(UCase(ps03_source_file_dt.Rows(int_ps03i).Item("AccountId"))) + "-" + BrokerCode)
                        Else
                            local_message.OMaddData(54001, Trim(UCase(ps03_source_file_dt.Rows(int_ps03i).Item("AccountId"))))
                            local_message.OMaddData(64050, "account-" + Trim(UCase(ps03_source_file_dt.Rows(int_ps03i).Item("AccountId"))))
                        End If
                    End If
                    local_message.OMaddData(10100, Trim(str_token))
                    If boolCrossCurrencyt = True Then
                        drr_crsscurrcy = CrossCurrencyTable.Select("InstrumentName='" & Trim(str_instvar) & " ' AND Symbol='" & Trim(str_symbolvar) & "' AND ExpiryDate='" & Trim(str_expry_dtvar) & "'")
                        If drr_crsscurrcy.Length > 0 Then
                            If Mid(str_symbolvar, 4, 3) = "JPY" Then
                                Dim ref_rate As Double = drr_crsscurrcy(0)("RBIRefferencyRate").ToString() / 100
                                dblPrice_hand = Val(ps03_source_file_dt.Rows(int_ps03i).Item("Price")) / ref_rate
                            Else
                                dblPrice_hand = Val(ps03_source_file_dt.Rows(int_ps03i).Item("Price")) / drr_crsscurrcy(0)("RBIRefferencyRate").ToString()
                            End If
                        Else
                            dblPrice_hand = Val(ps03_source_file_dt.Rows(int_ps03i).Item("Price"))
                        End If
                    Else
                        dblPrice_hand = Val(ps03_source_file_dt.Rows(int_ps03i).Item("Price"))
                    End If


                    ' The quantity and value rules match the first function: qty × price ×
                    ' 10^Precision × multiplier, or "0" for both when the quantity is zero. Only
                    ' the tags differ.
                    If Val(ps03_source_file_dt.Rows(int_ps03i).Item("BuyQty")) <> 0 Then
                        local_message.OMaddData(64770, Val(ps03_source_file_dt.Rows(int_ps03i).Item("BuyQty")))
                        local_message.OMaddData(64772, Val(ps03_source_file_dt.Rows(int_ps03i).Item("BuyQty")) * Val(dblPrice_hand) * (10 ^ int_qty) * int_source)
                    Else
                        local_message.OMaddData(64770, "0")
                        local_message.OMaddData(64772, "0")
                    End If
                    If Val(ps03_source_file_dt.Rows(int_ps03i).Item("SellQty")) <> 0 Then
                        local_message.OMaddData(64771, Val(ps03_source_file_dt.Rows(int_ps03i).Item("SellQty")))
                        local_message.OMaddData(64773, Val(ps03_source_file_dt.Rows(int_ps03i).Item("SellQty")) * Val(dblPrice_hand) * (10 ^ int_qty) * int_source)
                    Else
                        local_message.OMaddData(64771, "0")
                        local_message.OMaddData(64773, "0")
                    End If
                    local_message.OMaddData(64030, Trim(strProduct))
                    ' The 54211 text is the one field value besides the tags that separates these
                    ' messages from the first function's "NP" messages.
                    local_message.OMaddData(54211, "cf pos")
                    local_message.OMaddData(64056, UserIdBroker)
                    local_message.OMaddData(54247, Trim(SourceUserId))
                    local_message.OMaddData(50100, getDateBOE(Now))
                    local_message.OMaddData(63059, "1")
                    ' Each row is queued as its own request under the shared no-response callback
                    ' and context.
                    Dim oom As com.prideren.omne.om.OMRequest = oNestNexusEngine.addRq(local_message, CType(obj_cf_Response, com.prideren.omne.ose.RqCb), oContext)
                    local_message = Nothing
                End If
            Next


        Catch ex As Exception
            ' A failure anywhere, for example an unparsable Precision, stops the remaining rows
            ' and shows the message; rows sent before it stay sent.
            MsgBox(ex.Message)
        End Try

    End Function

End Module
