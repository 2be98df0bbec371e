' Turns the pipe-delimited rows listed in theFileUploadForm.lstValidationFine into engine messages
' for category setup, custom product factors, RMS limits, derivative client positions and NSE or
' BSE security limits. Each routine splits a row on "|", maps its columns onto numbered message
' fields, and either queues the message through oNestNexusEngine.addRq with a CRqCb callback or,
' for positions, sends it directly with sendMsg. Most routines tag each message with SourceUserId
' and a "row,total" counter, and advance Progress_Bar as rows go by. Each routine wraps its whole
' loop in one Try, so an exception shows a message box and stops the remaining rows while keeping
' those already handed to the engine.
Imports System.IO
Imports OmneStreamEngine
Imports System.Data
Imports System.Math
Imports System
Imports System.Collections
Imports OmneVerse.OmneApi
Imports OmneVerse.OmneCommon
Imports OmneVerse.OmneEnums
Imports com.prideren
Imports com.prideren.omne.om


Partial Module modRequest

    ''' <summary>
    ''' Sends one add or modify category message per validated row. Add fills every field from index
    ''' 0 to 105, using a row value where present and a default otherwise. Modify sends only the
    ''' non-blank columns, so blank cells leave the stored values as they are.
    ''' </summary>
    Public Sub ReqCategoryDetails(ByVal strType As String)
        Try
            Dim oCRqCb As New CRqCb
            Dim closure As New Object
            Dim strValidateDetails() As String
            Dim connectionCount As Integer
            Dim dblTmp As Double
            Dim strOperation As String
            ' The count is read once and also stored as a Double for Progress_Bar, so rows added
            ' to the list during the loop are not processed.
            connectionCount = theFileUploadForm.lstValidationFine.Items.Count
            dblTmp = theFileUploadForm.lstValidationFine.Items.Count
            If strType = "Add" Then
                strOperation = "om_add_category"
            ElseIf strType = "Modify" Then
                strOperation = "om_modify_category"
            End If

            Dim oReq As New OMRequest(strOperation)
            Dim n As Integer
            Dim strLine As String
            ' The loop below indexes ArrMNMCategoryDetails (field numbers) and
            ' ArrMNMCategoryDetailsValues (defaults) up to index 105, so both must hold at least
            ' 106 entries by this point.
            DeclareArr("CategoryDetails")

            For n = 0 To connectionCount - 1
                strLine = theFileUploadForm.lstValidationFine.Items(n)
                Progress_Bar(dblTmp, n + 1)
                strValidateDetails = Split(strLine, "|")
                ' intValidate is the last column index, so a row "a|b|c" gives 2.
                Dim intValidate As Long = UBound(strValidateDetails)
                Dim oMNM As New OMNM(oReq.OMgetRqMsg)
                Dim intArrCount As Integer
                If strType = "Add" Then
                    For intArrCount = 0 To intValidate
                        ' Column 1 always goes to field 10025 with commas turned into pipes, so
                        ' "X,Y" is sent as "X|Y". This happens even when the column is blank, and
                        ' the Add default for that slot is never used.
                        If intArrCount = 1 Then
                            oMNM.OMaddData(10025, Replace(strValidateDetails(1), ",", "|"))
                        Else
                            If Trim(strValidateDetails(intArrCount)) <> "" Then
                                oMNM.OMaddData(CInt(Trim(ArrMNMCategoryDetails(intArrCount))), Trim(strValidateDetails(intArrCount)))
                            Else
                                oMNM.OMaddData(CInt(Trim(ArrMNMCategoryDetails(intArrCount))), Trim(ArrMNMCategoryDetailsValues(intArrCount)))
                            End If

                        End If

                    Next

                    ' Pads the message with defaults for every slot after the row's last column.
                    ' With a 3-column row, indices 3 to 105 take their values from
                    ' ArrMNMCategoryDetailsValues.
                    For intArrCount = intValidate + 1 To 105
                        oMNM.OMaddData(CInt(Trim(ArrMNMCategoryDetails(intArrCount))), Trim(ArrMNMCategoryDetailsValues(intArrCount)))

                    Next
                ElseIf strType = "Modify" Then
                    For intArrCount = 0 To intValidate
                        If intArrCount = 1 Then
                            If Trim(strValidateDetails(1)) <> "" Then
                                oMNM.OMaddData(10025, Replace(strValidateDetails(1), ",", "|"))
                            End If
                        ElseIf intArrCount = 0 Then
                            ' Column 0 gets the "-" & BrokerCode suffix only on Modify; the Add
                            ' branch sends column 0 unchanged.
                            If Trim(strValidateDetails(intArrCount)) <> "" Then
                                If theFileUploadForm.chkPostFixBroker.Checked = True Then

                                    oMNM.OMaddData(CInt(Trim(ArrMNMCategoryDetails(intArrCount))), Trim(strValidateDetails(intArrCount)) & "-" & BrokerCode)
                                Else
                                    oMNM.OMaddData(CInt(Trim(ArrMNMCategoryDetails(intArrCount))), Trim(strValidateDetails(intArrCount)))

                                End If
                            End If

                        Else
                            If Trim(strValidateDetails(intArrCount)) <> "" Then
                                oMNM.OMaddData(CInt(Trim(ArrMNMCategoryDetails(intArrCount))), Trim(strValidateDetails(intArrCount)))
                            End If

                        End If
                    Next
                End If


                oMNM.OMaddData(31003, Trim(SourceUserId))
                oMNM.OMaddData(54247, Trim(SourceUserId))
                ' Field 32760 carries the zero-based row index and the total, so the third of five
                ' rows sends "2,5".
                oMNM.OMaddData(32760, n & "," & connectionCount)
                Dim oRq As OMRequest = oNestNexusEngine.addRq(oMNM, oCRqCb, closure)
                oMNM = Nothing
            Next


        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Folds every validated row into a single modify-category message for the category chosen in
    ''' cmbCategory. For each of columns 1 to 29, all rows' values are joined into one string of
    ''' "key:value" pairs separated by "|", where the key is the row's column 0.
    ''' </summary>
    Public Sub ReqCategoryDetailsCustomProductFactors()
        Try
            Dim oCRqCb As New CRqCb
            Dim closure As New Object
            Dim strValidateDetails() As String
            Dim connectionCount, n As Integer
            Dim dblTmp As Double
            Dim strLine, strOperation As String
            connectionCount = theFileUploadForm.lstValidationFine.Items.Count
            dblTmp = theFileUploadForm.lstValidationFine.Items.Count
            Dim oReq As New OMRequest("om_modify_category")
            Dim ArrCustom As New ArrayList
            ' Maps column positions to message fields. Slot 0 is filled but never sent, because
            ' the send loop starts at 1 and field 13034 is taken from the combo box.
            Dim ArrFineCustom(29) As Integer

            ' Stays False only while the first row is processed. That row creates the 30 list
            ' entries, and every later row appends to them in place.
            Dim bUnderLimit As Boolean = False
            Dim strFirstItemM As String
            Dim strConcatLine As String
            'Fill Field numbers in fineCustomMargin
            ArrFineCustom(0) = 13034
            ArrFineCustom(1) = 41151
            ArrFineCustom(2) = 41152
            ArrFineCustom(3) = 41153
            ArrFineCustom(4) = 41154
            ArrFineCustom(5) = 41155
            ArrFineCustom(6) = 41156
            ArrFineCustom(7) = 41157
            ArrFineCustom(8) = 41158
            ArrFineCustom(9) = 41159
            ArrFineCustom(10) = 41160
            ArrFineCustom(11) = 41161
            ArrFineCustom(12) = 41162
            ArrFineCustom(13) = 41163
            ArrFineCustom(14) = 41164
            ArrFineCustom(15) = 41165
            ArrFineCustom(16) = 41298
            ArrFineCustom(17) = 41301
            ArrFineCustom(18) = 41302
            ArrFineCustom(19) = 41303
            ArrFineCustom(20) = 41300

            ArrFineCustom(21) = 41400
            ArrFineCustom(22) = 41401
            ArrFineCustom(23) = 41404
            ArrFineCustom(24) = 41405
            ArrFineCustom(25) = 41406
            ArrFineCustom(26) = 41408
            ArrFineCustom(27) = 41407
            ArrFineCustom(28) = 41409
            ArrFineCustom(29) = 41410

            Dim stemp As String

            For n = 0 To connectionCount - 1
                strLine = theFileUploadForm.lstValidationFine.Items(n)
                strValidateDetails = Split(strLine, "|")

                Dim i As Integer
                For i = 0 To 29
                    stemp = strValidateDetails(0)
                    If bUnderLimit = False Then
                        ' A missing or empty column is recorded as 0. A first row "K1|5" gives
                        ' entries "K1:K1", "K1:5", "K1:0" and so on up to index 29.
                        If i <= UBound(strValidateDetails) AndAlso strValidateDetails(i) <> "" Then
                            ArrCustom.Add(stemp & ":" & strValidateDetails(i))
                        Else
                            ArrCustom.Add(stemp & ":" & 0)
                        End If
                    Else
                        ' Index 0 is skipped for later rows, so entry 0 keeps only the first row's
                        ' key. A second row "K2|7" turns entry 1 into "K1:5|K2:7".
                        If bUnderLimit And i > 0 Then
                            strConcatLine = ArrCustom(i) & "|" & stemp & ":"
                            ' RemoveAt followed by Insert at the same index replaces the entry
                            ' while keeping the 30 positions aligned with ArrFineCustom.
                            ArrCustom.RemoveAt(i)
                            If i <= UBound(strValidateDetails) AndAlso strValidateDetails(i) <> "" Then
                                ArrCustom.Insert(i, strConcatLine & strValidateDetails(i))
                            Else
                                ArrCustom.Insert(i, strConcatLine & 0)
                            End If

                        End If
                    End If


                Next
                bUnderLimit = True


            Next

            ' The message is built only after all rows are folded, so one request carries the
            ' whole file.
            Dim oMNM As New OMNM(oReq.OMgetRqMsg)
            oMNM.OMaddData(13034, theFileUploadForm.cmbCategory.Text)

            For intField As Integer = 1 To 29
                Dim intArrCount As Integer
                oMNM.OMaddData(ArrFineCustom(intField), ArrCustom(intField))
            Next
            oMNM.OMaddData(31003, Trim(SourceUserId))
            oMNM.OMaddData(54247, Trim(SourceUserId))
            ' After the For loop ends, n equals connectionCount, so this sends "count,count", for
            ' example "4,4" for four rows.
            oMNM.OMaddData(32760, n & "," & connectionCount)

            Dim oRq As OMRequest = oNestNexusEngine.addRq(oMNM, oCRqCb, closure)
            oMNM = Nothing

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Queues one RMS-limits message per row that has a non-blank column 5. Rows with column 5
    ''' blank are skipped without being reported.
    ''' </summary>
    Public Function ReqRMSLimits_QUALATIA()
        Try

            Dim oCRqCb As New CRqCb
            Dim closure As New Object
            Dim connectionCount, n As Integer
            Dim dblTmp As Double
            Dim strLine As String
            connectionCount = theFileUploadForm.lstValidationFine.Items.Count
            dblTmp = theFileUploadForm.lstValidationFine.Items.Count
            Dim oReq As New OMRequest("om_rms_limits_fu")
            Dim strValidateDetails() As String

            For n = 0 To connectionCount - 1
                strLine = theFileUploadForm.lstValidationFine.Items(n)
                Progress_Bar(dblTmp, n + 1)
                strValidateDetails = Split(strLine, "|")
                ' Column 5 is read before any check, so a row with fewer than six columns throws
                ' and stops the remaining rows.
                If UCase(Trim(strValidateDetails(5))) <> "" Then
                    Dim oMNM As New OMNM(oReq.OMgetRqMsg)

                    oMNM.OMaddData(54001, UCase(Trim(strValidateDetails(5))))
                    oMNM.OMaddData(64031, Val(Trim(strValidateDetails(1))))
                    ' Val turns each text column into a number before adding, so "100" and "50.5"
                    ' give 150.5, and non-numeric text counts as 0.
                    oMNM.OMaddData(64286, Val(Trim(strValidateDetails(2))) + Val(Trim(strValidateDetails(3))))
                    oMNM.OMaddData(54247, Trim(SourceUserId))
                    oMNM.OMaddData(32760, n & "," & connectionCount)

                    Dim oRq As OMRequest = oNestNexusEngine.addRq(oMNM, oCRqCb, closure)
                    oMNM = Nothing
                End If

            Next
        Catch ex As Exception

            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Resolves each row's derivative contract to a token through ContractTable and sends a
    ''' net-position message straight to the engine. Rows with zero quantity in column 8 are
    ''' skipped, and rows with no contract match are copied to lstUpdationFailure.
    ''' </summary>
    Public Function ReqClientPositionNSEFOJPM()
        Try

            Dim oCRqCb As New CRqCb
            Dim closure As New Object
            Dim connectionCount, n As Integer
            Dim lngQuantity As Long
            Dim dblTmp As Double

            connectionCount = theFileUploadForm.lstValidationFine.Items.Count
            dblTmp = theFileUploadForm.lstValidationFine.Items.Count
            Dim strToken, strLine, strExpiryMonthYear, strLotSize As String
            Dim oReq
            Dim strValidateDetails() As String
            Dim oRow(), oRow1() As DataRow
            Dim lngPrice As Long
            Dim strOptionType As String

            For n = 0 To connectionCount - 1

                strLine = theFileUploadForm.lstValidationFine.Items(n)
                Progress_Bar(dblTmp, n + 1)

                strValidateDetails = Split(strLine, "|")

                If Val(strValidateDetails(8)) = 0 Then
                    Continue For
                End If

                Dim oMNM As New OMNM
                strToken = ""

                ' A zero price in column 5 is treated as a non-option contract: strike -1 and
                ' option type "XX" are used for the lookup.
                If Val(strValidateDetails(5)) = 0 Then
                    lngPrice = -1
                    strOptionType = "XX"
                ElseIf Not Val(strValidateDetails(5)) = 0 Then

                    ' The strike is scaled by 100, so 105.5 becomes 10550 for the StrikePrice
                    ' match.
                    lngPrice = Val(strValidateDetails(5)) * 100

                    ' The option type is built from the first and third characters of column 6, so
                    ' "ABCD" gives "AC".
                    strOptionType = Mid(strValidateDetails(6), 1, 1) + Mid(strValidateDetails(6), 3, 1)

                End If

                ' The filter is built by concatenating the trimmed column text, so any quote
                ' character in a column would change the expression. All five conditions must
                ' match for a token to be found.
                oRow = ContractTable.Select("InstrumentName='" & Trim(strValidateDetails(2)) & " ' AND Symbol='" & Trim(strValidateDetails(3)) & "' AND ExpiryMonthYear='" & Trim(strValidateDetails(4)) & "' AND StrikePrice ='" & Val(lngPrice) & "' and OptionType='" & Trim(strOptionType) & "'")

                If oRow.Length > 0 Then
                    oRow1 = ContractTable.Select("InstrumentName='" & Trim(strValidateDetails(2)) & " ' AND Symbol='" & Trim(strValidateDetails(3)) & "' AND ExpiryMonthYear='" & Trim(strValidateDetails(4)) & "' AND StrikePrice ='" & Val(lngPrice) & "' and OptionType='" & Trim(strOptionType) & "'")
                    ' Only the first matching row is used when several contracts match.
                    strToken = oRow1(0).Item("Token")
                    strLotSize = oRow1(0).Item("LotSize")

                    oMNM.OMaddData(54001, Trim(UCase(strValidateDetails(11))))

                    oMNM.OMaddData(64050, "account-" & Trim(strValidateDetails(11)))
                    oMNM.OMaddData(63001, "nse_fo")
                    oMNM.OMaddData(10100, Trim(strToken))

                    ' Column 7 picks the side. Buy puts the quantity and price × quantity in 54041
                    ' and 54043. Sell puts the absolute quantity and price × quantity in 54042 and
                    ' 54044. With any other letter neither pair is added.
                    If UCase(strValidateDetails(7)) = "B" Then
                        oMNM.OMaddData(54041, Val(strValidateDetails(8)))
                        oMNM.OMaddData(54043, Val(strValidateDetails(9)) * Val(strValidateDetails(8)))
                    ElseIf UCase(strValidateDetails(7)) = "S" Then
                        oMNM.OMaddData(54042, Abs(Val(strValidateDetails(8))))
                        oMNM.OMaddData(54044, Val(strValidateDetails(9)) * Abs(Val(strValidateDetails(8))))
                    End If

                    oMNM.OMaddData(64030, Trim(strValidateDetails(12)))
                    oMNM.OMaddData(54211, "NP")
                    oMNM.OMaddData(50100, getDateBOE(Now))
                    oMNM.OMaddData(63059, "1")
                    ' sendMsg is used here instead of addRq, so these messages get no CRqCb
                    ' callback and no "row,total" counter.
                    oNestNexusEngine.sendMsg(oMNM)
                    oMNM = Nothing
                Else
                    oMNM = Nothing
                    ' Each failure writes three lines: a reason, the original row, and a
                    ' separator.
                    theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the Contract file uploaded")
                    theFileUploadForm.lstUpdationFailure.Items.Add(theFileUploadForm.lstValidationFine.Items.Item(n))
                    theFileUploadForm.lstUpdationFailure.Items.Add("----------------------------------------------")
                End If

            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Queues one NSE cash security-limits message per row. The token comes from SecurityTable by
    ''' symbol and series. Columns 4 and 5 are optional.
    ''' </summary>
    Public Function ReqSecurityLimitsNSE()
        Try
            Dim oCRqCb As New CRqCb
            Dim closure As New Object
            Dim connectionCount, n As Integer
            Dim dblTmp As Double
            connectionCount = theFileUploadForm.lstValidationFine.Items.Count
            dblTmp = theFileUploadForm.lstValidationFine.Items.Count
            Dim oReq As New OMRequest("om_rms_limits_fu")
            Dim strValidateDetails() As String
            Dim strLine As String
            Dim oRow() As DataRow
            Dim strToken As String

            For n = 0 To connectionCount - 1
                ' A fresh message per row means no field carries over from an earlier row.
                Dim oMNM As New OMNM(oReq.OMgetRqMsg)

                strLine = theFileUploadForm.lstValidationFine.Items(n)
                Progress_Bar(dblTmp, n + 1)
                strValidateDetails = Split(strLine, "|")

                If theFileUploadForm.chkPostFixBroker.Checked = True Then
                    oMNM.OMaddData(54001, Trim(UCase(strValidateDetails(0))) & "-" & BrokerCode)
                Else
                    oMNM.OMaddData(54001, Trim(UCase(strValidateDetails(0))))
                End If


                oMNM.OMaddData(64165, Trim(strValidateDetails(1)))

                oRow = SecurityTable.Select("Symbol='" & Trim(strValidateDetails(2)) & "' AND Series='" & Trim(strValidateDetails(3)) & "'")

                ' When no symbol/series match exists, the token field is left out and the message
                ' is still queued.
                If oRow.Length > 0 Then
                    strToken = SecurityTable.Select("Symbol='" & Trim(strValidateDetails(2)) & "' AND Series='" & Trim(strValidateDetails(3)) & "'")(0).Item("Token").ToString()
                    oMNM.OMaddData(10100, Trim(strToken))
                End If

                ' Column 4 is read only when the row has at least five columns and the cell is
                ' non-blank.
                If UBound(strValidateDetails) >= 4 Then
                    If Trim(strValidateDetails(4)) <> "" Then
                        oMNM.OMaddData(13034, Trim(strValidateDetails(4)))
                    End If
                End If

                ' Column 5 is read only when the row has exactly six columns, so a row with a
                ' seventh column drops it.
                If UBound(strValidateDetails) = 5 Then
                    If Trim(strValidateDetails(5)) <> "" Then
                        oMNM.OMaddData(64030, Trim(strValidateDetails(5)))
                    End If
                End If

                oMNM.OMaddData(10101, "NSE")
                oMNM.OMaddData(63002, "CASH")
                oMNM.OMaddData(50100, getDateBOE(Now))
                oMNM.OMaddData(54247, Trim(SourceUserId))
                oMNM.OMaddData(32760, n & "," & connectionCount)

                Dim oRq As OMRequest = oNestNexusEngine.addRq(oMNM, oCRqCb, closure)
                oMNM = Nothing
            Next
        Catch ex As Exception

            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works like ReqSecurityLimitsNSE, but for BSE the token is taken directly from column 2 with
    ''' no table lookup. The optional columns therefore shift down by one.
    ''' </summary>
    Public Function ReqSecurityLimitsBSE()
        Try
            Dim oCRqCb As New CRqCb
            Dim closure As New Object
            Dim connectionCount, n As Integer
            Dim dblTmp As Double
            connectionCount = theFileUploadForm.lstValidationFine.Items.Count
            dblTmp = theFileUploadForm.lstValidationFine.Items.Count
            Dim oReq As New OMRequest("om_rms_limits_fu")
            Dim strValidateDetails() As String
            Dim strToken As String
            Dim oRow() As DataRow
            Dim strLine As String

            For n = 0 To connectionCount - 1
                Dim oMNM As New OMNM(oReq.OMgetRqMsg)

                strLine = theFileUploadForm.lstValidationFine.Items(n)
                Progress_Bar(dblTmp, n + 1)
                strValidateDetails = Split(strLine, "|")

                If theFileUploadForm.chkPostFixBroker.Checked = True Then
                    oMNM.OMaddData(54001, Trim(UCase(strValidateDetails(0))) & "-" & BrokerCode)
                Else
                    oMNM.OMaddData(54001, Trim(UCase(strValidateDetails(0))))
                End If


                oMNM.OMaddData(64165, Trim(strValidateDetails(1)))

                oMNM.OMaddData(10100, Trim(strValidateDetails(2)))

                ' Column 3 is read only when the row has at least four columns and the cell is
                ' non-blank.
                If UBound(strValidateDetails) >= 3 Then
                    If Trim(strValidateDetails(3)) <> "" Then
                        oMNM.OMaddData(13034, Trim(strValidateDetails(3)))
                    End If
                End If

                ' Column 4 is read only when the row has exactly five columns.
                If UBound(strValidateDetails) = 4 Then
                    If Trim(strValidateDetails(4)) <> "" Then
                        oMNM.OMaddData(64030, Trim(strValidateDetails(4)))
                    End If
                End If

                oMNM.OMaddData(10101, "BSE")
                oMNM.OMaddData(63002, "CASH")
                oMNM.OMaddData(50100, getDateBOE(Now))
                oMNM.OMaddData(54247, Trim(SourceUserId))
                oMNM.OMaddData(32760, n & "," & connectionCount)

                ' The returned request is not used. Any outcome arrives through the CRqCb instance
                ' shared by every row of this call.
                Dim oRq As OMRequest = oNestNexusEngine.addRq(oMNM, oCRqCb, closure)
                oMNM = Nothing
            Next
        Catch ex As Exception

            MsgBox(ex.Message)
        End Try
    End Function

End Module
