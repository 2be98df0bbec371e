' Validates the rows of dealer-settings upload files, one function per kind of row: a
' two-factor/password DataTable, and pipe-separated text rows for segment enablement, product
' enablement, order types, DP master records and available margin. Each check writes its messages
' to theFileUploadForm.lstValidationError and, for a failed row, echoes the row and a dashed
' separator after them. All of them share module counters: lValidateErrorCount goes up once per
' failed row, and om_count goes up for a passed row only in the 2FA and DP master checks. The
' text-row checks take the error count ByRef, so the caller sees how many problems the row had.
Imports System.Data.OleDb
Imports OmneStreamEngine
Imports System.IO
Imports ENCDECLib
Imports Expander
Imports nest_file_uploader.nsNest_Net.modCallBack
Partial Module modGeneral



    ''' <summary>
    ''' Walks every row of modDataset.File_To_DataTable in order. Column 0 is the user id, columns 1
    ''' and 2 are the two passwords, column 3 is an optional numeric default image, column 5 is the
    ''' row number used in messages and column 6 is the text echoed for a failed row. An exception
    ''' anywhere ends the whole loop after a message box, so the rows after it are left unchecked.
    ''' </summary>
    Public Function CheckDealer2FA_Pwd_Dataset()
        Try


            Dim rowcount As Integer = modDataset.File_To_DataTable.Rows.Count

            Dim rowIndex As Integer

            For rowIndex = 0 To rowcount - 1

                ' The shared iErrorRow is cleared for each row, so the check at the end counts
                ' only this row's problems.
                iErrorRow = 0

                Dim rowlineno As String
                ' The row number comes from column 5 rather than rowIndex, so messages point at
                ' the file's own numbering.
                rowlineno = modDataset.File_To_DataTable.Rows(rowIndex).Item(5)

                If (File_To_DataTable.Rows(rowIndex).Item(0) = "") Then
                    theFileUploadForm.lstValidationError.Items.Add("UserId field blank in Row " + rowlineno)
                    iErrorRow = iErrorRow + 1
                End If

                ' A null second password is replaced with an empty string in the table itself, so
                ' the blank-password test below compares two strings.
                If (modDataset.File_To_DataTable.Rows(rowIndex).Item(2) Is DBNull.Value) Then
                    modDataset.File_To_DataTable.Rows(rowIndex).Item(2) = ""
                End If

                ' Only a row where both passwords are empty fails; a single blank password is
                ' accepted.
                If (File_To_DataTable.Rows(rowIndex).Item(1) = "" And File_To_DataTable.Rows(rowIndex).Item(2) = "") Then
                    theFileUploadForm.lstValidationError.Items.Add("First password, Second password both cannot be blank in Row " & rowlineno)
                    iErrorRow = iErrorRow + 1
                End If

                ' A null image field is optional and skips the check; any value that is present
                ' must pass IsNumeric.
                If (File_To_DataTable.Rows(rowIndex).Item(3) Is DBNull.Value) Then
                Else
                    If (Not IsNumeric(File_To_DataTable.Rows(rowIndex).Item(3))) Then
                        theFileUploadForm.lstValidationError.Items.Add("Default Image File field to be Numeric in Row" & rowlineno)
                        iErrorRow = iErrorRow + 1
                    End If

                End If


                iDataRow = iDataRow + 1


                ' A failed row has its user id overwritten with "VALIDATE_ERROR" in the table,
                ' which marks it there. It is then counted once in lValidateErrorCount, however
                ' many messages it produced.
                If (iErrorRow <> 0) Then
                    modDataset.File_To_DataTable.Rows(rowIndex).Item(0) = "VALIDATE_ERROR"
                    lValidateErrorCount = lValidateErrorCount + 1
                    theFileUploadForm.lstValidationError.Items.Add(modDataset.File_To_DataTable.Rows(rowIndex).Item(6))
                    theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
                Else
                    om_count = om_count + 1
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Checks one segment row: user id, segment, exchange user id, expiry date, exchange user info,
    ''' Y/N flag, then the optional NCFM details, warning days and proxy user id. The caller must
    ''' pass iErrorRow as zero, because the function only adds to it and treats any nonzero value at
    ''' the end as a failed row.
    ''' </summary>
    Public Function CheckDealerSegmentEnabled(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        On Error GoTo Err_Err

        If strRow <> "" Then
            Dim UseseparatedList() As String

            ' A row with no "|" splits into one element. The function then returns after a
            ' message box, counting the row as an error.
            UseseparatedList = Split(strRow, "|")
            If UBound(UseseparatedList) = 0 Then
                MsgBox("Seperator has to be '|'")
                iErrorRow = iErrorRow + 1
                lValidateErrorCount = lValidateErrorCount + 1
                Exit Function
            End If

            ' Indexes 2 to 5 are read with only two fields guaranteed. A shorter row raises an
            ' index error that jumps to Err_Err, which shows the message and counts the row but
            ' does not echo it to the list.
            If UBound(UseseparatedList) >= 1 Then
                If UseseparatedList(0) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("User id field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If

                Dim arrayLocation As Integer
                ' Array.BinarySearch needs SegmentList to be sorted, and the match is exact and
                ' case-sensitive. A negative result means the segment is not in the list.
                arrayLocation = Array.BinarySearch(SegmentList, UseseparatedList(1))
                If arrayLocation < 0 Then
                    theFileUploadForm.lstValidationError.Items.Add("Segemnt Enabled to be " & strSegmentList & " in Row " & iline)
                    iErrorRow = iErrorRow + 1
                End If

                If UseseparatedList(2) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Exchange User id field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If

                ' An empty expiry date falls back to the SEGMENT_EXPIRYDATE config value when that
                ' value is not blank. The substitute then goes through the same format and expiry
                ' checks, and it changes only the local array, not strRow.
                If UseseparatedList(3) = "" Then
                    Dim ex_val As String
                    ex_val = ""
                    Call fetche_config_value("SEGMENT_EXPIRYDATE", ex_val)

                    If Trim(ex_val) <> "" Then
                        UseseparatedList(3) = ex_val
                    End If
                End If
                If UseseparatedList(3) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Expiry date to be in format dd/MM/yyyy in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else
                    ' The date must first pass ddmmyyyy. Only then is date_expiry_validate called,
                    ' so each bad date produces exactly one message.
                    If ddmmyyyy(UseseparatedList(3)) = False Then
                        theFileUploadForm.lstValidationError.Items.Add("Expiry date to be in format dd/MM/yyyy in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                        If date_expiry_validate(UseseparatedList(3)) = False Then
                            theFileUploadForm.lstValidationError.Items.Add("Date entered is already expiryed in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
                If UseseparatedList(4) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Exchange user info to be in less then 13 in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else



                    ' Segments BSE, BFO, BCD, BSE-IPO and BSE-COM need exactly 13 characters of
                    ' user info, and every other segment needs exactly 12. For example, BFO with a
                    ' 12-character value fails, and NSE with the same value passes.
                    If UseseparatedList(1) = "BSE" Or UseseparatedList(1) = "BFO" Or UseseparatedList(1) = "BCD" Or UseseparatedList(1) = "BSE-IPO" Or UseseparatedList(1) = "BSE-COM" Then
                        If Not Len(UseseparatedList(4)) = 13 Then
                            theFileUploadForm.lstValidationError.Items.Add("BSE/BFO/BCD/BSE-IPO/BSE-COM Exchange UserInfo Should be 13 digits in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    Else
                        If Not Len(UseseparatedList(4)) = 12 Then
                            theFileUploadForm.lstValidationError.Items.Add("Exchange UserInfo Should be 12 digits in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If

                End If
                If UseseparatedList(5) <> "Y" And UseseparatedList(5) <> "N" Then
                    theFileUploadForm.lstValidationError.Items.Add("Enabled flag to be Y or N in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If

                If UBound(UseseparatedList) >= 6 Then
                    ' CheckWidth is given a 50-character limit for the NCFM field; appending ""
                    ' passes a string to it.
                    CheckWidth(UseseparatedList(6) & "", 50, " NCFM details", iline, False)
                End If
                ' Warning days are checked whenever the row ends at index 7, even if that field is
                ' empty, and IsNumeric("") is False. So a row such as "...|ncfm|" with an empty
                ' eighth field fails. With nine or more fields, an empty index 7 is skipped.
                If UBound(UseseparatedList) = 7 Or (UBound(UseseparatedList) > 7 AndAlso UseseparatedList(7) <> "") Then
                    If Not IsNumeric(UseseparatedList(7)) Then
                        theFileUploadForm.lstValidationError.Items.Add("Days of warning field to be Numeric in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If

                If UBound(UseseparatedList) >= 8 Then
                    If Not UseseparatedList(8) = "" Then
                        ' A proxy user id is only accepted on ICEX rows, but its 20-character
                        ' width check runs whatever the segment is.
                        If UseseparatedList(1) <> "ICEX" Then
                            If UseseparatedList(8) <> "" Then
                                theFileUploadForm.lstValidationError.Items.Add("Proxy UserId can be set only for ICEX in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If

                        End If
                        CheckWidth(UseseparatedList(8) & "", 20, "Proxy UserId", iline, False)
                    End If
                End If


            End If
        End If

        ' Counts the row once in lValidateErrorCount and echoes the raw row after its messages.
        If iErrorRow <> 0 Then
            lValidateErrorCount = lValidateErrorCount + 1
            theFileUploadForm.lstValidationError.Items.Add(strRow)
            theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
        End If
        Exit Function
Err_Err:
        MsgBox(Err.Description)
        iErrorRow = iErrorRow + 1
        lValidateErrorCount = lValidateErrorCount + 1

    End Function

    ''' <summary>
    ''' Checks one product row: field 0 is the user id, and every later field must be an exact entry
    ''' of ProductList. ProductList must be sorted for Array.BinarySearch to give correct answers.
    ''' As with the segment check, the caller supplies iErrorRow as zero.
    ''' </summary>
    Public Function CheckDealerProductEnabled(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        On Error GoTo Err_Err

        If strRow <> "" Then
            Dim UseseparatedList() As String

            UseseparatedList = Split(strRow, "|")
            ' As in the segment check, a row without "|" shows a message box and is counted as an
            ' error.
            If UBound(UseseparatedList) = 0 Then
                MsgBox("Seperator has to be '|'")
                iErrorRow = iErrorRow + 1
                lValidateErrorCount = lValidateErrorCount + 1
                Exit Function
            End If

            If UBound(UseseparatedList) >= 1 Then
                If UseseparatedList(0) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("User id field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If

                Dim arrayLocation As Integer
                Dim i As Integer
                ' Stops at the first unknown product, so a row gets at most one product message.
                ' For example, "u|A|X|Y", with A listed and X and Y not, reports X only.
                For i = 1 To UBound(UseseparatedList)
                    arrayLocation = Array.BinarySearch(ProductList, UseseparatedList(i))
                    If arrayLocation < 0 Then
                        theFileUploadForm.lstValidationError.Items.Add("Product Enabled to be " & strProductList & " in Row" & iline)
                        iErrorRow = iErrorRow + 1
                        Exit For
                    End If
                Next

            End If
        End If

        If iErrorRow <> 0 Then
            lValidateErrorCount = lValidateErrorCount + 1
            theFileUploadForm.lstValidationError.Items.Add(strRow)
            theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
        End If
        Exit Function
Err_Err:
        MsgBox(Err.Description)
        iErrorRow = iErrorRow + 1
        lValidateErrorCount = lValidateErrorCount + 1

    End Function

    ''' <summary>
    ''' Checks one order-type row: field 0 is the user id, and fields 1 to 5, when present, must
    ''' each be AU, L, MKT, SL or SL-M. Fields after index 5 are not examined, and field 1 is always
    ''' checked because at least two fields exist by then.
    ''' </summary>
    Public Function CheckDealerOrderType(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        On Error GoTo Err_Err

        If strRow <> "" Then
            Dim UseseparatedList() As String

            UseseparatedList = Split(strRow, "|")
            If UBound(UseseparatedList) = 0 Then
                MsgBox("Seperator has to be '|'")
                iErrorRow = iErrorRow + 1
                lValidateErrorCount = lValidateErrorCount + 1
                Exit Function
            End If

            If UBound(UseseparatedList) >= 1 Then
                If UseseparatedList(0) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("User id field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If
                ' The comparisons are exact and case-sensitive, so "mkt" or " MKT" fails.
                If UseseparatedList(1) <> "AU" And UseseparatedList(1) <> "L" And UseseparatedList(1) <> "MKT" And UseseparatedList(1) <> "SL" And UseseparatedList(1) <> "SL-M" Then
                    theFileUploadForm.lstValidationError.Items.Add("Order Type to be AU|L|MKT|SL|SL-M in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If
                If UBound(UseseparatedList) >= 2 Then
                    If UseseparatedList(2) <> "AU" And UseseparatedList(2) <> "L" And UseseparatedList(2) <> "MKT" And UseseparatedList(2) <> "SL" And UseseparatedList(2) <> "SL-M" Then
                        theFileUploadForm.lstValidationError.Items.Add("Order Type to be AU|L|MKT|SL|SL-M in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
                If UBound(UseseparatedList) >= 3 Then
                    If UseseparatedList(3) <> "AU" And UseseparatedList(3) <> "L" And UseseparatedList(3) <> "MKT" And UseseparatedList(3) <> "SL" And UseseparatedList(3) <> "SL-M" Then
                        theFileUploadForm.lstValidationError.Items.Add("Order Type to be AU|L|MKT|SL|SL-M in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
                If UBound(UseseparatedList) >= 4 Then
                    If UseseparatedList(4) <> "AU" And UseseparatedList(4) <> "L" And UseseparatedList(4) <> "MKT" And UseseparatedList(4) <> "SL" And UseseparatedList(4) <> "SL-M" Then
                        theFileUploadForm.lstValidationError.Items.Add("Order Type to be AU|L|MKT|SL|SL-M in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
                If UBound(UseseparatedList) >= 5 Then
                    If UseseparatedList(5) <> "AU" And UseseparatedList(5) <> "L" And UseseparatedList(5) <> "MKT" And UseseparatedList(5) <> "SL" And UseseparatedList(5) <> "SL-M" Then
                        theFileUploadForm.lstValidationError.Items.Add("Order Type to be AU|L|MKT|SL|SL-M in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If


            End If
        End If

        If iErrorRow <> 0 Then
            lValidateErrorCount = lValidateErrorCount + 1
            theFileUploadForm.lstValidationError.Items.Add(strRow)
            theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
        End If
        Exit Function
Err_Err:
        MsgBox(Err.Description)
        iErrorRow = iErrorRow + 1
        lValidateErrorCount = lValidateErrorCount + 1

    End Function

    ''' <summary>
    ''' Checks one DP master row with six fields: DP account number, depository, account type, DP
    ''' name, mode of holding and account id. A passed row is counted in om_count.
    ''' </summary>
    Public Function CheckDPMaster(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        Try
            Dim objCbCrq As New modCallBack.CRqCb
            If strRow <> "" Then
                Dim UseseparatedList() As String
                UseseparatedList = Split(strRow, "|")

                ' A row without "|" is reported in the list instead of a message box. It is
                ' flagged but not looked at further, because neither field-count branch below
                ' applies to it.
                If UBound(UseseparatedList) = 0 Then
                    theFileUploadForm.lstValidationError.Items.Add("Seperator has to be '|'")
                    iErrorRow = iErrorRow + 1
                End If
                If UBound(UseseparatedList) >= 5 Then
                    ' iErrorRow is reset here, so with six or more fields any count passed in by
                    ' the caller is discarded. Rows with fewer fields keep the caller's value.
                    iErrorRow = 0

                    If UseseparatedList(0) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("DP Account No. field blank in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    Else

                        ' The DP account number is limited to 16 characters through CheckWidth.
                        CheckWidth(UseseparatedList(0) & "", 16, "AccountID", iline, False)
                    End If
                    If UseseparatedList(1) <> "NSDL" And UseseparatedList(1) <> "CDSL" Then
                        theFileUploadForm.lstValidationError.Items.Add("Depository to be set to NSDL/CDSL in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If

                    If UseseparatedList(2) <> "CDSL OFF MARKET" And UseseparatedList(2) <> "CDSL POOL" And UseseparatedList(2) <> "NSDL BENEFICIARY" And UseseparatedList(2) <> "NSDL POOL" Then
                        theFileUploadForm.lstValidationError.Items.Add("Account Type to be set to of CDSL OFF MARKET/CDSL POOL/NSDL BENEFICIARY/NSDL POOL in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If

                    If UseseparatedList(3) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Name of DP field blank in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If

                    If UseseparatedList(4) <> "SINGLE" And UseseparatedList(4) <> "JOINT" And UseseparatedList(4) <> "ANYONE/SURVIVOR" Then
                        theFileUploadForm.lstValidationError.Items.Add("Mode of Holding has to be in SINGLE or JOINT or ANYONE/SURVIVOR in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                    If UseseparatedList(5) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("AccountID field blank in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If

                ElseIf UBound(UseseparatedList) >= 1 Then
                    theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                    iErrorRow = iErrorRow + 1
                End If
            End If


            If iErrorRow <> 0 Then
                lValidateErrorCount = lValidateErrorCount + 1
                theFileUploadForm.lstValidationError.Items.Add(strRow)
                theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
            Else
                om_count = om_count + 1
            End If
        Catch ex As Exception
            ' Any exception shows a titled message box, counts the row as an error and leaves the
            ' function.
            MsgBox(ex.Message, , "Nest_File_Uploader")
            iErrorRow = iErrorRow + 1
            lValidateErrorCount = lValidateErrorCount + 1
            ' Counts the row as an error and leaves the function.
            GoTo Err_Err
        End Try
Err_Err:
    End Function

    ''' <summary>
    ''' Checks one margin row: field 0 is the id, field 1 the amount, and optional exchange, segment
    ''' and product fields follow. strType chooses whether field 0 is reported as AccountId or
    ''' UserId. Any other strType skips the field-0 check altogether.
    ''' </summary>
    Public Function CheckAvailableMargin(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer, ByVal strType As String)
        On Error GoTo Err_Err

        If strRow <> "" Then
            Dim UseseparatedList() As String
            UseseparatedList = Split(strRow, "|")
            ' Unlike the other text-row checks, a row without "|" only shows a message box.
            ' Neither iErrorRow nor lValidateErrorCount changes, and the row is not listed.
            If UBound(UseseparatedList) = 0 Then
                MsgBox("Seperator has to be '|'")
                Exit Function
            End If
            If UBound(UseseparatedList) >= 1 Then
                If strType = "AccountId" Then
                    If UseseparatedList(0) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                ElseIf strType = "UserId" Then
                    If UseseparatedList(0) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("UserId field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If

                End If


                ' The amount must pass IsNumeric, so a blank amount fails.
                If Not IsNumeric(UseseparatedList(1)) Then
                    theFileUploadForm.lstValidationError.Items.Add("Amount to be Numeric in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If

                If UBound(UseseparatedList) >= 2 Then
                    ' An empty exchange counts as not given. Otherwise it must exactly match one
                    ' of the eleven codes in the condition.
                    If UseseparatedList(2) <> "" Then
                        If UseseparatedList(2) <> "NSE" And UseseparatedList(2) <> "BSE" And UseseparatedList(2) <> "NCX" And UseseparatedList(2) <> "CDS" And UseseparatedList(2) <> "DGCX" And UseseparatedList(2) <> "MFSS" And UseseparatedList(2) <> "MCX" And UseseparatedList(2) <> "MCXSX" And UseseparatedList(2) <> "USE" And UseseparatedList(2) <> "NSEL" And UseseparatedList(2) <> "ICEX" Then
                            theFileUploadForm.lstValidationError.Items.Add("Exchange to be set to NSE/BSE/NCX/CDS/DGCX/MFSS/MCX/MCXSX/USE/NESL/ICEX if specified in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If

                If UBound(UseseparatedList) >= 3 Then
                    If UseseparatedList(3) <> "" Then
                        If UseseparatedList(3) <> "FO" And UseseparatedList(3) <> "COM" And UseseparatedList(3) <> "CASH" And UseseparatedList(3) <> "MF" And UseseparatedList(3) <> "CUR" And UseseparatedList(3) <> "SPOT" And UseseparatedList(3) <> "SLBM" Then
                            theFileUploadForm.lstValidationError.Items.Add("Segment to have values FO/COM/CASH/MF/CUR/SPOT/SLBM if specified in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If

                Dim arrayLocation As Integer
                If UBound(UseseparatedList) >= 4 Then
                    ' The product field is trimmed before the search, so " A " is treated as "A".
                    ' A field holding only spaces counts as not given.
                    If Trim(UseseparatedList(4)) <> "" Then
                        arrayLocation = Array.BinarySearch(ProductList, Trim(UseseparatedList(4)))
                        If arrayLocation < 0 Then
                            theFileUploadForm.lstValidationError.Items.Add("Product Enabled to be " & strProductList & " in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
                ' iDataRow is only advanced for rows that reach the field checks. Rows with no
                ' separator, and blank rows, are not counted.
                iDataRow = iDataRow + 1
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
' An error raised during the checks only shows its description. The row is neither counted nor
' listed from here.
Err_Err:
        MsgBox(Err.Description)
    End Function

End Module
