' Turns each validated upload row in the form's lstValidationFine list into a tagged OMNM message
' and hands it to oNestNexusEngine, so each row yields at most one message. Rows are split on "|"
' ("," for exercise confirmations). Each field goes under a fixed numeric tag, and optional
' trailing fields are added only when the row is long enough and the field is not blank. Every
' builder stamps tag 54247 with SourceUserId and tag 32760 with the row position and total.
' List-driven rows report progress through Progress_Bar with a one-based position. Most builders
' queue through addRq with one callback object per call; exercise confirmations use sendMsg and
' log contract mismatches to lstUpdationFailure.
Imports com.prideren.omne.om
Imports nest_file_uploader.nsNest_Net.modGeneral
Imports nest_file_uploader.nsNest_Net.modCallBack
Imports nest_file_uploader.nsNest_Net.com.omnesys.rt
Imports nest_file_uploader.nsNest_Net.com.omnesys.omne.omx
Partial Module modRequest
    ''' <summary>
    ''' Each comma-separated row must match a ContractTable entry on symbol (field 0), instrument
    ''' (1), expiry (2), strike (3) and option type (4) before its message is sent.
    ''' </summary>
    Public Function ReqExerciseConfirmation()
        Dim oRqCb As New CRqCb
        Dim oUserToken As New Object
        Dim om_count As Integer
        Dim strTemp As String
        Dim strTempArray() As String
        Dim strMonth As Object
        Dim intStrikePrice As Long
        Dim i As Integer
        Dim dblTotalRows As Double
        dblTotalRows = theFileUploadForm.lstValidationFine.Items.Count
        om_count = theFileUploadForm.lstValidationFine.Items.Count
        For i = 0 To om_count - 1
            strTemp = theFileUploadForm.lstValidationFine.Items(i)
            Progress_Bar(dblTotalRows, i + 1)
            strTempArray = Split(strTemp, ",")
            Dim oOMNMMessage As New OMNM
            ' Only the first three characters of field 1 choose the strike. FUT sends -1. OPT
            ' scales field 3 by 100, so "1500.5" becomes 150050. Any other prefix leaves
            ' intStrikePrice at the previous row's value, or 0 on the first row.
            If Mid(strTempArray(1), 1, 3) = "FUT" Then
                intStrikePrice = -1
            ElseIf Mid(strTempArray(1), 1, 3) = "OPT" Then
                intStrikePrice = Val(strTempArray(3)) * 100
            End If
            ' Expects a day-month-year expiry joined by "-". A two-digit year gets the current
            ' century's first two digits, so "15-jan-24" read in 2025 becomes "15-JAN-2024". A
            ' four-digit year is left untouched.
            strMonth = Split(Trim(strTempArray(2)), "-")
            If Len(strMonth(2)) <> 4 Then
                If Len(strMonth(2)) = 2 Then
                    Dim strTempYear As String
                    strTempYear = Mid(Year(Now), 1, 2)
                    strMonth(2) = strTempYear & strMonth(2)
                    strTempArray(2) = UCase(strMonth(0) & "-" & strMonth(1) & "-" & strMonth(2))
                End If
            End If
            Dim strContractCode As String
            ' The strike is compared as text of the scaled number, for example '-1' for futures or
            ' '150050' for the option above.
            Dim dtrContractToken() As DataRow = ContractTable.Select("InstrumentName='" & Trim(strTempArray(1)) & " ' AND Symbol='" & Trim(strTempArray(0)) & "' AND ExpiryDate='" & Trim(strTempArray(2)) & "' AND StrikePrice ='" & Val(intStrikePrice) & "' and OptionType='" & Trim(strTempArray(4)) & "'")
            If dtrContractToken.Length > 0 Then
                ' Runs the same filter again and takes the Token column of the first matching row
                ' as the contract code.
                strContractCode = ContractTable.Select("InstrumentName='" & Trim(strTempArray(1)) & " ' AND Symbol='" & Trim(strTempArray(0)) & "' AND ExpiryDate='" & Trim(strTempArray(2)) & "' AND StrikePrice ='" & Val(intStrikePrice) & "' and OptionType='" & Trim(strTempArray(4)) & "'")(0)("Token").ToString()
                oOMNMMessage.OMaddData(10100, Trim(strContractCode))
                ' Fields 5 and 6 both go under tag 54041, field 5 first.
                oOMNMMessage.OMaddData(54041, Val(strTempArray(5)))
                oOMNMMessage.OMaddData(54041, Val(strTempArray(6)))
                oOMNMMessage.OMaddData(54001, UCase(strTempArray(7)))
                oOMNMMessage.OMaddData(54043, strTempArray(8))
                oOMNMMessage.OMaddData(54042, Val(strTempArray(9)))
                oOMNMMessage.OMaddData(54044, strTempArray(10))
                oOMNMMessage.OMaddData(64030, Trim(strTempArray(11)))
                oOMNMMessage.OMaddData(54336, strTempArray(12))
                oOMNMMessage.OMaddData(64056, strTempArray(13))
                oOMNMMessage.OMaddData(54247, Trim(SourceUserId))
                ' Zero-based row index and total row count, for example "2,5" for the third of
                ' five rows.
                oOMNMMessage.OMaddData(32760, CStr(i) & "," & CStr(om_count))
                ' Sent directly with sendMsg, with no callback or user token, unlike the other
                ' builders here.
                oNestNexusEngine.sendMsg(oOMNMMessage)
                oOMNMMessage = Nothing
            Else
                oOMNMMessage = Nothing
                ' An unmatched row adds three entries: the reason, the raw row, and a separator
                ' line.
                theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the Contract file uploaded")
                theFileUploadForm.lstUpdationFailure.Items.Add(theFileUploadForm.lstValidationFine.Items(i))
                theFileUploadForm.lstUpdationFailure.Items.Add("----------------------------------------------")
            End If
        Next
    End Function
    Public Function ReqDealerSegment()
        Dim oRqCb As New CRqCb
        Dim oUserToken As New Object
        Dim om_count As Long
        Dim strTemp As String
        Dim strSplitStr() As String
        Dim strDate() As String
        Dim formattedDate As String
        Dim strSegName As String
        Dim i As Integer
        ' One request object serves the whole file. Each row's message is created from its
        ' OMgetRqMsg.
        Dim oOMRequest As New OMRequest("om_modify_user_fu")
        Dim oRequest As OMRequest
        Dim dblTotalRows As Double
        om_count = theFileUploadForm.lstValidationFine.Items.Count
        dblTotalRows = theFileUploadForm.lstValidationFine.Items.Count
        For i = 0 To om_count - 1
            strTemp = theFileUploadForm.lstValidationFine.Items(i)
            Progress_Bar(dblTotalRows, i + 1)
            ' Blank rows are skipped without a message, but the progress bar still advances for
            ' them.
            If strTemp <> "" Then
                Dim oOMNMMessage As New OMNM(oOMRequest.OMgetRqMsg)      'OMNM Message
                strSplitStr = Split(strTemp, "|")
                ' With the broker postfix box checked, field 0 gets "-" and BrokerCode appended,
                ' so "D01" with code "BRK" becomes "D01-BRK".
                If theFileUploadForm.chkPostFixBroker.Checked Then
                    oOMNMMessage.OMaddData(31003, Trim(strSplitStr(0)) & "-" & BrokerCode)
                Else
                    oOMNMMessage.OMaddData(31003, Trim(strSplitStr(0)))
                End If
                ' Field 1 is translated through the Segments lookup before sending, so it must be
                ' a key there.
                strSegName = Segments(Trim(strSplitStr(1)))
                oOMNMMessage.OMaddData(63001, strSegName)
                ' The word "default" in any letter case is sent as "-1".
                If Trim(UCase(strSplitStr(2))) = UCase("Default") Then
                    oOMNMMessage.OMaddData(64013, "-1")
                Else
                    oOMNMMessage.OMaddData(64013, strSplitStr(2))
                End If
                ' An empty expiry falls back to the SEGMENT_EXPIRYDATE config value, but only if
                ' that value is not blank.
                If strSplitStr(3) = "" Then
                    Dim strDefaultDate As String = ""
                    Dim SegExpDate As String = "SEGMENT_EXPIRYDATE"
                    fetche_config_value(SegExpDate, strDefaultDate)
                    If Trim(strDefaultDate) <> "" Then
                        strSplitStr(3) = strDefaultDate
                    End If
                End If
                ' Day and month pass through twoDigit and the year is kept as written, so
                ' "5/7/2025" becomes twoDigit("5") & "/" & twoDigit("7") & "/2025".
                strDate = Split(strSplitStr(3), "/")
                formattedDate = twoDigit(strDate(0)) & "/" & twoDigit(strDate(1)) & "/" & strDate(2)
                oOMNMMessage.OMaddData(64018, formattedDate)
                oOMNMMessage.OMaddData(64027, strSplitStr(4))
                oOMNMMessage.OMaddData(63076, strSplitStr(5))
                ' Fields from index 6 onward are optional. The UBound checks let shorter rows
                ' through without an index error.
                If UBound(strSplitStr) >= 6 Then
                    If Trim(strSplitStr(6)) <> "" Then
                        oOMNMMessage.OMaddData(63237, strSplitStr(6))
                    End If
                End If
                oOMNMMessage.OMaddData(64025, "OK")
                ' Tag 64019 is always present: field 7 when given, otherwise "0".
                If UBound(strSplitStr) >= 7 Then
                    If strSplitStr(7) <> "" Then
                        oOMNMMessage.OMaddData(64019, strSplitStr(7))
                    Else
                        oOMNMMessage.OMaddData(64019, "0")
                    End If
                Else
                    oOMNMMessage.OMaddData(64019, "0")
                End If
                If UBound(strSplitStr) >= 8 Then
                    If strSplitStr(8) <> "" Then
                        oOMNMMessage.OMaddData(63261, strSplitStr(8))
                    End If
                End If
                oOMNMMessage.OMaddData(54247, Trim(SourceUserId))
                oOMNMMessage.OMaddData(32760, CStr(i) & "," & CStr(om_count))
                ' Queued with the shared callback and token. The returned request object is not
                ' used afterwards.
                oRequest = oNestNexusEngine.addRq(oOMNMMessage, oRqCb, oUserToken)      'Sending the “OMNM message with request
                oOMNMMessage = Nothing
            End If
        Next
    End Function
    Public Function ReqDealerProductsEnabled()
        Dim oRqCb As New CRqCb
        Dim oUserToken As New Object
        Dim om_count As Integer
        Dim oOMReq As New OMRequest("om_modify_user_fu")
        Dim oRequest As OMRequest
        Dim strTemp As String
        Dim strSplitStr() As String
        Dim i, K As Integer
        Dim dblTotalRows As Double
        om_count = theFileUploadForm.lstValidationFine.Items.Count
        dblTotalRows = theFileUploadForm.lstValidationFine.Items.Count
        For i = 0 To om_count - 1
            ' No blank-row check here, so every listed row produces a message.
            Dim oOMNMMessage As New OMNM(oOMReq.OMgetRqMsg)      'OMNM Message
            Progress_Bar(dblTotalRows, i + 1)
            strTemp = theFileUploadForm.lstValidationFine.Items(i)
            strSplitStr = Split(strTemp, "|")
            If theFileUploadForm.chkPostFixBroker.Checked Then
                oOMNMMessage.OMaddData(31003, Trim(strSplitStr(0)) & "-" & BrokerCode)
            Else
                oOMNMMessage.OMaddData(31003, Trim(strSplitStr(0)))
            End If
            ' Every field after the first becomes another tag 64030 entry, blanks included.
            ' "D01|NRML|MIS" adds NRML and then MIS.
            For K = 1 To UBound(strSplitStr)
                oOMNMMessage.OMaddData(64030, Trim(strSplitStr(K)))
            Next
            oOMNMMessage.OMaddData(54247, Trim(SourceUserId))
            oOMNMMessage.OMaddData(32760, CStr(i) & "," & CStr(om_count))
            oRequest = oNestNexusEngine.addRq(oOMNMMessage, oRqCb, oUserToken)      'Sending the “OMNM message with request
            oOMNMMessage = Nothing
        Next
    End Function
    Public Function ReqDealerOrderTypeEnabled()
        Dim oRqCb As New CRqCb_Response_count_dealer
        Dim oUserToken As New Object
        Dim om_count As Integer
        Dim oOMReq As New OMRequest("om_modify_user_fu")
        Dim oRequest As OMRequest
        Dim strTemp As String
        Dim strSplitStr() As String
        Dim i As Integer
        Dim dblTotalRows As Double
        om_count = theFileUploadForm.lstValidationFine.Items.Count
        dblTotalRows = theFileUploadForm.lstValidationFine.Items.Count
        ' The row count is published to modGeneral.om_count before the first request is queued.
        modGeneral.om_count = om_count
        For i = 0 To om_count - 1
            Dim oOMNMMessage As New OMNM(oOMReq.OMgetRqMsg)      'OMNM Message
            Progress_Bar(dblTotalRows, i + 1)
            strTemp = theFileUploadForm.lstValidationFine.Items(i)
            strSplitStr = Split(strTemp, "|")
            If theFileUploadForm.chkPostFixBroker.Checked Then
                oOMNMMessage.OMaddData(31003, Trim(strSplitStr(0)) & "-" & BrokerCode)
            Else
                oOMNMMessage.OMaddData(31003, Trim(strSplitStr(0)))
            End If
            ' Fields 1 through 5 each add a tag 10109 entry when not blank. Fields beyond index 5
            ' are ignored.
            If UBound(strSplitStr) >= 1 Then
                If Trim(strSplitStr(1)) <> "" Then
                    oOMNMMessage.OMaddData(10109, Trim(strSplitStr(1)))
                End If
            End If
            If UBound(strSplitStr) >= 2 Then
                If Trim(strSplitStr(2)) <> "" Then
                    oOMNMMessage.OMaddData(10109, Trim(strSplitStr(2)))
                End If
            End If
            If UBound(strSplitStr) >= 3 Then
                If Trim(strSplitStr(3)) <> "" Then
                    oOMNMMessage.OMaddData(10109, Trim(strSplitStr(3)))
                End If
            End If
            If UBound(strSplitStr) >= 4 Then
                If Trim(strSplitStr(4)) <> "" Then
                    oOMNMMessage.OMaddData(10109, Trim(strSplitStr(4)))
                End If
            End If
            If UBound(strSplitStr) >= 5 Then
                If Trim(strSplitStr(5)) <> "" Then
                    oOMNMMessage.OMaddData(10109, Trim(strSplitStr(5)))
                End If
            End If
            oOMNMMessage.OMaddData(54247, Trim(SourceUserId))
            oOMNMMessage.OMaddData(32760, CStr(i) & "," & CStr(om_count))
            oRequest = oNestNexusEngine.addRq(oOMNMMessage, oRqCb, oUserToken)      'Sending the “OMNM message with request
            oOMNMMessage = Nothing
        Next
    End Function
    ''' <summary>
    ''' strAddModify selects the add or modify command; "ADD" and "MODIFY" are the only values
    ''' mapped.
    ''' </summary>
    Public Function ReqDPMaster(ByVal strAddModify As String)
        Dim oRqCb As New CRq_Cb
        Dim oUserToken As New Object
        Dim strTemp As String
        Dim strSplitStr() As String
        Dim i, K As Integer
        Dim dblTotalRows As Double
        Dim oOMCommand As String
        If strAddModify = "ADD" Then
            oOMCommand = "om_add_dp_acct_no"
        ElseIf strAddModify = "MODIFY" Then
            oOMCommand = "om_modify_dp_acct_no"
        End If
        ' Clears the module-level strRemarks at the start of each upload.
        strRemarks = ""
        Dim oOMReqDPMaster As New OMRequest(oOMCommand)   'OMRequest
        Dim oRequest As OMRequest
        ' Here i holds the row count and K is the row index.
        i = theFileUploadForm.lstValidationFine.Items.Count
        dblTotalRows = theFileUploadForm.lstValidationFine.Items.Count
        For K = 0 To i - 1
            Progress_Bar(dblTotalRows, K + 1)
            Dim oOMNMMessage As New OMNM(oOMReqDPMaster.OMgetRqMsg)      'OMNM Message
            strTemp = theFileUploadForm.lstValidationFine.Items(K)
            strSplitStr = Split(strTemp, "|")
            ' Fields 0 to 4 are required and sent trimmed. A row with fewer than six fields fails
            ' at field 5.
            oOMNMMessage.OMaddData(64966, Trim(strSplitStr(0)))
            oOMNMMessage.OMaddData(64967, Trim(strSplitStr(1)))
            oOMNMMessage.OMaddData(64968, Trim(strSplitStr(2)))
            oOMNMMessage.OMaddData(64922, Trim(strSplitStr(3)))
            oOMNMMessage.OMaddData(64834, Trim(strSplitStr(4)))
            ' Fields 5 to 7 are uppercased. They get the broker suffix when the postfix box is
            ' checked, and are skipped when blank.
            If theFileUploadForm.chkPostFixBroker.Checked Then
                If Trim(strSplitStr(5)) <> "" Then
                    oOMNMMessage.OMaddData(64860, Trim(UCase(strSplitStr(5))) & "-" & BrokerCode)
                End If

            Else
                If Trim(strSplitStr(5)) <> "" Then
                    oOMNMMessage.OMaddData(64860, Trim(UCase(strSplitStr(5))))
                End If
            End If
            If theFileUploadForm.chkPostFixBroker.Checked Then
                If UBound(strSplitStr) >= 6 Then
                    If Trim(strSplitStr(6)) <> "" Then
                        oOMNMMessage.OMaddData(64861, Trim(UCase(strSplitStr(6))) & "-" & BrokerCode)
                    End If
                End If
            Else
                If UBound(strSplitStr) >= 6 Then
                    If Trim(strSplitStr(6)) <> "" Then
                        oOMNMMessage.OMaddData(64861, Trim(UCase(strSplitStr(6))))
                    End If
                End If
            End If
            If theFileUploadForm.chkPostFixBroker.Checked Then
                If UBound(strSplitStr) >= 7 Then
                    If Trim(strSplitStr(7)) <> "" Then
                        oOMNMMessage.OMaddData(64862, Trim(UCase(strSplitStr(7))) & "-" & BrokerCode)
                    End If
                End If
            Else
                If UBound(strSplitStr) >= 7 Then
                    If Trim(strSplitStr(7)) <> "" Then
                        oOMNMMessage.OMaddData(64862, Trim(UCase(strSplitStr(7))))
                    End If
                End If
            End If
            ' Only a SUPER_ADMIN user with a non-empty field 8 sets tag 64056 from the file;
            ' everyone else sends UserIdBroker.
            If UBound(strSplitStr) >= 8 Then
                If Str_UserType = "SUPER_ADMIN" And strSplitStr(8) <> "" Then
                    oOMNMMessage.OMaddData(64056, Trim(strSplitStr(8)))
                Else
                    oOMNMMessage.OMaddData(64056, UserIdBroker)
                End If
            Else
                oOMNMMessage.OMaddData(64056, UserIdBroker)
            End If
            ' Fields 9 to 12 are optional and are added only when present and not blank.
            If UBound(strSplitStr) >= 9 Then
                If Trim(strSplitStr(9)) <> "" Then
                    oOMNMMessage.OMaddData(64867, Trim(strSplitStr(9)))
                End If
            End If
            If UBound(strSplitStr) >= 10 Then
                If Trim(strSplitStr(10)) <> "" Then
                    oOMNMMessage.OMaddData(64864, Trim(strSplitStr(10)))
                End If
            End If
            If UBound(strSplitStr) >= 11 Then
                If Trim(strSplitStr(11)) <> "" Then
                    oOMNMMessage.OMaddData(64868, Trim(strSplitStr(11)))
                End If
            End If
            If UBound(strSplitStr) >= 12 Then
                If Trim(strSplitStr(12)) <> "" Then
                    oOMNMMessage.OMaddData(64865, Trim(strSplitStr(12)))
                End If
            End If
            oOMNMMessage.OMaddData(54247, Trim(SourceUserId))
            ' Tag 32760 here also carries field 0 ahead of the index and total, for example
            ' "ABC,2,5".
            oOMNMMessage.OMaddData(32760, Trim(strSplitStr(0)) & "," & CStr(K) & "," & CStr(i))
            oRequest = oNestNexusEngine.addRq(oOMNMMessage, oRqCb, oUserToken)      'Sending the “OMNM message with request
            oOMNMMessage = Nothing
        Next
    End Function
    ''' <summary>
    ''' strMode ("Assign" or "Append") and the two radio buttons choose the command and which tags
    ''' the row's first and remaining fields use.
    ''' </summary>
    Public Function ReqAssignAccountUser(ByVal strMode As String)
        Dim oRqCb As New CRq_Cb
        Dim oUserToken As New Object
        Dim strTemp As String
        Dim strSplitStr() As String
        Dim length As Long
        Dim i As Integer
        Dim oOmCommand As String
        Dim dbltotalrows As Double
        Dim theRows() As DataRow
        Dim k As Integer
        If strMode = "Assign" Then
            If theFileUploadForm.radBtnClntDealer.Checked Then
                oOmCommand = "om_assign_accounts_to_user_fu"
            End If
            If theFileUploadForm.radBtnDealerClnt.Checked Then
                oOmCommand = "om_allot_account_to_users_fu"
                ' Assign mode in dealer-to-client direction only calls ClearAssignAccountUser and
                ' returns without sending any row.
                ClearAssignAccountUser()
                Exit Function
            End If

        ElseIf strMode = "Append" Then
            If theFileUploadForm.radBtnClntDealer.Checked Then
                oOmCommand = "om_append_accounts_to_user_fu"
            End If
            If theFileUploadForm.radBtnDealerClnt.Checked Then
                oOmCommand = "om_allot_account_to_users_fu"
            End If
        End If
        ' In auto-load mode rows come from the FileRows column of FilesTable and no progress is
        ' shown. Otherwise they come from the validated list.
        If strAutoLoad = True Then
            theRows = FilesTable.Select()
            length = theRows.Length
        ElseIf strAutoLoad = False Then
            length = theFileUploadForm.lstValidationFine.Items.Count
            dbltotalrows = theFileUploadForm.lstValidationFine.Items.Count
        End If
        Dim omRequestModifyAssignedAccountUser As New OMRequest(oOmCommand)
        Dim Request As OMRequest
        For i = 0 To length - 1
            If strAutoLoad = True Then
                strTemp = theRows(i)("FileRows").ToString()
            ElseIf strAutoLoad = False Then
                strTemp = theFileUploadForm.lstValidationFine.Items(i)
                Progress_Bar(dbltotalrows, i + 1)
            End If
            If strTemp <> "" Then
                Dim oOMNMMessage As New OMNM(omRequestModifyAssignedAccountUser.OMgetRqMsg)
                strSplitStr = Split(strTemp, "|")
                ' Append mode marks each message with tag 49066 set to "append".
                If strMode = "Append" Then
                    oOMNMMessage.OMaddData(49066, "append")
                End If

                ' Client-to-dealer puts field 0 under 31003 and the rest under 54001.
                ' Dealer-to-client puts field 0 under 54001 and the rest under 50207. All values
                ' are trimmed, uppercased and suffixed when the postfix box is checked.
                If theFileUploadForm.radBtnClntDealer.Checked = True Then

                    If theFileUploadForm.chkPostFixBroker.Checked Then
                        oOMNMMessage.OMaddData(31003, Trim(UCase(strSplitStr(0))) & "-" & BrokerCode)
                    Else
                        oOMNMMessage.OMaddData(31003, Trim(UCase(strSplitStr(0))))
                    End If
                ElseIf theFileUploadForm.radBtnDealerClnt.Checked = True Then

                    If theFileUploadForm.chkPostFixBroker.Checked Then
                        oOMNMMessage.OMaddData(54001, Trim(UCase(strSplitStr(0))) & "-" & BrokerCode)
                    Else
                        oOMNMMessage.OMaddData(54001, Trim(UCase(strSplitStr(0))))
                    End If

                End If
                For k = 1 To UBound(strSplitStr)
                    If theFileUploadForm.radBtnClntDealer.Checked = True Then

                        If theFileUploadForm.chkPostFixBroker.Checked Then
                            oOMNMMessage.OMaddData(54001, Trim(UCase(strSplitStr(k))) & "-" & BrokerCode)
                        Else
                            oOMNMMessage.OMaddData(54001, Trim(UCase(strSplitStr(k))))
                        End If
                    ElseIf theFileUploadForm.radBtnDealerClnt.Checked = True Then
                        If theFileUploadForm.chkPostFixBroker.Checked Then
                            oOMNMMessage.OMaddData(50207, Trim(UCase(strSplitStr(k))) & "-" & BrokerCode)
                        Else
                            oOMNMMessage.OMaddData(50207, Trim(UCase(strSplitStr(k))))
                        End If
                    End If
                Next
                oOMNMMessage.OMaddData(54247, Trim(SourceUserId))
                ' Uses field 0 untrimmed, then the zero-based index and the row total.
                oOMNMMessage.OMaddData(32760, strSplitStr(0) & "," & i & "," & length)
                Request = oNestNexusEngine.addRq(oOMNMMessage, oRqCb, oUserToken)  'Sending the “OMNM message with request
                oOMNMMessage = Nothing
            End If
        Next
    End Function
End Module
