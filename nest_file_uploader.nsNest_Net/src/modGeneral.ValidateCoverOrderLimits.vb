' Validates one pipe-delimited upload row per call for open interest limits, cover order trigger
' percentages (general, NSE and BSE layouts) and open order quantity limits. Each routine splits
' the row on '|', checks the field count, then checks each field in turn, writing messages to the
' upload form's validation list and adding one to the caller's ByRef iErrorRow for each failed
' check. If iErrorRow is non-zero at the end, the raw row and a dashed line are listed and the
' module-wide lValidateErrorCount rises by one, so that counter counts rows, not individual
' failures. The shared iDataRow rises for each row that reaches the field checks, whether or not
' they pass. Width and expiry checks go to CheckWidth and CheckExpiryDate, which are not handed
' iErrorRow.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
Imports System.Math
Imports ENCDECLib
Imports System.Data.OleDb

Partial Module modGeneral

    ''' <summary>
    ''' Checks an open interest limit row laid out as exchange, instrument, symbol, expiry and then
    ''' limit columns. strOption chooses where the limit sits: "Expirywise" reads column 4,
    ''' "Symbolwise" reads column 6, and any other value skips the limit check. The function never
    ''' assigns a return value, so its results come back only through iErrorRow and the shared
    ''' counters.
    ''' </summary>
    Public Function CheckOpenInterestLimit(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer, ByVal strOption As String)
        Try
            Dim strArr() As String
            Dim i As Integer
            If strRow <> "" Then
                strArr = Split(strRow, "|")
                ' A row with no "|" splits into a single element (UBound 0). It gets a message box,
                ' is counted as an error and exits early, so it is not listed and does not raise iDataRow.
                If UBound(strArr) = 0 Then
                    MsgBox("Seperator has to be '|'")
                    iErrorRow = iErrorRow + 1
                    lValidateErrorCount = lValidateErrorCount + 1
                    Exit Function
                ElseIf UBound(strArr) >= 4 Then
                    ' With five or more fields, the exchange code must equal one of these six
                    ' values exactly.
                    If strArr(0) <> "NFO" And strArr(0) <> "BFO" And strArr(0) <> "CDS" And strArr(0) <> "BCD" And strArr(0) <> "NCDEX" And strArr(0) <> "MCX" Then
                        theFileUploadForm.lstValidationError.Items.Add("Exchange to be NFO,BFO,CDS,BCD,NCDEX,MCX in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                Else
                    ' Rows of two to four fields (UBound 1 to 3) take this branch with no exchange
                    ' check. The checks below still run, guarded by UBound wherever a column may
                    ' be missing.
                    theFileUploadForm.lstValidationError.Items.Add("Exchange field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If

                ' strArr(1) always exists here, because a one-field row has already exited above.
                If strArr(1) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Instrument Name field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else
                    CheckWidth(strArr(1), 6, "Instrument Name", iline, False)
                End If
                ' OrElse short-circuits, so a two-field row such as "NFO|FUTIDX" (UBound 1) is
                ' reported as a blank symbol instead of reading past the end of the array.
                If UBound(strArr) < 2 OrElse strArr(2) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Symbol field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else
                    CheckWidth(strArr(2), 10, "Symbol", iline, False)
                End If
                ' Expiry is optional. When present, it is upper-cased before CheckExpiryDate
                ' receives it with the width argument 6.
                If UBound(strArr) >= 3 AndAlso strArr(3) <> "" Then
                    CheckExpiryDate(UCase(strArr(3)), 6, "Expiry Date", iline)
                End If
                If strOption = "Expirywise" Then
                    If UBound(strArr) >= 4 Then
                        ' A blank or whitespace-only limit is accepted. Only a non-blank value
                        ' must pass IsNumeric.
                        If Trim(strArr(4)) <> "" Then
                            If Not IsNumeric(strArr(4)) Then
                                theFileUploadForm.lstValidationError.Items.Add("Open Interest Limit value has to be numeric in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If
                ElseIf strOption = "Symbolwise" Then
                    ' Symbolwise takes the limit from column 6, so a row of five or six fields
                    ' skips the limit check, and columns 4 and 5 are not examined in this mode.
                    If UBound(strArr) >= 6 Then
                        If Trim(strArr(6)) <> "" Then
                            If Not IsNumeric(strArr(6)) Then
                                theFileUploadForm.lstValidationError.Items.Add("Open Interest Limit value has to be numeric in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If
                End If
                ' Counted as a data row even when checks above have failed. Only a row without a
                ' separator or an exception stops this increment.
                iDataRow = iDataRow + 1
            Else
                ' An empty row is reported as lacking fields here, whereas the cover order
                ' routines below pass an empty row by with no message.
                theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                iErrorRow = iErrorRow + 1
            End If
            ' This test sees any non-zero iErrorRow passed in as well as errors from this row, so
            ' a row is judged on its own only if the caller passes 0. For example, a row with a
            ' blank symbol and a non-numeric limit leaves iErrorRow at 2 but raises
            ' lValidateErrorCount by only 1.
            If iErrorRow <> 0 Then
                lValidateErrorCount = lValidateErrorCount + 1
                theFileUploadForm.lstValidationError.Items.Add(strRow)
                theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
            End If
        Catch ex As Exception
            ' An exception skips the summary block above, so that row is not echoed; the message
            ' box reports it and the row is counted in lValidateErrorCount.
            MsgBox(ex.Message)
            iErrorRow = iErrorRow + 1
            lValidateErrorCount = lValidateErrorCount + 1
        End Try
    End Function
    ''' <summary>
    ''' Checks a cover order trigger row laid out as instrument, symbol, expiry, two columns that
    ''' are not read, trigger percentage, lower trigger percentage, then optional bracket risk,
    ''' cover risk, buy lower, sell lower and exchange columns.
    ''' </summary>
    Public Sub CheckCoverOrderTriggerPercenatge(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        Try
            Dim strArr() As String
            Dim i As Integer
            ' An empty row skips every check and adds no message. It is listed below only if
            ' iErrorRow was already non-zero on entry.
            If (strRow <> "") Then
                strArr = Split(strRow, "|")
                ' A row with no '|' is counted directly in lValidateErrorCount and exits before
                ' the summary block, so it is never echoed to the list.
                If (UBound(strArr) = 0) Then
                    MsgBox("Seperator has to be '|'")
                    iErrorRow = iErrorRow + 1
                    lValidateErrorCount = lValidateErrorCount + 1
                    Exit Sub
                ElseIf (UBound(strArr) >= 6) AndAlso Not (UBound(strArr) > 11) Then
                    If strArr(0) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Instrument Name field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                        CheckWidth(strArr(0), 6, "Instrument Name", iline, False)
                    End If
                    If strArr(1) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Symbol field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                        CheckWidth(strArr(1), 10, "Symbol", iline, False)
                    End If
                    ' Expiry is optional and is upper-cased before CheckExpiryDate sees it.
                    If strArr(2) <> "" Then
                        CheckExpiryDate(UCase(strArr(2)), 6, "Expiry Date", iline)
                    End If
                    ' IsNumeric returns False for an empty string, so columns 5 and 6 are
                    ' required, not optional like the columns that follow.
                    If Not IsNumeric(strArr(5)) Then
                        theFileUploadForm.lstValidationError.Items.Add("Trigger price Precentage value has to be numeric in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                    If Not IsNumeric(strArr(6)) Then
                        theFileUploadForm.lstValidationError.Items.Add("Lower Trigger Percentage  value has to be numeric in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                    ' Each optional column is read only when the row is long enough to hold it,
                    ' and a blank or whitespace-only value is allowed.
                    If UBound(strArr) >= 7 Then
                        If Trim(strArr(7)) <> "" Then
                            If Not IsNumeric(strArr(7)) Then
                                theFileUploadForm.lstValidationError.Items.Add("Bracket Order Risk Factor value has to be numeric in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If
                    If UBound(strArr) >= 8 Then
                        If Trim(strArr(8)) <> "" Then
                            If Not IsNumeric(strArr(8)) Then
                                theFileUploadForm.lstValidationError.Items.Add("Cover Order Risk Factor  value has to be numeric in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If
                    If UBound(strArr) >= 9 Then
                        If Trim(strArr(9)) <> "" Then
                            If Not IsNumeric(strArr(9)) Then
                                theFileUploadForm.lstValidationError.Items.Add("Buy Lower Trigger Percentage  value has to be numeric in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If
                    If UBound(strArr) >= 10 Then
                        If Trim(strArr(10)) <> "" Then
                            If Not IsNumeric(strArr(10)) Then
                                theFileUploadForm.lstValidationError.Items.Add("Sell Lower Trigger Percentage  value has to be numeric in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If
                    If UBound(strArr) >= 11 Then
                        If Trim(strArr(11)) <> "" Then
                            ' When given, the exchange must be one of four values, a different set
                            ' from the one CheckOpenInterestLimit accepts.
                            If (strArr(11) <> "NSE-COM") And (strArr(11) <> "BSE-COM") And (strArr(11) <> "BFO") And (strArr(11) <> "BCD") Then
                                theFileUploadForm.lstValidationError.Items.Add("Exchange to be set to NSE-COM, BSE-COM, BFO or BCD in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If
                    ' Raised for every row that passed the field-count test, including rows with
                    ' field errors.
                    iDataRow = iDataRow + 1
                Else
                    ' Rows with too many fields land here as well: a 13-field row (UBound 12) gets
                    ' the same "No sufficient fields" message as a 6-field row.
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
            Exit Sub
        End Try
    End Sub
    '*********Cover Order Upload NSE*************
    Public Sub CheckCoverOrderTriggerPercenatgeNSE(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        ' Checks the NSE cover order layout: symbol, series, trigger percentage, lower trigger
        ' percentage, then up to four optional numeric columns (bracket risk, cover risk, buy
        ' lower, sell lower). There is no instrument, expiry or exchange column.
        Try
            Dim strArr() As String
            Dim i As Integer
            If (strRow <> "") Then
                strArr = Split(strRow, "|")
                If (UBound(strArr) = 0) Then
                    MsgBox("Seperator has to be '|'")
                    iErrorRow = iErrorRow + 1
                    lValidateErrorCount = lValidateErrorCount + 1
                    Exit Sub
                ElseIf (UBound(strArr) >= 3) AndAlso Not (UBound(strArr) > 7) Then
                    ' The symbol is compared untrimmed, so a symbol of only spaces goes on to
                    ' CheckWidth instead of being reported as blank.
                    If strArr(0) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("NSE Symbol field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                        CheckWidth(strArr(0), 10, "Symbol", iline, False)
                    End If
                    ' The series is trimmed before the blank test, so spaces alone count as blank.
                    ' No other check is made on the series.
                    If Trim(strArr(1)) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("NSE Series field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                    ' Columns 2 and 3 are required, because an empty value fails IsNumeric.
                    If Not IsNumeric(strArr(2)) Then
                        theFileUploadForm.lstValidationError.Items.Add("Trigger price Precentage value has to be numeric in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                    If Not IsNumeric(strArr(3)) Then
                        theFileUploadForm.lstValidationError.Items.Add("Lower Trigger Percentage  value has to be numeric in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                    ' Columns 4 to 7 are checked only when present and non-blank, following the
                    ' same pattern as the general layout shifted left.
                    If UBound(strArr) >= 4 Then
                        If Trim(strArr(4)) <> "" Then
                            If Not IsNumeric(strArr(4)) Then
                                theFileUploadForm.lstValidationError.Items.Add("Bracket Order Risk Factor value has to be numeric in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If
                    If UBound(strArr) >= 5 Then
                        If Trim(strArr(5)) <> "" Then
                            If Not IsNumeric(strArr(5)) Then
                                theFileUploadForm.lstValidationError.Items.Add("Cover Order Risk Factor  value has to be numeric in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If
                    If UBound(strArr) >= 6 Then
                        If Trim(strArr(6)) <> "" Then
                            If Not IsNumeric(strArr(6)) Then
                                theFileUploadForm.lstValidationError.Items.Add("Buy Lower Trigger Percentage  value has to be numeric in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If
                    If UBound(strArr) >= 7 Then
                        If Trim(strArr(7)) <> "" Then
                            If Not IsNumeric(strArr(7)) Then
                                theFileUploadForm.lstValidationError.Items.Add("Sell Lower Trigger Percentage  value has to be numeric in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If
                    iDataRow = iDataRow + 1
                Else
                    ' Reached with fewer than 4 or more than 8 fields. An empty strRow never
                    ' reaches this branch.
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
            Exit Sub
        End Try
    End Sub
    '******Cover Order Trigger BSE*********
    Public Sub CheckCoverOrderTriggerPercenatgeBSE(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        ' Checks the BSE cover order layout: scrip code, trigger percentage, lower trigger
        ' percentage, then up to four optional numeric columns in the same order as the NSE
        ' layout.
        Try
            Dim strArr() As String
            Dim i As Integer
            If (strRow <> "") Then
                strArr = Split(strRow, "|")
                If (UBound(strArr) = 0) Then
                    MsgBox("Seperator has to be '|'")
                    iErrorRow = iErrorRow + 1
                    lValidateErrorCount = lValidateErrorCount + 1
                    Exit Sub
                ElseIf (UBound(strArr) >= 2) AndAlso Not (UBound(strArr) > 6) Then
                    If strArr(0) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("BSE Scripcode field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                        ' The scrip code is width-checked under the label "Symbol", so any message
                        ' from CheckWidth names Symbol, not scrip code.
                        CheckWidth(strArr(0), 10, "Symbol", iline, False)
                    End If
                    ' Columns 1 and 2 are required, because a blank value fails IsNumeric.
                    If Not IsNumeric(strArr(1)) Then
                        theFileUploadForm.lstValidationError.Items.Add("Trigger price Precentage value has to be numeric in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                    If Not IsNumeric(strArr(2)) Then
                        theFileUploadForm.lstValidationError.Items.Add("Lower Trigger Percentage  value has to be numeric in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                    ' The optional columns 3 to 6 are read only when present, and blank values are
                    ' allowed.
                    If UBound(strArr) >= 3 Then
                        If Trim(strArr(3)) <> "" Then
                            If Not IsNumeric(strArr(3)) Then
                                theFileUploadForm.lstValidationError.Items.Add("Bracket Order Risk Factor value has to be numeric in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If
                    If UBound(strArr) >= 4 Then
                        If Trim(strArr(4)) <> "" Then
                            If Not IsNumeric(strArr(4)) Then
                                theFileUploadForm.lstValidationError.Items.Add("Cover Order Risk Factor  value has to be numeric in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If
                    If UBound(strArr) >= 5 Then
                        If Trim(strArr(5)) <> "" Then
                            If Not IsNumeric(strArr(5)) Then
                                theFileUploadForm.lstValidationError.Items.Add("Buy Lower Trigger Percentage  value has to be numeric in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If
                    If UBound(strArr) >= 6 Then
                        If Trim(strArr(6)) <> "" Then
                            If Not IsNumeric(strArr(6)) Then
                                theFileUploadForm.lstValidationError.Items.Add("Sell Lower Trigger Percentage  value has to be numeric in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If
                    iDataRow = iDataRow + 1
                Else
                    ' Reached with fewer than 3 or more than 7 fields.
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
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' Checks an open order quantity row of exactly seven fields: segment, instrument, symbol,
    ''' expiry, two columns that are not read, and a required numeric quantity in column 6.
    ''' </summary>
    Public Sub CheckOpenOrderQuantityLimit(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        Try
            Dim strArr() As String
            Dim POS As Integer
            If strRow <> "" Then
                strArr = Split(strRow, "|")
                If UBound(strArr) = 0 Then
                    MsgBox("Seperator has to be '|'")
                    iErrorRow = iErrorRow + 1
                    lValidateErrorCount = lValidateErrorCount + 1
                    Exit Sub
                ElseIf UBound(strArr) = 6 Then
                    ' Array.BinarySearch finds a match reliably only if SegmentList is sorted in
                    ' the default comparer's order. A negative result means not found, and the row
                    ' is then reported using the text in strSegmentList.
                    POS = Array.BinarySearch(SegmentList, strArr(0))
                    If POS < 0 Then
                        theFileUploadForm.lstValidationError.Items.Add("Segemnt Enabled to be " & strSegmentList & " in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                    If strArr(1) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Instrument Name field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                        CheckWidth(strArr(1), 6, "Instrument Name", iline, False)
                    End If
                    If strArr(2) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Symbol field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                        CheckWidth(strArr(2), 10, "Symbol", iline, False)
                    End If
                    ' Expiry is optional and upper-cased before CheckExpiryDate. Columns 4 and 5
                    ' are never examined.
                    If strArr(3) <> "" Then
                        CheckExpiryDate(UCase(strArr(3)), 6, "Expiry Date", iline)
                    End If
                    ' An empty or non-numeric quantity fails, so the last column must always be
                    ' filled.
                    If Not IsNumeric(strArr(6)) Then
                        theFileUploadForm.lstValidationError.Items.Add("Open order Quantity value has to be numeric in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                    ' Counted as a data row even when the segment, name or quantity checks above
                    ' have failed.
                    iDataRow = iDataRow + 1
                Else
                    ' Any field count other than seven lands here, so both a six-field row and an
                    ' eight-field row are rejected with this message.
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
            Exit Sub
        End Try
    End Sub

End Module
