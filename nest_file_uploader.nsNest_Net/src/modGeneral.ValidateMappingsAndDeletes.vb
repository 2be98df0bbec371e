' Validates single rows of '|'-separated text, one function per row layout, checking for blank
' required fields, field counts and, through CheckWidth, field widths. Each function takes the row
' text, a line number for messages, and a caller-owned iErrorRow passed ByRef that it only ever
' increases. Problems go as messages to theFileUploadForm.lstValidationError. When iErrorRow is
' nonzero at the end, the row itself and a dashed divider follow, and the module-wide
' lValidateErrorCount rises by one. A caller therefore needs the form set and iErrorRow at zero
' before each row.
Imports Microsoft.Office.Interop.Excel
Imports System.Math
Imports ENCDECLib
Imports System.IO
Imports OmneStreamEngine
Imports OmneVerse.Utility
Imports Expander
Imports OmneVerse.OVException

Partial Module modGeneral

#Region "Tools Change in file upload form"
    ''' <summary>
    ''' Checks a dealer-to-firm row of four fields: user id, firm id, account id and exchange
    ''' account id. An empty row is skipped. Any exception, including theFileUploadForm not being
    ''' set, goes to a message box and is counted as a row error.
    ''' </summary>
    Function CheckDealerFirmIdMapping(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        ' No value is ever assigned to the function name, so the caller gets Nothing back; results
        ' travel only through iErrorRow, lValidateErrorCount and the list box.
        Dim aData() As String
        Try

            ' An empty row skips every field check but still reaches the trailer at the end, so it
            ' is listed only if iErrorRow arrived nonzero.
            If strRow <> "" Then
                aData = Split(strRow, "|")
                ' Split always returns at least one element, so UBound 0 means the row holds no
                ' '|'. The exit skips the trailer below, so this row is listed and counted in
                ' lValidateErrorCount before it.
                If UBound(aData) = 0 Then
                    MsgBox("Seperator has to be '|'")
                    theFileUploadForm.lstValidationError.Items.Add("Seperator has to be '|'" & " " & "in Row" & iline)
                    iErrorRow = iErrorRow + 1
                    lValidateErrorCount = lValidateErrorCount + 1
                    theFileUploadForm.lstValidationError.Items.Add(strRow)
                    theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
                    Exit Function
                End If

                ' A row of four or more fields is checked; a shorter one is reported as an error.
                If UBound(aData) >= 3 Then
                    ' Each blank field adds its own message and one to iErrorRow; e.g. row 7
                    ' 'U1||A1|X1' splits into four fields, aData(1) is blank, so 'FirmID field
                    ' blank in Row7' is listed and iErrorRow becomes 1.
                    If aData(0) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("UserId field blank" & " " & "in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                    If aData(1) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("FirmID field blank" & " " & "in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                    If aData(2) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Account id field blank" & " " & "in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                    If aData(3) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Exchange Account id field blank" & " " & "in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If

                Else
                    ' A row such as 'U1|F1' (UBound 1) lands here, giving one error no matter how
                    ' many of its fields are filled.
                    theFileUploadForm.lstValidationError.Items.Add("No sufficient " & " fields in row " & iline)
                    iErrorRow = iErrorRow + 1
                End If

            End If

            ' Because iErrorRow is ByRef and only added to, a nonzero value on entry also makes
            ' this row listed and counted, even when all its fields pass.
            If iErrorRow <> 0 Then
                ' lValidateErrorCount counts rows, not field errors: a row with three blank fields
                ' adds 3 to iErrorRow but only 1 here.
                lValidateErrorCount = lValidateErrorCount + 1
                theFileUploadForm.lstValidationError.Items.Add(strRow)
                theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")

            End If

        Catch exp As Exception
            ' The exception message is shown but not listed; the row still counts as failed.
            MsgBox(exp.Message)
            iErrorRow = iErrorRow + 1
            lValidateErrorCount = lValidateErrorCount + 1
        End Try

    End Function
    Function CheckClientExchClientMapping(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        ' Classic VB error handling: a run-time error anywhere below jumps to the handler at
        ' lCheckClientExchClientMapping.
        On Error GoTo lCheckClientExchClientMapping

        Dim aData() As String
        If strRow <> "" Then
            aData = Split(strRow, "|")
            ' Unlike CheckDealerFirmIdMapping, a row with no '|' only shows the message box and
            ' bumps the counters; nothing is added to the list, and the exit skips the trailer.
            If UBound(aData) = 0 Then
                MsgBox("Seperator has to be '|'")
                iErrorRow = iErrorRow + 1
                lValidateErrorCount = lValidateErrorCount + 1
                Exit Function
            End If

            ' A row of two or more fields is checked.
            If UBound(aData) >= 1 Then
                ' Only the first two fields are checked and extra fields are ignored; e.g. 'A1|'
                ' splits into 'A1' and '', so only the exchange account message is added.
                If aData(0) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Account id field blank" & " " & "in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else

                End If
                If aData(1) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Exchange Account id field blank" & " " & "in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else

                End If


            End If

        End If

        If iErrorRow <> 0 Then
            lValidateErrorCount = lValidateErrorCount + 1
            theFileUploadForm.lstValidationError.Items.Add(strRow)
            theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
        End If
        ' Exit Function keeps the normal path from falling into the error handler below.
        Exit Function

lCheckClientExchClientMapping:
        ' Err.Description holds the message of the run-time error that caused the jump.
        MsgBox(Err.Description)
        iErrorRow = iErrorRow + 1
        lValidateErrorCount = lValidateErrorCount + 1
        Exit Function

    End Function

    Function CheckClientDelete(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        ' The whole row is treated as one value; it is not split on '|'.
        On Error GoTo lClheckClientDelete

        If strRow <> "" Then

            If strRow = "" Then
                theFileUploadForm.lstValidationError.Items.Add("Account id field blank" & " " & "in Row" & iline)
                iErrorRow = iErrorRow + 1
            Else

            End If
        End If

        If iErrorRow <> 0 Then
            lValidateErrorCount = lValidateErrorCount + 1
            theFileUploadForm.lstValidationError.Items.Add(strRow)
            theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
        End If
        Exit Function

lClheckClientDelete:
        MsgBox(Err.Description)
        iErrorRow = iErrorRow + 1
        lValidateErrorCount = lValidateErrorCount + 1
        Exit Function

    End Function

    Function CheckDealerDelete(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        Dim aData() As String
        Try


            ' As in CheckClientDelete, the row is taken as a single value without splitting, with
            ' Try/Catch in place of On Error.
            If strRow <> "" Then

                If strRow = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Dealer id field blank" & " " & "in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else

                End If

            End If

            If iErrorRow <> 0 Then
                lValidateErrorCount = lValidateErrorCount + 1
                theFileUploadForm.lstValidationError.Items.Add(strRow)
                theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
            End If

        Catch exp As Exception
            MsgBox(exp.Message)
            iErrorRow = iErrorRow + 1
            lValidateErrorCount = lValidateErrorCount + 1
            Exit Function

        End Try
    End Function

    Function CheckInvestorClientDealerDelete(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)


        Try


            ' The row is again one value with no split; only the message wording differs from the
            ' other delete checks.
            If strRow <> "" Then

                If strRow = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("User id field blank" & " " & "in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else

                End If

            End If

            If iErrorRow <> 0 Then
                lValidateErrorCount = lValidateErrorCount + 1
                theFileUploadForm.lstValidationError.Items.Add(strRow)
                theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
            End If

        Catch exp As Exception
            MsgBox(exp.Message)
            iErrorRow = iErrorRow + 1
            lValidateErrorCount = lValidateErrorCount + 1
            Exit Function

        End Try
    End Function

    Public Function CheckPCode(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        ' On an error the handler at lCheckPCode only shows the message; unlike the other
        ' functions here it leaves iErrorRow and lValidateErrorCount unchanged, so the row is not
        ' counted.
        On Error GoTo lCheckPcode

        Dim aData() As String
        If strRow <> "" Then
            aData = Split(strRow, "|")
            ' A row without '|' is counted and exits before the width checks and the trailer, so
            ' it is not listed.
            If UBound(aData) = 0 Then
                MsgBox("Seperator has to be '|'")
                iErrorRow = iErrorRow + 1
                lValidateErrorCount = lValidateErrorCount + 1
                Exit Function
            End If

            ' A row of at most 18 fields (UBound up to 17) is checked; one with 19 or more goes to
            ' the else branch and gets the 'No sufficient fields' message. A row reaching here
            ' already has UBound of at least 1 from the check above.
            If UBound(aData) <= 17 Then

                ' Only the first field must be non-blank; every later field may be empty.
                If aData(0) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Account id field blank" & " " & "in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else

                End If
                ' Each UBound guard keeps a short row from indexing past its end: with 'A1|P1|P2',
                ' UBound is 2, so the NSE and BSE fields are checked and the rest are skipped.
                If UBound(aData) >= 1 Then
                    ' Each field goes to CheckWidth with a limit of 25 and False; iErrorRow is not
                    ' passed to it and its return value is discarded, so whatever CheckWidth
                    ' reports does not change this call's iErrorRow.
                    CheckWidth(aData(1) & "", 25, "NSE Pcode", iline, False)
                End If
                If UBound(aData) >= 2 Then
                    CheckWidth(aData(2) & "", 25, "BSE Pcode", iline, False)
                End If

                If UBound(aData) >= 3 Then
                    CheckWidth(aData(3) & "", 25, "NFO Pcode", iline, False)
                End If

                If UBound(aData) >= 4 Then
                    CheckWidth(aData(4) & "", 25, "NCDEX Pcode", iline, False)
                End If

                If UBound(aData) >= 5 Then
                    CheckWidth(aData(5) & "", 25, "CDS Pcode", iline, False)
                End If

                If UBound(aData) >= 6 Then
                    CheckWidth(aData(6) & "", 25, "MCX Pcode", iline, False)
                End If

                If UBound(aData) >= 7 Then
                    CheckWidth(aData(7) & "", 25, "BFO Pcode", iline, False)
                End If

                If UBound(aData) >= 8 Then
                    CheckWidth(aData(8) & "", 25, "MCX-SX Pcode", iline, False)
                End If

                If UBound(aData) >= 9 Then
                    CheckWidth(aData(9) & "", 25, "NSE-IPO Pcode", iline, False)
                End If

                If UBound(aData) >= 10 Then
                    CheckWidth(aData(10) & "", 25, "SLBM Pcode", iline, False)
                End If

                If UBound(aData) >= 11 Then
                    CheckWidth(aData(11) & "", 25, "MCXSX-CM Pcode", iline, False)
                End If

                If UBound(aData) >= 12 Then
                    CheckWidth(aData(12) & "", 25, "MCXSX-FO Pcode", iline, False)
                End If

                If UBound(aData) >= 13 Then
                End If

                If UBound(aData) >= 14 Then
                End If

            Else
                theFileUploadForm.lstValidationError.Items.Add("No sufficient " & " fields in row " & iline)
                iErrorRow = iErrorRow + 1
            End If

        End If

        ' Here iErrorRow reflects only a blank first field, a too-long row, or a nonzero value
        ' passed in.
        If iErrorRow <> 0 Then
            lValidateErrorCount = lValidateErrorCount + 1
            theFileUploadForm.lstValidationError.Items.Add(strRow)
            theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
        End If
        Exit Function

lCheckPCode:
        MsgBox(Err.Description)
        Exit Function
    End Function

    Function CheckUCCMapping(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        Dim aData() As String
        Try


            If strRow <> "" Then
                aData = Split(strRow, "|")
                If UBound(aData) = 0 Then
                    MsgBox("Seperator has to be '|'")
                    iErrorRow = iErrorRow + 1
                    lValidateErrorCount = lValidateErrorCount + 1
                    Exit Function
                End If


                ' Up to nine fields (UBound 1 to 8 at this point) are accepted; ten or more go to
                ' the else branch and are reported as 'No sufficient fields'.
                If UBound(aData) <= 8 Then

                    If aData(0) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Account id field blank" & " " & "in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    Else

                    End If
                    ' Same guard pattern as CheckPCode: 'A1|N1' has UBound 1, so only the NSE UCC
                    ' field goes to CheckWidth.
                    If UBound(aData) >= 1 Then
                        CheckWidth(aData(1) & "", 25, "NSE UCC Code", iline, False)
                    End If
                    If UBound(aData) >= 2 Then
                        CheckWidth(aData(2) & "", 25, "BSE UCC Code", iline, False)
                    End If
                    If UBound(aData) >= 3 Then
                        CheckWidth(aData(3) & "", 25, "NFO UCC Code", iline, False)
                    End If
                    If UBound(aData) >= 4 Then
                        CheckWidth(aData(4) & "", 25, "NCDEX UCC Code", iline, False)
                    End If
                    If UBound(aData) >= 5 Then
                        CheckWidth(aData(5) & "", 25, "CDS UCC Code", iline, False)
                    End If
                    If UBound(aData) >= 6 Then
                        CheckWidth(aData(6) & "", 25, "MCX UCC Code", iline, False)
                    End If
                    If UBound(aData) >= 7 Then
                        CheckWidth(aData(7) & "", 25, "BFO UCC Code", iline, False)
                    End If
                    If UBound(aData) >= 8 Then
                        CheckWidth(aData(8) & "", 25, "MCX-SX UCC Code", iline, False)
                    End If
                Else
                    theFileUploadForm.lstValidationError.Items.Add("No sufficient " & " fields in row " & iline)
                    iErrorRow = iErrorRow + 1
                End If

            End If

            ' As in CheckPCode, CheckWidth results do not feed iErrorRow, so only a blank account
            ' id, a too-long row or a nonzero entry value lists the row.
            If iErrorRow <> 0 Then
                lValidateErrorCount = lValidateErrorCount + 1
                theFileUploadForm.lstValidationError.Items.Add(strRow)
                theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
            End If

        Catch exp As Exception
            ' The exception message is shown and the row is counted as failed, though nothing is
            ' added to the list.
            MsgBox(exp.Message)
            iErrorRow = iErrorRow + 1
            lValidateErrorCount = lValidateErrorCount + 1
            Exit Function

        End Try
    End Function

#End Region
End Module
