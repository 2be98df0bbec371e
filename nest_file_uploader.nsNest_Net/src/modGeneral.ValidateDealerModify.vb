' Validates one pipe-delimited row of a dealer-modify upload file, checking fields at fixed
' positions before the data is used. CheckDealerModify splits the row and runs a check for each
' filled field. Each failure writes a message to theFileUploadForm.lstValidationError and adds one
' to the caller's iErrorRow. It shares two counters with the rest of modGeneral:
' lValidateErrorCount rises once per failing row, and iDataRow rises once per row that got past
' the separator test. Width, password, e-mail, date and PAN rules are handed to helper functions
' in the module.
Option Strict Off
Option Explicit On
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Math
Imports Microsoft.Office.Interop
Imports System.Windows.Forms

Partial Module modGeneral

    ''' <summary>
    ''' No return type is declared and the function name is never assigned, so it returns Nothing.
    ''' Callers get results only through iErrorRow, the shared counters and the list box. iline is
    ''' used only in messages, so it should be the row number the user will recognise.
    ''' </summary>
    Public Function CheckDealerModify(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        ' Any runtime error in the checks below jumps to ErrHandler. The row is then counted in
        ' lValidateErrorCount and listed.
        On Error GoTo ErrHandler
        '''-------------------------------------------------------------
        ''' The validation part have to be done according to our need
        ''' in this function.
        ''' 
        ''' So this function contains no general code.
        '''-------------------------------------------------------------
        Dim arrRow() As String, i As Integer
        ' A Nothing string also compares equal to "" here, so it is skipped the same way as an
        ' empty line.
        If Not strRow = "" Then
            ' Fields are zero-based by position. Index 0 is the login id, which the password
            ' checks below compare against.
            arrRow = Split(strRow, "|")
            iErrorRow = 0

            ' UBound 0 means no "|" was found. The row is counted as an error row after the message
            ' and dropped, not counted as a data row.
            If UBound(arrRow) = 0 Then
                MsgBox("Seperator has to be '|'")
                iErrorRow = iErrorRow + 1
                lValidateErrorCount = lValidateErrorCount + 1
                ' Exit Function also bypasses the listing block at the end, so the row text is not
                ' added to the list box.
                Exit Function
            End If

            ' Every field check is guarded by UBound, so a row with fewer fields skips the checks
            ' for the missing trailing positions instead of raising an index error.
            If UBound(arrRow) >= 1 Then
                ' The result of CheckWidth is not read here, so this call does not change
                ' iErrorRow. Any reporting for widths happens inside CheckWidth.
                CheckWidth(arrRow(1) & "", 150, "UserName", iline, False)
            End If
            If UBound(arrRow) >= 2 Then
                If Not arrRow(2) = "" Then
                    ' The upper-case test and the width test are exclusive: the width of BranchID
                    ' is checked only once the case test passes.
                    If Not checkUpper(arrRow(2)) Then
                        theFileUploadForm.lstValidationError.Items.Add("BranchId should be in Upper case in row " & CStr(iline))
                        iErrorRow = iErrorRow + 1
                    Else
                        CheckWidth(arrRow(2) & "", 20, "BranchID", iline, False)
                    End If
                End If
            End If
            If UBound(arrRow) >= 3 AndAlso arrRow(3) <> "" Then
                ' Only the first two characters are compared, after upper-casing and trimming.
                ' Example: login id ab123 and password AB9xyz both give AB, so the row fails even
                ' though the values differ.
                If Trim(Mid(UCase(arrRow(0)), 1, 2)) = Trim(Mid(UCase(arrRow(3)), 1, 2)) Then
                    theFileUploadForm.lstValidationError.Items.Add("Password and LoginId cannot be similar in Row " & iline)
                    iErrorRow = iErrorRow + 1
                End If
                ' This runs even when the similarity test above failed, so one password can add
                ' two to iErrorRow.
                If Not pwd_validation(arrRow(3), Trim(arrRow(0))) Then
                    theFileUploadForm.lstValidationError.Items.Add("Please enter alpha numeric password of 6-12 characters in Row " & iline)
                    iErrorRow = iErrorRow + 1
                End If
            End If

            If UBound(arrRow) >= 4 AndAlso arrRow(4) <> "" Then
                ' The same two-character rule as for the password is applied here to the
                ' transaction password in field 4.
                If Trim(Mid(UCase(arrRow(0)), 1, 2)) = Trim(Mid(UCase(arrRow(4)), 1, 2)) Then
                    theFileUploadForm.lstValidationError.Items.Add("Transaction Password and LoginId cannot be similar in Row " & iline)
                    iErrorRow = iErrorRow + 1
                End If
                If Not pwd_validation(arrRow(4), Trim(arrRow(0))) Then
                    theFileUploadForm.lstValidationError.Items.Add("Please enter alpha numeric password of 6-12 characters in Row " & iline)
                    iErrorRow = iErrorRow + 1
                End If
            End If

            If UBound(arrRow) >= 5 Then
                If Not arrRow(5) = "" Then
                    ' The address is trimmed for the format test but passed untrimmed to
                    ' CheckWidth, so surrounding spaces count toward the 50-character limit.
                    If Not EmailAddrChk(Trim(arrRow(5))) Then
                        theFileUploadForm.lstValidationError.Items.Add("E-mail id entered is invalid in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                    CheckWidth(arrRow(5) & "", 50, "EmailID", iline, False)
                End If
            End If
            If UBound(arrRow) >= 6 Then
                If Not Trim(arrRow(6)) = "" Then
                    ' The empty test trims, but this comparison does not and is case-sensitive, so
                    ' " Y" or "y" is reported.
                    If Not ((arrRow(6) = "Y") Or (arrRow(6) = "N")) Then
                        theFileUploadForm.lstValidationError.Items.Add("Pro Enabled to be set to Y/N in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
            End If
            If UBound(arrRow) >= 8 Then
                If Not Trim(arrRow(8)) = "" Then
                    ' Privilege values are upper-cased before comparing, so dealer or Branch_Admin
                    ' pass. Surrounding spaces are not removed.
                    If Not ((UCase(arrRow(8)) = "DEALER") Or (UCase(arrRow(8)) = "BRANCH_ADMIN") Or (UCase(arrRow(8)) = "ADMIN") Or (UCase(arrRow(8)) = "")) Then
                        theFileUploadForm.lstValidationError.Items.Add("Dealer Privilege to be DEALER, BRANCH_ADMIN, ADMIN in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
            End If
            If UBound(arrRow) >= 9 Then
                If Not Trim(arrRow(9)) = "" Then
                    If Not ((UCase(arrRow(9)) = "DMA ALGO") Or (UCase(arrRow(9)) = "DMA NON-ALGO") Or (UCase(arrRow(9)) = "MANUAL") Or (UCase(arrRow(9)) = "PROGRAM")) Then
                        theFileUploadForm.lstValidationError.Items.Add("User Tag to be Name DMA ALGO,DMA NON-ALGO,MANUAL,PROGRAM in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
            End If

            If UBound(arrRow) >= 10 Then
                If Not Trim(arrRow(10)) = "" Then
                    ' After trimming, only the exact lower-case view or all pass. VIEW is
                    ' reported.
                    If Not ((Trim(arrRow(10)) = "view") Or (Trim(arrRow(10)) = "all")) Then
                        theFileUploadForm.lstValidationError.Items.Add("User Rights to be view\all in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
            End If
            If UBound(arrRow) >= 11 Then
                If Not Trim(arrRow(11)) = "" Then
                    CheckWidth(arrRow(11) & "", 150, "IP Address", iline, False)
                End If
            End If
            If UBound(arrRow) >= 12 Then
                If Not Trim(arrRow(12)) = "" Then
                    CheckWidth(arrRow(12) & "", 200, "Residence Address", iline, False)
                End If
            End If

            If UBound(arrRow) >= 15 Then
                If Not Trim(arrRow(15)) = "" Then
                    ' The value is upper-cased before splitting on commas. Example: tws,web
                    ' becomes TWS and WEB, and each part is checked in the loop.
                    Dim strAccess() As String = Split(UCase(arrRow(15)), ",")
                    If UBound(strAccess) = 0 Then
                        ' With one value, the original text is compared without upper-casing, so a
                        ' lone tws is reported while tws,web passes.
                        If Not ((arrRow(15) = "TWS") Or (arrRow(15) = "WEB") Or (arrRow(15) = "WEBS") Or (arrRow(15) = "WEBE") Or (arrRow(15) = "COMAPI") Or (arrRow(15) = "CPLUSAPI") Or (arrRow(15) = "ARB") Or (arrRow(15) = "STRATEGY") Or (arrRow(15) = "NP") Or (arrRow(15) = "FU") Or (arrRow(15) = "MOB") Or (arrRow(15) = "AMB") Or (arrRow(15) = "XMLAPI") Or (arrRow(15) = "JAPI") Or (arrRow(15) = "COMAPIA")) Then
                            theFileUploadForm.lstValidationError.Items.Add("User Access Type to be set to TWS,WEB,WEBS,WEBE,COMAPI,CPLUSAPI,ARB,STRATEGY,NP,FU,MOB,AMB,XMLAPI,JAPI,COMAPIA in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    Else
                        ' Items are not trimmed, so "TWS, WEB" fails on " WEB". Exit For stops at
                        ' the first bad item, so a row gets at most one message and one error
                        ' here.
                        For i = 0 To UBound(strAccess)
                            If Not ((strAccess(i) = "TWS") Or (strAccess(i) = "WEB") Or (strAccess(i) = "WEBS") Or (strAccess(i) = "WEBE") Or (strAccess(i) = "COMAPI") Or (strAccess(i) = "CPLUSAPI") Or (strAccess(i) = "ARB") Or (strAccess(i) = "STRATEGY") Or (strAccess(i) = "NP") Or (strAccess(i) = "FU") Or (strAccess(i) = "MOB") Or (strAccess(i) = "AMB") Or (strAccess(i) = "XMLAPI") Or (strAccess(i) = "JAPI") Or (strAccess(i) = "COMAPIA")) Then
                                theFileUploadForm.lstValidationError.Items.Add("User Access Type to be set to TWS,WEB,WEBS,WEBE,COMAPI,CPLUSAPI,ARB,STRATEGY,NP,FU,MOB,AMB,XMLAPI,JAPI,COMAPIA in Row" & iline)
                                iErrorRow = iErrorRow + 1
                                Exit For
                            End If
                        Next
                    End If
                End If
            End If

            If UBound(arrRow) >= 17 Then
                If Not Trim(arrRow(17)) = "" Then
                    Dim strProds() As String = Split(arrRow(17), ",")
                    Dim index As Integer
                    For i = 0 To UBound(strProds)
                        ' BinarySearch needs ProductList sorted in the order of the default
                        ' comparer, and a negative result means no exact match. Items are neither
                        ' trimmed nor upper-cased, so they must match the list text exactly.
                        index = Array.BinarySearch(ProductList, strProds(i))
                        If index < 0 Then
                            theFileUploadForm.lstValidationError.Items.Add("Product Enabled to be " & strProductList & " in Row" & iline)
                            iErrorRow = iErrorRow + 1
                            Exit For
                        End If
                    Next
                End If
            End If
            If UBound(arrRow) >= 18 Then
                If Not Trim(arrRow(18)) = "" Then
                    ' Client Overview accepts only the exact upper-case Y or N, with no trimming.
                    If Not ((arrRow(18) = "Y") Or (arrRow(18) = "N")) Then
                        theFileUploadForm.lstValidationError.Items.Add("Client Overview to be set to Y/N in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
            End If
            If UBound(arrRow) >= 19 Then
                If Not Trim(arrRow(19)) = "" Then
                    ' Status is trimmed but case-sensitive, so only E or D pass.
                    If Not ((Trim(arrRow(19)) = "E") Or (Trim(arrRow(19)) = "D")) Then
                        theFileUploadForm.lstValidationError.Items.Add("User Status to be set to E/D in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
            End If

            If UBound(arrRow) >= 20 Then
                If Not Trim(arrRow(20)) = "" Then
                    ' Fields 20, 21 and 24 accept only Y when filled. N or any other value is an
                    ' error, so an empty field is the only non-Y value accepted.
                    If Not (arrRow(20) = "Y") Then
                        theFileUploadForm.lstValidationError.Items.Add("To Auto Password reset, set to Y in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
            End If
            If UBound(arrRow) >= 21 Then
                If Not Trim(arrRow(21)) = "" Then
                    If Not (arrRow(21) = "Y") Then
                        theFileUploadForm.lstValidationError.Items.Add("To Auto Transaction Password reset set to Y in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
            End If
            If UBound(arrRow) >= 23 Then
                If Not Trim(arrRow(23)) = "" Then
                    If Not ((arrRow(23) = "Y") Or (arrRow(23) = "N")) Then
                        theFileUploadForm.lstValidationError.Items.Add("Indicator to Enable 2FA to be set to Y/N in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
            End If
            If UBound(arrRow) >= 24 Then
                If Not Trim(arrRow(24)) = "" Then
                    If Not (arrRow(24) = "Y") Then
                        theFileUploadForm.lstValidationError.Items.Add("Reset answer Flag(2FA) to be set to Y in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
            End If

            If UBound(arrRow) >= 25 Then
                If Not Trim(arrRow(25)) = "" Then
                    CheckWidth(arrRow(25) & "", 40, "MAC Address", iline, False)
                End If
            End If

            If UBound(arrRow) >= 26 Then
                If Not Trim(arrRow(26)) = "" Then
                    ' arrRow is local, so overwriting field 26 with the converted value affects
                    ' only this test. The helper signals failure with the text False.
                    arrRow(26) = convert_to_mmddyyyy_validate(arrRow(26))
                    If arrRow(26) = "False" Then
                        theFileUploadForm.lstValidationError.Items.Add("DOB to be in format dd/MM/yyyy in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
            End If
            If UBound(arrRow) >= 27 Then
                If Not Trim(arrRow(27)) = "" Then
                    If Not (PAN_validation(arrRow(27))) Then
                        theFileUploadForm.lstValidationError.Items.Add("PAN number entered is invalid in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
            End If

            If UBound(arrRow) >= 28 Then
                If Not Trim(arrRow(28)) = "" Then
                    ' Val reads the leading number and ignores the rest. So 3abc counts as 3 and
                    ' passes, 2.5 passes, and 0 or 5 fail.
                    If Not (Val(arrRow(28)) >= 1 And Val(arrRow(28)) <= 4) Then
                        theFileUploadForm.lstValidationError.Items.Add("Login Sequence value to be between 1 to 4 in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
            End If

            If UBound(arrRow) >= 29 Then
                If Not Trim(arrRow(29)) = "" Then
                    CheckWidth(arrRow(29) & "", 40, "First Name", iline, False)
                End If
            End If
            If UBound(arrRow) >= 30 Then
                If Not Trim(arrRow(30)) = "" Then
                    CheckWidth(arrRow(30) & "", 40, "Last Name", iline, False)
                End If
            End If
            If UBound(arrRow) >= 33 Then    'Dec Pref
                If Not Trim(arrRow(33)) = "" Then
                    ' IsNumeric accepts any numeric text, including decimals and signs, with no
                    ' range limit.
                    If Not IsNumeric(arrRow(33)) Then
                        theFileUploadForm.lstValidationError.Items.Add("Decimal Preference to be Numeric in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
            End If

            If UBound(arrRow) >= 38 Then
                If Not Trim(arrRow(38)) = "" Then
                    ' Only the exact text -1 is accepted. Any other filled value is an error.
                    If Not arrRow(38) = "-1" Then
                        theFileUploadForm.lstValidationError.Items.Add("Set the value to -1 to clear the IMEI number." & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
            End If

            If UBound(arrRow) >= 39 Then
                If Not Trim(arrRow(39)) = "" Then
                    If Not ((arrRow(39) = "Y") Or (arrRow(39) = "N")) Then
                        theFileUploadForm.lstValidationError.Items.Add("LDAP to be set to Y/N in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
            End If

            ' This is counted for every non-empty row that passed the separator test, whether or
            ' not it has errors.
            iDataRow = iDataRow + 1
        End If
        '''''-----------------------------------------------------------
        '''' Added to keep track of the total no of error rows
        '''' If validation fails in the particular row, that row will be
        '''' added into the listbox
        '''''-----------------------------------------------------------
        If Not iErrorRow = 0 Then
            lValidateErrorCount = lValidateErrorCount + 1
            ' The raw row and a divider follow that row's messages, grouping them in the list box.
            theFileUploadForm.lstValidationError.Items.Add(strRow)
            theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
        End If
        Exit Function
ErrHandler:     'General Error Handler
        ' The description is shown, and the row is counted and listed as an error row.
        MsgBox(Err.Description)
        iErrorRow = iErrorRow + 1
        lValidateErrorCount = lValidateErrorCount + 1
        theFileUploadForm.lstValidationError.Items.Add(strRow)
        theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
    End Function

End Module
