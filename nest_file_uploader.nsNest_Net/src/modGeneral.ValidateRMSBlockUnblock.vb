' Checks one pipe-separated row of an RMS block/unblock upload file. One function handles the
' standard layout and one handles the spread-order layout. Both split the row on "|" and test each
' column against fixed value lists, the module's ProductList and ArrCategory, and width limits
' passed to CheckWidth. Each failure adds a message to the form's validation list. Results leave
' only through that list, the caller's ByRef iErrorRow and the module-wide lValidateErrorCount,
' which grows by one per failing row. The caller should pass iErrorRow as zero for each new row,
' because the closing summary fires on any non-zero value.
Option Strict Off
Option Explicit On

Partial Module modGeneral

    ''' <summary>
    ''' Validates the standard layout of 15 to 19 fields. Columns 0-4 are the entity, 5 is buy/sell,
    ''' 6 product, 7 block type, 8 exchange, 9 symbol, 10 series or instrument, 11 option type, 13
    ''' expiry, 14 Y/N, 15 category, 16 day setting and 18 order type; columns 12 and 17 are not
    ''' checked. No return value is set; each failure adds a message and one to iErrorRow.
    ''' </summary>
    Public Function CheckRMSBlockUnBlock(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        Try
            'check for column number
            Dim str() As String
            ' An empty row skips every check, but the summary below still runs, so it is reported
            ' only if iErrorRow was already non-zero on entry.
            If strRow <> "" Then
                str = Split(strRow, "|")
                ' A row with no "|" splits into one element. The error is counted and the message
                ' box stops the method before the row summary.
                If UBound(str) = 0 Then
                    MsgBox("Seperator has to be '|'", , "Nest_File_Uploader")
                    iErrorRow = iErrorRow + 1
                    lValidateErrorCount = lValidateErrorCount + 1
                    Exit Function
                Else
                    ' UBound 14 to 18 means 15 to 19 fields; both too few and too many fall to the
                    ' final Else. Since at least 15 fields exist, indexes 0 to 14 below need no
                    ' bound check, while indexes 15 and up are guarded.
                    If UBound(str) >= 14 And UBound(str) <= 18 Then
                        ' When all five entity columns are empty, a category must take their
                        ' place. With a 16th field present, that field must be non-empty. A
                        ' 15-field row has no category column, so it always fails here.
                        If str(0) = "" And str(1) = "" And str(2) = "" And str(3) = "" And str(4) = "" Then
                            If UBound(str) >= 15 AndAlso str(15) = "" Then
                                theFileUploadForm.lstValidationError.Items.Add("Broker|Branch|Dealer|Client Group|Client|PRO|Category any one field to be set in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            ElseIf UBound(str) = 14 Then
                                theFileUploadForm.lstValidationError.Items.Add("Broker|Branch|Dealer|Client Group|Client|PRO|Category any one field to be set in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        Else

                        End If
                        Dim flag As Boolean = False
                        Dim item As Integer
                        ' At most one of the five entity columns may be set. The first non-blank
                        ' column sets flag, and each later non-blank column adds its own message.
                        ' For example, Broker, Dealer and Client all set gives two messages and
                        ' adds two to iErrorRow.
                        For item = 0 To 4
                            If Trim(str(item)) <> "" And flag = True Then
                                theFileUploadForm.lstValidationError.Items.Add("Broker|Branch|Dealer|Client Group|Client/PRO any ONE field to be set in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            ElseIf Trim(str(item)) <> "" And flag = False Then
                                flag = True
                            End If
                        Next

                        ' The outer test uses the raw value and the inner test uses the trimmed
                        ' value, so a column holding only spaces passes as blank, meaning both
                        ' sides.
                        If str(5) <> "" Then
                            If Trim(str(5)) <> "B" And Trim(str(5)) <> "S" And Trim(str(5)) <> "" Then
                                theFileUploadForm.lstValidationError.Items.Add("Buy/Sell field to be B or S or Blank if Both in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If

                        If Trim(str(6)) <> "" Then
                            Dim location As Integer
                            ' Array.BinarySearch returns a negative index when the value is
                            ' absent. Its result is reliable only if ProductList is sorted in the
                            ' default string order, so an unsorted list can reject a valid
                            ' product.
                            location = Array.BinarySearch(ProductList, Trim(str(6)))
                            If location < 0 Then
                                theFileUploadForm.lstValidationError.Items.Add("Product Enabled to be " & strProductList & " in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                        ' Block type is required. A blank column fails because blank is not among
                        ' the four accepted values.
                        If Trim(str(7)) <> "SQROFF" And Trim(str(7)) <> "NON-SQROFF" And Trim(str(7)) <> "ALL" And Trim(str(7)) <> "INTRADAY-SQROFF" Then
                            theFileUploadForm.lstValidationError.Items.Add("Block Type field to be SQROFF or NON-SQROFF or ALL or INTRADAY-SQROFF in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                        If UBound(str) >= 8 Then
                            ' The exchange is compared untrimmed and with exact case, so "NSE_CM"
                            ' or "nse_cm " fails. The UBound guard is always true within the
                            ' accepted field range.
                            If str(8) <> "ALL" And str(8) <> "nse_cm" And str(8) <> "bse_cm" And str(8) <> "mcx_cm" And str(8) <> "nse_fo" And str(8) <> "ncx_fo" And str(8) <> "mcx_fo" And str(8) <> "cde_fo" And str(8) <> "nsel_sm" And str(8) <> "mcx_sx" And str(8) <> "bse_fo" And str(8) <> "mcx_cmfo" And str(8) <> "bcs_fo" And str(8) <> "icx_fo" And str(8) <> "bse_com" And str(8) <> "nse_com" And str(8) <> "binx_fo" Then
                                theFileUploadForm.lstValidationError.Items.Add("Exchange field to be set to ALL/nse_cm/bse_cm/mcx_cm/nse_fo/bse_fo/ncx_fo/mcx_fo/cde_fo/nsel_sm/mcx_sx/mcx_cmfo/bcs_fo/icx_fo/bse_com/nse_com/binx_fo" & " in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If

                        If UBound(str) >= 9 Then
                            ' The symbol limit is 18 characters for icx_fo and 10 for every other
                            ' exchange. iErrorRow is not passed to CheckWidth, so whatever it
                            ' reports does not change this row's count or trigger the summary.
                            If str(8) = "icx_fo" Then
                                CheckWidth(str(9) & "", 18, "Symbol", iline, False)
                            Else
                                CheckWidth(str(9) & "", 10, "Symbol", iline, False)
                            End If
                        End If
                        If str(8) = "bse_cm" Then
                            'str(9) can be left blank if no value is given
                            'if bse_cm is chosen then scripcode should be numeric
                            If Trim(str(9)) <> "" Then
                                If IsNumeric(str(9)) = False Then
                                    theFileUploadForm.lstValidationError.Items.Add("Scripcode has to be numeric bse_cm in Row " & iline)
                                    iErrorRow = iErrorRow + 1
                                End If
                            End If
                        End If
                        If UBound(str) >= 10 Then
                            ' The 2-character series check applies only to nse_cm and mcx_cm, and
                            ' only when a series is given. The listed F&O exchanges always get the
                            ' 6-character instrument check, even when the column is blank. Other
                            ' exchanges, such as bse_cm or ALL, get neither check.
                            If (str(8) = "nse_cm" Or str(8) = "mcx_cm") And Trim(str(10)) <> "" Then
                                CheckWidth(str(10) & "", 2, "Series", iline, False)
                            ElseIf str(8) = "nse_fo" Or str(8) = "ncx_fo" Or str(8) = "mcx_fo" Or str(8) = "cde_fo" Or str(8) = "nsel_sm" Or str(8) = "mcx_sx" Or str(8) = "mcx_cmfo" Or str(8) = "bcs_fo" Then
                                CheckWidth(str(10) & "", 6, "Instrument name ", iline, False)
                            End If
                        End If
                        If UBound(str) >= 11 Then
                            ' The option type is limited to 2 characters whatever the exchange.
                            CheckWidth(str(11) & "", 2, "Option Type ", iline, False)
                        End If
                        'Strike price is not validated

                        If str(13) <> "" Then
                            Dim ExpiryDate() As String
                            ExpiryDate = Split(Trim(str(13)), "/")
                            Try
                                Dim dDate As Date
                                ' Expiry is read as day/month/year. Several failures throw here:
                                ' fewer than three parts, parts that cannot convert, or an
                                ' impossible date such as 31/02/2024. The inner Catch turns any of
                                ' these into one message, and the row's checks continue.
                                dDate = New Date(ExpiryDate(2), twoDigit(ExpiryDate(1)), twoDigit(ExpiryDate(0)))
                            Catch ex As Exception

                                theFileUploadForm.lstValidationError.Items.Add("ExpiryDate to be set in dd/mm/yyyy format in Row" & iline)
                                iErrorRow = iErrorRow + 1


                            End Try

                        End If
                        ' Y/N must match exactly, untrimmed and in upper case.
                        If str(14) <> "Y" And str(14) <> "N" Then
                            theFileUploadForm.lstValidationError.Items.Add("Block/UnBlock to be set to Y/N in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If

                        If UBound(str) >= 15 Then
                            If str(15) <> "" Then
                                ' With the post-fix option checked, the category is looked up with
                                ' "-" and BrokerCode appended. For example, "GOLD" with code "B1"
                                ' is searched as "GOLD-B1". Otherwise the trimmed name is searched
                                ' as is.
                                If theFileUploadForm.chkPostFixBroker.Checked Then
                                    If Not ArrCategory.Contains(Trim(str(15)) & "-" & BrokerCode) Then
                                        theFileUploadForm.lstValidationError.Items.Add(Trim(str(15)) & "-" & BrokerCode & " Category doesn't exist. Category is Case Sensitive. , Row " & iline)
                                        iErrorRow = iErrorRow + 1
                                    End If
                                Else
                                    If Not ArrCategory.Contains(Trim(str(15))) Then
                                        theFileUploadForm.lstValidationError.Items.Add(Trim(str(15)) & " Category doesn't exist. Category is Case Sensitive. , Row " & iline)
                                        iErrorRow = iErrorRow + 1
                                    End If
                                End If
                            End If

                        End If
                        If UBound(str) >= 16 Then
                            ' The day-setting column accepts only "OK" or blank.
                            If (str(16) <> "OK" And str(16) <> "") Then
                                theFileUploadForm.lstValidationError.Items.Add("To set Day setting Enter OK in this coloum in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If

                        End If
                        If UBound(str) >= 18 Then
                            ' The order type is checked only on 19-field rows, and blank is
                            ' accepted.
                            If str(18) <> "AU" And str(18) <> "L" And str(18) <> "MKT" And str(18) <> "SL" And str(18) <> "SL-M" And str(18) <> "SP" And str(18) <> "2L" And str(18) <> "3L" And str(18) <> "" Then
                                theFileUploadForm.lstValidationError.Items.Add("Order type to be set to AU\L\MKT\SL\SL-M\SP\2L\3L in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    Else
                        ' This message is shown both for too few fields and for too many.
                        theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If

            End If
            ' For a failing row, the raw row text and a divider are written once.
            ' lValidateErrorCount counts failing rows, not messages.
            If iErrorRow <> 0 Then
                lValidateErrorCount = lValidateErrorCount + 1
                theFileUploadForm.lstValidationError.Items.Add(strRow)
                theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
            End If
        Catch ex As Exception
            ' Any unexpected exception ends the row with a message box and counts it as one
            ' failing row. For example, ProductList or ArrCategory being Nothing would throw here.
            ' The summary is skipped, so the row text is not listed.
            MsgBox(ex.Message, , "Nest_File_Uploader")
            iErrorRow = iErrorRow + 1
            lValidateErrorCount = lValidateErrorCount + 1
        End Try

    End Function
    ''' <summary>
    ''' Validates the spread-order layout of 15 to 19 fields, which has no expiry or order type.
    ''' Columns 0-11 match the standard layout, 15 is Y/N, 16 is category and 17 is day setting;
    ''' columns 12 to 14 and 18 are not checked. Block type drops INTRADAY-SQROFF, and the exchange
    ''' list is shorter, so mcx_cm, for example, is rejected here.
    ''' </summary>
    Public Function CheckRMSBlockUnBlock_SpreadOrder(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        ' Any runtime error, including an index past the last field, jumps to err. That shows a
        ' message box, counts the row as an error and skips the row summary.
        On Error GoTo err
        'check for column number
        Dim str() As String
        If strRow <> "" Then
            str = Split(strRow, "|")
            If UBound(str) = 0 Then
                MsgBox("Seperator has to be '|'", , "Nest_File_Uploader")
                iErrorRow = iErrorRow + 1
                lValidateErrorCount = lValidateErrorCount + 1
                Exit Function
            Else
                If UBound(str) >= 14 And UBound(str) <= 18 Then
                    If str(0) = "" And str(1) = "" And str(2) = "" And str(3) = "" And str(4) = "" Then
                        ' The category is at index 16 in this layout. A 16-field row lacks it and
                        ' fails. A 15-field row passes this check but always fails the Y/N check
                        ' below.
                        If UBound(str) >= 16 AndAlso str(16) = "" Then
                            theFileUploadForm.lstValidationError.Items.Add("Broker|Branch|Dealer|Client Group|Client|PRO|Category any one field to be set in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        ElseIf UBound(str) = 15 Then
                            theFileUploadForm.lstValidationError.Items.Add("Broker|Branch|Dealer|Client Group|Client|PRO|Category any one field to be set in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    Else

                    End If
                    Dim flag As Boolean = False
                    Dim item As Integer
                    For item = 0 To 4
                        If Trim(str(item)) <> "" And flag = True Then
                            theFileUploadForm.lstValidationError.Items.Add("Broker|Branch|Dealer|Client Group|Client/PRO any ONE field to be set in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        ElseIf Trim(str(item)) <> "" And flag = False Then
                            flag = True
                        End If
                    Next


                    ' As in the standard layout, a column of spaces passes as blank, meaning both
                    ' sides.
                    If str(5) <> "" Then
                        If Trim(str(5)) <> "B" And Trim(str(5)) <> "S" And Trim(str(5)) <> "" Then
                            theFileUploadForm.lstValidationError.Items.Add("Buy/Sell field to be B or S or Blank if Both in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If

                    If Trim(str(6)) <> "" Then
                        Dim location As Integer
                        ' The same sorted-list requirement on ProductList applies here.
                        location = Array.BinarySearch(ProductList, Trim(str(6)))
                        If location < 0 Then
                            theFileUploadForm.lstValidationError.Items.Add("Product Enabled to be " & strProductList & " in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                    If Trim(str(7)) <> "SQROFF" And Trim(str(7)) <> "NON-SQROFF" And Trim(str(7)) <> "ALL" Then
                        theFileUploadForm.lstValidationError.Items.Add("Block type field to be SQROFF or NON-SQROFF or ALL in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                    If UBound(str) >= 8 Then
                        ' bse_fo is accepted here and also joins the instrument-width list below.
                        ' The comparison is exact and untrimmed.
                        If str(8) <> "ALL" And str(8) <> "nse_cm" And str(8) <> "bse_cm" And str(8) <> "nse_fo" And str(8) <> "ncx_fo" And str(8) <> "mcx_fo" And str(8) <> "cde_fo" And str(8) <> "nsel_sm" And str(8) <> "mcx_sx" And str(8) <> "bse_fo" Then
                            theFileUploadForm.lstValidationError.Items.Add("Exchange field to be set to ALL/nse_cm/bse_cm/nse_fo/bse_fo/ncx_fo/mcx_fo/cde_fo/nsel_sm/mcx_sx/bse_fo" & " in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                    If UBound(str) >= 9 Then
                        ' The symbol limit is 10 characters for every exchange in this layout.
                        CheckWidth(str(9) & "", 10, "Symbol", iline, False)
                    End If
                    If str(8) = "bse_cm" Then
                        'str(9) can be left blank if no value is given
                        'if bse_cm is chosen then scripcode should be numeric
                        If Trim(str(9)) <> "" Then
                            If IsNumeric(str(9)) = False Then
                                theFileUploadForm.lstValidationError.Items.Add("Scripcode has to be numeric bse_cm in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If
                    If UBound(str) >= 10 Then
                        ' Only nse_cm gets the series check here. All listed F&O exchanges,
                        ' including bse_fo, get the 6-character instrument check.
                        If str(8) = "nse_cm" And Trim(str(10)) <> "" Then
                            CheckWidth(str(10) & "", 2, "Series", iline, False)
                        Else
                            If str(8) = "nse_fo" Or str(8) = "ncx_fo" Or str(8) = "mcx_fo" Or str(8) = "cde_fo" Or str(8) = "nsel_sm" Or str(8) = "mcx_sx" Or str(8) = "bse_fo" Then
                                CheckWidth(str(10) & "", 6, "Instrument name ", iline, False)
                            End If
                        End If

                    End If
                    If UBound(str) >= 11 Then
                        CheckWidth(str(11) & "", 2, "Option Type ", iline, False)
                    End If
                    'Strike price is not validated
                    If UBound(str) < 15 OrElse (str(15) <> "Y" And str(15) <> "N") Then
                        ' The Y/N flag is at index 15. OrElse stops str(15) from being read on a
                        ' 15-field row, which therefore always fails here.
                        theFileUploadForm.lstValidationError.Items.Add("Block/UnBlock to be set to Y/N in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If

                    If UBound(str) >= 16 Then
                        If str(16) <> "" Then
                            If theFileUploadForm.chkPostFixBroker.Checked Then
                                ' The lookup works as in the standard layout: "-" and BrokerCode
                                ' are appended when post-fix is checked.
                                If Not ArrCategory.Contains(Trim(str(16)) & "-" & BrokerCode) Then
                                    theFileUploadForm.lstValidationError.Items.Add(Trim(str(16)) & "-" & BrokerCode & " Category doesn't exist. Category is Case Sensitive. , Row " & iline)
                                    iErrorRow = iErrorRow + 1
                                End If
                            Else
                                If Not ArrCategory.Contains(Trim(str(16))) Then
                                    theFileUploadForm.lstValidationError.Items.Add(Trim(str(16)) & " Category doesn't exist. Category is Case Sensitive. , Row " & iline)
                                    iErrorRow = iErrorRow + 1
                                End If
                            End If
                        End If

                    End If
                    If UBound(str) >= 17 Then
                        ' The day setting is at index 17 and accepts only "OK" or blank.
                        If (str(17) <> "OK") And (str(17) <> "") Then
                            theFileUploadForm.lstValidationError.Items.Add("To set Day setting Enter OK in this coloum in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                Else
                    ' This message is shown both for too few fields and for too many.
                    theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                    iErrorRow = iErrorRow + 1
                End If
            End If

        End If
        ' The summary works as in the standard layout: it fires for any non-zero iErrorRow,
        ' including a value carried in from the caller.
        If iErrorRow <> 0 Then
            lValidateErrorCount = lValidateErrorCount + 1
            theFileUploadForm.lstValidationError.Items.Add(strRow)
            theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
        End If
        ' Exit Function keeps the normal path from falling into err. Otherwise the row would be
        ' counted twice and a message box would show.
        Exit Function
err:
        ' Err.Description holds the runtime error text. As in the standard handler, the row
        ' summary is skipped.
        MsgBox(Err.Description, , "Nest_File_Uploader")
        iErrorRow = iErrorRow + 1
        lValidateErrorCount = lValidateErrorCount + 1
    End Function

End Module
