' Validates one pipe-delimited account row from an upload file, writing each problem to
' theFileUploadForm.lstValidationError and counting problems in the caller's iErrorRow. The row is
' split into fields that are checked by position: some must be non-blank, some must match a fixed
' set of codes, some go through CheckWidth with a width, and category, product and segment values
' are looked up in the shared ArrCategory, ProductList and SegmentList. Fields from index 25 up
' are optional and each is read only when the row is long enough to have it. Rows with errors are
' counted in lValidateErrorCount and echoed to the list unless boolChk is set, while rows with
' enough fields add to iDataRow.
Partial Module modGeneral

    Public Function CheckAccountAddWithCategory(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer, Optional ByVal boolChk As Boolean = False)

        Dim Data() As String
        Dim Data2() As String
        Dim indexChd As Integer
        Dim dtrTemp As DataRow

        Try
            ' An empty row skips every check, so it reaches the listing below only when the caller
            ' passes in a nonzero iErrorRow.
            If strRow <> "" Then
                Data = Split(strRow, "|")

                ' A row with no pipe stops here with a message box, and the row is counted as
                ' failed.
                If UBound(Data) = 0 Then
                    MsgBox("Seperator has to be '|'")
                    iErrorRow = iErrorRow + 1
                    lValidateErrorCount = lValidateErrorCount + 1
                    ' This early return happens whatever boolChk is, and the row text is not
                    ' echoed to the error list.
                    Exit Function
                End If


                ' The row must have 25 to 40 fields, so UBound is 24 to 39. For example, 25 values
                ' give UBound 24, the shortest row accepted, and 41 values fall to the "No
                ' sufficient fields" branch. Indexes 0 to 24 need no bounds guard inside this
                ' block.
                If UBound(Data) >= 24 And UBound(Data) <= 39 Then
                    ' The caller's count is reset only for rows of valid length, so each such
                    ' row's tally starts from zero. A row of the wrong length instead adds one to
                    ' whatever value came in.
                    iErrorRow = 0

                    If Data(0) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row" & iline)
                        iErrorRow += 1
                    Else
                        CheckWidth(Data(0).ToString, 15, "AccountID", iline, boolChk)
                    End If

                    If Data(1) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("AccountName field blank in Row" & iline)
                        iErrorRow += 1
                    Else
                        CheckWidth(Data(1).ToString, 150, "AccountName", iline, boolChk)
                    End If

                    CheckWidth(Data(2).ToString, 20, "BranchID", iline, boolChk)
                    CheckWidth(Data(5).ToString, 50, "EmailID", iline, boolChk)
                    CheckWidth(Data(6).ToString, 200, "Residence Address", iline, boolChk)
                    CheckWidth(Data(7).ToString, 200, "Office Address", iline, boolChk)
                    CheckWidth(Data(8).ToString, 30, "OfficePhoneNo", iline, boolChk)
                    CheckWidth(Data(9).ToString, 30, "ResidentPhoneNo", iline, boolChk)

                    If Data(10) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Family ID field blank in Row" & iline)
                        iErrorRow += 1
                    Else
                        CheckWidth(Data(10).ToString, 12, "FamilyID", iline, boolChk)
                    End If

                    ' The comparison is exact, with no trimming and no case folding, so "nri" or
                    ' "NRI " is rejected.
                    If Data(16) <> "NRI" And Data(16) <> "NI" And Data(16) <> "I" And Data(16) <> "FN" Then
                        theFileUploadForm.lstValidationError.Items.Add("ClientType to be set to NRI/NI/I/FN in Row" & iline)
                        iErrorRow += 1
                    End If

                    If Trim(Data(17)) <> "" Then
                        CheckWidth(Data(17).ToString, 20, "BankAccountNumber", iline, boolChk)
                    End If

                    If Data(21) <> "A" And Data(21) <> "D" And Data(21) <> "S" And Data(21) <> "Q" Then
                        theFileUploadForm.lstValidationError.Items.Add("ClientStatus to be set to A/D/S/Q in Row" & iline)
                        iErrorRow += 1
                    End If

                    If Data(22) <> "" Then
                        If theFileUploadForm.chkPostFixBroker.Checked = True Then
                            ' With the postfix box checked, the trimmed category gets "-" and
                            ' BrokerCode appended before the lookup. For example, "Gold" with
                            ' BrokerCode "B1" is looked up as "Gold-B1".
                            If ArrCategory.Contains(Trim(Data(22)) & "-" & BrokerCode) = False Then
                                theFileUploadForm.lstValidationError.Items.Add(Trim(Data(22)) & "-" & BrokerCode & " Category doesn't exist. Category is Case Sensitive. , Row " & iline)
                                iErrorRow += 1
                            End If
                        Else
                            If ArrCategory.Contains(Trim(Data(22))) = False Then
                                theFileUploadForm.lstValidationError.Items.Add(Trim(Data(22)) & " Category doesn't exist. Category is Case Sensitive. , Row " & iline)
                                iErrorRow += 1
                            End If
                        End If

                    End If

                    If Data(23) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Dealer/User id field blank in Row" & iline)
                        iErrorRow += 1
                    End If

                    'Added for PMS: 29/August/2013
                    If Not (Data(24) = "Online-Sqroff" Or Data(24) = "Offline-Sqroff" Or Data(24) = "Online-NonSqroff" Or Data(24) = "Offline-NonSqroff") Then
                        theFileUploadForm.lstValidationError.Items.Add("ClientType-2 to be set to Online-Sqroff/Offline-Sqroff/Online-NonSqroff/Offline-NonSqroff in Row" & iline)
                        iErrorRow += 1
                    End If

                    If UBound(Data) >= 25 Then
                        CheckWidth(Data(25).ToString, 20, "DP Account Type", iline, boolChk)
                    End If



                    ' The depository is optional: a blank or whitespace-only value passes, but any
                    ' other text must be exactly NSDL or CDSL.
                    If UBound(Data) >= 26 Then
                        If Trim(Data(26)) <> "" Then
                            If Data(26) <> "NSDL" And Data(26) <> "CDSL" Then
                                theFileUploadForm.lstValidationError.Items.Add("Depository to be set to NSDL/CDSL in Row" & iline)
                                iErrorRow += 1
                            End If

                        End If

                    End If

                    If UBound(Data) >= 27 Then
                        CheckWidth(Data(27).ToString, 20, "Bank Account Number-2", iline, boolChk)
                    End If
                    If UBound(Data) >= 30 Then
                        CheckWidth(Data(30).ToString, 20, "Bank Account Number-3", iline, boolChk)
                    End If

                    If UBound(Data) >= 34 Then
                        If Trim(Data(34)) <> "" Then
                            'Code as sorted for products enabled for Equity,EquityDerivative,Commodity,Cash,MF,CI,Curency

                            Data2 = Split(Data(34), ",")


                            For i As Integer = 0 To UBound(Data2)
                                ' Array.BinarySearch gives a meaningful result only when
                                ' ProductList is sorted in default comparer order. A negative
                                ' index means the value was not found. Items are not trimmed, so
                                ' "Cash, MF" searches for " MF" with a leading space.
                                indexChd = System.Array.BinarySearch(ProductList, Data2(i))
                                If indexChd < 0 Then
                                    theFileUploadForm.lstValidationError.Items.Add("Product Enabled to be " & strProductList & " in Row" & iline)

                                    iErrorRow += 1
                                    ' Only the first unknown product is reported, and it adds a
                                    ' single error to the row.
                                    Exit For
                                End If

                            Next

                        End If
                    End If

                    If UBound(Data) >= 35 Then
                        If Trim(Data(35)) <> "" Then

                            Data2 = Split(Data(35), ",")

                            For i As Integer = 0 To UBound(Data2)
                                ' SegmentList must likewise be sorted for BinarySearch. As with
                                ' products, the first item not found produces one message and ends
                                ' the loop.
                                indexChd = System.Array.BinarySearch(SegmentList, Data2(i))
                                If indexChd < 0 Then

                                    theFileUploadForm.lstValidationError.Items.Add("Segments Enabled to be " & strSegmentList & " in Row" & iline)
                                    iErrorRow += 1
                                    Exit For
                                End If

                            Next
                        End If
                    End If

                    If UBound(Data) >= 37 Then
                        If Data(37) <> "" Then
                            ' Unlike the depository check, a value of only spaces is not treated
                            ' as blank here, so it fails this list.
                            If Data(37) <> "NSE" And Data(37) <> "BSE" And Data(37) <> "NCX" And Data(37) <> "CDS" And Data(37) <> "DGCX" And Data(37) <> "MFSS" And Data(37) <> "MCX" And Data(37) <> "MCXSX" And Data(37) <> "USE" And Data(37) <> "NSEL" Then
                                theFileUploadForm.lstValidationError.Items.Add("Exchange to be set to NSE/BSE/NCX/CDS/DGCX/MFSS/MCX/MCXSX/USE/NSEL if specified in Row" & iline)
                                iErrorRow += 1
                            End If

                        End If

                    End If

                    If UBound(Data) >= 38 Then
                        If Data(38) <> "" Then

                            If Data(38) <> "FO" And Data(38) <> "COM" And Data(38) <> "CASH" And Data(38) <> "MF" And Data(38) <> "CUR" And Data(38) <> "SPOT" Then
                                theFileUploadForm.lstValidationError.Items.Add("Segment to have values FO/COM/CASH/MF/CUR/SPOT if specified in Row" & iline)
                                iErrorRow += 1
                            End If

                        End If

                    End If

                    ' This second category field follows the same broker-postfix rule as field 22.
                    If UBound(Data) >= 39 Then
                        If Data(39) <> "" Then
                            If theFileUploadForm.chkPostFixBroker.Checked = True Then
                                If ArrCategory.Contains(Trim(Data(39)) & "-" & BrokerCode) = False Then
                                    theFileUploadForm.lstValidationError.Items.Add(Trim(Data(39)) & "-" & BrokerCode & " Category doesn't exist , Row " & iline)
                                    iErrorRow += 1
                                End If
                            Else
                                If ArrCategory.Contains(Trim(Data(39))) = False Then
                                    theFileUploadForm.lstValidationError.Items.Add(Trim(Data(39)) & " Category doesn't exist , Row " & iline)
                                    iErrorRow += 1
                                End If
                            End If

                        End If


                    End If

                    ' Every row that reached the field checks is counted here, whether or not it
                    ' had errors.
                    iDataRow += 1

                Else

                    theFileUploadForm.lstValidationError.Items.Add("No sufficient fields in row " & iline)
                    iErrorRow += 1
                End If
            End If

            ' A row with errors is counted here only when boolChk is false. With boolChk true, the
            ' per-field messages above are still added, but the row is neither counted in
            ' lValidateErrorCount nor echoed.
            If iErrorRow <> 0 Then
                If boolChk Then
                    'Do nothing
                Else
                    lValidateErrorCount += 1
                    ' The raw row text and a divider line follow that row's messages, so each
                    ' failed row appears as one block in the list.
                    theFileUploadForm.lstValidationError.Items.Add(strRow)
                    theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
                End If
            End If


        Catch ex As Exception
            ' Any exception shows its message, adds the row to lValidateErrorCount and returns
            ' before the error listing.
            MsgBox(ex.Message)
            iErrorRow = iErrorRow + 1
            lValidateErrorCount = lValidateErrorCount + 1
            Exit Function
        End Try

    End Function


End Module
