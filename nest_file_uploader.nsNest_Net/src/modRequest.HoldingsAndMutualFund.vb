' Builds holdings-upload request messages from uploaded data and queues one per accepted row on
' oNestNexusEngine. ReqHoldings_Dataset reads rows from File_To_DataTable. The other three
' routines split pipe-delimited lines from lstValidationFine: ReqRMSHoldingsMaxCollateral resolves
' tokens through GetToken, and the two mutual-fund routines look tokens up in MutualFundTable or
' bse_MutualFundTable. In every loop, each row advances Progress_Bar and gets a new message from
' the routine's single OMRequest template. It then receives the column-0 value (suffixed with
' BrokerCode when chkPostFixBroker is checked), exchange/token pairs, row values, UserIdBroker,
' SourceUserId and a 32760 position tag, and goes to addRq with a callback object. Rows that fail
' a lookup are listed on the form and skipped.
Imports com.prideren.omne.om
Imports com.prideren.omne.ose


Partial Module modRequest

    '==================================================HOLDINGS REQUEST=======================================

    Public Function ReqHoldings_Dataset()

        ' Any exception ends the loop at the current row and shows only its message. Rows already
        ' passed to addRq stay queued.
        Try

            Dim rqCb As New CRq_Cb()

            Dim OBJ As New Object
            ' This count is the total sent in 32760 for every row, including rows skipped below.
            Dim HoldingTotalRows As Integer = File_To_DataTable.Rows.Count
            Dim ValidateSuccessCount As Integer = 0
            Dim ValidateFail_Count As Integer = 0
            Dim ValidateSuccess As Integer = 0
            Dim rc As Integer = 0
            Dim r As Integer = 0
            Dim UpdatehaircutCount As Integer = 0

            Dim buySell As String = ""


            Dim TotalRows As Integer = File_To_DataTable.Rows.Count

            Dim HoldingTotalRowsValidated As Integer = File_To_DataTable.Rows.Count

            Dim Progress_Bar_Total As Double
            Progress_Bar_Total = CDbl(TotalRows)


            ''Loop to add the data
            Dim rqF As New OMRequest("om_add_holdings_fu")

            ' Progress_Bar receives the total as a Double and a 1-based position, so the last row
            ' reports Progress_Bar_Total itself.
            For r = 0 To TotalRows - 1

                Progress_Bar(Progress_Bar_Total, r + 1)

                ' Rows flagged "VALIDATE_ERROR" in column 0 are skipped. So are rows whose columns
                ' 4 and 6 both parse to zero, because Val("") is 0: quantity "0" with a blank
                ' price sends nothing.
                If File_To_DataTable.Rows(r)(0) <> "VALIDATE_ERROR" Then

                    If (Val(File_To_DataTable.Rows(r)(4)) = 0) And (Val(File_To_DataTable.Rows(r)(6)) = 0) Then

                        Continue For
                    End If

                Else
                    Continue For
                End If

                ' A new message per row keeps fields added for one row from carrying into the
                ' next.
                Dim rqMsg As New OMNM(rqF.OMgetRqMsg)

                ' Column 0 is trimmed and uppercased, so " ab12 " becomes "AB12", or "AB12-" plus
                ' BrokerCode when the box is checked.
                If (theFileUploadForm.chkPostFixBroker.Checked = True) Then
                    rqMsg.OMaddData(54001, Trim(UCase(File_To_DataTable.Rows(r).Item(0))) & "-" & BrokerCode)
                Else
                    rqMsg.OMaddData(54001, Trim(UCase(File_To_DataTable.Rows(r).Item(0))))
                End If

                'Exchanges
                'BSE
                If Val(File_To_DataTable.Rows(r).Item(1)) > 0 Then
                    rqMsg.OMaddData(63001, "bse_cm")
                    rqMsg.OMaddData(10100, CStr(Val(File_To_DataTable.Rows(r).Item(1))))
                End If

                'NSE
                If (File_To_DataTable.Rows(r).Item(15) IsNot DBNull.Value) AndAlso (Trim(File_To_DataTable.Rows(r).Item(15)) <> "") Then
                    rqMsg.OMaddData(63001, "nse_cm")
                    rqMsg.OMaddData(10100, Trim(File_To_DataTable.Rows(r).Item(15)))
                End If

                'MCX
                If (File_To_DataTable.Rows(r).Item(16) IsNot DBNull.Value) AndAlso (Trim(File_To_DataTable.Rows(r).Item(16)) <> "") Then
                    rqMsg.OMaddData(63001, "mcx_cm")
                    rqMsg.OMaddData(10100, Trim(File_To_DataTable.Rows(r).Item(16)))
                End If

                'BoughtQty
                rqMsg.OMaddData(64044, CStr(Math.Floor(Val(File_To_DataTable.Rows(r).Item(4)))))

                Dim haircutdata() As DataRow
                Dim Haircut As Double

                'HairCut
                If Val(File_To_DataTable.Rows(r).Item(5)) = 1 Then

                    If HaircutDS IsNot Nothing Then

                        ' The lookup key is the first non-empty identifier: BSE scrip code, then
                        ' NSE token (column 15), then MCX token (column 16).
                        If File_To_DataTable.Rows(r).Item(1) <> "" Then
                            haircutdata = HaircutTable.Select("Scripcode='" & Trim(File_To_DataTable.Rows(r).Item(1)) & "'")

                        ElseIf Trim(File_To_DataTable.Rows(r).Item(15)) <> "" Then
                            haircutdata = HaircutTable.Select("Token='" & File_To_DataTable.Rows(r).Item(15) & "'")

                        ElseIf File_To_DataTable.Rows(r).Item(16) <> "" Then
                            haircutdata = HaircutTable.Select("MCXToken='" & File_To_DataTable.Rows(r).Item(16) & "'")
                        End If

                        If haircutdata.Length > 0 Then
                            Haircut = Val(haircutdata(0).Item(1))
                            rqMsg.OMaddData(64172, CStr(Haircut))

                        Else
                            rqMsg.OMaddData(64172, "1")

                        End If

                    End If

                Else
                    rqMsg.OMaddData(64172, "1")
                End If

                ' The raw column-5 value is sent in 64170 whichever haircut branch ran.
                rqMsg.OMaddData(64170, CStr(Val(File_To_DataTable.Rows(r).Item(5))))

                'AveragePrice
                rqMsg.OMaddData(64171, CStr(Val(File_To_DataTable.Rows(r).Item(6))))

                'Buy_Sell
                If Trim(File_To_DataTable.Rows(r).Item(9)) <> "" Then
                    rqMsg.OMaddData(64030, File_To_DataTable.Rows(r).Item(9))
                Else
                    rqMsg.OMaddData(64030, "CNC")
                End If

                If Trim(File_To_DataTable.Rows(r).Item(10)) <> "" Then
                    rqMsg.OMaddData(64182, File_To_DataTable.Rows(r).Item(10))
                Else
                    rqMsg.OMaddData(64182, "MIS")
                End If


                rqMsg.OMaddData(64056, UserIdBroker)

                rqMsg.OMaddData(54247, Trim(SourceUserId))
                ' The position tag is a zero-based row and the original total, so the third row of
                ' 50 sends "2,50".
                rqMsg.OMaddData(32760, r & "," & HoldingTotalRows)

                ' Responses arrive through rqCb, not through this function.
                oNestNexusEngine.addRq(rqMsg, rqCb, OBJ)

                rqMsg = Nothing
            Next

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try


    End Function


    ''' <summary>
    ''' Expects each line as fields split on "|": 0 client value, 1 BSE code, 2 and 3 the NSE values
    ''' for GetToken, 4 the value for 64444, and optionally 5 and 6 the MCX values. A line with
    ''' fewer than five fields raises an exception, which the Catch turns into a message box, ending
    ''' the run.
    ''' </summary>
    Public Function ReqRMSHoldingsMaxCollateral()

        Try

            Dim rqCb As New CRqCb

            Dim OBJ As New Object
            Dim LogFile As String = "RMS Holdings Max Collateral"
            Dim ValidateSuccessCount As Integer = 0
            Dim ValidateFail_Count As Integer = 0
            Dim ValidateSuccess As Integer = 0
            Dim r As Integer = 0
            Dim Success_Count As Integer = 0
            Dim Fail_Count As Integer = 0
            Dim Token As String = ""

            Dim str() As String
            Dim strline As String

            Dim TotalRows As Integer = theFileUploadForm.lstValidationFine.Items.Count
            Dim HoldingTotalRowsValidated As Integer = theFileUploadForm.lstValidationFine.Items.Count
            Dim Progress_Bar_Total As Double
            Progress_Bar_Total = CDbl(TotalRows)


            'Loop to add the data
            Dim rqF As New OMRequest("om_add_holdings_fu")

            For r = 0 To TotalRows - 1

                strline = theFileUploadForm.lstValidationFine.Items(r)
                Progress_Bar(Progress_Bar_Total, r + 1)

                str = Split(strline, "|")

                ' Token is reset for each row. The Integer 0 is converted to the string "0".
                Token = 0

                Dim rqMsg As New OMNM(rqF.OMgetRqMsg)

                If (theFileUploadForm.chkPostFixBroker.Checked = True) Then
                    rqMsg.OMaddData(54001, Trim(UCase(str(0))) & "-" & BrokerCode)
                Else
                    rqMsg.OMaddData(54001, Trim(UCase(str(0))))
                End If


                'BSE
                If (Val(str(1)) > 0) Then
                    rqMsg.OMaddData(63001, "bse_cm")
                    rqMsg.OMaddData(10100, CStr(Val(str(1))))
                End If


                'NSE
                If (Trim(str(2)) <> "") And (Trim(str(3)) <> "") Then

                    Token = ""
                    Token = GetToken("NSE", Trim(str(2)), Trim(str(3)), "", "", 0, "", "", "", "", "", "")

                    If Token <> "" Then
                        rqMsg.OMaddData(63001, "nse_cm")
                        rqMsg.OMaddData(10100, Token)

                    Else
                        Fail_Count = Fail_Count + 1
                        theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the nnfSecurity file uploaded " & str(2) & "," & str(3))
                        Continue For
                    End If

                End If

                'MCX
                If UBound(str) > 5 Then
                    If (Trim(str(5)) <> "") And (Trim(str(6)) <> "") Then
                        Token = ""

                        Token = GetToken("MCXSX-EQ", Trim(str(5)), Trim(str(6)), "", "", 0, "", "", "", "", "", "")
                        If Token <> "" Then
                            rqMsg.OMaddData(63001, "mcx_cm")
                            rqMsg.OMaddData(10100, Token)
                        Else
                            Fail_Count = Fail_Count + 1
                            theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the MCX-SX-EQ_SCRIP file uploaded " & str(5) & "," & str(6))
                            Continue For
                        End If
                    End If
                End If

                ' Unlike ReqHoldings_Dataset, the two categories are fixed at "MIS" and "CNC"
                ' rather than read from the line.
                rqMsg.OMaddData(64444, CStr(Val(str(4))))
                'Holding Category
                rqMsg.OMaddData(64182, "MIS")
                'Buy_Sell
                rqMsg.OMaddData(64030, "CNC")

                'UserId for broker
                rqMsg.OMaddData(64056, UserIdBroker)

                rqMsg.OMaddData(54247, Trim(SourceUserId))
                ' Each message is stamped with getDateBOE applied to the current time.
                rqMsg.OMaddData(50100, CStr(getDateBOE(Now)))

                rqMsg.OMaddData(32760, r & "," & TotalRows)


                Dim rq As OMRequest = oNestNexusEngine.addRq(rqMsg, rqCb, OBJ)

                rqMsg = Nothing

            Next

            ' After a completed For loop r equals TotalRows, so 40 lines with 3 mismatches log "37
            ' Rows Uploaded". If the Catch ran, nothing is logged.
            WriteLog(LogFile & " : " & (r - Fail_Count) & " Rows Uploaded", "")
            WritetoFullLog(LogFile & " : " & (r - Fail_Count) & " Rows Uploaded")

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try


    End Function


    ''' <summary>
    ''' Has no Try, so an exception, such as a line with fewer than four fields, propagates to the
    ''' caller. Fields are 0 client value, 1 symbol, 2 series, 3 quantity, then optional average
    ''' price, holding date, haircut, DP id, and a "Physical" flag with its value.
    ''' </summary>
    Public Function ReqHoldingsMutualFund()

        Dim rqCb As New CRqCb()
        Dim OBJ As New Object

        Dim ValidateSuccessCount As Integer = theFileUploadForm.lstValidationFine.Items.Count
        Dim ValidateSuccess As Integer = 0
        Dim Validate_Error As Integer = theFileUploadForm.lstValidationFine.Items.Count

        Dim rc As Integer = 0
        Dim r As Integer = 0

        Dim strRemaining As String
        strRemaining = ""

        Dim str() As String
        Dim strline As String

        Dim TotalRows As Integer = theFileUploadForm.lstValidationFine.Items.Count

        Dim HoldinigTotalValidatedRows As Integer = theFileUploadForm.lstValidationFine.Items.Count
        strRemarks = ""

        Dim Progress_Bar_Total As Double
        Progress_Bar_Total = CDbl(TotalRows)

        'Loop to add the data
        Dim Token As String
        Dim SymbolData() As DataRow
        ' Uses a different request name from the equity routines, shared by both mutual-fund
        ' loops.
        Dim rqF As New OMRequest("om_add_holdings_mf_fu")


        For r = 0 To TotalRows - 1

            Progress_Bar(Progress_Bar_Total, r + 1)

            strline = theFileUploadForm.lstValidationFine.Items(r)

            str = Split(strline, "|")

            Dim rqMsg As New OMNM(rqF.OMgetRqMsg)

            If (theFileUploadForm.chkPostFixBroker.Checked = True) Then
                rqMsg.OMaddData(54001, Trim(UCase(str(0))) & "-" & BrokerCode)
            Else
                rqMsg.OMaddData(54001, Trim(UCase(str(0))))
            End If


            'NSE
            If Trim(str(1)) <> "" Then
                SymbolData = MutualFundTable.Select("Symbol='" & Trim(str(1)) & "' AND Series='" & Trim(str(2)) & "'")

                If SymbolData.Length > 0 Then

                    Token = SymbolData(0)("Token").ToString

                    rqMsg.OMaddData(63001, "nse_mf")
                    rqMsg.OMaddData(10100, Token)

                Else
                    theFileUploadForm.lstValidationError.Items.Add("Mismatch with the mf_security.txt file for scrip " & str(1) & ", " & str(2))
                    ' The For bound was fixed when the loop started, so lowering TotalRows does
                    ' not shorten the loop. It only lowers the total in later 32760 tags: with 10
                    ' lines and a miss at row 2, later rows send "…,9".
                    TotalRows -= 1
                    Continue For
                End If

            End If

            'BoughtQty
            rqMsg.OMaddData(64044, CStr(Val(str(3))))

            'AveragePrice
            If UBound(str) >= 4 Then
                If (Trim(str(4)) <> "") Then
                    rqMsg.OMaddData(64170, CStr(Val(str(4))))
                End If
            End If

            'HoldingDate
            If UBound(str) >= 5 Then
                If (Trim(str(5)) <> "") Then
                    rqMsg.OMaddData(64297, CStr(Val(str(5))))
                End If
            End If

            'HairCut
            If UBound(str) >= 6 Then
                If (Trim(str(6)) <> "") Then
                    rqMsg.OMaddData(64172, CStr(Val(str(6))))
                End If
            End If

            'DPId
            If UBound(str) >= 7 Then
                If (Trim(str(7)) <> "") Then
                    ' The DP id is floored, so "1203.0" is sent as "1203".
                    rqMsg.OMaddData(64461, CStr(Math.Floor(Val(str(7)))))
                End If
            End If

            'Add UCC and ClientId in case of Physical
            If UBound(str) >= 9 Then
                ' The comparison is case-sensitive: only "Physical", after trimming, adds column
                ' 9.
                If Trim(str(8)) = "Physical" Then
                    rqMsg.OMaddData(64826, Trim(str(9)))
                End If
            End If

            rqMsg.OMaddData(64030, "CNC")
            rqMsg.OMaddData(64056, UserIdBroker)
            rqMsg.OMaddData(54247, Trim(SourceUserId))
            ' The tag is prefixed with the trimmed client value, for example "C1,0,10".
            rqMsg.OMaddData(32760, Trim(str(0)) & "," & r & "," & TotalRows)


            Dim rq As OMRequest
            rq = oNestNexusEngine.addRq(rqMsg, rqCb, OBJ)

            rqMsg = Nothing

        Next

    End Function

    ''' <summary>
    ''' Mirrors the NSE routine with a CRqCb_Response_count callback and a symbol-only lookup in
    ''' bse_MutualFundTable. With no series column, every later field index is one lower.
    ''' </summary>
    Public Function ReqHoldingsMutualFundBSESTAR()

        Dim rqCb As New CRqCb_Response_count()
        Dim OBJ As New Object

        Dim ValidateSuccessCount As Integer = theFileUploadForm.lstValidationFine.Items.Count
        Dim ValidateSuccess As Integer = 0
        Dim Validate_Error As Integer = theFileUploadForm.lstValidationFine.Items.Count

        Dim rc As Integer = 0
        Dim r As Integer = 0

        Dim strRemaining As String
        strRemaining = ""

        Dim str() As String
        Dim strline As String

        Dim TotalRows As Integer = theFileUploadForm.lstValidationFine.Items.Count

        Dim HoldinigTotalValidatedRows As Integer = theFileUploadForm.lstValidationFine.Items.Count
        strRemarks = ""

        Dim Progress_Bar_Total As Double
        Progress_Bar_Total = CDbl(TotalRows)

        'Loop to add the data
        Dim Token As String
        Dim SymbolData() As DataRow
        Dim rqF As New OMRequest("om_add_holdings_mf_fu")


        For r = 0 To TotalRows - 1

            Progress_Bar(Progress_Bar_Total, r + 1)

            strline = theFileUploadForm.lstValidationFine.Items(r)

            str = Split(strline, "|")

            Dim rqMsg As New OMNM(rqF.OMgetRqMsg)

            If (theFileUploadForm.chkPostFixBroker.Checked = True) Then
                rqMsg.OMaddData(54001, Trim(UCase(str(0))) & "-" & BrokerCode)
            Else
                rqMsg.OMaddData(54001, Trim(UCase(str(0))))
            End If


            'BSE
            If Trim(str(1)) <> "" Then
                SymbolData = bse_MutualFundTable.Select("Symbol='" & Trim(str(1)) & "'")

                If SymbolData.Length > 0 Then

                    Token = SymbolData(0)("Token").ToString

                    rqMsg.OMaddData(63001, "bse_mf")
                    rqMsg.OMaddData(10100, Token)

                Else
                    ' On a miss, the module-level om_count is decremented instead of TotalRows,
                    ' and the line goes to lstUpdationFailure rather than lstValidationError.
                    om_count -= 1
                    theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the Contract file uploaded " & str(1))
                    Continue For
                End If

            End If

            'BoughtQty
            rqMsg.OMaddData(64044, CStr(Val(str(2))))

            'AveragePrice
            If UBound(str) >= 3 Then
                If (Trim(str(3)) <> "") Then
                    rqMsg.OMaddData(64170, CStr(Val(str(3))))
                End If
            End If

            'HoldingDate
            If UBound(str) >= 4 Then
                If (Trim(str(4)) <> "") Then
                    rqMsg.OMaddData(64297, CStr(Val(str(4))))
                End If
            End If

            'HairCut
            If UBound(str) >= 5 Then
                If (Trim(str(5)) <> "") Then
                    rqMsg.OMaddData(64172, CStr(Val(str(5))))
                End If
            End If

            'DPId
            If UBound(str) >= 6 Then
                If (Trim(str(6)) <> "") Then
                    rqMsg.OMaddData(64461, CStr(Math.Floor(Val(str(6)))))
                End If
            End If

            'Add UCC and ClientId in case of Physical
            If UBound(str) >= 8 Then
                If Trim(str(7)) = "Physical" Then
                    ' Column 8 is added only when column 7 is exactly "Physical" after trimming.
                    rqMsg.OMaddData(64826, Trim(str(8)))
                End If

            End If

            rqMsg.OMaddData(64030, "CNC")


            'UserId for broker
            rqMsg.OMaddData(64056, UserIdBroker)

            rqMsg.OMaddData(54247, Trim(SourceUserId))
            ' The total here is TotalRows + 1, so 10 lines send "C1,0,11" for the first row.
            rqMsg.OMaddData(32760, Trim(str(0)) & "," & r & "," & (TotalRows + 1))

            Dim rq As OMRequest
            rq = oNestNexusEngine.addRq(rqMsg, rqCb, OBJ)

            rqMsg = Nothing

        Next

    End Function

End Module
