' Checks the rows of an account upload file, one row per call, before they are used.
' CheckAccountAdd splits a row on "|", requires 25 to 75 fields, and tests each position for
' blanks, allowed codes, widths, list membership and cross-field rules. Each failure adds a
' message to theFileUploadForm.lstValidationError and adds one to the ByRef iErrorRow. If a row
' has errors, the row text and a dashed line follow its messages, and lValidateErrorCount grows by
' one per row, not per message. CheckClientsInActiveEntityList does the same for files with one
' account id per line. Both read module state such as ArrCategory, ProductList, SegmentList and
' BrokerCode but do not set it.
Option Strict Off
Option Explicit On

Imports System.Math

Partial Module modGeneral


    ''' <summary>
    ''' iline is only used in messages. iErrorRow is ByRef so the caller can see how many problems
    ''' this row produced. boolChk is not read in this function.
    ''' </summary>
    Public Function CheckAccountAdd(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer, Optional ByVal boolChk As Boolean = False)

        'Investor,client,family

        On Error GoTo PROC_ERR
        Dim strInstructions() As String

        ' An empty row skips every check and does not reset iErrorRow, so the final dump depends
        ' on the value the caller passed in.
        If strRow <> "" Then

            strInstructions = Split(strRow, "|")

            ' UBound 0 means the row has no "|". The function counts the error and leaves without
            ' listing the row.
            If UBound(strInstructions) = 0 Then
                MsgBox("Seperator has to be '|'")
                iErrorRow = iErrorRow + 1
                lValidateErrorCount = lValidateErrorCount + 1
                Exit Function
            End If

            ' UBound 24 to 74 means 25 to 75 fields. Indexes 0 through 24 are therefore read
            ' without guards, and every later index is checked against UBound before use. A row
            ' with 20 or 80 fields goes to the "No sufficient fields" branch.
            If UBound(strInstructions) >= 24 And UBound(strInstructions) <= 74 Then

                ' The count restarts here, so the dump at the end reflects only messages from this
                ' row.
                iErrorRow = 0

                If strInstructions(0) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else
                    ' The result of CheckWidth is not used here, and iErrorRow is not passed to
                    ' it. Width problems therefore do not change this row's count through this
                    ' function.
                    CheckWidth(strInstructions(0), 20, "AccountID", iline, False)

                    ' The blank test uses the raw field, but CheckSpace gets the trimmed id.
                    ' Leading or trailing spaces therefore do not count as a space error.
                    If CheckSpace(Trim(strInstructions(0))) = True Then
                        theFileUploadForm.lstValidationError.Items.Add("AccountId cannot have space in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If

                If strInstructions(1) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("AccountName field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else
                    CheckWidth(strInstructions(1), 150, "AccountName", iline, False)
                End If

                CheckWidth(strInstructions(2), 20, "BranchID", iline, False)
                CheckWidth(strInstructions(5), 50, "EmailID", iline, False)

                ' Width is checked even for an empty e-mail, but the format test runs only when
                ' the field has text.
                If strInstructions(5) <> "" Then
                    If EmailAddrChk(Trim(strInstructions(5))) = False Then
                        theFileUploadForm.lstValidationError.Items.Add("E-mail id entered is invalid in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If

                End If

                CheckWidth(strInstructions(6), 200, "Residence Address", iline, False)
                CheckWidth(strInstructions(7), 200, "Office Address", iline, False)
                CheckWidth(strInstructions(8), 30, "OfficePhoneNo", iline, False)
                CheckWidth(strInstructions(9), 30, "ResidentPhoneNo", iline, False)

                If strInstructions(10) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Family ID field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else
                    CheckWidth(strInstructions(10), 21, "FamilyID", iline, False)
                End If

                If strInstructions(15) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("PAN Number field is blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else
                    If UBound(strInstructions) >= 15 Then
                        If (Trim(strInstructions(15))) <> "" Then
                            If PAN_validation(strInstructions(15)) = False Then
                                theFileUploadForm.lstValidationError.Items.Add("PAN number entered is invalid in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If
                End If

                'Clients type

                If strInstructions(16) <> "NRI" And strInstructions(16) <> "NI" And strInstructions(16) <> "I" And strInstructions(16) <> "FN" And strInstructions(16) <> "NDPMS" And strInstructions(16) <> "PMS" And strInstructions(16) <> "Non Individual" Then
                    theFileUploadForm.lstValidationError.Items.Add("ClientType to be set to NRI/NI/I/FN/NDPMS/PMS/Non Individual in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If

                If Trim(strInstructions(17)) <> "" Then
                    CheckWidth(strInstructions(17), 20, "BankAccountNumber", iline, False)
                End If

                ' Field 18 and field 52 are tied together. Once field 18 has text, field 52 must
                ' exist and its Val must be between 1 and 5. For example, "3" passes, while "7" or
                ' "abc" (Val 0) fail. A row too short to reach index 52 gets the same message.
                If Trim(strInstructions(18)) <> "" Then
                    If UBound(strInstructions) >= 52 AndAlso (Trim(strInstructions(52)) <> "") Then

                        If (Val(strInstructions(52)) >= 1 And Val(strInstructions(52)) <= 5) = False Then
                            theFileUploadForm.lstValidationError.Items.Add("Preferred Div / Redemption Payment Mechanism to be set to 1 - Cheque,2 - Direct credit,3 - ECS,4 -  NEFT,5 - RTGS in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    Else
                        theFileUploadForm.lstValidationError.Items.Add("Preferred Div / Redemption Payment Mechanism to be set to 1 - Cheque,2 - Direct credit,3 - ECS,4 -  NEFT,5 - RTGS in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If

                ' ClientStatus is compared untrimmed, so "A " with a trailing space is rejected.
                If strInstructions(21) <> "A" And strInstructions(21) <> "D" And strInstructions(21) <> "S" And strInstructions(21) <> "Q" Then
                    theFileUploadForm.lstValidationError.Items.Add("ClientStatus to be set to A/D/S/Q in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If

                If strInstructions(22) <> "" Then
                    ' With the checkbox ticked, the category is matched with the broker code
                    ' appended. For example, "Gold" with BrokerCode "B1" is looked up as
                    ' "Gold-B1". Otherwise only the trimmed name is looked up.
                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        If ArrCategory.Contains(Trim(strInstructions(22)) & "-" & BrokerCode) = False Then
                            theFileUploadForm.lstValidationError.Items.Add(Trim(strInstructions(22)) & "-" & BrokerCode & " Category doesn't exist. Category is Case Sensitive. , Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    Else
                        If ArrCategory.Contains(Trim(strInstructions(22))) = False Then
                            theFileUploadForm.lstValidationError.Items.Add(Trim(strInstructions(22)) & " Category doesn't exist. Category is Case Sensitive. , Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If

                'dealer id
                If strInstructions(23) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Dealer/User id field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If

                'ClientType2
                If strInstructions(24) <> "Online-Sqroff" And strInstructions(24) <> "Offline-Sqroff" And strInstructions(24) <> "Online-NonSqroff" And strInstructions(24) <> "Offline-NonSqroff" Then
                    theFileUploadForm.lstValidationError.Items.Add("ClientType-2 to be set to Online-Sqroff/Offline-Sqroff/Online-NonSqroff/Offline-NonSqroff in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If

                If UBound(strInstructions) >= 25 Then
                    CheckWidth(strInstructions(25), 20, "DP Account Type", iline, False)
                End If

                If UBound(strInstructions) >= 26 Then
                    If (Trim(strInstructions(26))) <> "" Then
                        If strInstructions(26) <> "NSDL" And strInstructions(26) <> "CDSL" Then
                            theFileUploadForm.lstValidationError.Items.Add("Depository to be set to NSDL/CDSL in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If

                If UBound(strInstructions) >= 27 Then
                    CheckWidth(strInstructions(27), 20, "Bank Account Number-2", iline, False)
                End If

                If UBound(strInstructions) >= 30 Then
                    CheckWidth(strInstructions(30), 20, "Bank Account Number-3", iline, False)
                End If

                If UBound(strInstructions) >= 34 Then
                    If Trim(strInstructions(34)) <> "" Then
                        Dim strSplitProducts() As String
                        strSplitProducts = Split(strInstructions(34), ",")
                        Dim strProductIndex As Integer
                        For strProductIndex = 0 To UBound(strSplitProducts)
                            ' Array.BinarySearch needs ProductList sorted in its default ordering;
                            ' a negative result means no match. Exit For stops after the first bad
                            ' product, so "EQ,X,Y" with X and Y unknown gives one message.
                            Dim ind As Integer = Array.BinarySearch(ProductList, strSplitProducts(strProductIndex))
                            If ind < 0 Then
                                theFileUploadForm.lstValidationError.Items.Add("Product Enabled to be " & strProductList & " in Row" & iline)
                                iErrorRow = iErrorRow + 1
                                Exit For
                            End If
                        Next
                    End If
                End If


                If UBound(strInstructions) >= 35 Then
                    If (Trim(strInstructions(35))) <> "" Then
                        Dim strSplitSegments() As String
                        strSplitSegments = Split(strInstructions(35), ",")

                        Dim strSegmentIndex As Integer
                        For strSegmentIndex = 0 To UBound(strSplitSegments)
                            ' As with products, SegmentList must be sorted for BinarySearch, and
                            ' only the first unknown segment is reported.
                            Dim ind As Integer = Array.BinarySearch(SegmentList, strSplitSegments(strSegmentIndex))
                            If ind < 0 Then
                                theFileUploadForm.lstValidationError.Items.Add("Segments Enabled to be " & strSegmentList & " in Row" & iline)
                                iErrorRow = iErrorRow + 1
                                Exit For
                            End If
                        Next
                    End If
                End If


                If UBound(strInstructions) >= 37 Then
                    If (Trim(strInstructions(37))) <> "" Then
                        ' The field is replaced in the local array by the converter's result. The
                        ' string "False" is treated as a failed date, so any other result passes.
                        strInstructions(37) = CStr(convert_to_mmddyyyy_validate(strInstructions(37)))
                        If strInstructions(37) = "False" Then
                            theFileUploadForm.lstValidationError.Items.Add("DOB to be in format dd/MM/yyyy in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If

                If UBound(strInstructions) >= 38 Then
                    If (Trim(strInstructions(38))) <> "" Then
                        CheckWidth(strInstructions(38), 20, " Exchange AccountId", iline, False)
                    End If
                End If


                If UBound(strInstructions) >= 39 Then
                    If (Trim(strInstructions(39))) <> "" Then
                        If strInstructions(39) <> "Y" And strInstructions(39) <> "N" Then
                            theFileUploadForm.lstValidationError.Items.Add("Enable SOR to be set to Y/N in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If


                If UBound(strInstructions) >= 42 Then
                    ' The three mail-alert fields are checked only when all three are filled. If
                    ' any one is blank, none of them is checked.
                    If (Trim(strInstructions(40))) <> "" AndAlso (Trim(strInstructions(41))) <> "" AndAlso (Trim(strInstructions(42))) <> "" Then

                        Dim strSplittedValues() As String

                        strSplittedValues = Split(strInstructions(40), ",")
                        Dim strSVIndex As Integer
                        ' Unlike the product and segment loops, this loop reports every bad event.
                        ' Tokens are not trimmed, so "fill, status" fails on " status" and
                        ' "fill,foo,bar" adds two messages.
                        For strSVIndex = 0 To UBound(strSplittedValues)
                            If strSplittedValues(strSVIndex) <> "status" And strSplittedValues(strSVIndex) <> "fill" And strSplittedValues(strSVIndex) <> "trigger" And strSplittedValues(strSVIndex) <> "cancel" And strSplittedValues(strSVIndex) <> "modify" And strSplittedValues(strSVIndex) <> "stop" And strSplittedValues(strSVIndex) <> "exch cancel" Then
                                theFileUploadForm.lstValidationError.Items.Add("Set events for getting mails to status,fill,trigger,cancel,modify,stop,exch cancel in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        Next
                        ' The frequency is trimmed before the compare, so " EOD" passes here even
                        ' though event tokens with spaces fail.
                        If Trim(strInstructions(41)) <> "H" And Trim(strInstructions(41)) <> "T" And Trim(strInstructions(41)) <> "EOD" Then
                            theFileUploadForm.lstValidationError.Items.Add("Set event frequency to T, H or EOD in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                        strSplittedValues = Split(strInstructions(42), ",")
                        For strSVIndex = 0 To UBound(strSplittedValues)
                            If strSplittedValues(strSVIndex) <> "mail" And strSplittedValues(strSVIndex) <> "sms" Then
                                theFileUploadForm.lstValidationError.Items.Add("To get mail or sms or both set mail,sms in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        Next
                    End If
                End If


                If UBound(strInstructions) >= 43 Then
                    CheckWidth(strInstructions(43), 20, "Bank Account Number-4", iline, False)
                End If

                If UBound(strInstructions) >= 46 Then
                    CheckWidth(strInstructions(46), 20, "Bank Account Number-5", iline, False)
                End If

                If UBound(strInstructions) >= 49 Then
                    CheckWidth(strInstructions(49), 20, "Bank Account Number-6", iline, False)
                End If

                ' This is the reverse of the field 18 rule: mechanisms 3, 4 and 5 require field 18
                ' to have text. Mechanisms 1 and 2 do not need it.
                If UBound(strInstructions) >= 52 Then
                    If Trim(strInstructions(52)) <> "" Then
                        If Trim(strInstructions(52)) = "3" Or Trim(strInstructions(52)) = "4" Or Trim(strInstructions(52)) = "5" Then
                            If Trim(strInstructions(18)) = "" Then
                                theFileUploadForm.lstValidationError.Items.Add("Enter the Code for the Payment Mechanism selected in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If
                End If

                If UBound(strInstructions) >= 53 Then
                    If Trim(strInstructions(53)) <> "" Then
                        ' IsNumeric runs only on non-blank values, so an empty limit passes and
                        ' "abc" is reported.
                        If Not IsNumeric(strInstructions(53)) Then
                            theFileUploadForm.lstValidationError.Items.Add("Exposure Limit to be Numeric in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If


                If UBound(strInstructions) >= 54 Then
                    If Trim(strInstructions(54)) <> "" Then
                        If Not IsNumeric(strInstructions(54)) Then
                            theFileUploadForm.lstValidationError.Items.Add("Turnover Limit to be Numeric in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If

                If UBound(strInstructions) >= 55 Then
                    If Trim(strInstructions(55)) <> "" Then
                        If Not IsNumeric(strInstructions(55)) Then
                            theFileUploadForm.lstValidationError.Items.Add("Gross Exposure Derivative Limit to be Numeric in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If

                If UBound(strInstructions) >= 71 Then
                    If Trim(strInstructions(71)) <> "" Then
                        Dim arrAPIMode() As String
                        arrAPIMode = Split(strInstructions(71), ",")
                        Dim itMode As Integer
                        ' Each mode token is compared untrimmed, and every bad token adds its own
                        ' message. For example, "LN,XX,FT" adds one message.
                        For itMode = 0 To UBound(arrAPIMode)
                            If arrAPIMode(itMode) <> "LN" And arrAPIMode(itMode) <> "UL" And arrAPIMode(itMode) <> "FT" And arrAPIMode(itMode) <> "FW" Then
                                theFileUploadForm.lstValidationError.Items.Add("Payment Gateway Mode can be LN (Lein), UL(Unlein), FT(Fund Transfer), FW(Fund withdrawal), seperated by comma in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        Next
                    End If
                End If

                If UBound(strInstructions) >= 72 Then
                    If Trim(strInstructions(72)) <> "" Then
                        Dim arrUPI() As String
                        arrUPI = Split(strInstructions(72), ",")
                        ' UBound greater than 3 means more than four entries. "a,b,c,d" passes and
                        ' a fifth id fails. Empty entries such as "a,,b,c,d" still count toward
                        ' the five.
                        If UBound(arrUPI) > 3 Then
                            theFileUploadForm.lstValidationError.Items.Add("Only four UPI ids can be entered comma seperated in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If

                'Tax status added

                If UBound(strInstructions) >= 74 Then
                    ' The Val range check works like the payment mechanism check. For example,
                    ' "15" passes, while "16" or a non-numeric value (Val 0) fail.
                    If Trim(strInstructions(74)) <> "" Then
                        If (Val(strInstructions(74)) >= 1 And Val(strInstructions(74)) <= 15) = False Then
                            theFileUploadForm.lstValidationError.Items.Add("Tax Status to be set to 1 - Individual,2 - On behalf of minor,3 - HUF,4 - Corporate,5 - NRE,6 - NRO,7 - Limited Liability Partnership,8- AOP,9-Public Limited Company,10- Private Limited Company,11 -Partnership Firm,12 -Body Corporate,13 - Person of Indian Origin,14 – Trust,15 - Society in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If


                ' iDataRow counts every row that passed the field-count test, whether or not it
                ' had errors.
                iDataRow = iDataRow + 1
            Else
                ' A row outside the 25 to 75 field range gets this one message, then falls through
                ' to the row dump below.
                theFileUploadForm.lstValidationError.Items.Add("No sufficient fields in row " & iline)
                iErrorRow = iErrorRow + 1
            End If
        End If

        ' The row text is listed once, after all of its messages, with a separator line so that
        ' rows can be told apart in the list.
        If iErrorRow <> 0 Then
            lValidateErrorCount = lValidateErrorCount + 1
            theFileUploadForm.lstValidationError.Items.Add(strRow)
            theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
        End If

        ' This exit keeps a normal pass from running into the error handler.
        Exit Function
' Any runtime error lands here and shows a message box. The row is then counted as an error
' but not dumped, even if some of its messages were already listed.
PROC_ERR:
        MsgBox(Err.Description)
        iErrorRow = iErrorRow + 1
        lValidateErrorCount = lValidateErrorCount + 1
    End Function


    ''' <summary>
    ''' This check expects each line to hold only an account id. It does not reset iErrorRow, so any
    ''' count the caller passes in also triggers the dump.
    ''' </summary>
    Public Function CheckClientsInActiveEntityList(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        Try
            Dim strInstructions() As String
            If strRow <> "" Then
                Dim str As String
                ' str is assigned but not read afterwards.
                str = strRow
                strInstructions = Split(strRow, "|")

                ' Such a row is counted as an error here; Exit Try skips the dump below.
                If UBound(strInstructions) <> 0 Then
                    ' A message box opens for every such row, and the row is counted without its
                    ' messages or text being listed.
                    MsgBox("ISIN should be row seperated")
                    iErrorRow = iErrorRow + 1
                    lValidateErrorCount = lValidateErrorCount + 1
                    Exit Try
                End If

                ' Since the row has exactly one field, index 0 is the whole line. A line of only
                ' spaces is not blank here and goes on to the width check.
                If strInstructions(0) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else
                    CheckWidth(strInstructions(0), 20, "AccountId", iline, False)
                End If

            End If

            ' This has the same dump rule as CheckAccountAdd: one error per row in
            ' lValidateErrorCount, followed by the row text and a separator.
            If iErrorRow <> 0 Then
                lValidateErrorCount = lValidateErrorCount + 1
                theFileUploadForm.lstValidationError.Items.Add(strRow)
                theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
            End If

        Catch ex As Exception
            ' A runtime error shows its message, and the row is then counted as an error without
            ' being listed.
            MsgBox(ex.Message)
            iErrorRow = iErrorRow + 1
            lValidateErrorCount = lValidateErrorCount + 1
        End Try
    End Function

End Module
