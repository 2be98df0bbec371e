' Turns each row of the module-level table ps03_source_file_dt into a message built from the
' om_publish_cf_positions_fu request and queues it on oNestNexusEngine. For each row, both
' functions find a contract token and a segment: BSECS rows look these up in
' bse_CDContractTable_Interoperability, and CD rows read them from the row's own NSEToken or Token
' columns. They then pick the account, may convert the price through CrossCurrencyTable, and scale
' quantity times price into integer value fields. The first function writes tags 54041–54044 and
' logs rows it cannot resolve, while the cf variant writes 64770–64773 and drops such rows
' silently. ps03_source_file_dt and the lookup tables must be filled before either is called.
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports com.prideren.omne
Imports com.prideren.omne.om
Imports System.IO
Imports Microsoft.Office.Interop
Imports System.Drawing.Color

Partial Module modRequest

    ''' <summary>
    ''' Sends one position message per source row, using tags 54041–54044 and the segment label
    ''' "NP", and writes a log line for each row whose token cannot be found. strExch selects how
    ''' the token is found, strProduct fills tag 64030, and strpostfix decides whether BrokerCode is
    ''' appended to client account ids.
    ''' </summary>
    Function ReqBSECDSPS03File_Interoperability(ByVal strExch As String, ByVal strProduct As String, ByVal strpostfix As Boolean)
        Dim NestNexusCb As New modCallBack.CRqCb
        Dim objUserState As New Object

        strRemarks = ""
        
        Dim iNumofRecord, Precision, Price_Multiplier As Integer
        Dim iCount As Integer
        Dim DrivatinCode As String

        Dim iFlg As Integer
        Dim iCntSkd As Integer
        Dim Price, Ltp As Double

        Dim bseRow() As DataRow

        Dim strInstrumentName As String
        Dim strSymbol As String
        Dim strExpiryDate As String
        Dim strStrikePrice As String
        Dim strOptionType As String

        ' A single request template serves the whole run, and each row gets a fresh OMNM built
        ' from it, so fields from one row never carry into the next.
        Dim RqNM As New OMRequest("om_publish_cf_positions_fu")

        iNumofRecord = ps03_source_file_dt.Rows.Count
        
        For iCount = 0 To iNumofRecord - 1
            ' Clearing the token at the top of each row matters because an empty token is the only
            ' signal, checked further down, that the row should be logged rather than sent.
            DrivatinCode = ""

            Dim NM As New OMNM(RqNM.OMgetRqMsg())

            If strExch = "BSECS" Then
                strInstrumentName = ps03_source_file_dt.Rows(iCount).Item("InstrumentName")
                strSymbol = ps03_source_file_dt.Rows(iCount).Item("Symbol")
                strExpiryDate = ps03_source_file_dt.Rows(iCount).Item("ExpiryDate")
                strStrikePrice = ps03_source_file_dt.Rows(iCount).Item("StrikePrice")
                strOptionType = ps03_source_file_dt.Rows(iCount).Item("OptionType")

                ' The contract is matched on instrument, symbol, expiry, strike and option type,
                ' and only the first match is used. Val turns the strike into a number, so a text
                ' strike such as "82.50" is compared as 82.5.
                bseRow = bse_CDContractTable_Interoperability.Select("InstrumentName='" & Trim(strInstrumentName) & " ' AND Symbol='" & Trim(strSymbol) & "' AND ExpiryDate='" & Trim(strExpiryDate) & "' AND StrikePrice ='" & Val(strStrikePrice) & "' and OptionType='" & Trim(strOptionType) & "'")

                If bseRow.Length > 0 Then
                    DrivatinCode = bseRow(0).Item("Token").ToString

                    ' A non-empty, non-zero token marks a bcs_fo contract, and its price is scaled
                    ' by 10^Precision only.
                    If (DrivatinCode <> "") AndAlso DrivatinCode <> 0 Then
                        NM.OMaddData(63001, "bcs_fo")
                        Precision = Integer.Parse(bseRow(0).Item("Precision").ToString)
                        Price_Multiplier = 1
                    End If

                    ' An empty or zero token falls into the cde_fo branch, whose values get an
                    ' extra factor of 1000. An empty token still leaves DrivatinCode empty, so
                    ' that row is logged below as a mismatch rather than sent.
                    If DrivatinCode = "" OrElse DrivatinCode = 0 Then
                        DrivatinCode = bseRow(0).Item("Token").ToString
                        NM.OMaddData(63001, "cde_fo")
                        Precision = Integer.Parse(bseRow(0).Item("Precision").ToString)
                        Price_Multiplier = 1000
                    End If

                    ' Overwrites the file's descriptive fields with the contract table's values,
                    ' so the log line and the cross-currency lookup use the contract's spelling.
                    strInstrumentName = bseRow(0).Item("InstrumentName")
                    strSymbol = bseRow(0).Item("Symbol")
                    strExpiryDate = bseRow(0).Item("ExpiryDate")
                    strStrikePrice = bseRow(0).Item("StrikePrice")
                    strOptionType = bseRow(0).Item("OptionType")

                End If

            ElseIf strExch = "CD" Then
                ' NSEToken takes priority over Token, giving cde_fo with multiplier 1000. Token
                ' alone gives bcs_fo with multiplier 1. If both are DBNull, the token stays empty
                ' and the row is logged.
                If ps03_source_file_dt.Rows(iCount).Item("NSEToken") IsNot DBNull.Value Then
                    DrivatinCode = ps03_source_file_dt.Rows(iCount).Item("NSEToken")
                    NM.OMaddData(63001, "cde_fo")
                    Precision = Integer.Parse(ps03_source_file_dt.Rows(iCount).Item("Precision").ToString)
                    Price_Multiplier = 1000
                ElseIf ps03_source_file_dt.Rows(iCount).Item("Token") IsNot DBNull.Value Then
                    DrivatinCode = ps03_source_file_dt.Rows(iCount).Item("Token")
                    NM.OMaddData(63001, "bcs_fo")
                    Precision = Integer.Parse(ps03_source_file_dt.Rows(iCount).Item("Precision").ToString)
                    Price_Multiplier = 1
                End If

                strInstrumentName = ps03_source_file_dt.Rows(iCount).Item("InstrumentName")
                strSymbol = ps03_source_file_dt.Rows(iCount).Item("Symbol")
                strExpiryDate = ps03_source_file_dt.Rows(iCount).Item("ExpiryDate")
                strStrikePrice = ps03_source_file_dt.Rows(iCount).Item("StrikePrice")
                strOptionType = ps03_source_file_dt.Rows(iCount).Item("OptionType")

            End If

            ' This is reached when no contract matched, when the token was empty, or when a CD row
            ' had neither token column.
            If (DrivatinCode = "") Then
                WriteLog("Mismatch with the Contract file uploaded :" & strInstrumentName & "," & strSymbol & "," & strExpiryDate & "," & strStrikePrice & "," & strOptionType, "")
            Else
                ' Rows marked "P" in the Pro column are booked to the firm's own account, and all
                ' other rows go to the uppercased, trimmed AccountId. For example, " ab12 "
                ' becomes "AB12", or "AB12-" followed by BrokerCode when strpostfix is True.
                If (Trim(ps03_source_file_dt.Rows(iCount).Item("Pro"))) = "P" Then
                    NM.OMaddData(54001, Trim(UserFirmID))
                    NM.OMaddData(64050, "account-" & Trim(UserFirmID))
                Else
                    If strpostfix = True Then
                        NM.OMaddData(54001, Trim(UCase(ps03_source_file_dt.Rows(iCount).Item("AccountId"))) & "-" & BrokerCode)
                        NM.OMaddData(64050, "account-" & Trim(UCase(ps03_source_file_dt.Rows(iCount).Item("AccountId"))) & "-" & BrokerCode)
                    Else
                        NM.OMaddData(54001, Trim(UCase(ps03_source_file_dt.Rows(iCount).Item("AccountId"))))
                        NM.OMaddData(64050, "account-" & Trim(UCase(ps03_source_file_dt.Rows(iCount).Item("AccountId"))))
                    End If
                End If

                NM.OMaddData(10100, Trim(DrivatinCode))

                ' With cross-currency pricing on, the file price is divided by the
                ' RBIRefferencyRate of the matching row in CrossCurrencyTable. If no row matches,
                ' the raw price is used.
                If boolCrossCurrencyt = True Then
                    Dim CrossCurrencyRow As DataRow()

                    Dim CrosscurrencySymbol As Double

                    CrossCurrencyRow = CrossCurrencyTable.Select("InstrumentName='" & Trim(strInstrumentName) & " ' AND Symbol='" & Trim(strSymbol) & "' AND ExpiryDate='" & Trim(strExpiryDate) & "'")

                    If CrossCurrencyRow.Length > 0 Then
                        ' The symbol's characters 4–6 are tested. For a symbol such as "USDJPY",
                        ' the rate is first divided by 100, so a rate of 55 becomes 0.55 and a
                        ' price of 110 gives Ltp 200. Any other symbol is divided directly, so a
                        ' price of 165 at rate 82.5 gives 2.
                        If Mid(strSymbol, 4, 3) = "JPY" Then
                            CrosscurrencySymbol = CDbl(CrossCurrencyRow(0).Item("RBIRefferencyRate").ToString) / 100
                            Ltp = Val(ps03_source_file_dt.Rows(iCount).Item("Price")) / CrosscurrencySymbol

                        Else
                            Ltp = Val(ps03_source_file_dt.Rows(iCount).Item("Price")) / CDbl(CrossCurrencyRow(0).Item("RBIRefferencyRate").ToString)

                        End If
                    Else
                        Ltp = Val(ps03_source_file_dt.Rows(iCount).Item("Price"))

                    End If

                Else
                    Ltp = Val(ps03_source_file_dt.Rows(iCount).Item("Price"))

                End If

                ' Quantity and value are sent only for a non-zero quantity, and otherwise both
                ' tags carry "0". Value is qty × Ltp × 10^Precision × multiplier. For example, 100
                ' × 82.5 × 10^4 × 1000 = 82,500,000,000 for cde_fo, and 100 × 82.5 × 10^2 × 1 =
                ' 8,250 for bcs_fo with precision 2.
                If Val(ps03_source_file_dt.Rows(iCount).Item("BuyQty")) <> 0 Then
                    NM.OMaddData(54041, Val(ps03_source_file_dt.Rows(iCount).Item("BuyQty")))
                    NM.OMaddData(54043, Val(ps03_source_file_dt.Rows(iCount).Item("BuyQty")) * Val(Ltp) * (10 ^ Precision) * Price_Multiplier)
                Else
                    NM.OMaddData(54041, "0")
                    NM.OMaddData(54043, "0")
                 
                End If

                ' The sell side follows the same formula as the buy side, with the same Precision
                ' and Price_Multiplier chosen for this row.
                If Val(ps03_source_file_dt.Rows(iCount).Item("SellQty")) <> 0 Then
                    NM.OMaddData(54042, Val(ps03_source_file_dt.Rows(iCount).Item("SellQty")))
                    NM.OMaddData(54044, Val(ps03_source_file_dt.Rows(iCount).Item("SellQty")) * Val(Ltp) * (10 ^ Precision) * Price_Multiplier)
                Else
                    NM.OMaddData(54042, "0")
                    NM.OMaddData(54044, "0")
                 
                End If

                ' These fields are the same for every row in a run except the account and token:
                ' product, the "NP" label, the current time formatted by getDateBOE, and the
                ' source and broker user ids.
                NM.OMaddData(64030, Trim(strProduct))
                NM.OMaddData(54211, "NP")
                NM.OMaddData(50100, getDateBOE(Now))
                NM.OMaddData(63059, "1")
                NM.OMaddData(54247, Trim(modGeneral.SourceUserId))
                NM.OMaddData(64056, UserIdBroker)
                ' Tag 32760 carries the account, the zero-based row index and the total row count,
                ' for example "AB12,3,10" for the fourth of ten rows.
                NM.OMaddData(32760, Trim(ps03_source_file_dt.Rows(iCount).Item("AccountId")) & "," & CStr(iCount) & "," & CStr(iNumofRecord))


                iCntSkd += 1
                ' iposition_count is module-level and is only ever incremented here, so it keeps
                ' growing across calls unless it is reset elsewhere.
                iposition_count += 1

                ' Each message is queued with the same callback object and user-state object for
                ' every row, and the returned request is not used.
                Dim NestNexus_Rq1 As OMRequest = oNestNexusEngine.addRq(NM, NestNexusCb, objUserState)


            End If

        Next iCount


    End Function
    ''' <summary>
    ''' Mirrors ReqBSECDSPS03File_Interoperability, with these differences: it writes quantities and
    ''' values to tags 64770–64773, labels rows "cf pos", omits tag 32760, registers a
    ''' CRqCbNoResponseNeeded callback, updates no counters and skips unresolved rows without
    ''' logging.
    ''' </summary>
    Function ReqBSECDSPS03File_cf_Interoperability(ByVal strExch As String, ByVal strProduct As String, ByVal strpostfix As Boolean)
        Dim NestNexusCb As New modCallBack.CRqCbNoResponseNeeded
        Dim objUserState As New Object
        strRemarks = ""
        Dim iNumofRecord, Precision, Price_Multiplier As Integer
        Dim iCount As Integer
        Dim DrivatinCode As String

        Dim Price, Ltp As Double

        Dim bseRow() As DataRow

        Dim strInstrumentName As String
        Dim strSymbol As String
        Dim strExpiryDate As String
        Dim strStrikePrice As String
        Dim strOptionType As String
        Dim RqNM As New OMRequest("om_publish_cf_positions_fu")
        iNumofRecord = ps03_source_file_dt.Rows.Count

        For iCount = 0 To iNumofRecord - 1
            Dim NM As New OMNM(RqNM.OMgetRqMsg())
            DrivatinCode = ""
            If strExch = "BSECS" Then
                strInstrumentName = ps03_source_file_dt.Rows(iCount).Item("InstrumentName")
                strSymbol = ps03_source_file_dt.Rows(iCount).Item("Symbol")
                strExpiryDate = ps03_source_file_dt.Rows(iCount).Item("ExpiryDate")
                strStrikePrice = ps03_source_file_dt.Rows(iCount).Item("StrikePrice")
                strOptionType = ps03_source_file_dt.Rows(iCount).Item("OptionType")

                ' The lookup works exactly as in the first function, matching on five fields and
                ' using the first match only.
                bseRow = bse_CDContractTable_Interoperability.Select("InstrumentName='" & Trim(strInstrumentName) & " ' AND Symbol='" & Trim(strSymbol) & "' AND ExpiryDate='" & Trim(strExpiryDate) & "' AND StrikePrice ='" & Val(strStrikePrice) & "' and OptionType='" & Trim(strOptionType) & "'")

                If bseRow.Length > 0 Then
                    DrivatinCode = bseRow(0).Item("Token").ToString

                    ' The token rules are the same as before: a non-zero token gives bcs_fo with
                    ' multiplier 1, and an empty or zero token gives cde_fo with multiplier 1000.
                    If (DrivatinCode <> "") AndAlso DrivatinCode <> 0 Then
                        NM.OMaddData(63001, "bcs_fo")
                        Precision = Integer.Parse(bseRow(0).Item("Precision").ToString)
                        Price_Multiplier = 1
                    End If

                    If DrivatinCode = "" OrElse DrivatinCode = 0 Then
                        DrivatinCode = bseRow(0).Item("Token").ToString
                        NM.OMaddData(63001, "cde_fo")
                        Precision = Integer.Parse(bseRow(0).Item("Precision").ToString)
                        Price_Multiplier = 1000
                    End If

                    ' Only instrument, symbol and expiry are refreshed from the contract, because
                    ' these three fields are all that the cross-currency lookup below needs.
                    strInstrumentName = bseRow(0).Item("InstrumentName")
                    strSymbol = bseRow(0).Item("Symbol")
                    strExpiryDate = bseRow(0).Item("ExpiryDate")
                End If

            ElseIf strExch = "CD" Then

                ' As in the first function, NSEToken wins over Token, and a row with neither keeps
                ' an empty token and is skipped.
                If ps03_source_file_dt.Rows(iCount).Item("NSEToken") IsNot DBNull.Value Then
                    DrivatinCode = ps03_source_file_dt.Rows(iCount).Item("NSEToken")
                    NM.OMaddData(63001, "cde_fo")
                    Precision = Integer.Parse(ps03_source_file_dt.Rows(iCount).Item("Precision").ToString)
                    Price_Multiplier = 1000
                ElseIf ps03_source_file_dt.Rows(iCount).Item("Token") IsNot DBNull.Value Then
                    DrivatinCode = ps03_source_file_dt.Rows(iCount).Item("Token")
                    NM.OMaddData(63001, "bcs_fo")
                    Precision = Integer.Parse(ps03_source_file_dt.Rows(iCount).Item("Precision").ToString)
                    Price_Multiplier = 1
                End If

                strInstrumentName = ps03_source_file_dt.Rows(iCount).Item("InstrumentName")
                strSymbol = ps03_source_file_dt.Rows(iCount).Item("Symbol")
                strExpiryDate = ps03_source_file_dt.Rows(iCount).Item("ExpiryDate")
            End If

            ' Rows without a token produce no message and no log entry here.
            If (DrivatinCode = "") Then
            Else
                ' Account selection is the same as in the first function: "P" rows use UserFirmID,
                ' and other rows use AccountId, with BrokerCode appended when strpostfix is True.
                If (Trim(ps03_source_file_dt.Rows(iCount).Item("Pro"))) = "P" Then
                    NM.OMaddData(54001, Trim(UserFirmID))
                    NM.OMaddData(64050, "account-" & Trim(UserFirmID))
                Else
                    If strpostfix = True Then
                        NM.OMaddData(54001, Trim(UCase(ps03_source_file_dt.Rows(iCount).Item("AccountId"))) & "-" & BrokerCode)
                        NM.OMaddData(64050, "account-" & Trim(UCase(ps03_source_file_dt.Rows(iCount).Item("AccountId"))) & "-" & BrokerCode)
                    Else
                        NM.OMaddData(54001, Trim(UCase(ps03_source_file_dt.Rows(iCount).Item("AccountId"))))
                        NM.OMaddData(64050, "account-" & Trim(UCase(ps03_source_file_dt.Rows(iCount).Item("AccountId"))))
                    End If

                End If

                NM.OMaddData(10100, Trim(DrivatinCode))
                ' The price is converted the same way as before, with a rate divided by 100 for
                ' symbols whose characters 4–6 are "JPY".
                If boolCrossCurrencyt = True Then

                    Dim CrossCurrencyRow As DataRow()
                    Dim CrosscurrencySymbol As Double

                    CrossCurrencyRow = CrossCurrencyTable.Select("InstrumentName='" & Trim(strInstrumentName) & " ' AND Symbol='" & Trim(strSymbol) & "' AND ExpiryDate='" & Trim(strExpiryDate) & "'")

                    If CrossCurrencyRow.Length > 0 Then
                        If Mid(strSymbol, 4, 3) = "JPY" Then
                            CrosscurrencySymbol = CDbl(CrossCurrencyRow(0).Item("RBIRefferencyRate").ToString) / 100
                            Ltp = Val(ps03_source_file_dt.Rows(iCount).Item("Price")) / CrosscurrencySymbol

                        Else
                            Ltp = Val(ps03_source_file_dt.Rows(iCount).Item("Price")) / CDbl(CrossCurrencyRow(0).Item("RBIRefferencyRate").ToString)

                        End If
                    Else
                        Ltp = Val(ps03_source_file_dt.Rows(iCount).Item("Price"))

                    End If
                Else
                    Ltp = Val(ps03_source_file_dt.Rows(iCount).Item("Price"))
                End If
                ' The value formula is the same, qty × Ltp × 10^Precision × multiplier, but it is
                ' written to the carry-forward tags 64770 and 64772.
                If Val(ps03_source_file_dt.Rows(iCount).Item("BuyQty")) <> 0 Then
                    NM.OMaddData(64770, Val(ps03_source_file_dt.Rows(iCount).Item("BuyQty")))
                    NM.OMaddData(64772, Val(ps03_source_file_dt.Rows(iCount).Item("BuyQty")) * Val(Ltp) * (10 ^ Precision) * Price_Multiplier)
                Else
                    NM.OMaddData(64770, "0")
                    NM.OMaddData(64772, "0")
                End If
                ' The sell side writes tags 64771 and 64773, and a zero quantity again sends "0"
                ' for both.
                If Val(ps03_source_file_dt.Rows(iCount).Item("SellQty")) <> 0 Then
                    NM.OMaddData(64771, Val(ps03_source_file_dt.Rows(iCount).Item("SellQty")))
                    NM.OMaddData(64773, Val(ps03_source_file_dt.Rows(iCount).Item("SellQty")) * Val(Ltp) * (10 ^ Precision) * Price_Multiplier)
                Else
                    NM.OMaddData(64771, "0")
                    NM.OMaddData(64773, "0")
                End If

                NM.OMaddData(64030, Trim(strProduct))
                NM.OMaddData(54211, "cf pos")
                NM.OMaddData(50100, getDateBOE(Now))
                NM.OMaddData(63059, "1")
                NM.OMaddData(54247, Trim(modGeneral.SourceUserId))
                ' The broker user id is read through modGeneral here. The rest of the header
                ' fields match the first function.
                NM.OMaddData(64056, modGeneral.UserIdBroker)

                ' Each resolved row is queued as soon as it is built, so there is no batching.
                Dim NestNexus_Rq1 As OMRequest = oNestNexusEngine.addRq(NM, NestNexusCb, objUserState)

                ' The local is cleared only after addRq has received the message, since the engine
                ' takes the message through that call.
                NM = Nothing
            End If

        Next iCount


    End Function


End Module
