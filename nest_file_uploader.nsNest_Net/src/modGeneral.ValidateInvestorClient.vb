' Validates one pipe-separated row of an account upload file field by field. Each problem is
' written as a message to the upload form's validation list and counted in the ByRef iErrorRow.
' The first 27 fields (indexes 0 to 26) are required to exist, and each later field is checked
' only when the row is long enough to hold it. At the end, a row with problems is echoed into the
' list under its messages and counted once in lValidateErrorCount, while a clean row increments
' om_count. Category lookups use the shared ArrCategory list and product lookups use ProductList.
' Any runtime error goes to a handler that shows the error and counts the row as failed.
Partial Module modGeneral
#Region "   Checking NSE Account Upload Excel file Function   "
    ''' <summary>
    ''' iline is used only inside messages, and boolChk is only passed on to CheckWidth. Results
    ''' reach the caller through iErrorRow and the module-level counters lValidateErrorCount,
    ''' om_count and iDataRow, not through a return value.
    ''' </summary>
    Function CheckInvestorClient(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer, Optional ByVal boolChk As Boolean = False)
        ' Any runtime error in the body jumps to L0, for example an index past the end of aryRow
        ' or a failure inside a helper such as CheckWidth or PAN_validation.
        On Error GoTo L0
        ' An empty row skips every check and goes straight to the final tally. iErrorRow is not
        ' reset in that case, so the outcome depends on the value the caller passed in.
        If strRow <> "" Then

            ' Split keeps empty fields, so "a||b" gives three entries with an empty middle one. A
            ' field's index is therefore the count of separators before it, and a missing value
            ' still holds its position.
            Dim aryRow() As String = Split(strRow, "|")
            ' UBound 0 means the row has no "|" at all. The function counts the error in iErrorRow
            ' and lValidateErrorCount and exits at once.
            If UBound(aryRow) = 0 Then
                MsgBox("Seperator has to be '|'")
                iErrorRow = iErrorRow + 1
                lValidateErrorCount = lValidateErrorCount + 1
                ' Leaving here also skips the final tally block, so the row text is not echoed to
                ' the list and om_count does not change.
                Exit Function
            End If
            ' UBound 26 means 27 fields, which takes 26 separators. Fields 0 to 26 are read below
            ' without their own guards, so this test is what keeps those indexes in range; every
            ' higher index is guarded separately.
            If UBound(aryRow) >= 26 Then

                ' Resetting iErrorRow here makes the final tally reflect only this row's problems.
                ' The short-row branch below does not reset it and adds to whatever the caller
                ' passed.
                iErrorRow = 0

                If Trim(aryRow(0)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else
                    If CheckSpace(Trim(aryRow(0))) = True Then
                        theFileUploadForm.lstValidationError.Items.Add("AccountId cannot have space in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                    ' CheckWidth receives the untrimmed field, while the blank and space tests
                    ' above use the trimmed one.
                    CheckWidth(aryRow(0), 10, "AccountID", iline, boolChk)
                End If

                If Trim(aryRow(1)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("AccountName field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else
                    CheckWidth(aryRow(1), 150, "AccountName", iline, boolChk)
                End If

                If Trim(aryRow(2)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("UserId field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else
                    ' Three independent checks run on the user id, and each failure adds its own
                    ' message, so one bad id can raise up to three messages.
                    CheckWidth(aryRow(2), 15, "Login Id/User id", iline, boolChk)
                    If User_validation(aryRow(2)) = False Then
                        theFileUploadForm.lstValidationError.Items.Add("Special character allowed are _.@- in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                    If CheckSpace(Trim(aryRow(2))) = True Then
                        theFileUploadForm.lstValidationError.Items.Add("UserId cannot have space in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If

                If Trim(aryRow(3)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("BranchId field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else
                    CheckWidth(aryRow(3), 20, "BranchID", iline, boolChk)
                End If

                ' The password test uses an untrimmed blank check, so a password made only of
                ' spaces still goes through the checks. The first two characters of the login id
                ' and the password are compared after upper-casing; for example, login "ab123" and
                ' password "AB9xyz" both give "AB" and are rejected.
                If aryRow(4) <> "" Then

                    If Trim(Microsoft.VisualBasic.Mid(UCase(aryRow(2)), 1, 2)) = Trim(Microsoft.VisualBasic.Mid(UCase(aryRow(4)), 1, 2)) Then
                        theFileUploadForm.lstValidationError.Items.Add("Password and LoginId cannot be similar in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                    ' pwd_validation receives the trimmed login id along with the password.
                    If pwd_validation(aryRow(4), Trim(aryRow(2))) = False Then
                        theFileUploadForm.lstValidationError.Items.Add("Please enter alpha numeric password of 6-12 characters in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
                If aryRow(5) <> "" Then
                    ' The transaction password at index 5 gets the same two checks. Its length
                    ' message is identical to the password's, so only the surrounding context in
                    ' the list tells the two apart.
                    If Trim(Microsoft.VisualBasic.Mid(UCase(aryRow(2)), 1, 2)) = Trim(Microsoft.VisualBasic.Mid(UCase(aryRow(5)), 1, 2)) Then
                        theFileUploadForm.lstValidationError.Items.Add("Transaction Password and LoginId cannot be similar in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                    If pwd_validation(aryRow(5), Trim(aryRow(2))) = False Then
                        theFileUploadForm.lstValidationError.Items.Add("Please enter alpha numeric password of 6-12 characters in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If


                If Trim(aryRow(6)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("E-mail id field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else
                    CheckWidth(aryRow(6), 50, "EmailID", iline, boolChk)
                    If EmailAddrChk(Trim(aryRow(6))) = False Then
                        theFileUploadForm.lstValidationError.Items.Add("E-mail id entered is invalid in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If

                If Trim(aryRow(7)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Residence Address field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else
                    CheckWidth(aryRow(7), 200, "Residence Address", iline, boolChk)
                End If

                ' Office address and the two phone numbers are optional. Only their widths are
                ' checked, and this check runs even when the field is blank.
                CheckWidth(aryRow(8), 200, "Office Address", iline, boolChk)
                CheckWidth(aryRow(9), 30, "OfficePhoneNo", iline, boolChk)
                CheckWidth(aryRow(10), 30, "Cell No", iline, boolChk)

                If Trim(aryRow(11)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Family ID field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else
                    CheckWidth(aryRow(11), 21, "FamilyID", iline, boolChk)
                End If

                If Trim(aryRow(12)) <> "" Then
                    ' A DP account id is optional, but when given, its untrimmed length must be
                    ' exactly 16. A 16-digit id with one trailing space has length 17 and is
                    ' rejected.
                    If Len(aryRow(12)) <> 16 Then
                        theFileUploadForm.lstValidationError.Items.Add("DP AccountId length should be 16 in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
                If Trim(aryRow(13)) <> "" Then
                    If Len(aryRow(13)) <> 16 Then
                        theFileUploadForm.lstValidationError.Items.Add("DP AccountId No2 length should be 16 in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
                If Trim(aryRow(14)) <> "" Then
                    If Len(aryRow(14)) <> 16 Then
                        theFileUploadForm.lstValidationError.Items.Add("DP AccountId No3 length should be 16 in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If

                ' Decimal preference is only tested for being blank; its content is not checked.
                If Trim(aryRow(15)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Decimal Preference field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If
                ' The blank test here is trimmed, so a PAN of only spaces is reported as blank.
                If Trim(aryRow(16)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("PAN Number field is blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else
                    If Trim(aryRow(16)) <> "" Then
                        ' PAN_validation receives the untrimmed field, even though the blank test
                        ' above trims it.
                        If PAN_validation(aryRow(16)) = False Then
                            theFileUploadForm.lstValidationError.Items.Add("PAN number entered is invalid in Row" & iline) : iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If


                ' Client type is required and must equal one of the listed codes exactly. Nothing
                ' is trimmed, so an empty field or "I " with a trailing space fails.
                If aryRow(17) <> "NRI" And aryRow(17) <> "NI" And aryRow(17) <> "I" And aryRow(17) <> "FN" And aryRow(17) <> "NDPMS" And aryRow(17) <> "PMS" And aryRow(17) <> "Non Individual" Then theFileUploadForm.lstValidationError.Items.Add("ClientType to be set to NRI/NI/I/FN/NDPMS/PMS/Non Individual in Row" & iline) : iErrorRow = iErrorRow + 1

                If Trim(aryRow(18)) <> "" Then
                    CheckWidth(aryRow(18), 20, "BankAccountNumber", iline, boolChk)
                End If

                ' Client status is required and must be exactly one of the four single letters.
                If aryRow(22) <> "A" And aryRow(22) <> "D" And aryRow(22) <> "S" And aryRow(22) <> "Q" Then theFileUploadForm.lstValidationError.Items.Add("ClientStatus to be set to A/D/S/Q in Row" & iline) : iErrorRow = iErrorRow + 1

                ' The category field holds one or two names separated by a comma. When
                ' chkPostFixBroker is checked, "-" and BrokerCode are appended before the lookup
                ' in ArrCategory; for example, "GOLD" is looked up as "GOLD-" followed by the
                ' broker code.
                If Trim(aryRow(23)) <> "" Then
                    Dim catg() As String = Split(aryRow(23), ",")
                    If UBound(catg) = 0 Then
                        If aryRow(23) <> "" Then
                            If theFileUploadForm.chkPostFixBroker.Checked Then
                                If ArrCategory.Contains(Trim(aryRow(23)) & "-" & BrokerCode) = False Then
                                    theFileUploadForm.lstValidationError.Items.Add(Trim(aryRow(23)) & "-" & BrokerCode & " Category doesn't exist. Category is Case Sensitive. , Row " & iline)
                                    iErrorRow = iErrorRow + 1
                                End If
                            Else
                                If ArrCategory.Contains(Trim(aryRow(23))) = False Then
                                    theFileUploadForm.lstValidationError.Items.Add(Trim(aryRow(23)) & " Category doesn't exist. Category is Case Sensitive. , Row " & iline)
                                    iErrorRow = iErrorRow + 1
                                End If
                            End If
                        End If
                    ElseIf UBound(catg) = 1 Then
                        ' An empty part is skipped, so "GOLD," checks only GOLD. A part made only
                        ' of spaces is not skipped, and its trimmed empty string is looked up
                        ' instead.
                        If catg(0) <> "" Then
                            If theFileUploadForm.chkPostFixBroker.Checked Then
                                If ArrCategory.Contains(Trim(catg(0)) & "-" & BrokerCode) = False Then
                                    theFileUploadForm.lstValidationError.Items.Add(Trim(catg(0)) & "-" & BrokerCode & " Category doesn't exist. Category is Case Sensitive. , Row " & iline)
                                    iErrorRow = iErrorRow + 1
                                End If
                            Else
                                If ArrCategory.Contains(Trim(catg(0))) = False Then
                                    theFileUploadForm.lstValidationError.Items.Add(Trim(catg(0)) & " Category doesn't exist. Category is Case Sensitive. , Row " & iline)
                                    iErrorRow = iErrorRow + 1
                                End If
                            End If
                        End If
                        If catg(1) <> "" Then
                            If theFileUploadForm.chkPostFixBroker.Checked Then
                                If ArrCategory.Contains(Trim(catg(1)) & "-" & BrokerCode) = False Then
                                    theFileUploadForm.lstValidationError.Items.Add(Trim(catg(1)) & "-" & BrokerCode & " Category doesn't exist. Category is Case Sensitive. , Row " & iline)
                                    iErrorRow = iErrorRow + 1
                                End If
                            Else
                                If ArrCategory.Contains(Trim(catg(1))) = False Then
                                    theFileUploadForm.lstValidationError.Items.Add(Trim(catg(1)) & " Category doesn't exist. Category is Case Sensitive. , Row " & iline)
                                    iErrorRow = iErrorRow + 1
                                End If
                            End If
                        End If
                    ElseIf UBound(catg) > 1 Then
                        ' Two or more commas, as in "A,B,C" (UBound 2), reject the whole field
                        ' without looking up any name.
                        theFileUploadForm.lstValidationError.Items.Add(Trim(aryRow(23)) & " Please Enter a valid Category. Category is Case Sensitive. , Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
                ' Trimmed, so a role name of spaces is reported as blank.
                If Trim(aryRow(24)) = "" Then theFileUploadForm.lstValidationError.Items.Add("Role Name cannot be blank in Row" & iline) : iErrorRow = iErrorRow + 1

                ' Client type 2 is required and must match one of the four values exactly,
                ' untrimmed.
                If aryRow(25) <> "Online-Sqroff" And aryRow(25) <> "Offline-Sqroff" And aryRow(25) <> "Online-NonSqroff" And aryRow(25) <> "Offline-NonSqroff" Then theFileUploadForm.lstValidationError.Items.Add("ClientType-2 to be set to Online-Sqroff/Offline-Sqroff/Online-NonSqroff/Offline-NonSqroff in Row" & iline) : iErrorRow = iErrorRow + 1


                If Trim(aryRow(26)) <> "" Then
                    ' Each comma-separated access type must match the list exactly. Entries are
                    ' not trimmed, so "TWS, WEB" fails on " WEB".
                    Dim ary_user() As String = Split(aryRow(26), ",")
                    If UBound(ary_user) = 0 Then
                        If aryRow(26) <> "TWS" And aryRow(26) <> "WEB" And aryRow(26) <> "WEBS" And aryRow(26) <> "WEBE" And aryRow(26) <> "MOB" And aryRow(26) <> "COMAPI" And aryRow(26) <> "AMB" And aryRow(26) <> "XMLAPI" And aryRow(26) <> "JAPI" And aryRow(26) <> "COMAPIA" Then theFileUploadForm.lstValidationError.Items.Add("User Access Type to be set to TWS,WEB,WEBS,WEBE,MOB,COMAPI,AMB,XMLAPI,JAPI,COMAPIA in Row" & iline) : iErrorRow = iErrorRow + 1
                    Else
                        For i = 0 To UBound(ary_user)
                            ' The loop stops at the first bad entry, so a row gets at most one
                            ' access-type message however many entries are wrong.
                            If ary_user(i) <> "TWS" And ary_user(i) <> "WEB" And ary_user(i) <> "WEBS" And ary_user(i) <> "WEBE" And ary_user(i) <> "MOB" And ary_user(i) <> "COMAPI" And ary_user(i) <> "AMB" And ary_user(i) <> "XMLAPI" And ary_user(i) <> "JAPI" And ary_user(i) <> "COMAPIA" Then theFileUploadForm.lstValidationError.Items.Add("User Access Type to be set to TWS,WEB,WEBS,WEBE,MOB,COMAPI,AMB,XMLAPI,JAPI,COMAPIA in Row" & iline) : iErrorRow = iErrorRow + 1 : Exit For
                        Next i
                    End If
                End If
                ' From here on, every field is optional. Each one is read only when UBound shows
                ' the row reaches that index, so shorter rows simply skip these checks.
                If UBound(aryRow) >= 27 Then
                    If Trim(aryRow(27)) <> "" Then
                        ' IsNumeric also accepts values such as "1.5" or "-3", so whole-number
                        ' counts are not enforced here.
                        If Not (IsNumeric(aryRow(27))) Then theFileUploadForm.lstValidationError.Items.Add("Market-Watch Count to be Numeric in Row" & iline) : iErrorRow = iErrorRow + 1
                    End If
                End If
                If UBound(aryRow) >= 28 Then
                    If Trim(aryRow(28)) <> "" Then
                        If Not (IsNumeric(aryRow(28))) Then theFileUploadForm.lstValidationError.Items.Add("Market-Watch Scrip Count to be Numeric in Row" & iline) : iErrorRow = iErrorRow + 1
                    End If
                End If

                If UBound(aryRow) >= 29 Then
                    If Trim(aryRow(29)) <> "" Then
                        If aryRow(29) <> "CDSL OFF MARKET" And aryRow(29) <> "CDSL POOL" And aryRow(29) <> "NSDL BENEFICIARY" And aryRow(29) <> "NSDL POOL" Then theFileUploadForm.lstValidationError.Items.Add("Account Type to be set to of CDSL OFF MARKET/CDSL POOL/NSDL BENEFICIARY/NSDL POOL in Row " & iline) : iErrorRow = iErrorRow + 1
                    End If
                End If
                If UBound(aryRow) >= 30 Then
                    If Trim(aryRow(30)) <> "" Then
                        If aryRow(30) <> "NSDL" And aryRow(30) <> "CDSL" Then theFileUploadForm.lstValidationError.Items.Add("Depository to be set to NSDL/CDSL in Row" & iline) : iErrorRow = iErrorRow + 1
                    End If
                End If
                If UBound(aryRow) >= 31 Then
                    If aryRow(31) <> "" Then
                        ' This field's blank test is not trimmed, so a value of spaces is checked
                        ' and fails, as does "View" or "ALL" spelled differently from "view" and
                        ' "all".
                        If aryRow(31) <> "view" And aryRow(31) <> "all" Then theFileUploadForm.lstValidationError.Items.Add("User Rights to be view\all in Row" & iline) : iErrorRow = iErrorRow + 1
                    End If
                End If

                If UBound(aryRow) >= 33 Then
                    If Trim(aryRow(33)) <> "" Then
                        Dim aryProd() As String = Split(aryRow(33), ",")
                        Dim i, j As Integer
                        For i = 0 To UBound(aryProd)
                            ' Array.BinarySearch gives correct answers only if ProductList is
                            ' sorted in the default comparer's order. A negative result means the
                            ' entry was not found, and the loop stops after the first miss, so
                            ' there is one message at most.
                            j = Array.BinarySearch(ProductList, aryProd(i))
                            If j < 0 Then theFileUploadForm.lstValidationError.Items.Add("Product Enabled to be " & strProductList & " in Row" & iline) : iErrorRow = iErrorRow + 1 : Exit For
                        Next
                    End If
                End If

                If UBound(aryRow) >= 34 Then
                    If Trim(aryRow(34)) <> "" Then
                        CheckWidth(aryRow(34), 20, "Bank Account Number-2", iline, boolChk)
                    End If
                End If

                If UBound(aryRow) >= 37 Then
                    If Trim(aryRow(37)) <> "" Then
                        CheckWidth(aryRow(37), 20, "Bank Account Number-3", iline, boolChk)
                    End If
                End If

                If UBound(aryRow) >= 43 Then
                    If Trim(aryRow(43)) <> "" Then
                        ' A failed conversion is reported as the string "False". The converted
                        ' value only replaces the local array entry and never reaches strRow or
                        ' the caller.
                        aryRow(43) = convert_to_mmddyyyy_validate(aryRow(43))
                        If aryRow(43) = "False" Then
                            theFileUploadForm.lstValidationError.Items.Add("DOB to be in format dd/MM/yyyy in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
                If UBound(aryRow) >= 44 Then
                    If Trim(aryRow(44)) <> "" Then
                        If aryRow(44) <> "Y" And aryRow(44) <> "N" Then theFileUploadForm.lstValidationError.Items.Add("Indicator to Enable 2FA to be set to Y/N in Row" & iline) : iErrorRow = iErrorRow + 1
                    End If
                End If
                If UBound(aryRow) >= 45 Then
                    If Trim(aryRow(45)) <> "" Then
                        ' Only "Y" is accepted for this flag; any other non-blank value is an
                        ' error.
                        If aryRow(45) <> "Y" Then theFileUploadForm.lstValidationError.Items.Add("Reset answer Flag(2FA) to be set to Y in Row" & iline) : iErrorRow = iErrorRow + 1
                    End If
                End If

                If UBound(aryRow) >= 46 Then
                    If Trim(aryRow(46)) <> "" Then
                        ' This comparison trims the value, unlike most code checks in this
                        ' function, so "E " passes.
                        If Trim(aryRow(46)) <> "E" And Trim(aryRow(46)) <> "D" Then theFileUploadForm.lstValidationError.Items.Add("User Status to be set to E/D in Row " & iline) : iErrorRow = iErrorRow + 1
                    End If
                End If

                ' Checked only when the row has fields up to index 49 and all three
                ' fields are filled. If any one of them is blank, none is checked.
                If UBound(aryRow) >= 49 Then
                    If Trim(aryRow(47)) <> "" AndAlso Trim(aryRow(48)) <> "" AndAlso Trim(aryRow(49)) <> "" Then
                        Dim arr_notif() As String = Split(aryRow(47), ",")
                        Dim j As Integer
                        For j = 0 To UBound(arr_notif)
                            ' Each bad event name adds its own message, with no early exit. For
                            ' example, "fill,open,close" gives two messages and adds 2 to
                            ' iErrorRow.
                            If arr_notif(j) <> "status" And arr_notif(j) <> "fill" And arr_notif(j) <> "trigger" And arr_notif(j) <> "cancel" And arr_notif(j) <> "modify" And arr_notif(j) <> "stop" And arr_notif(j) <> "exch cancel" Then
                                theFileUploadForm.lstValidationError.Items.Add("Set events for getting mails to status,fill,trigger,cancel,modify,stop,exch cancel in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        Next
                        ' Frequency is compared after trimming and must be H, T or EOD.
                        If Trim(aryRow(48)) <> "H" And Trim(aryRow(48)) <> "T" And Trim(aryRow(48)) <> "EOD" Then
                            theFileUploadForm.lstValidationError.Items.Add("Set event frequency to T, H or EOD in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                        ' The same array is reused for the delivery channels. "mail,sms" passes,
                        ' and "mail,fax" adds one message.
                        arr_notif = Split(aryRow(49), ",")
                        For j = 0 To UBound(arr_notif)
                            If arr_notif(j) <> "mail" And arr_notif(j) <> "sms" Then
                                theFileUploadForm.lstValidationError.Items.Add("To get mail or sms or both set mail,sms in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        Next
                    End If
                End If
                If UBound(aryRow) >= 50 Then
                    If Trim(aryRow(50)) <> "" Then
                        If aryRow(50) <> "Y" And aryRow(50) <> "N" Then theFileUploadForm.lstValidationError.Items.Add("Enable SOR to be set to Y/N in Row " & iline) : iErrorRow = iErrorRow + 1
                    End If
                End If
                If UBound(aryRow) >= 51 Then
                    If Trim(aryRow(51)) <> "" Then

                    End If
                End If
                If UBound(aryRow) >= 52 Then
                    If Trim(aryRow(52)) <> "" Then
                        If aryRow(52) <> "SINGLE" And aryRow(52) <> "JOINT" And aryRow(52) <> "ANYONE/SURVIVOR" Then
                            theFileUploadForm.lstValidationError.Items.Add("Mode of Holding has to be in SINGLE or JOINT or ANYONE/SURVIVOR in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
                If UBound(aryRow) >= 53 Then
                    If Trim(aryRow(53)) <> "" Then
                        ' Val reads the leading number from the text. "2abc" gives 2 and passes,
                        ' "abc" gives 0 and fails, and "4.5" fails because it is greater than 4.
                        If Val(aryRow(53)) < 1 Or Val(aryRow(53)) > 4 Then theFileUploadForm.lstValidationError.Items.Add("Login Sequence value to be between 1 to 4 in Row" & iline) : iErrorRow = iErrorRow + 1
                    End If
                End If
                If UBound(aryRow) >= 54 Then
                    If Trim(aryRow(54)) <> "" Then
                        ' Both name width checks pass False in place of boolChk, unlike the other
                        ' width checks in this function.
                        CheckWidth(aryRow(54), 40, "First Name", iline, False)
                    End If
                End If
                If UBound(aryRow) >= 55 Then
                    If Trim(aryRow(55)) <> "" Then
                        CheckWidth(aryRow(55), 40, "Last Name", iline, False)
                    End If
                End If

                If UBound(aryRow) >= 56 Then
                    If Trim(aryRow(56)) <> "" Then
                        If aryRow(56) <> "Y" And aryRow(56) <> "N" Then theFileUploadForm.lstValidationError.Items.Add("Client Overview to be set to Y/N in Row" & iline) : iErrorRow = iErrorRow + 1
                    End If
                End If

                If UBound(aryRow) >= 62 Then
                    If Trim(aryRow(62)) <> "" Then
                        Dim aryGatwayMode() As String = Split(aryRow(62), ",")
                        Dim j As Integer
                        For j = 0 To UBound(aryGatwayMode)
                            ' Every gateway mode that is not LN, UL, FT or FW adds its own
                            ' message. Entries are not trimmed, so "LN, FT" fails on " FT".
                            If aryGatwayMode(j) <> "LN" And aryGatwayMode(j) <> "UL" And aryGatwayMode(j) <> "FT" And aryGatwayMode(j) <> "FW" Then
                                theFileUploadForm.lstValidationError.Items.Add("Payment Gateway Mode can be LN (Lein), UL(Unlein), FT(Fund Transfer), FW(Fund withdrawal), seperated by comma in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        Next
                    End If
                End If


                If UBound(aryRow) >= 88 Then
                    If Trim(aryRow(88)) <> "" Then
                        Dim aryUpi() As String = Split(aryRow(88), ",")
                        ' UBound above 3 means five or more entries; "a,b,c,d" has UBound 3 and
                        ' passes. The entries themselves are not checked.
                        If UBound(aryUpi) > 3 Then
                            theFileUploadForm.lstValidationError.Items.Add("Only four UPI ids can be entered comma seperated in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If

                If UBound(aryRow) >= 90 Then
                    If Trim(aryRow(90)) <> "" Then
                        If aryRow(90) <> "Y" And aryRow(90) <> "N" Then theFileUploadForm.lstValidationError.Items.Add("LDAP to be set to Y/N in Row " & iline) : iErrorRow = iErrorRow + 1
                    End If
                End If

                If UBound(aryRow) >= 91 Then
                    If Trim(aryRow(91)) <> "" Then
                        ' Val must give a value from 1 to 15. "0" and "16" fail, while "3.5" falls
                        ' inside the range and passes.
                        If Val(aryRow(91)) < 1 Or Val(aryRow(91)) > 15 Then
                            theFileUploadForm.lstValidationError.Items.Add("Tax Status to be set to 1 - Individual,2 - On behalf of minor,3 - HUF,4 - Corporate,5 - NRE,6 - NRO,7 - Limited Liability Partnership,8- AOP,9-Public Limited Company,10- Private Limited Company,11 -Partnership Firm,12 -Body Corporate,13 - Person of Indian Origin,14 – Trust,15 - Society in Row " & iline) : iErrorRow = iErrorRow + 1
                        End If
                    End If


                End If


                ' iDataRow counts every row that had enough fields to be fully checked, whether or
                ' not it had errors.
                iDataRow = iDataRow + 1
            Else
                ' Rows with fewer than 27 fields get this one message and no field checks at all.
                theFileUploadForm.lstValidationError.Items.Add("No sufficient fields in row " & iline)
                iErrorRow = iErrorRow + 1
            End If
        End If

        ' lValidateErrorCount counts failed rows, not messages. A row with three problems adds 3
        ' to iErrorRow but only 1 here. The raw row and a dashed line are added after that row's
        ' messages to close its group in the list.
        If iErrorRow <> 0 Then
            lValidateErrorCount = lValidateErrorCount + 1
            theFileUploadForm.lstValidationError.Items.Add(strRow)
            theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
        Else
            ' om_count counts rows with no problems. An empty row also lands here when the caller
            ' passes iErrorRow as 0.
            om_count = om_count + 1
        End If
        Exit Function
L0:
        ' The handler shows the error text and counts the row as failed. Messages already added
        ' for the row stay in the list, but the row text and dashed line are not added because the
        ' tally block is skipped.
        MsgBox(Err.Description)
        iErrorRow = iErrorRow + 1
        lValidateErrorCount = lValidateErrorCount + 1
        Exit Function
    End Function

#End Region

End Module
