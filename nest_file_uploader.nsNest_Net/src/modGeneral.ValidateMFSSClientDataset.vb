' Checks each row of the shared File_To_DataTable as a client account record before upload. Each
' row goes through required-field tests, width limits, allowed-code lists, numeric ranges and
' comma-separated list rules, column by column. Every failure writes a message to the upload
' form's lstValidationError list and raises a per-row counter, iErrorRow. At the end of each row
' that counter decides the outcome. A failing row has column 0 overwritten with "VALIDATE_ERROR"
' and adds to lValidateErrorCount, while a clean row adds to om_count. The strmode argument
' chooses between the full rules and the relaxed "Modify" rules, under which most required fields
' may be left blank.
Partial Module modGeneral
    ''' <summary>
    ''' Any mode text other than "Modify" applies the full rules. No return value is assigned, so
    ''' callers get Nothing; the results live in the list box, the rewritten column 0 and the two
    ''' counters. Each row must reach at least column 105, since column 104 supplies the row number
    ''' and column 105 is echoed after a failing row.
    ''' </summary>
    Public Function CheckInvestorClient_MFSS(ByVal strmode As String)
        Dim iRowCount As Integer
        Dim RecordCount As Integer
        Dim strErrorRow As String
        Dim arrValue As String()
        Dim drProduct As DataRow
        Dim strString As String
        Dim arrCatvalue() As String
        Dim CategoryIncrement As Integer
        Dim iProduct_Index As Integer
        Dim arrCMSFeq() As String
        Dim arrorgloginid() As String

        Try

            ' The row count is read once; the loop never adds or removes rows, it only rewrites
            ' column 0 of failing rows.
            RecordCount = File_To_DataTable.Rows.Count

            For iRowCount = 0 To RecordCount - 1
                ' iErrorRow counts failures for the current row only, so it must be zeroed before
                ' the first check; the test at the end of the loop looks only at whether it is
                ' non-zero.
                iErrorRow = 0
                ' Column 104 is the row number quoted in every message. It is also passed through
                ' CInt to CheckWidth, so a non-numeric value there throws and the Catch ends the
                ' whole run at this row.
                strErrorRow = File_To_DataTable.Rows(iRowCount)(104)
                iErrorRow = 0

                ' AccountId is required in both modes; the value is trimmed first, so a cell
                ' holding only spaces counts as blank.
                If Trim(File_To_DataTable.Rows(iRowCount)(0)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row " + strErrorRow)
                    iErrorRow = iErrorRow + 1
                Else
                    ' CheckWidth is given the limit 10, a label and the row number; the & "" turns
                    ' the cell value into a string before it is passed.
                    CheckWidth(File_To_DataTable.Rows(iRowCount)(0) & "", 10, "AccountID", CInt(strErrorRow), False)
                    ' The value is trimmed before CheckSpace, so only spaces inside it, as in "AB
                    ' 12", are left for that test to find.
                    If CheckSpace(Trim(File_To_DataTable.Rows(iRowCount)(0))) Then
                        theFileUploadForm.lstValidationError.Items.Add("AccountId cannot have space in Row " + strErrorRow)
                        iErrorRow = iErrorRow + 1
                    End If
                End If

                'Account Name
                If Trim(File_To_DataTable.Rows(iRowCount)(1)) = "" AndAlso strmode <> "Modify" Then
                    theFileUploadForm.lstValidationError.Items.Add("AccountName field blank in Row " + strErrorRow)
                    iErrorRow = iErrorRow + 1
                Else
                    ' In Modify mode a blank name also lands here, so CheckWidth runs on empty
                    ' text with the limit 150.
                    CheckWidth(File_To_DataTable.Rows(iRowCount)(1) & "", 150, "AccountName", CInt(strErrorRow), False)
                End If

                ' UserId is required in both modes; it is also the value the two password columns
                ' are compared against below.
                If Trim(File_To_DataTable.Rows(iRowCount)(2)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("UserId field blank in Row " + strErrorRow)
                    iErrorRow = iErrorRow + 1
                Else
                    CheckWidth(File_To_DataTable.Rows(iRowCount)(2) & "", 15, "Login Id/User id ", CInt(strErrorRow), False)
                    ' User_validation receives the untrimmed value while CheckSpace receives the
                    ' trimmed one. Each failure adds its own message and count, so one bad id can
                    ' add two errors.
                    If Not User_validation(File_To_DataTable.Rows(iRowCount)(2)) Then
                        theFileUploadForm.lstValidationError.Items.Add("Special character allowed are _.@- in Row " + strErrorRow)
                        iErrorRow = iErrorRow + 1
                    End If
                    If CheckSpace(Trim(File_To_DataTable.Rows(iRowCount)(2))) Then
                        theFileUploadForm.lstValidationError.Items.Add("UserId cannot have space in Row " + strErrorRow)
                        iErrorRow = iErrorRow + 1
                    End If
                End If


                ' BranchId is required only outside Modify; when present or in Modify mode, only
                ' the width limit 20 is passed on.
                If Trim(File_To_DataTable.Rows(iRowCount)(3)) = "" AndAlso strmode <> "Modify" Then
                    theFileUploadForm.lstValidationError.Items.Add("BranchId field blank in Row" + strErrorRow)
                    iErrorRow = iErrorRow + 1
                Else
                    CheckWidth(File_To_DataTable.Rows(iRowCount)(3) & "", 20, "BranchID", CInt(strErrorRow), False)
                End If

                ' The password is optional. When given, it must differ from the trimmed UserId and
                ' pass pwd_validation, which also receives the login id. The two tests are
                ' independent, so a password equal to the login id can add two messages.
                If Trim(File_To_DataTable.Rows(iRowCount)(4)) <> "" Then
                    If Trim(File_To_DataTable.Rows(iRowCount)(2)) = Trim(File_To_DataTable.Rows(iRowCount)(4)) Then
                        theFileUploadForm.lstValidationError.Items.Add("Password and LoginId cannot be same in Row " + strErrorRow)
                        iErrorRow = iErrorRow + 1
                    End If

                    If Not pwd_validation(File_To_DataTable.Rows(iRowCount)(4), Trim(File_To_DataTable.Rows(iRowCount)(2))) Then
                        theFileUploadForm.lstValidationError.Items.Add("Please enter alpha numeric password of 6-12 characters in Row " + strErrorRow)
                        iErrorRow = iErrorRow + 1
                    End If
                End If

                'Check for pwd
                If File_To_DataTable.Rows(iRowCount)(5) <> "" Then
                    ' Column 5 is tested for blank without Trim, so a value of only spaces still
                    ' enters this block. It then follows the same two rules as the password in
                    ' column 4.
                    If Trim(File_To_DataTable.Rows(iRowCount)(2)) = Trim(File_To_DataTable.Rows(iRowCount)(5)) Then
                        theFileUploadForm.lstValidationError.Items.Add("Transaction Password and LoginId cannot be same in Row " + strErrorRow)
                        iErrorRow = iErrorRow + 1
                    End If
                    If Not pwd_validation(File_To_DataTable.Rows(iRowCount)(5), Trim(File_To_DataTable.Rows(iRowCount)(2))) Then
                        theFileUploadForm.lstValidationError.Items.Add("Please enter alpha numeric password of 6-12 characters in Row " + strErrorRow)
                        iErrorRow = iErrorRow + 1
                    End If
                End If

                ' E-mail is required only outside Modify; the width limit passed is 50.
                If Trim(File_To_DataTable.Rows(iRowCount)(6)) = "" AndAlso strmode <> "Modify" Then
                    theFileUploadForm.lstValidationError.Items.Add("E-mail id field blank in Row" + strErrorRow)
                    iErrorRow = iErrorRow + 1
                Else
                    CheckWidth(File_To_DataTable.Rows(iRowCount)(6) & "", 50, "EmailID", CInt(strErrorRow), False)
                End If

                ' The format check runs in both modes whenever the trimmed value is non-blank. It
                ' is separate from the blank and width step above, so one address can get both a
                ' width result and an invalid-address message.
                If Not Trim(File_To_DataTable.Rows(iRowCount)(6)) = "" Then
                    If Not EmailAddrChk(Trim(File_To_DataTable.Rows(iRowCount)(6))) Then
                        theFileUploadForm.lstValidationError.Items.Add("E-mail id entered is invalid in Row " + strErrorRow)
                        iErrorRow = iErrorRow + 1
                    End If
                End If

                ' Residence address is required only outside Modify, with a width limit of 200.
                If Trim(File_To_DataTable.Rows(iRowCount)(7)) = "" AndAlso strmode <> "Modify" Then
                    theFileUploadForm.lstValidationError.Items.Add("Residence Address field blank in Row" + strErrorRow)
                    iErrorRow = iErrorRow + 1
                Else
                    CheckWidth(File_To_DataTable.Rows(iRowCount)(7) & "", 200, "Residence Address", CInt(strErrorRow), False)
                End If

                ' Office address and the two phone numbers are optional in every mode; only the
                ' width limits 200, 30 and 30 are passed. Columns 12 to 14 are not read by this
                ' function.
                CheckWidth(File_To_DataTable.Rows(iRowCount)(8) & "", 200, "Office Address", CInt(strErrorRow), False)
                CheckWidth(File_To_DataTable.Rows(iRowCount)(9) & "", 30, "OfficePhoneNo", CInt(strErrorRow), False)
                CheckWidth(File_To_DataTable.Rows(iRowCount)(10) & "", 30, "Cell No", CInt(strErrorRow), False)

                ' Family ID is required only outside Modify, with a width limit of 12.
                If Trim(File_To_DataTable.Rows(iRowCount)(11)) = "" AndAlso strmode <> "Modify" Then
                    theFileUploadForm.lstValidationError.Items.Add("Family ID field blank in Row" + strErrorRow)
                    iErrorRow = iErrorRow + 1
                Else
                    CheckWidth(File_To_DataTable.Rows(iRowCount)(11) & "", 12, "FamilyID", CInt(strErrorRow), False)
                End If

                ' Decimal preference is only tested for presence, and only outside Modify; no
                ' format or range is checked.
                If Trim(File_To_DataTable.Rows(iRowCount)(15)) = "" Then
                    If strmode <> "Modify" Then
                        theFileUploadForm.lstValidationError.Items.Add("Decimal Preference field blank in Row" + strErrorRow)
                        iErrorRow = iErrorRow + 1
                    End If
                End If

                ' PAN is required only outside Modify.
                If Trim(File_To_DataTable.Rows(iRowCount)(16)) = "" AndAlso strmode <> "Modify" Then
                    theFileUploadForm.lstValidationError.Items.Add("PAN Number field is blank in Row" + strErrorRow)
                    iErrorRow = iErrorRow + 1
                Else
                    ' The PAN format is checked in either mode whenever a non-blank value is
                    ' present.
                    If Trim(File_To_DataTable.Rows(iRowCount)(16)) <> "" Then
                        If Not PAN_validation(File_To_DataTable.Rows(iRowCount)(16)) Then
                            theFileUploadForm.lstValidationError.Items.Add("PAN number entered is invalid in Row" + strErrorRow)
                            iErrorRow = iErrorRow + 1
                        End If

                    End If
                End If

                ' In Modify mode the inner test is false, so ClientType is never checked there,
                ' even when filled. Outside Modify the trimmed value must equal one of the seven
                ' listed codes, and a blank value fails because "" is not among them.
                If Trim(File_To_DataTable.Rows(iRowCount)(17)) <> "" OrElse strmode <> "Modify" Then
                    If strmode <> "Modify" Then
                        If Trim(File_To_DataTable.Rows(iRowCount)(17)) <> "NRI" And Trim(File_To_DataTable.Rows(iRowCount)(17)) <> "NI" And Trim(File_To_DataTable.Rows(iRowCount)(17)) <> "I" And Trim(File_To_DataTable.Rows(iRowCount)(17)) <> "FN" And Trim(File_To_DataTable.Rows(iRowCount)(17)) <> "NDPMS" And Trim(File_To_DataTable.Rows(iRowCount)(17)) <> "PMS" And Trim(File_To_DataTable.Rows(iRowCount)(17)) <> "Non Individual" Then
                            theFileUploadForm.lstValidationError.Items.Add("ClientType to be set to NRI/NI/I/FN/NDPMS/PMS/Non Individual in Row" + strErrorRow)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If


                ' The bank account is optional; the width limit 20 is applied only when a value is
                ' present.
                If Trim(File_To_DataTable.Rows(iRowCount)(18)) <> "" Then
                    CheckWidth(File_To_DataTable.Rows(iRowCount)(18) & "", 20, "BankAccountNumber", CInt(strErrorRow), False)
                End If

                ' This follows the same pattern as ClientType. Modify skips the check; otherwise
                ' the trimmed status must be exactly A, D, S or Q, so a blank value fails.
                If Trim(File_To_DataTable.Rows(iRowCount)(22)) <> "" OrElse strmode <> "Modify" Then
                    If strmode <> "Modify" Then
                        If Trim(File_To_DataTable.Rows(iRowCount)(22)) <> "A" And Trim(File_To_DataTable.Rows(iRowCount)(22)) <> "D" And Trim(File_To_DataTable.Rows(iRowCount)(22)) <> "S" And Trim(File_To_DataTable.Rows(iRowCount)(22)) <> "Q" Then
                            theFileUploadForm.lstValidationError.Items.Add("ClientStatus to be set to A/D/S/Q in Row" + strErrorRow)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If

                '23 - category
                If File_To_DataTable.Rows(iRowCount)(23) = "" AndAlso strmode <> "Modify" Then
                    ' The category is compared with "" untrimmed, so it is required only outside
                    ' Modify. In Modify mode a blank category skips the category checks entirely.
                    theFileUploadForm.lstValidationError.Items.Add("RMS category cannot be blank in Row" + strErrorRow)
                    iErrorRow = iErrorRow + 1
                Else
                    If File_To_DataTable.Rows(iRowCount)(23) <> "" Then
                        ' Split on commas makes UBound equal to the number of commas. "C1" gives
                        ' 0, "C1,C2" gives 1, and "C1,C2,C3" gives 2, which is rejected below.
                        arrCatvalue = Split(File_To_DataTable.Rows(iRowCount)(23), ",")

                        If UBound(arrCatvalue) = 0 Then

                            'check category
                            If File_To_DataTable.Rows(iRowCount)(23) <> "" Then
                                ' With chkPostFixBroker checked, the name looked up in ArrCategory
                                ' is the trimmed value followed by "-" and BrokerCode. For "C1"
                                ' that is "C1-" plus the broker code. Otherwise the trimmed value
                                ' is looked up as it is.
                                If theFileUploadForm.chkPostFixBroker.Checked Then
                                    If Not ArrCategory.Contains(Trim(File_To_DataTable.Rows(iRowCount)(23)) & "-" & BrokerCode) Then
                                        theFileUploadForm.lstValidationError.Items.Add(Trim(File_To_DataTable.Rows(iRowCount)(23)) & "-" & BrokerCode & " Category doesn't exist. Category is Case Sensitive. , Row " + strErrorRow)
                                        iErrorRow = iErrorRow + 1
                                    End If
                                Else
                                    If Not ArrCategory.Contains(Trim(File_To_DataTable.Rows(iRowCount)(23))) Then
                                        theFileUploadForm.lstValidationError.Items.Add(Trim(File_To_DataTable.Rows(iRowCount)(23)) & " Category doesn't exist. Category is Case Sensitive. , Row " + strErrorRow)
                                        iErrorRow = iErrorRow + 1
                                    End If
                                End If
                            End If
                        ElseIf UBound(arrCatvalue) = 1 Then
                            ' Each of the two parts is trimmed and looked up with the same suffix
                            ' rule. An empty part is skipped, so "C1," checks only "C1".
                            If arrCatvalue(0) <> "" Then
                                If theFileUploadForm.chkPostFixBroker.Checked Then
                                    If Not ArrCategory.Contains(Trim(arrCatvalue(0)) & "-" & BrokerCode) Then
                                        theFileUploadForm.lstValidationError.Items.Add(Trim(arrCatvalue(0)) & "-" & BrokerCode & " Category doesn't exist. Category is Case Sensitive. , Row " + strErrorRow)
                                        iErrorRow = iErrorRow + 1
                                    End If
                                Else
                                    If Not ArrCategory.Contains(Trim(arrCatvalue(0))) Then
                                        theFileUploadForm.lstValidationError.Items.Add(Trim(arrCatvalue(0)) & " Category doesn't exist. Category is Case Sensitive. , Row " + strErrorRow)
                                        iErrorRow = iErrorRow + 1
                                    End If
                                End If
                            End If
                            If arrCatvalue(1) <> "" Then
                                If theFileUploadForm.chkPostFixBroker.Checked Then
                                    If Not ArrCategory.Contains(Trim(arrCatvalue(1)) & "-" & BrokerCode) Then
                                        theFileUploadForm.lstValidationError.Items.Add(Trim(arrCatvalue(1)) & "-" & BrokerCode & " Category doesn't exist. Category is Case Sensitive. , Row " + strErrorRow)
                                        iErrorRow = iErrorRow + 1
                                    End If
                                Else
                                    If Not ArrCategory.Contains(Trim(arrCatvalue(1))) Then
                                        theFileUploadForm.lstValidationError.Items.Add(Trim(arrCatvalue(1)) & " Category doesn't exist. Category is Case Sensitive. , Row " + strErrorRow)
                                        iErrorRow = iErrorRow + 1
                                    End If
                                End If
                            End If

                        ElseIf UBound(arrCatvalue) > 1 Then
                            ' Three or more parts are rejected with a single message, and none of
                            ' the parts is looked up.
                            theFileUploadForm.lstValidationError.Items.Add(Trim(File_To_DataTable.Rows(iRowCount)(23)) & " Please Enter a valid Category. Category is Case Sensitive. , Row " + strErrorRow)
                            iErrorRow = iErrorRow + 1

                        End If
                    End If

                End If


                'Role validation
                If File_To_DataTable.Rows(iRowCount)(24) = "" AndAlso strmode <> "Modify" Then
                    ' Role name is only tested for presence outside Modify; it is not matched
                    ' against any list here.
                    theFileUploadForm.lstValidationError.Items.Add("Role Name cannot be blank in Row" + strErrorRow)
                    iErrorRow = iErrorRow + 1
                End If

                ' Modify skips this column. Otherwise the trimmed value must be one of the four
                ' exact Online/Offline Sqroff values, so a blank value fails.
                If Trim(File_To_DataTable.Rows(iRowCount)(25)) <> "" OrElse strmode <> "Modify" Then
                    If strmode <> "Modify" Then
                        If Trim(File_To_DataTable.Rows(iRowCount)(25)) <> "Online-Sqroff" And Trim(File_To_DataTable.Rows(iRowCount)(25)) <> "Offline-Sqroff" And Trim(File_To_DataTable.Rows(iRowCount)(25)) <> "Online-NonSqroff" And Trim(File_To_DataTable.Rows(iRowCount)(25)) <> "Offline-NonSqroff" Then
                            theFileUploadForm.lstValidationError.Items.Add("ClientType-2 to be set to Online-Sqroff/Offline-Sqroff/Online-NonSqroff/Offline-NonSqroff in Row" + strErrorRow)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If


                'User access validation
                If Trim(File_To_DataTable.Rows(iRowCount)(26)) <> "" OrElse strmode <> "Modify" Then
                    ' User access types are validated only outside Modify; in Modify mode this
                    ' column is not checked even when filled.
                    If strmode <> "Modify" Then
                        ' Splitting a blank value yields one empty element. UBound is then 0 and
                        ' "" fails the single-value list, which makes the column effectively
                        ' required in add mode.
                        arrValue = Split(File_To_DataTable.Rows(iRowCount)(26), ",")

                        ' A single value is trimmed before it is compared with the ten allowed
                        ' access types.
                        If UBound(arrValue) = 0 Then
                            If Trim(File_To_DataTable.Rows(iRowCount)(26)) <> "TWS" And Trim(File_To_DataTable.Rows(iRowCount)(26)) <> "WEB" And Trim(File_To_DataTable.Rows(iRowCount)(26)) <> "WEBS" And Trim(File_To_DataTable.Rows(iRowCount)(26)) <> "WEBE" And Trim(File_To_DataTable.Rows(iRowCount)(26)) <> "MOB" And Trim(File_To_DataTable.Rows(iRowCount)(26)) <> "COMAPI" And Trim(File_To_DataTable.Rows(iRowCount)(26)) <> "AMB" And Trim(File_To_DataTable.Rows(iRowCount)(26)) <> "XMLAPI" And Trim(File_To_DataTable.Rows(iRowCount)(26)) <> "JAPI" And Trim(File_To_DataTable.Rows(iRowCount)(26)) <> "COMAPIA" Then
                                theFileUploadForm.lstValidationError.Items.Add("User Access Type to be set to TWS,WEB,WEBS,WEBE,MOB,COMAPI,AMB,XMLAPI,JAPI,COMAPIA in Row" + strErrorRow)
                                iErrorRow = iErrorRow + 1
                            End If
                        Else
                            ' With several values, each token is compared untrimmed, so "TWS, WEB"
                            ' fails on " WEB". The loop stops at the first bad token, so the
                            ' column adds at most one message and one count.
                            For CategoryIncrement = 0 To UBound(arrValue)

                                If arrValue(CategoryIncrement) <> "TWS" And arrValue(CategoryIncrement) <> "WEB" And arrValue(CategoryIncrement) <> "WEBS" And arrValue(CategoryIncrement) <> "WEBE" And arrValue(CategoryIncrement) <> "MOB" And arrValue(CategoryIncrement) <> "COMAPI" And arrValue(CategoryIncrement) <> "AMB" And arrValue(CategoryIncrement) <> "XMLAPI" And arrValue(CategoryIncrement) <> "JAPI" And arrValue(CategoryIncrement) <> "COMAPIA" Then
                                    If strmode <> "Modify" Then
                                        theFileUploadForm.lstValidationError.Items.Add("User Access Type to be set to TWS,WEB,WEBS,WEBE,MOB,COMAPI,AMB,XMLAPI,JAPI,COMAPIA in Row" + strErrorRow)
                                    End If
                                    iErrorRow = iErrorRow + 1
                                    Exit For

                                End If

                            Next

                        End If

                    End If

                End If
                ' IsNumeric accepts values such as "1.5", so these two counts are checked only for
                ' being numeric, not for being whole numbers or within a range.
                If Trim(File_To_DataTable.Rows(iRowCount)(27)) <> "" Then
                    If IsNumeric(File_To_DataTable.Rows(iRowCount)(27)) = False Then
                        theFileUploadForm.lstValidationError.Items.Add("Market-Watch Count to be Numeric in Row" + strErrorRow)
                        iErrorRow = iErrorRow + 1
                    End If
                End If

                If Trim(File_To_DataTable.Rows(iRowCount)(28)) <> "" Then
                    If IsNumeric(File_To_DataTable.Rows(iRowCount)(28)) = False Then
                        theFileUploadForm.lstValidationError.Items.Add("Market-Watch Scrip Count to be Numeric in Row" + strErrorRow)
                        iErrorRow = iErrorRow + 1
                    End If
                End If

                ' The DP account type is passed to CheckWidth with the limit 20 in every mode,
                ' blank or not.
                CheckWidth(File_To_DataTable.Rows(iRowCount)(29) & "", 20, "DP Account Type", CInt(strErrorRow), False)

                ' The blank test trims but the comparison does not, so " NSDL" is rejected while
                ' "NSDL" passes.
                If Trim(File_To_DataTable.Rows(iRowCount)(30)) <> "" Then
                    If File_To_DataTable.Rows(iRowCount)(30) <> "NSDL" And File_To_DataTable.Rows(iRowCount)(30) <> "CDSL" Then
                        theFileUploadForm.lstValidationError.Items.Add("Depository to be set to NSDL/CDSL in Row" + strErrorRow)
                        iErrorRow = iErrorRow + 1
                    End If
                End If

                ' Neither the blank test nor the comparison trims, so the cell must hold exactly
                ' view or all with no padding.
                If File_To_DataTable.Rows(iRowCount)(31) <> "" Then
                    If File_To_DataTable.Rows(iRowCount)(31) <> "view" And File_To_DataTable.Rows(iRowCount)(31) <> "all" Then
                        theFileUploadForm.lstValidationError.Items.Add("User Rights to be view\all in Row" + strErrorRow)
                        iErrorRow = iErrorRow + 1
                    End If
                End If


                'Product Enabled
                If Trim(File_To_DataTable.Rows(iRowCount)(33)) <> "" Then
                    ' Products are split on commas, and each token is searched for untrimmed.
                    arrValue = Split(File_To_DataTable.Rows(iRowCount)(33), ",")
                    For Pro As Integer = 0 To UBound(arrValue)
                        ' Array.BinarySearch needs ProductList sorted in the order of the default
                        ' comparer, and a negative result means not found. The loop stops at the
                        ' first missing product; the message shows the allowed list from
                        ' strProductList.
                        iProduct_Index = Array.BinarySearch(ProductList, arrValue(Pro))

                        If iProduct_Index < 0 Then
                            theFileUploadForm.lstValidationError.Items.Add("Product Enabled to be " + strProductList + " in Row" + strErrorRow)
                            iErrorRow = iErrorRow + 1
                            Exit For
                        End If
                    Next
                End If

                ' Second and third bank account numbers are width-checked at 20 only when present.
                If Trim(File_To_DataTable.Rows(iRowCount)(34)) <> "" Then
                    CheckWidth(File_To_DataTable.Rows(iRowCount)(34) & "", 20, "Bank Account Number-2", CInt(strErrorRow), False)
                End If
                If Trim(File_To_DataTable.Rows(iRowCount)(37)) <> "" Then
                    CheckWidth(File_To_DataTable.Rows(iRowCount)(37) & "", 20, "Bank Account Number-3", CInt(strErrorRow), False)
                End If
                ' Branch name and customer id are always passed to CheckWidth with the limit 40,
                ' whether blank or not.
                CheckWidth(File_To_DataTable.Rows(iRowCount)(41) & "", 40, "Branch Name", CInt(strErrorRow), False)
                CheckWidth(File_To_DataTable.Rows(iRowCount)(42) & "", 40, "Customer Id ", CInt(strErrorRow), False)

                ' When present, gender must be exactly M or F, untrimmed.
                If Trim(File_To_DataTable.Rows(iRowCount)(43)) <> "" Then
                    If File_To_DataTable.Rows(iRowCount)(43) <> "M" And File_To_DataTable.Rows(iRowCount)(43) <> "F" Then
                        theFileUploadForm.lstValidationError.Items.Add("Gender to be set to M/F (MALE/FEMALE) in Row" + strErrorRow)
                        iErrorRow = iErrorRow + 1
                    End If

                End If

                If Trim(File_To_DataTable.Rows(iRowCount)(44)) <> "" Then
                    ' Val reads the leading numeric part. "3" passes, "9" fails, "abc" gives 0 and
                    ' fails, "2x" gives 2 and passes, and "2.5" passes because it lies between 1
                    ' and 8.
                    If Val(File_To_DataTable.Rows(iRowCount)(44)) < 1 Or Val(File_To_DataTable.Rows(iRowCount)(44)) > 8 Then
                        theFileUploadForm.lstValidationError.Items.Add("Occupation to be set to 1 - Business,2 - Services,3 - Professional,4 - Agriculture,5 - Retired,6 - Housewife,7 - Student,8 - Others in Row " + strErrorRow)
                        iErrorRow = iErrorRow + 1
                    End If
                End If

                If Trim(File_To_DataTable.Rows(iRowCount)(45)) <> "" Then
                    ' The same Val rule applies here with the range 1 to 15, so "16" or "0" fails.
                    If Val(File_To_DataTable.Rows(iRowCount)(45)) < 1 Or Val(File_To_DataTable.Rows(iRowCount)(45)) > 15 Then
                        theFileUploadForm.lstValidationError.Items.Add("Tax Status to be set to 1 - Individual,2 - On behalf of minor,3 - HUF,4 - Corporate,5 - NRE,6 - NRO,7 - Limited Liability Partnership,8- AOP,9-Public Limited Company,10- Private Limited Company,11 -Partnership Firm,12 -Body Corporate,13 - Person of Indian Origin,14 – Trust,15 - Society in Row " + strErrorRow)
                        iErrorRow = iErrorRow + 1
                    End If
                End If

                If Trim(File_To_DataTable.Rows(iRowCount)(46)) <> "" Then
                    ' When present, the KYC flag must be exactly Y or N.
                    If File_To_DataTable.Rows(iRowCount)(46) <> "Y" And File_To_DataTable.Rows(iRowCount)(46) <> "N" Then
                        theFileUploadForm.lstValidationError.Items.Add("KYC Compliant to be set to Y/N (YES/NO) in Row " + strErrorRow)
                        iErrorRow = iErrorRow + 1
                    End If
                End If

                If Trim(File_To_DataTable.Rows(iRowCount)(48)) <> "" Then
                End If

                If Trim(File_To_DataTable.Rows(iRowCount)(50)) <> "" Then
                    ' Payment mechanism uses the same Val rule with the range 1 to 5.
                    If Val(File_To_DataTable.Rows(iRowCount)(50)) < 1 Or Val(File_To_DataTable.Rows(iRowCount)(50)) > 5 Then
                        theFileUploadForm.lstValidationError.Items.Add("Preferred Div / Redemption Payment Mechanism to be set to 1 - Cheque,2 - Direct credit,3 - ECS,4 -  NEFT,5 - RTGS in Row " + strErrorRow)
                        iErrorRow = iErrorRow + 1
                    End If
                End If

                If Trim(File_To_DataTable.Rows(iRowCount)(52)) <> "" Then
                End If

                If Trim(File_To_DataTable.Rows(iRowCount)(55)) <> "" Then
                    ' Statement mode must be exactly PHYSICAL or EMAIL when present.
                    If File_To_DataTable.Rows(iRowCount)(55) <> "PHYSICAL" And File_To_DataTable.Rows(iRowCount)(55) <> "EMAIL" Then
                        theFileUploadForm.lstValidationError.Items.Add("Statement Communication Mode to be set to PHYSICAL/EMAIL in Row " + strErrorRow)
                        iErrorRow = iErrorRow + 1
                    End If
                End If

                If Trim(File_To_DataTable.Rows(iRowCount)(56)) <> "" Then
                    ' The second cell number is width-checked at 30 only when present.
                    CheckWidth(File_To_DataTable.Rows(iRowCount)(56) & "", 30, "Cell No.", CInt(strErrorRow), False)
                End If


                ' The auto-reset flags are validated only in Modify mode; outside Modify, columns
                ' 59 and 60 are not checked. A blank value is accepted, and only Y is accepted
                ' otherwise.
                If strmode = "Modify" Then

                    If Trim(File_To_DataTable.Rows(iRowCount)(59)) <> "" Then
                        If File_To_DataTable.Rows(iRowCount)(59) <> "Y" Then
                            theFileUploadForm.lstValidationError.Items.Add("To Auto Password reset, set to Y in Row" + strErrorRow)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If


                    If Trim(File_To_DataTable.Rows(iRowCount)(60)) <> "" Then
                        If File_To_DataTable.Rows(iRowCount)(60) <> "Y" Then
                            theFileUploadForm.lstValidationError.Items.Add("To Auto Transaction Password reset set to Y in Row" + strErrorRow)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If

                End If

                ' The 2FA indicator must be Y or N when present, while the reset-answer flag below
                ' accepts only Y.
                If Trim(File_To_DataTable.Rows(iRowCount)(80)) <> "" Then
                    If File_To_DataTable.Rows(iRowCount)(80) <> "Y" And File_To_DataTable.Rows(iRowCount)(80) <> "N" Then
                        theFileUploadForm.lstValidationError.Items.Add("Indicator to Enable 2FA to be set to Y/N in Row" + strErrorRow)
                        iErrorRow = iErrorRow + 1
                    End If
                End If

                If Trim(File_To_DataTable.Rows(iRowCount)(81)) <> "" Then
                    If File_To_DataTable.Rows(iRowCount)(81) <> "Y" Then
                        theFileUploadForm.lstValidationError.Items.Add("Reset answer Flag(2FA) to be set to Y in Row" + strErrorRow)
                        iErrorRow = iErrorRow + 1
                    End If
                End If

                ' Mail alert settings in columns 82, 83 and 84 are checked only when all three are
                ' filled; if any one is blank, none of the three is validated.
                If Trim(File_To_DataTable.Rows(iRowCount)(82)) <> "" AndAlso Trim(File_To_DataTable.Rows(iRowCount)(83)) <> "" AndAlso Trim(File_To_DataTable.Rows(iRowCount)(84)) <> "" Then
                    arrCMSFeq = Split(File_To_DataTable.Rows(iRowCount)(82), ",")
                    ' Unlike the access-type loop, this one does not stop early. Each bad event
                    ' adds its own message and count, so "fill,foo,bar" adds two errors. Tokens
                    ' are not trimmed, so "fill, stop" fails on " stop".
                    For icmsfrq As Integer = 0 To UBound(arrCMSFeq)

                        If arrCMSFeq(icmsfrq) <> "status" And arrCMSFeq(icmsfrq) <> "fill" And arrCMSFeq(icmsfrq) <> "trigger" And arrCMSFeq(icmsfrq) <> "cancel" And arrCMSFeq(icmsfrq) <> "modify" And arrCMSFeq(icmsfrq) <> "stop" And arrCMSFeq(icmsfrq) <> "exch cancel" Then
                            theFileUploadForm.lstValidationError.Items.Add("Set events for getting mails to status,fill,trigger,cancel,modify,stop,exch cancel in Row " + strErrorRow)
                            iErrorRow = iErrorRow + 1
                        End If
                    Next

                    ' The frequency is trimmed and must be T, H or EOD.
                    If Trim(File_To_DataTable.Rows(iRowCount)(83)) <> "H" And Trim(File_To_DataTable.Rows(iRowCount)(83)) <> "T" And Trim(File_To_DataTable.Rows(iRowCount)(83)) <> "EOD" Then
                        theFileUploadForm.lstValidationError.Items.Add("Set event frequency to T, H or EOD in Row " + strErrorRow)
                        iErrorRow = iErrorRow + 1
                    End If

                    ' Channels must be "mail", "sms" or both comma-separated. Each bad token is
                    ' counted separately, so "mail,fax" adds one error.
                    arrCMSFeq = Split(File_To_DataTable.Rows(iRowCount)(84), ",")
                    For icmsfrq As Integer = 0 To UBound(arrCMSFeq)
                        If arrCMSFeq(icmsfrq) <> "mail" And arrCMSFeq(icmsfrq) <> "sms" Then
                            theFileUploadForm.lstValidationError.Items.Add("To get mail or sms or both set mail,sms in Row " + strErrorRow)
                            iErrorRow = iErrorRow + 1
                        End If
                    Next

                End If

                If Trim(File_To_DataTable.Rows(iRowCount)(85)) <> "" Then
                    ' When present, the SOR flag must be exactly Y or N.
                    If File_To_DataTable.Rows(iRowCount)(85) <> "Y" And File_To_DataTable.Rows(iRowCount)(85) <> "N" Then
                        theFileUploadForm.lstValidationError.Items.Add("Enable SOR to be set to Y/N in Row " + strErrorRow)
                        iErrorRow = iErrorRow + 1
                    End If
                End If

                If Trim(File_To_DataTable.Rows(iRowCount)(86)) <> "" Then
                    ' Login sequence uses the Val rule with the range 1 to 4, so "5" or "x" fails.
                    If Val(File_To_DataTable.Rows(iRowCount)(86)) < 1 Or Val(File_To_DataTable.Rows(iRowCount)(86)) > 4 Then
                        theFileUploadForm.lstValidationError.Items.Add("Login Sequence value to be between 1 to 4 in Row " + strErrorRow)
                        iErrorRow = iErrorRow + 1
                    End If
                End If

                If Trim(File_To_DataTable.Rows(iRowCount)(87)) <> "" Then
                    ' User status is trimmed and must be E or D.
                    If Trim(File_To_DataTable.Rows(iRowCount)(87)) <> "E" And Trim(File_To_DataTable.Rows(iRowCount)(87)) <> "D" Then
                        theFileUploadForm.lstValidationError.Items.Add("User Status to be set to E/D in Row " + strErrorRow)
                        iErrorRow = iErrorRow + 1
                    End If
                End If

                If Trim(File_To_DataTable.Rows(iRowCount)(101)) <> "" Then
                    arrorgloginid = Split(File_To_DataTable.Rows(iRowCount)(101), ",")

                    ' UBound above 3 means five or more entries: "a,b,c,d" passes and a fifth
                    ' entry fails. The entries themselves are not checked.
                    If UBound(arrorgloginid) > 3 Then
                        theFileUploadForm.lstValidationError.Items.Add("Only four UPI ids can be entered comma seperated in Row " + strErrorRow)
                        iErrorRow = iErrorRow + 1
                    End If

                End If

                ' Any failure marks the row by overwriting its AccountId in column 0 with
                ' "VALIDATE_ERROR". It also adds to lValidateErrorCount and appends column 105's
                ' value and a separator after the row's messages. A clean row only adds to
                ' om_count, so each finished row lands in one counter.
                If iErrorRow <> 0 Then
                    File_To_DataTable.Rows(iRowCount)(0) = "VALIDATE_ERROR"
                    lValidateErrorCount = lValidateErrorCount + 1
                    theFileUploadForm.lstValidationError.Items.Add(File_To_DataTable.Rows(iRowCount)(105))
                    theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
                Else
                    om_count = om_count + 1
                End If
            Next iRowCount

        Catch ex As Exception
            ' Any exception ends the whole run. Later rows stay unchecked and uncounted, the
            ' counters keep what earlier rows added, and the message appears in a box titled with
            ' the uploader name.
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Nest_File_Uploader")
        End Try
    End Function


End Module
