' Checks one pipe-delimited client row field by field and tallies its failures. The row is split
' on "|" and each column is checked by its position: AccountId and UserId must not be blank, the
' passwords must pass the prefix and pwd_validation tests, coded columns must match fixed lists,
' lengths go through CheckWidth, and names are looked up in ArrCategory and ProductList. Most
' later columns are checked only when the row is long enough and the field is not blank. Each
' failure adds a message to theFileUploadForm's validation list, or to ErrorTable for a bad
' ClientStatus when boolChk is set, and adds one to the ByRef iErrorRow. At the end the row counts
' once toward lValidateErrorCount if it had any failure or toward om_count if it had none, and
' iDataRow grows for each non-empty row that reaches the end of the checks.
Imports System.Data.OleDb
Imports System.Math
Imports OmneStreamEngine.Infrastructure
Imports System.IO
Imports System.Net.Mail
Imports System.Security.Cryptography
Imports OmneVerse

Partial Module modGeneral

    ''' <summary>
    ''' No return type is declared and no return value is set; the results are the ByRef iErrorRow,
    ''' the messages added to the form's list and the module counters updated at the end. boolChk
    ''' goes to most CheckWidth calls and also decides where a bad ClientStatus is reported.
    ''' </summary>
    Public Function CheckInvestorClientModify(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer, Optional ByVal boolChk As Boolean = False)
        ' Any runtime error jumps to L0, and this includes reading a missing field such as
        ' strNew(4) on a short row. The function then shows a message, adds the row to
        ' lValidateErrorCount and ends before the counting at the bottom, so it adds nothing to om_count.
        On Error GoTo L0
        ' f is used only to build the ErrorTable row for a ClientStatus error when boolChk is set.
        Dim f As System.Data.DataRow
        Dim strNew() As String
        ' tmparr is reused for the category names, the mail events, the mail channels and the
        ' payment gateway modes; each Split replaces what it held before.
        Dim tmparr() As String
        Dim strCheck() As String
        ' tradearr is shared by the User Access Type and ProductEnabled checks.
        Dim tradearr() As String


        ' An empty row skips every field check and goes straight to the Else branch near the end.
        If strRow <> "" Then
            ' Columns are addressed by index: 0 is AccountId, 2 is UserId, 4 and 5 are the two
            ' passwords, and so on up to 91.
            strNew = Split(strRow, "|")
            ' A row with no "|" has one element (UBound 0). It is counted as an error after the
            ' message box, and the function stops before any field check.
            If UBound(strNew) = 0 Then
                MsgBox("Seperator has to be '|'")
                iErrorRow = iErrorRow + 1
                lValidateErrorCount = lValidateErrorCount + 1
                ' Leaving here skips both iDataRow and the tally at the end, so this row reaches
                ' lValidateErrorCount only through the line above. iErrorRow is not reset first,
                ' so it is the caller's value plus one.
                Exit Function
            End If

            ' The reset makes iErrorRow count only this row's failures, whatever the caller passed
            ' in. Every check below adds one per failure.
            iErrorRow = 0
            ' A short row gets this message but is not rejected here. Columns from 3 onward are
            ' guarded by UBound, while columns 0 to 2 are read without a guard.
            If UBound(strNew) < 5 Then
                theFileUploadForm.lstValidationError.Items.Add("No sufficient fields in row " & iline)
                iErrorRow = iErrorRow + 1
            End If
            'Check AccountId
            If Trim(strNew(0)) = "" Then
                theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row" & iline)
                iErrorRow = iErrorRow + 1
            Else
                '/// Cheking space in AccountID ///
                If CheckSpace(Trim(strNew(0))) Then
                    ' CheckSpace receives the trimmed value, so leading and trailing spaces never
                    ' reach it.
                    theFileUploadForm.lstValidationError.Items.Add("AccountId cannot have space in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If
                '/// AccountId checking end here ///
            End If

            'Check AccountName
            CheckWidth(strNew(1) & "", 150, "AccountName", iline, boolChk)

            ' Check UserId
            If Trim(strNew(2)) = "" Then
                theFileUploadForm.lstValidationError.Items.Add("UserId field blank in Row" & iline)
                iErrorRow = iErrorRow + 1
            Else
                ' The same rule holds for UserId, which is also the login id that both passwords
                ' are compared with below.
                If CheckSpace(Trim(strNew(2))) Then
                    theFileUploadForm.lstValidationError.Items.Add("userId cannot have space in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If
            End If

            'Check BranchId
            If UBound(strNew) >= 3 Then CheckWidth(strNew(3) & "", 20, "BranchID", iline, boolChk)

            'Check Password
            If UBound(strNew) >= 4 AndAlso strNew(4) <> "" Then
                ' Compares the first two characters of the upper-cased UserId and password after
                ' trimming that slice. Example: UserId "ab123" and password "AB7x99" both give
                ' "AB", so the row fails.
                If Trim(Mid(UCase(strNew(2)), 1, 2)) = Trim(Mid(UCase(strNew(4)), 1, 2)) Then
                    theFileUploadForm.lstValidationError.Items.Add("Password and LoginId cannot be similar in Row " & iline)
                    iErrorRow = iErrorRow + 1
                End If

                ' The password goes to pwd_validation untrimmed, while the UserId is trimmed. Both
                ' tests always run, so one password can add two errors.
                If Not (pwd_validation(strNew(4), Trim(strNew(2)))) Then
                    theFileUploadForm.lstValidationError.Items.Add("Please enter alpha numeric password of 6-12 characters in Row " & iline)
                    iErrorRow = iErrorRow + 1
                End If
            End If
            'Check TransPassword
            If UBound(strNew) >= 5 AndAlso strNew(5) <> "" Then
                ' The transaction password in column 5 gets the same two tests as column 4, each
                ' adding its own error.
                If Trim(Mid(UCase(strNew(2)), 1, 2)) = Trim(Mid(UCase(strNew(5)), 1, 2)) Then
                    theFileUploadForm.lstValidationError.Items.Add("Transaction Password and LoginId cannot be similar in Row " & iline)
                    iErrorRow = iErrorRow + 1
                End If

                If Not (pwd_validation(strNew(5), Trim(strNew(2)))) Then
                    theFileUploadForm.lstValidationError.Items.Add("Please enter alpha numeric password of 6-12 characters in Row " & iline)
                    iErrorRow = iErrorRow + 1
                End If
            End If
            'Check Email address
            If UBound(strNew) >= 6 Then
                ' A field of only spaces passes this test, so it reaches EmailAddrChk as an empty
                ' string after trimming, and its untrimmed text goes to CheckWidth.
                If strNew(6) <> "" Then
                    If Not (EmailAddrChk(Trim(strNew(6)))) Then
                        theFileUploadForm.lstValidationError.Items.Add("E-mail id entered is invalid in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                    ' CheckWidth's return value is discarded and it is not given iErrorRow. A
                    ' width failure here or in any other CheckWidth call therefore cannot change
                    ' this row's count, or whether the row goes to om_count.
                    CheckWidth(strNew(6) & "", 50, "EmailID", iline, boolChk)
                End If
            End If

            'Notificaiton Address
            'Check Residence Address
            If UBound(strNew) >= 7 Then CheckWidth(strNew(7) & "", 200, "Residence Address", iline, boolChk)

            'Check OfficeAddr
            If UBound(strNew) >= 8 Then CheckWidth(strNew(8) & "", 200, "Office Address", iline, boolChk)

            'Check Telephone
            If UBound(strNew) >= 9 Then CheckWidth(strNew(9) & "", 30, "OfficePhoneNo", iline, boolChk)

            'Check CellNumber
            If UBound(strNew) >= 10 Then CheckWidth(strNew(10) & "", 30, "Cell No", iline, boolChk)

            'Check Family ID
            If UBound(strNew) >= 11 Then CheckWidth(strNew(11) & "", 12, "FamilyID", iline, boolChk)

            'Check DP_ACCT_ID
            If UBound(strNew) >= 12 Then
                If Trim(strNew(12)) <> "" Then
                    ' Length is taken from the untrimmed value, so surrounding spaces count toward
                    ' the 16. A 16-character id passes, while 15 or 17 characters fail; a blank
                    ' field is skipped.
                    If Len(strNew(12)) <> 16 Then
                        theFileUploadForm.lstValidationError.Items.Add("DP AccountId length should be 16 in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
            End If

            'Check DP_ACCT_ID No2
            If UBound(strNew) >= 13 Then
                If Trim(strNew(13)) <> "" Then
                    ' The second DP account id follows the same exact-16 rule.
                    If Len(strNew(13)) <> 16 Then
                        theFileUploadForm.lstValidationError.Items.Add("DP AccountId No2 length should be 16 in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
            End If

            'Check DP_ACCT_ID No3
            If UBound(strNew) >= 14 Then
                If Trim(strNew(14)) <> "" Then
                    ' The third DP account id follows the same exact-16 rule.
                    If Len(strNew(14)) <> 16 Then
                        theFileUploadForm.lstValidationError.Items.Add("DP AccountId No3 length should be 16 in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
            End If

            'Legal Details

            'Check Pan Number
            If UBound(strNew) >= 16 Then

                ' Index 15 is not read. The PAN comes from index 16 and goes to PAN_validation
                ' untrimmed.
                If Trim(strNew(16)) <> "" Then
                    If Not PAN_validation(strNew(16)) Then
                        theFileUploadForm.lstValidationError.Items.Add("PAN number entered is invalid in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If

            End If

            'Check ClientType
            If UBound(strNew) >= 17 Then
                If Trim(strNew(17)) <> "" Then
                    ' The value must equal one of the seven entries exactly as written, with no
                    ' trimming. A blank field is skipped by the test above.
                    If strNew(17) <> "NRI" And strNew(17) <> "NI" And strNew(17) <> "I" And strNew(17) <> "FN" And strNew(17) <> "NDPMS" And strNew(17) <> "PMS" And strNew(17) <> "Non Individual" Then
                        theFileUploadForm.lstValidationError.Items.Add("ClientType to be set to NRI/NI/I/FN/NDPMS/PMS/Non Individual in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
            End If

            'Check BankAcctNumber
            If UBound(strNew) >= 18 Then CheckWidth(strNew(18) & "", 20, "BankAccountNumber", iline, boolChk)

            'Check ClientStatus
            If UBound(strNew) >= 22 Then
                If Trim(strNew(22)) <> "" Then
                    If strNew(22) <> "A" And strNew(22) <> "D" And strNew(22) <> "S" And strNew(22) <> "Q" Then
                        ' This is the only check in the function that writes to ErrorTable instead
                        ' of the form list. The count rises in both branches.
                        If boolChk Then
                            f = ErrorTable.NewRow
                            f.Item("ErrorRows") = "1" & " | " & "ClientStatus to be set to A/D/S/Q in Row" & iline & " | " & strNew(0)
                            ErrorTable.Rows.Add(f)
                        Else
                            theFileUploadForm.lstValidationError.Items.Add("ClientStatus to be set to A/D/S/Q in Row" & iline)
                        End If
                        iErrorRow = iErrorRow + 1
                    End If
                End If
            End If

            If UBound(strNew) >= 23 Then
                If Trim(strNew(23)) <> "" Then
                    ' The category column holds one name or two comma-separated names.
                    tmparr = Split(strNew(23), ",")

                    If UBound(tmparr) = 0 Then
                        If strNew(23) <> "" Then
                            ' When the checkbox is ticked, "-" and BrokerCode are appended before
                            ' the lookup. With BrokerCode "B1", the name "Gold" must exist in
                            ' ArrCategory as "Gold-B1".
                            If theFileUploadForm.chkPostFixBroker.Checked = True Then
                                If Not ArrCategory.Contains(Trim(strNew(23)) & "-" & BrokerCode) Then
                                    theFileUploadForm.lstValidationError.Items.Add(Trim(strNew(23)) & "-" & BrokerCode & " Category doesn't exist. Category is Case Sensitive. , Row " & iline)
                                    iErrorRow = iErrorRow + 1
                                End If
                            Else

                                If Not ArrCategory.Contains(Trim(strNew(23))) Then
                                    theFileUploadForm.lstValidationError.Items.Add(Trim(strNew(23)) & " Category doesn't exist. Category is Case Sensitive. , Row " & iline)
                                    iErrorRow = iErrorRow + 1
                                End If
                            End If
                        End If

                    ElseIf UBound(tmparr) = 1 Then

                        ' With exactly one comma each half is checked on its own. A half that is
                        ' empty before trimming is skipped, so "Gold," looks up only "Gold".
                        If tmparr(0) <> "" Then

                            If theFileUploadForm.chkPostFixBroker.Checked = True Then
                                If Not ArrCategory.Contains(Trim(tmparr(0)) & "-" & BrokerCode) Then
                                    theFileUploadForm.lstValidationError.Items.Add(Trim(tmparr(0)) & "-" & BrokerCode & " Category doesn't exist. Category is Case Sensitive. , Row " & iline)
                                    iErrorRow = iErrorRow + 1
                                End If
                            Else

                                If Not ArrCategory.Contains(Trim(tmparr(0))) Then
                                    theFileUploadForm.lstValidationError.Items.Add(Trim(tmparr(0)) & " Category doesn't exist. Category is Case Sensitive. , Row " & iline)
                                    iErrorRow = iErrorRow + 1
                                End If
                            End If
                        End If

                        If tmparr(1) <> "" Then

                            If theFileUploadForm.chkPostFixBroker.Checked = True Then
                                If Not ArrCategory.Contains(Trim(tmparr(1)) & "-" & BrokerCode) Then
                                    theFileUploadForm.lstValidationError.Items.Add(Trim(tmparr(1)) & "-" & BrokerCode & " Category doesn't exist. Category is Case Sensitive. , Row " & iline)
                                    iErrorRow = iErrorRow + 1
                                End If
                            Else

                                If Not ArrCategory.Contains(Trim(tmparr(1))) Then
                                    theFileUploadForm.lstValidationError.Items.Add(Trim(tmparr(1)) & " Category doesn't exist. Category is Case Sensitive. , Row " & iline)
                                    iErrorRow = iErrorRow + 1
                                End If
                            End If
                        End If

                    ElseIf UBound(tmparr) > 1 Then
                        ' Three or more names, such as "A,B,C", are rejected as a single error
                        ' without looking any of them up.
                        theFileUploadForm.lstValidationError.Items.Add(Trim(strNew(23)) & " Please Enter a valid Category. Category is Case Sensitive. , Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
            End If

            'Check ClientType-2
            If UBound(strNew) >= 25 Then
                If Trim(strNew(25)) <> "" Then
                    If strNew(25) <> "Online-Sqroff" And strNew(25) <> "Offline-Sqroff" And strNew(25) <> "Online-NonSqroff" And strNew(25) <> "Offline-NonSqroff" Then
                        theFileUploadForm.lstValidationError.Items.Add("ClientType-2 to be set to Online-Sqroff/Offline-Sqroff/Online-NonSqroff/Offline-NonSqroff in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
            End If

            'Check User Access Type
            If UBound(strNew) >= 26 Then
                If Trim(strNew(26)) <> "" Then
                    tradearr = Split(strNew(26), ",")

                    ' A single value and a comma list are checked against the same ten names.
                    If UBound(tradearr) = 0 Then
                        If strNew(26) <> "TWS" And strNew(26) <> "WEB" And strNew(26) <> "WEBS" And strNew(26) <> "WEBE" And strNew(26) <> "MOB" And strNew(26) <> "COMAPI" And strNew(26) <> "AMB" And strNew(26) <> "XMLAPI" And strNew(26) <> "JAPI" And strNew(26) <> "COMAPIA" Then
                            theFileUploadForm.lstValidationError.Items.Add("User Access Type to be set to TWS,WEB,WEBS,WEBE,MOB,COMAPI,AMB,XMLAPI,JAPI,COMAPIA in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    Else
                        ' The loop stops at the first bad entry, so a list adds at most one error.
                        ' "TWS," fails because the empty piece after the comma matches no name.
                        For i As Integer = 0 To UBound(tradearr)
                            If tradearr(i) <> "TWS" And tradearr(i) <> "WEB" And tradearr(i) <> "WEBS" And tradearr(i) <> "WEBE" And tradearr(i) <> "MOB" And tradearr(i) <> "COMAPI" And tradearr(i) <> "AMB" And tradearr(i) <> "XMLAPI" And tradearr(i) <> "JAPI" And tradearr(i) <> "COMAPIA" Then
                                theFileUploadForm.lstValidationError.Items.Add("User Access Type to be set to TWS,WEB,WEBS,WEBE,MOB,COMAPI,AMB,XMLAPI,JAPI,COMAPIA in Row" & iline)
                                iErrorRow = iErrorRow + 1
                                Exit For
                            End If
                        Next
                    End If
                End If
            End If

            'Check MWCOUNT
            If UBound(strNew) >= 27 Then
                If Trim(strNew(27)) <> "" Then
                    ' IsNumeric is applied to the untrimmed value; only blankness is tested after
                    ' trimming.
                    If Not IsNumeric(strNew(27)) Then
                        theFileUploadForm.lstValidationError.Items.Add("Market-Watch Count to be Numeric in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
            End If

            'Check SCRIPCOUNT
            If UBound(strNew) >= 28 Then
                If Trim(strNew(28)) <> "" Then
                    If Not IsNumeric(strNew(28)) Then
                        theFileUploadForm.lstValidationError.Items.Add("Market-Watch Scrip Count to be Numeric in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
            End If

            'Check Account Type
            If UBound(strNew) >= 29 Then
                If Trim(strNew(29)) <> "" Then
                    If strNew(29) <> "CDSL OFF MARKET" And strNew(29) <> "CDSL POOL" And strNew(29) <> "NSDL BENEFICIARY" And strNew(29) <> "NSDL POOL" Then
                        theFileUploadForm.lstValidationError.Items.Add("Account Type to be set to of CDSL OFF MARKET/CDSL POOL/NSDL BENEFICIARY/NSDL POOL in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
            End If

            'Check Depository
            If UBound(strNew) >= 30 Then
                If Trim(strNew(30)) <> "" Then
                    If strNew(30) <> "NSDL" And strNew(30) <> "CDSL" Then
                        theFileUploadForm.lstValidationError.Items.Add("Depository to be set to NSDL/CDSL in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
            End If

            'Check Rights
            If UBound(strNew) >= 31 Then
                If strNew(31) <> "" Then
                    ' Only the lower-case words "view" and "all" are listed.
                    If strNew(31) <> "view" And strNew(31) <> "all" Then
                        theFileUploadForm.lstValidationError.Items.Add("User Rights to be view\all in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
            End If

            ' ProductEnabled = 33
            If UBound(strNew) >= 33 Then
                If Trim(strNew(33)) <> "" Then
                    tradearr = Split(strNew(33), ",")
                    For i As Integer = 0 To UBound(tradearr)
                        ' Array.BinarySearch finds entries reliably only when ProductList is
                        ' sorted in its default comparer's order; a negative result means not
                        ' found. Pieces are not trimmed, so "A, B" searches for " B". The first
                        ' miss stops the loop with one error.
                        Dim str As Int32 = Array.BinarySearch(ProductList, tradearr(i))
                        If str < 0 Then
                            theFileUploadForm.lstValidationError.Items.Add("Product Enabled to be " & strProductList & " in Row" & iline)
                            iErrorRow = iErrorRow + 1
                            Exit For
                        End If
                    Next
                End If
            End If

            ' Bank AccNumber -2
            If UBound(strNew) >= 34 Then
                If Trim(strNew(34)) <> "" Then
                    ' Blank second and third bank account numbers skip the width check.
                    CheckWidth(strNew(34) & "", 20, "Bank Account Number-2", iline, boolChk)
                End If
            End If

            ' Bank AccNumber -3
            If UBound(strNew) >= 37 Then
                If Trim(strNew(37)) <> "" Then
                    CheckWidth(strNew(37) & "", 20, "Bank Account Number-3", iline, boolChk)
                End If
            End If


            'Check Auto Password Reset
            If UBound(strNew) >= 40 Then
                If Trim(strNew(40)) <> "" Then
                    ' "Y" is the only accepted value; leaving the field blank is the only other
                    ' way to pass.
                    If strNew(40) <> "Y" Then
                        theFileUploadForm.lstValidationError.Items.Add("To Auto Password reset, set to Y in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
            End If

            'Check Auto Transaction Password
            If UBound(strNew) >= 41 Then
                If Trim(strNew(41)) <> "" Then
                    If strNew(41) <> "Y" Then
                        theFileUploadForm.lstValidationError.Items.Add("To Auto Transaction Password reset set to Y in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
            End If

            'Check DOB
            If UBound(strNew) >= 43 Then
                If Trim(strNew(43)) <> "" Then
                    ' The converted value overwrites strNew(43). However, strNew is local and the
                    ' row echoed at the end is strRow, so the conversion goes nowhere else. The
                    ' string "False" marks a failed conversion.
                    strNew(43) = convert_to_mmddyyyy_validate(strNew(43))
                    If strNew(43) = "False" Then
                        theFileUploadForm.lstValidationError.Items.Add("DOB to be in format dd/MM/yyyy in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
            End If

            'Check 2FA
            If UBound(strNew) >= 44 Then
                If Trim(strNew(44)) <> "" Then
                    If strNew(44) <> "Y" And strNew(44) <> "N" Then
                        theFileUploadForm.lstValidationError.Items.Add("Indicator to Enable 2FA to be set to Y/N in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
            End If

            'Check OTHERINDDICATOR
            If UBound(strNew) >= 45 Then
                If Trim(strNew(45)) <> "" Then
                    If strNew(45) <> "Y" And strNew(45) <> "N" Then
                        theFileUploadForm.lstValidationError.Items.Add("Reset answer Flag(2FA) to be set to Y/N in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If

            End If

            'User_status
            If UBound(strNew) >= 46 Then
                If Trim(strNew(46)) <> "" Then
                    ' Unlike most flags, the User Status is trimmed before comparing, so " E"
                    ' passes.
                    If Trim(strNew(46)) <> "E" And Trim(strNew(46)) <> "D" Then
                        theFileUploadForm.lstValidationError.Items.Add("User Status to be set to E/D in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
            End If

            'mail
            If UBound(strNew) >= 49 Then
                'set events for getting mails
                'set event frequencies like H,T,EOD
                'To get mail or sms or both set mail,sms
                If Trim(strNew(47)) <> "" AndAlso Trim(strNew(48)) <> "" AndAlso Trim(strNew(49)) <> "" Then
                    ' This block runs only when the row reaches index 49 and fields 47, 48
                    ' and 49 are all non-blank.
                    tmparr = Split(strNew(47), ",")
                    ' Each bad event is counted, with no Exit For. For example, "fill,foo,bar"
                    ' adds two errors.
                    For i As Integer = 0 To UBound(tmparr)
                        If tmparr(i) <> "status" And tmparr(i) <> "fill" And tmparr(i) <> "trigger" And tmparr(i) <> "cancel" And tmparr(i) <> "modify" And tmparr(i) <> "stop" And tmparr(i) <> "exch cancel" Then
                            theFileUploadForm.lstValidationError.Items.Add("Set events for getting mails to status,fill,trigger,cancel,modify,stop,exch cancel in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    Next

                    ' The frequency is trimmed, but the events and channels are not. So "fill,
                    ' stop" fails on " stop", while " EOD" passes here.
                    If Trim(strNew(48)) <> "H" And Trim(strNew(48)) <> "T" And Trim(strNew(48)) <> "EOD" Then
                        theFileUploadForm.lstValidationError.Items.Add("Set event frequency to T, H or EOD in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If

                    tmparr = Split(strNew(49), ",")
                    For i As Integer = 0 To UBound(tmparr)
                        ' "mail", "sms" or "mail,sms" pass. "mail,mail" also passes, since repeats
                        ' are not checked.
                        If tmparr(i) <> "mail" And tmparr(i) <> "sms" Then
                            theFileUploadForm.lstValidationError.Items.Add("To get mail or sms or both set mail,sms in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    Next
                End If
            End If

            'Check SOR
            If UBound(strNew) >= 50 Then
                If Trim(strNew(50)) <> "" Then
                    If strNew(50) <> "Y" And strNew(50) <> "N" Then
                        theFileUploadForm.lstValidationError.Items.Add("Enable SOR to be set to Y/N in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
            End If

            'Check COP OPTIONS
            If UBound(strNew) >= 51 Then
                If Trim(strNew(51)) <> "" Then
                End If
            End If

            'Check Mode Of Holding
            If UBound(strNew) >= 52 Then
                If Trim(strNew(52)) <> "" Then
                    If strNew(52) <> "SINGLE" And strNew(52) <> "JOINT" And strNew(52) <> "ANYONE/SURVIVOR" Then
                        theFileUploadForm.lstValidationError.Items.Add("Mode of Holding has to be in SINGLE or JOINT or ANYONE/SURVIVOR in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
            End If

            'Login Sequence
            If UBound(strNew) >= 53 Then
                If Trim(strNew(53)) <> "" Then
                    ' Val reads the leading number and ignores the rest. "3abc" gives 3 and
                    ' passes, "2.5" passes because it lies between 1 and 4, and "x" gives 0 and
                    ' fails.
                    If Not (Val(strNew(53)) >= 1 And Val(strNew(53)) <= 4) Then
                        theFileUploadForm.lstValidationError.Items.Add("Login Sequence value to be between 1 to 4 in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
            End If

            'Check FirstName
            If UBound(strNew) >= 54 Then
                ' First and last name always pass False to CheckWidth, whatever boolChk the caller
                ' gave.
                If Trim(strNew(54)) <> "" Then CheckWidth(strNew(54) & "", 40, "First Name", iline, False)
            End If
            'Check LastName
            If UBound(strNew) >= 55 Then
                If Trim(strNew(55)) <> "" Then CheckWidth(strNew(55) & "", 40, "Last Name", iline, False)
            End If

            'Check Client Overview
            If UBound(strNew) >= 56 Then
                If Trim(strNew(56)) <> "" Then
                    If strNew(56) <> "Y" And strNew(56) <> "N" Then
                        theFileUploadForm.lstValidationError.Items.Add("Client Overview to be set to Y/N in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
            End If

            'Check Payment Gateway Mode
            If UBound(strNew) >= 62 Then
                If Trim(strNew(62)) <> "" Then
                    tmparr = Split(strNew(62), ",")
                    For i As Integer = 0 To UBound(tmparr)
                        ' "-1" is accepted alongside the four codes. Each bad piece is counted
                        ' separately.
                        If tmparr(i) <> "LN" And tmparr(i) <> "UL" And tmparr(i) <> "FT" And tmparr(i) <> "FW" And tmparr(i) <> "-1" Then
                            theFileUploadForm.lstValidationError.Items.Add("Payment Gateway Mode can be LN (Lein), UL(Unlein), FT(Fund Transfer), FW(Fund withdrawal), seperated by comma in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    Next
                End If
            End If

            'Check UPI ID
            If UBound(strNew) >= 88 Then
                If Trim(strNew(88)) <> "" Then
                    strCheck = Split(strNew(88), ",")
                    ' UBound above 3 means five or more pieces. "a,b,c,d" passes, but a trailing
                    ' comma as in "a,b,c,d," makes five pieces and fails.
                    If UBound(strCheck) > 3 Then
                        theFileUploadForm.lstValidationError.Items.Add("Only four UPI ids can be entered comma seperated in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
            End If

            'Check LDAP
            If UBound(strNew) >= 90 Then
                If Trim(strNew(90)) <> "" Then
                    If strNew(90) <> "Y" And strNew(90) <> "N" Then

                        theFileUploadForm.lstValidationError.Items.Add("LDAP to be set to Y/N in Row " & iline)
                        iErrorRow = iErrorRow + 1

                    End If

                End If

            End If

            'Check Tax Status
            If UBound(strNew) >= 91 Then

                If Trim(strNew(91)) <> "" Then
                    ' This uses the same Val rule as Login Sequence, with range 1 to 15. "0" and
                    ' "16" fail, and "15.5" passes.
                    If Not (Val(strNew(91)) >= 1 And Val(strNew(91)) <= 15) Then
                        theFileUploadForm.lstValidationError.Items.Add("Tax Status to be set to 1 - Individual,2 - On behalf of minor,3 - HUF,4 - Corporate,5 - NRE,6 - NRO,7 - Limited Liability Partnership,8- AOP,9-Public Limited Company,10- Private Limited Company,11 -Partnership Firm,12 -Body Corporate,13 - Person of Indian Origin,14 – Trust,15 - Society in Row " & iline)
                        iErrorRow = iErrorRow + 1

                    End If

                End If

            End If

            'End txt file extract
            iDataRow = iDataRow + 1
        Else
            ' For an empty row iErrorRow is not reset, so it holds the caller's value plus one
            ' when the tally below runs. iDataRow, raised just above for rows that finish the
            ' checks, is left unchanged.
            theFileUploadForm.lstValidationError.Items.Add("No sufficient fields in row " & iline)
            iErrorRow = iErrorRow + 1
        End If

        ' Any nonzero count adds exactly one to lValidateErrorCount, however many errors the row
        ' had. The raw row and a dashed divider are then added to the list; a zero count adds one
        ' to om_count instead.
        If iErrorRow <> 0 Then
            lValidateErrorCount = lValidateErrorCount + 1
            theFileUploadForm.lstValidationError.Items.Add(strRow)
            theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
        Else
            om_count = om_count + 1
        End If
        ' Leaving here keeps the normal path from falling into the handler below.
        Exit Function
' The error text is shown and the row is counted as an error.
L0:     MsgBox(Err.Description)
        ' iErrorRow may already hold failures found before the runtime error, and this adds one
        ' more. Unlike the normal end, the raw row and divider are not added to the list.
        iErrorRow = iErrorRow + 1
        lValidateErrorCount = lValidateErrorCount + 1
    End Function

End Module
