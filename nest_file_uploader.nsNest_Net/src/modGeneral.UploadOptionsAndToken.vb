' Builds the fixed list of upload operation names offered by the uploader, finds an exchange
' instrument's token in in-memory DataTables, and formats a file's size in megabytes.
' UploadOptionList clears and refills the shared UploaderOptionList, so the list's order is
' exactly the order of its Add calls. GetToken uses the exchange code to pick one contract or
' security table and its filter columns, runs DataTable.Select, and builds a string from the
' matched row. Some exchanges return the token alone, and others join the token with lot size or
' with precision and multiplier. Those tables must be loaded before GetToken is called, and
' GetFileSize stands apart from both. Option Strict Off allows the implicit conversions used
' below, such as Trim on a Long strike price and joining an Object column value into a string.
Option Strict Off
Option Explicit On
Imports System.IO
Imports Microsoft.Office.Interop
Imports System.Data.OleDb
Partial Module modGeneral
    ''' <summary>
    ''' Rebuilds the option catalogue from scratch on every call. Each entry is a plain display
    ''' string, so a new upload type needs only one more Add here. Position in the list follows call
    ''' order, so inserting an entry mid-list shifts the index of every entry after it.
    ''' </summary>
    Public Function UploadOptionList()
        ' Clearing first makes repeated calls give the same list instead of appending a second
        ' copy of every name.
        UploaderOptionList.Clear()
        ' Client master operations come first. Addition and Modification are separate entries, so
        ' each has its own name in the list.
        UploaderOptionList.Add("Client Information - Addition")
        UploaderOptionList.Add("Client Information - Modification")
        UploaderOptionList.Add("Client Segment Enabled")
        UploaderOptionList.Add("Incremental Client Segment Enabled")
        UploaderOptionList.Add("Client PCode")
        UploaderOptionList.Add("Client Products Enabled")
        UploaderOptionList.Add("Client : Dealer Mapping")
        UploaderOptionList.Add("Client : Dealer Mapping - Clear and Assign")
        UploaderOptionList.Add("Client : Exch Client id Mapping")
        UploaderOptionList.Add("Client : Delete")
        UploaderOptionList.Add("Dealer : Delete")
        UploaderOptionList.Add("Dealer Information - Addition")
        UploaderOptionList.Add("Dealer Information - Modification")
        UploaderOptionList.Add("Dealer Segment Enabled")
        UploaderOptionList.Add("Dealer Products Enabled")
        UploaderOptionList.Add("Dealer : Order Type Enable")
        UploaderOptionList.Add("DP Master ADD")
        UploaderOptionList.Add("DP Master MODIFY")
        ' PS03 upload entries are listed per exchange. The suffixes are written in varied forms
        ' (hyphen, space, case), and each string is kept exactly as written.
        UploaderOptionList.Add("PS03 File Upload-nfo")
        UploaderOptionList.Add("PS03 File Upload ncdex")
        UploaderOptionList.Add("PS03 File Upload MCX")

        UploaderOptionList.Add("PS03 File Upload-CD")
        UploaderOptionList.Add("PS03 File Upload-DGCX")
        ' Each margin type has a full-upload entry next to an "Incremental" entry of the same
        ' kind.
        UploaderOptionList.Add("Client Margin")
        UploaderOptionList.Add("Incremental Client Margin")
        UploaderOptionList.Add("Dealer Margin")
        UploaderOptionList.Add("Incremental Dealer Margin")
        UploaderOptionList.Add("RMS Limits")
        UploaderOptionList.Add("RMS Limits-UserId")
        UploaderOptionList.Add("RMS Limits-Client Group Level")
        UploaderOptionList.Add("RMS Limits-Branch Level")
        UploaderOptionList.Add("RMS Remarks/Amount")
        UploaderOptionList.Add("Add Category Details")
        UploaderOptionList.Add("Modify Category Details")
        UploaderOptionList.Add("Branch Adhoc Limit")

        UploaderOptionList.Add("Branch Adhoc To Client")
        UploaderOptionList.Add("NRIBasketScrip")

        ' Investor client operations form their own group, parallel to the plain client entries
        ' above.
        UploaderOptionList.Add("Investor Client - Addition")
        UploaderOptionList.Add("Investor Client - Modification")
        UploaderOptionList.Add("Investor Client Segment Enabling")
        UploaderOptionList.Add("Investor Client Products Enabled")
        UploaderOptionList.Add("Investor Client MFSS - Addition")
        UploaderOptionList.Add("Investor Client MFSS - Modification")
        UploaderOptionList.Add("Investor Client Branch Change")
        UploaderOptionList.Add("Incremental Investor Client Products Enabled")
        UploaderOptionList.Add("Incremental Investor Client User Access Type")
        UploaderOptionList.Add("Investor Client : Delete")

        '-----Exercise APPLICATION---------
        UploaderOptionList.Add("Exercise Confirmation")
        ' Position information is listed once per exchange for clients and then again for
        ' dealer-client pairs, in the same exchange order.
        UploaderOptionList.Add("Client Position Information - NSEFO")
        UploaderOptionList.Add("Client Position Information - NSE")
        UploaderOptionList.Add("Client Position Information - BSE")
        UploaderOptionList.Add("Client Position Information - MCX")
        UploaderOptionList.Add("Client Position Information - CDS")
        UploaderOptionList.Add("Client Position Information - NCDEX")

        UploaderOptionList.Add("Dealer-Client Position Information - NSEFO")
        UploaderOptionList.Add("Dealer-Client Position Information - NSE")
        UploaderOptionList.Add("Dealer-Client Position Information - BSE")
        UploaderOptionList.Add("Dealer-Client Position Information - MCX")
        UploaderOptionList.Add("Dealer-Client Position Information - CDS")
        UploaderOptionList.Add("Dealer-Client Position Information - NCDEX")
        UploaderOptionList.Add("AutoSqrExclClient")
        UploaderOptionList.Add("Collateral Master")
        UploaderOptionList.Add("Collateral Multiplier")
        ' Holdings uploads. Each has a matching "Clear and Upload" entry further down that uses
        ' the same base name with that prefix.
        UploaderOptionList.Add("Holdings")
        UploaderOptionList.Add("Holdings - Mutual Fund")
        UploaderOptionList.Add("T1 Holdings")
        UploaderOptionList.Add("Holdings With Collateral Qty")
        UploaderOptionList.Add("Collateral Master ISIN")
        UploaderOptionList.Add("Collateral Multiplier ISIN")
        UploaderOptionList.Add("ISIN - Holdings")
        UploaderOptionList.Add("T1 ISIN - Holdings")
        ' "Clear and Upload" counterparts of the holdings entries above, listed in the same order.
        UploaderOptionList.Add("Clear and Upload Holdings")
        UploaderOptionList.Add("Clear and Upload T1 Holdings")
        UploaderOptionList.Add("Clear and Upload Holdings With Collateral Qty")
        UploaderOptionList.Add("Clear and Upload Holdings - Mutual Fund")
        UploaderOptionList.Add("Clear and Upload ISIN - Holdings")
        UploaderOptionList.Add("Clear and Upload T1 ISIN - Holdings")
        ' RMS control entries: blocking, collateral caps and category assignment at account, user,
        ' branch and client-group level.
        UploaderOptionList.Add("RMS Blocking/UnBlocking")
        UploaderOptionList.Add("RMS Holdings Max Collateral")
        UploaderOptionList.Add("Single Collateral Value")
        UploaderOptionList.Add("RMS Category Assign to Account")
        UploaderOptionList.Add("RMS Category Assign to Users")
        UploaderOptionList.Add("RMS Category Assign to Branch")
        UploaderOptionList.Add("RMS Category Assign to ClientGroup")
        UploaderOptionList.Add("Add RMS Scrip Group")
        UploaderOptionList.Add("Assign RMS Scrip Group")
        UploaderOptionList.Add("Notional Cash")
        ' Scrip basket entries. Plain, restricted and assignment variants appear for each
        ' exchange.
        UploaderOptionList.Add("BSE Scrip Basket")
        UploaderOptionList.Add("NSE Scrip Basket")
        UploaderOptionList.Add("Assign Scrip Baskets")
        UploaderOptionList.Add("NSE Restricted Scrip Basket")
        UploaderOptionList.Add("BSE Restricted Scrip Basket")
        UploaderOptionList.Add("Assign Restricted Scrip Baskets")
        UploaderOptionList.Add("Security Limits NSE")
        UploaderOptionList.Add("Security Limits BSE")
        UploaderOptionList.Add("Security Limits NSEFO")
        UploaderOptionList.Add("NSE Position Limits")
        UploaderOptionList.Add("BSE Position Limits")
        UploaderOptionList.Add("NFO Position Limits")
        UploaderOptionList.Add("NCDEX Position Limits")
        UploaderOptionList.Add("MCX Position Limits")
        ' Adhoc and scrip margin entries, one per exchange. NSEL and CDS variants are added
        ' further down the list.
        UploaderOptionList.Add("NSE Adhoc/Scrip Margin")
        UploaderOptionList.Add("BSE Adhoc/Scrip Margin")
        UploaderOptionList.Add("NFO Adhoc/Scrip Margin")
        UploaderOptionList.Add("NCDEX Adhoc/Scrip Margin")
        UploaderOptionList.Add("MCX Adhoc/Scrip Margin")
        UploaderOptionList.Add("Collateral Cap")
        UploaderOptionList.Add("Client Information - Add/Modify")
        UploaderOptionList.Add("RMS Limits - ExchAcctId")
        UploaderOptionList.Add("Client Position Information - NSEFO - ExchAcctId")
        '-----------------CONVERT OFFLINE TO ONLINE-----------------
        UploaderOptionList.Add("Convert Offline to Investor Client (Add Dealer)")
        ' Distribution data comes in plain and ISIN-keyed forms, like several holdings entries.
        UploaderOptionList.Add("Distribution Data")
        UploaderOptionList.Add("Distribution Data ISIN")
        UploaderOptionList.Add("Add mrv Groups")
        UploaderOptionList.Add("Research File Upload")

        '=============BRANCH ENTITY MODIFICATION=========
        UploaderOptionList.Add("Add Branch")
        ' Allowed-group add and delete are separate entries. Strategy-level versions of both
        ' appear later.
        UploaderOptionList.Add("Add Allowed Groups")
        UploaderOptionList.Add("Delete Allowed Groups")
        UploaderOptionList.Add("RMS Limits-Broker Level")
        UploaderOptionList.Add("Dealer Branch/Broker Change")
        UploaderOptionList.Add("NFO Scrip Basket")
        UploaderOptionList.Add("Client Information - Addition With Category")
        UploaderOptionList.Add("PS03 File Upload-BSEFO")
        UploaderOptionList.Add("Client Position Information - BSEFO")
        UploaderOptionList.Add("Exposure Margin - Extra")
        UploaderOptionList.Add("PS03 File Upload MCX-SX")
        UploaderOptionList.Add("Client Position Information - MCX-SX")
        UploaderOptionList.Add("Dealer-Client Position Information - MCX-SX")
        UploaderOptionList.Add("Cancel Open Orders")
        UploaderOptionList.Add("Cover Order Trigger Percentage - MCX")
        UploaderOptionList.Add("Cover Order Trigger Percentage - NCDEX")
        UploaderOptionList.Add("MCX Scrip Basket")
        UploaderOptionList.Add("NCDEX Scrip Basket")
        UploaderOptionList.Add("NFO Restricted Scrip Basket")
        UploaderOptionList.Add("MCX Restricted Scrip Basket")
        UploaderOptionList.Add("NCDEX Restricted Scrip Basket")
        UploaderOptionList.Add("Open Order Quantity Limit")
        UploaderOptionList.Add("Client Position Information - NSEL")
        UploaderOptionList.Add("Holdings With Collateral Qty - ISIN")
        UploaderOptionList.Add("Clear and Upload Holdings With Collateral Qty - ISIN")
        UploaderOptionList.Add("NSEL Adhoc/Scrip Margin")
        UploaderOptionList.Add("CDS Adhoc/Scrip Margin")
        UploaderOptionList.Add("RMS Blocking/UnBlocking - Spread Order")
        UploaderOptionList.Add("Price Range - NSE")
        UploaderOptionList.Add("Price Range - BSE")
        UploaderOptionList.Add("Price Range - NSEFO")
        UploaderOptionList.Add("NSEL Scrip Basket")
        UploaderOptionList.Add("NSEL Restricted Scrip Basket")
        ' Multiplier variants mirror the RMS Limits levels above: base, UserId, Client Group,
        ' Branch and Broker.
        UploaderOptionList.Add("RMS Limits Multiplier")
        UploaderOptionList.Add("RMS Limits Multiplier-UserId")
        UploaderOptionList.Add("RMS Limits Multiplier-Client Group Level")
        UploaderOptionList.Add("RMS Limits Multiplier-Branch Level")
        UploaderOptionList.Add("RMS Limits Multiplier-Broker Level")
        UploaderOptionList.Add("Historical Average Volume")
        UploaderOptionList.Add("Setting Throttle Limit")
        UploaderOptionList.Add("RMS Exclution List - Append")
        UploaderOptionList.Add("RMS Exclution List - Delete")
        ' OFS company, issue and number-range setup entries.
        UploaderOptionList.Add("OFS Add Company")
        UploaderOptionList.Add("OFS Modify Company")
        UploaderOptionList.Add("OFS Add Company Issue")
        UploaderOptionList.Add("OFS Modify Company Issue")
        UploaderOptionList.Add("OFS Broker App Num Range")
        UploaderOptionList.Add("OFS Broker Chq Num Range")
        UploaderOptionList.Add("Client Position Information - MCXSX-CM")
        UploaderOptionList.Add("Dealer-Client Position Information - MCXSX-CM")
        UploaderOptionList.Add("MCXSX-CM Scrip Basket")
        UploaderOptionList.Add("Client Position Information - MCXSX-FO")
        UploaderOptionList.Add("Dealer-Client Position Information - MCXSX-FO")
        '-----------------ADDED 6 JUNE 2014-----------------
        UploaderOptionList.Add("PS03 File Upload MCXSX-FO")
        UploaderOptionList.Add("Holdings With Collateral Qty - NSEL")
        UploaderOptionList.Add("Incremental Notional Cash")
        UploaderOptionList.Add("Incremental Adhoc Margin")
        UploaderOptionList.Add("Dealer Password Reset")
        '-----------------ADDED BCX 29 Fev 2016----------------
        UploaderOptionList.Add("Client Position Information - DGCX")
        UploaderOptionList.Add("Dealer-Client Position Information - DGCX")
        UploaderOptionList.Add("PS04 File Upload-nfo")
        UploaderOptionList.Add("DPID-ISIN Holding Update Qty")

        '26 Oct 2018 adhoc margin entity id level
        UploaderOptionList.Add("Adhoc Margin")
        '27 Dec 2018 Fund Lien Upload module added
        UploaderOptionList.Add("Fund Lien Upload")
        UploaderOptionList.Add("PS03 File Upload-BSE CS")
        UploaderOptionList.Add("Client Position Information - BSE-CS")
        UploaderOptionList.Add("Dealer-Client Position Information - BSE-CS")
        UploaderOptionList.Add("Clients In Active Entity List")

        'UCC - SEPT2019
        UploaderOptionList.Add("RSS Limits")
        UploaderOptionList.Add("RSS Scrip Group")
        UploaderOptionList.Add("DealerWise-ScripWise/GroupWise Limit")
        UploaderOptionList.Add("BrokerWise-ScripWise/GroupWise Limit")
        UploaderOptionList.Add("AccountId-ISIN Holding Update Qty")

        UploaderOptionList.Add("Cover Order Trigger Percentage - NSE")
        UploaderOptionList.Add("Cover Order Trigger Percentage - BSE")
        UploaderOptionList.Add("Cover Order Trigger Percentage - NFO")
        UploaderOptionList.Add("Cover Order Trigger Percentage - CDS")
        UploaderOptionList.Add("Dealer 2FA Password")
        ' Strategy RMS entries cover limits, blocking and unblocking across client, dealer, client
        ' group and category. They end with scrip group and allowed-group handling.
        UploaderOptionList.Add("Strategy RMS Limits Client")
        UploaderOptionList.Add("Strategy RMS Limits Dealer")
        UploaderOptionList.Add("Strategy RMS Limits Client Group")
        UploaderOptionList.Add("Strategy RMS Blocking Client")
        UploaderOptionList.Add("Strategy RMS Blocking Dealer")
        UploaderOptionList.Add("Strategy RMS Blocking Client Group")
        UploaderOptionList.Add("Strategy RMS Blocking Category")
        UploaderOptionList.Add("Strategy RMS Unblocking Client")
        UploaderOptionList.Add("Strategy RMS Unblocking Dealer")
        UploaderOptionList.Add("Strategy RMS Unblocking Client Group")
        UploaderOptionList.Add("Strategy RMS Unblocking Category")
        UploaderOptionList.Add("Strategy Add Scrip Group")
        UploaderOptionList.Add("Strategy Assigning Scrip Group To Category")
        UploaderOptionList.Add("Strategy Adding Allowed Groups")
        UploaderOptionList.Add("Strategy Deleting Allowed Groups")
        UploaderOptionList.Add("PS03 File Upload ACE")
        UploaderOptionList.Add("Client Position Information - ACE")
        UploaderOptionList.Add("Dealer-Client Position Information - ACE")

        '================01 AUG 2022======================
        UploaderOptionList.Add("PS04 File Upload-nfo - Clientwise")

        '================21 JAN 2023======================
        UploaderOptionList.Add("Category Details - Custom Product Factors")
        UploaderOptionList.Add("PS03 File Upload NMCE")
        UploaderOptionList.Add("GRS Limits-Broker")
        UploaderOptionList.Add("GRS Limits-Client Group Level")
        UploaderOptionList.Add("PS03 File Upload SGX")
        '================16 FEB 2023======================
        UploaderOptionList.Add("Dealer FirmId Mapping")
        UploaderOptionList.Add("OFS Scrip Basket")
        UploaderOptionList.Add("PS03 File Upload ICEX")
        UploaderOptionList.Add("Client UCC Mapping")
        UploaderOptionList.Add("Delete RMS Scrip Group")
        UploaderOptionList.Add("Holdings Mutual Fund - BSE STAR")
        UploaderOptionList.Add("FamilyId Modification")

        UploaderOptionList.Add("PS04 File Upload MCX")
        UploaderOptionList.Add("PS03 File Upload BINX")
        UploaderOptionList.Add("Client POA Information")
        UploaderOptionList.Add("ISIN Haircut - Segmentwise")
        UploaderOptionList.Add("ISIN Holding - Segmentwise")
        UploaderOptionList.Add("ISIN Holding - Segmentwise - Incr")
        UploaderOptionList.Add("Fund Lien Upload - Bank")
        UploaderOptionList.Add("Clientid - Target SubId")
        UploaderOptionList.Add("PS03 File Upload BSE-COM")
        UploaderOptionList.Add("PS03 File Upload NSE-COM")
        ' Generic entries with no exchange suffix sit alongside the older per-exchange entries of
        ' the same kind.
        UploaderOptionList.Add("Cover Order Trigger Percentage")
        UploaderOptionList.Add("Scrip Basket")
        UploaderOptionList.Add("Restricted Scrip Basket")
        UploaderOptionList.Add("Open Interest Limit - Expirywise")
        UploaderOptionList.Add("Open Interest Limit - Symbolwise")
        UploaderOptionList.Add("CDS Position Limits")

    End Function

    ''' <summary>
    ''' Returns an instrument token as a string. Only the parameters that the chosen exchange branch
    ''' uses take part in the lookup. For example, DGCX reads strRecordType and strContractCode, and
    ''' only MCX and MCXSX read strMonth and strYear. An unrecognised exchange code or a filter with
    ''' no matching row yields an empty string.
    ''' </summary>
    Public Function GetToken(ByVal strExch As String, Optional ByVal strSymbol As String = "", Optional ByVal strSeries As String = "", Optional ByVal strInstrumentName As String = "", Optional ByVal strExpiryDate As String = "", Optional ByVal lStrikePrice As Long = 0, Optional ByVal strOptionType As String = "", Optional ByVal strMonth As String = "", Optional ByVal strYear As String = "", Optional ByVal strRecordType As String = "", Optional ByVal strContractCode As String = "", Optional ByVal strISIN As String = "") As String
        Try
            ' Setting the result to an empty string here gives every exit path, including the
            ' error path, the same "not found" value.
            GetToken = ""
            Dim rrNSE() As DataRow
            Dim rrNSEFO() As DataRow

            ' NSE instruments can be matched by symbol and series, or by ISIN when strISIN is
            ' given. The ISIN filter keeps only rows with ActiveScrip '1' and leaves out series BL
            ' and IL.
            If strExch = "NSE" Then
                If strISIN = "" Then
                    rrNSE = SecurityTable.Select("Symbol='" & Trim(strSymbol) & "' AND Series='" & Trim(strSeries) & "'")
                Else
                    rrNSE = SecurityTable.Select("ISIN='" & Trim(strISIN) & "' AND ActiveScrip='1' AND Series <> 'BL' AND Series<>'IL'")
                End If
                If rrNSE.Length > 0 Then
                    ' A token is returned only when exactly one row matches. If the filter matches
                    ' two or more rows, the result stays an empty string.
                    If rrNSE.Length = 1 Then
                        GetToken = rrNSE(0).Item("Token").ToString()
                    ElseIf rrNSE.Length = 0 Then
                        rrNSE = SecurityTable.Select("ISIN='" & Trim(strISIN) & "' AND ActiveScrip='1'")
                        If rrNSE.Length = 1 Then
                            GetToken = rrNSE(0).Item("Token").ToString()
                        End If
                    End If
                End If

            ElseIf strExch = "MCXSX-EQ" Then
                ' The MCXSX equity table is searched the same way as NSE. Its ISIN filter requires
                ' ActiveScrip 'N' and leaves out series IL.
                If strISIN = "" Then
                    rrNSE = SecurityTable_MCXSX_CM.Select("Symbol='" & Trim(strSymbol) & "' AND Series='" & Trim(strSeries) & "'")
                Else
                    rrNSE = SecurityTable_MCXSX_CM.Select("ISIN='" & Trim(strISIN) & "' AND ActiveScrip='N' and Series<>'IL'")
                End If
                If rrNSE.Length > 0 Then
                    ' Unlike NSE, this branch takes the first row even when several rows match.
                    GetToken = rrNSE(0).Item("Token").ToString()

                End If

            ElseIf strExch = "NFO" Or strExch = "NSEFO" Then

                ' Derivatives are matched on instrument name, symbol, expiry, strike and option
                ' type. Trim turns the Long strike into its text, so 18000 is compared as '18000'
                ' against the StrikePrice column.
                rrNSEFO = ContractTable.Select("InstrumentName='" & Trim(strInstrumentName) & " ' AND Symbol='" & Trim(strSymbol) & "' AND ExpiryDate='" & Trim(strExpiryDate) & "' AND StrikePrice ='" & Trim(lStrikePrice) & "' and OptionType='" & Trim(strOptionType) & "'")
                If rrNSEFO.Length > 0 Then
                    GetToken = rrNSEFO(0).Item("Token").ToString()
                End If
            ElseIf strExch = "MCXSX-FO" Then
                ' Runs the same five-field filter as the NFO branch against
                ' modDataset.ContractTable and returns the token only.
                rrNSEFO = modDataset.ContractTable.Select("InstrumentName='" & Trim(strInstrumentName) & " ' AND Symbol='" & Trim(strSymbol) & "' AND ExpiryDate='" & Trim(strExpiryDate) & "' AND StrikePrice ='" & Trim(lStrikePrice) & "' and OptionType='" & Trim(strOptionType) & "'")
                If rrNSEFO.Length > 0 Then
                    GetToken = rrNSEFO(0).Item("Token").ToString()
                End If
            ElseIf strExch = "NCDEX" Then
                ' Val converts the Long strike to a Double before it is joined into the filter.
                ' For whole values the text is the same as with Trim, so 0 becomes '0'.
                rrNSEFO = ncdexContractTable.Select("InstrumentName='" & Trim(strInstrumentName) & " ' AND Symbol='" & Trim(strSymbol) & "' AND ExpiryDate='" & Trim(strExpiryDate) & "' AND StrikePrice ='" & Val(lStrikePrice) & "' and OptionType='" & Trim(strOptionType) & "'")

                If rrNSEFO.Length > 0 Then
                    ' Returns "token,lotsize". A token of 12345 with a lot size of 10 gives
                    ' "12345,10", so callers must split the result on the comma.
                    GetToken = rrNSEFO(0).Item("Token").ToString() & "," & rrNSEFO(0).Item("LotSize").ToString()
                End If

            ElseIf strExch = "MCX" Then

                ' With an expiry date, MCX is matched on the full five-field filter. Without one,
                ' it falls back to instrument, symbol, month and year.
                If strExpiryDate <> "" Then
                    rrNSEFO = mcxContractTable.Select("InstrumentName='" & Trim(strInstrumentName) & " ' AND Symbol='" & Trim(strSymbol) & "' AND ExpiryDate='" & Trim(strExpiryDate) & "' AND StrikePrice ='" & Trim(lStrikePrice) & "' and OptionType='" & Trim(strOptionType) & "'")

                    If rrNSEFO.Length > 0 Then
                        GetToken = rrNSEFO(0).Item("Token").ToString() & "," & rrNSEFO(0).Item("LotSize").ToString()
                    End If
                Else
                    ' The month is upper-cased before comparison, so "jan" is matched as 'JAN'.
                    ' Strike and option type play no part in this path.
                    rrNSEFO = mcxContractTable.Select("InstrumentName='" & Trim(strInstrumentName) & " ' AND Symbol='" & Trim(strSymbol) & "' AND Month='" & Trim(UCase(strMonth)) & "' AND Year ='" & Trim(strYear) & "'")

                    If rrNSEFO.Length > 0 Then
                        GetToken = rrNSEFO(0).Item("Token").ToString() & "," & rrNSEFO(0).Item("LotSize").ToString()
                    End If
                End If
            ElseIf strExch = "MCXSX" Then
                ' MCXSX only supports the month-and-year form of lookup, and it returns
                ' "token,lotsize" like MCX.
                rrNSEFO = mcxsxContractTable.Select("InstrumentName='" & Trim(strInstrumentName) & " ' AND Symbol='" & Trim(strSymbol) & "' AND Month='" & Trim(UCase(strMonth)) & "' AND Year ='" & Trim(strYear) & "'")

                If rrNSEFO.Length > 0 Then
                    GetToken = rrNSEFO(0).Item("Token").ToString() & "," & rrNSEFO(0).Item("LotSize").ToString()
                End If
            ElseIf strExch = "CDS" Then
                rrNSEFO = CDContractTable.Select("InstrumentName='" & Trim(strInstrumentName) & " ' AND Symbol='" & Trim(strSymbol) & "' AND ExpiryDate='" & Trim(strExpiryDate) & "' AND StrikePrice ='" & Val(lStrikePrice) & "' and OptionType='" & Trim(strOptionType) & "'")

                If rrNSEFO.Length > 0 Then
                    ' Returns "token,precision,multiplier". Precision goes through Integer.Parse,
                    ' so a value that is not an integer raises an exception that ends in the
                    ' message box below, and the result stays empty.
                    GetToken = rrNSEFO(0).Item("Token").ToString() & "," & Integer.Parse(rrNSEFO(0).Item("Precision").ToString()) & "," & rrNSEFO(0).Item("Multiplier")
                End If
            ElseIf strExch = "DGCX" Then
                ' DGCX contracts are keyed by record type and contract code instead of instrument
                ' name and symbol.
                rrNSEFO = DGCXContractTable.Select("RecordType='" & Trim(strRecordType) & " ' AND ContractCode='" & Trim(strContractCode) & "' AND ExpiryDate='" & Trim(strExpiryDate) & "' AND StrikePrice ='" & Val(lStrikePrice) & "' and OptionType='" & Trim(strOptionType) & "'")
                If rrNSEFO.Length > 0 Then
                    ' The UniqueIdentifier column serves as the token here, joined with the lot
                    ' size.
                    GetToken = rrNSEFO(0).Item("UniqueIdentifier").ToString() & "," & rrNSEFO(0).Item("LotSize").ToString()
                End If
            ElseIf strExch = "BCD" Then
                ' BSE currency derivatives use their own table with the NCDEX-style filter, and
                ' return the token only.
                rrNSEFO = bse_CDContractTable.Select("InstrumentName='" & Trim(strInstrumentName) & " ' AND Symbol='" & Trim(strSymbol) & "' AND ExpiryDate='" & Trim(strExpiryDate) & "' AND StrikePrice ='" & Val(lStrikePrice) & "' and OptionType='" & Trim(strOptionType) & "'")

                If rrNSEFO.Length > 0 Then
                    GetToken = rrNSEFO(0).Item("Token").ToString()
                End If
            ElseIf strExch = "BFO" Then

                ' BSE derivatives can match several rows, so the rows are scanned in order instead
                ' of simply taking the first.
                rrNSEFO = BFOContractTable.Select("InstrumentName='" & Trim(strInstrumentName) & " ' AND Symbol='" & Trim(strSymbol) & "' AND ExpiryDate='" & Trim(strExpiryDate) & "' AND StrikePrice ='" & Trim(lStrikePrice) & "' and OptionType='" & Trim(strOptionType) & "'")

                If rrNSEFO.Length > 0 Then
                    For i As Integer = 0 To rrNSEFO.Length - 1
                        ' Mid reads the last character of TradingSymbol, and rows ending in "S"
                        ' are skipped. The first other row wins, and if every row ends in "S" the
                        ' result stays empty. An empty TradingSymbol gives Mid a start position of
                        ' 0, which raises an exception that is caught below.
                        If Mid(rrNSEFO(i).Item("TradingSymbol").ToString(), Len(rrNSEFO(i).Item("TradingSymbol").ToString()), 1) <> "S" Then
                            GetToken = rrNSEFO(i).Item("Token").ToString()
                            Exit For
                        End If
                    Next

                End If
            ElseIf strExch = "BSE-COM" Then

                ' BSE commodity contracts use the same five-field filter, with Val applied to the
                ' strike, and return the token only.
                rrNSEFO = BCX_CO_ContractTable.Select("InstrumentName='" & Trim(strInstrumentName) & " ' AND Symbol='" & Trim(strSymbol) & "' AND ExpiryDate='" & Trim(strExpiryDate) & "' AND StrikePrice ='" & Val(lStrikePrice) & "' and OptionType='" & Trim(strOptionType) & "'")

                If rrNSEFO.Length > 0 Then
                    GetToken = rrNSEFO(0).Item("Token").ToString()
                End If
            ElseIf strExch = "NSE-COM" Then

                ' NSE commodity contracts are matched the same way as BSE commodity ones, against
                ' their own table.
                rrNSEFO = NSE_CO_ContractTable.Select("InstrumentName='" & Trim(strInstrumentName) & " ' AND Symbol='" & Trim(strSymbol) & "' AND ExpiryDate='" & Trim(strExpiryDate) & "' AND StrikePrice ='" & Val(lStrikePrice) & "' and OptionType='" & Trim(strOptionType) & "'")

                If rrNSEFO.Length > 0 Then
                    GetToken = rrNSEFO(0).Item("Token").ToString()
                End If
            End If

        Catch ex As Exception
            ' Any lookup error, such as a missing column or an unparsable precision, is shown to
            ' the user. The function then returns the empty string set at the start.
            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Reports a file's size in megabytes with two decimals. A missing file raises an exception
    ''' when its length is read, and nothing here catches it, so it reaches the caller.
    ''' </summary>
    Public Function GetFileSize(ByVal sFile As String) As String
        Dim oFile As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(sFile)
        ' The Long byte count is widened into a UInt64 through the implicit conversion that Option
        ' Strict Off allows.
        Dim iSize As UInt64 = oFile.Length
        Dim sFinalSize As Double

        ' The "/" operator gives a Double, so fractions are kept. For example, 1,572,864 bytes
        ' divided by 1024 twice is 1.5.
        sFinalSize = iSize / 1024 / 1024
        ' FormatNumber rounds to two places using the current culture's separators, so 1.5 becomes
        ' "1.50 MB" and 5,242,880 bytes becomes "5.00 MB".
        GetFileSize = FormatNumber(sFinalSize, 2) & " MB"
    End Function

End Module
