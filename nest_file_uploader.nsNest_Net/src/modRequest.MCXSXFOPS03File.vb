' Turns each validated comma-separated position record in the upload form's list into a position
' message for the engine, in two variants that share the same parsing and contract lookup. For
' each row, the expiry in field 7 is put into DD-MON-YYYY form and the strike in field 8 is scaled
' by 100. These values, with fields 5, 6 and 9, select a row of ContractTableMCXFO that supplies
' the token and lot size. Buy and sell lot counts in fields 24 and 26 become quantities through
' the lot size, and become values through the field 28 price times 100. The first variant reports
' unmatched rows and logs skipped rows, while the _cf variant writes different quantity tags and
' drops both kinds silently.
Option Strict Off
Option Explicit On

Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports com.prideren.omne
Imports com.prideren.omne.om
Imports com.prideren.rr
Imports com.prideren.ose
Imports nest_file_uploader.nsNest_Net.modCallBack
Imports System.Math

Partial Module modRequest

    ''' <summary>
    ''' Sends one message per row of lstValidationFine through a response-expecting callback, and
    ''' tags each message with its row index and the total row count.
    ''' </summary>
    Public Sub ReqmcxsxfoPS03File()
        Try
            Dim cRqCb As New CRqCb
            Dim clientData As New Object
            Dim str() As String, autheExpiryDate As Object
            Dim i_lngClientAccountNo As Long
            Dim i_lngExchangeSegment As Long
            Dim i_lngStrikeprice As Long
            Dim i, j As Integer
            Dim i_strSymbol, strtoken, MonthCode As String
            Dim i_strInstrumentName As String
            Dim i_strExpiryDate, i_strOptionType As String
            Dim i_strProductType As String
            Dim i_lngLotSize, lngBuyOvernightPosition, lngSellOvernightPosition As Long

            Dim i_drContractDetails() As DataRow
            Dim cnt As Integer
            Dim dblItemCount As Double
            Dim flag As Integer = 0
            ' j and dblItemCount hold the same row count: j bounds the loop and dblItemCount feeds
            ' the progress bar.
            j = theFileUploadForm.lstValidationFine.Items.Count
            dblItemCount = theFileUploadForm.lstValidationFine.Items.Count
            Dim _objOM As OMRequest
            ' One request is built once, and each row starts a fresh OMNM from its request
            ' message, so no tags carry over between rows.
            _objOM = New OMRequest("om_publish_cf_positions_fu")
            Dim _objOMNM As OMNM
            For i = 0 To j - 1
                _objOMNM = New OMNM(_objOM.OMgetRqMsg)
                Dim record As String
                record = theFileUploadForm.lstValidationFine.Items(i)
                ' Progress is reported before parsing, so a row that is skipped or unmatched still
                ' advances the bar.
                Progress_Bar(dblItemCount, i + 1)
                str = Split(record, ",")
                ' A row with zero buy lots and zero sell lots sends nothing and is only counted
                ' for the log at the end. A row with fewer than 29 fields throws here, which ends
                ' the whole loop in the Catch.
                If Val(str(24)) = 0 And Val(str(26)) = 0 Then
                    flag = flag + 1
                Else
                    autheExpiryDate = Split(Trim(str(7)), "-")
                    ' An expiry with no dashes is read as fixed positions, so "27JUN2024" becomes
                    ' "27-JUN-2024".
                    If UBound(autheExpiryDate) = 0 Then
                        str(7) = Mid(Trim(str(7)), 1, 2) & "-" & Mid(Trim(str(7)), 3, 3) & "-" & Mid(Trim(str(7)), 6, 4)

                    Else
                        ' A two-digit year takes its century from the current year, so "27-Jun-24"
                        ' becomes "27-JUN-2024" in 2024. Other lengths are left as they are, and
                        ' only this branch upper-cases the date.
                        If Len(autheExpiryDate(2)) <> 4 Then

                            If Len(autheExpiryDate(2)) = 2 Then
                                MonthCode = Mid(Year(Now), 1, 2)
                                autheExpiryDate(2) = MonthCode & autheExpiryDate(2)
                                str(7) = UCase(autheExpiryDate(0) & "-" & autheExpiryDate(1) & "-" & autheExpiryDate(2))
                            End If
                        End If
                    End If
                    ' With Option Strict Off the text field is converted implicitly, so a strike
                    ' of 1250.5 becomes 125050.
                    i_lngStrikeprice = str(8) * 100

                    ' Futures rows are looked up with strike 0 and option type "XX", whatever the
                    ' file says.
                    If Mid(Trim(str(5)), 1, 3) = "FUT" Then
                        i_lngStrikeprice = 0
                        str(9) = "XX"
                    End If
                    ' The filter appends a space to the instrument name and compares StrikePrice
                    ' as a quoted string. When several rows match, only the first one is used.
                    i_drContractDetails = ContractTableMCXFO.Select("InstrumentName='" & Trim(str(5)) & " " & "' AND Symbol='" & Trim(str(6)) & "' AND ExpiryDate='" & Trim(str(7)) & "' AND StrikePrice ='" & Val(i_lngStrikeprice) & "' and OptionType='" & Trim(str(9)) & "'")
                    If i_drContractDetails.Length > 0 Then
                        strtoken = i_drContractDetails(0).Item("Token")
                        i_lngLotSize = i_drContractDetails(0).Item("LotSize")
                        ' A "P" in field 3 books the row under UserFirmID. Any other value uses
                        ' the client code from field 4, upper-cased and suffixed with BrokerCode
                        ' when chkPostFixBroker is ticked.
                        If Trim(str(3)) = "P" Then
                            _objOMNM.OMaddData(54001, Trim(UserFirmID))
                            _objOMNM.OMaddData(64050, "account-" & Trim(UserFirmID))
                        Else
                            If theFileUploadForm.chkPostFixBroker.Checked = True Then
                                _objOMNM.OMaddData(54001, Trim(UCase(str(4))) & "-" & BrokerCode)
                            Else
                                _objOMNM.OMaddData(54001, Trim(UCase(str(4))))
                            End If
                            If theFileUploadForm.chkPostFixBroker.Checked = True Then
                                _objOMNM.OMaddData(64050, "account-" & Trim(UCase(str(4))) & "-" & BrokerCode)
                            Else
                                _objOMNM.OMaddData(64050, "account-" & Trim(UCase(str(4))))
                            End If
                        End If
                        _objOMNM.OMaddData(63001, "mcx_cmfo")
                        _objOMNM.OMaddData(10100, Trim(strtoken))


                        ' Quantity is lots times lot size, and value is also multiplied by the
                        ' field 28 price times 100. For example, 3 lots with a lot size of 100 at
                        ' 45.25 give 300 and 1357500.
                        If Val(str(24)) <> 0 Then
                            _objOMNM.OMaddData(54041, Val(str(24)) * i_lngLotSize)
                            _objOMNM.OMaddData(54043, Val(str(24)) * i_lngLotSize * Val(str(28)) * 100)
                        Else
                            _objOMNM.OMaddData(54041, "0")
                            _objOMNM.OMaddData(54043, "0")
                        End If
                        ' The sell side follows the same rule using field 26 lots, and writes "0"
                        ' for both tags when there are no lots.
                        If Val(str(26)) <> 0 Then
                            _objOMNM.OMaddData(54042, Val(str(26)) * i_lngLotSize)
                            _objOMNM.OMaddData(54044, Val(str(26)) * i_lngLotSize * Val(str(28)) * 100)
                        Else
                            _objOMNM.OMaddData(54042, "0")
                            _objOMNM.OMaddData(54044, "0")
                        End If
                        _objOMNM.OMaddData(64030, Trim(theFileUploadForm.cmbProductCode.Text))
                        _objOMNM.OMaddData(54211, "NP")
                        _objOMNM.OMaddData(64056, UserIdBroker)
                        _objOMNM.OMaddData(54247, Trim(SourceUserId))
                        _objOMNM.OMaddData(50100, getDateBOE(Now))
                        _objOMNM.OMaddData(63059, "1")
                        ' The "i,j" pair holds a zero-based row index and the total row count.
                        _objOMNM.OMaddData(32760, CStr(i) & "," & CStr(j))
                        Dim objOMRequest As OMRequest
                        ' The returned request is not kept, so each message is handed off without
                        ' waiting for a reply.
                        objOMRequest = oNestNexusEngine.addRq(_objOMNM, cRqCb, clientData)
                        _objOMNM = Nothing


                    Else
                        _objOMNM = Nothing
                        ' Each unmatched row adds three entries to lstUpdationFailure: a message,
                        ' the raw record and a separator line.
                        theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the MCX-SX-EDS_Scrips.bcp file uploaded")
                        theFileUploadForm.lstUpdationFailure.Items.Add(theFileUploadForm.lstValidationFine.Items(i))
                        theFileUploadForm.lstUpdationFailure.Items.Add("----------------------------------------------")
                    End If
                End If

            Next
            ' A single log line gives the total number of zero-quantity rows skipped.
            If flag > 0 Then
                WriteLog("Buy and Sell Qty are ZERO in " & flag & " rows", "")
            End If
        Catch Ex As Exception
            MsgBox(Ex.Message())
        End Try
    End Sub
    ''' <summary>
    ''' Same parsing and lookup as ReqmcxsxfoPS03File, but it uses CRqCbNoResponseNeeded, different
    ''' quantity tags and no row-index tag.
    ''' </summary>
    Public Sub ReqmcxsxfoPS03File_cf()
        Try
            Dim cRqCb As New CRqCbNoResponseNeeded
            Dim clientData As New Object
            Dim str() As String, autheExpiryDate As Object
            Dim i_lngClientAccountNo As Long
            Dim i_lngExchangeSegment As Long
            Dim i_lngStrikeprice As Long
            Dim i, j As Integer
            Dim i_strSymbol, strtoken, MonthCode As String
            Dim i_strInstrumentName As String
            Dim i_strExpiryDate, i_strOptionType As String
            Dim i_strProductType As String
            Dim i_lngLotSize, lngBuyOvernightPosition, lngSellOvernightPosition As Long

            Dim i_drContractDetails() As DataRow
            Dim cnt As Integer
            Dim dblItemCount As Double

            j = theFileUploadForm.lstValidationFine.Items.Count
            dblItemCount = theFileUploadForm.lstValidationFine.Items.Count
            Dim _objOM As OMRequest
            _objOM = New OMRequest("om_publish_cf_positions_fu")
            Dim _objOMNM As OMNM
            For i = 0 To j - 1
                _objOMNM = New OMNM(_objOM.OMgetRqMsg)
                Dim record As String
                record = theFileUploadForm.lstValidationFine.Items(i)
                Progress_Bar(dblItemCount, i + 1)
                str = Split(record, ",")
                ' Zero rows jump straight to the label before Next, so they are neither counted
                ' nor logged.
                If Val(str(24)) = 0 And Val(str(26)) = 0 Then
                    GoTo notwrittaninMaster
                Else
                    autheExpiryDate = Split(Trim(str(7)), "-")
                    If UBound(autheExpiryDate) = 0 Then
                        str(7) = Mid(Trim(str(7)), 1, 2) & "-" & Mid(Trim(str(7)), 3, 3) & "-" & Mid(Trim(str(7)), 6, 4)
                    Else
                        If Len(autheExpiryDate(2)) <> 4 Then
                            If Len(autheExpiryDate(2)) = 2 Then
                                MonthCode = Mid(Year(Now), 1, 2)
                                autheExpiryDate(2) = MonthCode & autheExpiryDate(2)
                                str(7) = UCase(autheExpiryDate(0) & "-" & autheExpiryDate(1) & "-" & autheExpiryDate(2))
                            End If
                        End If
                    End If
                    i_lngStrikeprice = str(8) * 100

                    If Mid(Trim(str(5)), 1, 3) = "FUT" Then
                        i_lngStrikeprice = 0
                        str(9) = "XX"
                    End If
                    i_drContractDetails = ContractTableMCXFO.Select("InstrumentName='" & Trim(str(5)) & " " & "' AND Symbol='" & Trim(str(6)) & "' AND ExpiryDate='" & Trim(str(7)) & "' AND StrikePrice ='" & Val(i_lngStrikeprice) & "' and OptionType='" & Trim(str(9)) & "'")
                    If i_drContractDetails.Length > 0 Then
                        strtoken = i_drContractDetails(0).Item("Token")
                        i_lngLotSize = i_drContractDetails(0).Item("LotSize")
                        If Trim(str(3)) = "P" Then
                            _objOMNM.OMaddData(54001, Trim(UserFirmID))
                            _objOMNM.OMaddData(64050, "account-" & Trim(UserFirmID))
                        Else
                            If theFileUploadForm.chkPostFixBroker.Checked = True Then
                                _objOMNM.OMaddData(54001, Trim(UCase(str(4))) & "-" & BrokerCode)
                            Else
                                _objOMNM.OMaddData(54001, Trim(UCase(str(4))))
                            End If
                            If theFileUploadForm.chkPostFixBroker.Checked = True Then
                                _objOMNM.OMaddData(64050, "account-" & Trim(UCase(str(4))) & "-" & BrokerCode)
                            Else
                                _objOMNM.OMaddData(64050, "account-" & Trim(UCase(str(4))))
                            End If
                        End If
                        _objOMNM.OMaddData(63001, "mcx_cmfo")
                        _objOMNM.OMaddData(10100, Trim(strtoken))


                        ' Tags 64770 and 64772 hold the buy quantity and value, computed exactly
                        ' as 54041 and 54043 are in the first variant.
                        If Val(str(24)) <> 0 Then
                            _objOMNM.OMaddData(64770, Val(str(24)) * i_lngLotSize)
                            _objOMNM.OMaddData(64772, Val(str(24)) * i_lngLotSize * Val(str(28)) * 100)
                        Else
                            _objOMNM.OMaddData(64770, "0")
                            _objOMNM.OMaddData(64772, "0")
                        End If
                        If Val(str(26)) <> 0 Then
                            _objOMNM.OMaddData(64771, Val(str(26)) * i_lngLotSize)
                            _objOMNM.OMaddData(64773, Val(str(26)) * i_lngLotSize * Val(str(28)) * 100)
                        Else
                            _objOMNM.OMaddData(64771, "0")
                            _objOMNM.OMaddData(64773, "0")
                        End If
                        _objOMNM.OMaddData(64030, Trim(theFileUploadForm.cmbProductCode.Text))
                        ' This text differs from the "NP" that the first variant sends under the
                        ' same tag.
                        _objOMNM.OMaddData(54211, "cf pos")
                        _objOMNM.OMaddData(64056, UserIdBroker)
                        _objOMNM.OMaddData(54247, Trim(SourceUserId))
                        _objOMNM.OMaddData(50100, getDateBOE(Now))
                        _objOMNM.OMaddData(63059, "1")
                        Dim objOMRequest As OMRequest
                        objOMRequest = oNestNexusEngine.addRq(_objOMNM, cRqCb, clientData)
                        _objOMNM = Nothing


                    Else
                        ' An unmatched row is discarded here with no entry in lstUpdationFailure.
                        _objOMNM = Nothing
                    End If
                End If
notwrittaninMaster:
            Next
        Catch Ex As Exception
            ' An exception ends the loop, so any rows after the failing one are not sent.
            MsgBox(Ex.Message())
        End Try
    End Sub


End Module
