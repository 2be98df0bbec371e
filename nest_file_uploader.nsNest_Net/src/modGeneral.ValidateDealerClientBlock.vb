' Validates pipe-delimited upload rows for dealer/client block lists and for RMS category
' assignments, one row per call. Each function splits the row on '|', checks the field count, then
' checks each field against its allowed values. For every failure it appends a message naming the
' row number to the form's lstValidationError list and adds one to the caller's ByRef iErrorRow.
' When iErrorRow is nonzero at the end, the row itself and a dashed divider are appended and the
' shared lValidateErrorCount rises by one, so that counter tallies rows rather than individual
' errors. None of the functions assigns a return value; results travel only through iErrorRow, the
' list and the counter.
Partial Module modGeneral

    ''' <summary>
    ''' Accepts three or four fields: id, Buy/Sell, square-off mode and an optional exchange.
    ''' Because iErrorRow is ByRef and only ever incremented, a nonzero value passed in makes the
    ''' closing block echo the row even when this row has no error of its own.
    ''' </summary>
    Public Function CheckDealerClientBlock(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer, ByVal strType As String)
        Dim arrRow() As String
        On Error GoTo ErrHandler
        ' An empty row skips every check; with iErrorRow at zero it is not counted.
        If strRow <> "" Then
            arrRow = Split(strRow, "|")
            ' Split on text without any '|' returns one element, so UBound 0 means the separator
            ' is missing; the user sees a dialog and the function leaves without touching
            ' iErrorRow or the list.
            If UBound(arrRow) = 0 Then
                MsgBox("Seperator has to be '|'")
                Exit Function
            End If
            ' UBound 2 to 3 means three or four fields; a row with five or more fields falls to
            ' the insufficient-fields message below, just like a row with two.
            If UBound(arrRow) >= 2 And UBound(arrRow) <= 3 Then
                ' Only the message differs between Client and Dealer; any other strType skips the
                ' id check entirely.
                If strType = "Client" Then
                    If arrRow(0) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Account Id field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                    End If
                ElseIf strType = "Dealer" Then
                    If arrRow(0) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("UserId field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                    End If
                End If

                ' A blank Buy/Sell field is allowed; a non-blank one must trim to exactly B or S,
                ' case-sensitive, so 'b' fails.
                If arrRow(1) <> "" Then
                    If Trim(arrRow(1)) <> "B" And Trim(arrRow(1)) <> "S" Then
                        theFileUploadForm.lstValidationError.Items.Add("Buy/Sell field to be B or S in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
                ' Unlike Buy/Sell, this field is mandatory: a blank value matches none of the
                ' three choices and is reported.
                If ((Trim(arrRow(2)) <> "SQROFF" And Trim(arrRow(2)) <> "NON-SQROFF") And Trim(arrRow(2)) <> "ALL") Then
                    theFileUploadForm.lstValidationError.Items.Add("The field has to be SQROFF/NON-SQROFF/ALL in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If
                If UBound(arrRow) = 3 Then
                    ' The exchange value is compared untrimmed and case-sensitively, so ' nse_cm'
                    ' or 'NSE_CM' is rejected.
                    If (arrRow(3) <> "nse_cm" And arrRow(3) <> "bse_cm") And arrRow(3) <> "nse_fo" Then
                        theFileUploadForm.lstValidationError.Items.Add("Exchange field to be set to nse_cm/bse_cm/bse_fo in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
            Else
                theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                iErrorRow = iErrorRow + 1
            End If
        End If
        ' Integer-to-Boolean conversion: any nonzero count is True.
        If iErrorRow Then
            lValidateErrorCount = lValidateErrorCount + 1
            theFileUploadForm.lstValidationError.Items.Add(strRow)
            theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
        End If
        Exit Function
' A runtime error only shows its text; counters and the list stay as they were at the point of
' failure.
ErrHandler:
        MsgBox(Err.Description)
    End Function
    ''' <summary>
    ''' Same checks as CheckDealerClientBlock for the first three fields, but with no upper field
    ''' limit and with Symbol and Series in place of the exchange.
    ''' </summary>
    Public Function CheckDealerClientBlockNSE(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer, ByVal strType As String)

        Dim arrRow() As String
        On Error GoTo ErrHandler
        If strRow <> "" Then
            arrRow = Split(strRow, "|")
            If UBound(arrRow) = 0 Then
                MsgBox("Seperator has to be '|'")
                Exit Function
            End If
            ' No upper bound here: a row with six fields passes this test and its extra fields are
            ' ignored.
            If UBound(arrRow) >= 2 Then
                If strType = "Client" Then
                    If arrRow(0) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Account Id field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                    End If
                ElseIf strType = "Dealer" Then
                    If arrRow(0) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("UserId field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                    End If
                End If

                If arrRow(1) <> "" Then
                    If Trim(arrRow(1)) <> "B" And Trim(arrRow(1)) <> "S" Then
                        theFileUploadForm.lstValidationError.Items.Add("Buy/Sell field to be B or S in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
                If ((Trim(arrRow(2)) <> "SQROFF" And Trim(arrRow(2)) <> "NON-SQROFF") And Trim(arrRow(2)) <> "ALL") Then
                    theFileUploadForm.lstValidationError.Items.Add("The field has to be SQROFF/NON-SQROFF/ALL in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If
                ' Symbol is examined only when the row has exactly four fields; with five fields
                ' index 3 is skipped and only Series is checked, so 'A1|B|ALL||EQ' reports no
                ' blank Symbol.
                If UBound(arrRow) = 3 Then
                    If arrRow(3) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Symbol field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                        ' A non-blank Symbol goes to CheckWidth with a limit of 10; iErrorRow is
                        ' not passed to it, so nothing it reports raises this row's count or
                        ' triggers the echo below.
                        CheckWidth(arrRow(3), 10, "Symbol", iline, False)
                    End If
                End If
                If UBound(arrRow) = 4 Then
                    If arrRow(4) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Series field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                        ' Series gets a width limit of 2.
                        CheckWidth(arrRow(4), 2, "Series", iline, False)
                    End If
                End If

            Else
                theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                iErrorRow = iErrorRow + 1
            End If
        End If

        If iErrorRow Then

            lValidateErrorCount = lValidateErrorCount + 1
            theFileUploadForm.lstValidationError.Items.Add(strRow)
            theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
        End If
        Exit Function
ErrHandler:
        MsgBox(Err.Description)
    End Function
    ''' <summary>
    ''' Same shape as CheckDealerClientBlock, with a numeric scrip code as the optional fourth field
    ''' instead of an exchange.
    ''' </summary>
    Public Function CheckDealerClientBlockBSE(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer, ByVal strType As String)

        Dim arrRow() As String
        On Error GoTo ErrHandler
        If strRow <> "" Then
            arrRow = Split(strRow, "|")
            If UBound(arrRow) = 0 Then
                MsgBox("Seperator has to be '|'")
                Exit Function
            End If
            ' Three or four fields only; anything longer is reported as insufficient fields.
            If UBound(arrRow) >= 2 And UBound(arrRow) <= 3 Then
                If strType = "Client" Then
                    If arrRow(0) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Account Id field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                    End If
                ElseIf strType = "Dealer" Then
                    If arrRow(0) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("UserId field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                    End If
                End If

                If arrRow(1) <> "" Then
                    If Trim(arrRow(1)) <> "B" And Trim(arrRow(1)) <> "S" Then
                        theFileUploadForm.lstValidationError.Items.Add("Buy/Sell field to be B or S in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
                If ((Trim(arrRow(2)) <> "SQROFF" And Trim(arrRow(2)) <> "NON-SQROFF") And Trim(arrRow(2)) <> "ALL") Then
                    theFileUploadForm.lstValidationError.Items.Add("The field has to be SQROFF/NON-SQROFF/ALL in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If
                If UBound(arrRow) = 3 Then
                    ' Val reads leading digits and yields 0 for blank or non-numeric text, so '',
                    ' 'abc' and '0' are all reported as blank, while '12AB' becomes 12 and passes.
                    If Val(arrRow(3)) = 0 Then
                        theFileUploadForm.lstValidationError.Items.Add("Scripcode field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If

            Else
                theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                iErrorRow = iErrorRow + 1
            End If
        End If

        If iErrorRow Then

            lValidateErrorCount = lValidateErrorCount + 1
            theFileUploadForm.lstValidationError.Items.Add(strRow)
            theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
        End If
        Exit Function
ErrHandler:
        MsgBox(Err.Description)
    End Function
    ''' <summary>
    ''' Like the NSE variant, but both trailing fields are optional and are only width-checked when
    ''' present.
    ''' </summary>
    Public Function CheckDealerClientBlockNSEFO(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer, ByVal strType As String)

        Dim arrRow() As String
        On Error GoTo ErrHandler
        If strRow <> "" Then
            arrRow = Split(strRow, "|")
            If UBound(arrRow) = 0 Then
                MsgBox("Seperator has to be '|'")
                Exit Function
            End If
            If UBound(arrRow) >= 2 Then
                If strType = "Client" Then
                    If arrRow(0) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Account Id field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                    End If
                ElseIf strType = "Dealer" Then
                    If arrRow(0) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("UserId field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                    End If
                End If

                If arrRow(1) <> "" Then
                    If Trim(arrRow(1)) <> "B" And Trim(arrRow(1)) <> "S" Then
                        theFileUploadForm.lstValidationError.Items.Add("Buy/Sell field to be B or S in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
                If ((Trim(arrRow(2)) <> "SQROFF" And Trim(arrRow(2)) <> "NON-SQROFF") And Trim(arrRow(2)) <> "ALL") Then
                    theFileUploadForm.lstValidationError.Items.Add("The field has to be SQROFF/NON-SQROFF/ALL in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If
                If UBound(arrRow) = 3 Then
                    ' Index 3 is tested untrimmed, so a lone space still goes to CheckWidth,
                    ' whereas index 4 below is trimmed first and a space-only value is skipped.
                    If arrRow(3) <> "" Then
                        CheckWidth(arrRow(3), 10, "Symbol", iline, False)
                    End If
                End If
                ' As in the NSE variant, the Symbol check above runs only for exactly four fields,
                ' so a five-field row gets only this instrument check.
                If UBound(arrRow) = 4 Then
                    If Trim(arrRow(4)) <> "" Then
                        ' Instrument name gets a width limit of 6.
                        CheckWidth(arrRow(4), 6, "Instrument name ", iline, False)
                    End If
                End If

            Else
                theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                iErrorRow = iErrorRow + 1
            End If
        End If

        If iErrorRow Then

            lValidateErrorCount = lValidateErrorCount + 1
            theFileUploadForm.lstValidationError.Items.Add(strRow)
            theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
        End If
        Exit Function
ErrHandler:
        MsgBox(Err.Description)
    End Function
    ''' <summary>
    ''' Needs at least two fields: an id whose meaning follows strType, then an RMS category.
    ''' Exchange, segment and product at indexes 2 to 4 are optional and are checked only when
    ''' present and non-blank. Unlike the block validators, both the separator failure and the error
    ''' handler here raise iErrorRow and lValidateErrorCount.
    ''' </summary>
    Public Function CheckRMSCategoryAssign(ByVal strType As String, ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        Dim arrRow() As String
        On Error GoTo ErrHandler
        If strRow <> "" Then
            arrRow = Split(strRow, "|")
            ' Both counters rise before leaving, but the row is not echoed to the list because the
            ' closing block is skipped.
            If UBound(arrRow) = 0 Then
                MsgBox("Seperator has to be '|'")
                iErrorRow = iErrorRow + 1
                lValidateErrorCount = lValidateErrorCount + 1
                Exit Function
            End If
            If UBound(arrRow) >= 1 Then
                If strType = "User" Then
                    ' Ids are trimmed here, so a space-only id counts as blank.
                    If Trim(arrRow(0)) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("User Id field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                    End If
                ElseIf strType = "Account" Then
                    If Trim(arrRow(0)) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Account Id field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                    End If
                ElseIf strType = "Branch" Then
                    If Trim(arrRow(0)) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Branch Id field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                    End If
                ElseIf strType = "ClientGroup" Then
                    If Trim(arrRow(0)) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("ClientGroup Id field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                    End If
                End If


                ' With the broker postfix box ticked, the lookup key is the trimmed category plus
                ' '-' and BrokerCode; for category ' GOLD ' and BrokerCode 'AB' the key is
                ' 'GOLD-AB'. Otherwise the trimmed category alone must be in ArrCategory.
                If theFileUploadForm.chkPostFixBroker.Checked Then
                    If Not ArrCategory.Contains(Trim(arrRow(1)) & "-" & BrokerCode) Then
                        theFileUploadForm.lstValidationError.Items.Add(Trim(arrRow(1) & "-" & BrokerCode) & " Category doesn't exist , Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                Else
                    If Not ArrCategory.Contains(Trim(arrRow(1))) Then
                        theFileUploadForm.lstValidationError.Items.Add(Trim(arrRow(1)) & " Category doesn't exist , Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If

                If UBound(arrRow) >= 2 Then
                    If Trim(arrRow(2)) <> "" Then
                        ' Blank is allowed, but a non-blank exchange is compared untrimmed and
                        ' case-sensitively against the ten codes.
                        If arrRow(2) <> "NSE" And arrRow(2) <> "BSE" And arrRow(2) <> "NCX" And arrRow(2) <> "CDS" And arrRow(2) <> "DGCX" And arrRow(2) <> "MFSS" And arrRow(2) <> "MCX" And arrRow(2) <> "MCXSX" And arrRow(2) <> "USE" And arrRow(2) <> "NSEL" Then
                            theFileUploadForm.lstValidationError.Items.Add("Exchange to be set to NSE/BSE/NCX/CDS/DGCX/MFSS/MCX/MCXSX/USE/NSEL if specified in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If

                If UBound(arrRow) >= 3 Then
                    If Trim(arrRow(3)) <> "" Then
                        ' Same pattern for segment: blank is allowed, otherwise the value must be
                        ' one of seven exact codes.
                        If arrRow(3) <> "FO" And arrRow(3) <> "COM" And arrRow(3) <> "CASH" And arrRow(3) <> "MF" And arrRow(3) <> "CUR" And arrRow(3) <> "SPOT" And arrRow(3) <> "SLBM" Then
                            theFileUploadForm.lstValidationError.Items.Add("Segment to have values FO/COM/CASH/MF/CUR/SPOT/SLBM if specified in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If

                If UBound(arrRow) >= 4 Then
                    If Trim(arrRow(4)) <> "" Then
                        ' Array.BinarySearch returns a negative number when the value is absent.
                        ' It gives reliable answers only if ProductList is sorted in the default
                        ' comparer's order, so that array must be kept sorted.
                        Dim iProductIndex As Integer = Array.BinarySearch(ProductList, Trim(arrRow(4)))
                        If iProductIndex < 0 Then
                            ' strProductList supplies the text of the allowed products for the
                            ' message.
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

        If iErrorRow Then
            lValidateErrorCount = lValidateErrorCount + 1
            theFileUploadForm.lstValidationError.Items.Add(strRow)
            theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
        End If
        Exit Function
' Unlike the other functions, an unexpected error here counts as a row error and adds to the
' shared counter, though the row itself is not echoed.
ErrHandler:
        MsgBox(Err.Description)
        iErrorRow = iErrorRow + 1
        lValidateErrorCount = lValidateErrorCount + 1
    End Function

End Module
