' Validates uploaded margin and security-limit data and writes each problem to the upload form's
' validation list. The three table checks walk every row of File_To_DataTable and reset iErrorRow
' for each row. A failed row gets its account column overwritten with "VALIDATE_ERROR" and adds
' one to lValidateErrorCount, while a passing row adds one to om_count. The two security-limit
' checks instead take one raw pipe-separated line with its line number and report through the
' caller's iErrorRow and the same lValidateErrorCount. Option Strict Off lets the code compare the
' Object cells returned by DataRow.Item directly with numbers and strings through late binding.
Option Strict Off
Option Explicit On

Imports System
Imports OmneStreamEngine
Imports Microsoft.Office.Interop
Imports OMDALPROD
Imports EXPANDERLib

Partial Module modGeneral


    ''' <summary>
    ''' Column 0 holds the account id, column 1 the notional cash, column 6 the row number used in
    ''' messages, and column 7 is shown under the reasons.
    ''' </summary>
    Function CheckIncrementalNotionalCash()
        ' The whole loop sits inside one Try, so an exception on any row shows its message and
        ' ends the loop; later rows are then neither checked nor counted, and the counters keep
        ' what they reached.
        Try

            Dim iRowCount As Integer
            Dim iCount As Integer
            Dim iError_Row As String

            iRowCount = File_To_DataTable.Rows.Count

            For iCount = 0 To iRowCount - 1
                ' iErrorRow, which is not the local iError_Row, is zeroed for every row so that
                ' each row's failures are counted on their own.
                iErrorRow = 0
                iError_Row = File_To_DataTable.Rows.Item(iCount).Item(6)

                If Trim(File_To_DataTable.Rows.Item(iCount).Item(0)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Account Id field is blank in Row " & iError_Row)
                    iErrorRow = iErrorRow + 1
                End If

                ' IsNumeric only tests the value, so blank or text fails, but there is no
                ' conversion or range check and negative amounts pass.
                If Not IsNumeric(File_To_DataTable.Rows.Item(iCount).Item(1)) Then

                    theFileUploadForm.lstValidationError.Items.Add("Notional Cash has to be numeric in Row " & iError_Row)
                    iErrorRow = iErrorRow + 1
                End If

                ' A rejected row stays in the table and only its account column is replaced by the
                ' marker, so anything reading the table afterwards has to test column 0 for it.
                If iErrorRow <> 0 Then
                    File_To_DataTable.Rows.Item(iCount).Item(0) = "VALIDATE_ERROR"

                    lValidateErrorCount = lValidateErrorCount + 1
                    theFileUploadForm.lstValidationError.Items.Add(File_To_DataTable.Rows.Item(iCount).Item(7))
                    theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
                Else
                    ' om_count counts rows that passed and is never reset in this function, so
                    ' repeated calls keep adding to it.
                    om_count = om_count + 1
                End If
            Next iCount

        Catch err As Exception
            MsgBox(err.Message)
        End Try


    End Function

    ''' <summary>
    ''' Uses the same row layout as above, plus optional exchange, segment and product in columns 2
    ''' to 4. The number in column 5 decides how many of these optional columns are checked, column
    ''' 6 labels the row in messages and column 7 is listed under the reasons.
    ''' </summary>
    Function CheckAdhocMargin()
        Try
            Dim iRowCount As Integer
            Dim iCount As Integer
            Dim iError_Row As String
            Dim iSearchResult As Integer
            iRowCount = File_To_DataTable.Rows.Count
            For iCount = 0 To iRowCount - 1
                iErrorRow = 0
                iError_Row = File_To_DataTable.Rows.Item(iCount).Item(6)
                If Trim(File_To_DataTable.Rows.Item(iCount).Item(0)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Account Id field is blank in Row " & iError_Row)
                    iErrorRow = iErrorRow + 1
                End If

                If Not IsNumeric(File_To_DataTable.Rows.Item(iCount).Item(1)) Then
                    theFileUploadForm.lstValidationError.Items.Add("Adhoc Margin has to be numeric in Row " & iError_Row)
                    iErrorRow = iErrorRow + 1
                End If
                ' Column 5 is compared as a number: 2 checks only the exchange, 3 adds the segment
                ' and 4 adds the product. For example, a count of 3 with exchange "NSE" and
                ' segment "EQ" gives one segment error, and the row is rejected.
                If File_To_DataTable.Rows.Item(iCount).Item(5) >= 2 Then
                    If Trim(File_To_DataTable.Rows.Item(iCount).Item(2)) <> "" Then
                        ' A blank exchange is accepted. Otherwise the value is compared untrimmed
                        ' and must equal one of the ten codes exactly, so " NSE" with a leading
                        ' space is rejected.
                        If (File_To_DataTable.Rows.Item(iCount).Item(2) <> "NSE" And File_To_DataTable.Rows.Item(iCount).Item(2) <> "BSE" And File_To_DataTable.Rows.Item(iCount).Item(2) <> "NCX" And File_To_DataTable.Rows.Item(iCount).Item(2) <> "CDS" And File_To_DataTable.Rows.Item(iCount).Item(2) <> "DGCX" And File_To_DataTable.Rows.Item(iCount).Item(2) <> "MFSS" And File_To_DataTable.Rows.Item(iCount).Item(2) <> "MCX" And File_To_DataTable.Rows.Item(iCount).Item(2) <> "MCXSX" And File_To_DataTable.Rows.Item(iCount).Item(2) <> "USE" And File_To_DataTable.Rows.Item(iCount).Item(2) <> "NSEL") Then
                            theFileUploadForm.lstValidationError.Items.Add("Exchange to be set to NSE/BSE/NCX/CDS/DGCX/MFSS/MCX/MCXSX/USE/NSEL if specified in Row" & iError_Row)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
                If File_To_DataTable.Rows.Item(iCount).Item(5) >= 3 Then
                    If Trim(File_To_DataTable.Rows.Item(iCount).Item(3)) <> "" Then
                        If (File_To_DataTable.Rows.Item(iCount).Item(3) <> "FO" And File_To_DataTable.Rows.Item(iCount).Item(3) <> "COM" And File_To_DataTable.Rows.Item(iCount).Item(3) <> "CASH" And File_To_DataTable.Rows.Item(iCount).Item(3) <> "MF" And File_To_DataTable.Rows.Item(iCount).Item(3) <> "CUR" And File_To_DataTable.Rows.Item(iCount).Item(3) <> "SPOT") Then
                            theFileUploadForm.lstValidationError.Items.Add("Segment to have values FO/COM/CASH/MF/CUR/SPOT if specified in Row" & iError_Row)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
                If File_To_DataTable.Rows.Item(iCount).Item(5) >= 4 Then

                    If Trim(File_To_DataTable.Rows.Item(iCount).Item(4)) <> "" Then
                        ' Array.BinarySearch only gives reliable answers when ProductList is
                        ' sorted under the default comparer. A negative result means the trimmed
                        ' product was not found.
                        iSearchResult = Array.BinarySearch(ProductList, Trim(File_To_DataTable.Rows.Item(iCount).Item(4)))
                        If iSearchResult < 0 Then
                            ' strProductList supplies the readable list of allowed products for
                            ' the message.
                            theFileUploadForm.lstValidationError.Items.Add("Product Enabled to be " & strProductList & " in Row " & iError_Row)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
                ' Any count above zero rejects the row, no matter how many checks failed, so
                ' lValidateErrorCount grows by one per row and not per reason.
                If iErrorRow <> 0 Then
                    File_To_DataTable.Rows.Item(iCount).Item(0) = "VALIDATE_ERROR"
                    lValidateErrorCount = lValidateErrorCount + 1
                    theFileUploadForm.lstValidationError.Items.Add(File_To_DataTable.Rows.Item(iCount).Item(7))
                    theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
                Else
                    om_count = om_count + 1
                End If
            Next iCount
        Catch err As Exception
            MsgBox(err.Message())
        End Try
    End Function


    ''' <summary>
    ''' Makes the same checks as CheckAdhocMargin, but every bookkeeping column sits one place
    ''' later. Column 5 becomes an RMS flag, column 6 the count of columns to check, column 7 the
    ''' row label and column 8 the text listed under the reasons.
    ''' </summary>
    Function CheckIncrementalAdhocMargin()
        Try
            Dim iRowCount As Integer
            Dim iCount As Integer
            Dim iError_Row As String
            Dim iSearchResult As Integer
            iRowCount = File_To_DataTable.Rows.Count
            For iCount = 0 To iRowCount - 1
                iErrorRow = 0
                ' Here the row label comes from column 7, not column 6, because column 6 now holds
                ' the count.
                iError_Row = File_To_DataTable.Rows.Item(iCount).Item(7)
                If Trim(File_To_DataTable.Rows.Item(iCount).Item(0)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Account Id field is blank in Row " & iError_Row)
                    iErrorRow = iErrorRow + 1
                End If

                If Not IsNumeric(File_To_DataTable.Rows.Item(iCount).Item(1)) Then
                    theFileUploadForm.lstValidationError.Items.Add("Adhoc Margin has to be numeric in Row " & iError_Row)
                    iErrorRow = iErrorRow + 1
                End If
                ' With a count of 5, all four optional columns are checked. For example, count 5
                ' with a blank exchange, segment "FO", no product and RMS flag "X" gives exactly
                ' one error, from the flag.
                If File_To_DataTable.Rows.Item(iCount).Item(6) >= 2 Then
                    If Trim(File_To_DataTable.Rows.Item(iCount).Item(2)) <> "" Then
                        If (File_To_DataTable.Rows.Item(iCount).Item(2) <> "NSE" And File_To_DataTable.Rows.Item(iCount).Item(2) <> "BSE" And File_To_DataTable.Rows.Item(iCount).Item(2) <> "NCX" And File_To_DataTable.Rows.Item(iCount).Item(2) <> "CDS" And File_To_DataTable.Rows.Item(iCount).Item(2) <> "DGCX" And File_To_DataTable.Rows.Item(iCount).Item(2) <> "MFSS" And File_To_DataTable.Rows.Item(iCount).Item(2) <> "MCX" And File_To_DataTable.Rows.Item(iCount).Item(2) <> "MCXSX" And File_To_DataTable.Rows.Item(iCount).Item(2) <> "USE" And File_To_DataTable.Rows.Item(iCount).Item(2) <> "NSEL") Then
                            theFileUploadForm.lstValidationError.Items.Add("Exchange to be set to NSE/BSE/NCX/CDS/DGCX/MFSS/MCX/MCXSX/USE/NSEL if specified in Row" & iError_Row)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
                If File_To_DataTable.Rows.Item(iCount).Item(6) >= 3 Then
                    If Trim(File_To_DataTable.Rows.Item(iCount).Item(3)) <> "" Then
                        If (File_To_DataTable.Rows.Item(iCount).Item(3) <> "FO" And File_To_DataTable.Rows.Item(iCount).Item(3) <> "COM" And File_To_DataTable.Rows.Item(iCount).Item(3) <> "CASH" And File_To_DataTable.Rows.Item(iCount).Item(3) <> "MF" And File_To_DataTable.Rows.Item(iCount).Item(3) <> "CUR" And File_To_DataTable.Rows.Item(iCount).Item(3) <> "SPOT") Then
                            theFileUploadForm.lstValidationError.Items.Add("Segment to have values FO/COM/CASH/MF/CUR/SPOT if specified in Row" & iError_Row)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
                If File_To_DataTable.Rows.Item(iCount).Item(6) >= 4 Then
                    If Trim(File_To_DataTable.Rows.Item(iCount).Item(4)) <> "" Then
                        iSearchResult = Array.BinarySearch(ProductList, Trim(File_To_DataTable.Rows.Item(iCount).Item(4)))
                        If iSearchResult < 0 Then
                            theFileUploadForm.lstValidationError.Items.Add("Product Enabled to be " & strProductList & " in Row " & iError_Row)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
                ' The RMS flag may be blank. Otherwise it must be exactly "Y" or "N", so a
                ' lowercase or padded value is rejected.
                If File_To_DataTable.Rows.Item(iCount).Item(6) >= 5 Then

                    If Trim(File_To_DataTable.Rows.Item(iCount).Item(5)) <> "" Then
                        If (File_To_DataTable.Rows.Item(iCount).Item(5) <> "Y" And File_To_DataTable.Rows.Item(iCount).Item(5) <> "N") Then
                            theFileUploadForm.lstValidationError.Items.Add("RMS Validation to be set to Y or N in Row " & iError_Row)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
                If iErrorRow <> 0 Then
                    File_To_DataTable.Rows.Item(iCount).Item(0) = "VALIDATE_ERROR"
                    lValidateErrorCount = lValidateErrorCount + 1
                    ' Column 8 holds the text shown under the reasons in this layout.
                    theFileUploadForm.lstValidationError.Items.Add(File_To_DataTable.Rows.Item(iCount).Item(8))
                    theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
                Else
                    om_count = om_count + 1
                End If
            Next iCount
        Catch err As Exception
            MsgBox(err.Message())
        End Try
    End Function

    ''' <summary>
    ''' Checks one raw NSE line split on '|'. The fields are account id, security limit, symbol and
    ''' series, followed by an optional category/client profile and an optional product. The caller
    ''' passes iErrorRow by reference, and it is not zeroed here, so a non-zero value on entry marks
    ''' this line as failed too. The function has no return value that carries a result.
    ''' </summary>
    Function CheckSecurityLimitsNSE(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        Try
            Dim iSearchResult As Integer

            ' An empty line skips every check; it is reported only when iErrorRow was already
            ' non-zero on entry.
            If strRow <> "" Then
                Dim asDetails() As String
                asDetails = Split(strRow, "|")

                ' A line without any '|' shows a message box, is counted as rejected in iErrorRow and
                ' lValidateErrorCount, and leaves.
                If UBound(asDetails) = 0 Then
                    MsgBox("Seperator has to be '|'")
                    iErrorRow = iErrorRow + 1
                    lValidateErrorCount = lValidateErrorCount + 1
                    Exit Function
                End If

                ' UBound of at least 3 means at least four fields. For example, "A1|500|INFY|EQ"
                ' has UBound 3 and is checked without a category or product, while "A1|500" has
                ' UBound 1 and gets the insufficient-fields message.
                If UBound(asDetails) >= 3 Then

                    If Trim(asDetails(0)) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Account Id field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If

                    If Not IsNumeric(asDetails(1)) Then
                        theFileUploadForm.lstValidationError.Items.Add("Security limit to be numeric in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                    If Trim(asDetails(2)) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Symbol field is blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                        ' The symbol is limited to 10 characters through CheckWidth. Its return
                        ' value is discarded, and the call does not change this function's
                        ' iErrorRow.
                        CheckWidth(Trim(asDetails(2)), 10, "Symbol", iline, False)
                    End If
                    If Trim(asDetails(3)) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Series field is blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                        CheckWidth(Trim(asDetails(3)), 2, "Series", iline, False)
                    End If
                    If UBound(asDetails) >= 4 Then
                        ' The category is width-checked even when blank, since there is no blank
                        ' test before this call.
                        CheckWidth(Trim(asDetails(4)), 20, "Category/Client profile", iline, False)
                    End If

                    ' The product is only looked up when the line has exactly six fields, so a
                    ' line with seven or more fields skips this check. A value of spaces passes
                    ' the blank test but is searched as an empty string after trimming.
                    If UBound(asDetails) = 5 Then
                        If asDetails(5) <> "" Then
                            iSearchResult = Array.BinarySearch(ProductList, Trim(asDetails(5)))
                            If iSearchResult < 0 Then
                                theFileUploadForm.lstValidationError.Items.Add("Product Enabled to be " & strProductList & " in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If
                Else

                    theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                    iErrorRow = iErrorRow + 1
                End If
            End If

            ' This summary also runs for the insufficient-fields case. The separator-error path
            ' leaves through Exit Function first, so that raw line is never added to the list.
            If iErrorRow <> 0 Then
                lValidateErrorCount = lValidateErrorCount + 1
                theFileUploadForm.lstValidationError.Items.Add(strRow)
                theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
            End If

        Catch err As Exception
            ' An exception counts as one more failure in both the caller's iErrorRow and
            ' lValidateErrorCount, so the caller sees the line as rejected.
            MsgBox(err.Message())
            iErrorRow = iErrorRow + 1
            lValidateErrorCount = lValidateErrorCount + 1
        End Try
    End Function

    ''' <summary>
    ''' Checks one raw BSE line split on '|'. The fields are account id, security limit and a
    ''' numeric scrip code in place of symbol and series, followed by an optional category/client
    ''' profile and an optional product. iErrorRow follows the same rules as in the NSE check.
    ''' </summary>
    Function CheckSecurityLimitsBSE(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        Try
            Dim iSearchResult As Integer

            If strRow <> "" Then
                Dim asDetails() As String
                asDetails = Split(strRow, "|")

                If UBound(asDetails) = 0 Then
                    MsgBox("Seperator has to be '|'")
                    iErrorRow = iErrorRow + 1
                    lValidateErrorCount = lValidateErrorCount + 1
                    Exit Function
                End If

                ' UBound of at least 2 means at least three fields. For example, "A1|500|500325"
                ' is fully checked with no category or product.
                If UBound(asDetails) >= 2 Then

                    If Trim(asDetails(0)) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Account Id field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If

                    If Not IsNumeric(asDetails(1)) Then
                        theFileUploadForm.lstValidationError.Items.Add("Security limit to be numeric in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                    ' The scrip code must be numeric, so text such as "RELI" fails, and there is
                    ' no width or range check on it.
                    If Not IsNumeric(asDetails(2)) Then
                        theFileUploadForm.lstValidationError.Items.Add("Scripcode value has to be numeric in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If

                    If UBound(asDetails) >= 3 Then
                        CheckWidth(Trim(asDetails(3)), 20, "Category/Client profile", iline, False)
                    End If
                    ' The product is only looked up when there are exactly five fields, and the
                    ' lookup has the same sorted-ProductList requirement as in the table checks.
                    If UBound(asDetails) = 4 Then
                        If asDetails(4) <> "" Then
                            iSearchResult = Array.BinarySearch(ProductList, Trim(asDetails(4)))
                            If iSearchResult < 0 Then
                                theFileUploadForm.lstValidationError.Items.Add("Product Enabled to be " & strProductList & " in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If
                Else
                    theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                    iErrorRow = iErrorRow + 1
                End If
            End If

            ' The raw line and a divider are listed once, below whatever reasons this call and any
            ' earlier call added.
            If iErrorRow <> 0 Then
                lValidateErrorCount = lValidateErrorCount + 1
                theFileUploadForm.lstValidationError.Items.Add(strRow)
                theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
            End If

        Catch err As Exception
            MsgBox(err.Message())
            iErrorRow = iErrorRow + 1
            lValidateErrorCount = lValidateErrorCount + 1
        End Try
    End Function

End Module
