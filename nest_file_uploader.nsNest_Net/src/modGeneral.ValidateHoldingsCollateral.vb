' Checks one pipe-separated holdings and collateral row, field by field by position. Each failed
' rule writes a message to the form's validation list and adds one to the caller's iErrorRow. A
' row must split into 7 to 18 fields: fields 0 to 6 are always checked, and fields 7 to 17 only
' when the row reaches them. If iErrorRow is nonzero after the checks, lValidateErrorCount goes up
' and the raw row is listed under its messages with a dashed divider.
#Region "Imports"

Imports System.Data.SqlClient
Imports System.Reflection
Imports System.Windows.Forms
Imports System.Drawing.Printing

#End Region

Partial Module modGeneral

    ''' <summary>
    ''' The return value is never assigned, so callers learn the outcome from iErrorRow,
    ''' lValidateErrorCount and the list box. iErrorRow is added to, never reset here.
    ''' </summary>
    Public Function CheckHoldingsCollateral(ByVal strRow As String, _
        ByVal iline As Integer, _
        ByRef iErrorRow As Integer)
        On Error GoTo err_Renamed
        Dim aRows() As String
        ' An empty row skips every check. aRows stays unset, which Erase accepts, and nothing is
        ' counted unless iErrorRow came in nonzero.
        If strRow <> "" Then

            aRows = Split(strRow, "|")
            ' No '|' in the row. The message box is shown, and the row is counted and
            ' listed.
            If UBound(aRows) = 0 Then
                MsgBox("Seperator has to be '|'")
                theFileUploadForm.lstValidationError.Items.Add("Seperator has to be '|' in Row " & iline)
                iErrorRow = iErrorRow + 1
            ElseIf (UBound(aRows) >= 6 And UBound(aRows) <= 17) Then
                ' The field is compared untrimmed, so a field of only spaces passes.
                If aRows(0) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else
                End If

                ' Val returns 0 for text that does not start with a number, so a scrip code of
                ' "abc" or "0" counts as missing. The row fails only if the NSE symbol is also
                ' blank after trimming.
                If Val(aRows(1)) = 0 And Trim(aRows(2)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("BSE Scripcode and NSE symbol field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If

                ' A series is required only alongside a symbol, so a row with scrip code 500325
                ' and no symbol may leave field 3 empty.
                If Trim(aRows(2)) <> "" And Trim(aRows(3)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("NSE Series field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If

                ' These tests are untrimmed, so a field of spaces is still passed to CheckWidth.
                ' CheckWidth is not given iErrorRow.
                If aRows(2) <> "" Then
                    CheckWidth(If(aRows(2), ""), 10, "NSE Symbol", iline, False)
                End If
                If aRows(3) <> "" Then
                    CheckWidth(If(aRows(3), ""), 2, "NSE Series", iline, False)
                End If

                ' IsNumeric runs first so the sign check only sees parsable values. "abc" gives
                ' one message, "-5" gives the positive-value message, and "0" passes.
                If Not IsNumeric(aRows(4)) Then
                    theFileUploadForm.lstValidationError.Items.Add("Quantity field should have a numeric value in Row " & iline)
                    iErrorRow = iErrorRow + 1
                Else
                    If Val(aRows(4)) < 0 Then
                        theFileUploadForm.lstValidationError.Items.Add("Quantity field should be positive numeric value in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If

                ' Val yields a Double, and each string is converted to a number for the
                ' comparison. So a blank field (Val of "" is 0) and "1abc" (Val gives 1) both
                ' pass.
                If ((Val(aRows(5)) <> "0") And (Val(aRows(5)) <> "1")) Then
                    theFileUploadForm.lstValidationError.Items.Add("Is Collateral is not set to 1 or 0 in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If
                'aRows(6)
                If aRows(6) <> "0" And aRows(6) <> "1" And aRows(6) <> "2" Then
                    theFileUploadForm.lstValidationError.Items.Add("EvaluationMethod is not set to 0/1/2 (0–CP,1-LTP,2-WC) in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If
                ' With holdings quantity 100, a collateral quantity of 150 fails and 100 passes,
                ' since only a larger value is rejected. If field 4 is text such as "abc", Val
                ' reads it as 0, so any positive collateral quantity here adds a second message.
                If (UBound(aRows) >= 7) Then
                    If Trim(aRows(7)) <> "" Then
                        If Not IsNumeric(aRows(7)) Then
                            theFileUploadForm.lstValidationError.Items.Add("Collateral Quantity field should have a numeric value in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        Else
                            If Val(aRows(7)) < 0 Then
                                theFileUploadForm.lstValidationError.Items.Add("Collateral Quantity field should be positive numeric value in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            Else
                                If Val(aRows(7)) > Val(aRows(4)) Then
                                    theFileUploadForm.lstValidationError.Items.Add("Collateral qty has to be less than Holdings qty in Row" & iline)
                                    iErrorRow = iErrorRow + 1
                                End If
                            End If
                        End If
                    End If
                End If
                ' The haircut is only tested for being numeric, so a negative value passes.
                If (UBound(aRows) >= 8) Then
                    If Trim(aRows(8)) <> "" Then
                        If Not IsNumeric(aRows(8)) Then
                            theFileUploadForm.lstValidationError.Items.Add("Haircut field should have a numeric value in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
                ' Fields 9 and 10 follow the same numeric-then-non-negative pattern as field 7,
                ' but are not compared with field 4.
                If (UBound(aRows) >= 9) Then
                    If Trim(aRows(9)) <> "" Then
                        If Not IsNumeric(aRows(9)) Then
                            theFileUploadForm.lstValidationError.Items.Add("Collateral Update Qty field should have a numeric value in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        Else
                            If Val(aRows(9)) < 0 Then
                                theFileUploadForm.lstValidationError.Items.Add("Collateral Update Qty field should be positive numeric value in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If
                End If
                If (UBound(aRows) >= 10) Then
                    If Trim(aRows(10)) <> "" Then
                        If Not IsNumeric(aRows(10)) Then
                            theFileUploadForm.lstValidationError.Items.Add("Holding Update Qty field should have a numeric value in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        Else
                            If Val(aRows(10)) < 0 Then
                                theFileUploadForm.lstValidationError.Items.Add("Holding Update Qty field should be positive numeric value in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If
                End If

                ' Fields 11 to 13 get only the numeric test, so negative values are accepted.
                If (UBound(aRows) >= 11) Then
                    If Trim(aRows(11)) <> "" Then
                        If Not IsNumeric(aRows(11)) Then
                            theFileUploadForm.lstValidationError.Items.Add("Closing Price field should have a numeric value in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
                If (UBound(aRows) >= 12) Then
                    If Trim(aRows(12)) <> "" Then
                        If Not IsNumeric(aRows(12)) Then
                            theFileUploadForm.lstValidationError.Items.Add("Withheld Holding Qty field should have a numeric value in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
                If (UBound(aRows) >= 13) Then
                    If Trim(aRows(13)) <> "" Then
                        If Not IsNumeric(aRows(13)) Then
                            theFileUploadForm.lstValidationError.Items.Add("Withheld Collateral Qty field should have a numeric value in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
                ' This runs when field 14 or 15 is filled, and field 15 counts as blank when the
                ' row is too short to have it.
                If (UBound(aRows) >= 14) Then
                    Dim strSeries As String = If(UBound(aRows) >= 15, Trim(aRows(15)), "")
                    If Trim(aRows(14)) <> "" Or strSeries <> "" Then
                        ' The two halves form an either-but-not-both test. Symbol "ABC" with a
                        ' blank series fails, and so does a blank symbol with series "EQ". Both
                        ' blank was already excluded by the outer test.
                        If (Trim(aRows(14)) <> "" And strSeries = "") Or (Trim(aRows(14)) = "" And strSeries <> "") Then
                            theFileUploadForm.lstValidationError.Items.Add("MCXSX-EQ Symbol and Series both should have values in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
                If (UBound(aRows) >= 16) Then
                    If Trim(aRows(16)) <> "" Then
                        Dim iPtr_Cap As Integer
                        ' Array.BinarySearch returns a negative number when no element matches. It
                        ' finds matches reliably only if ProductList is sorted for the default
                        ' string comparer, which is case-sensitive, so "x" would not match "X".
                        iPtr_Cap = Array.BinarySearch(ProductList, Trim(aRows(16)))

                        If iPtr_Cap < 0 Then
                            ' strProductList only supplies the message text; the check itself
                            ' depends on ProductList alone.
                            theFileUploadForm.lstValidationError.Items.Add("Product Enabled to be " & strProductList & " in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
                ' Like field 16, this field is searched only when filled.
                If (UBound(aRows) >= 17) Then
                    If Trim(aRows(17)) <> "" Then
                        Dim iPtr_Cap As Integer
                        iPtr_Cap = Array.BinarySearch(ProductList, Trim(aRows(17)))

                        If iPtr_Cap < 0 Then
                            theFileUploadForm.lstValidationError.Items.Add("Target Product Enabled to be " & strProductList & " in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If

            Else
                ' Reached for rows with fewer than 7 or more than 18 fields. A row with no "|"
                ' (UBound 0) gets the separator message instead.
                theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                iErrorRow = iErrorRow + 1

            End If
        End If

        Erase aRows
        ' The Integer is read as a Boolean, so any nonzero value counts and lists this row,
        ' including one carried in from earlier rows.
        If iErrorRow Then
            lValidateErrorCount = lValidateErrorCount + 1
            theFileUploadForm.lstValidationError.Items.Add(strRow)
            theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
        End If
        Exit Function
' Any runtime error, such as ProductList being Nothing, ends the check with a message box. The row
' is then counted as an error but not listed.
err_Renamed:
        MsgBox(Err.Description)
        ' Adding one here makes iErrorRow nonzero after an error even if no check had failed
        ' before it.
        iErrorRow = iErrorRow + 1
        lValidateErrorCount = lValidateErrorCount + 1
    End Function
End Module
