' Validates uploaded text rows in several pipe-delimited layouts: exercise confirmations, client
' segment and product enablement, dealer mappings, POA details and family ids. Each function takes
' one row and its line number, splits the row on "|", and reports most failed checks as messages
' in theFileUploadForm.lstValidationError while adding to the caller's iErrorRow. When a row ends
' with errors, its raw text and a dashed separator follow the messages, and the shared
' lValidateErrorCount rises by one for that row. Some functions also count clean rows in om_count.
' Some reset iErrorRow to 0 and others add to the value passed in, so the caller sets its starting
' value for each row.
Imports nest_file_uploader.nsNest_Net.modGeneral
Imports nest_file_uploader.nsNest_Net.modoledb

Partial Module modGeneral

#Region "validations"

#Region "CheckExerciseConfirmation"
    ''' <summary>
    ''' Checks one exercise-confirmation row of exactly 14 pipe fields. Each failing check appends a
    ''' message and adds one to iErrorRow, and checking goes on, so one row can produce several
    ''' messages. iErrorRow is never reset here, so the caller must pass 0 for each new row; a count
    ''' carried over from an earlier row would make a clean row be listed as an error.
    ''' </summary>
    Function CheckExerciseConfirmation(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        On Error GoTo ErrHand
        If strRow <> "" Then
            Dim a As String()
            a = Split(strRow, "|")
            ' A row without any "|" shows a message box, is added to lValidateErrorCount and
            ' returns. It is not listed.
            If UBound(a) = 0 Then
                MsgBox("Seperator has to be '|'")
                iErrorRow = iErrorRow + 1
                lValidateErrorCount = lValidateErrorCount + 1
                Exit Function
            End If

            ' UBound = 13 means exactly 13 separators. Any other field count, more or fewer, goes
            ' to the "No sufficient fields" branch. For example, a full row with a trailing "|"
            ' splits into 15 fields and is rejected.
            If UBound(a) = 13 Then
                ' The blank tests compare the untrimmed field, while the value passed on to
                ' CheckWidth is trimmed.
                If a(0) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Symbol field blank in Row" & iline)
                    iErrorRow += 1
                Else
                    CheckWidth(Trim(a(0)), 10, "Symbol", iline, False)
                End If

                If a(1) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Instrument Name field blank in Row" & iline)
                    iErrorRow += 1
                Else
                    CheckWidth(Trim(a(1)), 6, "Instrument Name", iline, False)
                End If

                If a(2) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Expiry Date field blank in Row" & iline)
                    iErrorRow += 1
                Else
                    CheckExpiryDate(UCase(Trim(a(2))), 6, "Expiry Date", iline) 'Note-Not checking whether the expiry Date is valid or not.
                End If

                ' StrikePrice is only tested for blank; no numeric test is made on it.
                If (a(3) = "") Then
                    theFileUploadForm.lstValidationError.Items.Add("StrikePrice field blank in Row" & iline)
                    iErrorRow += 1
                End If

                ' The option-type rule is chosen by the first three characters of field 1. Rows
                ' whose instrument name starts with neither OPT nor FUT skip the check.
                If Mid(Trim(a(1)), 1, 3) = "OPT" Then
                    If a(4) <> "PE" And a(4) <> "PA" And a(4) <> "CE" And a(4) <> "CA" Then
                        theFileUploadForm.lstValidationError.Items.Add("OptionType field to be PE/PA/CE/CA for OPT in Row" & iline)
                        iErrorRow += 1
                    End If
                Else
                    If Mid(Trim(a(1)), 1, 3) = "FUT" Then
                        If a(4) <> "XX" Then
                            theFileUploadForm.lstValidationError.Items.Add("OptionType field has to be XX for FUT in Row" & iline)
                            iErrorRow += 1
                        End If
                    End If
                End If

                ' The field must be numeric and read as 0 or 1, so a blank or non-numeric field
                ' is rejected.
                If Not IsNumeric(a(5)) OrElse (Val(a(5)) <> "0" And Val(a(5)) <> "1") Then
                    theFileUploadForm.lstValidationError.Items.Add("For PRO = 1 or CLI = 0 in Row" & iline)
                    iErrorRow += 1
                End If
                If a(6) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Participant Code field blank in Row" & iline)
                    iErrorRow += 1
                Else
                    CheckWidth(Trim(a(6)), 15, "Participant Code", iline, False)
                End If
                If a(7) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Client Id field blank in Row" & iline)
                    iErrorRow += 1
                Else
                    CheckWidth(Trim(a(7)), 15, "Client Id", iline, False)
                End If
                If a(8) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Market Type field blank in Row" & iline)
                    iErrorRow += 1
                Else
                    CheckWidth(Trim(a(8)), 5, "Market Type", iline, False)
                End If
                ' Quantity is tested only with IsNumeric, so a blank field fails here, while
                ' values such as "-5" or "1.5" pass.
                If Not IsNumeric(a(9)) Then
                    theFileUploadForm.lstValidationError.Items.Add("Exercise Qty to be numeric in Row" & iline)
                    iErrorRow += 1
                End If
                If a(10) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Exercise Time field blank in Row" & iline)
                    iErrorRow += 1
                End If
                If a(11) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Exercise Type field blank in Row" & iline)
                    iErrorRow += 1
                End If
                If a(12) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Trader Id field blank in Row" & iline)
                    iErrorRow += 1
                Else
                    CheckWidth(Trim(a(12)), 10, "Trader Id", iline, False)
                End If
                If a(13) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Broker Id field blank in Row" & iline)
                    iErrorRow += 1
                Else
                    CheckWidth(Trim(a(13)), 10, "Broker Id", iline, False)
                End If
            Else
                theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                iErrorRow += 1
            End If
        End If
        ' iErrorRow includes whatever the caller passed in. Any nonzero value lists the raw row
        ' under its messages, followed by a separator. The row adds one to lValidateErrorCount
        ' however many checks failed.
        If iErrorRow <> 0 Then
            lValidateErrorCount += 1
            theFileUploadForm.lstValidationError.Items.Add(strRow)
            theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
        End If
        Exit Function
' Any runtime error that reaches this function, including one raised from CheckWidth or
' CheckExpiryDate, lands here. The row is counted, but neither its text nor a separator is listed.
ErrHand:
        MsgBox(Err.Description)
        iErrorRow = iErrorRow + 1
        lValidateErrorCount = lValidateErrorCount + 1
    End Function
#End Region

#Region "CheclClientSegmentEnabled"
    ''' <summary>
    ''' Checks an account row of the form account|segment|segment... Once the row has at least two
    ''' fields, iErrorRow is reset to 0. With boolChk set, problems go to ErrorTable as "1 | message
    ''' | account" rows in the ErrorRows column instead of the list box. In that mode the row is
    ''' neither listed nor added to lValidateErrorCount.
    ''' </summary>
    Function CheckClientSegmentEnabled(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer, Optional ByVal boolChk As Boolean = False)
        Dim iIndex As Integer
        Dim drError As DataRow
        Try
            If strRow <> "" Then
                Dim a As String()
                a = Split(strRow, "|")
                ' A row with no separator returns silently: there is no message and no count, and
                ' iErrorRow keeps the caller's value.
                If UBound(a) = 0 Then
                    Exit Function
                End If

                If UBound(a) >= 1 Then
                    iErrorRow = 0
                    If a(0) = "" Then
                        If boolChk Then
                            drError = ErrorTable.NewRow
                            drError("ErrorRows") = "1 | AccountId field blank in Row" & iline & " | "
                            ErrorTable.Rows.Add(drError)
                        Else
                            theFileUploadForm.lstValidationError.Items.Add("Account id field blank in Row" & iline)
                        End If
                        iErrorRow += 1
                    Else
                    End If

                    ' Each field after the account is looked up in SegmentList with
                    ' Array.BinarySearch, which needs the array sorted for its default comparer; a
                    ' negative result means not found. The loop stops at the first unknown
                    ' segment, so a row gets at most one segment message. For example,
                    ' "A1|S1|BAD|ALSO" with only S1 listed gives one message.
                    For iSegCount As Integer = 1 To UBound(a)
                        iIndex = Array.BinarySearch(SegmentList, a(iSegCount))
                        If iIndex < 0 Then
                            ' In boolChk mode a bad segment is written to ErrorTable with the
                            ' account id, and the loop ends without adding to iErrorRow. Only a
                            ' blank account id raises the count in that mode.
                            If boolChk Then
                                drError = ErrorTable.NewRow
                                drError("ErrorRows") = "1 | Segemnt Enabled to be " & strSegmentList & " in Row" & iline & " | " & a(0)
                                ErrorTable.Rows.Add(drError)
                                Exit For
                            End If
                            theFileUploadForm.lstValidationError.Items.Add("Segemnt Enabled to be " & strSegmentList & " in Row" & iline)
                            iErrorRow += 1
                            Exit For
                        End If
                    Next
                End If
            End If

            ' The empty Then branch keeps boolChk calls out of the list box and out of
            ' lValidateErrorCount.
            If iErrorRow <> 0 Then
                If boolChk = True Then
                Else
                    lValidateErrorCount += 1
                    theFileUploadForm.lstValidationError.Items.Add(strRow)
                    theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
                End If
            End If
        Catch Err As Exception
            MsgBox(Err.Message)
            iErrorRow = iErrorRow + 1
            lValidateErrorCount = lValidateErrorCount + 1
            ' The row is counted as an error, and the empty label below ends the check for
            ' it.
            GoTo ErrHand
        End Try
ErrHand:
    End Function
#End Region

#Region "CheclIncrementalClientSegmentEnabled"
    ''' <summary>
    ''' Checks rows of the form account|segment,flag|segment,flag..., where the flag must be Y or N.
    ''' Messages always go to the list box. Like CheckClientSegmentEnabled, it resets iErrorRow to 0
    ''' for rows with at least two fields.
    ''' </summary>
    Function CheckIncrementalClientSegmentEnabled(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer, Optional ByVal boolChk As Boolean = False)
        Dim iIndex As Integer
        Try
            If strRow <> "" Then
                Dim a As String()
                a = Split(strRow, "|")
                Dim b As String()
                ' As in CheckClientSegmentEnabled, a row with no separator returns with no message
                ' and no count.
                If UBound(a) = 0 Then
                    Exit Function
                End If
                If UBound(a) >= 1 Then
                    iErrorRow = 0
                    If a(0) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Account id field blank in Row" & iline)
                        iErrorRow += 1
                    End If

                    For iSegCount As Integer = 1 To UBound(a)
                        ' Each segment entry must be written as "segment,flag". An entry without a
                        ' comma has no flag and is reported as an invalid flag.
                        b = Split(a(iSegCount), ",")

                        ' Only the text before the comma is looked up, so SegmentList must be
                        ' sorted as for the non-incremental check. An unknown segment ends the
                        ' loop before its flag is checked.
                        iIndex = Array.BinarySearch(SegmentList, b(0))
                        If iIndex < 0 Then

                            theFileUploadForm.lstValidationError.Items.Add("Segemnt Enabled to be " & strSegmentList & " in Row" & iline)
                            iErrorRow += 1
                            Exit For
                        End If

                        ' Flag errors do not end the loop, so each bad flag adds its own message.
                        ' For example, "A1|S1,Y|S2,X|S3,x" gives two flag messages and iErrorRow 2
                        ' if S1 to S3 are all in SegmentList.
                        If UBound(b) < 1 OrElse ((b(1) <> "Y") And (b(1) <> "N")) Then
                            theFileUploadForm.lstValidationError.Items.Add("Enabled Flag to be set to Y/N in Row" & iline)
                            iErrorRow += 1
                        End If
                    Next
                End If
            End If
            If iErrorRow <> 0 Then
                lValidateErrorCount += 1
                theFileUploadForm.lstValidationError.Items.Add(strRow)
                theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
            End If
        Catch Err As Exception
            MsgBox(Err.Message)
            iErrorRow = iErrorRow + 1
            lValidateErrorCount = lValidateErrorCount + 1
            Exit Function
        End Try
    End Function
#End Region

#Region "CheclProductDocument"
    ''' <summary>
    ''' Applies the segment-check pattern to ProductList and strProductList: account in field 0, one
    ''' product per later field, and the first unknown product ends the loop. Unlike the segment
    ''' checks, it never resets iErrorRow. A row without "|" raises a message box and is counted.
    ''' </summary>
    Function CheckClientProductEnabled(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        Dim iIndex As Integer
        On Error GoTo ErrHand
        If strRow <> "" Then
            Dim a As String()
            a = Split(strRow, "|")
            If UBound(a) = 0 Then
                MsgBox("Seperator has to be '|'")
                iErrorRow = iErrorRow + 1
                lValidateErrorCount = lValidateErrorCount + 1
                Exit Function
            End If

            If UBound(a) >= 1 Then
                If a(0) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Account id field blank in Row" & iline)
                    iErrorRow += 1
                Else
                End If

                Dim iProCount As Integer
                For iProCount = 1 To UBound(a)
                    ' ProductList must be sorted for Array.BinarySearch's default comparer, or
                    ' products that are present can be reported as unknown.
                    iIndex = Array.BinarySearch(ProductList, a(iProCount))
                    If iIndex < 0 Then
                        theFileUploadForm.lstValidationError.Items.Add("Product Enabled to be " & strProductList & " in Row" & iline)
                        iErrorRow += 1
                        Exit For
                    End If
                Next
            End If
        End If
        If iErrorRow <> 0 Then
            lValidateErrorCount += 1
            theFileUploadForm.lstValidationError.Items.Add(strRow)
            theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
        End If
        Exit Function
ErrHand:
        MsgBox(Err.Description)
        iErrorRow = iErrorRow + 1
        lValidateErrorCount = lValidateErrorCount + 1
    End Function
#End Region

#Region "CheckClientDealerMapping"
    ''' <summary>
    ''' Checks dealer-mapping rows in one of two layouts, chosen from the form's radio buttons and
    ''' option text. Rows that finish with iErrorRow at 0 add one to om_count.
    ''' </summary>
    Function CheckClientDealerMapping(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        Try
            ' The clear-and-assign layout applies only when radBtnDealerClnt is checked and
            ' cboOptions shows exactly this text. Any other combination takes the Else branch,
            ' including radBtnDealerClnt with another option.
            If theFileUploadForm.radBtnDealerClnt.Checked = True AndAlso theFileUploadForm.cboOptions.Text = "Client : Dealer Mapping - Clear and Assign" Then
                If strRow <> "" Then
                    Dim a As String()
                    a = Split(strRow, "|")
                    If UBound(a) = 0 Then
                        MsgBox("Seperator has to be '|'")
                        iErrorRow = iErrorRow + 1
                        lValidateErrorCount = lValidateErrorCount + 1
                        Exit Function
                    End If
                    If a(0) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Account id field blank in Row " & iline)
                        iErrorRow += 1
                    End If
                    ' A user id may sit in field 1 or field 2. For example, "A1||U1" passes, while
                    ' "A1|" and "A1||" both fail. UBound is at least 1 here, so a(1) exists, and
                    ' OrElse keeps a(2) from being read on a two-field row. Commas are not tested
                    ' in this layout.
                    If a(1) = "" AndAlso (UBound(a) < 2 OrElse a(2) = "") Then
                        theFileUploadForm.lstValidationError.Items.Add("User id field blank in Row " & iline)
                        iErrorRow += 1
                    End If
                End If
            Else
                ' Any comma anywhere in the row rejects it at once. The row is listed and counted
                ' here, and the function returns before the field checks and before om_count.
                If InStr(strRow, ",") > 0 Then
                    theFileUploadForm.lstValidationError.Items.Add("Please check the format in Row " & iline)
                    iErrorRow += 1
                    If iErrorRow <> 0 Then
                        lValidateErrorCount += 1
                        theFileUploadForm.lstValidationError.Items.Add(strRow)
                        theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
                    End If
                    Exit Function
                End If
                If strRow <> "" Then
                    Dim a As String()
                    a = Split(strRow, "|")
                    If UBound(a) = 0 Then
                        MsgBox("Seperator has to be '|'")
                        iErrorRow = iErrorRow + 1
                        lValidateErrorCount = lValidateErrorCount + 1
                        Exit Function
                    End If
                    If UBound(a) >= 1 Then
                        If a(0) = "" Then
                            ' When radBtnClntDealer is checked, the first field is the user id and
                            ' the later fields are account ids; radBtnDealerClnt reverses this. If
                            ' neither button is checked, no message is added, but the blank still
                            ' counts in iErrorRow.
                            If theFileUploadForm.radBtnClntDealer.Checked Then
                                theFileUploadForm.lstValidationError.Items.Add("User id field blank in Row " & iline)
                            ElseIf theFileUploadForm.radBtnDealerClnt.Checked Then
                                theFileUploadForm.lstValidationError.Items.Add("Account id field blank in Row " & iline)
                            End If
                            iErrorRow += 1
                        Else
                        End If
                        ' Every blank field after the first is reported on its own, with no early
                        ' exit. For example, "U1||A2|" with radBtnClntDealer gives two account-id
                        ' messages and adds 2 to iErrorRow.
                        For iDealerCount As Long = 1 To UBound(a)
                            If a(iDealerCount) = "" Then
                                If theFileUploadForm.radBtnClntDealer.Checked Then
                                    theFileUploadForm.lstValidationError.Items.Add("Account id field blank in Row " & iline)
                                ElseIf theFileUploadForm.radBtnDealerClnt.Checked Then
                                    theFileUploadForm.lstValidationError.Items.Add("User id field blank in Row " & iline)
                                End If
                                iErrorRow += 1
                            Else
                            End If
                        Next
                    End If
                End If
            End If

            ' iErrorRow is not reset in this function, so the caller's incoming value also decides
            ' whether the row is listed or counted in om_count.
            If iErrorRow <> 0 Then
                lValidateErrorCount += 1
                theFileUploadForm.lstValidationError.Items.Add(strRow)
                theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
            Else
                om_count += 1
            End If
        Catch Err As Exception
            MsgBox(Err.Message)
            iErrorRow = iErrorRow + 1
            lValidateErrorCount = lValidateErrorCount + 1
            Exit Function
        End Try
    End Function
#End Region

#Region "CheckClientPOAInformation"
    ''' <summary>
    ''' Checks a client POA row of 2 to 11 fields. Only field 0 is required; fields 3, 7 and 9 are
    ''' checked only when present and non-blank. Each row that reaches the field checks adds one to
    ''' iDataRow whether or not it has errors, and rows without errors add one to om_count.
    ''' </summary>
    Function CheckClientPOAInformation(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        Dim a As String()
        Dim drError As DataRow
        Dim iIndex As Integer
        Dim iCount As Integer
        Try
            If strRow <> "" Then
                a = Split(strRow, "|")
                If UBound(a) = 0 Then
                    MsgBox("Seperator has to be '|'")
                    iErrorRow = iErrorRow + 1
                    lValidateErrorCount = lValidateErrorCount + 1
                    Exit Function
                End If
                ' UBound <= 10 allows up to 11 fields, so short rows pass. Only a row with 12 or
                ' more fields gets the "No sufficient fields" message.
                If UBound(a) <= 10 Then
                    iErrorRow = 0
                    If a(0) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Account id field blank in Row" & iline)
                        iErrorRow += 1
                    End If

                    ' Each optional field has its own UBound guard, so a row that ends early skips
                    ' the later checks. For example, "A1|X|Y|31/12/1980" has UBound 3, so the date
                    ' in field 3 is checked and the e-mail and POA-date checks are skipped.
                    If UBound(a) >= 3 Then
                        If Trim(a(3)) <> "" Then
                            ' convert_to_mmddyyyy_validate signals a bad date by returning the
                            ' string "False", which is what the next line tests.
                            a(3) = convert_to_mmddyyyy_validate(a(3))
                            If a(3) = "False" Then
                                theFileUploadForm.lstValidationError.Items.Add("POA's DOB to be in format dd/MM/yyyy in Row " & iline)
                                iErrorRow += 1
                            End If
                        End If
                    End If

                    If UBound(a) >= 7 Then
                        If a(7) <> "" Then
                            ' The e-mail is trimmed before EmailAddrChk, but the blank test above
                            ' it uses the untrimmed field.
                            If EmailAddrChk(Trim(a(7))) = False Then
                                theFileUploadForm.lstValidationError.Items.Add("POA's E-mail id entered is invalid in Row " & iline)
                                iErrorRow += 1
                            End If
                        End If
                    End If

                    If UBound(a) >= 9 Then
                        If Trim(a(9)) <> "" Then
                            a(9) = convert_to_mmddyyyy_validate(a(9))
                            If a(9) = "False" Then
                                theFileUploadForm.lstValidationError.Items.Add("Date of POA to be in format dd/MM/yyyy in Row " & iline)
                                iErrorRow += 1
                            End If
                        End If
                    End If
                    iDataRow += 1
                Else
                    theFileUploadForm.lstValidationError.Items.Add("No sufficient fields in row " & iline)
                    iErrorRow += 1
                End If

            End If
            If iErrorRow <> 0 Then
                lValidateErrorCount += 1
                theFileUploadForm.lstValidationError.Items.Add(strRow)
                theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
            Else
                om_count += 1
            End If
        Catch Err As Exception
            MsgBox(Err.Message)
            iErrorRow = iErrorRow + 1
            lValidateErrorCount = lValidateErrorCount + 1
            Exit Function
        End Try

    End Function
#End Region

#Region "CheckFamilyIdModification"
    ''' <summary>
    ''' Checks a two-field account|familyId row. It does not reset iErrorRow, so the caller's
    ''' starting value counts toward listing the row.
    ''' </summary>
    Function CheckFamilyIdModification(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        Try
            If strRow <> "" Then
                Dim a As String()
                a = Split(strRow, "|")
                If UBound(a) = 0 Then
                    MsgBox("Seperator has to be '|'")
                    iErrorRow = iErrorRow + 1
                    lValidateErrorCount = lValidateErrorCount + 1
                    Exit Function
                End If

                ' Exactly two fields are required. A third field, even an empty one from a
                ' trailing "|", makes the row fail with "No sufficient fields".
                If UBound(a) = 1 Then

                    ' These blank tests trim first, so a field of only spaces counts as blank,
                    ' unlike the untrimmed tests in the earlier functions.
                    If Trim(a(0)) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("AccountId field is blank in Row" & iline)
                        iErrorRow += 1
                    End If

                    If Trim(a(1)) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("FamilyId field is blank in Row" & iline)
                        iErrorRow += 1
                    Else
                        ' The family id is passed to CheckWidth untrimmed with 21, so surrounding
                        ' spaces reach that call.
                        CheckWidth(a(1) & "", 21, "FamilyID", iline, False)
                    End If
                Else
                    theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                    iErrorRow += 1
                End If
            End If
            If iErrorRow <> 0 Then
                lValidateErrorCount += 1
                theFileUploadForm.lstValidationError.Items.Add(strRow)
                theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
            End If
        Catch Err As Exception
            MsgBox(Err.Message)
            iErrorRow = iErrorRow + 1
            lValidateErrorCount = lValidateErrorCount + 1
            Exit Function
        End Try
    End Function
#End Region

#End Region

End Module
