' Turns each row of the PS03 position table into one message on the "om_publish_cf_positions_fu"
' request and queues it on the Nest engine, one message per usable row. Both functions walk
' ps03_source_file_dt in order. For each row they resolve a contract token, tag the exchange
' segment, pick the account from the Pro flag, and add buy and sell quantities and values. They
' rely on module-level state: the loaded source and contract tables, the firm, broker and user
' IDs, and oNestNexusEngine. The two functions differ in their callback, quantity tags and
' settlement phase, and only the first logs mismatches and counts positions.
Imports nest_file_uploader.nsNest_Net.modCallBack
Imports nest_file_uploader.nsNest_Net.modGeneral
Imports nest_file_uploader.nsNest_Net.modDataset
Partial Module modRequest
    ''' <summary>
    ''' Before calling, ps03_source_file_dt must hold InstrumentName, Symbol, ExpiryDate,
    ''' StrikePrice, OptionType, Pro, AccountId, BuyQty, SellQty and Price, plus NSEToken/Token for
    ''' NSEFO. The five contract columns are assigned to Strings, so a DBNull in any of them throws.
    ''' If strExch is neither "BSEFO" nor "NSEFO", no token is found and every row is skipped.
    ''' </summary>
    Public Function ReqPS03File_Interoperability(ByVal strExch As String, ByVal strProduct As String, ByVal strpostfix As Boolean)

        Dim oRqCb As nest_file_uploader.nsNest_Net.modCallBack.CRqCb = New nest_file_uploader.nsNest_Net.modCallBack.CRqCb
        Dim dummy As New Object

        Dim strToken, strinstname, strsymbol, strexpiry, strstrike, stroptiontype As String

        Dim rows() As System.Data.DataRow
        Dim nserows() As System.Data.DataRow

        Dim summary As Integer
        Dim total_rows As Integer
        Dim i As Integer
        Dim OMReq As com.prideren.omne.om.OMRequest
        ' One request object serves as a template; each row gets a fresh message from OMgetRqMsg,
        ' so fields never carry over between rows.
        OMReq = New com.prideren.omne.om.OMRequest("om_publish_cf_positions_fu")
        total_rows = ps03_source_file_dt.Rows.Count

        For i = 0 To total_rows - 1
            strToken = ""
            Dim oNm As com.prideren.omne.om.OMNM = New com.prideren.omne.om.OMNM(OMReq.OMgetRqMsg())


            strinstname = ps03_source_file_dt.Rows(i)("InstrumentName")
            strsymbol = ps03_source_file_dt.Rows(i)("Symbol")
            strexpiry = ps03_source_file_dt.Rows(i)("ExpiryDate")
            strstrike = ps03_source_file_dt.Rows(i)("StrikePrice")
            stroptiontype = ps03_source_file_dt.Rows(i)("OptionType")

            If strExch = "BSEFO" Then
                ' StrikePrice passes through Val, so a source value of "100.00" is matched in the
                ' filter as '100'. Only the first matching contract row is used.
                nserows = EquityContractTable_Interoperability.Select("InstrumentName='" & Trim(strinstname) & " ' AND Symbol='" & Trim(strsymbol) & "' AND ExpiryDate='" & Trim(strexpiry) & "' AND StrikePrice ='" & Val(strstrike) & "' and OptionType='" & Trim(stroptiontype) & "'")

                If nserows.Length > 0 Then
                    ' A missing or zero NSE_Token falls through to the next block. For example,
                    ' NSE_Token "0" gives Val 0, so the row's BSE Token is sent and tagged
                    ' "bse_fo" instead.
                    strToken = nserows(0)("NSE_Token").ToString
                    If strToken <> "" And Val(strToken) <> 0 Then
                        oNm.OMaddData(63001, "nse_fo")
                    End If

                    If strToken = "" Or Val(strToken) = 0 Then
                        strToken = nserows(0)("Token").ToString
                        oNm.OMaddData(63001, "bse_fo")
                    End If
                End If

            ElseIf strExch = "NSEFO" Then
                ' Here the tokens come straight from the source row, not from the contract table.
                ' NSEToken wins whenever it is not DBNull, even if it is empty or "0", and such a
                ' row is then dropped by the check below.
                If Not ps03_source_file_dt.Rows(i)("NSEToken") Is DBNull.Value Then
                    strToken = ps03_source_file_dt.Rows(i)("NSEToken")
                    oNm.OMaddData(63001, "nse_fo")
                ElseIf Not ps03_source_file_dt.Rows(i)("Token") Is DBNull.Value Then
                    strToken = ps03_source_file_dt.Rows(i)("Token")
                    oNm.OMaddData(63001, "bse_fo")
                End If
            End If


            ' A row whose token is still empty or zero is not sent. The segment tag already added
            ' is discarded along with its message.
            If strToken = "" Or Val(strToken) = 0 Then
                WriteLog("Mismatch with the Contract file uploaded :" + strinstname + "," + strsymbol + "," + strexpiry + "," + strstrike + "," + stroptiontype, "")
                Continue For
            End If

            Dim OMRequest_pf As com.prideren.omne.om.OMRequest

            ' A row whose Pro value is "P" is booked to the firm's own ID. Every other row uses
            ' its AccountId, trimmed and upper-cased. With strpostfix set, "-" and BrokerCode are
            ' appended, so " ab12 " becomes "AB12-" & BrokerCode in both account fields.
            If Trim(ps03_source_file_dt.Rows(i)("Pro")) = "P" Then
                oNm.OMaddData(54001, Trim(UserFirmID))
                oNm.OMaddData(64050, "account-" & Trim(UserFirmID))
            Else
                If strpostfix = True Then
                    oNm.OMaddData(54001, Trim(UCase(ps03_source_file_dt.Rows(i)("AccountId"))) & "-" & BrokerCode)
                    oNm.OMaddData(64050, "account-" & Trim(UCase(ps03_source_file_dt.Rows(i)("AccountId"))) & "-" & BrokerCode)
                Else
                    oNm.OMaddData(54001, Trim(UCase(ps03_source_file_dt.Rows(i)("AccountId"))))
                    oNm.OMaddData(64050, "account-" & Trim(UCase(ps03_source_file_dt.Rows(i)("AccountId"))))
                End If
            End If


            oNm.OMaddData(10100, Trim(strToken)) 'contract(10100,"Token",65580),
            ' Value is quantity × price × 100. For example, BuyQty 50 at Price 12.5 gives 62500. A
            ' zero or non-numeric quantity sends "0" for both the quantity and its value.
            If Val(ps03_source_file_dt.Rows(i)("BuyQty")) <> 0 Then
                oNm.OMaddData(54041, Val(ps03_source_file_dt.Rows(i)("BuyQty")))
                oNm.OMaddData(54043, Val(ps03_source_file_dt.Rows(i)("BuyQty")) * Val(ps03_source_file_dt.Rows(i)("Price")) * 100)
            Else
                oNm.OMaddData(54041, "0")
                oNm.OMaddData(54043, "0")
            End If

            If Val(ps03_source_file_dt.Rows(i)("SellQty")) <> 0 Then
                oNm.OMaddData(54042, Val(ps03_source_file_dt.Rows(i)("SellQty")))
                oNm.OMaddData(54044, Val(ps03_source_file_dt.Rows(i)("SellQty")) * Val(ps03_source_file_dt.Rows(i)("Price")) * 100)
            Else
                oNm.OMaddData(54042, "0")
                oNm.OMaddData(54044, "0")
            End If
            oNm.OMaddData(64030, Trim(strProduct))
            oNm.OMaddData(54211, "NP") 'mas.settlmntphases(54211,"Settlement Phases",109140),
            oNm.OMaddData(64056, UserIdBroker) 'smt.AO_ID(64056,"AO Id",65580),

            oNm.OMaddData(54247, Trim(SourceUserId)) 'Source User id
            ' getDateBOE(Now) stamps each message with the current time, so rows sent in one run
            ' can carry different timestamps.
            oNm.OMaddData(50100, getDateBOE(Now))
            oNm.OMaddData(63059, "1") 'Insert Settlement Phase

            ' Carries the zero-based row index and the row total. The fourth of ten rows sends
            ' "3,10", and skipped rows leave gaps in the index.
            oNm.OMaddData(32760, i & "," & total_rows)
            ' Only rows that reach this point are counted, so skipped token mismatches are not
            ' included.
            iposition_count += 1
            ' The request is queued with the CRqCb callback. The loop does not wait for a reply
            ' before building the next row.
            OMRequest_pf = oNestNexusEngine.addRq(oNm, oRqCb, dummy)
            oNm = Nothing
        Next i
        If summary > 0 Then
            WriteLog("Buy and Sell Qty are ZERO in " & summary & " rows", "")
        End If

    End Function
    ''' <summary>
    ''' Same row walk and token, account and segment rules as ReqPS03File_Interoperability. It uses
    ''' the same column preconditions, so a DBNull in a contract column also throws here.
    ''' </summary>
    Public Function ReqPS03File_cf_Interoperability(ByVal strExch As String, ByVal strProduct As String, ByVal strpostfix As Boolean)

        ' This callback object is the one passed to addRq for every row.
        Dim oRqCb As CRqCbNoResponseNeeded = New CRqCbNoResponseNeeded
        Dim dummy As New Object

        Dim strToken, strinstname, strsymbol, strexpiry, strstrike, stroptiontype As String

        Dim rows() As System.Data.DataRow
        Dim nserows() As System.Data.DataRow


        Dim total_rows As Integer
        Dim i As Integer
        Dim OMReq As com.prideren.omne.om.OMRequest
        OMReq = New com.prideren.omne.om.OMRequest("om_publish_cf_positions_fu")
        total_rows = ps03_source_file_dt.Rows.Count

        For i = 0 To total_rows - 1
            strToken = ""
            Dim oNm As com.prideren.omne.om.OMNM = New com.prideren.omne.om.OMNM(OMReq.OMgetRqMsg())

            strinstname = ps03_source_file_dt.Rows(i)("InstrumentName")
            strsymbol = ps03_source_file_dt.Rows(i)("Symbol")
            strexpiry = ps03_source_file_dt.Rows(i)("ExpiryDate")
            strstrike = ps03_source_file_dt.Rows(i)("StrikePrice")
            stroptiontype = ps03_source_file_dt.Rows(i)("OptionType")

            If strExch = "BSEFO" Then
                nserows = EquityContractTable_Interoperability.Select("InstrumentName='" & Trim(strinstname) & " ' AND Symbol='" & Trim(strsymbol) & "' AND ExpiryDate='" & Trim(strexpiry) & "' AND StrikePrice ='" & Val(strstrike) & "' and OptionType='" & Trim(stroptiontype) & "'")

                If nserows.Length > 0 Then
                    strToken = nserows(0)("NSE_Token").ToString
                    If strToken <> "" And Val(strToken) <> 0 Then
                        oNm.OMaddData(63001, "nse_fo")
                    End If

                    If strToken = "" Or Val(strToken) = 0 Then
                        strToken = nserows(0)("Token").ToString
                        oNm.OMaddData(63001, "bse_fo")
                    End If
                End If
            ElseIf strExch = "NSEFO" Then
                If Not ps03_source_file_dt.Rows(i)("NSEToken") Is DBNull.Value Then
                    strToken = ps03_source_file_dt.Rows(i)("NSEToken")
                    oNm.OMaddData(63001, "nse_fo")
                ElseIf Not ps03_source_file_dt.Rows(i)("Token") Is DBNull.Value Then
                    strToken = ps03_source_file_dt.Rows(i)("Token")
                    oNm.OMaddData(63001, "bse_fo")
                End If
            End If


            ' Unlike the first function, an unresolved token here skips the row without writing a
            ' log entry.
            If strToken = "" Or Val(strToken) = 0 Then
                Continue For
            End If

            Dim OMRequest_pf As com.prideren.omne.om.OMRequest

            If Trim(ps03_source_file_dt.Rows(i)("Pro")) = "P" Then
                oNm.OMaddData(54001, Trim(UserFirmID))
                oNm.OMaddData(64050, "account-" & Trim(UserFirmID))
            Else
                If strpostfix = True Then
                    oNm.OMaddData(54001, Trim(UCase(ps03_source_file_dt.Rows(i)("AccountId"))) & "-" & BrokerCode)
                    oNm.OMaddData(64050, "account-" & Trim(UCase(ps03_source_file_dt.Rows(i)("AccountId"))) & "-" & BrokerCode)
                Else
                    oNm.OMaddData(54001, Trim(UCase(ps03_source_file_dt.Rows(i)("AccountId"))))
                    oNm.OMaddData(64050, "account-" & Trim(UCase(ps03_source_file_dt.Rows(i)("AccountId"))))
                End If
            End If

            oNm.OMaddData(10100, Trim(strToken)) 'contract(10100,"Token",65580),
            If Val(ps03_source_file_dt.Rows(i)("BuyQty")) <> 0 Then
                ' The tag numbers differ from the first function (64770–64773 instead of
                ' 54041–54044). The value formula is the same: quantity × Price × 100.
                oNm.OMaddData(64770, Val(ps03_source_file_dt.Rows(i)("BuyQty")))
                oNm.OMaddData(64772, Val(ps03_source_file_dt.Rows(i)("BuyQty")) * Val(ps03_source_file_dt.Rows(i)("Price")) * 100)
            Else
                oNm.OMaddData(64770, "0")
                oNm.OMaddData(64772, "0")
            End If

            If Val(ps03_source_file_dt.Rows(i)("SellQty")) <> 0 Then
                oNm.OMaddData(64771, Val(ps03_source_file_dt.Rows(i)("SellQty")))
                oNm.OMaddData(64773, Val(ps03_source_file_dt.Rows(i)("SellQty")) * Val(ps03_source_file_dt.Rows(i)("Price")) * 100)
            Else
                oNm.OMaddData(64771, "0")
                oNm.OMaddData(64773, "0")
            End If

            oNm.OMaddData(64030, Trim(strProduct))
            ' Settlement phase "cf pos" replaces the "NP" used by the first function.
            oNm.OMaddData(54211, "cf pos") 'mas.settlmntphases(54211,"Settlement Phases",109140),
            oNm.OMaddData(64056, UserIdBroker) 'smt.AO_ID(64056,"AO Id",65580),
            oNm.OMaddData(50100, getDateBOE(Now))
            oNm.OMaddData(54247, Trim(SourceUserId)) 'mas.userid(54247,"Source User id",255380), 'user id

            oNm.OMaddData(63059, "1") 'Insert Settlement Phase

            ' No row/total progress field is added and iposition_count is not incremented, so
            ' these sends are not reflected in that counter.
            OMRequest_pf = oNestNexusEngine.addRq(oNm, oRqCb, dummy)
            oNm = Nothing


        Next i

    End Function


End Module
