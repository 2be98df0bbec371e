' Validates uploaded holdings and collateral rows in the shared File_To_DataTable and posts every
' problem to the upload form's validation list. One routine handles the equity layout and one the
' NSEL layout. Each walks a sorted DataView, resets the shared iErrorRow counter per row and runs
' its field checks. It then resolves exchange codes or a contract token and writes them back into
' the row. Lookups are cached in locals keyed on the last symbol and series seen, so consecutive
' rows with the same keys reuse the previous result. Rows with no errors add to om_count, while
' failing rows are marked VALIDATE_ERROR in their first column and counted in lValidateErrorCount.
Imports System
Imports System.IO
Imports Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Security.Cryptography
Imports System.Diagnostics
Imports OmneVerse
Imports OmneStreamEngine
Imports System.Data.OleDb
Imports Microsoft.Office.Interop.Excel
Imports System.Data.SqlClient

Partial Module modGeneral

    ''' <summary>
    ''' Validates the equity layout, where column 19 holds the file row number and column 20 the row
    ''' text echoed after a rejection. No return value is set, so callers see results only through
    ''' the shared counters, the edited rows and the validation list.
    ''' </summary>
    Public Function CheckHoldingsCollateral_Dataset()
        ' Any exception shows its message and ends the loop, so rows after the failing one are
        ' left unvalidated in that call.
        Try

            Dim iNoOfRows As Integer
            Dim i As Integer
            Dim sRowNumber As String
            Dim NewDataView As DataView
            Dim dvRows() As DataRow

            ' These locals cache the last mapped NSE and MCX keys and their lookup results across
            ' loop iterations. They start as Nothing, which VB compares as equal to an empty
            ' string.
            Dim strNSECode_Mapping As String
            Dim strNSESeries_Mapping As String
            Dim strBSEScripCode_Mapping As String
            Dim strMCXSYMBOL_Mapping As String
            Dim strMCXSeries_Mapping As String
            Dim strBSE_Mapping As String
            Dim strMCX_Mapping As String
            Dim strMCXExchangeCode_Mapping As String


            Dim bCheckBSE As Boolean

            'Process only Not Rejected rows
            NewDataView = New DataView(File_To_DataTable, "", "Column2,Column3,Column14,Column15", DataViewRowState.CurrentRows)

            ' The sort order decides which rows are consecutive, which matters because the mapping
            ' cache below only reuses a lookup when a row's keys equal the previous row's.
            ' AllowEdit lets the loop write mapped codes and the VALIDATE_ERROR marker through the
            ' view into File_To_DataTable.
            NewDataView.AllowEdit = True
            iNoOfRows = File_To_DataTable.Rows.Count

            For i = 0 To NewDataView.Count - 1

                sRowNumber = CStr(NewDataView(i)(19))
                ' iErrorRow is shared module state, reset here so each row's count starts at zero.
                ' The checks below add one per failure, and the total decides rejection at the
                ' end.
                iErrorRow = 0

                If NewDataView(i)(0) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row " & sRowNumber)
                    iErrorRow += 1
                End If

                'If AccountID is matched by End User and two other fields are not matched then throw error
                If Val(NewDataView(i)(1)) = 0 And Trim(NewDataView(i)(2)) = "" And Trim(NewDataView(i)(14)) = "" Then
                    ' Reached only when the BSE scrip code in column 1 is zero or non-numeric (Val
                    ' gives 0 for text) and both the NSE and MCXSX symbols are blank, so at least
                    ' one instrument identifier is required.
                    theFileUploadForm.lstValidationError.Items.Add("BSE Scripcode and NSE, MCXSX symbol field blank in Row " & sRowNumber)
                    iErrorRow += 1
                End If

                If Trim(NewDataView(i)(2)) <> "" And Trim(NewDataView(i)(3)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("NSE Series field blank in Row " & sRowNumber)
                    iErrorRow += 1
                End If

                If NewDataView(i)(2) <> "" Then
                    ' The width limits passed to CheckWidth are 10 for the NSE symbol and 2 for
                    ' the series. The row number is converted with CInt, so column 19 must hold an
                    ' integer-convertible value.
                    CheckWidth(NewDataView(i)(2) & "", 10, "NSE Symbol", CInt(sRowNumber), False)
                End If

                If NewDataView(i)(3) <> "" Then
                    CheckWidth(NewDataView(i)(3) & "", 2, "NSE Series", CInt(sRowNumber), False)
                End If

                ' Quantity is mandatory. IsNumeric rejects blanks and text first, and only numeric
                ' values reach the negative check, so zero passes.
                If Not IsNumeric(NewDataView(i)(4)) Then
                    theFileUploadForm.lstValidationError.Items.Add("Quantity field should have a numeric value in Row " & sRowNumber)
                    iErrorRow += 1
                ElseIf Val(NewDataView(i)(4)) < 0 Then
                    theFileUploadForm.lstValidationError.Items.Add("Quantity field should be positive numeric value in Row " & sRowNumber)
                    iErrorRow += 1
                End If

                ' Val turns the cell into a number before comparing, so text such as 1.0 is
                ' accepted as 1, and a blank cell becomes 0.
                If Val(NewDataView(i)(5)) <> "0" And Val(NewDataView(i)(5)) <> "1" Then
                    theFileUploadForm.lstValidationError.Items.Add("Is Collateral is not set to 1 or 0 in Row " & sRowNumber)
                    iErrorRow += 1
                End If

                ' The evaluation method is compared as text with no Val or Trim, so the cell must
                ' be exactly 0, 1 or 2, and a padded value such as " 1" fails.
                If NewDataView(i)(6) <> "0" And NewDataView(i)(6) <> "1" And NewDataView(i)(6) <> "2" Then
                    theFileUploadForm.lstValidationError.Items.Add("EvaluationMethod is not set to 0/1/2 (0–CP,1-LTP,2-WC) in Row " & sRowNumber)
                    iErrorRow += 1
                End If

                ' Collateral quantity is optional, but when given it must be numeric, non-negative
                ' and not above the holdings quantity in column 4. For example, 100 against
                ' holdings of 100 passes, while 150 against 100 fails.
                If Trim(NewDataView(i)(7)) <> "" Then
                    If Not IsNumeric(NewDataView(i)(7)) Then
                        theFileUploadForm.lstValidationError.Items.Add("Collateral Quantity field should have a numeric value in Row " & sRowNumber)
                        iErrorRow += 1
                        'else if Collateral is Numeric then only do the below 
                    ElseIf Val(NewDataView(i)(7)) < 0 Then
                        theFileUploadForm.lstValidationError.Items.Add("Collateral Quantity field should be positive numeric value in Row " & sRowNumber)
                        iErrorRow += 1
                    ElseIf Val(NewDataView(i)(7)) > Val(NewDataView(i)(4)) Then
                        theFileUploadForm.lstValidationError.Items.Add("Collateral qty has to be less than Holdings qty in Row " & sRowNumber)
                        iErrorRow += 1
                        'End if of the check for collateral is a positive numeric value 
                    End If
                End If

                ' Haircut, closing price and the two withheld quantities are only checked for
                ' being numeric, so negative values pass. The two update quantities also reject
                ' negatives.
                If Trim(NewDataView(i)(8)) <> "" Then
                    If Not IsNumeric(NewDataView(i)(8)) Then
                        theFileUploadForm.lstValidationError.Items.Add("Haircut field should have a numeric value in Row " & sRowNumber)
                        iErrorRow += 1
                    End If
                End If

                'Update Qty 
                If Trim(NewDataView(i)(9)) <> "" Then
                    If Not IsNumeric(NewDataView(i)(9)) Then
                        theFileUploadForm.lstValidationError.Items.Add("Collateral Update Qty field should have a numeric value in Row " & sRowNumber)
                        iErrorRow += 1
                    ElseIf Val(NewDataView(i)(9)) < 0 Then
                        theFileUploadForm.lstValidationError.Items.Add("Collateral Update Qty field should be positive numeric value in Row " & sRowNumber)
                        iErrorRow += 1
                    End If
                End If

                'Update Holding Qty 
                If Trim(NewDataView(i)(10)) <> "" Then
                    If Not IsNumeric(NewDataView(i)(10)) Then
                        theFileUploadForm.lstValidationError.Items.Add("Holding Update Qty field should have a numeric value in Row " & sRowNumber)
                        iErrorRow += 1
                    ElseIf Val(NewDataView(i)(10)) < 0 Then
                        theFileUploadForm.lstValidationError.Items.Add("Holding Update Qty field should be positive numeric value in Row " & sRowNumber)
                        iErrorRow += 1
                    End If
                End If

                'Closing Price
                If Trim(NewDataView(i)(11)) <> "" Then
                    If Not IsNumeric(NewDataView(i)(11)) Then
                        theFileUploadForm.lstValidationError.Items.Add("Closing Price field should have a numeric value in Row " & sRowNumber)
                        iErrorRow += 1
                    End If
                End If

                'Withheld Holding Qty
                If Trim(NewDataView(i)(12)) <> "" Then
                    If Not IsNumeric(NewDataView(i)(12)) Then
                        theFileUploadForm.lstValidationError.Items.Add("Withheld Holding Qty field should have a numeric value in Row " & sRowNumber)
                        iErrorRow += 1
                    End If
                End If

                'Withheld Collateral Qty
                If Trim(NewDataView(i)(13)) <> "" Then
                    If Not IsNumeric(NewDataView(i)(13)) Then
                        theFileUploadForm.lstValidationError.Items.Add("Withheld Collateral Qty field should have a numeric value in Row " & sRowNumber)
                        iErrorRow += 1
                    End If
                End If


                ' MCXSX symbol and series must be supplied together: exactly one filled fails,
                ' while both or neither pass.
                If (Trim(NewDataView(i)(14)) <> "" And Trim(NewDataView(i)(15)) = "") Or (Trim(NewDataView(i)(14)) = "" And Trim(NewDataView(i)(15)) <> "") Then
                    theFileUploadForm.lstValidationError.Items.Add("MCXSX-EQ Symbol and Series both should have values in Row " & sRowNumber)
                    iErrorRow += 1
                End If


                'BSE Mapping and populating MCX Exchange code from Mapping
                If strNSECode_Mapping <> Trim(NewDataView(i)(2)) Or _
                   strNSESeries_Mapping <> Trim(NewDataView(i)(3)) Or _
                   strMCXSYMBOL_Mapping <> Trim(NewDataView(i)(14)) Or _
                   strMCXSeries_Mapping <> Trim(NewDataView(i)(15)) Then


                    ' Entered when any of the four trimmed keys differs from the cached ones, so a
                    ' run of rows sharing NSE symbol, series, MCXSX symbol and series calls
                    ' GetToken only on its first row.
                    bCheckBSE = False

                    'NSE - CM BSE
                    'Mapping and populating BSE Exchange code from Mapping
                    If Trim(NewDataView(i)(2)) <> "" And Trim(NewDataView(i)(3)) <> "" Then

                        strBSE_Mapping = ""
                        strNSECode_Mapping = Trim(NewDataView(i)(2))
                        strNSESeries_Mapping = Trim(NewDataView(i)(3))

                        ' GetToken with exchange NSE resolves the symbol and series to a BSE scrip
                        ' code. An empty result lists a mismatch message but does not add to
                        ' iErrorRow here; rejection is decided by the check on the BSE code
                        ' further down.
                        strBSEScripCode_Mapping = GetToken("NSE", Trim(NewDataView(i)(2)), Trim(NewDataView(i)(3)), "", "", 0, "", "", "", "", "", "")
                        If strBSEScripCode_Mapping = "" Then theFileUploadForm.lstValidationError.Items.Add("Mismatch with the nnf_security file uploaded " & NewDataView(i)(2) & "," & NewDataView(i)(3))

                    Else
                        ' Without both NSE keys, the NSE side of the cache and its result are
                        ' cleared, so the row carries no BSE mapping.
                        strNSECode_Mapping = ""
                        strNSESeries_Mapping = ""
                        strBSEScripCode_Mapping = ""
                        strBSE_Mapping = ""
                    End If

                    If Trim(NewDataView(i)(14)) <> "" And Trim(NewDataView(i)(15)) <> "" Then

                        strMCXSYMBOL_Mapping = Trim(NewDataView(i)(14))
                        strMCXSeries_Mapping = Trim(NewDataView(i)(15))

                        ' The same lookup is made for the MCXSX-EQ segment, giving the exchange
                        ' code that is later written to column 17.
                        strMCX_Mapping = GetToken("MCXSX-EQ", Trim(NewDataView(i)(14)), Trim(NewDataView(i)(15)), "", "", 0, "", "", "", "", "", "")

                    Else
                        strMCXSYMBOL_Mapping = ""
                        strMCXSeries_Mapping = ""
                        strMCX_Mapping = ""
                        strMCXExchangeCode_Mapping = ""
                    End If


                    ' strBSE_Mapping and strMCXExchangeCode_Mapping hold the values written to
                    ' columns 16 and 17, and they stay set for following rows whose keys match.
                    If Not strBSEScripCode_Mapping = "" Then
                        strBSE_Mapping = strBSEScripCode_Mapping
                    Else
                        strBSE_Mapping = ""
                    End If

                    If Not strMCX_Mapping = "" Then
                        strMCXExchangeCode_Mapping = strMCX_Mapping
                    Else
                        strMCXExchangeCode_Mapping = ""
                    End If

                    ' A row that already supplies a non-zero BSE scrip code in column 1 is
                    ' accepted without a mapping; otherwise at least one of the two lookups must
                    ' succeed.
                    If Val(NewDataView(i)(1)) = 0 Then
                        If (strBSEScripCode_Mapping = "") And (strMCX_Mapping = "") Then
                            theFileUploadForm.lstValidationError.Items.Add("Mismatch with the security file uploaded " & NewDataView(i)(2) & "," & NewDataView(i)(3))
                            iErrorRow += 1
                        End If
                    End If

                ElseIf strBSE_Mapping <> "" Or strMCXExchangeCode_Mapping <> "" Then

                    ' The keys match the previous row and that row produced a mapping, so the
                    ' cached lookup results are reused without calling GetToken again.
                    If strBSE_Mapping <> "" Then
                        strBSE_Mapping = strBSEScripCode_Mapping
                    End If

                    If strMCXExchangeCode_Mapping <> "" Then
                        strMCXExchangeCode_Mapping = strMCX_Mapping
                    End If

                Else


                    ' The keys match the previous row but nothing was mapped, so the row fails
                    ' only when it also lacks its own BSE scrip code. For example, a first row
                    ' with all four keys blank lands here because the Nothing cache compares equal
                    ' to blank.
                    If Trim(NewDataView(i)(1)) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Mismatch with the security file uploaded " & NewDataView(i)(2) & "," & NewDataView(i)(3))
                        iErrorRow += 1
                    End If
                End If


                ' Columns 16 and 17 are overwritten only when a mapping is held; otherwise the
                ' value loaded from the file is kept.
                If strBSE_Mapping <> "" Then
                    NewDataView(i)(16) = strBSE_Mapping
                End If

                If strMCXExchangeCode_Mapping <> "" Then
                    NewDataView(i)(17) = strMCXExchangeCode_Mapping
                End If

                If Trim(NewDataView(i)(21)) <> "" Then
                    ' Array.BinarySearch needs ProductList sorted under the default comparer. A
                    ' negative index means the trimmed product in column 21 (or column 22 below)
                    ' is not in the list, and strProductList is shown as the allowed choices.
                    Dim iProductEnabledIndex As Integer = Array.BinarySearch(ProductList, Trim(NewDataView(i)(21)))
                    If iProductEnabledIndex < 0 Then
                        theFileUploadForm.lstValidationError.Items.Add("Product Enabled to be " & strProductList & " in Row " & sRowNumber)
                        iErrorRow += 1
                    End If
                End If
                If Trim(NewDataView(i)(22)) <> "" Then
                    Dim iProductEnabledIndex2 As Integer = Array.BinarySearch(ProductList, Trim(NewDataView(i)(22)))
                    If iProductEnabledIndex2 < 0 Then
                        theFileUploadForm.lstValidationError.Items.Add("Target Product Enabled to be " & strProductList & " in Row " & sRowNumber)
                        iErrorRow += 1
                    End If
                End If

                ' om_count is shared and not reset in this routine, so it accumulates accepted
                ' rows.
                If iErrorRow = 0 Then
                    'successful rows
                    om_count += 1
                End If

                'Reject the entire rows
                If iErrorRow <> 0 Then
                    ' Clearing the cached keys makes the next row with non-blank keys repeat its
                    ' lookups instead of reusing this rejected row's results.
                    NewDataView(i)(0) = "VALIDATE_ERROR"

                    strNSECode_Mapping = ""
                    strNSESeries_Mapping = ""

                    strMCXSYMBOL_Mapping = ""
                    strMCXSeries_Mapping = ""

                    strBSE_Mapping = ""

                    lValidateErrorCount += 1
                    ' Column 20 is echoed after the row's messages, followed by a separator, so
                    ' each rejected row's messages are grouped with its source text.
                    theFileUploadForm.lstValidationError.Items.Add(NewDataView(i)(20))
                    theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
                End If
            Next i
        Catch excpError As Exception
            MsgBox(excpError.Message)
        End Try
    End Function

    ''' <summary>
    ''' Validates the NSEL layout, where column 11 holds the row number, column 12 the echoed row
    ''' text and column 9 receives the contract token. It uses the same row loop, shared counters
    ''' and rejection marking as the equity check.
    ''' </summary>
    Public Function CheckHoldingsCollateral_NSEL()
        Try

            Dim iNoOfRows As Integer
            Dim i As Integer
            Dim sRowNumber As String
            Dim NewDataView As DataView

            Dim strNSELCode_Mapping As String
            Dim strNSELSymbol_Mapping As String
            Dim strNSELToken As String
            Dim strNSELTokenForMapping As String
            Dim bCheckNSEL As Boolean
            Dim filteredRows() As DataRow

            'Process only Not Rejected rows
            NewDataView = New DataView(File_To_DataTable, "", "Column1,Column2", DataViewRowState.CurrentRows)

            ' Sorting on the two key columns keeps equal instrument and symbol pairs together, so
            ' the token cache below is hit more often.
            NewDataView.AllowEdit = True
            iNoOfRows = File_To_DataTable.Rows.Count

            For i = 0 To NewDataView.Count - 1

                sRowNumber = CStr(NewDataView(i)(11))
                iErrorRow = 0

                If NewDataView(i)(0) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row " & sRowNumber)
                    iErrorRow += 1
                End If

                ' This error fires only when both the instrument in column 1 and the symbol in
                ' column 2 are blank. A row with just one of them is caught later by the failed
                ' contract lookup.
                If Trim(NewDataView(i)(1)) = "" And Trim(NewDataView(i)(2)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("NSEL Symbol field blank in Row " & sRowNumber)
                    iErrorRow += 1
                End If

                ' Unlike the equity check, quantity here only has to be numeric, so negative
                ' values pass.
                If Not IsNumeric(NewDataView(i)(3)) Then
                    theFileUploadForm.lstValidationError.Items.Add("Quantity field should have a numeric value in Row " & sRowNumber)
                    iErrorRow += 1
                End If

                If Val(NewDataView(i)(4)) <> "0" And Val(NewDataView(i)(4)) <> "1" Then
                    theFileUploadForm.lstValidationError.Items.Add("Is Collateral is not set to 1 or 0 in Row " & sRowNumber)
                    iErrorRow += 1
                End If

                If NewDataView(i)(5) <> "0" And NewDataView(i)(5) <> "1" And NewDataView(i)(5) <> "2" Then
                    theFileUploadForm.lstValidationError.Items.Add("EvaluationMethod is not set to 0/1/2 (0–CP,1-LTP,2-WC) in Row " & sRowNumber)
                    iErrorRow += 1
                End If

                ' Collateral quantity is optional, but when given it must be numeric and must not
                ' exceed the holdings quantity in column 3.
                If Trim(NewDataView(i)(6)) <> "" Then
                    If Not IsNumeric(NewDataView(i)(6)) Then
                        theFileUploadForm.lstValidationError.Items.Add("Quantity field should have a numeric value in Row " & sRowNumber)
                        iErrorRow += 1
                    ElseIf Val(NewDataView(i)(6)) > Val(NewDataView(i)(3)) Then
                        theFileUploadForm.lstValidationError.Items.Add("Collateral qty has to be less than Holdings qty in Row " & sRowNumber)
                        iErrorRow += 1
                    End If
                End If

                If Trim(NewDataView(i)(7)) <> "" Then
                    If Not IsNumeric(NewDataView(i)(7)) Then
                        theFileUploadForm.lstValidationError.Items.Add("Haircut field should have a numeric value in Row " & sRowNumber)
                        iErrorRow += 1
                    End If
                End If

                If Trim(NewDataView(i)(8)) <> "" Then
                    If Not IsNumeric(NewDataView(i)(8)) Then
                        theFileUploadForm.lstValidationError.Items.Add("Closing Price field should have a numeric value in Row " & sRowNumber)
                        iErrorRow += 1
                    End If
                End If

                If strNSELCode_Mapping <> Trim(NewDataView(i)(1)) Or _
                    strNSELSymbol_Mapping <> Trim(NewDataView(i)(2)) Then

                    ' The token lookup runs only when the instrument or symbol differs from the
                    ' cached pair.
                    bCheckNSEL = False

                    'Mapping and populating NSEL contract token from Mapping
                    If Trim(NewDataView(i)(1)) <> "" And Trim(NewDataView(i)(2)) <> "" Then

                        strNSELCode_Mapping = Trim(NewDataView(i)(1))
                        strNSELSymbol_Mapping = Trim(NewDataView(i)(2))

                        strNSELToken = ""
                        ' Builds a DataTable.Select expression from the trimmed cells to filter
                        ' NSELContractTable by InstrumentName and Symbol, and takes the Token of
                        ' the first match when several rows qualify.
                        filteredRows = NSELContractTable.Select("InstrumentName='" & Trim(NewDataView(i)(1)) & " ' AND Symbol='" & Trim(NewDataView(i)(2)) & "'")

                        If filteredRows.Length > 0 Then
                            strNSELToken = filteredRows(0)("Token").ToString
                        End If

                    Else
                        strNSELCode_Mapping = ""
                        strNSELSymbol_Mapping = ""
                        strNSELToken = ""
                        strNSELTokenForMapping = ""
                    End If

                    ' strNSELTokenForMapping carries the last token found, and it is what gets
                    ' written to column 9.
                    If strNSELToken <> "" Then
                        strNSELTokenForMapping = strNSELToken
                    End If

                    ' A failed lookup counts as a row error and clears the cached pair, so the
                    ' next row with the same pair is looked up again rather than treated as a
                    ' cache hit.
                    If strNSELToken = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Mismatch with the NSEL contract file uploaded " & NewDataView(i)(1) & "," & NewDataView(i)(2))
                        iErrorRow += 1
                        strNSELCode_Mapping = ""
                        strNSELSymbol_Mapping = ""
                    End If
                End If

                ' Column 9 is written only when a token is held, so an empty cache leaves column 9
                ' as loaded.
                If strNSELTokenForMapping <> "" Then
                    NewDataView(i)(9) = strNSELTokenForMapping
                End If
                If iErrorRow = 0 Then
                    'successful rows
                    om_count += 1
                End If

                'Reject the entire rows
                If iErrorRow <> 0 Then
                    ' Rejection mirrors the equity check, except that the token cache is not
                    ' cleared here; it is cleared only on a failed lookup above.
                    NewDataView(i)(0) = "VALIDATE_ERROR"

                    lValidateErrorCount += 1
                    theFileUploadForm.lstValidationError.Items.Add(NewDataView(i)(12))
                    theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
                End If
            Next i
        Catch excpError As Exception
            MsgBox(excpError.Message)
        End Try
    End Function


End Module
