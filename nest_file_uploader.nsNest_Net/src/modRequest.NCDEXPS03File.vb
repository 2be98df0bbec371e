' Turns the validated rows in the upload form into position messages and submits each accepted row
' through oNestNexusEngine.addRq. Each function reads lstValidationFine as comma-separated fields
' and filters rows on their quantity fields. It then rewrites a two-character expiry year to four
' characters and takes the contract token from a contract DataTable, matched on instrument,
' symbol, expiry, strike and option type, before filling the message. ReqPS04File_clientwise_cf
' works against ContractTable with segment nse_fo, while the two ncdex functions use
' ncdexContractTable with ncx_fo and differ in callback type, tag numbers and failure reporting.
' All three read module-level state (the form, UserFirmID, BrokerCode, UserIdBroker, SourceUserId)
' without changing it, and none sets a return value, so callers get Nothing.
Imports com.prideren.omne.om

Partial Module modRequest
    ''' <summary>
    ''' Publishes carried-forward client positions from the validated rows with segment nse_fo.
    ''' Quantities come from fields 28 and 30 and the price from field 32. There is no Try block, so
    ''' a row with fewer than 38 fields raises IndexOutOfRangeException to the caller and stops the
    ''' remaining rows.
    ''' </summary>
    Public Function ReqPS04File_clientwise_cf()
        Dim strFieldValues() As String
        Dim strTokenID As String
        Dim lngOptionType As Long
        Dim dblTotalRowCount As Double = 0
        Dim intValidationFineRowCount As Integer = 0

        Dim objExpiryDate As Object
        Dim strCurrentyear As String

        Dim drowContract() As DataRow

        Dim objPosRequest As New CRqCbNoResponseNeeded '-----------------this is the key to work---in case of no callback
        ' A single plain object is shared as the request context by every addRq call in the loop.
        Dim objRqContextUser As New Object

        ' The row count is read once, so items added to the list while the loop runs are not
        ' processed. The Double copy is only the total handed to Progress_Bar.
        intValidationFineRowCount = theFileUploadForm.lstValidationFine.Items.Count
        dblTotalRowCount = theFileUploadForm.lstValidationFine.Items.Count
        Dim reqPscfClientwise As New OMRequest("om_upload_ps04_clntwise_publish_fu")

        For intRowCount = 0 To intValidationFineRowCount - 1
            ' A fresh message is built from the request template on every pass, including rows
            ' that the filters below skip.
            Dim msgPSclientwise As New OMNM(reqPscfClientwise.OMgetRqMsg)
            Progress_Bar(dblTotalRowCount, intRowCount + 1)
            Dim strFinerow As String = theFileUploadForm.lstValidationFine.Items(intRowCount)
            strFieldValues = Split(strFinerow, ",")

            'Only the rows with Net or Bought or Sell value >zero will get included in the PS04
            If (Val(strFieldValues(28)) = 0 And Val(strFieldValues(30)) = 0) Then
                ' Val returns 0 for blank or non-numeric text, so such fields count as zero here
                ' and the row is dropped.
                Continue For
            End If
            ' A row is also dropped when field 35 or 36 is nonzero, so only rows with both of
            ' those at zero go on.
            If (Val(strFieldValues(35)) <> 0 Or Val(strFieldValues(36)) <> 0) Then
                Continue For
            End If
            ' Futures are matched with strike -1 and option type XX. Field 12 is overwritten in
            ' the array so the filter below uses XX.
            If Mid(strFieldValues(8), 1, 3) = "FUT" Then
                lngOptionType = -1
                strFieldValues(12) = "XX"
            ElseIf Mid(strFieldValues(8), 1, 3) = "OPT" Then
                ' The strike is scaled by 100 before it is compared as text, so a strike of 1250.5
                ' becomes 125050.
                lngOptionType = Val(strFieldValues(11)) * 100
            End If

            ' If the third dash-separated part has two characters, the first two digits of the
            ' current year are put in front of it. An expiry with fewer than three parts throws
            ' here. UCase is applied only when the year is rewritten, so a four-digit expiry keeps
            ' its original case.
            objExpiryDate = Split(Trim(strFieldValues(10)), "-")
            If Len(objExpiryDate(2)) <> 4 And Len(objExpiryDate(2)) = 2 Then
                strCurrentyear = Mid(Year(Now), 1, 2)
                objExpiryDate(2) = strCurrentyear & objExpiryDate(2)
                strFieldValues(10) = UCase(objExpiryDate(0) & "-" & objExpiryDate(1) & "-" & objExpiryDate(2))
            End If
            ' StrikePrice is compared against the text of lngOptionType, so the value is -1 for
            ' futures or the scaled strike for options.
            drowContract = ContractTable.Select("InstrumentName='" & Trim(strFieldValues(8)) & " ' AND Symbol='" & Trim(strFieldValues(9)) & _
                    "' AND ExpiryDate='" & Trim(strFieldValues(10)) & "' AND StrikePrice ='" & Val(lngOptionType) & "' and OptionType='" & Trim(strFieldValues(12)) & "'")
            If drowContract.Length > 0 Then
                ' The same filter is run again, and the token is taken from the first matching
                ' row.
                strTokenID = ContractTable.Select("InstrumentName='" & Trim(strFieldValues(8)) & " ' AND Symbol='" & Trim(strFieldValues(9)) & _
             "' AND ExpiryDate='" & Trim(strFieldValues(10)) & "' AND StrikePrice ='" & Val(lngOptionType) & "' and OptionType='" & Trim(strFieldValues(12)) & "'")(0).Item("Token").ToString
                ' For field 4 = M, both the client tag 20008 and the account tag 64050 are filled
                ' from UserFirmID. Other rows set only 20008, from field 5, and add no 64050.
                If Trim(strFieldValues(4)) = "M" Then
                    msgPSclientwise.OMaddData(20008, Trim(UserFirmID))
                    msgPSclientwise.OMaddData(64050, "account-" & Trim(UserFirmID))
                Else
                    ' With the checkbox ticked, the uppercased client code gets a dash and
                    ' BrokerCode appended, e.g. ab12 becomes AB12-<BrokerCode>.
                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        msgPSclientwise.OMaddData(20008, Trim(UCase(strFieldValues(5))) & "-" & BrokerCode)
                    Else
                        msgPSclientwise.OMaddData(20008, Trim(UCase(strFieldValues(5))))
                    End If
                End If
                msgPSclientwise.OMaddData(20003, "64701")
                msgPSclientwise.OMaddData(63001, "nse_fo")
                msgPSclientwise.OMaddData(10100, Trim(strTokenID))
                ' The value is quantity × price (field 32) × 100, e.g. 50 × 12.5 × 100 = 62500. A
                ' zero quantity sends "0" for both tags, so 64770 and 64772 are always present.
                If Val(strFieldValues(28)) <> 0 Then
                    msgPSclientwise.OMaddData(64770, CStr(Val(strFieldValues(28))))
                    msgPSclientwise.OMaddData(64772, CStr(Val(strFieldValues(28)) * Val(strFieldValues(32)) * 100))
                Else
                    msgPSclientwise.OMaddData(64770, "0")
                    msgPSclientwise.OMaddData(64772, "0")
                End If
                ' Field 30 is handled the same way and uses the same price field 32, e.g. 20 ×
                ' 12.5 × 100 = 25000.
                If Val(strFieldValues(30)) <> 0 Then
                    msgPSclientwise.OMaddData(64771, CStr(Val(strFieldValues(30))))
                    msgPSclientwise.OMaddData(64773, CStr(Val(strFieldValues(30)) * Val(strFieldValues(32)) * 100))
                Else
                    msgPSclientwise.OMaddData(64771, "0")
                    msgPSclientwise.OMaddData(64773, "0")
                End If

                ' The product code comes from field 37 of the row. The ncdex functions take it
                ' from the form's combo box instead.
                msgPSclientwise.OMaddData(64030, Trim(strFieldValues(37)))
                msgPSclientwise.OMaddData(54211, "cf pos")
                msgPSclientwise.OMaddData(64056, UserIdBroker)
                msgPSclientwise.OMaddData(50100, getDateBOE(Now))
                msgPSclientwise.OMaddData(54247, Trim(SourceUserId))
                msgPSclientwise.OMaddData(63059, "1")

                ' Submission uses the no-response callback object and the context object that are
                ' shared by all rows.
                Dim objPosReq As OMRequest = oNestNexusEngine.addRq(msgPSclientwise, objPosRequest, objRqContextUser)
                msgPSclientwise = Nothing
            Else
                ' A row with no matching contract is dropped without any entry in a list or log.
                msgPSclientwise = Nothing
            End If
        Next
    End Function
    ''' <summary>
    ''' Publishes NCDEX client positions with a response-expecting callback. Unmatched rows are
    ''' reported in lstUpdationFailure, and rows with zero quantities are counted for the log. Any
    ''' exception ends the loop with a message box, and rows already submitted stay submitted.
    ''' </summary>
    Public Function ReqncdexPS03File()
        Dim objPosRequest As CRqCb
        Dim objRqContextUser As Object
        Dim strFieldValues() As String

        Dim lngOptionType As Long
        ' Starts at 0 and counts FUT or OPT rows whose two quantity fields are both zero. It is
        ' written to the log after the loop.
        Dim intBuyQtyZeroCount As Integer

        'Chande for ncdex Clientwise Cf Positions
        Dim intValidationFineRowCount As Integer
        Dim dblTotalRowCount As Double
        Dim objExpiryDate As Object
        Dim strCurrentyear As String
        Dim strNCDEXToken As String
        Dim drowNCDEXContract() As DataRow
        Dim lngLotSize As Long
        'End

        Try
            ' A CRqCb is used here, where the _cf variant uses CRqCbNoResponseNeeded.
            objPosRequest = New CRqCb
            objRqContextUser = New Object
            Dim lngBuyQuantity, lngOpenBuyQuantity As Long
            Dim dblOpenBuyValue As Double
            Dim dblBuyValue As Double
            Dim blnClientWisePosition As Boolean = False

            intValidationFineRowCount = theFileUploadForm.lstValidationFine.Items.Count
            dblTotalRowCount = theFileUploadForm.lstValidationFine.Items.Count

            Dim ReqPSclientwiseCf As New OMRequest("om_publish_cf_positions_fu")
            For intRowCount = 0 To intValidationFineRowCount - 1
                Dim msgPSclientwise As New OMNM(ReqPSclientwiseCf.OMgetRqMsg)
                Dim strFinerow As String = theFileUploadForm.lstValidationFine.Items(intRowCount)
                Progress_Bar(dblTotalRowCount, intRowCount + 1)

                strFieldValues = Split(strFinerow, ",")
                ' Resetting these values each row keeps quantities and values from the previous
                ' row out of this row's message.
                blnClientWisePosition = False
                lngBuyQuantity = 0
                lngOpenBuyQuantity = 0
                dblOpenBuyValue = 0
                dblBuyValue = 0
                ' Futures take quantities from fields 43 and 44 and the price from field 37, which
                ' is scaled by 100 as in the PS04 path.
                If Mid(strFieldValues(8), 1, 3) = "FUT" Then
                    lngOptionType = -1
                    strFieldValues(12) = "XX"

                    If (Val(strFieldValues(43)) = 0 And Val(strFieldValues(44)) = 0) Then
                        intBuyQtyZeroCount += 1
                        blnClientWisePosition = False
                    Else
                        blnClientWisePosition = True
                        ' When both fields are nonzero, the block for field 44 runs second and
                        ' overwrites this one, so only field 44 is sent. For example, 43=10, 44=4
                        ' and price 3.5 give buy 0, open 4 and value 4 × 3.5 × 100 = 1400.
                        If Val(strFieldValues(43)) <> 0 Then
                            lngBuyQuantity = Val(strFieldValues(43))
                            lngOpenBuyQuantity = 0
                            ' For example, 10 × 3.5 × 100 = 3500 goes into dblOpenBuyValue, which
                            ' is paired with lngBuyQuantity in the message.
                            dblOpenBuyValue = Val(strFieldValues(43)) * Val(strFieldValues(37)) * 100
                            dblBuyValue = 0
                        End If
                        If Val(strFieldValues(44)) <> 0 Then
                            lngBuyQuantity = 0
                            lngOpenBuyQuantity = Val(strFieldValues(44))
                            dblOpenBuyValue = 0
                            dblBuyValue = Val(strFieldValues(44)) * Val(strFieldValues(37)) * 100
                        End If
                    End If
                ElseIf Mid(strFieldValues(8), 1, 3) = "OPT" Then
                    ' Options take quantities from fields 22 and 24 and their values straight from
                    ' fields 23 and 25, with no scaling. Those strings are converted to Double on
                    ' assignment, and non-numeric text throws InvalidCastException, which the
                    ' Catch below reports.
                    lngOptionType = Val(strFieldValues(11)) * 100

                    If (Val(strFieldValues(22)) = 0 And Val(strFieldValues(24)) = 0) Then
                        intBuyQtyZeroCount += 1
                        blnClientWisePosition = False
                    Else
                        blnClientWisePosition = True
                        If Val(strFieldValues(22)) <> 0 Then
                            lngBuyQuantity = Val(strFieldValues(22))
                            lngOpenBuyQuantity = 0
                            dblOpenBuyValue = strFieldValues(23)
                            dblBuyValue = 0
                        End If
                        If Val(strFieldValues(24)) <> 0 Then
                            lngBuyQuantity = 0
                            lngOpenBuyQuantity = Val(strFieldValues(24))
                            dblOpenBuyValue = 0
                            dblBuyValue = strFieldValues(25)
                        End If
                    End If
                End If
                ' Only FUT or OPT rows with a nonzero quantity reach the lookup. Rows of any other
                ' instrument type are skipped and are not counted.
                If blnClientWisePosition = True Then

                    objExpiryDate = Split(Trim(strFieldValues(10)), "-")
                    If Len(objExpiryDate(2)) <> 4 And Len(objExpiryDate(2)) = 2 Then
                        strCurrentyear = Mid(Year(Now), 1, 2)
                        objExpiryDate(2) = strCurrentyear & objExpiryDate(2)
                        strFieldValues(10) = UCase(objExpiryDate(0) & "-" & objExpiryDate(1) & "-" & objExpiryDate(2))
                    End If

                    drowNCDEXContract = ncdexContractTable.Select("InstrumentName='" & Trim(strFieldValues(8)) & " ' AND Symbol='" & Trim(strFieldValues(9)) & _
                        "' AND ExpiryDate='" & Trim(strFieldValues(10)) & "' AND StrikePrice ='" & Val(lngOptionType) & "' and OptionType='" & Trim(strFieldValues(12)) & "'")

                    If drowNCDEXContract.Length > 0 Then

                        ' The token is taken from the first matching contract row.
                        strNCDEXToken = drowNCDEXContract(0)("Token")
                        lngLotSize = drowNCDEXContract(0)("LotSize")

                        ' Here field 6 = P selects the firm account. Other rows use field 7 for
                        ' both 54001 and 64050, with the same BrokerCode suffix choice for each.
                        If Trim(strFieldValues(6)) = "P" Then
                            msgPSclientwise.OMaddData(54001, Trim(UserFirmID))
                            msgPSclientwise.OMaddData(64050, "account-" & Trim(UserFirmID))
                        Else
                            If theFileUploadForm.chkPostFixBroker.Checked = True Then
                                msgPSclientwise.OMaddData(54001, Trim(UCase(strFieldValues(7))) & "-" & BrokerCode)
                            Else
                                msgPSclientwise.OMaddData(54001, Trim(UCase(strFieldValues(7))))
                            End If

                            If theFileUploadForm.chkPostFixBroker.Checked = True Then
                                msgPSclientwise.OMaddData(64050, "account-" & Trim(UCase(strFieldValues(7))) & "-" & BrokerCode)
                            Else
                                msgPSclientwise.OMaddData(64050, "account-" & Trim(UCase(strFieldValues(7))))
                            End If
                        End If
                        msgPSclientwise.OMaddData(63001, "ncx_fo")
                        msgPSclientwise.OMaddData(10100, Trim(strNCDEXToken))
                        ' Tags 54041 and 54043 carry the quantity and value from field 43 (or 22
                        ' and 23), and tags 54042 and 54044 carry field 44 (or 24 and 25).
                        msgPSclientwise.OMaddData(54041, CStr(Val(lngBuyQuantity)))
                        msgPSclientwise.OMaddData(54043, CStr(dblOpenBuyValue))
                        msgPSclientwise.OMaddData(54042, CStr(Val(lngOpenBuyQuantity)))
                        msgPSclientwise.OMaddData(54044, CStr(dblBuyValue))
                        ' The product code is the form's combo box text, the same for every row.
                        msgPSclientwise.OMaddData(64030, Trim(theFileUploadForm.cmbProductCode.Text))
                        msgPSclientwise.OMaddData(54211, "NP")
                        msgPSclientwise.OMaddData(64056, UserIdBroker)
                        msgPSclientwise.OMaddData(54247, Trim(SourceUserId))
                        msgPSclientwise.OMaddData(50100, getDateBOE(Now))
                        msgPSclientwise.OMaddData(63059, "1")
                        ' Carries the zero-based row index and the total row count, e.g. "4,10"
                        ' for the fifth of ten rows.
                        msgPSclientwise.OMaddData(32760, CStr(intRowCount) & "," & CStr(intValidationFineRowCount))
                        Dim objPosReq As OMRequest = oNestNexusEngine.addRq(msgPSclientwise, objPosRequest, objRqContextUser)
                        msgPSclientwise = Nothing
                    Else
                        msgPSclientwise = Nothing
                        ' Each unmatched row adds three entries to the failure list: a message,
                        ' the raw row and a separator.
                        theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the ncdex_Contract file uploaded")
                        theFileUploadForm.lstUpdationFailure.Items.Add(theFileUploadForm.lstValidationFine.Items(intRowCount))
                        theFileUploadForm.lstUpdationFailure.Items.Add("----------------------------------------------")
                    End If
                End If
            Next

            'Writing in Log file
            If intBuyQtyZeroCount > 0 Then
                ' The zero count is logged only when the loop finishes without an exception.
                WriteLog("Buy and Sell Qty are ZERO in " & intBuyQtyZeroCount & " rows", "")
            End If
        Catch exp1 As Exception
            ' The error text is shown and the remaining rows are not processed.
            MsgBox(exp1.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same row handling as ReqncdexPS03File but does not wait for responses. It does
    ''' not count zero-quantity rows, sends tags 64770–64773 with "cf pos", and adds nothing to
    ''' lstUpdationFailure for unmatched rows.
    ''' </summary>
    Public Function ReqncdexPS03File_cf()
        Dim objPosRequest As CRqCbNoResponseNeeded
        Dim objRqContextUser As Object
        Dim strFieldValues() As String

        Dim lngOptionType As Long

        'Chande for ncdex Clientwise Cf Positions
        Dim intValidationFineRowCount As Integer
        Dim dblTotalRowCount As Double
        Dim objExpiryDate() As Object
        Dim strCurrentyear As String
        Dim strNCDEXToken As String
        Dim drowNCDEXContract() As DataRow
        Dim lngLotSize As Long
        'End

        Try
            ' A no-response callback, like the one used in ReqPS04File_clientwise_cf.
            objPosRequest = New CRqCbNoResponseNeeded
            objRqContextUser = New Object
            Dim lngBuyQuantity, lngOpenBuyQuantity As Long
            Dim dblOpenBuyValue As Double
            Dim dblBuyValue As Double
            Dim blnClientWisePosition As Boolean = False

            intValidationFineRowCount = theFileUploadForm.lstValidationFine.Items.Count
            dblTotalRowCount = theFileUploadForm.lstValidationFine.Items.Count

            Dim ReqPSclientwiseCf As New OMRequest("om_publish_cf_positions_fu")
            For intRowCount = 0 To intValidationFineRowCount - 1
                Dim msgPSclientwise As New OMNM(ReqPSclientwiseCf.OMgetRqMsg)
                Dim strFinerow As String = theFileUploadForm.lstValidationFine.Items(intRowCount)
                Progress_Bar(dblTotalRowCount, intRowCount + 1)

                strFieldValues = Split(strFinerow, ",")
                blnClientWisePosition = False
                lngBuyQuantity = 0
                lngOpenBuyQuantity = 0
                dblOpenBuyValue = 0
                dblBuyValue = 0
                If Mid(strFieldValues(8), 1, 3) = "FUT" Then
                    lngOptionType = -1
                    strFieldValues(12) = "XX"

                    ' Rows with both quantities zero are skipped here without being counted or
                    ' logged.
                    If (Val(strFieldValues(43)) = 0 And Val(strFieldValues(44)) = 0) Then
                        blnClientWisePosition = False
                    Else
                        blnClientWisePosition = True
                        If Val(strFieldValues(43)) <> 0 Then
                            lngBuyQuantity = Val(strFieldValues(43))
                            lngOpenBuyQuantity = 0
                            dblOpenBuyValue = Val(strFieldValues(43)) * Val(strFieldValues(37)) * 100
                            dblBuyValue = 0
                        End If
                        If Val(strFieldValues(44)) <> 0 Then
                            lngBuyQuantity = 0
                            lngOpenBuyQuantity = Val(strFieldValues(44))
                            dblOpenBuyValue = 0
                            dblBuyValue = Val(strFieldValues(44)) * Val(strFieldValues(37)) * 100
                        End If
                    End If
                ElseIf Mid(strFieldValues(8), 1, 3) = "OPT" Then
                    lngOptionType = Val(strFieldValues(11)) * 100

                    If (Val(strFieldValues(22)) = 0 And Val(strFieldValues(24)) = 0) Then
                        blnClientWisePosition = False
                    Else
                        blnClientWisePosition = True
                        If Val(strFieldValues(22)) <> 0 Then
                            lngBuyQuantity = Val(strFieldValues(22))
                            lngOpenBuyQuantity = 0
                            dblOpenBuyValue = strFieldValues(23)
                            dblBuyValue = 0
                        End If
                        If Val(strFieldValues(24)) <> 0 Then
                            lngBuyQuantity = 0
                            lngOpenBuyQuantity = Val(strFieldValues(24))
                            dblOpenBuyValue = 0
                            dblBuyValue = strFieldValues(25)
                        End If
                    End If
                End If
                If blnClientWisePosition = True Then

                    objExpiryDate = Split(Trim(strFieldValues(10)), "-")
                    If Len(objExpiryDate(2)) <> 4 And Len(objExpiryDate(2)) = 2 Then
                        strCurrentyear = Mid(Year(Now), 1, 2)
                        objExpiryDate(2) = strCurrentyear & objExpiryDate(2)
                        strFieldValues(10) = UCase(objExpiryDate(0) & "-" & objExpiryDate(1) & "-" & objExpiryDate(2))
                    End If

                    drowNCDEXContract = ncdexContractTable.Select("InstrumentName='" & Trim(strFieldValues(8)) & " ' AND Symbol='" & Trim(strFieldValues(9)) & _
                        "' AND ExpiryDate='" & Trim(strFieldValues(10)) & "' AND StrikePrice ='" & Val(lngOptionType) & "' and OptionType='" & Trim(strFieldValues(12)) & "'")

                    If drowNCDEXContract.Length > 0 Then

                        strNCDEXToken = drowNCDEXContract(0)("Token")
                        lngLotSize = drowNCDEXContract(0)("LotSize")

                        If Trim(strFieldValues(6)) = "P" Then
                            msgPSclientwise.OMaddData(54001, Trim(UserFirmID))
                            msgPSclientwise.OMaddData(64050, "account-" & Trim(UserFirmID))
                        Else
                            If theFileUploadForm.chkPostFixBroker.Checked = True Then
                                msgPSclientwise.OMaddData(54001, Trim(UCase(strFieldValues(7))) & "-" & BrokerCode)
                            Else
                                msgPSclientwise.OMaddData(54001, Trim(UCase(strFieldValues(7))))
                            End If
                            If theFileUploadForm.chkPostFixBroker.Checked = True Then
                                msgPSclientwise.OMaddData(64050, "account-" & Trim(UCase(strFieldValues(7))) & "-" & BrokerCode)
                            Else
                                msgPSclientwise.OMaddData(64050, "account-" & Trim(UCase(strFieldValues(7))))
                            End If
                        End If
                        msgPSclientwise.OMaddData(63001, "ncx_fo")
                        msgPSclientwise.OMaddData(10100, Trim(strNCDEXToken))
                        ' The pairs map as in ReqncdexPS03File: 64770/64772 carry field 43 (or 22
                        ' and 23), and 64771/64773 carry field 44 (or 24 and 25).
                        msgPSclientwise.OMaddData(64770, CStr(Val(lngBuyQuantity)))
                        msgPSclientwise.OMaddData(64772, CStr(dblOpenBuyValue))
                        msgPSclientwise.OMaddData(64771, CStr(Val(lngOpenBuyQuantity)))
                        msgPSclientwise.OMaddData(64773, CStr(dblBuyValue))
                        msgPSclientwise.OMaddData(64030, Trim(theFileUploadForm.cmbProductCode.Text))
                        ' The same cf pos marker is used by the nse_fo PS04 path, where
                        ' ReqncdexPS03File sends NP.
                        msgPSclientwise.OMaddData(54211, "cf pos")
                        msgPSclientwise.OMaddData(64056, UserIdBroker)
                        msgPSclientwise.OMaddData(54247, Trim(SourceUserId))
                        msgPSclientwise.OMaddData(50100, getDateBOE(Now))
                        msgPSclientwise.OMaddData(63059, "1")
                        Dim objPosReq As OMRequest = oNestNexusEngine.addRq(msgPSclientwise, objPosRequest, objRqContextUser)
                        msgPSclientwise = Nothing
                    Else
                        ' An unmatched row is dropped silently, unlike in ReqncdexPS03File.
                        msgPSclientwise = Nothing
                    End If
                End If
            Next

        Catch exp1 As Exception
            ' The error text is shown and the loop stops at the failing row.
            MsgBox(exp1.Message)
        End Try
    End Function
End Module
