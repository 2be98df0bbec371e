' Validates uploaded bulk-user data before processing: pipe-delimited rows for converting offline
' users to investor clients or dealers, rows for dealer password resets, and AccountId/Target
' SubId pairs already loaded into File_To_DataTable. The first two methods each check one text row
' per call and use the given line number in their messages, while the third walks the whole table
' in one call. Failures are written as messages into theFileUploadForm.lstValidationError, in most
' paths followed by the offending row and a dashed separator. Each failing row adds one to the
' shared lValidateErrorCount, and iDataRow and om_count are module counters the caller can read
' after validation.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic
Imports OmneStreamEngine.clsOSEConnect
Imports OmneVerse.General

Imports System.Net.Sockets
Imports OmneStreamEngine
Imports System.Runtime.InteropServices
Partial Module modGeneral

    ''' <summary>
    ''' Checks one row of 9 to 29 pipe-separated fields and reports every problem it finds, not just
    ''' the first. It returns no value: the outcome is the ByRef iErrorRow count, the list box
    ''' entries and the module counters lValidateErrorCount and iDataRow. One row can produce
    ''' several messages but raises lValidateErrorCount only once, at the end.
    ''' </summary>
    Public Function CheckConvertOfflineToInvestorClient(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        Dim arrRow() As String, arrProLink() As String
        Dim i As Integer, j As Integer, iDRCount As Integer
        Dim dri As DataRow
        Try
            ' An empty row skips every check. iErrorRow is reset to zero only inside the
            ' field-count branch, so for an empty row the value the caller passed in decides
            ' whether the end block counts an error.
            If strRow <> "" Then
                arrRow = Split(strRow, "|")
                ' A row with no "|" stops here with a message box and is counted as an error. It
                ' returns before the error count below.
                If UBound(arrRow) = 0 Then
                    MsgBox("Seperator has to be '|'")
                    iErrorRow = iErrorRow + 1
                    lValidateErrorCount = lValidateErrorCount + 1
                    Exit Function
                End If
                ' UBound is the index of the last field, so 8 to 28 means 9 to 29 fields. For
                ' example "u|n|b|||e|N|r|DEALER" has eight pipes and is accepted, while a row with
                ' 30 fields is rejected as a whole. Indexes 0 to 8 always exist past this point;
                ' each later index is guarded by its own UBound test.
                If UBound(arrRow) >= 8 And UBound(arrRow) <= 28 Then
                    iErrorRow = 0
                    If arrRow(0) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("UserId field blank in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                        ' The number passed to CheckWidth is the field's limit, for example 15 for
                        ' UserID and 150 for UserName; its result is not read here.
                        Call CheckWidth(arrRow(0), 15, "UserID", iline, False)

                        If Not User_validation(arrRow(0)) Then
                            theFileUploadForm.lstValidationError.Items.Add("Special character allowed are _.@- in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                        If CheckSpace(Trim(arrRow(0))) Then
                            theFileUploadForm.lstValidationError.Items.Add("UserId cannot have space in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                    If arrRow(1) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("UserName field blank in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                        Call CheckWidth(arrRow(1), 150, "UserName", iline, False)
                    End If
                    If arrRow(2) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("BranchId field blank in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                        Call CheckWidth(arrRow(2), 20, "BranchID", iline, False)
                    End If
                    If arrRow(3) <> "" Then
                        ' Only the first two characters are compared, ignoring case. UserId
                        ' "ab123" with password "AB9x7y" gives "AB" = "AB" and is rejected even if
                        ' pwd_validation would accept the password.
                        If Trim(Mid(UCase(arrRow(0)), 1, 2)) = Trim(Mid(UCase(arrRow(3)), 1, 2)) Then
                            theFileUploadForm.lstValidationError.Items.Add("Password and LoginId cannot be similar in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                        If Not pwd_validation(arrRow(3), Trim(arrRow(0))) Then
                            theFileUploadForm.lstValidationError.Items.Add("Please enter alpha numeric password of 6-12 characters in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                    ' The transaction password gets the same two checks as the login password.
                    ' Both are optional, so a blank value skips both checks.
                    If arrRow(4) <> "" Then
                        If Trim(Mid(UCase(arrRow(0)), 1, 2)) = Trim(Mid(UCase(arrRow(4)), 1, 2)) Then
                            theFileUploadForm.lstValidationError.Items.Add("Transaction Password and LoginId cannot be similar in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                        If Not pwd_validation(arrRow(4), Trim(arrRow(0))) Then
                            theFileUploadForm.lstValidationError.Items.Add("Please enter alpha numeric password of 6-12 characters in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                    If arrRow(5) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("E-mailid field blank in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                        Call CheckWidth(arrRow(5), 50, "EmailID", iline, False)
                        If Not EmailAddrChk(Trim(arrRow(5))) Then
                            theFileUploadForm.lstValidationError.Items.Add("E-mail id entered is invalid in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                    ' The option selected in cboOptions switches the rules. The Add Dealer option
                    ' forces Pro Enabled to N and privilege INVESTOR_CLIENT; any other option
                    ' allows Y/N and DEALER, BRANCH_ADMIN or ADMIN. The combo text must match this
                    ' string exactly.
                    If theFileUploadForm.cboOptions.Text = "Convert Offline to Investor Client (Add Dealer)" Then
                        ' This comparison is case-sensitive, so "n" fails, unlike the UCase
                        ' privilege check further down.
                        If arrRow(6) <> "N" Then
                            theFileUploadForm.lstValidationError.Items.Add("Pro Enabled to be set to N in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    Else
                        If arrRow(6) <> "Y" And arrRow(6) <> "N" Then
                            theFileUploadForm.lstValidationError.Items.Add("Pro Enabled to be set to Y/N in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If

                    If arrRow(7) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("User Role Name field blank in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If

                    If theFileUploadForm.cboOptions.Text = "Convert Offline to Investor Client (Add Dealer)" Then
                        If UCase(arrRow(8)) <> "INVESTOR_CLIENT" Then
                            theFileUploadForm.lstValidationError.Items.Add("Dealer Privilege to be INVESTOR_CLIENT in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    Else
                        If UCase(arrRow(8)) <> "DEALER" And UCase(arrRow(8)) <> "BRANCH_ADMIN" And UCase(arrRow(8)) <> "ADMIN" Then
                            theFileUploadForm.lstValidationError.Items.Add("Dealer Privilege to be DEALER, BRANCH_ADMIN, ADMIN in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If

                    ' Optional fields start here: each index is checked only when the row is long
                    ' enough to contain it, and a blank value is accepted.
                    If UBound(arrRow) >= 9 Then
                        If UCase(arrRow(9)) <> "" Then
                            If UCase(arrRow(9)) <> "DMA ALGO" And UCase(arrRow(9)) <> "DMA NON-ALGO" And UCase(arrRow(9)) <> "MANUAL" And UCase(arrRow(9)) <> "PROGRAM" Then
                                theFileUploadForm.lstValidationError.Items.Add("User Tag to be Name DMA ALGO,DMA NON-ALGO,MANUAL,PROGRAM in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If
                    If UBound(arrRow) >= 10 Then
                        If arrRow(10) <> "" Then
                            ' Only lowercase "view" or "all" pass, because the value is neither
                            ' uppercased nor trimmed.
                            If arrRow(10) <> "view" And arrRow(10) <> "all" Then
                                theFileUploadForm.lstValidationError.Items.Add("User Rights to be view\all in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If
                    If UBound(arrRow) >= 11 Then
                        If Trim(arrRow(11)) <> "" Then
                            Call CheckWidth(arrRow(11), 150, "IP Address", iline, False)
                        End If
                    End If
                    If UBound(arrRow) >= 12 Then
                        If Trim(arrRow(12)) <> "" Then
                            Call CheckWidth(arrRow(12), 200, "Residence Address", iline, False)
                        End If
                    End If
                    If UBound(arrRow) >= 13 Then
                        If Trim(arrRow(13)) <> "" Then
                            ' Only whether the text is numeric is tested; no range or whole-number
                            ' check is made.
                            If Not IsNumeric(arrRow(13)) Then
                                theFileUploadForm.lstValidationError.Items.Add("Market-Watch Count to be Numeric in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If
                    If UBound(arrRow) >= 14 Then
                        If Trim(arrRow(14)) <> "" Then
                            If Not IsNumeric(arrRow(14)) Then
                                theFileUploadForm.lstValidationError.Items.Add("Market-Watch Scrip Count to be Numeric in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If
                    If UBound(arrRow) >= 15 Then
                        If Trim(arrRow(15)) <> "" Then
                            ' The value is uppercased and then split on commas. With no comma, the
                            ' whole field must be one of the listed types. With commas, each item
                            ' is tested without trimming, and the first bad item records a single
                            ' error and ends the loop, so "TWS,WEB,XYZ" yields one message.
                            arrProLink = Split(UCase(arrRow(15)), ",")
                            If UBound(arrProLink) = 0 Then
                                If arrRow(15) <> "TWS" And arrRow(15) <> "WEB" And arrRow(15) <> "WEBS" And arrRow(15) <> "WEBE" And arrRow(15) <> "COMAPI" And arrRow(15) <> "CPLUSAPI" And arrRow(15) <> "ARB" And arrRow(15) <> "STRATEGY" And arrRow(15) <> "NP" And arrRow(15) <> "FU" And arrRow(15) <> "MOB" And arrRow(15) <> "AMB" And arrRow(15) <> "XMLAPI" And arrRow(15) <> "JAPI" And arrRow(15) <> "COMAPIA" Then
                                    theFileUploadForm.lstValidationError.Items.Add("User Access Type to be set to TWS,WEB,WEBS,WEBE,COMAPI,CPLUSAPI,ARB,STRATEGY,NP,FU,MOB,AMB,XMLAPI,JAPI,COMAPIA in Row" & iline)
                                    iErrorRow = iErrorRow + 1
                                End If
                            Else
                                For i = 0 To UBound(arrProLink)
                                    If arrProLink(i) <> "TWS" And arrProLink(i) <> "WEB" And arrProLink(i) <> "WEBS" And arrProLink(i) <> "WEBE" And arrProLink(i) <> "COMAPI" And arrProLink(i) <> "CPLUSAPI" And arrProLink(i) <> "ARB" And arrProLink(i) <> "STRATEGY" And arrProLink(i) <> "NP" And arrProLink(i) <> "FU" And arrProLink(i) <> "MOB" And arrProLink(i) <> "AMB" And arrProLink(i) <> "XMLAPI" And arrProLink(i) <> "JAPI" And arrProLink(i) <> "COMAPIA" Then
                                        theFileUploadForm.lstValidationError.Items.Add("User Access Type to be set to TWS,WEB,WEBS,WEBE,COMAPI,CPLUSAPI,ARB,STRATEGY,NP,FU,MOB,AMB,XMLAPI,JAPI,COMAPIA in Row" & iline)
                                        iErrorRow = iErrorRow + 1
                                        Exit For
                                    End If
                                Next
                            End If
                        End If
                    End If
                    ' Index 16 has no check in this method.
                    If UBound(arrRow) >= 17 Then
                        If Trim(arrRow(17)) <> "" Then
                            Dim arrstrProduct() As String = Split(arrRow(17), ",")
                            For j = 0 To UBound(arrstrProduct)
                                ' Array.BinarySearch needs ProductList sorted in default string
                                ' order and finds only an exact match. It returns a negative
                                ' number when the item is missing, so an item with a leading space
                                ' or different case is reported. The first miss ends the loop with
                                ' one error.
                                iDRCount = Array.BinarySearch(ProductList, arrstrProduct(j))
                                If iDRCount < 0 Then
                                    theFileUploadForm.lstValidationError.Items.Add("Product Enabled to be " & strProductList & " in Row" & iline)
                                    iErrorRow = iErrorRow + 1
                                    Exit For
                                End If
                            Next
                        End If
                    End If

                    If UBound(arrRow) >= 18 Then
                        If Trim(arrRow(18)) <> "" Then
                            If arrRow(18) <> "Y" And arrRow(18) <> "N" Then
                                theFileUploadForm.lstValidationError.Items.Add("Client Overview to be set to Y/N in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If
                    If UBound(arrRow) >= 19 Then
                        If Trim(arrRow(19)) <> "" Then

                            ' This flag is trimmed before comparison, unlike the neighbouring Y/N
                            ' flags.
                            If Trim(arrRow(19)) <> "E" And Trim(arrRow(19)) <> "D" Then
                                theFileUploadForm.lstValidationError.Items.Add("User Status to be set to E/D in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If
                    If UBound(arrRow) >= 20 Then
                        If Trim(arrRow(20)) <> "" Then
                            ' A reset flag accepts only "Y" or blank, so "N" is reported as an
                            ' error rather than meaning no reset.
                            If arrRow(20) <> "Y" Then
                                theFileUploadForm.lstValidationError.Items.Add("To reset the Password, set to Y in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If

                    End If
                    If UBound(arrRow) >= 21 Then
                        If Trim(arrRow(21)) <> "" Then
                            If arrRow(21) <> "Y" Then
                                theFileUploadForm.lstValidationError.Items.Add("To reset the Transaction Password, set to Y in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If
                    ' Index 22 is not checked; validation resumes at index 23.
                    If UBound(arrRow) >= 23 Then
                        If Trim(arrRow(23)) <> "" Then
                            If arrRow(23) <> "Y" And arrRow(23) <> "N" Then
                                theFileUploadForm.lstValidationError.Items.Add("Indicator to Enable 2FA to be set to Y/N in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If

                    End If
                    If UBound(arrRow) >= 24 Then
                        If Trim(arrRow(24)) <> "" Then

                            If arrRow(24) <> "Y" And arrRow(24) <> "N" Then
                                theFileUploadForm.lstValidationError.Items.Add("Reset answer Flag(2FA) to be set to Y/N in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            End If

                        End If

                    End If
                    If UBound(arrRow) >= 25 Then
                        If Trim(arrRow(25)) <> "" Then
                            Call CheckWidth(arrRow(25), 40, "MAC Address", iline, False)
                        End If
                    End If
                    If UBound(arrRow) >= 26 Then
                        If Trim(arrRow(26)) <> "" Then
                            ' The converted text replaces the field only in the local array;
                            ' strRow, which is listed on error, keeps what was uploaded. A result
                            ' of the literal string "False" is how the converter signals a date it
                            ' could not parse.
                            arrRow(26) = convert_to_mmddyyyy_validate(arrRow(26))
                            If arrRow(26) = "False" Then
                                theFileUploadForm.lstValidationError.Items.Add("DOB to be in format dd/MM/yyyy in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If
                    If UBound(arrRow) >= 27 Then
                        If Trim(arrRow(27)) <> "" Then
                            If Not PAN_validation(arrRow(27)) Then
                                theFileUploadForm.lstValidationError.Items.Add("PAN number entered is invalid in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If
                    If UBound(arrRow) >= 28 Then
                        If Trim(arrRow(28)) <> "" Then
                            Call CheckWidth(arrRow(28), 20, "AccountID", iline, False)
                        End If
                    End If
                    ' iDataRow counts every row with an accepted field count, whether or not any
                    ' field check failed.
                    iDataRow = iDataRow + 1
                Else
                    ' A row outside 9 to 29 fields gets only this message and no field checks.
                    ' iErrorRow was not reset on this path, so the increment adds to the value
                    ' passed in.
                    theFileUploadForm.lstValidationError.Items.Add("No sufficient fields in row " & iline)
                    iErrorRow = iErrorRow + 1
                End If

            End If

            ' However many messages were added, the row counts once in lValidateErrorCount, and
            ' the raw row plus a separator close its block in the list.
            If iErrorRow <> 0 Then
                lValidateErrorCount = lValidateErrorCount + 1
                theFileUploadForm.lstValidationError.Items.Add(strRow)
                theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
            End If
        Catch ex As Exception
            ' If an exception occurs, the error is shown in a box and the row is counted as
            ' failed.
            MsgBox(ex.Message)
            iErrorRow = iErrorRow + 1
            lValidateErrorCount = lValidateErrorCount + 1
        End Try
    End Function

    ''' <summary>
    ''' Checks a dealer password-reset row of 3 or 4 pipe-separated fields: the UserId must be
    ''' present, and the optional fourth field must be Y. Fields 1 and 2 are accepted as they are,
    ''' and iDataRow is not changed. A row with no pipe gets no separate message; it falls into the
    ''' field-count error.
    ''' </summary>
    Public Function CheckDealerPwdReset(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        Dim arrRow() As String
        Try
            If strRow <> "" Then
                arrRow = Split(strRow, "|")

                If UBound(arrRow) >= 2 And UBound(arrRow) <= 3 Then
                    iErrorRow = 0
                    If arrRow(0) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("User id field blank in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If

                    If UBound(arrRow) = 3 Then
                        ' The value is trimmed, so " Y " passes. A blank fourth field still fails:
                        ' "u|a|b|" has UBound 3 with an empty last field and is reported.
                        If Trim(arrRow(3)) <> "Y" Then
                            theFileUploadForm.lstValidationError.Items.Add("To Auto Password reset, set to Y in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If

                    End If

                Else
                    theFileUploadForm.lstValidationError.Items.Add("No sufficient fields in row " & iline)
                    iErrorRow = iErrorRow + 1
                End If

            End If

            If iErrorRow <> 0 Then
                lValidateErrorCount = lValidateErrorCount + 1
                theFileUploadForm.lstValidationError.Items.Add(strRow)
                theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
            End If
        Catch ex As Exception
            ' An exception shows its message and counts the row as one error, without listing the
            ' row text.
            MsgBox(ex.Message)
            iErrorRow = iErrorRow + 1
            lValidateErrorCount = lValidateErrorCount + 1
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Validates every row already loaded in File_To_DataTable in one pass. Column 0 holds the
    ''' AccountId and column 1 the Target SubId. Column 4 supplies the row label in messages, and
    ''' column 5 is what gets listed after a failing row. It uses the module-level iErrorRow and
    ''' returns no value.
    ''' </summary>
    Public Function CheckClientidTargetSubId()
        Dim iDRCount As Integer, i As Integer
        Dim astrRow As String, strrow As String
        Try
            iDRCount = File_To_DataTable.Rows.Count
            For i = 0 To iDRCount - 1

                ' The shared error count is cleared for each row so one bad row does not mark the
                ' rows after it.
                iErrorRow = 0
                astrRow = File_To_DataTable.Rows(i)(4)
                If File_To_DataTable.Rows(i)(0) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row " & astrRow)
                    iErrorRow = iErrorRow + 1
                End If
                If File_To_DataTable.Rows(i)(1) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Target SubId field blank in Row " & astrRow)
                    iErrorRow = iErrorRow + 1
                End If
                ' Every row adds to iDataRow, while om_count rises only for clean rows. In one
                ' full pass, the rise in iDataRow equals failed rows plus clean rows.
                iDataRow = iDataRow + 1
                If iErrorRow <> 0 Then
                    ' The AccountId is overwritten with a marker so later steps can pick rejected
                    ' rows out of the table itself. The original AccountId value is lost from the
                    ' row.
                    File_To_DataTable.Rows(i)(0) = "VALIDATE_ERROR"
                    lValidateErrorCount = lValidateErrorCount + 1
                    theFileUploadForm.lstValidationError.Items.Add(File_To_DataTable.Rows(i)(5))
                    theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
                Else
                    om_count = om_count + 1
                End If
            Next
        Catch ex As Exception
            ' An exception stops the loop, leaving later rows unchecked and unmarked. Unlike the
            ' two row checks above, it adds nothing to lValidateErrorCount.
            MsgBox(ex.Message)
        End Try
    End Function
End Module
