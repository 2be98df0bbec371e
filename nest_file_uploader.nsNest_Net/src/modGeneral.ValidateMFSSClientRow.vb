' Checks one pipe-delimited investor client row before upload and counts every rule it breaks. The
' mode comes from the upload form's options combo: the add mode needs at least 27 fields and a set
' of mandatory values, while the modification mode accepts short rows and lets most mandatory
' fields stay blank. Each failure is written either as a row in the module-level ErrorTable (when
' boolChk is True) or as a line in the form's lstValidationError list, and is added to the
' caller's iErrorRow. A row with errors in list mode also increments lValidateErrorCount and is
' echoed under its messages. Every row that passes the field-count gate increments iDataRow,
' whether it has errors or not.
Imports System.Data.SqlClient
Imports Microsoft.Office.Interop
Imports System.Windows.Forms
Imports System.Data
Imports Microsoft.VisualBasic

Partial Module modGeneral
    ''' <summary>
    ''' Validates strRow, which is line iline of the upload. The error count comes back through the
    ''' ByRef iErrorRow. When boolChk is True, the inline checks up to field 26 write to ErrorTable
    ''' instead of the list box. The later checks (fields 24 and 27 onward) always write to
    ''' lstValidationError.
    ''' </summary>
    Public Function CheckInvestorClient1(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer, Optional ByVal boolChk As Boolean = False)
        ' Any runtime error jumps to the handler at the end. The handler shows the message and
        ' leaves iErrorRow at whatever count was reached, without the final bookkeeping.
        On Error GoTo Err_CheckBrokerAriesCodes
        Dim strField() As String
        Dim errTable As System.Data.DataRow
        Dim ClientType11_13() As String
        Dim ModifyType As String = ""
        Dim iPos, iRet As Integer
        ' The combo text must match exactly. Any other option text leaves the function in add
        ' mode, with the stricter blank checks.
        If theFileUploadForm.cboOptions.Text = "Investor Client MFSS - Modification" Then ModifyType = "Modify"
        ' An empty row skips every check. iErrorRow keeps the value the caller passed, and that
        ' value decides the final error block.
        If Not strRow = "" Then
            strField = Split(strRow, "|")
            ' A row with no "|" splits into a single element (UBound 0). The row is rejected with
            ' a message box before any counting, so iErrorRow is left untouched.
            If UBound(strField) = 0 Then
                MsgBox("Seperator has to be '|'")
                Exit Function
            End If
            ' UBound 26 means 27 fields, so a normal add row needs at least 26 separators. In
            ' modification mode any row with at least one separator goes on to the checks.
            If UBound(strField) >= 26 Or ModifyType = "Modify" Then
                ' iErrorRow is reset only in this branch. The insufficient-fields branch below
                ' adds to the value the caller passed in.
                iErrorRow = 0
                If Trim(strField(0)) = "" Then
                    If boolChk = True Then
                        errTable = ErrorTable.NewRow
                        ' ErrorTable messages use the shape "1 | message | AccountId". Here the
                        ' AccountId part is left off because that field is the one that is blank.
                        errTable("ErrorRows") = "1 | AccountId field blank in Row" & iline & " | "
                        ErrorTable.Rows.Add(errTable)
                    Else
                        theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row " & iline)
                    End If
                    iErrorRow = iErrorRow + 1
                Else
                    ' The result of CheckWidth is not used here, so iErrorRow counts only the
                    ' failures found inline in this function. The limit passed for AccountID is
                    ' 10.
                    CheckWidth(strField(0), 10, "AccountID", iline, boolChk)
                End If

                ' In modification mode a blank AccountName is accepted and still goes to
                ' CheckWidth with the 100 limit.
                If Trim(strField(1)) = "" And ModifyType <> "Modify" Then
                    If boolChk = True Then
                        errTable = ErrorTable.NewRow
                        errTable("ErrorRows") = "1 | AccountName field blank in Row " & iline & " | " & strField(0)
                        ErrorTable.Rows.Add(errTable)
                    Else
                        theFileUploadForm.lstValidationError.Items.Add("AccountName field blank in Row " & iline)
                    End If
                    iErrorRow = iErrorRow + 1
                Else
                    CheckWidth(strField(1), 100, "AccountName", iline, boolChk)
                End If
                ' UserId is required in both modes, because it has no ModifyType test. It is also
                ' the value that the two password checks below compare against.
                If Trim(strField(2)) = "" Then
                    If boolChk = True Then
                        errTable = ErrorTable.NewRow
                        errTable("ErrorRows") = "1 | UserId field blank in Row " & iline & " | " & strField(0)
                        ErrorTable.Rows.Add(errTable)
                    Else
                        theFileUploadForm.lstValidationError.Items.Add("UserId field blank in Row " & iline)
                    End If
                    iErrorRow = iErrorRow + 1
                Else
                    CheckWidth(strField(2), 15, "Login Id/User id ", iline, boolChk)
                End If
                ' The inner UBound test repeats the outer one. Both only guard the index and do
                ' not change the result.
                If UBound(strField) >= 3 Then
                    If Trim(strField(3)) = "" And ModifyType <> "Modify" Then
                        If boolChk = True Then
                            errTable = ErrorTable.NewRow
                            errTable("ErrorRows") = "1 | BranchId field blank in Row" & iline & " | " & strField(0)
                            ErrorTable.Rows.Add(errTable)
                        Else
                            theFileUploadForm.lstValidationError.Items.Add("BranchId field blank in Row" & iline)
                        End If
                        iErrorRow = iErrorRow + 1
                    Else
                        If UBound(strField) >= 3 Then CheckWidth(strField(3), 20, "BranchID", iline, boolChk)
                    End If
                End If
                ' The password is checked only when present, and a blank password is accepted in
                ' both modes. The comparison is trimmed on both sides, so " abc" and "abc " count
                ' as equal.
                If UBound(strField) >= 4 AndAlso strField(4) <> "" Then
                    CheckWidth(strField(4), 12, "Password", iline, boolChk)
                    If Trim(strField(2)) = Trim(strField(4)) Then
                        If boolChk = True Then
                            errTable = ErrorTable.NewRow
                            errTable("ErrorRows") = "1 | Password and LoginId cannot be same in Row " & iline & " | " & strField(0)
                            ErrorTable.Rows.Add(errTable)
                        Else
                            theFileUploadForm.lstValidationError.Items.Add("Password and LoginId cannot be same in Row " & iline)
                        End If
                        iErrorRow = iErrorRow + 1
                    End If
                End If
                ' The transaction password uses the same 12 limit and the same comparison against
                ' field 2 as the login password above.
                If UBound(strField) >= 5 AndAlso strField(5) <> "" Then
                    CheckWidth(strField(5), 12, "Password", iline, boolChk)
                    If Trim(strField(2)) = Trim(strField(5)) Then
                        If boolChk = True Then
                            errTable = ErrorTable.NewRow
                            errTable("ErrorRows") = "1 | Transaction Password and LoginId cannot be same in Row " & iline & " | " & strField(0)
                            ErrorTable.Rows.Add(errTable)
                        Else
                            theFileUploadForm.lstValidationError.Items.Add("Transaction Password and LoginId cannot be same in Row " & iline)
                        End If
                        iErrorRow = iErrorRow + 1
                    End If
                End If
                If UBound(strField) >= 6 Then
                    If Trim(strField(6)) = "" And ModifyType <> "Modify" Then
                        If boolChk = True Then
                            errTable = ErrorTable.NewRow
                            errTable("ErrorRows") = "1 | E-mail id field blank in Row" & iline & " | " & strField(0)
                            ErrorTable.Rows.Add(errTable)
                        Else
                            theFileUploadForm.lstValidationError.Items.Add("E-mail id field blank in Row" & iline)
                        End If
                        iErrorRow = iErrorRow + 1
                    Else
                        If UBound(strField) >= 6 Then CheckWidth(strField(6), 50, "EmailID", iline, boolChk)
                    End If
                End If
                If UBound(strField) >= 7 Then
                    If Trim(strField(7)) = "" And ModifyType <> "Modify" Then
                        If boolChk = True Then
                            errTable = ErrorTable.NewRow
                            errTable("ErrorRows") = "1 | Residence Address field blank in Row" & iline & " | " & strField(0)
                            ErrorTable.Rows.Add(errTable)
                        Else
                            theFileUploadForm.lstValidationError.Items.Add("Residence Address field blank in Row" & iline)
                        End If
                        iErrorRow = iErrorRow + 1
                    Else
                        If UBound(strField) >= 7 Then CheckWidth(strField(7), 200, "Residence Address", iline, boolChk)
                    End If
                End If
                If UBound(strField) >= 8 Then CheckWidth(strField(8), 200, "Office Address", iline, boolChk)
                If UBound(strField) >= 9 Then CheckWidth(strField(9), 30, "OfficePhoneNo", iline, boolChk)
                If UBound(strField) >= 10 Then CheckWidth(strField(10), 30, "Cell No", iline, boolChk)
                If UBound(strField) >= 11 Then
                    If Trim(strField(11)) = "" And ModifyType <> "Modify" Then
                        If boolChk = True Then
                            errTable = ErrorTable.NewRow
                            errTable("ErrorRows") = "1 | Family ID field blank in Row" & iline & " | " & strField(0)
                            ErrorTable.Rows.Add(errTable)
                        Else
                            theFileUploadForm.lstValidationError.Items.Add("Family ID field blank in Row" & iline)
                        End If
                        iErrorRow = iErrorRow + 1
                    Else
                        If UBound(strField) >= 11 Then CheckWidth(strField(11), 12, "FamilyID", iline, boolChk)
                    End If
                End If
                ' Decimal Preference is only tested for blankness in add mode. Its content is not
                ' validated here.
                If UBound(strField) >= 15 Then
                    If Trim(strField(15)) = "" And ModifyType <> "Modify" Then 'DecimalPreference
                        If boolChk = True Then
                            errTable = ErrorTable.NewRow
                            errTable("ErrorRows") = "1 | Decimal Preference field blank in Row" & iline & " | " & strField(0)
                            ErrorTable.Rows.Add(errTable)
                        Else
                            theFileUploadForm.lstValidationError.Items.Add("Decimal Preference field blank in Row" & iline)
                        End If
                        iErrorRow = iErrorRow + 1
                    End If
                End If
                'DPAccountPANNo - 16
                If Trim(strField(16)) <> "" Then
                    ' Only a non-blank PAN is passed to PAN_validation, and a False result counts
                    ' as one error.
                    If PAN_validation(strField(16)) = False Then
                        If boolChk = True Then
                            errTable = ErrorTable.NewRow
                            errTable("ErrorRows") = "1 | PAN number entered is invalid in Row" & iline & " | " & strField(0)
                            ErrorTable.Rows.Add(errTable)
                        Else
                            theFileUploadForm.lstValidationError.Items.Add("PAN number entered is invalid in Row" & iline)
                        End If
                        iErrorRow = iErrorRow + 1
                    End If
                End If
                If UBound(strField) >= 17 Then
                    ' This "non-blank or add mode" test means that in add mode a blank ClientType
                    ' fails the list check below, while in modification mode a blank value is
                    ' skipped.
                    If Trim(strField(17)) <> "" Or ModifyType <> "Modify" Then 'BPPlusClientType
                        ' The blank test is trimmed, but this comparison is not. " NRI" therefore
                        ' fails in add mode, and "   " in modification mode trims to blank and is
                        ' skipped.
                        If strField(17) <> "NRI" And strField(17) <> "NI" And strField(17) <> "I" And strField(17) <> "FN" Then
                            If boolChk = True Then
                                errTable = ErrorTable.NewRow
                                errTable("ErrorRows") = "1 | ClientType to be set to NRI/NI/I/FN in Row" & iline & " | " & strField(0)
                                ErrorTable.Rows.Add(errTable)
                            Else
                                theFileUploadForm.lstValidationError.Items.Add("ClientType to be set to NRI/NI/I/FN in Row" & iline)
                            End If
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
                If UBound(strField) >= 18 Then
                    If UBound(strField) >= 18 Then
                        ' Bank account number 1 is width-checked only when non-blank, with a limit
                        ' of 20.
                        If Trim(strField(18)) <> "" Then CheckWidth(strField(18), 20, "BankAccountNumber", iline, boolChk)
                    End If
                End If
                If UBound(strField) >= 22 Then
                    If Trim(strField(22)) <> "" Or ModifyType <> "Modify" Then
                        ' ClientStatus follows the same pattern as ClientType: a blank value is
                        ' rejected in add mode and skipped in modification mode. The allowed
                        ' values are exactly A, D, S or Q.
                        If strField(22) <> "A" And strField(22) <> "D" And strField(22) <> "S" And strField(22) <> "Q" Then
                            If boolChk = True Then
                                errTable = ErrorTable.NewRow
                                errTable("ErrorRows") = "1 | ClientStatus to be set to A/D/S/Q in Row" & iline & " | " & strField(0)
                                ErrorTable.Rows.Add(errTable)
                            Else
                                theFileUploadForm.lstValidationError.Items.Add("ClientStatus to be set to A/D/S/Q in Row" & iline)
                            End If
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
                If UBound(strField) >= 24 Then
                    ' Role Name is tested untrimmed, so a value of spaces passes. This message
                    ' always goes to the list box, even when boolChk is True.
                    If strField(24) = "" And ModifyType <> "Modify" Then
                        theFileUploadForm.lstValidationError.Items.Add("Role Name cannot be blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
                If UBound(strField) >= 25 Then
                    If Trim(strField(25)) <> "" Or ModifyType <> "Modify" Then 'OfflineClientType
                        ' The four OfflineClientType values must match exactly, including case and
                        ' hyphens, so "online-sqroff" fails.
                        If strField(25) <> "Online-Sqroff" And strField(25) <> "Offline-Sqroff" And strField(25) <> "Online-NonSqroff" And strField(25) <> "Offline-NonSqroff" Then
                            If boolChk = True Then
                                errTable = ErrorTable.NewRow
                                errTable("ErrorRows") = "1 | ClientType-2 to be set to Online-Sqroff/Offline-Sqroff/Online-NonSqroff/Offline-NonSqroff in Row" & iline & " | " & strField(0)
                                ErrorTable.Rows.Add(errTable)
                            Else
                                theFileUploadForm.lstValidationError.Items.Add("ClientType-2 to be set to Online-Sqroff/Offline-Sqroff/Online-NonSqroff/Offline-NonSqroff in Row" & iline)
                            End If
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
                If UBound(strField) >= 26 Then
                    If Trim(strField(26)) <> "" Or ModifyType <> "Modify" Then
                        ' User Access Type may hold several comma-separated values. In add mode a
                        ' blank field splits to one empty element and fails the single-value test.
                        ClientType11_13 = Split(strField(26), ",")
                        ' A single element is compared as the whole field. Several elements are
                        ' checked one by one in the loop below.
                        If UBound(ClientType11_13) = 0 Then
                            If strField(26) <> "TWS" And strField(26) <> "WEB" And strField(26) <> "WEBS" And strField(26) <> "WEBE" And strField(26) <> "MOB" And strField(26) <> "COMAPI" And strField(26) <> "AMB" And strField(26) <> "XMLAPI" And strField(26) <> "JAPI" And strField(26) <> "COMAPIA" Then
                                If boolChk = True Then
                                    errTable = ErrorTable.NewRow
                                    errTable("ErrorRows") = "1 | User Access Type to be set to TWS,WEB,WEBS,WEBE,MOB,COMAPI,AMB,XMLAPI,JAPI,COMAPIA in Row" & iline & " | " & strField(0)
                                    ErrorTable.Rows.Add(errTable)
                                Else
                                    theFileUploadForm.lstValidationError.Items.Add("User Access Type to be set to TWS,WEB,WEBS,WEBE,MOB,COMAPI,AMB,XMLAPI,JAPI,COMAPIA in Row" & iline)
                                End If
                                iErrorRow = iErrorRow + 1
                            End If
                        Else
                            ' The loop stops at the first bad element, so a field counts at most
                            ' one error. "TWS,WEB" passes, "TWS,XYZ,ABC" adds 1, and "TWS, WEB"
                            ' fails because the elements are not trimmed.
                            For iPos = 0 To UBound(ClientType11_13)
                                If ClientType11_13(iPos) <> "TWS" And ClientType11_13(iPos) <> "WEB" And ClientType11_13(iPos) <> "WEBS" And ClientType11_13(iPos) <> "WEBE" And ClientType11_13(iPos) <> "MOB" And ClientType11_13(iPos) <> "COMAPI" And ClientType11_13(iPos) <> "AMB" And ClientType11_13(iPos) <> "XMLAPI" And ClientType11_13(iPos) <> "JAPI" And ClientType11_13(iPos) <> "COMAPIA" Then
                                    If boolChk = True Then
                                        errTable = ErrorTable.NewRow
                                        errTable("ErrorRows") = "1 | User Access Type to be set to TWS,WEB,WEBS,WEBE,MOB,COMAPI,AMB,XMLAPI,JAPI,COMAPIA in Row" & iline & " | " & strField(0)
                                        ErrorTable.Rows.Add(errTable)
                                    Else
                                        ' In list mode during modification, a bad multi-value
                                        ' access type adds no message, but iErrorRow is still
                                        ' incremented and the row is still reported at the end.
                                        If ModifyType <> "Modify" Then theFileUploadForm.lstValidationError.Items.Add("User Access Type to be set to TWS,WEB,WEBS,WEBE,MOB,COMAPI,AMB,XMLAPI,JAPI,COMAPIA in Row" & iline)
                                    End If
                                    iErrorRow = iErrorRow + 1
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                End If
                If UBound(strField) >= 27 Then
                    If Trim(strField(27)) <> "" Then
                        ' IsNumeric accepts forms such as "1.5" or " 3 ", so this only rejects
                        ' text that cannot be read as a number.
                        If Not IsNumeric(strField(27)) Then
                            theFileUploadForm.lstValidationError.Items.Add("Market-Watch Count to be Numeric in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
                If UBound(strField) >= 28 Then
                    If Trim(strField(28)) <> "" Then
                        If Not IsNumeric(strField(28)) Then
                            theFileUploadForm.lstValidationError.Items.Add("Market-Watch Scrip Count to be Numeric in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
                If UBound(strField) >= 29 Then CheckWidth(strField(29), 20, "DP Account Type", iline, boolChk)
                If UBound(strField) >= 30 Then
                    If Trim(strField(30)) <> "" Then  'Depository
                        If strField(30) <> "NSDL" And strField(30) <> "CDSL" Then
                            theFileUploadForm.lstValidationError.Items.Add("Depository to be set to NSDL/CDSL in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
                If UBound(strField) >= 31 Then
                    If strField(31) <> "" Then   'View/Trade
                        ' User Rights must be exactly lowercase "view" or "all". The blank test is
                        ' untrimmed, so a value of spaces reaches this comparison and fails.
                        If strField(31) <> "view" And strField(31) <> "all" Then
                            theFileUploadForm.lstValidationError.Items.Add("User Rights to be view\all in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
                If UBound(strField) >= 33 Then  'Products Enabled
                    If Trim(strField(33)) <> "" Then
                        ClientType11_13 = Split(strField(33), ",")
                        For iPos = 0 To UBound(ClientType11_13)
                            ' Array.BinarySearch needs ProductList sorted under the default
                            ' comparer. A negative result means not found, and the first unknown
                            ' product ends the loop with a single error.
                            iRet = Array.BinarySearch(ProductList, ClientType11_13(iPos))
                            If iRet < 0 Then
                                theFileUploadForm.lstValidationError.Items.Add("Product Enabled to be " & strProductList & " in Row" & iline)
                                iErrorRow = iErrorRow + 1
                                Exit For
                            End If
                        Next
                    End If
                End If
                If UBound(strField) >= 34 Then
                    If Trim(strField(34)) <> "" Then CheckWidth(strField(34), 20, "Bank Account Number-2", iline, boolChk) 'ClientBankAccountNo_2
                End If

                If UBound(strField) >= 37 Then 'BankAccountNumber-3
                    If Trim(strField(37)) <> "" Then CheckWidth(strField(37), 20, "Bank Account Number-3", iline, boolChk)
                End If
                ' Fields 41 and 42 pass False instead of boolChk, so CheckWidth gets the list-mode
                ' flag for them even during a boolChk run.
                If UBound(strField) >= 41 Then CheckWidth(strField(41), 40, "Branch Name", iline, False) 'BankBranch
                If UBound(strField) >= 42 Then CheckWidth(strField(42), 40, "Customer Id ", iline, False) 'CustomerCode
                If UBound(strField) >= 43 Then  'Gender
                    If Trim(strField(43)) <> "" Then
                        If strField(43) <> "M" And strField(43) <> "F" Then
                            theFileUploadForm.lstValidationError.Items.Add("Gender to be set to M/F (MALE/FEMALE) in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
                If UBound(strField) >= 44 Then  'Occupation
                    If Trim(strField(44)) <> "" Then
                        ' Val reads the leading number, so "3abc" gives 3 and passes, "2.5" passes
                        ' because only the range is tested, and "x" gives 0 and fails.
                        If (Val(strField(44)) >= 1 And Val(strField(44)) <= 8) = False Then
                            theFileUploadForm.lstValidationError.Items.Add("Occupation to be set to 1 - Business,2 - Services,3 - Professional,4 - Agriculture,5 - Retired,6 - Housewife,7 - Student,8 - Others in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
                If UBound(strField) >= 45 Then  'TaxStatus
                    If Trim(strField(45)) <> "" Then
                        ' Tax Status uses the same Val range test with bounds 1 to 6. For example,
                        ' "7" and "0" fail.
                        If (Val(strField(45)) >= 1 And Val(strField(45)) <= 6) = False Then
                            theFileUploadForm.lstValidationError.Items.Add("Tax Status to be set to 1 - Individual,2 - On behalf of minor,3 - HUF,4 - Corporate,5 - NRE, 6 - NRO in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
                If UBound(strField) >= 46 Then  'KYC
                    If Trim(strField(46)) <> "" Then
                        ' The KYC flag must be exactly uppercase Y or N, while blank is accepted
                        ' in both modes.
                        If strField(46) <> "Y" And strField(46) <> "N" Then
                            theFileUploadForm.lstValidationError.Items.Add("KYC Compliant to be set to Y/N (YES/NO) in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
                If UBound(strField) >= 48 Then  'MasterComplianceDetails.FSTCC
                    If Trim(strField(48)) <> "" Then

                    End If
                End If
                If UBound(strField) >= 50 Then  'PreferredPayment
                    If Trim(strField(50)) <> "" Then
                        ' The payment mechanism uses the same Val test with bounds 1 to 5.
                        If (Val(strField(50)) >= 1 And Val(strField(50)) <= 5) = False Then
                            theFileUploadForm.lstValidationError.Items.Add("Preferred Div / Redemption Payment Mechanism to be set to 1 - Cheque,2 - Direct credit,3 - ECS,4 -  NEFT,5 - RTGS in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
                If UBound(strField) >= 55 Then  'StatementCommMode
                    If Trim(strField(55)) <> "" Then
                        ' The statement mode must be exactly PHYSICAL or EMAIL in uppercase. A
                        ' blank value is accepted.
                        If strField(55) <> "PHYSICAL" And strField(55) <> "EMAIL" Then
                            theFileUploadForm.lstValidationError.Items.Add("Statement Communication Mode to be set to PHYSICAL/EMAIL in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
                If UBound(strField) >= 56 Then  'StatementMobNo
                    ' The statement mobile number is width-checked with limit 30, and like fields
                    ' 41 and 42 it passes False for the mode flag.
                    If Trim(strField(56)) <> "" Then CheckWidth(strField(56), 30, "Cell No.", iline, False)
                End If
                ' The two reset flags in fields 59 and 60 are examined only in modification mode.
                ' In add mode those positions are not validated at all.
                If ModifyType = "Modify" Then
                    If UBound(strField) >= 59 Then  'PasswordReset
                        If Trim(strField(59)) <> "" Then
                            ' The only accepted non-blank reset value is "Y". "N" counts as an
                            ' error rather than meaning no reset.
                            If strField(59) <> "Y" Then
                                theFileUploadForm.lstValidationError.Items.Add("To Auto Password reset, set to Y in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If
                    If UBound(strField) >= 60 Then  'PasswordReset
                        If Trim(strField(60)) <> "" Then
                            If strField(60) <> "Y" Then
                                theFileUploadForm.lstValidationError.Items.Add("To Auto Transaction Password reset set to Y in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If
                End If

                If UBound(strField) >= 80 Then
                    If Trim(strField(80)) <> "" Then
                        ' The 2FA enable flag accepts Y or N. The reset-answer flag below accepts
                        ' only Y.
                        If strField(80) <> "Y" And strField(80) <> "N" Then
                            theFileUploadForm.lstValidationError.Items.Add("Indicator to Enable 2FA to be set to Y/N in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If

                If UBound(strField) >= 81 Then
                    If Trim(strField(81)) <> "" Then
                        If strField(81) <> "Y" Then
                            theFileUploadForm.lstValidationError.Items.Add("Reset answer Flag(2FA) to be set to Y in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If

                ' This block is checked only when the row reaches field 84. Shorter rows skip
                ' these checks.
                If UBound(strField) >= 84 Then
                    ' The three notification fields are validated only when all three are
                    ' non-blank. If any one is blank, none of them is checked.
                    If Trim(strField(82)) <> "" AndAlso Trim(strField(83)) <> "" AndAlso Trim(strField(84)) <> "" Then
                        ClientType11_13 = Split(strField(82), ",")
                        ' Unlike the access type and product loops, this loop has no Exit For, so
                        ' each bad event adds one error. For example, "fill,foo,bar" adds 2.
                        For iPos = 0 To UBound(ClientType11_13)
                            If ClientType11_13(iPos) <> "status" And ClientType11_13(iPos) <> "fill" And ClientType11_13(iPos) <> "trigger" And ClientType11_13(iPos) <> "cancel" And ClientType11_13(iPos) <> "modify" And ClientType11_13(iPos) <> "stop" And ClientType11_13(iPos) <> "exch cancel" Then
                                theFileUploadForm.lstValidationError.Items.Add("Set events for getting mails to status,fill,trigger,cancel,modify,stop,exch cancel in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        Next
                        ' Field 83 is trimmed before comparison, unlike the event and channel
                        ' elements, which must match exactly.
                        If Trim(strField(83)) <> "H" And Trim(strField(83)) <> "T" And Trim(strField(83)) <> "EOD" Then
                            theFileUploadForm.lstValidationError.Items.Add("Set event frequency to T, H or EOD in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                        ClientType11_13 = Split(strField(84), ",")
                        For iPos = 0 To UBound(ClientType11_13)
                            ' Each channel element must be "mail" or "sms". "mail,sms" passes,
                            ' while "mail, sms" fails on the second element because of the space.
                            If ClientType11_13(iPos) <> "mail" And ClientType11_13(iPos) <> "sms" Then
                                theFileUploadForm.lstValidationError.Items.Add("To get mail or sms or both set mail,sms in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        Next
                    End If
                End If

                If UBound(strField) >= 85 Then
                    If Trim(strField(85)) <> "" Then
                        ' The SOR flag follows the same optional Y/N rule as the 2FA flag.
                        If strField(85) <> "Y" And strField(85) <> "N" Then
                            theFileUploadForm.lstValidationError.Items.Add("Enable SOR to be set to Y/N in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If

                ' iDataRow counts rows that reached the checks, including rows that collected
                ' errors.
                iDataRow = iDataRow + 1
            Else
                ' This branch is reached only in add mode with fewer than 27 fields. strField(0)
                ' exists because the single-element case already exited.
                If boolChk = True Then
                    errTable = ErrorTable.NewRow
                    errTable("ErrorRows") = "1 | No sufficient fields in row " & iline & " | " & strField(0)
                    ErrorTable.Rows.Add(errTable)
                    iErrorRow = iErrorRow + 1
                Else
                    theFileUploadForm.lstValidationError.Items.Add("No sufficient fields in row " & iline)
                    iErrorRow = iErrorRow + 1
                End If
            End If
        End If
        'Update any error record

        If iErrorRow <> 0 Then
            ' In boolChk mode the errors are already in ErrorTable, so the list-box bookkeeping
            ' below is skipped.
            If boolChk = True Then Exit Function
            lValidateErrorCount = lValidateErrorCount + 1
            ' The raw row and a dashed separator follow that row's messages, which groups each
            ' failing row's errors in the list.
            theFileUploadForm.lstValidationError.Items.Add(strRow)
            theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
        End If

        Exit Function
Err_CheckBrokerAriesCodes:
        ' After a runtime error, only the message is shown. A row failing this way is not counted
        ' in lValidateErrorCount and is not echoed to the list.
        MsgBox(Err.Description)
        Exit Function
    End Function
End Module
