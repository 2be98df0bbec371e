' Validates one pipe-delimited account-modify row field by field, checking lengths, allowed codes,
' numeric ranges and cross-field rules. Errors go to the upload form's validation list box, or to
' the ErrorRows column of the module-level ErrorTable when boolChk is True, though several checks
' write to the list box in either mode. The caller passes iErrorRow ByRef and reads it afterwards,
' along with the module counters lValidateErrorCount and iDataRow. Lookups rely on shared module
' state: ArrCategory, ProductList, SegmentList and BrokerCode, which must be filled before the
' first call.
Option Strict Off
Option Explicit On
Imports ADODB
Imports System.Data
Imports System.Data.OleDb
Imports Microsoft.VisualBasic
Imports System.Drawing.Imaging
Imports System.Drawing.Text
Partial Module modGeneral
    ''' <summary>
    ''' No return value is ever assigned. Callers get the outcome through iErrorRow and the module
    ''' counters, not through the function result.
    ''' </summary>
    Public Function CheckAccountModify(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer, Optional ByVal boolChk As Boolean = False)
        ' Any runtime error, such as ErrorTable being Nothing in boolChk mode, jumps to Err1. That
        ' path counts one error but does not append the raw row or the dashed separator.
        On Error GoTo Err1
        If strRow <> "" Then
            ' Fields are addressed by fixed positions, so index n is the (n+1)th pipe-separated
            ' value. "A|B|C" gives UBound 2.
            Dim strSplit() As String = Split(strRow, "|")
            Dim i As Integer = 0
            ' A non-empty row with no '|' is counted as an error row and stops here, before
            ' iErrorRow is reset and before iDataRow is counted.
            If UBound(strSplit) = 0 Then
                MsgBox("Seperator has to be '|'")
                iErrorRow = iErrorRow + 1
                lValidateErrorCount = lValidateErrorCount + 1
                Exit Function
            End If
            ' Resetting here makes iErrorRow count only this row's errors from now on. The
            ' separator failure above instead adds to whatever value the caller passed in.
            iErrorRow = 0
            ' A row with more than 82 fields (UBound above 81) gets this message, but validation
            ' still continues through the remaining checks.
            If UBound(strSplit) > 81 Then
                theFileUploadForm.lstValidationError.Items.Add("No sufficient fields in row " & iline)
                iErrorRow = iErrorRow + 1
            End If
            ' Only an exactly empty AccountId takes the blank branch. A value made of spaces falls
            ' to Case Else and is checked for spaces instead.
            Select Case strSplit(0)
                Case ""
                    If boolChk Then
                        Dim NewRow As DataRow = ErrorTable.NewRow()
                        NewRow("ErrorRows") = "AccountId field blank in Row" & iline
                        ErrorTable.Rows.Add(NewRow)
                    Else
                        theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row" & iline)
                        If CheckSpace(Trim(strSplit(0))) = True Then
                            theFileUploadForm.lstValidationError.Items.Add("AccountId cannot have space in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                    ' A blank AccountId counts as one error in both reporting modes, in addition
                    ' to any space error counted inside the branch.
                    iErrorRow = iErrorRow + 1
                Case Else
                    If CheckSpace(Trim(strSplit(0))) = True Then
                        theFileUploadForm.lstValidationError.Items.Add("AccountId cannot have space in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
            End Select
            ' Every field check is guarded by UBound, so a short row silently skips its trailing
            ' fields instead of raising an index error.
            If UBound(strSplit) >= 1 Then
                ' Any result from CheckWidth is discarded here, so width failures do not raise
                ' iErrorRow through this function. boolChk is passed so it can choose its own
                ' output.
                CheckWidth(Trim(strSplit(1)) & "", 150, "AccountName", iline, boolChk)
            End If
            If UBound(strSplit) >= 5 Then
                CheckWidth(strSplit(5) & "", 50, "EmailID", iline, boolChk)
            End If
            If UBound(strSplit) >= 5 Then
                ' An empty e-mail is allowed. A non-empty one is trimmed before EmailAddrChk, and
                ' failures always go to the list box, even when boolChk is True.
                Select Case strSplit(5)
                    Case ""
                    Case Else
                        If EmailAddrChk(Trim(strSplit(5))) = False Then
                            theFileUploadForm.lstValidationError.Items.Add("E-mail id entered is invalid in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                End Select
            End If
            If UBound(strSplit) >= 7 Then
                CheckWidth(strSplit(7) & "", 200, "Office Address", iline, boolChk)
            End If
            If UBound(strSplit) >= 8 Then
                CheckWidth(strSplit(8) & "", 30, "OfficePhoneNo", iline, boolChk)
            End If
            If UBound(strSplit) >= 9 Then
                CheckWidth(strSplit(9) & "", 30, "ResidentPhoneNo", iline, boolChk)
            End If
            If UBound(strSplit) >= 10 Then
                CheckWidth(strSplit(10) & "", 21, "FamilyID", iline, boolChk)
            End If
            If UBound(strSplit) >= 15 Then
                Select Case Trim(strSplit(15))
                    Case ""
                    Case Else
                        ' Emptiness is tested on the trimmed value, but PAN_validation receives
                        ' the untrimmed field, so surrounding spaces reach the validator.
                        If PAN_validation(strSplit(15)) = False Then
                            theFileUploadForm.lstValidationError.Items.Add("PAN number entered is invalid in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                End Select
            End If
            If UBound(strSplit) >= 16 Then
                Select Case Trim(strSplit(16))
                    Case ""
                    Case Else
                        ' The comparison uses the untrimmed field, so " NRI" passes the emptiness
                        ' test above and then fails here as an unknown ClientType.
                        Select Case strSplit(16)
                            Case "NRI"
                            Case "NI"
                            Case "I"
                            Case "FN"
                            Case "NDPMS"
                            Case "PMS"
                            Case "Non Individual"
                            Case Else
                                If boolChk Then
                                    Dim NewRow As DataRow = ErrorTable.NewRow()
                                    NewRow("ErrorRows") = "ClientType to be set to NRI/NI/I/FN/NDPMS/PMS/Non Individual in Row" & iline
                                    ErrorTable.Rows.Add(NewRow)
                                Else
                                    theFileUploadForm.lstValidationError.Items.Add("ClientType to be set to NRI/NI/I/FN/NDPMS/PMS/Non Individual in Row" & iline)
                                End If
                                iErrorRow = iErrorRow + 1
                        End Select
                End Select
            End If
            ' a and b receive Array.BinarySearch results for the product and segment checks below,
            ' where a negative value means the item was not found.
            Dim a, b As Integer
            If UBound(strSplit) >= 17 Then
                CheckWidth(strSplit(17) & "", 20, "BankAccountNumber", iline, boolChk)
            End If
            If UBound(strSplit) >= 18 Then
                Select Case Trim(strSplit(18))
                    Case ""
                    Case Else
                        ' A non-empty payment code in field 18 requires a mechanism in field 52
                        ' from 1 to 5. Val("7") = 7 and Val("abc") = 0 both fail, and a row
                        ' shorter than 53 fields also fails.
                        If UBound(strSplit) >= 52 AndAlso Trim(strSplit(52)) <> "" Then
                            If Val(strSplit(52)) < 1 Or Val(strSplit(52)) > 5 Then
                                theFileUploadForm.lstValidationError.Items.Add("Preferred Div / Redemption Payment Mechanism to be set to 1 - Cheque,2 - Direct credit,3 - ECS,4 -  NEFT,5 - RTGS in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        Else
                            theFileUploadForm.lstValidationError.Items.Add("Preferred Div / Redemption Payment Mechanism to be set to 1 - Cheque,2 - Direct credit,3 - ECS,4 -  NEFT,5 - RTGS in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                End Select
            End If
            If UBound(strSplit) >= 21 Then
                Select Case Trim(strSplit(21))
                    Case ""
                    Case Else
                        Select Case strSplit(21)
                            Case "A"
                            Case "D"
                            Case "S"
                            Case "Q"
                            Case Else
                                If boolChk Then
                                    Dim NewRow As DataRow = ErrorTable.NewRow()
                                    NewRow("ErrorRows") = "ClientStatus to be set to A/D/S/Q in Row" & iline
                                    ErrorTable.Rows.Add(NewRow)
                                Else
                                    theFileUploadForm.lstValidationError.Items.Add("ClientStatus to be set to A/D/S/Q in Row" & iline)
                                End If
                                iErrorRow = iErrorRow + 1
                        End Select
                End Select
            End If
            If UBound(strSplit) >= 22 Then
                ' Emptiness is tested on the untrimmed field here, so a category of only spaces is
                ' looked up as an empty string after Trim.
                Select Case strSplit(22)
                    Case ""
                    Case Else
                        ' With the post-fix option checked, the lookup key gets the broker code
                        ' appended. Category "GOLD" with BrokerCode "B1" is searched as "GOLD-B1".
                        If theFileUploadForm.chkPostFixBroker.Checked Then
                            If ArrCategory.Contains(Trim(strSplit(22)) & "-" & BrokerCode) = False Then
                                theFileUploadForm.lstValidationError.Items.Add(Trim(strSplit(22)) & "-" & BrokerCode & " Category doesn't exist. Category is Case Sensitive. , Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        Else
                            If ArrCategory.Contains(Trim(strSplit(22))) = False Then
                                theFileUploadForm.lstValidationError.Items.Add(Trim(strSplit(22)) & " Category doesn't exist. Category is Case Sensitive. , Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                End Select
            End If
            If UBound(strSplit) >= 24 Then
                Select Case Trim(strSplit(24))
                    Case ""
                    Case Else
                        ' Only the four exact spellings are accepted, untrimmed and with the same
                        ' hyphenation, so "Online-SqrOff" is rejected.
                        Select Case strSplit(24)
                            Case "Online-Sqroff"
                            Case "Offline-Sqroff"
                            Case "Online-NonSqroff"
                            Case "Offline-NonSqroff"
                            Case Else
                                If boolChk Then
                                    Dim NewRow As DataRow = ErrorTable.NewRow()
                                    NewRow("ErrorRows") = "ClientType-2 to be set to Online-Sqroff/Offline-Sqroff/Online-NonSqroff/Offline-NonSqroff in Row" & iline
                                    ErrorTable.Rows.Add(NewRow)
                                Else
                                    theFileUploadForm.lstValidationError.Items.Add("ClientType-2 to be set to Online-Sqroff/Offline-Sqroff/Online-NonSqroff/Offline-NonSqroff in Row" & iline)
                                End If
                                iErrorRow = iErrorRow + 1
                        End Select
                End Select
            End If
            If UBound(strSplit) >= 25 Then
                CheckWidth(strSplit(25) & "", 20, "DP Account Type", iline, boolChk)
            End If
            If UBound(strSplit) >= 26 Then
                Select Case Trim(strSplit(26))
                    Case ""
                    Case Else
                        ' The depository check ignores boolChk and always reports to the list box.
                        Select Case strSplit(26)
                            Case "NSDL"
                            Case "CDSL"
                            Case Else
                                theFileUploadForm.lstValidationError.Items.Add("Depository to be set to NSDL/CDSL in Row" & iline)
                                iErrorRow = iErrorRow + 1
                        End Select
                End Select
            End If
            If UBound(strSplit) >= 34 Then
                Select Case Trim(strSplit(34))
                    Case ""
                    Case Else
                        ' Items are split on commas without trimming, so "A, B" looks up " B".
                        ' Array.BinarySearch gives correct answers only if ProductList is sorted
                        ' with the default comparer.
                        Dim ProdSplit() As String = Split(strSplit(34), ",")
                        For i = 0 To UBound(ProdSplit)
                            a = Array.BinarySearch(ProductList, ProdSplit(i))
                            If a < 0 Then
                                theFileUploadForm.lstValidationError.Items.Add("Product Enabled to be " & strProductList & " in Row" & iline)
                                iErrorRow = iErrorRow + 1
                                ' Only the first unknown product is reported. A field with three
                                ' bad items still adds one error.
                                Exit For
                            End If
                        Next
                End Select
            End If
            If UBound(strSplit) >= 35 Then
                Select Case Trim(strSplit(35))
                    Case ""
                    Case Else
                        Dim SegSplit() As String = Split(strSplit(35), ",")
                        For i = 0 To UBound(SegSplit)
                            ' As with products, SegmentList must be sorted for BinarySearch, and
                            ' items are not trimmed.
                            b = Array.BinarySearch(SegmentList, SegSplit(i))
                            If b < 0 Then
                                theFileUploadForm.lstValidationError.Items.Add("Segments Enabled to be " & strSegmentList & " in Row" & iline)
                                iErrorRow = iErrorRow + 1
                                ' As with products, only the first unknown segment is reported, so
                                ' a field with several bad items still adds one error.
                                Exit For
                            End If
                        Next
                End Select
            End If
            If UBound(strSplit) >= 37 Then
                Select Case Trim(strSplit(37))
                    Case ""
                    Case Else
                        ' The converter returns the literal string "False" on failure, and the
                        ' array element is overwritten with its result. strRow, which is appended
                        ' later, keeps the original text.
                        strSplit(37) = convert_to_MMddyyyy_validate(strSplit(37))
                        If strSplit(37) = "False" Then
                            theFileUploadForm.lstValidationError.Items.Add("DOB to be in format dd/MM/yyyy in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                End Select
            End If
            If UBound(strSplit) >= 38 Then
                Select Case Trim(strSplit(38))
                    Case ""
                    Case Else
                        ' The Exchange AccountId width is checked only when the field is non-empty
                        ' after trimming. An empty field is never passed to CheckWidth.
                        CheckWidth(strSplit(38) & "", 20, " Exchange AccountId", iline, boolChk)
                End Select
            End If
            If UBound(strSplit) >= 39 Then
                Select Case Trim(strSplit(39))
                    Case ""
                    Case Else
                        ' Y and N are matched exactly on the untrimmed field, so lowercase "y" or
                        ' " Y" is rejected.
                        Select Case strSplit(39)
                            Case "Y" 'true
                            Case "N" 'false
                            Case Else
                                theFileUploadForm.lstValidationError.Items.Add("Enable SOR to be set to Y/N in Row " & iline)
                                iErrorRow = iErrorRow + 1
                        End Select
                End Select
            End If
            If UBound(strSplit) >= 42 Then
                ' Fields 40 to 42 are validated only as a set. If any one of them is blank, none
                ' of the three is checked.
                If Trim(strSplit(40)) <> "" AndAlso Trim(strSplit(41)) <> "" AndAlso Trim(strSplit(42)) <> "" Then
                    Dim EventSplit() As String = Split(strSplit(40), ",")
                    Dim k As Integer
                    ' There is no Exit For here, so each bad event adds its own error.
                    ' "fill,foo,bar" adds two errors and two identical messages.
                    For k = 0 To UBound(EventSplit)
                        If EventSplit(k) <> "status" And EventSplit(k) <> "fill" And EventSplit(k) <> "trigger" And EventSplit(k) <> "cancel" And EventSplit(k) <> "modify" And EventSplit(k) <> "stop" And EventSplit(k) <> "exch cancel" Then
                            theFileUploadForm.lstValidationError.Items.Add("Set events for getting mails to status,fill,trigger,cancel,modify,stop,exch cancel in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    Next
                    ' The frequency is trimmed before comparison, unlike the comma-split event and
                    ' channel items.
                    If Trim(strSplit(41)) <> "H" And Trim(strSplit(41)) <> "T" And Trim(strSplit(41)) <> "EOD" Then
                        theFileUploadForm.lstValidationError.Items.Add("Set event frequency to T, H or EOD in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                    EventSplit = Split(strSplit(42), ",")
                    ' Each channel item must be exactly "mail" or "sms". "mail, sms" fails on "
                    ' sms" because items are not trimmed.
                    For k = 0 To UBound(EventSplit)
                        If EventSplit(k) <> "mail" And EventSplit(k) <> "sms" Then
                            theFileUploadForm.lstValidationError.Items.Add("To get mail or sms or both set mail,sms in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    Next
                End If
            End If
            If UBound(strSplit) >= 52 Then
                Select Case Trim(strSplit(52))
                    Case ""
                    Case Else
                        ' This is the reverse of the field-18 check. Mechanisms 3, 4 and 5 require
                        ' a code in field 18, while 1 and 2 do not. Indexing field 18 is in range
                        ' because UBound is at least 52 here.
                        If Trim(strSplit(52)) = "3" Or Trim(strSplit(52)) = "4" Or Trim(strSplit(52)) = "5" Then
                            If Trim(strSplit(18)) = "" Then
                                theFileUploadForm.lstValidationError.Items.Add("Enter the Code for the Payment Mechanism selected in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                End Select
            End If
            If UBound(strSplit) >= 53 Then
                Select Case Trim(strSplit(53))
                    Case ""
                    Case Else
                        ' IsNumeric accepts forms such as "1e3" or " 12 ", so field 53 is only
                        ' checked for being parseable as a number, not for a range.
                        If IsNumeric(strSplit(53)) = False Then

                            theFileUploadForm.lstValidationError.Items.Add("Exposure Limit to be Numeric in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                End Select
            End If
            If UBound(strSplit) >= 54 Then
                Select Case Trim(strSplit(54))
                    Case ""
                    Case Else
                        ' Field 54 is checked for being numeric only, with no range.
                        If IsNumeric(strSplit(54)) = False Then

                            theFileUploadForm.lstValidationError.Items.Add("Turnover Limit to be Numeric in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                End Select
            End If
            If UBound(strSplit) >= 55 Then
                Select Case Trim(strSplit(55))
                    Case ""
                    Case Else
                        ' Field 55 is checked for being numeric only, with no range.
                        If IsNumeric(strSplit(55)) = False Then
                            theFileUploadForm.lstValidationError.Items.Add("Gross Exposure Derivative Limit to be Numeric in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                End Select
            End If
            If UBound(strSplit) >= 71 Then
                Select Case Trim(strSplit(71))
                    Case ""
                    Case Else
                        Dim PayGwSplit() As String = Split(strSplit(71), ",")
                        Dim k As Integer
                        For k = 0 To UBound(PayGwSplit)
                            ' "-1" is accepted alongside the four mode codes. Each invalid item
                            ' adds one error, because the loop does not exit early.
                            If PayGwSplit(k) <> "LN" And PayGwSplit(k) <> "UL" And PayGwSplit(k) <> "FT" And PayGwSplit(k) <> "FW" And PayGwSplit(k) <> "-1" Then
                                theFileUploadForm.lstValidationError.Items.Add("Payment Gateway Mode can be LN (Lein), UL(Unlein), FT(Fund Transfer), FW(Fund withdrawal), seperated by comma in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        Next
                End Select
            End If
            If UBound(strSplit) >= 72 Then
                Select Case Trim(strSplit(72))
                    Case ""
                    Case Else
                        Dim arrUPI() As String = Split(strSplit(72), ",")
                        ' UBound above 3 means five or more entries. "a,b,c,d,e" splits to UBound
                        ' 4 and is flagged, while four entries pass.
                        If UBound(arrUPI) > 3 Then
                            theFileUploadForm.lstValidationError.Items.Add("Only four UPI ids can be entered comma seperated in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                End Select
            End If
            If UBound(strSplit) >= 74 Then
                Select Case Trim(strSplit(74))
                    Case ""
                    Case Else
                        ' Val accepts 1 to 15 and also fractional values in that range. "16" and
                        ' non-numeric text (Val = 0) are both rejected.
                        If Val(strSplit(74)) < 1 Or Val(strSplit(74)) > 15 Then
                            theFileUploadForm.lstValidationError.Items.Add("Tax Status to be set to 1 - Individual,2 - On behalf of minor,3 - HUF,4 - Corporate,5 - NRE,6 - NRO,7 - Limited Liability Partnership,8- AOP,9-Public Limited Company,10- Private Limited Company,11 -Partnership Firm,12 -Body Corporate,13 - Person of Indian Origin,14 – Trust,15 - Society in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                End Select
            End If
            ' iDataRow counts every row that passed the separator check, whether or not it had
            ' errors.
            iDataRow = iDataRow + 1
        Else
            ' An empty row is reported as having insufficient fields and counts as one error.
            If boolChk Then
                Dim NewRow As DataRow = ErrorTable.NewRow()
                NewRow("ErrorRows") = "No sufficient fields in row " & iline
                ErrorTable.Rows.Add(NewRow)
                iErrorRow = iErrorRow + 1
            Else
                theFileUploadForm.lstValidationError.Items.Add("No sufficient fields in row " & iline)
                iErrorRow = iErrorRow + 1
            End If
        End If
        ' Any counted error appends the raw row and a dashed separator so the messages above can
        ' be matched to their source line.
        If iErrorRow <> 0 Then
            If boolChk Then
                Dim NewRow As DataRow = ErrorTable.NewRow()
                NewRow("ErrorRows") = strRow
                ErrorTable.Rows.Add(NewRow)
                NewRow = ErrorTable.NewRow()
                NewRow("ErrorRows") = "------------------------------------------"
                ErrorTable.Rows.Add(NewRow)
            Else
                ' lValidateErrorCount increases here only in list-box mode. In ErrorTable mode,
                ' rows with errors do not change it on this path.
                lValidateErrorCount = lValidateErrorCount + 1
                theFileUploadForm.lstValidationError.Items.Add(strRow)
                theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
            End If
        End If
        Exit Function
Err1:
        ' The error handler shows the runtime error text and counts the row once in both counters
        ' before the function ends.
        MsgBox(Err.Description)
        iErrorRow = iErrorRow + 1
        lValidateErrorCount = lValidateErrorCount + 1
    End Function

End Module
