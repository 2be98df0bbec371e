' Validates rows of uploaded position and exclusion files, with one check routine per row layout.
' Each Check function takes one raw text row and its line number, splits it on commas (pipes for
' the auto-square-off exclusion list), checks the field count and then the field values, and adds
' a message to the form's lstValidationError list for each failure. Failures are counted in the
' ByRef iErrorRow, and a failed row raises the module-level lValidateErrorCount by one, echoes the
' row text and adds a dashed separator. A nonzero iErrorRow on entry makes a row be reported as
' failed even when every check passes, so each row needs a fresh zero. The exclusion-list routine
' works on File_To_DataTable instead, marking rejected rows in place and counting accepted ones in
' om_count.
Option Strict Off
Option Explicit On
Imports Microsoft.Office.Interop

Partial Module modGeneral
    ''' <summary>
    ''' Checks a 13-field F&amp;O row: 0 user, 1 account, 2 segment, 3 instrument name, 4 symbol, 5
    ''' expiry, 6 strike, 7 option type, 8 and 10 quantities, 9 and 11 amounts, 12 product. No value
    ''' is assigned to the function, so it returns Nothing; results reach the caller only through
    ''' iErrorRow and lValidateErrorCount.
    ''' </summary>
    Function CheckDealerClientPositionNSEFO(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        On Error GoTo ERR_PROC
        Dim sString() As String

        ' A blank row gets no checks, and the summary below fires only if iErrorRow was already
        ' nonzero on entry.
        If strRow <> "" Then
            sString = Split(strRow, ",")
            ' With no comma the row is one field. A message box appears for every such row, the
            ' error is counted and the function leaves.
            If UBound(sString) = 0 Then
                MsgBox("Seperator has to be ','")
                iErrorRow = iErrorRow + 1
                lValidateErrorCount = lValidateErrorCount + 1
                Exit Function
            End If
            ' UBound 12 means exactly 13 fields, that is 12 commas. A row with 11 or 13 commas
            ' goes to "No sufficient fields", even when it has too many.
            If UBound(sString) = 12 Then
                ' Val gives 0 for blank or non-numeric text, so "", "abc" and "0" all count as
                ' zero. When both quantities are zero, none of the other checks run.
                If Val(sString(8)) = 0 And Val(sString(10)) = 0 Then
                    theFileUploadForm.lstValidationError.Items.Add("Buy Qty and Sell Qty are Zero" & iline)
                    iErrorRow = iErrorRow + 1
                Else
                    ' The match is exact and case-sensitive. A mcx_fo row gets only the
                    ' negative-amount check, so its ids, names, expiry, option type and product
                    ' are not examined. "MCX_FO" falls to the general branch instead and fails the
                    ' segment list there.
                    If sString(2) = "mcx_fo" Then
                        If Val(sString(9)) < 0 Or Val(sString(11)) < 0 Then
                            theFileUploadForm.lstValidationError.Items.Add("Amount cannot have Negative value in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    Else
                        If sString(0) = "" Then
                            theFileUploadForm.lstValidationError.Items.Add("UserId  field blank in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        Else
                        End If
                        If sString(1) = "" Then
                            theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        Else
                        End If
                        ' The fields are not trimmed here, so " nse_fo" or "NSE_FO" is rejected.
                        If sString(2) <> "nse_fo" And sString(2) <> "ncx_fo" And sString(2) <> "mcx_fo" And sString(2) <> "cde_fo" And sString(2) <> "mcx_sx" And sString(2) <> "mcx_cmfo" And sString(2) <> "bcs_fo" Then
                            theFileUploadForm.lstValidationError.Items.Add("Exchange Segemnt field to be set to nse_fo/ncx_fo/mcx_fo/cde_fo/mcx_sx/mcx_cmfo/bcs_fo in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                        If sString(3) = "" Then
                            theFileUploadForm.lstValidationError.Items.Add("Instrument Name field blank in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        Else
                            CheckWidth(sString(3), 6, "Instrument Name", iline, False)
                        End If
                        If sString(4) = "" Then
                            theFileUploadForm.lstValidationError.Items.Add("Symbol field blank in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        Else
                            CheckWidth(sString(4), 10, "Symbol", iline, False)
                        End If
                        If sString(5) = "" Then
                            theFileUploadForm.lstValidationError.Items.Add("Expiry Date field blank in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        Else
                            ' The expiry text is upper-cased before it is passed on, so input in
                            ' either letter case reaches CheckExpiryDate the same way.
                            CheckExpiryDate(UCase(sString(5)), 6, "Expiry Date", iline)
                        End If
                        If sString(6) = "" Then
                            theFileUploadForm.lstValidationError.Items.Add("StrikePrice field blank in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                        ' Only the first three characters decide the branch. "OPTIDX" needs
                        ' PE/PA/CE/CA and "FUTSTK" needs XX. Any other prefix, or a name shorter
                        ' than three characters, leaves field 7 unchecked.
                        If Mid(sString(3), 1, 3) = "OPT" Then
                            If sString(7) <> "PE" And sString(7) <> "PA" And sString(7) <> "CE" And sString(7) <> "CA" Then
                                theFileUploadForm.lstValidationError.Items.Add("OptionType field to be PE/PA/CE/CA for OPT in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        ElseIf Mid(sString(3), 1, 3) = "FUT" Then
                            If sString(7) <> "XX" Then
                                theFileUploadForm.lstValidationError.Items.Add("OptionType field has to be XX for FUT in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                        ' Array.BinarySearch needs ProductList sorted with the default comparer,
                        ' or matches can be missed. A negative result means not found. Only the
                        ' product is trimmed, so case must match exactly.
                        Dim x As Integer = Array.BinarySearch(ProductList, Trim(sString(12)))
                        If x < 0 Then
                            theFileUploadForm.lstValidationError.Items.Add("Product Enabled to be " & strProductList & " in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
            Else
                ' Field-count failures skip every value check, so only this message and the
                ' summary appear for the row.
                theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                iErrorRow = iErrorRow + 1
            End If
        End If
        ' lValidateErrorCount counts rows, not messages: a row with four failed checks adds one
        ' here.
        If iErrorRow <> 0 Then
            lValidateErrorCount = lValidateErrorCount + 1
            theFileUploadForm.lstValidationError.Items.Add(strRow)
            theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
        End If
        Exit Function
' A runtime error lands here and skips the summary above, so the failing row is counted as an
' error but not echoed.
ERR_PROC:
        MsgBox(Err.Description)
        iErrorRow = iErrorRow + 1
        lValidateErrorCount = lValidateErrorCount + 1
    End Function
    ''' <summary>
    ''' Checks a 10-field cash row: 0 user, 1 account, 2 symbol, 3 series, 4 and 6 quantities, 8
    ''' product, 9 ND flag. There is no segment field, and fields 5 and 7 are never examined.
    ''' </summary>
    Function CheckDealerClientPositionNSE(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        On Error GoTo ERR_PROC
        Dim sString() As String

        If strRow <> "" Then
            sString = Split(strRow, ",")
            If UBound(sString) = 0 Then
                MsgBox("Seperator has to be ','")
                iErrorRow = iErrorRow + 1
                lValidateErrorCount = lValidateErrorCount + 1
                Exit Function
            End If
            If UBound(sString) = 9 Then
                ' As in the F&O layout, two zero or non-numeric quantities stop all other checks
                ' for the row.
                If Val(sString(4)) = 0 And Val(sString(6)) = 0 Then
                    theFileUploadForm.lstValidationError.Items.Add("Buy Qty and Sell Qty are Zero" & iline)
                    iErrorRow = iErrorRow + 1
                Else
                    If sString(0) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("UserId field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                    End If
                    If sString(1) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                    End If

                    If sString(2) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Symbol field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                        CheckWidth(sString(2), 10, "Symbol", iline, False)
                    End If
                    If sString(3) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Series field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                        ' The series goes through CheckWidth with a limit of 2 and the symbol with
                        ' 10, the same symbol limit the F&O layout uses.
                        CheckWidth(sString(3), 2, "Series", iline, False)
                    End If
                    Dim x As Integer = Array.BinarySearch(ProductList, Trim(sString(8)))

                    If x < 0 Then
                        theFileUploadForm.lstValidationError.Items.Add("Product Enabled to be " & strProductList & " in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                    ' The comparison is exact and untrimmed, so " 1", "01" and "true" are all
                    ' rejected.
                    If sString(9) <> "0" And sString(9) <> "1" Then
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
        Exit Function
ERR_PROC:
        MsgBox(Err.Description)
        iErrorRow = iErrorRow + 1
        lValidateErrorCount = lValidateErrorCount + 1
    End Function
    ''' <summary>
    ''' Checks a 10-field bse_cm row: 0 user, 1 account, 2 segment, 3 scrip code, 8 product, 9 ND
    ''' flag. There is no quantity check, and fields 4 to 7 are not examined. Every check runs on
    ''' its own, so one row can collect several messages.
    ''' </summary>
    Function CheckDealerClientPositionBSE(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        On Error GoTo ERR_PROC
        Dim sString() As String

        If strRow <> "" Then
            sString = Split(strRow, ",")
            If UBound(sString) = 0 Then
                MsgBox("Seperator has to be ','")
                iErrorRow = iErrorRow + 1
                lValidateErrorCount = lValidateErrorCount + 1
                Exit Function
            End If
            If UBound(sString) = 9 Then
                If sString(0) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("UserId field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else
                End If
                If sString(1) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else
                End If
                ' This is the only segment accepted here, compared exactly and case-sensitively.
                If sString(2) <> "bse_cm" Then
                    theFileUploadForm.lstValidationError.Items.Add("Exchange Segemnt field to be set to bse_cm in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If
                If sString(3) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("ScripCode field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else
                    CheckWidth(sString(3), 10, "ScripCode", iline, False)
                End If

                Dim x As Integer = Array.BinarySearch(ProductList, Trim(sString(8)))

                If x < 0 Then
                    theFileUploadForm.lstValidationError.Items.Add("Product Enabled to be " & strProductList & " in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If
                If sString(9) <> "0" And sString(9) <> "1" Then
                    theFileUploadForm.lstValidationError.Items.Add("ND Flag to be set to 0/1 in Row" & iline)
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
        Exit Function
ERR_PROC:
        MsgBox(Err.Description)
        iErrorRow = iErrorRow + 1
        lValidateErrorCount = lValidateErrorCount + 1
    End Function
    ''' <summary>
    ''' Checks a 9-field ace_fo row whose last field, 8, holds the product. Fields 4 to 7 are not
    ''' examined.
    ''' </summary>
    Function CheckDealerClientPositionACE(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        On Error GoTo ERR_PROC
        Dim sString() As String

        If strRow <> "" Then
            sString = Split(strRow, ",")
            If UBound(sString) = 0 Then
                MsgBox("Seperator has to be ','")
                iErrorRow = iErrorRow + 1
                lValidateErrorCount = lValidateErrorCount + 1
                Exit Function
            End If
            If UBound(sString) = 8 Then
                If sString(0) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("UserId field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else
                End If
                If sString(1) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else
                End If
                If sString(2) <> "ace_fo" Then
                    theFileUploadForm.lstValidationError.Items.Add("Exchange Segemnt field to be set to ace_fo in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If
                ' The identifier is only tested for being blank; no width check is applied to it.
                If sString(3) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("UniqueIdentifier field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If
                Dim x As Integer = Array.BinarySearch(ProductList, Trim(sString(8)))

                If x < 0 Then
                    theFileUploadForm.lstValidationError.Items.Add("Product Enabled to be " & strProductList & " in Row" & iline)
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
        Exit Function
ERR_PROC:
        MsgBox(Err.Description)
        iErrorRow = iErrorRow + 1
        lValidateErrorCount = lValidateErrorCount + 1
    End Function
    ''' <summary>
    ''' Validates an 8-field row with the product in field 7. Try/Catch replaces On Error, but an
    ''' exception still skips the row summary below; the row is counted as an error.
    ''' </summary>
    Function CheckDealerClientPositionDGCX(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        Try
            Dim sString() As String

            If strRow <> "" Then
                sString = Split(strRow, ",")
                If UBound(sString) = 0 Then
                    MsgBox("Seperator has to be ','")
                    iErrorRow = iErrorRow + 1
                    lValidateErrorCount = lValidateErrorCount + 1
                    Exit Function
                End If
                ' Eight fields: 0 user, 1 account, 2 identifier, 7 product. There is no segment
                ' field, and fields 3 to 6 are not examined.
                If UBound(sString) = 7 Then
                    If sString(0) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("UserId field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                    If sString(1) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                    If sString(2) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("UniqueIdentifier field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                    Dim x As Integer = Array.BinarySearch(ProductList, Trim(sString(7)))

                    If x < 0 Then
                        theFileUploadForm.lstValidationError.Items.Add("Product Enabled to be " & strProductList & " in Row" & iline)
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
    ''' Checks a pipe-separated "account|segment" row for the auto-square-off exclusion list. Unlike
    ''' the other routines, it has no blank-row guard and no field-count error.
    ''' </summary>
    Function CheckAutoSqrExclClient(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        Try

            Dim sString() As String

            ' Splitting an empty row still yields one empty element, so a blank row lands in the
            ' UBound 0 branch and is flagged.
            sString = Split(strRow, "|")

            ' A single non-blank field, such as an account id with no pipe, raises no error at
            ' all.
            If UBound(sString) = 0 Then
                If strRow = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If
            ElseIf UBound(sString) = 1 Then
                If Trim(sString(1)) <> "" Then
                    If sString(0) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                    End If
                    ' The segment is trimmed and must match one of the five codes exactly in upper
                    ' case. The account id above is not trimmed, so a space counts as filled.
                    If Trim(sString(1)) <> "FO" And Trim(sString(1)) <> "COM" And Trim(sString(1)) <> "CASH" And Trim(sString(1)) <> "SPOT" And Trim(sString(1)) <> "CUR" Then
                        theFileUploadForm.lstValidationError.Items.Add("The Segment field to be FO/COM/CASH/SPOT/CUR in Row" & iline)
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
            ' A failure inside the checks skips the summary, so the row is counted but not echoed.
            MsgBox(ex.Message)
            iErrorRow = iErrorRow + 1
            lValidateErrorCount = lValidateErrorCount + 1
        End Try
    End Function
    ''' <summary>
    ''' Validates every row already loaded into File_To_DataTable. Column 0 holds the account id,
    ''' column 1 the segment, column 3 the row label used in messages and column 4 the text echoed
    ''' for a failed row.
    ''' </summary>
    Function CheckRMSExclutionListAppendDelete()
        Try

            Dim iCount As Integer
            Dim stline As String
            Dim itabCounter As Integer = File_To_DataTable.Rows.Count - 1
            For iCount = 0 To itabCounter
                ' Here iErrorRow is not a parameter and is reset for each row, so one row's errors
                ' never carry into the next.
                iErrorRow = 0
                ' The label from column 3 is appended straight after "Row" in each message for
                ' this row.
                stline = File_To_DataTable.Rows(iCount).Item(3)
                If Trim(File_To_DataTable.Rows(iCount).Item(0)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Account Id field is blank in Row" & stline)
                    iErrorRow = iErrorRow + 1
                Else
                End If
                ' The segment is trimmed and must be exactly FO, COM, CASH, SPOT or CUR in upper
                ' case, as in CheckAutoSqrExclClient.
                If Trim(File_To_DataTable.Rows(iCount).Item(1)) <> "FO" And Trim(File_To_DataTable.Rows(iCount).Item(1)) <> "COM" And Trim(File_To_DataTable.Rows(iCount).Item(1)) <> "CASH" And Trim(File_To_DataTable.Rows(iCount).Item(1)) <> "SPOT" And Trim(File_To_DataTable.Rows(iCount).Item(1)) <> "CUR" Then
                    theFileUploadForm.lstValidationError.Items.Add("The Segment field to be FO/COM/CASH/SPOT/CUR in Row" & stline)
                    iErrorRow = iErrorRow + 1
                End If

                If iErrorRow <> 0 Then
                    ' A rejected row stays in the table, but its account id is replaced by this
                    ' marker.
                    File_To_DataTable.Rows(iCount).Item(0) = "VALIDATE_ERROR"
                    lValidateErrorCount = lValidateErrorCount + 1
                    theFileUploadForm.lstValidationError.Items.Add(File_To_DataTable.Rows(iCount).Item(4))
                    theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
                Else
                    ' om_count counts accepted rows only. It is not reset here, so it keeps
                    ' growing across calls unless it is set to 0 beforehand.
                    om_count = om_count + 1
                End If
            Next
        Catch ex As Exception
            ' An exception ends the loop: later rows are neither marked nor counted, and unlike
            ' the other routines, lValidateErrorCount is not raised.
            MsgBox(ex.Message)
        End Try
    End Function

End Module
