' Validates single pipe-separated rows of restricted scrip basket upload files, with one function
' for each file layout: basket assignments, NSE symbol lists, BSE scrip codes, and instrument rows
' with expiry, strike and option type. Each function splits the row on '|' and checks the field
' count, blank fields, widths through CheckWidth and fixed value lists. For each failure it writes
' a message to theFileUploadForm.lstValidationError and increments the caller's ByRef iErrorRow.
' When iErrorRow is non-zero at the end, the function increments the shared lValidateErrorCount
' once and echoes the raw row and a dashed separator line. No function sets a return value, so
' callers learn the outcome only through those counters and the list.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports Microsoft.Office.Interop.Excel

Imports nest_file_uploader.nsNest_ExpLib

Partial Module modGeneral




    ''' <summary>
    ''' Validates a basket-assignment row; for example 'B1|nse_cm||Cat1' has UBound 3, skips the
    ''' blank product and checks one category.
    ''' </summary>
    Public Function CheckAssignScripBaskets(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        'Checks the Basket Name
        'The Exchange
        'Products
        'Categories can update
        Try
            If strRow <> "" Then
                Dim i As Integer

                Dim strLine() As String
                strLine = Split(strRow, "|")
                ' Split returns a single element when the row has no '|', so UBound 0 means a
                ' wrong separator. Such a row is counted as an error, so it is added to the error
                ' list and to lValidateErrorCount.
                If UBound(strLine) = 0 Then
                    MsgBox("Seperator has to be '|'")
                    iErrorRow = iErrorRow + 1
                Else
                    ' At least four fields are required: name, exchange, product, and then
                    ' categories from index 3 onward, so 'B1|nse_cm|P' (UBound 2) gets the
                    ' insufficient-fields message.
                    If UBound(strLine) >= 3 Then
                        If Trim(strLine(0)) = "" Then
                            theFileUploadForm.lstValidationError.Items.Add("Basket Name field is blank in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        Else
                            CheckWidth(Trim(strLine(0)) & "", 20, "Basket Name", iline, False)
                        End If

                        ' The exchange code is compared exactly and without trimming, so a listed
                        ' code with different case or surrounding spaces fails.
                        If strLine(1) <> "nse_cm" And strLine(1) <> "bse_cm" And _
                        strLine(1) <> "nse_fo" And strLine(1) <> "ncx_fo" And _
                        strLine(1) <> "mcx_fo" And strLine(1) <> "mcx_fo" And strLine(1) <> "nsel_sm" And _
                        strLine(1) <> "nse_ipo" And strLine(1) <> "bse_ipo" And strLine(1) <> "nse_com" And strLine(1) <> "bse_com" _
                        And strLine(1) <> "bcs_fo" And strLine(1) <> "bse_fo" And strLine(1) <> "cde_fo" Then
                            theFileUploadForm.lstValidationError.Items.Add("Exchange field to be set to nse_cm/bse_cm/nse_fo/ncx_fo/mcx_fo/nsel_sm/nse_ipo/bse_ipo/nse_com/bse_com/bcs_fo/bse_fo/cde_fo in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                        'u can leave it blank
                        'a parameter no 31
                        If Trim(strLine(2)) <> "" Then
                            Dim l As Integer
                            ' Array.BinarySearch finds entries reliably only when ProductList is
                            ' sorted in default comparer order; a negative result means the
                            ' trimmed product is absent, and the message shows strProductList as
                            ' the allowed set.
                            l = Array.BinarySearch(ProductList, Trim(strLine(2)))
                            If l < 0 Then
                                theFileUploadForm.lstValidationError.Items.Add("Product Enabled to be " & strProductList & " in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                        ' This repeats the outer UBound >= 3 condition, so the loop always runs
                        ' here and treats every trailing field as a category; each blank category
                        ' adds its own error.
                        If UBound(strLine) >= 3 Then
                            For i = 3 To UBound(strLine)
                                If Trim(strLine(i)) = "" Then
                                    theFileUploadForm.lstValidationError.Items.Add("Category Name field is blank in Row" & iline)
                                    iErrorRow = iErrorRow + 1
                                Else
                                    CheckWidth(Trim(strLine(i)) & "", 32, "Category Name", iline, False)
                                End If
                            Next i
                        End If
                    Else
                        theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
            End If
            ' The tail tests the caller's running total, so a count that is already non-zero on
            ' entry still logs this row and increments lValidateErrorCount, even for an empty row.
            If iErrorRow <> 0 Then
                lValidateErrorCount = lValidateErrorCount + 1
                theFileUploadForm.lstValidationError.Items.Add(strRow)
                theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
            End If

        Catch ex As Exception
            ' Unlike the other functions in this module, this handler only shows the message and
            ' leaves both counters unchanged.
            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Validates a two-field Symbol|Series row, for example 'ABC|EQ' (UBound 1), checking Symbol
    ''' against width 10 and Series against width 2.
    ''' </summary>
    Public Function CheckNSERestricteScripBasket(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        'Checks the Scripcode Value
        Try
            If strRow <> "" Then
                Dim strLine() As String
                strLine = Split(strRow, "|")
                ' A row without '|' updates both counters directly and then leaves before the tail
                ' block, so the row text is not added to the error list.
                If UBound(strLine) = 0 Then
                    MsgBox("Seperator has to be '|'")
                    iErrorRow = iErrorRow + 1
                    lValidateErrorCount = lValidateErrorCount + 1
                    Exit Function
                End If
                ' Only exactly two fields are accepted; a row with three or more fields also gets
                ' the insufficient-fields message.
                If UBound(strLine) = 1 Then
                    'Working with | seperator
                    If Trim(strLine(0)) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Symbol field is blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                        CheckWidth(Trim(strLine(0)) & "", 10, "Symbol", iline, False)
                    End If
                    If Trim(strLine(1)) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Series field is blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                        CheckWidth(Trim(strLine(1)) & "", 2, "Series", iline, False)
                    End If

                Else
                    theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                    iErrorRow = iErrorRow + 1
                End If
            End If
            If iErrorRow <> 0 Then
                lValidateErrorCount = lValidateErrorCount + 1
                theFileUploadForm.lstValidationError.Items.Add(strRow)
                theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            ' An exception counts the row as failed in both counters because the tail block may
            ' not have run.
            iErrorRow = iErrorRow + 1
            lValidateErrorCount = lValidateErrorCount + 1
        End Try
    End Function
    ''' <summary>
    ''' Validates a row holding one scrip code and no separator: '12345' passes, 'A1' fails
    ''' IsNumeric, and '12345|X' (UBound 1) is reported as having insufficient fields.
    ''' </summary>
    Public Function CheckBSERestricteScripBasket(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        'Checks the Scripcode Value
        Try
            If strRow <> "" Then
                Dim strLine() As String
                strLine = Split(strRow, "|")
                If UBound(strLine) = 0 Then
                    ' IsNumeric accepts any string Visual Basic can convert to a number, so values
                    ' such as '1.5' also pass; the field is neither trimmed nor width-checked.
                    If IsNumeric(strLine(0)) = False Then
                        theFileUploadForm.lstValidationError.Items.Add("Scripcode value has to be numeric in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                Else
                    theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                    iErrorRow = iErrorRow + 1
                End If
            End If
            If iErrorRow <> 0 Then
                lValidateErrorCount = lValidateErrorCount + 1
                theFileUploadForm.lstValidationError.Items.Add(strRow)
                theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            iErrorRow = iErrorRow + 1
            lValidateErrorCount = lValidateErrorCount + 1
        End Try
    End Function
    ''' <summary>
    ''' Validates instrument rows in one of two layouts, chosen by the text of the form's
    ''' cboOptions: two fields for the NSEL basket, or five to six fields otherwise.
    ''' </summary>
    Public Function CheckNFORestricteScripBasket(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        'checks NSE FO 
        'Instrument Name|Symbol|Expiry Date|StrikePrice|OptionType|Exchange

        Try
            If strRow <> "" Then
                Dim strLine() As String
                strLine = Split(strRow, "|")

                'if nsel
                If theFileUploadForm.cboOptions.Text = "NSEL Restricted Scrip Basket" Then
                    If UBound(strLine) = 1 Then
                        'Working with | seperator
                        If strLine(0) = "" Then
                            theFileUploadForm.lstValidationError.Items.Add("Instrument Name field blank in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        Else
                            CheckWidth(strLine(0) & "", 6, "Instrument Name", iline, False)
                        End If
                        If strLine(1) = "" Then
                            theFileUploadForm.lstValidationError.Items.Add("Symbol field blank in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        Else
                            CheckWidth(strLine(1) & "", 10, "Symbol", iline, False)
                        End If
                    Else
                        theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                Else
                    'Checks to see that it is big enough
                    If UBound(strLine) >= 4 And UBound(strLine) <= 5 Then
                        'Working for scrip case now with | seperator
                        If strLine(0) = "" Then
                            theFileUploadForm.lstValidationError.Items.Add("Instrument Name field blank in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        Else
                            CheckWidth(strLine(0) & "", 6, "Instrument Name", iline, False)
                        End If
                        If strLine(1) = "" Then
                            theFileUploadForm.lstValidationError.Items.Add("Symbol field blank in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        Else
                            CheckWidth(strLine(1) & "", 10, "Symbol", iline, False)
                        End If
                        If strLine(2) = "" Then
                            theFileUploadForm.lstValidationError.Items.Add("Expiry Date field blank in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        Else
                            'iif no good addd to errror
                            CheckExpiryDate(UCase(strLine(2)) & "", 6, "Expiry Date", iline)
                        End If
                        ' StrikePrice is only checked for presence here, not for being numeric.
                        If strLine(3) = "" Then
                            theFileUploadForm.lstValidationError.Items.Add("StrikePrice field blank in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                        ' The option-type rule follows the first three letters of the instrument
                        ' name: 'OPT…' names need PE/PA/CE/CA, 'FUT…' names need XX, and any other
                        ' prefix leaves field 4 unchecked.
                        If Mid(strLine(0), 1, 3) = "OPT" Then
                            If strLine(4) <> "PE" And strLine(4) <> "PA" And strLine(4) <> "CE" And strLine(4) <> "CA" Then
                                theFileUploadForm.lstValidationError.Items.Add("OptionType field to be PE/PA/CE/CA for OPT in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        ElseIf Mid(strLine(0), 1, 3) = "FUT" Then
                            If strLine(4) <> "XX" Then
                                theFileUploadForm.lstValidationError.Items.Add("OptionType field has to be XX for FUT in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                        ' Field 5 may be missing or blank; only a non-blank value must match one
                        ' of the listed codes, and the match is exact.
                        If UBound(strLine) >= 5 Then
                            If strLine(5) <> "" Then
                                If strLine(5) <> "BFO" And strLine(5) <> "BCD" And _
                                    strLine(5) <> "NSE-COM" And strLine(5) <> "BSE-COM" And _
                                    strLine(5) <> "CDS" Then
                                    theFileUploadForm.lstValidationError.Items.Add("Exchange field to be set to BFO,BCD,NSE-COM,BSE-COM,CDS in Row" & iline)
                                    iErrorRow = iErrorRow + 1
                                End If
                            End If
                        End If
                    Else
                        theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
            End If
            If iErrorRow <> 0 Then
                lValidateErrorCount = lValidateErrorCount + 1
                theFileUploadForm.lstValidationError.Items.Add(strRow)
                theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            iErrorRow = iErrorRow + 1
            lValidateErrorCount = lValidateErrorCount + 1
        End Try
    End Function

    ''' <summary>
    ''' Uses the same layout as CheckAssignScripBaskets but with a shorter exchange list. The
    ''' product field is always searched, and the separator and exception paths also update
    ''' lValidateErrorCount.
    ''' </summary>
    Public Function CheckAssignRestrictedScripBasket(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        'Checks the Basket Name
        'The Exchange
        'Products
        'Categories can update

        Try
            If strRow <> "" Then
                Dim i, l As Integer

                Dim strLine() As String
                strLine = Split(strRow, "|")
                ' A separator failure updates both counters and exits before the tail, so the row
                ' text is not listed.
                If UBound(strLine) = 0 Then
                    MsgBox("Seperator has to be '|'")
                    iErrorRow = iErrorRow + 1
                    lValidateErrorCount = lValidateErrorCount + 1
                    Exit Function
                Else
                    If UBound(strLine) >= 3 Then
                        If Trim(strLine(0)) = "" Then
                            theFileUploadForm.lstValidationError.Items.Add("Basket Name field is blank in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        Else
                            CheckWidth(Trim(strLine(0)) & "", 20, "Basket Name", iline, False)
                        End If

                        If strLine(1) <> "nse_cm" And strLine(1) <> "bse_cm" And _
                        strLine(1) <> "nse_fo" And strLine(1) <> "ncx_fo" And _
                        strLine(1) <> "mcx_fo" And strLine(1) <> "nsel_sm" And strLine(1) <> "nse_com" And strLine(1) <> "bse_com" _
                        And strLine(1) <> "bcs_fo" And strLine(1) <> "bse_fo" And strLine(1) <> "cde_fo" Then
                            theFileUploadForm.lstValidationError.Items.Add("Exchange field to be set to nse_cm/bse_cm/nse_fo/ncx_fo/mcx_fo/nsel_sm/nse_com/bse_com/bcs_fo/bse_fo/cde_fo in Row" & iline)
                            iErrorRow = iErrorRow + 1

                        End If
                        ' Unlike CheckAssignScripBaskets, this looks the product up without
                        ' trimming and even when it is blank, so 'B1|nse_cm| P|Cat1' is searched
                        ' with its leading space.
                        l = Array.BinarySearch(ProductList, strLine(2))
                        If l < 0 Then
                            theFileUploadForm.lstValidationError.Items.Add("Product Enabled to be " & strProductList & " in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                        If UBound(strLine) >= 3 Then
                            For i = 3 To UBound(strLine)
                                If Trim(strLine(i)) = "" Then
                                    theFileUploadForm.lstValidationError.Items.Add("Category Name field is blank in Row" & iline)
                                    iErrorRow = iErrorRow + 1
                                Else
                                    CheckWidth(Trim(strLine(i)) & "", 32, "Category Name", iline, False)
                                End If
                            Next i
                        End If
                    Else
                        theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
            End If
            ' The row is logged once per call whatever the number of errors; for example, a blank
            ' basket name plus a bad exchange gives iErrorRow 2 but adds only 1 to
            ' lValidateErrorCount.
            If iErrorRow <> 0 Then
                lValidateErrorCount = lValidateErrorCount + 1
                theFileUploadForm.lstValidationError.Items.Add(strRow)
                theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
            End If

        Catch ex As Exception
            ' The row is counted as failed in both counters, since an exception can leave the tail
            ' block unexecuted.
            MsgBox(ex.Message)
            iErrorRow = iErrorRow + 1
            lValidateErrorCount = lValidateErrorCount + 1
        End Try
    End Function


End Module
