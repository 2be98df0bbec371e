' Validates single pipe-delimited rows of upload files, one function per row layout: position
' limits, and scrip baskets for BSE, NSE, NFO and a set of other exchanges. Each function splits
' the row on '|', rejects a row with no separator, checks that the field count is in its accepted
' range, then checks individual fields, calling CheckWidth, CheckExpiryDate and checkDecimal for
' the finer rules. Findings go to the form's lstValidationError list and are counted in the ByRef
' iErrorRow argument; when that counter is nonzero at the end, the shared lValidateErrorCount
' rises by one and the raw row is listed under a dashed divider. None of the functions assigns a
' return value, so callers read the outcome from iErrorRow and lValidateErrorCount.
Imports System.Reflection
Imports System.Runtime.InteropServices

Partial Module modGeneral

    '*******************Global Objects**********************************************************

    '*****************Validation Functions************************************************************
    Public Function CheckPositionLimitsNFO(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)


         ' Checks a position-limit row: instrument name, symbol, expiry date, strike price and
         ' option type, then up to three limits (broker, account, dealer); fields after the eighth
         ' are not read. Any runtime error jumps to errHandler.
         On Error GoTo errHandler
        ' An empty row skips every field check, so whether it is still tallied below depends only
        ' on the value iErrorRow had on entry.
        If strRow <> "" Then
            Dim strArr() As String
            ' Split keeps empty fields, so "A||B" gives three fields with an empty middle one;
            ' field positions stay fixed even when values are blank.
            strArr = Split(strRow, "|")
            ' A row with no '|' at all shows a message box, goes into the error list, raises
            ' iErrorRow and lValidateErrorCount, so that row is counted as bad, and then leaves
            ' the function.
            If UBound(strArr) = 0 Then
                MsgBox("Seperator has to be '|'")
                theFileUploadForm.lstValidationError.Items.Add("Seperator has to be '|' in Row" & iline)
                iErrorRow += 1
                lValidateErrorCount = lValidateErrorCount + 1
                theFileUploadForm.lstValidationError.Items.Add(strRow)
                theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
                Exit Function
            End If
            ' Six fields (UBound 5) is the minimum because index 5, the broker limit, is read in
            ' every branch below; shorter rows get the 'No sufficient fields' message instead.
            If UBound(strArr) >= 5 Then
                'check instrument name ,symbol, expdt,strikeprice are blank or not, optiontype and broker, account and dealer position limits are valid
                If strArr(0) = "" Then
                    ' Blank tests on instrument name and symbol compare the raw field, so a field
                    ' of only spaces counts as present and goes on to CheckWidth.
                    theFileUploadForm.lstValidationError.Items.Add("Instrument Name field blank in Row" & iline)
                    iErrorRow += 1
                Else
                    ' Width failures are left to CheckWidth, which is given no reference to
                    ' iErrorRow, so it cannot raise this row's counter through its arguments. The
                    ' width limits passed are 6 for the instrument name and 10 for the symbol.
                    CheckWidth(strArr(0), 6, "Instrument Name", iline, False)
                End If

                If strArr(1) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Symbol field blank in Row" & iline)
                    iErrorRow += 1
                Else
                    CheckWidth(strArr(1), 10, "Symbol", iline, False)
                End If
                If strArr(2) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Expiry Date field blank in Row" & iline)
                    iErrorRow += 1
                Else
                    ' The expiry date is upper-cased before CheckExpiryDate sees it, so lower-case
                    ' letters in the date are judged as upper case.
                    CheckExpiryDate(UCase(strArr(2)), 6, "Expiry Date", iline)
                End If
                ' Strike price is only tested for being blank; its value is not checked for being
                ' numeric.
                If strArr(3) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("StrikePrice field blank in Row" & iline)
                    iErrorRow += 1
                End If


                'check optiontype according to instrument name
                If Mid(strArr(0), 1, 3) = "OPT" Then
                    ' The option type in field 4 is checked only when the instrument name starts
                    ' with OPT (must be PE, PA, CE or CA) or FUT (must be XX); any other prefix
                    ' leaves field 4 unchecked. Mid is one-based, so Mid(x, 1, 3) is the first
                    ' three characters.
                    If strArr(4) <> "PE" And strArr(4) <> "PA" And strArr(4) <> "CE" And strArr(4) <> "CA" Then
                        theFileUploadForm.lstValidationError.Items.Add("OptionType field to be PE/PA/CE/CA for OPT in Row" & iline)
                        iErrorRow += 1
                    End If
                Else
                    If Mid(strArr(0), 1, 3) = "FUT" Then
                        If strArr(4) <> "XX" Then
                            theFileUploadForm.lstValidationError.Items.Add("OptionType field has to be XX for FUT in Row" & iline)
                            iErrorRow += 1
                        End If
                    End If
                End If


                'check that broker limit, account limit and dealer limit are numeric
                If UBound(strArr) >= 7 Then
                    ' With eight or more fields all three limits are required. When all three are
                    ' blank this message is added, and each empty field also fails IsNumeric
                    ' below, so such a row collects four messages and iErrorRow rises by 4.
                    If Trim(strArr(5)) = "" And Trim(strArr(6)) = "" And Trim(strArr(7)) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Broker or Account or Dealer Position Limit to be numeric in Row" & iline)
                        iErrorRow += 1
                    End If
                    ' Each limit must be numeric, not negative and pass checkDecimal. VB's Or
                    ' evaluates every operand, so checkDecimal runs even on a non-numeric value.
                    ' For example, a broker limit of -5 passes IsNumeric but Val gives -5, which
                    ' is below zero, so the row is flagged.
                    If IsNumeric(strArr(5)) = False Or Val(strArr(5)) < 0 Or checkDecimal(strArr(5)) = False Then
                        theFileUploadForm.lstValidationError.Items.Add("Broker Position Limit to be numeric in Row" & iline)
                        iErrorRow += 1
                    End If
                    If IsNumeric(strArr(6)) = False Or Val(strArr(6)) < 0 Or checkDecimal(strArr(6)) = False Then
                        theFileUploadForm.lstValidationError.Items.Add("Account Position Limit  to be numeric in Row" & iline)
                        iErrorRow += 1
                    End If
                    If IsNumeric(strArr(7)) = False Or Val(strArr(7)) < 0 Or checkDecimal(strArr(7)) = False Then
                        theFileUploadForm.lstValidationError.Items.Add("Dealer Position Limit  to be numeric in Row" & iline)
                        iErrorRow += 1
                    End If
                Else
                    ' Seven fields: only the broker and account limits are read, each with the
                    ' same three-part test, and no dealer limit is expected.
                    If UBound(strArr) = 6 Then
                        If Trim(strArr(5)) = "" And Trim(strArr(6)) = "" Then
                            theFileUploadForm.lstValidationError.Items.Add("Broker or Account or Dealer Position Limit to be numeric in Row" & iline)
                            iErrorRow += 1
                        End If

                        If IsNumeric(strArr(5)) = False Or Val(strArr(5)) < 0 Or checkDecimal(strArr(5)) = False Then
                            theFileUploadForm.lstValidationError.Items.Add("Broker Position Limit to be numeric in Row" & iline)
                            iErrorRow += 1
                        End If
                        If IsNumeric(strArr(6)) = False Or Val(strArr(6)) < 0 Or checkDecimal(strArr(6)) = False Then
                            theFileUploadForm.lstValidationError.Items.Add("Account Position Limit  to be numeric in Row" & iline)
                            iErrorRow += 1
                        End If
                    Else
                        ' Six fields: only the broker limit is required. Since UBound is at least
                        ' 5 here and neither 6 nor 7 or more, this is the only case left, so this
                        ' test always holds.
                        If UBound(strArr) = 5 Then
                            If Trim(strArr(5)) = "" Then
                                theFileUploadForm.lstValidationError.Items.Add("Broker or Account or Dealer Position Limit to be numeric in Row" & iline)
                                iErrorRow += 1
                            End If
                            If IsNumeric(strArr(5)) = False Or Val(strArr(5)) < 0 Or checkDecimal(strArr(5)) = False Then
                                theFileUploadForm.lstValidationError.Items.Add("Broker Position Limit to be numeric in Row" & iline)
                                iErrorRow += 1
                            End If
                        End If
                    End If
                End If
            Else
                ' Rows of fewer than six fields get this single message and no field is examined.
                theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                iErrorRow += 1
            End If
        End If
        ' iErrorRow is the ByRef counter, so a caller that passes zero for each row gets that row
        ' counted once in lValidateErrorCount however many messages it produced, with the raw row
        ' and a divider listed after its messages.
        If iErrorRow <> 0 Then
            lValidateErrorCount = lValidateErrorCount + 1
            theFileUploadForm.lstValidationError.Items.Add(strRow)
            theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
        End If
        Exit Function
' Reached from any runtime error: the row counts as an error in both counters, messages already
' added stay in the list, and the raw row and divider are not listed.
errHandler:
        MsgBox(Err.Description)
        iErrorRow = iErrorRow + 1
        lValidateErrorCount = lValidateErrorCount + 1
        Exit Function
    End Function


    ''' <summary>
    ''' Checks a BSE scrip basket row: the scrip code in field 0 must be numeric, and the margin
    ''' rate in field 1 must be present and numeric. Runtime errors take the same On Error path as
    ''' in CheckPositionLimitsNFO.
    ''' </summary>
    Public Function CheckBSEScripBasket(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)

        On Error GoTo errHandler
        Dim strArr() As String
        If strRow <> "" Then
            strArr = Split(strRow, "|")
            ' Unlike CheckPositionLimitsNFO, a row with no separator here only shows the message
            ' box and raises both counters; nothing is added to lstValidationError.
            If UBound(strArr) = 0 Then
                MsgBox("Seperator has to be '|'")
                iErrorRow = iErrorRow + 1
                lValidateErrorCount = lValidateErrorCount + 1
                Exit Function
            End If

            ' One-field rows have already left above, so this test accepts two to five fields
            ' (UBound 1 to 4); fields after the second are not examined, and six or more fields
            ' get the insufficient-fields message.
            If UBound(strArr) = 1 Or UBound(strArr) <= 4 Then
                'scripcode is numeric or not
                If Not (IsNumeric(strArr(0))) Then
                    ' IsNumeric is False for an empty string, so a blank scrip code is reported
                    ' with this same message.
                    theFileUploadForm.lstValidationError.Items.Add("Scripcode value has to be numeric in Row" & iline)
                    iErrorRow += 1
                End If
                'check marginRate blank or not
                If (strArr(1)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Margin Rate field is blank in Row" & iline)
                    iErrorRow += 1
                End If
                'Check marginRate is numeric or not
                If (strArr(1)) <> "" Then
                    ' The blank test and this numeric test exclude each other, so the margin-rate
                    ' field produces at most one message.
                    If Not (IsNumeric(strArr(1))) Then
                        theFileUploadForm.lstValidationError.Items.Add("Margin Rate value has to be numeric in Row" & iline)
                        iErrorRow += 1
                    End If
                End If

            Else
                theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                iErrorRow += 1

            End If
        End If
        If iErrorRow <> 0 Then
            lValidateErrorCount = lValidateErrorCount + 1
            theFileUploadForm.lstValidationError.Items.Add(strRow)
            theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
        End If
        Exit Function
errHandler:
        MsgBox(Err.Description)
        iErrorRow = iErrorRow + 1
        lValidateErrorCount = lValidateErrorCount + 1
        Exit Function
    End Function
    ''' <summary>
    ''' Checks an NSE scrip basket row of three to six fields: symbol (width limit 10), series
    ''' (width limit 2) and margin rate, which must be present and numeric.
    ''' </summary>
    Public Function CheckNSEScripBasket(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)

        On Error GoTo errHandler
        Dim strArr() As String
        If strRow <> "" Then
            strArr = Split(strRow, "|")
            If UBound(strArr) = 0 Then
                MsgBox("Seperator has to be '|'")
                iErrorRow = iErrorRow + 1
                lValidateErrorCount = lValidateErrorCount + 1
                Exit Function
            End If

            ' Fields after the third are accepted but not read; seven or more fields are reported
            ' as insufficient.
            If UBound(strArr) >= 2 And UBound(strArr) <= 5 Then
                'check symbol is blank or not
                If Trim(strArr(0)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Symbol field is blank in Row" & iline)
                    iErrorRow += 1
                Else
                    ' Symbol and series are trimmed both for the blank test and before CheckWidth,
                    ' so surrounding spaces neither count as content nor add to the width.
                    CheckWidth(Trim(strArr(0)), 10, "Symbol", iline, False)

                End If
                'check series is blank or not
                If Trim((strArr(1))) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Series field is blank in Row" & iline)
                    iErrorRow += 1
                Else
                    CheckWidth(Trim(strArr(1)), 2, "Series", iline, False)

                End If
                'check marginRate blank or not
                If (strArr(2)) = "" Then
                    ' The margin rate is not trimmed, so a field of only spaces passes this blank
                    ' test and is left to IsNumeric.
                    theFileUploadForm.lstValidationError.Items.Add("Margin Rate field is blank in Row" & iline)
                    iErrorRow += 1
                End If
                'Check marginRate is numeric or not
                If (strArr(2)) <> "" Then
                    If Not (IsNumeric(strArr(2))) Then
                        theFileUploadForm.lstValidationError.Items.Add("Margin Rate value has to be numeric in Row" & iline)
                        iErrorRow += 1
                    End If
                End If

            Else
                theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                iErrorRow += 1

            End If
        End If
        If iErrorRow <> 0 Then
            lValidateErrorCount = lValidateErrorCount + 1
            theFileUploadForm.lstValidationError.Items.Add(strRow)
            theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
        End If
        Exit Function
errHandler:
        MsgBox(Err.Description)
        iErrorRow = iErrorRow + 1
        lValidateErrorCount = lValidateErrorCount + 1
        Exit Function
    End Function
    ''' <summary>
    ''' Checks an NFO scrip basket row of six to nine fields with the margin rate in field 5; the
    ''' contract-field checks of CheckPositionLimitsNFO apply unless the form's option list selects
    ''' NSEL Scrip Basket.
    ''' </summary>
    Public Function CheckNFOScripBasket(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)

        ' Same rule as the On Error handlers: an exception shows a message box, counts the row as
        ' an error and skips the tally.
        Try
            If strRow <> "" Then
                Dim strArr() As String
                strArr = Split(strRow, "|")
                If UBound(strArr) = 0 Then
                    MsgBox("Seperator has to be '|'")
                    iErrorRow = iErrorRow + 1
                    lValidateErrorCount = lValidateErrorCount + 1
                    Exit Function
                End If

                ' UBound 5 to 8 means six to nine fields; index 5 must exist because the margin
                ' rate is always read, and fields after it are ignored.
                If UBound(strArr) >= 5 And UBound(strArr) <= 8 Then
                    'check instrument name ,symbol, expdt is blank or not 
                    If strArr(0) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Instrument Name field blank in Row" & iline)
                        iErrorRow += 1
                    Else
                        CheckWidth(strArr(0), 6, "Instrument Name", iline, False)
                    End If

                    If strArr(1) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Symbol field blank in Row" & iline)
                        iErrorRow += 1
                    Else
                        CheckWidth(strArr(1), 10, "Symbol", iline, False)
                    End If
                    ' The rules depend on the form's state at call time: with "NSEL Scrip Basket"
                    ' selected in cboOptions, expiry date, strike price and option type are not
                    ' checked at all and may be blank, leaving only instrument name, symbol and
                    ' margin rate required.
                    If theFileUploadForm.cboOptions.Text <> "NSEL Scrip Basket" Then
                        If strArr(2) = "" Then
                            theFileUploadForm.lstValidationError.Items.Add("Expiry Date field blank in Row" & iline)
                            iErrorRow += 1
                        Else
                            CheckExpiryDate(UCase(strArr(2)), 6, "Expiry Date", iline)
                        End If
                        If strArr(3) = "" Then
                            theFileUploadForm.lstValidationError.Items.Add("StrikePrice field blank in Row" & iline)
                            iErrorRow += 1
                        End If
                        If Mid(strArr(0), 1, 3) = "OPT" Then
                            'check optiontype according to instrument name
                            If strArr(4) <> "PE" And strArr(4) <> "PA" And strArr(4) <> "CE" And strArr(4) <> "CA" Then
                                theFileUploadForm.lstValidationError.Items.Add("OptionType field to be PE/PA/CE/CA for OPT in Row" & iline)
                                iErrorRow += 1
                            End If
                        Else
                            If Mid(strArr(0), 1, 3) = "FUT" Then
                                If strArr(4) <> "XX" Then
                                    theFileUploadForm.lstValidationError.Items.Add("OptionType field has to be XX for FUT in Row" & iline)
                                    iErrorRow += 1
                                End If
                            End If
                        End If
                    End If
                    ' The margin rate is required in every mode and must be numeric; a blank value
                    ' gives one message, not two.
                    If strArr(5) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Margin Rate field is blank in Row" & iline)
                        iErrorRow += 1
                    End If
                    If strArr(5) <> "" Then
                        If Not (IsNumeric(strArr(5))) Then
                            theFileUploadForm.lstValidationError.Items.Add("Margin Rate value has to be numeric in Row" & iline)
                            iErrorRow += 1
                        End If
                    End If

                Else
                    theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                    iErrorRow += 1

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
    ''' Checks a scrip basket row of seven to ten fields. It applies the contract checks of
    ''' CheckNFOScripBasket without the NSEL exception, and field 6 must name one of five accepted
    ''' exchanges.
    ''' </summary>
    Public Function CheckScripBasket(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)

        Try
            If strRow <> "" Then
                Dim strArr() As String
                strArr = Split(strRow, "|")
                If UBound(strArr) = 0 Then
                    MsgBox("Seperator has to be '|'")
                    iErrorRow = iErrorRow + 1
                    lValidateErrorCount = lValidateErrorCount + 1
                    Exit Function
                End If

                ' UBound 6 to 9 means seven to ten fields; seven are needed because the exchange
                ' code at index 6 is always read, and fields after it are ignored.
                If UBound(strArr) >= 6 And UBound(strArr) <= 9 Then
                    'check instrument name ,symbol, expdt is blank or not 
                    If strArr(0) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Instrument Name field blank in Row" & iline)
                        iErrorRow += 1
                    Else
                        CheckWidth(strArr(0), 6, "Instrument Name", iline, False)
                    End If

                    If strArr(1) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Symbol field blank in Row" & iline)
                        iErrorRow += 1
                    Else
                        CheckWidth(strArr(1), 10, "Symbol", iline, False)
                    End If
                    If strArr(2) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Expiry Date field blank in Row" & iline)
                        iErrorRow += 1
                    Else
                        CheckExpiryDate(UCase(strArr(2)), 6, "Expiry Date", iline)
                    End If
                    If strArr(3) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("StrikePrice field blank in Row" & iline)
                        iErrorRow += 1
                    End If

                    ' Same prefix rule as in CheckPositionLimitsNFO: OPT needs PE, PA, CE or CA,
                    ' FUT needs XX, and any other prefix leaves field 4 unchecked.
                    If Mid(strArr(0), 1, 3) = "OPT" Then
                        'check optiontype according to instrument name
                        If strArr(4) <> "PE" And strArr(4) <> "PA" And strArr(4) <> "CE" And strArr(4) <> "CA" Then
                            theFileUploadForm.lstValidationError.Items.Add("OptionType field to be PE/PA/CE/CA for OPT in Row" & iline)
                            iErrorRow += 1
                        End If
                    Else
                        If Mid(strArr(0), 1, 3) = "FUT" Then
                            If strArr(4) <> "XX" Then
                                theFileUploadForm.lstValidationError.Items.Add("OptionType field has to be XX for FUT in Row" & iline)
                                iErrorRow += 1
                            End If
                        End If
                    End If


                    ' Margin rate sits in field 5, as in CheckNFOScripBasket; blank and
                    ' non-numeric values each give one message.
                    If strArr(5) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Margin Rate field is blank in Row" & iline)
                        iErrorRow += 1
                    End If
                    If strArr(5) <> "" Then

                        If Not (IsNumeric(strArr(5))) Then
                            theFileUploadForm.lstValidationError.Items.Add("Margin Rate value has to be numeric in Row" & iline)
                            iErrorRow += 1
                        End If
                    End If

                    ' Field 6 is compared whole and untrimmed against the five codes, so " BFO"
                    ' with a leading space is rejected even though the code is listed.
                    If strArr(6) <> "BFO" And strArr(6) <> "BCD" And strArr(6) <> "NSE-COM" And strArr(6) <> "BSE-COM" And strArr(6) <> "CDS" Then
                        theFileUploadForm.lstValidationError.Items.Add("Exchange field to be set to BFO,BCD,NSE-COM,BSE-COM,CDS in Row" & iline)
                        iErrorRow += 1
                    End If

                Else
                    theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                    iErrorRow += 1

                End If
            End If

            If iErrorRow <> 0 Then
                lValidateErrorCount = lValidateErrorCount + 1
                theFileUploadForm.lstValidationError.Items.Add(strRow)
                theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
            End If

        Catch ex As Exception
            ' The message box text is prefixed with "Scrip basket "; otherwise an exception is
            ' handled as in CheckNFOScripBasket, adding one to both counters without listing the
            ' row.
            MsgBox("Scrip basket " & ex.Message)
            iErrorRow = iErrorRow + 1
            lValidateErrorCount = lValidateErrorCount + 1
        End Try


    End Function


End Module
