' Validates pipe-delimited upload rows for NRI basket scrips, holdings and RMS max-collateral
' limits, and also checks holdings rows already loaded into a table. The line checkers split one
' text row on '|' and check the field count and each field's rules. They report every problem to
' theFileUploadForm's validation error list and count it in the caller's ByRef iErrorRow; a row
' with any error raises the shared lValidateErrorCount and is echoed after its messages with a
' dashed separator. The table check walks modDataset.File_To_DataTable through a sorted view,
' resolves NSE and MCXSX-EQ tokens with GetToken, writes them back and marks failed rows. No
' function declares a return type or assigns a result, so everything comes back through ByRef
' counts, shared counters, table edits and the form's list.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.Reflection
Imports System.Data.OleDb

Partial Module modGeneral

    'Added R4 For product

    'For checking Product
    Public Function CheckNRIBasketScrip(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)

        ' Checks one NRI basket row that must have exactly five fields: an optional numeric BSE
        ' scrip code, an NSE symbol and series pair, and two numeric fields. Each failed rule adds
        ' one to iErrorRow. A run-time error jumps to ErrHandler, which counts the row as failed
        ' in both counters.
        On Error GoTo ErrHandler

        ' An empty row skips every check, but the tail still reports it if iErrorRow arrived
        ' non-zero from the caller.
        If strRow <> "" Then

            Dim records() As String

            ' Split on a non-empty string gives at least one element, so UBound is the field count
            ' minus one; "a|b|c|d|e" gives 4, the only count accepted below.
            records = Split(strRow, "|")

            ' No '|' in the row. The function adds to iErrorRow and lValidateErrorCount and
            ' leaves.
            If UBound(records) = 0 Then
                MsgBox("Seperator has to be '|'")
                iErrorRow = iErrorRow + 1
                lValidateErrorCount = lValidateErrorCount + 1
                Exit Function
            End If

            If UBound(records) = (5 - 1) Then

                ' A blank BSE code is allowed; only a non-blank one must be numeric.
                If ((Trim(records(0)) <> "") And (Not IsNumeric(records(0)))) Then
                    theFileUploadForm.lstValidationError.Items.Add("BSE Scripcode field should have a numeric value in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If

                ' A symbol without a series is an error, while a series without a symbol passes
                ' silently.
                If ((Trim(records(1)) <> "") And (Trim(records(2)) = "")) Then
                    theFileUploadForm.lstValidationError.Items.Add("NSE Series field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If

                If (Trim(records(1)) <> "") And (Trim(records(2)) <> "") Then

                    Dim tempSecRowsScrips() As DataRow
                    ' Doubling single quotes keeps an apostrophe in the symbol or series from
                    ' breaking the Select filter string. A match needs the same symbol and series
                    ' on a row whose ActiveScrip is '1'.
                    tempSecRowsScrips = modDataset.SecurityTable.Select("Symbol='" & Replace(Trim(records(1)), "'", "''") & "' AND Series='" & Replace(Trim(records(2)), "'", "''") & "' AND ActiveScrip='1' ")
                    If tempSecRowsScrips.Length = 0 Then
                        theFileUploadForm.lstValidationError.Items.Add("Mismatch with the nnfSecurity file uploaded " & Trim(records(1)) & " " & Trim(records(2)) & " in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If

                ' These two fields have no blank exemption: IsNumeric rejects an empty string, so
                ' a missing value is an error.
                If ((Not IsNumeric(records(3)))) Then
                    theFileUploadForm.lstValidationError.Items.Add("Quantity field should have a numeric value in Row " & iline)
                    iErrorRow = iErrorRow + 1
                End If

                If ((Not IsNumeric(records(4)))) Then
                    theFileUploadForm.lstValidationError.Items.Add("Quantity field should have a numeric value in Row " & iline)
                    iErrorRow = iErrorRow + 1
                End If
                ' iDataRow counts every five-field row, whether or not its fields passed.
                iDataRow = iDataRow + 1
            Else
                theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                iErrorRow = iErrorRow + 1
            End If
        End If

        ' The test is on the running iErrorRow, so an error count passed in from the caller also
        ' triggers the report.
        If iErrorRow <> 0 Then
            lValidateErrorCount = lValidateErrorCount + 1
            theFileUploadForm.lstValidationError.Items.Add(strRow)
            theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
        End If

        Exit Function

ErrHandler:
        ' Any run-time error in the checks lands here, and the row counts as failed once more.
        MsgBox(Err.Description)
        iErrorRow = iErrorRow + 1
        lValidateErrorCount = lValidateErrorCount + 1

    End Function

    Public Function CheckHoldings(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)

        ' Checks one holdings row of exactly seven fields: account id, BSE scrip code, NSE symbol,
        ' NSE series, quantity, collateral flag and evaluation method. A missing separator only
        ' shows a message and returns without touching iErrorRow or lValidateErrorCount. An
        ' exception is shown but not counted.
        Try

            If strRow <> "" Then

                Dim records() As String

                records = Split(strRow, "|")

                If UBound(records) = 0 Then
                    MsgBox("Seperator has to be '|'")
                    Exit Function
                End If

                If UBound(records) = (7 - 1) Then
                    ' The account id is compared untrimmed, so a value of spaces passes.
                    If records(0) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If

                    ' Val reads leading digits and gives 0 for blank or non-numeric text, so "abc"
                    ' counts as no code. The row fails only when the NSE symbol is blank too.
                    If (Val(records(1)) = 0 And Trim(records(2)) = "") Then
                        theFileUploadForm.lstValidationError.Items.Add("BSE Scripcode and NSE symbol field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                    If (Trim(records(2)) <> "") And (Trim(records(3)) = "") Then
                        theFileUploadForm.lstValidationError.Items.Add("NSE Series field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If

                    ' CheckWidth gets the raw, untrimmed field with limits of 10 for the symbol
                    ' and 2 for the series; any failure there is not added to iErrorRow by this
                    ' function.
                    If Not records(2) = "" Then CheckWidth(records(2), 10, "NSE Symbol", iline, False)
                    If Not records(3) = "" Then CheckWidth(records(3), 2, "NSE Series", iline, False)

                    ' Quantity is only tested for being empty, not for being numeric.
                    If records(4) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Quantity field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                    ' Val returns a number, and Option Strict Off lets it be compared with "0" and
                    ' "1". A blank field gives 0 and passes, "1.0" gives 1 and passes, "2" fails.
                    If Not Val(records(5)) = "0" And Not Val(records(5)) = "1" Then
                        theFileUploadForm.lstValidationError.Items.Add("Is Collateral is not set to 1 or 0 in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                    ' This is an exact string match with no trim, so " 1" fails.
                    If (records(6) <> "0") And (records(6) <> "1") And (records(6) <> "2") Then
                        theFileUploadForm.lstValidationError.Items.Add("EvaluationMethod is not set to 0/1/2 (0–CP,1-LTP,2-WC) in Row" & iline)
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

        Catch e As Exception
            MsgBox(e.Message)
        End Try

    End Function

    Public Function CheckHoldings_Dataset()

        Dim sUploadedSerial As String

        ' These keep the previous row's symbols and series and the tokens found for them, so
        ' consecutive rows naming the same instruments reuse one GetToken result. BSEToken ends up
        ' holding the NSE token and strTempBSE the MCXSX-EQ token.
        Dim strTempBSE, strTempNSE, strTempMCXSX As String
        Dim strTempNSESeries, strTempMCXSXSeries As String
        Dim BSEToken As String
        Dim NSEToken As String
        Dim MCXSXToken As String
        Dim bDataPresentInContract As Boolean

        Dim view As DataView

        Dim i As Integer
        Dim iLenFileUpload As Integer
        Dim isAppr As Integer

        Try

            ' Rows are visited in the view's sort order rather than table order, which is why
            ' messages quote the uploaded serial from item 12. AllowEdit lets the loop write
            ' tokens and the error mark back into the rows.
            view = New DataView(modDataset.File_To_DataTable, "", "Column2,Column3,Column7,Column8", DataViewRowState.CurrentRows)
            view.AllowEdit = True

            iLenFileUpload = modDataset.File_To_DataTable.Rows.Count

            For i = 0 To view.Count - 1
                sUploadedSerial = view.Item(i)(12) 'take the uploaded serial

                ' iErrorRow here is the shared counter; it is reset for each row so each row is
                ' judged alone.
                iErrorRow = 0

                If view.Item(i)(0) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row" & sUploadedSerial)
                    iErrorRow = iErrorRow + 1
                Else

                End If

                ' A row must name at least one instrument: a non-zero BSE code, an NSE symbol in
                ' item 2 or an MCXSX-EQ symbol in item 7.
                If (Val(view.Item(i)(1)) = 0) And (Trim(view.Item(i)(2)) = "") And Trim(view.Item(i)(7)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("BSE Scripcode and NSE\MCXSX Symbol field blank in Row " & sUploadedSerial)
                    iErrorRow = iErrorRow + 1
                End If

                ' The NSE symbol and series must be both filled or both blank.
                If ((Trim(view.Item(i)(2)) <> "") And (Trim(view.Item(i)(3)) = "")) Or ((Trim(view.Item(i)(2)) = "") And (Trim(view.Item(i)(3)) <> "")) Then
                    theFileUploadForm.lstValidationError.Items.Add("NSE Symbol/Series field blank in Row" & sUploadedSerial)
                    iErrorRow = iErrorRow + 1
                End If

                If Not Trim(view.Item(i)(2)) = "" Then
                    CheckWidth(view.Item(i)(2) & "", 10, "NSE Symbol", sUploadedSerial, False)
                End If
                If Not Trim(view.Item(i)(3)) = "" Then
                    CheckWidth(view.Item(i)(3) & "", 2, "NSE Series", sUploadedSerial, False)
                End If

                ' Blank and negative quantities get different messages; non-numeric text passes,
                ' because Val reads it as 0.
                If Trim(view.Item(i)(4)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Quantity field blank in Row " & sUploadedSerial)
                    iErrorRow = iErrorRow + 1
                ElseIf Val(view.Item(i)(4)) < 0 Then
                    theFileUploadForm.lstValidationError.Items.Add("Quantity field should be positive numeric value in Row " & sUploadedSerial)
                    iErrorRow = iErrorRow + 1
                End If

                If Not Val(view.Item(i)(5)) = "0" And Not Val(view.Item(i)(5)) = "1" Then
                    theFileUploadForm.lstValidationError.Items.Add("Is Collateral is not set to 1 or 0 in Row" & sUploadedSerial)
                    iErrorRow = iErrorRow + 1
                End If

                If view.Item(i)(6) <> "0" And view.Item(i)(6) <> "1" And view.Item(i)(6) <> "2" Then
                    theFileUploadForm.lstValidationError.Items.Add("EvaluationMethod is not set to 0/1/2 (0–CP,1-LTP,2-WC) in Row" & sUploadedSerial)
                    iErrorRow = iErrorRow + 1
                End If

                If ((Trim(view.Item(i)(7)) <> "") And (Trim(view.Item(i)(8)) = "")) Or ((Trim(view.Item(i)(7)) = "") And (Trim(view.Item(i)(8)) <> "")) Then
                    theFileUploadForm.lstValidationError.Items.Add("MCXSX-EQ Symbol/Series field blank in Row " & sUploadedSerial)
                    iErrorRow = iErrorRow + 1
                End If

                ' On the first row the cached strings are Nothing, which VB compares equal to an
                ' empty string. A first row with no NSE or MCXSX-EQ symbols therefore skips the
                ' lookup and falls to the branches below.
                If ((strTempNSE <> Trim(view.Item(i)(2)))) Or ((strTempNSESeries <> Trim(view.Item(i)(3)))) Or ((strTempMCXSX <> Trim(view.Item(i)(7)))) Or ((strTempMCXSXSeries <> Trim(view.Item(i)(8)))) Then

                    bDataPresentInContract = False
                    ' A lookup runs only for a complete symbol and series pair; otherwise that
                    ' exchange's cache is cleared.
                    If Trim(view.Item(i)(2)) <> "" And Trim(view.Item(i)(3)) <> "" Then
                        strTempNSE = Trim(view.Item(i)(2))
                        strTempNSESeries = Trim(view.Item(i)(3))
                        NSEToken = GetToken("NSE", Trim(view.Item(i)(2)), Trim(view.Item(i)(3)), "", "", 0, "", "", "", "", "", "")
                    Else
                        strTempNSE = ""
                        strTempNSESeries = ""
                        NSEToken = ""
                        BSEToken = ""
                    End If
                    If Trim(view.Item(i)(7)) <> "" And Trim(view.Item(i)(8)) <> "" Then
                        strTempMCXSX = Trim(view.Item(i)(7))
                        strTempMCXSXSeries = Trim(view.Item(i)(8))
                        MCXSXToken = GetToken("MCXSX-EQ", Trim(view.Item(i)(7)), Trim(view.Item(i)(8)), "", "", 0, "", "", "", "", "", "")
                    Else
                        strTempMCXSX = ""
                        strTempMCXSXSeries = ""
                        MCXSXToken = ""

                    End If

                    ' Example: the NSE pair resolves to a token and the MCXSX-EQ pair finds none;
                    ' BSEToken takes the NSE token, strTempBSE stays empty, and only item 15 is
                    ' written below.
                    If NSEToken <> "" Then
                        BSEToken = NSEToken
                    Else
                        BSEToken = ""
                    End If
                    If MCXSXToken <> "" Then
                        strTempBSE = MCXSXToken
                    Else
                        strTempBSE = ""
                    End If

                    ' The security-file mismatch is raised only when no BSE code was given and
                    ' neither lookup found a token.
                    If (Val(view.Item(i)(1)) = 0) AndAlso ((NSEToken = "") And (MCXSXToken = "")) Then
                        theFileUploadForm.lstValidationError.Items.Add("Mismatch with the nnf_sceurity file uploaded " & view.Item(i)(2) & "," & view.Item(i)(3))
                        iErrorRow = iErrorRow + 1
                    End If
                ElseIf (BSEToken <> "" Or strTempBSE <> "") Then
                    ' The symbols match the previous row, and NSEToken and MCXSXToken still hold
                    ' that row's results, so these assignments keep the tokens unchanged.
                    If Not BSEToken = "" Then BSEToken = NSEToken
                    If Not strTempBSE = "" Then strTempBSE = MCXSXToken
                ElseIf (Val(view.Item(i)(1)) = 0) Then
                    ' The symbols repeat an earlier row whose lookups found nothing. Without a BSE
                    ' code this row gets the contract-file message rather than the security-file
                    ' one.
                    theFileUploadForm.lstValidationError.Items.Add("Mismatch with the Contract file uploaded " & view.Item(i)(2) & "," & view.Item(i)(3))
                    iErrorRow = iErrorRow + 1
                End If
                '''''''''''''''''''''''''''''NSE'''''''''''''''''''''''''''''''''
                If Not BSEToken = "" Then
                    ' Items 15 and 16 are written only when a token exists, so an empty lookup
                    ' leaves whatever those items already held.
                    view.Item(i)(15) = BSEToken
                End If

                If Not strTempBSE = "" Then
                    view.Item(i)(16) = strTempBSE
                End If

                If Not Trim(view.Item(i)(9)) = "" Then
                    ' Array.BinarySearch assumes ProductList is sorted in default comparer order;
                    ' a negative result means the product was not found.
                    isAppr = Array.BinarySearch(ProductList, Trim(view.Item(i)(9)))
                    If isAppr < 0 Then
                        theFileUploadForm.lstValidationError.Items.Add("Product Enabled to be " & strProductList & " in Row " & sUploadedSerial)
                        iErrorRow = iErrorRow + 1
                    End If
                End If

                If Not Trim(view.Item(i)(10)) = "" Then
                    isAppr = Array.BinarySearch(ProductList, Trim(view.Item(i)(10)))
                    If isAppr < 0 Then
                        theFileUploadForm.lstValidationError.Items.Add("Target Product Enabled to be " & strProductList & " in Row " & sUploadedSerial)
                        iErrorRow = iErrorRow + 1
                    End If
                End If

                If iErrorRow = 0 Then
                    ' om_count counts rows that passed every check.
                    om_count = om_count + 1
                End If

                If iErrorRow <> 0 Then
                    ' Overwriting the account id with VALIDATE_ERROR marks the failed row in the
                    ' table itself. Item 13 is echoed to the list where the line checkers echo the
                    ' raw row.
                    view.Item(i)(0) = "VALIDATE_ERROR"
                    lValidateErrorCount = lValidateErrorCount + 1
                    theFileUploadForm.lstValidationError.Items.Add(view.Item(i)(13))
                    theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
                End If

            Next

        Catch ex As Exception
            ' An exception ends the loop, so later rows are neither checked nor counted, and
            ' lValidateErrorCount is not raised for it.
            MsgBox(ex.Message)
        End Try

    End Function

    Public Function CheckRMSHoldingsMaxCollateral(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)

        ' Checks one max-collateral row of five to seven fields: account id, BSE scrip code, NSE
        ' symbol and series, max collateral, then optionally an MCXSX-EQ symbol and series.
        ' Exceptions are counted as a row error.
        Try

            If strRow <> "" Then

                Dim records() As String

                records = Split(strRow, "|")

                If UBound(records) = 0 Then
                    MsgBox("Seperator has to be '|'")
                    iErrorRow = iErrorRow + 1
                    lValidateErrorCount = lValidateErrorCount + 1
                    Exit Function
                End If

                ' UBound 4 to 6 means five, six or seven fields. With six fields, item 5 is never
                ' examined, because the MCXSX-EQ pair is checked only when both fields are
                ' present.
                If UBound(records) >= (5 - 1) And UBound(records) <= (7 - 1) Then
                    If records(0) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If

                    If (Val(records(1)) = 0 And Trim(records(2)) = "") Then
                        theFileUploadForm.lstValidationError.Items.Add("BSE Scripcode and NSE symbol field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If

                    If (Trim(records(2)) <> "") And (Trim(records(3)) = "") Then
                        theFileUploadForm.lstValidationError.Items.Add("NSE Series field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If

                    If Not records(2) = "" Then
                        CheckWidth(records(2), 10, "NSE Symbol", iline, False)
                    End If
                    If Not records(3) = "" Then
                        CheckWidth(records(3), 2, "NSE Series ", iline, False)
                    End If

                    ' IsNumeric runs first so Val only sees numeric text. A blank field fails as
                    ' non-numeric, and "-5" passes IsNumeric but is rejected as negative.
                    If Not IsNumeric(records(4)) Then
                        theFileUploadForm.lstValidationError.Items.Add("Max Collateral field should have a numeric value in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    ElseIf Val(records(4)) < 0 Then
                        theFileUploadForm.lstValidationError.Items.Add("Max Collateral field should be positive numeric value in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If

                    If UBound(records) = (7 - 1) Then
                        ' And binds tighter than Or in VB, so this reads as a symbol without a
                        ' series, or a series without a symbol. Both blank or both filled pass.
                        If (Trim(records(5)) <> "") And (Trim(records(6)) = "") Or (Trim(records(5)) = "") And (Trim(records(6)) <> "") Then
                            theFileUploadForm.lstValidationError.Items.Add("MCXSX-EQ  Symbol\Series blank in Row " & iline)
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

        Catch e As Exception
            ' Unlike CheckHoldings, an exception here counts as a failed row in both counters.
            MsgBox(e.Message)
            iErrorRow = iErrorRow + 1
            lValidateErrorCount = lValidateErrorCount + 1
        End Try

    End Function

End Module
