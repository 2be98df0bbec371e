' Validates rows of the shared File_To_DataTable for four kinds of upload: pay-in amounts, fund
' lien uploads, lien deletions and available-margin rows. Each function walks every row and
' appends one message to theFileUploadForm.lstValidationError for each rule the row breaks. A
' failing row has its column 0 overwritten with "VALIDATE_ERROR", bumps lValidateErrorCount, and
' has its text column listed under a dashed separator; a passing row bumps om_count instead.
' iDataRow, lValidateErrorCount and om_count are only incremented here and never reset, so their
' totals add up across calls.
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports OmneStreamEngine
Imports OmneVerse
Imports nest_file_uploader.nsNest_Net.modConst
Imports nest_file_uploader.nsNest_Net.modDataset
Imports nest_file_uploader.nsNest_Net.modLegacy_Code
Imports nest_file_uploader.nsNest_Net.modDatabase
Imports nest_file_uploader.nsNest_Net.modFunctions
Partial Module modGeneral
    ''' <summary>
    ''' Checks pay-in rows with the account id in column 0, the amount in column 1, optional
    ''' exchange, segment and product in columns 2 to 4, a gating number in column 5, a row label in
    ''' column 6, and in column 7 the text listed under a failed row. The account id and amount are
    ''' always checked, while the optional columns are checked only when column 5 reaches their
    ''' index and they are non-blank. The function returns no value; its results are the list
    ''' entries, the row marker and the counters.
    ''' </summary>
    Function chkPayInAmount()
        Try

            Dim rowcount As Integer
            rowcount = File_To_DataTable.Rows.Count
            Dim counter As Integer
            Dim strrowno, found As String
            For counter = 0 To (rowcount - 1)
                ' iErrorRow is module-level state, so it must be zeroed for each row; otherwise
                ' one failing row would make every later row fail too.
                iErrorRow = 0
                ' Column 6 is used only as the label in messages, so a value of 12 gives
                ' "AccountId field blank in Row 12".
                strrowno = File_To_DataTable.Rows(counter).Item(6)
                If File_To_DataTable.Rows(counter).Item(0) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row " & strrowno)
                    iErrorRow = iErrorRow + 1
                End If
                If Not IsNumeric(File_To_DataTable.Rows(counter).Item(1)) Then
                    theFileUploadForm.lstValidationError.Items.Add("Amount to be Numeric in Row " & strrowno)
                    iErrorRow = iErrorRow + 1
                End If
                ' Column 5 gates the optional checks: a value of 3 checks the exchange and segment
                ' but not the product, and a value of 1 skips all three. A blank optional column
                ' passes whatever the gate.
                If File_To_DataTable.Rows(counter).Item(5) >= 2 Then
                    If File_To_DataTable.Rows(counter).Item(2) <> "" Then
                        ' The exchange is compared untrimmed against each allowed code, so a value
                        ' with a trailing space, such as "NSE ", fails.
                        If File_To_DataTable.Rows(counter).Item(2) <> "NSE" And File_To_DataTable.Rows(counter).Item(2) <> "BSE" And File_To_DataTable.Rows(counter).Item(2) <> "NCX" And File_To_DataTable.Rows(counter).Item(2) <> "CDS" And File_To_DataTable.Rows(counter).Item(2) <> "DGCX" And File_To_DataTable.Rows(counter).Item(2) <> "MFSS" And File_To_DataTable.Rows(counter).Item(2) <> "MCX" And File_To_DataTable.Rows(counter).Item(2) <> "MCXSX" And File_To_DataTable.Rows(counter).Item(2) <> "USE" And File_To_DataTable.Rows(counter).Item(2) <> "NSEL" And File_To_DataTable.Rows(counter).Item(2) <> "ICEX" Then
                            theFileUploadForm.lstValidationError.Items.Add("Exchange to be set to NSE/BSE/NCX/CDS/DGCX/MFSS/MCX/MCXSX/USE/NESL/ICEX if specified in Row " & strrowno)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
                If File_To_DataTable.Rows(counter).Item(5) >= 3 Then
                    If File_To_DataTable.Rows(counter).Item(3) <> "" Then
                        If File_To_DataTable.Rows(counter).Item(3) <> "FO" And File_To_DataTable.Rows(counter).Item(3) <> "COM" And File_To_DataTable.Rows(counter).Item(3) <> "CASH" And File_To_DataTable.Rows(counter).Item(3) <> "MF" And File_To_DataTable.Rows(counter).Item(3) <> "CUR" And File_To_DataTable.Rows(counter).Item(3) <> "SPOT" And File_To_DataTable.Rows(counter).Item(3) <> "SLBM" Then
                            theFileUploadForm.lstValidationError.Items.Add("Segment to have values FO/COM/CASH/MF/CUR/SPOT/SLBM if specified in Row " & strrowno)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
                If File_To_DataTable.Rows(counter).Item(5) >= 4 Then
                    If File_To_DataTable.Rows(counter).Item(4) <> "" Then
                        ' Array.BinarySearch returns a negative number when the trimmed product is
                        ' absent. It gives correct answers only if ProductList is sorted in the
                        ' order its default comparer uses. The product is trimmed here, but the
                        ' exchange and segment values above are not.
                        found = Array.BinarySearch(ProductList, Trim(File_To_DataTable.Rows(counter).Item(4)))
                        If found < 0 Then
                            theFileUploadForm.lstValidationError.Items.Add("Product Enabled to be " & strProductList & " in Row " & strrowno)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
                ' Every examined row is counted here, whether it passes or fails.
                iDataRow = iDataRow + 1

                If iErrorRow <> 0 Then
                    ' The account id in column 0 is lost and replaced by the marker; the row stays
                    ' in the table, so the marker is what tells a rejected row apart afterwards.
                    File_To_DataTable.Rows(counter).Item(0) = "VALIDATE_ERROR"
                    lValidateErrorCount = lValidateErrorCount + 1
                    theFileUploadForm.lstValidationError.Items.Add(File_To_DataTable.Rows(counter).Item(7))
                    theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
                Else
                    om_count = om_count + 1
                End If
            Next
        Catch ex As Exception
            ' Any exception shows its message and abandons the remaining rows, leaving the
            ' counters and markers as far as the loop got.
            MsgBox(ex.Message)
        End Try
    End Function
''' <summary>
''' Checks fund lien bank rows with the account id in column 1, lien funds in column 2 and a date in
''' column 3. Further fields in columns 4 to 9 are gated by the number in column 10, column 11 is
''' the row label, and column 12 is the text listed under a failed row. Column 0 holds no checked
''' field and only receives the marker.
''' </summary>
Function FundLienUploadBank()
        Try
            Dim rowcount As Integer
            rowcount = File_To_DataTable.Rows.Count
            Dim counter As Integer
            Dim strrowno As String
            For counter = 0 To (rowcount - 1)
                iErrorRow = 0
                strrowno = File_To_DataTable.Rows(counter).Item(11)
                If File_To_DataTable.Rows(counter).Item(1) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row " & strrowno)
                    iErrorRow = iErrorRow + 1
                End If
                If Not IsNumeric(File_To_DataTable.Rows(counter).Item(2)) Then
                    theFileUploadForm.lstValidationError.Items.Add("LienFunds to be Numeric in Row " & strrowno)
                    iErrorRow = iErrorRow + 1
                End If
                ' The date must split on "-" into exactly three pieces (UBound 2) before yyyymmdd
                ' is asked to confirm it. A value with a single dash gives UBound 1 and is
                ' rejected without calling yyyymmdd, with the same message.
                Dim arrSplit() As String = Split(File_To_DataTable.Rows(counter).Item(3), "-")
                If UBound(arrSplit) = 2 Then
                    If yyyymmdd(Trim(File_To_DataTable.Rows(counter).Item(3))) = False Then
                        theFileUploadForm.lstValidationError.Items.Add("Date format has to be YYYY-MM-DD in Row" & strrowno)
                        iErrorRow = iErrorRow + 1
                    End If
                Else
                    theFileUploadForm.lstValidationError.Items.Add("Date format has to be YYYY-MM-DD in Row" & strrowno)
                    iErrorRow = iErrorRow + 1
                End If

                ' Unlike the pay-in checks, each gated field here is mandatory once column 10
                ' reaches its index. For example, a value of 5 requires the block number and block
                ' reference but leaves the segment, bank account and both expiry fields unchecked.
                If File_To_DataTable.Rows(counter).Item(10) >= 4 Then
                    If File_To_DataTable.Rows(counter).Item(4) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Block No. field blank in Row " & strrowno)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
                If File_To_DataTable.Rows(counter).Item(10) >= 5 Then
                    If File_To_DataTable.Rows(counter).Item(5) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Block Reference No field blank in Row " & strrowno)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
                If File_To_DataTable.Rows(counter).Item(10) >= 6 Then
                    ' When the segment value is a key of dict, the row's cell is replaced by
                    ' dict's value before the check, so the table keeps the translated value.
                    ' Values that are not keys are checked unchanged.
                    If dict.ContainsKey(File_To_DataTable.Rows(counter).Item(6)) Then
                        File_To_DataTable.Rows(counter).Item(6) = dict(File_To_DataTable.Rows(counter).Item(6))
                    End If
                    ' With column 10 at 6 or more, a blank segment fails here because blank is not
                    ' among the four allowed values.
                    If File_To_DataTable.Rows(counter).Item(6) <> "CASH" And File_To_DataTable.Rows(counter).Item(6) <> "CUR" And File_To_DataTable.Rows(counter).Item(6) <> "FO" And File_To_DataTable.Rows(counter).Item(6) <> "MTF" Then
                        theFileUploadForm.lstValidationError.Items.Add("Segment Account to be set to CASH/CUR/FO/MTF in Row " & strrowno)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
                If File_To_DataTable.Rows(counter).Item(10) >= 7 Then
                    If File_To_DataTable.Rows(counter).Item(7) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Customers Bank Account Number field blank in Row " & strrowno)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
                If File_To_DataTable.Rows(counter).Item(10) >= 8 Then
                    If File_To_DataTable.Rows(counter).Item(8) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Expirydate field blank in Row " & strrowno)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
                If File_To_DataTable.Rows(counter).Item(10) >= 9 Then
                    If File_To_DataTable.Rows(counter).Item(9) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("BlockExpiry date field blank in Row " & strrowno)
                        iErrorRow = iErrorRow + 1
                    End If
                End If

                iDataRow = iDataRow + 1

                ' iErrorRow only decides pass or fail, so a row breaking several rules still
                ' counts once in lValidateErrorCount.
                If iErrorRow <> 0 Then
                    File_To_DataTable.Rows(counter).Item(0) = "VALIDATE_ERROR"
                    lValidateErrorCount = lValidateErrorCount + 1
                    theFileUploadForm.lstValidationError.Items.Add(File_To_DataTable.Rows(counter).Item(12))
                    theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
                Else
                    om_count = om_count + 1
                End If

            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

''' <summary>
''' Checks lien deletion rows with the same roles as FundLienUploadBank for columns 1, 2, 11 and 12.
''' Here the segment sits in column 3, is always checked whatever the other columns hold, is not
''' passed through dict, and fails when blank.
''' </summary>
Function DeleteLien()
        Try

            Dim rowcount As Integer
            rowcount = File_To_DataTable.Rows.Count
            Dim counter As Integer
            Dim strrowno As String
            For counter = 0 To (rowcount - 1)
                iErrorRow = 0
                strrowno = File_To_DataTable.Rows(counter).Item(11)
                If File_To_DataTable.Rows(counter).Item(1) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row " & strrowno)
                    iErrorRow = iErrorRow + 1
                End If
                If Not IsNumeric(File_To_DataTable.Rows(counter).Item(2)) Then
                    theFileUploadForm.lstValidationError.Items.Add("LienFunds to be Numeric in Row " & strrowno)
                    iErrorRow = iErrorRow + 1
                End If

                If File_To_DataTable.Rows(counter).Item(3) <> "CASH" And File_To_DataTable.Rows(counter).Item(3) <> "CUR" And File_To_DataTable.Rows(counter).Item(3) <> "FO" And File_To_DataTable.Rows(counter).Item(3) <> "MTF" Then
                    theFileUploadForm.lstValidationError.Items.Add("Segment Account to be set to CASH/CUR/FO/MTF in Row " & strrowno)
                    iErrorRow = iErrorRow + 1
                End If
                iDataRow = iDataRow + 1

                If iErrorRow <> 0 Then
                    File_To_DataTable.Rows(counter).Item(0) = "VALIDATE_ERROR"
                    lValidateErrorCount = lValidateErrorCount + 1
                    theFileUploadForm.lstValidationError.Items.Add(File_To_DataTable.Rows(counter).Item(12))
                    theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
                Else
                    om_count = om_count + 1
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies the same checks as chkPayInAmount on the same column layout, except that the column
    ''' 0 blank check depends on strType. "AccountId" and "UserId" select the wording of the
    ''' message, and any other value skips the column 0 check entirely, so such a row can pass with
    ''' a blank column 0.
    ''' </summary>
    Function CheckAvailableMargin_Dataset(ByVal strType As String)
        Try

            Dim rowcount As Integer
            rowcount = File_To_DataTable.Rows.Count
            Dim counter As Integer
            Dim strrowno, found As String
            For counter = 0 To (rowcount - 1)
                iErrorRow = 0
                strrowno = File_To_DataTable.Rows(counter).Item(6)
                If strType = "AccountId" Then
                    If File_To_DataTable.Rows(counter).Item(0) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row " & strrowno)
                        iErrorRow = iErrorRow + 1
                    Else
                    End If
                ElseIf strType = "UserId" Then
                    If File_To_DataTable.Rows(counter).Item(0) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("UserId field blank in Row " & strrowno)
                        iErrorRow = iErrorRow + 1
                    Else
                    End If
                End If
                If Not IsNumeric(File_To_DataTable.Rows(counter).Item(1)) Then
                    theFileUploadForm.lstValidationError.Items.Add("Amount to be Numeric in Row " & strrowno)
                    iErrorRow = iErrorRow + 1
                End If
                ' Column 5 gates the exchange, segment and product checks exactly as in
                ' chkPayInAmount, and a blank optional field passes.
                If File_To_DataTable.Rows(counter).Item(5) >= 2 Then
                    If File_To_DataTable.Rows(counter).Item(2) <> "" Then
                        If File_To_DataTable.Rows(counter).Item(2) <> "NSE" And File_To_DataTable.Rows(counter).Item(2) <> "BSE" And File_To_DataTable.Rows(counter).Item(2) <> "NCX" And File_To_DataTable.Rows(counter).Item(2) <> "CDS" And File_To_DataTable.Rows(counter).Item(2) <> "DGCX" And File_To_DataTable.Rows(counter).Item(2) <> "MFSS" And File_To_DataTable.Rows(counter).Item(2) <> "MCX" And File_To_DataTable.Rows(counter).Item(2) <> "MCXSX" And File_To_DataTable.Rows(counter).Item(2) <> "USE" And File_To_DataTable.Rows(counter).Item(2) <> "NSEL" And File_To_DataTable.Rows(counter).Item(2) <> "ICEX" Then
                            theFileUploadForm.lstValidationError.Items.Add("Exchange to be set to NSE/BSE/NCX/CDS/DGCX/MFSS/MCX/MCXSX/USE/NESL/ICEX if specified in Row " & strrowno)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
                If File_To_DataTable.Rows(counter).Item(5) >= 3 Then
                    If File_To_DataTable.Rows(counter).Item(3) <> "" Then
                        If File_To_DataTable.Rows(counter).Item(3) <> "FO" And File_To_DataTable.Rows(counter).Item(3) <> "COM" And File_To_DataTable.Rows(counter).Item(3) <> "CASH" And File_To_DataTable.Rows(counter).Item(3) <> "MF" And File_To_DataTable.Rows(counter).Item(3) <> "CUR" And File_To_DataTable.Rows(counter).Item(3) <> "SPOT" And File_To_DataTable.Rows(counter).Item(3) <> "SLBM" Then
                            theFileUploadForm.lstValidationError.Items.Add("Segment to have values FO/COM/CASH/MF/CUR/SPOT/SLBM if specified in Row " & strrowno)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
                If File_To_DataTable.Rows(counter).Item(5) >= 4 Then
                    If File_To_DataTable.Rows(counter).Item(4) <> "" Then
                        ' As in chkPayInAmount, this lookup relies on ProductList being sorted,
                        ' and strProductList is only the text shown in the message, not what is
                        ' searched.
                        found = Array.BinarySearch(ProductList, Trim(File_To_DataTable.Rows(counter).Item(4)))
                        If found < 0 Then
                            theFileUploadForm.lstValidationError.Items.Add("Product Enabled to be " & strProductList & " in Row " & strrowno)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
                iDataRow = iDataRow + 1

                If iErrorRow <> 0 Then
                    ' The marker replaces the account or user id in column 0, and column 7
                    ' supplies the text listed under the row's messages.
                    File_To_DataTable.Rows(counter).Item(0) = "VALIDATE_ERROR"
                    lValidateErrorCount = lValidateErrorCount + 1
                    theFileUploadForm.lstValidationError.Items.Add(File_To_DataTable.Rows(counter).Item(7))
                    theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
                Else
                    om_count = om_count + 1
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function
End Module
