' Validates one pipe-separated line of an upload file, with one function for each expected row
' layout. Each function splits the row on '|', checks how many fields it has, and then checks the
' fields in order. For each problem found, it adds a message to lstValidationError on
' theFileUploadForm and raises the caller's ByRef iErrorRow. When the count is nonzero at the end,
' it also adds the raw row and a dashed separator to the same list. The caller runs the row loop,
' passes the line number used in messages and owns the error count; the functions share no other
' state.
Imports OmneStreamEngine
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.excel.XlFileFormat

Partial Module modGeneral
    ''' <summary>
    ''' Checks a row that must have exactly 18 fields. The function is declared without a return
    ''' type and never assigns a result, so callers get Nothing back; the outcome is carried only by
    ''' the list entries and iErrorRow.
    ''' </summary>
    Public Function CheckGeneralBlockUnBlock(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)

        ' Any runtime error jumps to errhand. Errors already counted stay in iErrorRow, but the
        ' row echo at the end is skipped.
        On Error GoTo errhand
        ' An empty row skips every check but still reaches the echo at the end, so it is listed
        ' only if iErrorRow was already nonzero when passed in.
        If strRow <> "" Then
            Dim strValues As String()
            strValues = Split(strRow, "|")
            ' Split returns a single element when the row has no '|', so UBound 0 means a row like
            ' "U1 B SQROFF". This path shows a message box and returns without counting an error
            ' or echoing the row.
            If UBound(strValues) = 0 Then
                MsgBox("Seperator has to be '|'")
                Exit Function
            End If
            ' UBound 17 means exactly 18 fields. Any other count, for example 17 fields, is logged
            ' as a single "No sufficient fields" error and no field is checked.
            If UBound(strValues) = 17 Then
                ' UserId is checked only for empty text, without trimming, so a value made only of
                ' spaces passes.
                If strValues(0) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("UserId field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else
                End If

                If strValues(0) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("UserId field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else
                End If

                If strValues(0) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("UserId field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else
                End If

                If strValues(0) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("UserId field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else
                End If

                If strValues(0) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("UserId field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else
                End If

                If strValues(0) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("UserId field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else
                End If


                ' Buy/Sell is optional: an empty field is skipped. Otherwise the trimmed value
                ' must equal B or S, so " S " passes while "BS" is logged.
                If strValues(1) <> "" Then
                    If Trim(strValues(1)) <> "B" And Trim(strValues(1)) <> "S" Then
                        theFileUploadForm.lstValidationError.Items.Add("Buy/Sell field to be B or S in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If

                ' Field 2 is mandatory: an empty or all-space value trims to "" and is logged.
                ' Both comparisons use And without short-circuiting, so both are always evaluated.
                If Trim(strValues(2)) <> "SQROFF" And Trim(strValues(2)) <> "NON-SQROFF" Then
                    theFileUploadForm.lstValidationError.Items.Add("Buy/Sell field to be SQROFF or NON-SQROFF in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If

                If UBound(strValues) = 3 Then
                    If strValues(3) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Symbol field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                        CheckWidth(strValues(3) + "", 10, "Symbol", iline, False)
                    End If
                End If
                If UBound(strValues) = 4 Then
                    If strValues(4) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Instrument name  field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                        CheckWidth(strValues(4) + "", 6, "Instrument name ", iline, False)
                    End If
                End If


            Else
                theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                iErrorRow = iErrorRow + 1
            End If
        End If
        ' This test reads the running count passed in, not only the errors from this row. A caller
        ' that carries the count across rows will see every later row echoed as well.
        If iErrorRow <> 0 Then
            theFileUploadForm.lstValidationError.Items.Add(strRow)
            theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
        End If
        Exit Function
' The error text is shown in a message box rather than added to the validation list.
errhand:
        MsgBox(Err.Description)
        Exit Function
    End Function
    ''' <summary>
    ''' Checks a row with three or four fields: UserId, Buy/Sell, the square-off flag and,
    ''' optionally, an exchange code.
    ''' </summary>
    Public Function CheckUserDealerBlock(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)

        On Error GoTo errhand
        If strRow <> "" Then
            Dim strValues As String()
            strValues = Split(strRow, "|")
            If UBound(strValues) = 0 Then
                MsgBox("Seperator has to be '|'")
                Exit Function
            End If
            ' "U1|B|SQROFF" has UBound 2 and "U1|B|SQROFF|nse_cm" has UBound 3; both are checked.
            ' A row with five or more fields fails here, as does a row with only two.
            If UBound(strValues) >= 2 And UBound(strValues) <= 3 Then
                If strValues(0) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("UserId field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else
                    ' CheckWidth is given the field text, a width of 15, a label and the line
                    ' number. Its result is ignored, and since iErrorRow is not passed to it, it
                    ' cannot change this count.
                    CheckWidth(strValues(0) + "", 15, "UserId", iline, False)
                End If
                ' Buy/Sell follows the same rule as in the other functions: it may be empty,
                ' otherwise its trimmed value must be B or S.
                If strValues(1) <> "" Then
                    If Trim(strValues(1)) <> "B" And Trim(strValues(1)) <> "S" Then
                        theFileUploadForm.lstValidationError.Items.Add("Buy/Sell field to be B or S in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If

                If Trim(strValues(2)) <> "SQROFF" And Trim(strValues(2)) <> "NON-SQROFF" Then
                    theFileUploadForm.lstValidationError.Items.Add("Buy/Sell field to be SQROFF or NON-SQROFF in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If

                If UBound(strValues) = 3 Then
                    ' The exchange code is compared untrimmed and must match one of the three
                    ' values exactly, so " nse_cm" with a leading space is logged.
                    If strValues(3) <> "nse_cm" And strValues(3) <> "bse_cm" And strValues(3) <> "nse_fo" Then
                        theFileUploadForm.lstValidationError.Items.Add("Exchange field to be set to nse_cm/bse_cm/nse_fo in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If

            Else
                theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                iErrorRow = iErrorRow + 1
            End If
        End If
        ' The echo depends on the cumulative ByRef count, as in every function here.
        If iErrorRow <> 0 Then
            theFileUploadForm.lstValidationError.Items.Add(strRow)
            theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
        End If
        Exit Function
errhand:
        MsgBox(Err.Description)
        Exit Function
    End Function
    ''' <summary>
    ''' Checks a row with at least three fields, where an optional Symbol (width 10) and Series
    ''' (width 2) may follow.
    ''' </summary>
    Public Function CheckUserDealerBlockNSE(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)

        On Error GoTo errhand
        If strRow <> "" Then
            Dim strValues As String()
            strValues = Split(strRow, "|")
            If UBound(strValues) = 0 Then
                MsgBox("Seperator has to be '|'")
                Exit Function
            End If
            ' Only a lower bound applies here, so rows with any number of fields from three up
            ' reach the checks.
            If UBound(strValues) >= 2 Then
                If strValues(0) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("UserId field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else
                    CheckWidth(strValues(0) + "", 15, "UserId", iline, False)
                End If
                If strValues(1) <> "" Then
                    If Trim(strValues(1)) <> "B" And Trim(strValues(1)) <> "S" Then
                        theFileUploadForm.lstValidationError.Items.Add("Buy/Sell field to be B or S in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If

                If Trim(strValues(2)) <> "SQROFF" And Trim(strValues(2)) <> "NON-SQROFF" Then
                    theFileUploadForm.lstValidationError.Items.Add("Buy/Sell field to be SQROFF or NON-SQROFF in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If
                ' Each optional field is checked only when it is the last field in the row. With
                ' five fields (UBound 4), Symbol is not checked, and fields past index 4 are never
                ' examined.
                If UBound(strValues) = 3 Then
                    If strValues(3) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Symbol field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                        ' As with UserId, the width check's result is not counted in iErrorRow.
                        CheckWidth(strValues(3) + "", 10, "Symbol", iline, False)
                    End If
                End If
                ' Series is checked only when the row has exactly five fields; a blank Series is
                ' counted, and a filled one goes to CheckWidth with width 2.
                If UBound(strValues) = 4 Then
                    If strValues(4) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Series field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                        CheckWidth(strValues(4) + "", 2, "Series", iline, False)
                    End If
                End If
            Else
                theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                iErrorRow = iErrorRow + 1
            End If
        End If
        If iErrorRow <> 0 Then
            theFileUploadForm.lstValidationError.Items.Add(strRow)
            theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
        End If
        Exit Function
errhand:
        MsgBox(Err.Description)
        Exit Function
    End Function
    ''' <summary>
    ''' Checks a row with at least three fields, where field 3 is a numeric script code.
    ''' </summary>
    Public Function CheckUserDealerBlockBSE(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)

        On Error GoTo errhand
        If strRow <> "" Then
            Dim strValues As String()
            strValues = Split(strRow, "|")
            If UBound(strValues) = 0 Then
                MsgBox("Seperator has to be '|'")
                Exit Function
            End If

            ' Only a lower bound applies, and field 3 is examined only when the row has exactly
            ' four fields.
            If UBound(strValues) >= 2 Then
                If strValues(0) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("UserId field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else
                    CheckWidth(strValues(0) + "", 15, "UserId", iline, False)
                End If
                If strValues(1) <> "" Then
                    If Trim(strValues(1)) <> "B" And Trim(strValues(1)) <> "S" Then
                        theFileUploadForm.lstValidationError.Items.Add("Buy/Sell field to be B or S in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If

                If Trim(strValues(2)) <> "SQROFF" And Trim(strValues(2)) <> "NON-SQROFF" Then
                    theFileUploadForm.lstValidationError.Items.Add("Buy/Sell field to be SQROFF or NON-SQROFF in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If

                If UBound(strValues) = 3 Then
                    ' Val reads the leading number from the text. "532" passes; "", "abc" and "0"
                    ' all give 0 and are logged with the "blank" message; "12ab" gives 12 and
                    ' passes.
                    If Val(strValues(3)) = 0 Then
                        theFileUploadForm.lstValidationError.Items.Add("Scripcode field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1

                    End If
                End If

            Else
                theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                iErrorRow = iErrorRow + 1
            End If
        End If
        If iErrorRow <> 0 Then
            theFileUploadForm.lstValidationError.Items.Add(strRow)
            theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
        End If
        Exit Function
errhand:
        MsgBox(Err.Description)
        Exit Function
    End Function
    ''' <summary>
    ''' Has the same structure as CheckUserDealerBlockNSE, except that field 4 is an instrument name
    ''' checked against width 6.
    ''' </summary>
    Public Function CheckUserDealerBlockNSEFO(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)

        On Error GoTo errhand
        If strRow <> "" Then
            Dim strValues As String()
            strValues = Split(strRow, "|")
            If UBound(strValues) = 0 Then
                MsgBox("Seperator has to be '|'")
                Exit Function
            End If

            ' At least three fields are required, with no upper limit.
            If UBound(strValues) >= 2 Then
                If strValues(0) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("UserId field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else
                    CheckWidth(strValues(0) + "", 15, "UserId", iline, False)
                End If
                If strValues(1) <> "" Then
                    If Trim(strValues(1)) <> "B" And Trim(strValues(1)) <> "S" Then
                        theFileUploadForm.lstValidationError.Items.Add("Buy/Sell field to be B or S in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If

                If Trim(strValues(2)) <> "SQROFF" And Trim(strValues(2)) <> "NON-SQROFF" Then
                    theFileUploadForm.lstValidationError.Items.Add("Buy/Sell field to be SQROFF or NON-SQROFF in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If

                ' Symbol is checked only when it is the last field, that is, when the row has
                ' exactly four fields.
                If UBound(strValues) = 3 Then
                    If strValues(3) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Symbol field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                        CheckWidth(strValues(3) + "", 10, "Symbol", iline, False)
                    End If
                End If
                ' The instrument name is checked only when the row has exactly five fields; in
                ' that case, Symbol at index 3 is skipped by the test above.
                If UBound(strValues) = 4 Then
                    If strValues(4) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Instrument name  field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                        CheckWidth(strValues(4) + "", 6, "Instrument name ", iline, False)
                    End If
                End If
            Else
                ' A row with only two fields lands here and counts as one error, whatever its
                ' content.
                theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                iErrorRow = iErrorRow + 1
            End If
        End If
        ' A nonzero count, including any count carried in from earlier rows, echoes this row and
        ' the separator.
        If iErrorRow <> 0 Then
            theFileUploadForm.lstValidationError.Items.Add(strRow)
            theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
        End If
        Exit Function
errhand:
        MsgBox(Err.Description)
        Exit Function
    End Function
End Module
