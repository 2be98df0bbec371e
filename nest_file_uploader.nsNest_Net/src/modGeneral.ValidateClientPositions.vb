' Validates single comma-separated client position rows before upload, with one function for each
' row layout: DGCX, NSE cash, BSE, ACE, and the multi-segment layout checked by
' CheckClientPositionBSEFO. Each function splits the row and checks the field count. It then
' checks required fields, allowed segment codes, the product against the shared ProductList, and
' flags. Every failed check adds a message to the upload form's validation list and increments the
' caller's iErrorRow. When a row ends with a nonzero iErrorRow, the module-level
' lValidateErrorCount rises once and the raw row plus a dashed divider are listed. Membership in
' ProductList is tested with Array.BinarySearch, so the list must be sorted.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports ENCDECLib.CENCDECUTILS

Partial Module modGeneral

#Region "CheckClient Position Files "
    ''' <summary>
    ''' Validates one row in the seven-field layout: account id and unique identifier must be
    ''' non-empty, and field 6, trimmed, must be in ProductList. With no As clause the function
    ''' returns Object, and since nothing is assigned it returns Nothing. Callers learn the outcome
    ''' through iErrorRow, which is incremented once per failed check and never reset here.
    ''' </summary>
    Public Function CheckClientPositionDGCX(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        Dim strFields() As String
        Try


            ' An empty row skips the split and leaves strFields unset. The UBound call below then
            ' raises an exception, which the Catch block reports by message box and counts as an
            ' error.
            If strRow <> "" Then
                ' Split does not honour quotes, so a comma inside a field value shifts every later
                ' field index.
                strFields = Split(strRow, ",")
                ' A bound of 0 means no comma was found. The row is counted as an error and exits
                ' before the counting block, so it is not listed.
                If UBound(strFields) = 0 Then
                    MsgBox("Seperator has to be ','")
                    iErrorRow = iErrorRow + 1
                    lValidateErrorCount = lValidateErrorCount + 1
                    Exit Function
                End If
            End If

            ' A bound of 6 means at least seven fields, and extra trailing fields are ignored. A
            ' shorter row gets a single count error and none of the field checks.
            If UBound(strFields) >= 6 Then

                If strFields(0) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If
                If strFields(1) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("UniqueIdentifier field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If

                Dim iProductCheck As Integer
                ' BinarySearch needs ProductList sorted in ascending order by the default
                ' comparer, and returns a negative number when the value is absent. Trim lets
                ' padded values match, but the comparison is otherwise exact.
                iProductCheck = Array.BinarySearch(ProductList, Trim(strFields(6)))
                If iProductCheck < 0 Then
                    theFileUploadForm.lstValidationError.Items.Add("Product Enabled to be " & strProductList & " in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If


            Else
                theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                iErrorRow = iErrorRow + 1
            End If

            ' This test reads the accumulated iErrorRow, so a nonzero value passed in also causes
            ' the row to be counted and listed even if all its own checks passed.
            ' lValidateErrorCount rises by one per failing row, not per failed check.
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
    ''' Validates one row in the ten-field layout: account id, segment nse_cm or mcx_cm, symbol and
    ''' series with width limits, product in field 8, and an ND flag of 0 or 1 in field 9. Runtime
    ''' errors go to the On Error handler at the end rather than to a Catch block.
    ''' </summary>
    Public Function CheckClientPositionNSE(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        Dim strFields() As String
        On Error GoTo ErrHandler
        If strRow <> "" Then
            strFields = Split(strRow, ",")
            If UBound(strFields) = 0 Then
                MsgBox("Seperator has to be ','")
                iErrorRow = iErrorRow + 1
                lValidateErrorCount = lValidateErrorCount + 1
                Exit Function
            End If
        End If

        ' A bound of 9 means at least ten fields.
        If UBound(strFields) >= 9 Then

            If strFields(0) = "" Then
                theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row" & iline)
                iErrorRow = iErrorRow + 1
            Else

            End If


            ' The segment is compared without trimming, so a value with a leading or trailing
            ' space is rejected.
            If strFields(1) <> "nse_cm" And strFields(1) <> "mcx_cm" Then
                theFileUploadForm.lstValidationError.Items.Add("Exchange Segemnt field to be set to nse_cm\mcx_cm in Row" & iline)
                iErrorRow = iErrorRow + 1
            End If

            If strFields(2) = "" Then
                theFileUploadForm.lstValidationError.Items.Add("Symbol field blank in Row" & iline)
                iErrorRow = iErrorRow + 1
            Else

                ' CheckWidth is not given iErrorRow and its result is discarded, so a width
                ' failure does not raise this row's iErrorRow here.
                CheckWidth(strFields(2), 10, "Symbol", iline, False)
            End If

            If strFields(3) = "" Then
                theFileUploadForm.lstValidationError.Items.Add("Series field blank in Row" & iline)
                iErrorRow = iErrorRow + 1
            Else

                CheckWidth(strFields(3), 2, "Series", iline, False)


            End If

            Dim iProductCheck As Integer
            iProductCheck = Array.BinarySearch(ProductList, Trim(strFields(8)))
            If iProductCheck < 0 Then
                theFileUploadForm.lstValidationError.Items.Add("Product Enabled to be " & strProductList & " in Row" & iline)
                iErrorRow = iErrorRow + 1
            End If


            ' The flag is not trimmed, so only the exact strings 0 and 1 pass; a value such as "1
            ' " fails.
            If strFields(9) <> "0" And strFields(9) <> "1" Then
                theFileUploadForm.lstValidationError.Items.Add("ND Flag to be set to 0/1 in Row" & iline)
                iErrorRow = iErrorRow + 1
            End If

        Else
            theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
            iErrorRow = iErrorRow + 1
        End If

        If iErrorRow <> 0 Then
            lValidateErrorCount = lValidateErrorCount + 1
            theFileUploadForm.lstValidationError.Items.Add(strRow)
            theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
        End If

        ' Exit Function stops normal completion from falling through into the error handler below.
        Exit Function
' Reached on any runtime error, including UBound on an unset array when strRow is empty. The row
' is counted but not listed.
ErrHandler:
        MsgBox(Err.Description)
        iErrorRow = iErrorRow + 1
        lValidateErrorCount = lValidateErrorCount + 1

    End Function

    ''' <summary>
    ''' Validates one nine-field row for bse_cm or ace_fo. A row with both quantity fields zero gets
    ''' only that message. Otherwise the function checks the account id, the segment, field 2
    ''' according to the segment, the product in field 7 and the ND flag in field 8.
    ''' </summary>
    Public Function CheckClientPositionBSE(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        Dim strFields() As String

        Try

            ' Unlike the DGCX and NSE checks, all validation sits inside this test. An empty row
            ' therefore runs no checks and is recorded only if iErrorRow was already nonzero on
            ' entry.
            If strRow <> "" Then
                strFields = Split(strRow, ",")
                If UBound(strFields) = 0 Then
                    MsgBox("Seperator has to be ','")
                    iErrorRow = iErrorRow + 1
                    lValidateErrorCount = lValidateErrorCount + 1
                    Exit Function
                End If
                If UBound(strFields) >= 8 Then
                    ' Val reads the leading number and yields 0 for text it cannot parse, so "abc"
                    ' counts as zero. For example, if fields 3 and 5 are "0" and "", both give 0.
                    ' The row fails here and the account, segment and product checks are skipped.
                    If Val(strFields(3)) = 0 And Val(strFields(5)) = 0 Then
                        theFileUploadForm.lstValidationError.Items.Add("Buy Qty and Sell Qty are Zero " & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                        If strFields(0) = "" Then
                            theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        Else

                        End If


                        ' If the segment is neither value, this check counts one error and neither
                        ' branch below runs, so field 2 goes unchecked.
                        If strFields(1) <> "bse_cm" And strFields(1) <> "ace_fo" Then
                            theFileUploadForm.lstValidationError.Items.Add("Exchange Segemnt field to be set to bse_cm/ace_fo in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If

                        ' For bse_cm, field 2 is a scrip code with a width limit of 10. For
                        ' ace_fo, it only has to be non-empty.
                        If strFields(1) = "bse_cm" Then
                            If strFields(2) = "" Then
                                theFileUploadForm.lstValidationError.Items.Add("ScripCode field blank in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            Else

                                CheckWidth(strFields(2), 10, "ScripCode", iline, False)
                            End If
                        ElseIf strFields(1) = "ace_fo" Then
                            If strFields(2) = "" Then
                                theFileUploadForm.lstValidationError.Items.Add("UniqueIdentifier field blank in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            End If

                        End If
                        Dim iProductCheck As Integer
                        iProductCheck = Array.BinarySearch(ProductList, Trim(strFields(7)))
                        If iProductCheck < 0 Then
                            theFileUploadForm.lstValidationError.Items.Add("Product Enabled to be " & strProductList & " in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If


                        If strFields(8) <> "0" And strFields(8) <> "1" Then
                            theFileUploadForm.lstValidationError.Items.Add("ND Flag to be set to 0/1 in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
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
            ' After the message the row is counted as an error, not listed, and the handler exits.
            GoTo ErrHandler
        End Try
ErrHandler:
        Exit Function

    End Function
    ''' <summary>
    ''' Runs the same checks as CheckClientPositionBSE, except that eight fields are enough and
    ''' there is no ND flag check. The product is still read from field 7.
    ''' </summary>
    Public Function CheckClientPositionACE(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)

        Dim strFields() As String

        Try

            If strRow <> "" Then
                strFields = Split(strRow, ",")
                If UBound(strFields) = 0 Then
                    MsgBox("Seperator has to be ','")
                    iErrorRow = iErrorRow + 1
                    lValidateErrorCount = lValidateErrorCount + 1
                    Exit Function
                End If
                ' A bound of 7 allows eight fields, one fewer than the BSE layout, because field 8
                ' is never read here.
                If UBound(strFields) >= 7 Then
                    If Val(strFields(3)) = 0 And Val(strFields(5)) = 0 Then
                        theFileUploadForm.lstValidationError.Items.Add("Buy Qty and Sell Qty are Zero " & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                        If strFields(0) = "" Then
                            theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        Else

                        End If


                        If strFields(1) <> "bse_cm" And strFields(1) <> "ace_fo" Then
                            theFileUploadForm.lstValidationError.Items.Add("Exchange Segemnt field to be set to bse_cm/ace_fo in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If

                        If strFields(1) = "bse_cm" Then
                            If strFields(2) = "" Then
                                theFileUploadForm.lstValidationError.Items.Add("ScripCode field blank in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            Else

                                CheckWidth(strFields(2), 10, "ScripCode", iline, False)
                            End If
                        ElseIf strFields(1) = "ace_fo" Then
                            If strFields(2) = "" Then
                                theFileUploadForm.lstValidationError.Items.Add("UniqueIdentifier field blank in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            End If

                        End If
                        Dim iProductCheck As Integer
                        iProductCheck = Array.BinarySearch(ProductList, Trim(strFields(7)))
                        If iProductCheck < 0 Then
                            theFileUploadForm.lstValidationError.Items.Add("Product Enabled to be " & strProductList & " in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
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
            ' As in the BSE check, the exception is reported and counted, the row is not listed,
            ' and the jump lands on the label just before End Function.
            MsgBox(ex.Message)
            iErrorRow = iErrorRow + 1
            lValidateErrorCount = lValidateErrorCount + 1
            GoTo ErrHandler
        End Try
ErrHandler:
    End Function
    ''' <summary>
    ''' Validates one twelve-field row for nse_fo, ncx_fo, mcx_fo, cde_fo or bse_fo. It checks the
    ''' account id, symbol, instrument name, expiry date and strike price, an option type that
    ''' matches the instrument, and the product in field 11.
    ''' </summary>
    Public Function CheckClientPositionBSEFO(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        Dim strFields() As String
        Try


            If strRow <> "" Then
                strFields = Split(strRow, ",")
                If UBound(strFields) = 0 Then
                    MsgBox("Seperator has to be ','")
                    iErrorRow = iErrorRow + 1
                    lValidateErrorCount = lValidateErrorCount + 1
                    Exit Function
                End If

                ' A bound of 11 means at least twelve fields; fields 7 to 10 are present but not
                ' validated here.
                If UBound(strFields) >= 11 Then

                    If strFields(0) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    Else

                    End If

                    If strFields(1) <> "nse_fo" And strFields(1) <> "ncx_fo" And strFields(1) <> "mcx_fo" And strFields(1) <> "cde_fo" And strFields(1) <> "bse_fo" Then
                        theFileUploadForm.lstValidationError.Items.Add("Exchange Segemnt field to be set to nse_fo/ncx_fo/mcx_fo/cde_fo/bse_fo in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If

                    If strFields(2) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Symbol field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    Else

                        CheckWidth(strFields(2), 10, "Symbol", iline, False)
                    End If


                    If strFields(3) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Instrument Name field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    Else

                        ' Instrument codes are limited to two characters for bse_fo and six for
                        ' the other segments.
                        If strFields(1) = "bse_fo" Then
                            CheckWidth(strFields(3), 2, "Instrument Name", iline, False)
                        Else
                            CheckWidth(strFields(3), 6, "Instrument Name", iline, False)
                        End If

                    End If


                    If strFields(4) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Expiry Date field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    Else

                        ' The expiry is upper-cased before CheckExpiryDate sees it. Like
                        ' CheckWidth, its outcome does not change iErrorRow here.
                        CheckExpiryDate(UCase(strFields(4)), 6, "Expiry Date", iline)
                    End If

                    ' Only presence is checked, so any non-empty text, including 0, passes.
                    If strFields(5) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("StrikePrice field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If

                    If strFields(1) <> "bse_fo" Then
                        ' Outside bse_fo, the instrument is classified by its first three
                        ' characters, untrimmed. For example, "OPTIDX" requires option type PE,
                        ' PA, CE or CA, and "FUTSTK" requires XX. Any other prefix leaves field 6
                        ' unchecked.
                        If Mid(strFields(3), 1, 3) = "OPT" Then
                            If strFields(6) <> "PE" And strFields(6) <> "PA" And strFields(6) <> "CE" And strFields(6) <> "CA" Then
                                theFileUploadForm.lstValidationError.Items.Add("OptionType field to be PE/PA/CE/CA for OPT in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        ElseIf Mid(strFields(3), 1, 3) = "FUT" Then
                            If strFields(6) <> "XX" Then
                                theFileUploadForm.lstValidationError.Items.Add("OptionType field has to be XX for FUT in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If

                    ElseIf strFields(1) = "bse_fo" Then
                        ' bse_fo uses trimmed two-letter codes instead: EO and IO get the option
                        ' rule, and EF and IF get the XX rule. Any other code leaves the option
                        ' type unchecked.
                        If Trim(strFields(3)) = "EO" Or Trim(strFields(3)) = "IO" Then
                            If strFields(6) <> "PE" And strFields(6) <> "PA" And strFields(6) <> "CE" And strFields(6) <> "CA" Then
                                theFileUploadForm.lstValidationError.Items.Add("OptionType field to be PE/PA/CE/CA for OPT in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        ElseIf Trim(strFields(3)) = "EF" Or Trim(strFields(3)) = "IF" Then
                            If strFields(6) <> "XX" Then
                                theFileUploadForm.lstValidationError.Items.Add("OptionType field has to be XX for FUT in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If



                    Dim iProductCheck As Integer
                    ' The product sits at index 11, the last required field, and is trimmed before
                    ' the sorted-list lookup.
                    iProductCheck = Array.BinarySearch(ProductList, Trim(strFields(11)))
                    If iProductCheck < 0 Then
                        theFileUploadForm.lstValidationError.Items.Add("Product Enabled to be " & strProductList & " in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If

                Else
                    theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                    iErrorRow = iErrorRow + 1
                End If
            End If

            ' One increment of lValidateErrorCount per failing row. The raw row is listed after
            ' its individual messages so each block in the list ends with the divider.
            If iErrorRow <> 0 Then
                lValidateErrorCount = lValidateErrorCount + 1
                theFileUploadForm.lstValidationError.Items.Add(strRow)
                theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
            End If
        Catch ex As Exception
            ' A failure inside the checks is reported and counted without listing the row, and
            ' execution then leaves the function.
            MsgBox(ex.Message)
            iErrorRow = iErrorRow + 1
            lValidateErrorCount = lValidateErrorCount + 1
        End Try
    End Function
#End Region

End Module
