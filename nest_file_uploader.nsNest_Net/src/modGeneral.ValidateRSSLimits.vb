' Validates pipe-separated upload rows in four layouts: one with optional numeric fields (Order
' Value, Qty, Turnover, limits), a segment/rule layout, a dealer/broker exchange and group layout
' with buy and sell limits, and mutual fund holdings. Each function takes one row, its line number
' and a ByRef per-row counter. Each problem found appends a message to
' theFileUploadForm.lstValidationError and raises that counter. A failing row then adds one to the
' module-level lValidateErrorCount and is echoed, followed by a dashed line. CheckRSSScripGroup
' reads SegmentList and strSegmentList, and CheckHoldingsMF reads MutualFundTable, which should be
' filled before these run.
Imports Microsoft.Office.Interop
Imports System.Data.SqlClient
Imports System.Security.Cryptography

Partial Module modGeneral

    ''' <summary>
    ''' Accepts rows of one to nine fields: field 0 must be non-empty, and fields 1 to 7 must be
    ''' numeric when present and non-blank; index 8 is never read. There is no return type or
    ''' Return, so the result is Nothing and the outcome travels only through iErrorRow and
    ''' lValidateErrorCount. Example: "U1|100|abc" splits to UBound 2, field 2 fails IsNumeric,
    ''' iErrorRow goes from 0 to 1, and the row is echoed.
    ''' </summary>
    Public Function CheckRSSLimits(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        Try
            If strRow <> "" Then
                Dim strarray() As String = Split(strRow, "|")
                ' A row with no '|' splits to one element, UBound 0; it still passes the <= 8 test
                ' below, so field 0 is checked as well.
                If UBound(strarray) = 0 Then
                    iErrorRow = iErrorRow + 1
                    theFileUploadForm.lstValidationError.Items.Add("Seperator has to be '|' in Row " & iline)
                End If
                ' The Else branch is reached only by rows of ten or more fields (UBound 9 or
                ' higher).
                If UBound(strarray) <= 8 Then
                    If strarray(0) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("UserId field blank in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                    ' Each UBound guard lets a shorter row skip trailing fields instead of
                    ' indexing past the array; a field that is blank after Trim is also accepted.
                    If UBound(strarray) >= 1 Then
                        If Trim(strarray(1)) <> "" Then
                            If Not (IsNumeric(strarray(1))) Then
                                theFileUploadForm.lstValidationError.Items.Add("Order Value should have a numeric value in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If

                    If UBound(strarray) >= 2 Then
                        If Trim(strarray(2)) <> "" Then
                            If Not (IsNumeric(strarray(2))) Then
                                theFileUploadForm.lstValidationError.Items.Add("Order Qty should have a numeric value in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If

                    If UBound(strarray) >= 3 Then
                        If Trim(strarray(3)) <> "" Then
                            If Not (IsNumeric(strarray(3))) Then
                                theFileUploadForm.lstValidationError.Items.Add("Turnover  should have a numeric value in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If

                    If UBound(strarray) >= 4 Then
                        If Trim(strarray(4)) <> "" Then
                            If Not (IsNumeric(strarray(4))) Then
                                theFileUploadForm.lstValidationError.Items.Add("Gross Expo should have a numeric value in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If
                    If UBound(strarray) >= 5 Then
                        If Trim(strarray(5)) <> "" Then
                            If Not (IsNumeric(strarray(5))) Then
                                theFileUploadForm.lstValidationError.Items.Add("Pending Amount Limit should have a numeric value in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If
                    If UBound(strarray) >= 6 Then
                        If Trim(strarray(6)) <> "" Then
                            If Not (IsNumeric(strarray(6))) Then
                                theFileUploadForm.lstValidationError.Items.Add("MtoM Loss Limit  should have a numeric value in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If
                    If UBound(strarray) >= 7 Then
                        If Trim(strarray(7)) <> "" Then
                            If Not (IsNumeric(strarray(7))) Then
                                theFileUploadForm.lstValidationError.Items.Add("LTP Rate% should have a numeric value in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If
                Else
                    theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                    iErrorRow = iErrorRow + 1
                End If

                ' This reads the cumulative ByRef counter, not just this call's findings, so a
                ' nonzero value passed in echoes the row even when this call found nothing.
                ' Starting from 0, one row adds exactly one to lValidateErrorCount however many
                ' messages it produced.
                If iErrorRow <> 0 Then
                    lValidateErrorCount = lValidateErrorCount + 1
                    theFileUploadForm.lstValidationError.Items.Add(strRow)
                    theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
                End If
            End If
        Catch ex As Exception
            ' An exception skips the echo below and counts the row as an error; messages already
            ' added stay in the list.
            MsgBox(ex.Message)
            iErrorRow = iErrorRow + 1
            lValidateErrorCount = lValidateErrorCount + 1
        End Try
    End Function

    ''' <summary>
    ''' Requires exactly five fields (UBound 4). Field 0 must be non-empty and field 1 must be in
    ''' SegmentList. Field 2 is not read, field 3 must be non-blank after Trim, and field 4 must be
    ''' numeric if non-blank.
    ''' </summary>
    Public Function CheckRSSScripGroup(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        Try
            If strRow <> "" Then
                Dim strarray() As String = Split(strRow, "|")
                ' A row with no '|' also fails the UBound = 4 test, so it gets this message and
                ' the field-count message, and iErrorRow rises by 2.
                If UBound(strarray) = 0 Then
                    iErrorRow = iErrorRow + 1
                    theFileUploadForm.lstValidationError.Items.Add("Seperator has to be '|' in Row " & iline)
                End If
                If UBound(strarray) = 4 Then
                    If strarray(0) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("UserId field blank in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                    ' Case-sensitive and untrimmed, so " NSE" or "nse" is not found. A SegmentList
                    ' of Nothing throws here and the Catch counts the row as an error.
                    Dim res As Integer = Array.BinarySearch(SegmentList, strarray(1))
                    ' Array.BinarySearch returns a negative number (the complement of the
                    ' insertion point) when the value is absent, and its answer is only reliable
                    ' if SegmentList is sorted under the default string comparer.
                    If res < 0 Then
                        ' strSegmentList only appears in the message text; the check itself uses
                        ' SegmentList.
                        theFileUploadForm.lstValidationError.Items.Add("Segemnt Enabled to be " & strSegmentList & " in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                    If Trim(strarray(3)) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Rules gross_expo field blank in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If

                    If Trim(strarray(4)) <> "" Then
                        If Not (IsNumeric(strarray(4))) Then
                            theFileUploadForm.lstValidationError.Items.Add("Limit set should have a numeric value in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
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
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            iErrorRow = iErrorRow + 1
            lValidateErrorCount = lValidateErrorCount + 1
        End Try
    End Function

    ''' <summary>
    ''' Requires exactly six fields (UBound 5); index 2 is not read. Unlike the two functions above,
    ''' the limits here are not optional: IsNumeric("") is False, so a blank buy or sell limit is an
    ''' error.
    ''' </summary>
    Public Function CheckDealerBrokerScripGroup(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        Try
            If strRow <> "" Then
                Dim strarray() As String = Split(strRow, "|")
                If UBound(strarray) = 0 Then
                    iErrorRow = iErrorRow + 1
                    theFileUploadForm.lstValidationError.Items.Add("Seperator has to be '|' in Row " & iline)
                End If
                If UBound(strarray) = 5 Then
                    If strarray(0) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("DealerId/BrokerId field blank in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                    ' The match is exact, case-sensitive and untrimmed, so "nse" or "NSE " is
                    ' rejected.
                    If strarray(1) <> "NSE" And strarray(1) <> "BSE" Then
                        theFileUploadForm.lstValidationError.Items.Add("Exchange to be NSE or BSE in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                    ' Not trimmed, so a group made only of spaces passes.
                    If strarray(3) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Group field blank in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                    If Not (IsNumeric(strarray(4))) Then
                        theFileUploadForm.lstValidationError.Items.Add("Buy Limit should have a numeric value in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                    If Not (IsNumeric(strarray(5))) Then
                        theFileUploadForm.lstValidationError.Items.Add("Sell Limit should have a numeric value in Row " & iline)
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
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            iErrorRow = iErrorRow + 1
            lValidateErrorCount = lValidateErrorCount + 1
        End Try
    End Function

    ''' <summary>
    ''' Accepts rows of nine or ten fields. It checks the account, the symbol and series, the
    ''' quantities, the collateral flag and the settlement mode with folio, then looks up symbol and
    ''' series in MutualFundTable.
    ''' </summary>
    Public Function CheckHoldingsMF(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        Try
            If strRow <> "" Then
                Dim strarray() As String = Split(strRow, "|")
                If UBound(strarray) = 0 Then
                    iErrorRow = iErrorRow + 1
                    theFileUploadForm.lstValidationError.Items.Add("Seperator has to be '|' in Row " & iline)
                End If
                ' Inside this branch indexes 0 to 8 always exist, so the UBound guards for 4
                ' through 8 below always hold; only index 9 depends on the row length.
                If UBound(strarray) >= 8 And UBound(strarray) <= 9 Then
                    If strarray(0) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                    End If
                    If Trim(strarray(1)) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("MF Symbol field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                        ' This call gets no iErrorRow and its return value is discarded, so
                        ' nothing it reports raises this row's count here.
                        CheckWidth(strarray(1), 10, "MF Symbol", iline, False)
                    End If
                    If Trim(strarray(2)) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("MF Series field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                        CheckWidth(strarray(2), 2, "MF Series", iline, False)
                    End If
                    If Not (IsNumeric(strarray(3))) Then
                        theFileUploadForm.lstValidationError.Items.Add("Quantity field should have a numeric value in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                        ' IsNumeric already passed, so Val gives the full value. For example, "-5"
                        ' is rejected, while 0 is accepted.
                        If Val(strarray(3)) < 0 Then
                            theFileUploadForm.lstValidationError.Items.Add("Quantity field should be positive numeric value in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                    If UBound(strarray) >= 4 Then
                        ' Val returns a Double and "0" and "1" are converted to numbers for the
                        ' comparison, so any value whose leading number is 0 or 1 passes. "1", "
                        ' 1", "0.0", "1abc" and a blank field (Val("") = 0) all pass, while "2" or
                        ' "1.5" fails.
                        If (Val(strarray(4)) <> "0") And (Val(strarray(4)) <> "1") Then
                            theFileUploadForm.lstValidationError.Items.Add("Is Collateral is not set to 1 or 0 in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If

                    If UBound(strarray) >= 5 Then
                        If Trim(strarray(5)) <> "" Then
                            If Not (IsNumeric(strarray(5))) Then
                                theFileUploadForm.lstValidationError.Items.Add("Collateral Quantity field should have a numeric value in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            Else
                                If Val(strarray(5)) < 0 Then
                                    theFileUploadForm.lstValidationError.Items.Add("Collateral Quantity field should be positive numeric value in Row " & iline)
                                    iErrorRow = iErrorRow + 1
                                Else
                                    ' Compared with Val of field 3. Holdings 100 with collateral
                                    ' 150 fails, and 100 with 100 passes. If field 3 already
                                    ' failed IsNumeric, Val gives its leading digits or 0 (for
                                    ' "abc", 0), so any positive collateral adds a second error.
                                    If Val(strarray(5)) > Val(strarray(3)) Then
                                        theFileUploadForm.lstValidationError.Items.Add("Collateral qty has to be less than Holdings qty in Row " & iline)
                                        iErrorRow = iErrorRow + 1
                                    End If
                                End If
                            End If
                        End If
                    End If

                    If UBound(strarray) >= 6 Then
                        If Trim(strarray(6)) <> "" Then
                            If Not (IsNumeric(strarray(6))) Then
                                theFileUploadForm.lstValidationError.Items.Add("Haircut field should have a numeric value in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If

                    If UBound(strarray) >= 7 Then
                        If Trim(strarray(7)) <> "" Then
                            If Not (IsNumeric(strarray(7))) Then
                                theFileUploadForm.lstValidationError.Items.Add("Withheld Holding Qty field should have a numeric value in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If

                    If UBound(strarray) >= 8 Then
                        If Trim(strarray(8)) <> "" Then
                            ' The comparison is case-sensitive after Trim, so "demat" is rejected;
                            ' a blank field gets the same message through the Else branch.
                            If Trim(strarray(8)) <> "Physical" And Trim(strarray(8)) <> "Demat" Then
                                theFileUploadForm.lstValidationError.Items.Add("Mode of settlement has to be Physical or Demat in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        Else
                            theFileUploadForm.lstValidationError.Items.Add("Mode of settlement has to be Physical or Demat in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If

                    If UBound(strarray) >= 9 Then
                        ' With only nine fields this block is skipped, so a Physical row that has
                        ' no folio field at all passes. The repeated blank test inside adds
                        ' nothing to the outer one.
                        If Trim(strarray(9)) = "" Then
                            If Trim(strarray(8)) = "Physical" And Trim(strarray(9)) = "" Then
                                theFileUploadForm.lstValidationError.Items.Add("Folio number cannot be blank if Mode of settlement is Physical. in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If

                    ' The lookup runs only for a non-blank symbol, but the series is used even if
                    ' blank, so a blank series searches for Series=''. A miss adds one more error
                    ' on top of any blank or width messages already given.
                    If Trim(strarray(1)) <> "" Then
                        Dim MatchedRows() As DataRow
                        ' Doubling single quotes keeps a symbol such as O'X from breaking the
                        ' filter expression. Otherwise Select throws and the Catch counts the row as an error.
                        MatchedRows = MutualFundTable.Select("Symbol='" & Replace(Trim(strarray(1)), "'", "''") & "' AND Series='" & Replace(Trim(strarray(2)), "'", "''") & "'")
                        ' Any match is accepted, including several rows for the same symbol and
                        ' series.
                        If MatchedRows.Length > 0 Then

                        Else
                            theFileUploadForm.lstValidationError.Items.Add("Mismatch with the mf_security.txt file in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If

                Else
                    theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                    iErrorRow = iErrorRow + 1
                End If
            End If

            ' Unlike the other three functions, this check sits outside If strRow <> "", so an
            ' empty row is echoed too when iErrorRow arrives nonzero.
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
End Module
