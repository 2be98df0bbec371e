' Validates single pipe-delimited rows from upload files before they are loaded. Each function
' splits its row on '|', checks the field count, and then runs per-field tests. Every failure adds
' a message to theFileUploadForm.lstValidationError and raises the caller's ByRef iErrorRow. A row
' with any error raises the shared lValidateErrorCount once and is echoed under a dashed
' separator. The two position and limit checks also turn an exchange account ID into an AccountID
' through AcctExchAcctTable and return it in strAcct; only CheckAccountAddModify zeroes iErrorRow
' itself, while the other two add to whatever value the caller passes.
Option Strict Off
Option Explicit On
Partial Module modGeneral


    ''' <summary>
    ''' Checks one account add/modify row of 18 to 20 fields. Results come back only through
    ''' iErrorRow, the shared counters and the list box, or the ErrorTable when boolChk is True; the
    ''' function's own return value is never assigned.
    ''' </summary>
    Public Function CheckAccountAddModify(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer, Optional ByVal boolChk As Boolean = False)

        On Error GoTo theError


        Dim strfields() As String
        Dim strCodes() As String
        Dim Result As Integer


        Dim strErrors As String
        Dim j As Integer
        Dim iCodeCount As Integer


        Dim i As Integer, r As Integer
        Dim ic As Integer, jc As Integer
        Dim iFoundAtRow As Integer
        Dim iFound As Boolean
        Dim strMonth As String, strYear As String, strDay As String
        Dim strHour As String, strMin As String, strSec As String
        Dim strExch As String
        Dim drFields As DataRow
        ' An empty row skips every check, so iErrorRow keeps the caller's value, and the row is
        ' echoed below only if that value is already nonzero.
        If Not (strRow = "") Then

            'Code Revision 1.1 10/4/2002
            strfields = Split(strRow, "|")
            ' Split always yields at least one element, so a single element means no pipe was
            ' found. The function counts the error in iErrorRow and lValidateErrorCount and leaves.
            If UBound(strfields) = 0 Then
                MsgBox("Seperator has to be '|'")
                iErrorRow = iErrorRow + 1
                lValidateErrorCount = lValidateErrorCount + 1
                Exit Function
            End If

            ' Accepts 18, 19 or 20 fields. For example, 18 fields give UBound 17 and are accepted,
            ' 20 fields also enable the CDS Pcode check, and 21 fields fall to the
            ' insufficient-fields branch.
            If (UBound(strfields) >= 17 And UBound(strfields) <= 19) Then

                ' The zeroing happens only for rows with an acceptable count, so the checks below
                ' count errors for this row alone.
                iErrorRow = 0
                If Trim(strfields(0)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else
                    ' boolChk is passed on to CheckWidth for the required fields, while the Pcode
                    ' widths at fields 7 and 8 always pass False. iErrorRow is raised only by the
                    ' tests made directly in this function, because CheckWidth's return value is
                    ' not read.
                    CheckWidth(Trim(strfields(0)), 15, "AccountID", iline, boolChk)

                End If

                If Trim(strfields(3)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Name field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else
                    CheckWidth(Trim(strfields(3)), 128, "Name", iline, boolChk)
                End If

                If Trim(strfields(4)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Sub Account Name  field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else
                    CheckWidth(Trim(strfields(4)), 128, "Sub Account Name ", iline, boolChk)
                End If
                CheckWidth(Trim(strfields(7)), 25, "NSE Pcode", iline, False)
                CheckWidth(Trim(strfields(8)), 25, "NFO Pcode", iline, False)


                If Trim(strfields(9)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("BSE Pcode field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If


                If Trim(strfields(10)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Family ID field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else
                    CheckWidth(Trim(strfields(10)), 12, "FamilyID", iline, boolChk)
                End If

                ' The comparisons are exact and case-sensitive after trimming, so "nri" or "N R I"
                ' is rejected. Fields 1, 2, 5, 6, 13 and 18 are not examined at all.
                If Trim(strfields(11)) <> "NRI" And Trim(strfields(11)) <> "NI" And Trim(strfields(11)) <> "I" And Trim(strfields(11)) <> "FN" Then
                    theFileUploadForm.lstValidationError.Items.Add("ClientType to be set to NRI/NI/I/FN in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If

                If Trim(strfields(12)) <> "A" And Trim(strfields(12)) <> "D" And Trim(strfields(12)) <> "S" And Trim(strfields(12)) <> "Q" Then
                    theFileUploadForm.lstValidationError.Items.Add("ClientStatus to be set to A/D/S/Q in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If

                If Trim(strfields(14)) <> "Online-Sqroff" And Trim(strfields(14)) <> "Offline-Sqroff" And Trim(strfields(14)) <> "Online-NonSqroff" And Trim(strfields(14)) <> "Offline-NonSqroff" Then
                    theFileUploadForm.lstValidationError.Items.Add("ClientType-2 to be set to Online-Sqroff/Offline-Sqroff/Online-NonSqroff/Offline-NonSqroff in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If

                If UBound(strfields) >= 15 Then
                    If Not (Trim(strfields(15)) = "") Then

                        ' Each comma-separated code is trimmed and looked up in ProductList by
                        ' binary search, so ProductList must be sorted in the default comparer's
                        ' order or present codes can be reported missing. The first unknown code
                        ' adds a single message and ends the loop, so "A,X,Y" with X and Y unknown
                        ' counts one error.
                        strCodes = Split(strfields(15), ",")

                        For k As Integer = 0 To UBound(strCodes)
                            Result = Array.BinarySearch(ProductList, Trim(strCodes(k)))
                            If Result < 0 Then
                                theFileUploadForm.lstValidationError.Items.Add("Product Enabled to be " & strProductList & " in Row" & iline)
                                iErrorRow = iErrorRow + 1
                                Exit For
                            End If
                        Next
                    End If
                End If

                ' A blank value and one rejected by EmailAddrChk produce the same message and
                ' count as one error.
                If Trim(strfields(16)) = "" Or EmailAddrChk(Trim(strfields(16))) = False Then
                    theFileUploadForm.lstValidationError.Items.Add("Enter a valid EmailID in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If

                If Trim(strfields(17)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Address field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else
                    CheckWidth(Trim(strfields(17)), 30, "Address", iline, boolChk)
                End If

                'To accomodate the CDS PCode 15/11/04
                If Not (UBound(strfields) < 19) Then
                    ' Field 19 exists only in 20-field rows, so 18- and 19-field rows skip the CDS
                    ' Pcode width check.
                    CheckWidth(Trim(strfields(19)), 25, "CDS Pcode", iline, False)
                End If


                'Code Revision 1.2  1/08/2003
                iDataRow = iDataRow + 1

            Else

                ' With boolChk, a short row goes into ErrorTable as "1 | message | first field"
                ' rather than into the list box.
                If boolChk Then
                    drFields = ErrorTable.NewRow()
                    drFields.Item("ErrorRows") = "1 | No sufficient fields in row " & iline & " | " & strfields(0)
                    ErrorTable.Rows.Add(drFields)
                    iErrorRow = iErrorRow + 1
                Else
                    theFileUploadForm.lstValidationError.Items.Add("No sufficient fields in row " & iline)
                    iErrorRow = iErrorRow + 1
                End If


            End If


        End If

        If iErrorRow <> 0 Then

            ' With boolChk, rows with errors are neither echoed nor added to lValidateErrorCount
            ' here. The only failure this function records into ErrorTable is the
            ' insufficient-fields case.
            If boolChk Then
            Else
                lValidateErrorCount = lValidateErrorCount + 1
                theFileUploadForm.lstValidationError.Items.Add(strRow)
                theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
            End If

        End If

        Exit Function

' Any runtime error shows its text and returns. The row is counted as an error, the
' remaining checks for the row are skipped, and the row is not echoed.
theError:

        MsgBox(Err.Description)
        iErrorRow = iErrorRow + 1
        lValidateErrorCount = lValidateErrorCount + 1
        Exit Function

    End Function


    ''' <summary>
    ''' Validates a limits row keyed by NSE exchange account. It needs at least 4 fields; extra
    ''' fields are ignored. iErrorRow is not reset here, so the caller must zero it before each row
    ''' for the count to apply to that row only.
    ''' </summary>
    Public Function CheckRMSLimitsQUALATIA(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer, ByRef strAcct As String, ByVal strType As String)

        On Error GoTo theError

        Dim strfields() As String
        Dim strErrors As String
        Dim j As Integer

        If Not (strRow = "") Then

            'Code Revision 1.1 10/4/2002
            strfields = Split(strRow, "|")
            If UBound(strfields) = 0 Then
                MsgBox("Seperator has to be '|'")
                iErrorRow = iErrorRow + 1
                lValidateErrorCount = lValidateErrorCount + 1
                Exit Function
            End If


            ' Fields 1 to 3 are the three values tested for being numeric below.
            If UBound(strfields) >= 3 Then


                ' The blank test uses the untrimmed value, so a field of spaces passes it and then
                ' fails the lookup below.
                If strfields(0) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else
                    ' Doubling single quotes keeps an ID containing an apostrophe from breaking
                    ' the DataTable filter expression. The first matching row supplies the
                    ' AccountID returned in strAcct, and strAcct is left untouched when no row
                    ' matches.
                    Dim drGet As DataRow() = AcctExchAcctTable.Select("NSEExchAccountID='" & Replace(Trim(strfields(0)), "'", "''") & "'")
                    If drGet.Length > 0 Then
                        strAcct = AcctExchAcctTable.Select("NSEExchAccountID='" & Replace(Trim(strfields(0)), "'", "''") & "'")(0)("AccountID").ToString()
                    Else
                        theFileUploadForm.lstValidationError.Items.Add("Failed to fetch the AccountId field in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If

                End If

                ' IsNumeric is False for an empty string, so a blank value is reported as
                ' non-numeric.
                If Not (IsNumeric(strfields(1))) Then
                    theFileUploadForm.lstValidationError.Items.Add("MBAL to be Numeric in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If

                If Not (IsNumeric(strfields(2))) Then
                    theFileUploadForm.lstValidationError.Items.Add("MLMV to be Numeric in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If

                If Not (IsNumeric(strfields(3))) Then
                    theFileUploadForm.lstValidationError.Items.Add("MOTE to be Numeric in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If

                'Code Revision 1.2  1/08/2003
                iDataRow = iDataRow + 1

            Else

                theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                iErrorRow = iErrorRow + 1

            End If

        End If


        ' Unlike CheckAccountAddModify, this function has no ErrorTable mode: every failing row is
        ' echoed to the list box and counted once in lValidateErrorCount.
        If iErrorRow <> 0 Then

            'Code Revision 1.4  20030429
            lValidateErrorCount = lValidateErrorCount + 1
            theFileUploadForm.lstValidationError.Items.Add(strRow)
            theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")

        End If

        Exit Function

theError:

        MsgBox(Err.Description)
        iErrorRow = iErrorRow + 1
        lValidateErrorCount = lValidateErrorCount + 1
        Exit Function

    End Function


    ''' <summary>
    ''' Validates a futures-and-options position row of exactly 11 fields, keyed by NFO exchange
    ''' account. strAcct and iErrorRow behave as in CheckRMSLimitsQUALATIA.
    ''' </summary>
    Public Function CheckClientPositionNSEFOJPM(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer, ByRef strAcct As String)

        On Error GoTo theError


        Dim strfields() As String
        Dim strErrors As String
        Dim j As Integer

        If Not (strRow = "") Then


            'Code Revision 1.1 10/4/2002
            strfields = Split(strRow, "|")
            If UBound(strfields) = 0 Then
                MsgBox("Seperator has to be '|'")
                iErrorRow = iErrorRow + 1
                lValidateErrorCount = lValidateErrorCount + 1
                Exit Function
            End If


            ' Only exactly 11 fields are accepted (UBound 10). A 12-field row is reported as
            ' insufficient. Fields 1, 8, 9 and 10 are not examined, and this function does not
            ' advance iDataRow.
            If UBound(strfields) = 10 Then

                'Code Revision 1.1 10/4/2002
                If Trim(strfields(0)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else
                    ' Same lookup as in CheckRMSLimitsQUALATIA, but matched on NFOExchAccountID.
                    Dim drGet As DataRow() = AcctExchAcctTable.Select("NFOExchAccountID='" & Replace(Trim(strfields(0)), "'", "''") & "'")
                    If drGet.Length > 0 Then
                        strAcct = AcctExchAcctTable.Select("NFOExchAccountID='" & Replace(Trim(strfields(0)), "'", "''") & "'")(0)("AccountID").ToString()
                    Else
                        theFileUploadForm.lstValidationError.Items.Add("Failed to fetch the AccountId field in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If

                End If

                ' The Instrument Name is tested and width-checked without trimming, so surrounding
                ' spaces count toward the 6-character limit.
                If strfields(2) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Instrument Name field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else
                    CheckWidth(strfields(2), 6, "Instrument Name", iline, False)
                End If

                If Trim(strfields(3)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Symbol field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else
                    CheckWidth(Trim(strfields(3)), 10, "Symbol", iline, False)
                End If

                Dim strExpart() As String
                Dim iTest As Integer


                If Trim(strfields(4)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Expiry Date field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else

                    ' The expiry is upper-cased before splitting, so a lower-case month
                    ' abbreviation is accepted. Only the three-letter month before the first dash
                    ' is checked against the list.
                    strExpart = Split(UCase(Trim(strfields(4))), "-")

                    If strExpart(0) <> "JAN" And strExpart(0) <> "FEB" And strExpart(0) <> "MAR" And strExpart(0) <> "APR" And strExpart(0) <> "MAY" And strExpart(0) <> "JUN" And strExpart(0) <> "JUL" And strExpart(0) <> "AUG" And strExpart(0) <> "SEP" And strExpart(0) <> "OCT" And strExpart(0) <> "NOV" And strExpart(0) <> "DEC" Then
                        theFileUploadForm.lstValidationError.Items.Add("Month format has to be MMM-yy for " & iline)
                        iErrorRow = iErrorRow + 1
                    Else

                        ' The OrElse guard keeps strExpart(1) from being read when there is no
                        ' dash. For example, "MAR" alone gives UBound 0 and is reported here
                        ' rather than raising an index error. Any two characters after the dash
                        ' pass, because only the length is tested.
                        If UBound(strExpart) < 1 OrElse Not (Len(strExpart(1)) = 2) Then
                            theFileUploadForm.lstValidationError.Items.Add("Month format has to be MMM-yy for " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If

                If Trim(strfields(5)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("StrikePrice field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If

                ' Val of a blank or non-numeric strike is 0, so the option type is demanded only
                ' for a positive strike. For example, strike "250" requires P.E, P.A, C.E or C.A
                ' in field 6, while strike "0" leaves field 6 unchecked.
                If Val(Trim(strfields(5))) > 0 Then
                    If Trim(strfields(6)) <> "P.E" And Trim(strfields(6)) <> "P.A" And Trim(strfields(6)) <> "C.E" And Trim(strfields(6)) <> "C.A" Then
                        theFileUploadForm.lstValidationError.Items.Add("OptionType field to be P.E/P.A/C.E/C.A for OPT in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If

                ' The Buy/Sell comparison is case-sensitive after trimming, so "b" is rejected.
                If Trim(strfields(7)) <> "B" And Trim(strfields(7)) <> "S" Then
                    theFileUploadForm.lstValidationError.Items.Add("Buy or Sell to be B/S in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If


            Else

                theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                iErrorRow = iErrorRow + 1

            End If

        End If

        ' A failing row counts once in lValidateErrorCount no matter how many of its fields
        ' failed.
        If iErrorRow <> 0 Then

            'Code Revision 1.4  20030429
            lValidateErrorCount = lValidateErrorCount + 1
            theFileUploadForm.lstValidationError.Items.Add(strRow)
            theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")

        End If

        Exit Function

theError:

        MsgBox(Err.Description)
        iErrorRow = iErrorRow + 1
        lValidateErrorCount = lValidateErrorCount + 1
        Exit Function

    End Function

End Module
