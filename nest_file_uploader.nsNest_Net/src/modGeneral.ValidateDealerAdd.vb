' Validates one pipe-separated row of a dealer add upload and writes every problem it finds to the
' upload form's validation list. The row is split on '|' and must have 9 to 40 fields. Positions 0
' to 8 are always read, and later positions are checked only when the row is long enough to
' contain them. Each failed check adds a message and bumps the caller's iErrorRow. Once the row is
' done, a non-zero count appends the raw row and a separator line and raises the shared
' lValidateErrorCount. The product, category and broker checks read module-level ProductList,
' strProductList, ArrCategory and BrokerCode, so these must be filled before any row is checked.
' When the form's option box holds the Convert Offline to Investor Client text, the Pro Enabled
' and privilege rules are stricter.
Imports System.Security.Cryptography
Imports System.Data.OleDb
Imports OmneStreamEngineComLib.OmneDBEngineClass
Imports OMneVerse
Imports System.DateTime

Partial Module modGeneral
    ''' <summary>
    ''' Called once per row, with iline used only in messages. The function assigns no return value,
    ''' so the useful result is iErrorRow, passed ByRef, which ends holding the number of failed
    ''' checks for this row.
    ''' </summary>
    Public Function CheckDealerAdd(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        ' Any runtime error in the checks below jumps to err_handler, which abandons the remaining
        ' checks for this row.
        On Error GoTo err_handler

        ' An empty row skips every check, but the tally at the end still runs on whatever
        ' iErrorRow held when it was passed in.
        If strRow <> "" Then

            Dim iCounter As Integer
            Dim strArray() As String
            strArray = Split(strRow, "|")
            ' A row with no '|' at all shows a message box, then fails the field count below and
            ' is listed and counted as an error row.
            If UBound(strArray) = 0 Then
                MsgBox("Seperator has to be '|'")
            End If
            ' UBound is the last index, so the accepted range is 9 to 40 fields. For example,
            ' "u|n|b|||e|Y|role" splits into 8 pieces (UBound 7) and is rejected, while adding
            ' "|DEALER" gives UBound 8 and passes.
            If UBound(strArray) < 8 Or UBound(strArray) > 39 Then
                theFileUploadForm.lstValidationError.Items.Add("No sufficient fields in row " & iline)
                ' On a short or overlong row the passed-in count is increased rather than reset,
                ' and none of the field checks run.
                iErrorRow = iErrorRow + 1
            Else
                ' Clears the count so that the tally for a well-formed row reflects only the
                ' checks below, whatever the caller passed in.
                iErrorRow = 0

                If strArray(0) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("UserId field blank in Row " & iline)
                    iErrorRow = iErrorRow + 1
                Else
                    ' The result of CheckWidth is not used here and does not change iErrorRow in
                    ' this function, so a width problem alone does not mark the row as an error
                    ' through this count.
                    CheckWidth(strArray(0), 15, "UserID", iline, False)
                    If CheckSpace(Trim(strArray(0))) Then
                        theFileUploadForm.lstValidationError.Items.Add("UserId cannot have space in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                    ' The untrimmed user id is passed to User_validation, while the space check
                    ' above works on the trimmed value.
                    If User_validation(strArray(0)) = False Then
                        theFileUploadForm.lstValidationError.Items.Add("Special character allowed are _.@- in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
                If strArray(1) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("UserName field blank in Row " & iline)
                    iErrorRow = iErrorRow + 1
                Else
                    CheckWidth(strArray(1), 150, "UserName", iline, False)
                End If
                If strArray(2) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("BranchId field blank in Row " & iline)
                    iErrorRow = iErrorRow + 1
                Else
                    CheckWidth(strArray(2), 20, "BranchID", iline, False)
                End If
                ' Both password fields are optional. When one is present, its two checks are
                ' independent, so a single password can add two messages and two to the count.
                If strArray(3) <> "" Then
                    ' Compares the first two characters of user id and password after
                    ' upper-casing. For example, user id "ab123" and password "AB9999" both give
                    ' "AB", so the row is flagged. A one-character user id is compared against
                    ' only the first character of the password.
                    If (Trim(Mid(UCase(strArray(0)), 1, 2)) = Trim(Mid(UCase(strArray(3)), 1, 2))) Then
                        theFileUploadForm.lstValidationError.Items.Add("Password and LoginId cannot be similar in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                    ' pwd_validation receives the password untrimmed and the user id trimmed.
                    If (pwd_validation(strArray(3), Trim(strArray(0)))) = False Then
                        theFileUploadForm.lstValidationError.Items.Add("Please enter alpha numeric password of 6-12 characters in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
                ' Applies the same two checks to the transaction password. The messages differ
                ' only in the first check's wording.
                If strArray(4) <> "" Then
                    If (Trim(Mid(UCase(strArray(0)), 1, 2)) = Trim(Mid(UCase(strArray(4)), 1, 2))) Then
                        theFileUploadForm.lstValidationError.Items.Add("Transaction Password and LoginId cannot be similar in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                    If (pwd_validation(strArray(4), Trim(strArray(0)))) = False Then
                        theFileUploadForm.lstValidationError.Items.Add("Please enter alpha numeric password of 6-12 characters in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
                If strArray(5) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("E-mailid field blank in Row " & iline)
                    iErrorRow = iErrorRow + 1
                Else
                    CheckWidth(strArray(5), 50, "EmailID", iline, False)
                    If Not (EmailAddrChk(Trim(strArray(5)))) Then
                        theFileUploadForm.lstValidationError.Items.Add("E-mail id entered is invalid in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If

                ' The mode is chosen by an exact match on the combo box text. Any other text,
                ' including a changed caption, falls to the normal rules that accept Y or N.
                If theFileUploadForm.cboOptions.Text = "Convert Offline to Investor Client (Add Dealer)" Then
                    If strArray(6) <> "N" Then
                        theFileUploadForm.lstValidationError.Items.Add("Pro Enabled to be set to N in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                Else
                    If strArray(6) <> "Y" And strArray(6) <> "N" Then
                        theFileUploadForm.lstValidationError.Items.Add("Pro Enabled to be set to Y/N in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
                ' The role name is only tested for being blank. Its content and width are not
                ' checked here.
                If (strArray(7)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("User Role Name field blank in Row " & iline)
                    iErrorRow = iErrorRow + 1
                End If
                If theFileUploadForm.cboOptions.Text = "Convert Offline to Investor Client (Add Dealer)" Then
                    ' UCase makes the privilege match case-insensitive, so "investor_client" is
                    ' accepted.
                    If Not UCase(strArray(8)) = "INVESTOR_CLIENT" Then
                        theFileUploadForm.lstValidationError.Items.Add("Dealer Privilege to be INVESTOR_CLIENT in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                Else
                    ' In normal mode, exactly one of three privileges is accepted after
                    ' upper-casing. For example, "Admin" becomes "ADMIN" and passes, while
                    ' "SUPER_ADMIN" fails.
                    If UCase(strArray(8)) <> "DEALER" And UCase(strArray(8)) <> "BRANCH_ADMIN" And UCase(strArray(8)) <> "ADMIN" Then
                        theFileUploadForm.lstValidationError.Items.Add("Dealer Privilege to be DEALER, BRANCH_ADMIN, ADMIN in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
                ' Each optional position from here on is guarded by UBound. A row that stops
                ' earlier simply skips the later checks instead of failing.
                If UBound(strArray) >= 9 Then
                    If UCase(strArray(9)) <> "" Then
                        ' The tag is upper-cased first, so "dma algo" is accepted. Because the
                        ' text is not trimmed, a leading or trailing space makes the row fail.
                        If UCase(strArray(9)) <> "DMA ALGO" And UCase(strArray(9)) <> "DMA NON-ALGO" And UCase(strArray(9)) <> "MANUAL" And UCase(strArray(9)) <> "PROGRAM" Then
                            theFileUploadForm.lstValidationError.Items.Add("User Tag to be Name DMA ALGO,DMA NON-ALGO,MANUAL,PROGRAM in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
                If UBound(strArray) >= 10 Then
                    If strArray(10) <> "" Then
                        ' Compared without any case conversion, unlike the tag above.
                        If strArray(10) <> "view" And strArray(10) <> "all" Then
                            theFileUploadForm.lstValidationError.Items.Add("User Rights to be view\all in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
                If UBound(strArray) >= 11 Then
                    If Trim(strArray(11)) <> "" Then
                        CheckWidth(strArray(11), 150, "IP Address", iline, False)
                    End If
                End If
                If UBound(strArray) >= 12 Then
                    If Trim(strArray(12)) <> "" Then
                        CheckWidth(strArray(12), 200, "Residence Address", iline, False)
                    End If
                End If
                If UBound(strArray) >= 13 Then
                    If Trim(strArray(13)) <> "" Then
                        If Not IsNumeric(strArray(13)) Then
                            theFileUploadForm.lstValidationError.Items.Add("Market-Watch Count to be Numeric in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
                If UBound(strArray) >= 14 Then
                    If Trim(strArray(14)) <> "" Then
                        If Not IsNumeric(strArray(14)) Then
                            theFileUploadForm.lstValidationError.Items.Add("Market-Watch Scrip Count to be Numeric in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
                Dim strUserAccessType() As String, strProduct() As String
                If UBound(strArray) >= 15 Then
                    If Trim(strArray(15)) <> "" Then
                        ' The access type is upper-cased and then split on commas. Only the list
                        ' path below uses these upper-cased pieces.
                        strUserAccessType = Split(UCase(strArray(15)), ",")
                        If UBound(strUserAccessType) = 0 Then
                            ' A single value with no comma is compared as it was typed in
                            ' strArray(15), not in its upper-cased form.
                            If strArray(15) <> "TWS" And strArray(15) <> "WEB" And strArray(15) <> "WEBS" And strArray(15) <> "WEBE" And strArray(15) <> "COMAPI" And strArray(15) <> "CPLUSAPI" And strArray(15) <> "ARB" And strArray(15) <> "STRATEGY" And strArray(15) <> "NP" And strArray(15) <> "FU" And strArray(15) <> "MOB" And strArray(15) <> "AMB" And strArray(15) <> "XMLAPI" And strArray(15) <> "JAPI" And strArray(15) <> "COMAPIA" Then
                                theFileUploadForm.lstValidationError.Items.Add("User Access Type to be set to TWS,WEB,WEBS,WEBE,COMAPI,CPLUSAPI,ARB,STRATEGY,NP,FU,MOB,AMB,XMLAPI,JAPI,COMAPIA in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        Else
                            ' List items are not trimmed. For example, "TWS, WEB" yields " WEB",
                            ' which fails, and a trailing comma yields an empty item that also
                            ' fails. Exit For limits this check to one message per row.
                            For iCounter = 0 To UBound(strUserAccessType)
                                If strUserAccessType(iCounter) <> "TWS" And strUserAccessType(iCounter) <> "WEB" And strUserAccessType(iCounter) <> "WEBS" And strUserAccessType(iCounter) <> "WEBE" And strUserAccessType(iCounter) <> "COMAPI" And strUserAccessType(iCounter) <> "CPLUSAPI" And strUserAccessType(iCounter) <> "ARB" And strUserAccessType(iCounter) <> "STRATEGY" And strUserAccessType(iCounter) <> "NP" And strUserAccessType(iCounter) <> "FU" And strUserAccessType(iCounter) <> "MOB" And strUserAccessType(iCounter) <> "AMB" And strUserAccessType(iCounter) <> "XMLAPI" And strUserAccessType(iCounter) <> "JAPI" And strUserAccessType(iCounter) <> "COMAPIA" Then
                                    theFileUploadForm.lstValidationError.Items.Add("User Access Type to be set to TWS,WEB,WEBS,WEBE,COMAPI,CPLUSAPI,ARB,STRATEGY,NP,FU,MOB,AMB,XMLAPI,JAPI,COMAPIA in Row" & iline)
                                    iErrorRow = iErrorRow + 1
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                End If
                If UBound(strArray) >= 17 Then
                    If Trim(strArray(17)) <> "" Then
                        strProduct = Split(strArray(17), ",")
                        Dim i As Integer
                        Dim intValueFetch As Integer
                        For i = 0 To UBound(strProduct)
                            ' Array.BinarySearch only finds values reliably when ProductList is
                            ' sorted with the default comparer, and it returns a negative number
                            ' when the item is absent. Items are neither trimmed nor
                            ' case-converted, so "EQ, FO" looks up " FO".
                            intValueFetch = Array.BinarySearch(ProductList, strProduct(i))
                            If intValueFetch < 0 Then
                                ' One bad product ends the loop, so a row gets at most one product
                                ' message, which lists the allowed values from strProductList.
                                theFileUploadForm.lstValidationError.Items.Add("Product Enabled to be " & strProductList & " in Row" & iline)
                                iErrorRow = iErrorRow + 1
                                Exit For
                            End If
                        Next
                    End If
                End If
                If UBound(strArray) >= 18 Then
                    If Trim(strArray(18)) <> "" Then
                        ' Checks the Client Overview flag as typed: it must be exactly Y or N,
                        ' with no upper-casing or trimming.
                        If strArray(18) <> "Y" And strArray(18) <> "N" Then
                            theFileUploadForm.lstValidationError.Items.Add("Client Overview to be set to Y/N in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
                If UBound(strArray) >= 19 Then
                    If Trim(strArray(19)) <> "" Then
                        ' Unlike most flags here, the status is trimmed before comparison, so " E"
                        ' is accepted.
                        If Trim(strArray(19)) <> "E" And Trim(strArray(19)) <> "D" Then
                            theFileUploadForm.lstValidationError.Items.Add("User Status to be set to E/D in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
                If UBound(strArray) >= 20 Then
                    If Trim(strArray(20)) <> "" Then
                        ' A blank value means no reset. Any non-blank value other than Y,
                        ' including N, is reported as an error.
                        If strArray(20) <> "Y" Then
                            theFileUploadForm.lstValidationError.Items.Add("To reset the Password, set to Y in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
                If UBound(strArray) >= 21 Then
                    If Trim(strArray(21)) <> "" Then
                        ' Follows the same rule as the password reset flag above: a blank value
                        ' means no reset, and only Y is accepted.
                        If strArray(21) <> "Y" Then
                            theFileUploadForm.lstValidationError.Items.Add("To reset the Transaction Password, set to Y in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
                If UBound(strArray) >= 23 Then
                    If Trim(strArray(23)) <> "" Then
                        If strArray(23) <> "Y" And strArray(23) <> "N" Then
                            theFileUploadForm.lstValidationError.Items.Add("Indicator to Enable 2FA to be set to Y/N in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
                If UBound(strArray) >= 24 Then
                    If Trim(strArray(24)) <> "" Then
                        If strArray(24) <> "Y" And strArray(24) <> "N" Then
                            theFileUploadForm.lstValidationError.Items.Add("Reset answer Flag(2FA) to be set to Y/N in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
                If UBound(strArray) >= 25 Then
                    If Trim(strArray(25)) <> "" Then
                        CheckWidth(strArray(25), 40, "MAC Address", iline, False)
                    End If
                End If
                If UBound(strArray) >= 26 Then
                    If Trim(strArray(26)) <> "" Then
                        ' Overwrites the array element with the converter's result converted to a
                        ' string. A result that becomes the text "False" is treated as an
                        ' unparsable date. The overwrite only affects this local array, not the
                        ' row text added to the list.
                        strArray(26) = CStr(convert_to_mmddyyyy_validate(strArray(26)))
                        If strArray(26) = "False" Then
                            theFileUploadForm.lstValidationError.Items.Add("DOB to be in format dd/MM/yyyy in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
                If UBound(strArray) >= 27 Then
                    If Trim(strArray(27)) <> "" Then
                        ' The PAN field is passed untrimmed to PAN_validation, but the blank test
                        ' above uses the trimmed value.
                        If Not PAN_validation(strArray(27)) Then
                            theFileUploadForm.lstValidationError.Items.Add("PAN number entered is invalid in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
                If UBound(strArray) >= 28 Then
                    If Trim(strArray(28)) <> "" Then
                        ' Val reads the leading number and ignores the rest. For example, "3abc"
                        ' gives 3 and passes, "2.5" passes because it lies between 1 and 4, and
                        ' "abc" gives 0 and fails.
                        If Not (Val(strArray(28)) >= 1 And Val(strArray(28)) <= 4) Then
                            theFileUploadForm.lstValidationError.Items.Add("Login Sequence value to be between 1 to 4 in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If

                If UBound(strArray) >= 29 Then
                    If Trim(strArray(29)) <> "" Then
                        CheckWidth(strArray(29), 40, "First Name", iline, False)
                    End If
                End If

                If UBound(strArray) >= 30 Then
                    If Trim(strArray(30)) <> "" Then
                        CheckWidth(strArray(30), 40, "Last Name", iline, False)
                    End If
                End If
                If UBound(strArray) >= 31 Then
                    ' The blank test uses the untrimmed value, so a field of only spaces passes
                    ' this test and is then looked up as an empty category.
                    If strArray(31) <> "" Then
                        If theFileUploadForm.chkPostFixBroker.Checked Then
                            ' With the broker postfix box ticked, the trimmed category gets "-"
                            ' and BrokerCode appended before lookup. For example, "CAT1" is looked
                            ' up as "CAT1-" followed by the broker code. The lookup is exact, as
                            ' the message warns.
                            If Not (ArrCategory.Contains(Trim(strArray(31)) & "-" & BrokerCode)) Then
                                theFileUploadForm.lstValidationError.Items.Add(Trim(strArray(31)) & "-" & BrokerCode & " Category doesn't exist. Category is Case Sensitive. , Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        Else
                            If Not (ArrCategory.Contains(Trim(strArray(31)))) Then
                                theFileUploadForm.lstValidationError.Items.Add(Trim(strArray(31)) & " Category doesn't exist. Category is Case Sensitive. , Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If
                End If

                If UBound(strArray) >= 32 Then
                    If Trim(strArray(32)) <> "" Then
                        ' A turnover limit needs a category in position 31. The two checks are
                        ' independent, so a row with no category and "abc" as the limit gets two
                        ' messages.
                        If strArray(31) = "" Then
                            theFileUploadForm.lstValidationError.Items.Add("Add the RMS Category in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                        ' IsNumeric accepts text that VB can convert to a number, so the limit is
                        ' not required to be a plain integer.
                        If Not IsNumeric(strArray(32)) Then
                            theFileUploadForm.lstValidationError.Items.Add("Turnover Limit to be Numeric in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If

                If UBound(strArray) >= 33 Then
                    If Trim(strArray(33)) <> "" Then
                        If Not IsNumeric(strArray(33)) Then
                            theFileUploadForm.lstValidationError.Items.Add("Decimal Preference to be Numeric in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If

                ' Positions 34 to 38 are not checked in this function. Position 39 is the last
                ' field the length check allows.
                If UBound(strArray) >= 39 Then
                    If Trim(strArray(39)) <> "" Then
                        If strArray(39) <> "Y" And strArray(39) <> "N" Then
                            theFileUploadForm.lstValidationError.Items.Add("LDAP to be set to Y/N in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If


                ' iDataRow counts every row whose field count was in range, whether or not its
                ' fields passed.
                iDataRow = iDataRow + 1

            End If
        End If
        ' lValidateErrorCount rises once per row, not once per message. The raw row and a
        ' separator follow the messages so the list groups them by row.
        If iErrorRow <> 0 Then
            lValidateErrorCount = lValidateErrorCount + 1
            theFileUploadForm.lstValidationError.Items.Add(strRow)
            theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
        End If
        Exit Function
' After a runtime error, the row is counted as an error but, unlike the normal path, its text and
' separator are not added to the list.
err_handler:
        MsgBox(Err.Description)
        iErrorRow = iErrorRow + 1
        lValidateErrorCount = lValidateErrorCount + 1
    End Function
End Module
