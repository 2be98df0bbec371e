' Validates rows of pipe-delimited upload files, one row per call, for margin and price-range data
' across the NSE, BSE and derivative segments. Each check function splits the row on '|' and
' applies per-segment rules for field count, blanks, width and numbers. Each failure writes a
' message into theFileUploadForm.lstValidationError and adds to the caller's ByRef iErrorRow. Once
' per faulty row, the shared lValidateErrorCount rises, and the row text is echoed to the list
' with a dashed separator under it. CheckWidth and CheckSpace are small helpers for single fields.
Option Strict Off
Option Explicit On

Partial Module modGeneral
  
    ''' <summary>
    ''' Field layouts by strType are Symbol|Series|Adhoc|Scrip for NSE and Scripcode|Adhoc|Scrip for
    ''' BSE. NSEFO and NSEL use Instrument|Symbol|Expiry|Strike|OptionType|Adhoc|Scrip. The last
    ''' margin field may be left off, but at least one of the two margins must be filled. No return
    ''' value is set; results come back only through iErrorRow and the list. The closing test reads
    ''' the whole value of iErrorRow, not just this call's increments, so it should be zero on entry
    ''' for each row.
    ''' </summary>
    Public Function CheckScripMargin(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer, ByVal strType As String)
        On Error GoTo ErrTrap

        Dim StrData() As String
        ' An empty row skips every segment check and goes to the "No sufficient fields" message in
        ' the Else.
        If strRow <> "" Then
            StrData = Split(strRow, "|")

            ' With no '|' the split gives one element. The row is then counted in iErrorRow and the
            ' faulty-row count and abandoned after the message box, with no list entry.
            If UBound(StrData) = 0 Then

                MsgBox("Seperator has to be '|'")
                iErrorRow = iErrorRow + 1
                lValidateErrorCount = lValidateErrorCount + 1
                Exit Function
            End If

            ' NSE needs at least three fields (UBound 2), so indexes 0 to 2 are safe to read, and
            ' index 3 is read only behind a UBound test. Symbol and Series are trimmed before both
            ' the blank test and the width test.
            If strType = "NSE" Then
                If UBound(StrData) >= 2 Then
                    If Trim(StrData(0)) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Symbol field is blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                        CheckWidth(Trim(StrData(0)), 10, "Symbol", iline)
                    End If

                    If Trim(StrData(1)) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Series field is blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                        CheckWidth(Trim(StrData(1)), 2, "Series", iline)
                    End If
                    ' With four or more fields the row fails only when both margins are blank; for
                    ' example "INFY|EQ||" splits into four elements with fields 2 and 3 empty and
                    ' gets one message.
                    If UBound(StrData) >= 3 Then
                        If Trim(StrData(2)) = "" And Trim(StrData(3)) = "" Then
                            theFileUploadForm.lstValidationError.Items.Add("Adhoc/Scrip Margin value has to be numeric in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                    ' With exactly three fields there is no Scrip value, so the Adhoc value alone
                    ' must be filled: "INFY|EQ|" fails here.
                    If UBound(StrData) = 2 Then
                        If Trim(StrData(2)) = "" Then
                            theFileUploadForm.lstValidationError.Items.Add("Adhoc/Scrip Margin value has to be numeric in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                    ' A filled Adhoc value must pass IsNumeric; a blank one is let through here
                    ' because the two tests above already handle the case where both margins are
                    ' missing.
                    If Trim(StrData(2)) <> "" Then
                        If IsNumeric(StrData(2)) = False Then
                            theFileUploadForm.lstValidationError.Items.Add("Adhoc Margin value has to be numeric in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                    ' Field 3 is tested only when the row has exactly four fields; an empty field
                    ' 3, as in "INFY|EQ|12.5|", passes because a blank Scrip is allowed once Adhoc
                    ' is filled.
                    If UBound(StrData) = 3 Then
                        If Trim(StrData(3)) <> "" Then
                            If IsNumeric(StrData(3)) = False Then
                                theFileUploadForm.lstValidationError.Items.Add("Scrip Margin value has to be numeric in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If

                Else
                    ' Fewer than three fields cannot hold a margin value, so the row gets the
                    ' generic margin message whatever is actually missing.
                    theFileUploadForm.lstValidationError.Items.Add("Adhoc/Scrip Margin value has to be numeric in Row " & iline)
                    iErrorRow = iErrorRow + 1

                End If
            ElseIf strType = "BSE" Then
                ' BSE needs at least two fields and applies the NSE margin rules shifted one index
                ' left. Scripcode has no separate blank test because IsNumeric rejects an empty
                ' string.
                If UBound(StrData) >= 1 Then

                    If IsNumeric(StrData(0)) = False Then
                        theFileUploadForm.lstValidationError.Items.Add("Scripcode value has to be numeric in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                    If UBound(StrData) >= 2 Then
                        If Trim(StrData(1)) = "" And Trim(StrData(2)) = "" Then
                            theFileUploadForm.lstValidationError.Items.Add("Adhoc/Scrip Margin value has to be numeric in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If

                    If UBound(StrData) = 1 Then
                        If Trim(StrData(1)) = "" Then
                            theFileUploadForm.lstValidationError.Items.Add("Adhoc/Scrip Margin value has to be numeric in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                    ' Example: "500209|abc" has UBound 1, and field 1 is filled but not numeric,
                    ' so it gets the Adhoc message once and no other.
                    If Trim(StrData(1)) <> "" Then
                        If IsNumeric(StrData(1)) = False Then
                            theFileUploadForm.lstValidationError.Items.Add("Adhoc Margin value has to be numeric in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                    If UBound(StrData) = 2 Then
                        If Trim(StrData(2)) <> "" Then

                            If IsNumeric(StrData(2)) = False Then
                                theFileUploadForm.lstValidationError.Items.Add("Scrip Margin  value has to be numeric in Row" & iline)
                                iErrorRow = iErrorRow + 1

                            End If
                        End If
                    End If
                Else
                    theFileUploadForm.lstValidationError.Items.Add("Adhoc/Scrip Margin value has to be numeric in Row " & iline)
                    iErrorRow = iErrorRow + 1


                End If
            ElseIf strType = "NSEFO" Or strType = "NSEL" Then


                ' NSEFO and NSEL share this branch and need at least six fields, so indexes 0 to 5
                ' are safe, and index 6 is read only behind a UBound test. Unlike the NSE branch,
                ' fields 0 to 4 are not trimmed. A field holding only spaces therefore counts as
                ' filled, and its spaces count toward the width limit.
                If UBound(StrData) >= 5 Then

                    If StrData(0) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Instrument Name field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    Else

                        CheckWidth(StrData(0), 6, "Instrument Name", iline)
                    End If

                    If StrData(1) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Symbol field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    Else

                        CheckWidth(StrData(1), 10, "Symbol", iline)
                    End If


                    ' NSEL rows skip the expiry, strike and option type checks; fields 2 to 4 must
                    ' still exist for the count test above, but their content is not examined.
                    If strType <> "NSEL" Then
                        If StrData(2) = "" Then
                            theFileUploadForm.lstValidationError.Items.Add("Expiry Date field blank in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        Else
                            ' The expiry text is upper-cased first, so CheckExpiryDate only ever
                            ' sees upper-case input.
                            CheckExpiryDate(UCase(StrData(2)), 6, "Expiry Date", iline)
                        End If
                        ' Strike price is only tested for being blank, not for being numeric.
                        If StrData(3) = "" Then
                            theFileUploadForm.lstValidationError.Items.Add("StrikePrice field blank in Row" & iline)
                            iErrorRow = iErrorRow + 1

                        End If


                        ' The option type rule is chosen from the first three characters of the
                        ' instrument name. "OPTSTK" gives "OPT" and requires PE, PA, CE or CA.
                        ' "FUTIDX" gives "FUT" and requires XX. Any other prefix, or a name
                        ' shorter than three characters, leaves field 4 unchecked.
                        If Mid(StrData(0), 1, 3) = "OPT" Then
                            If StrData(4) <> "PE" And StrData(4) <> "PA" And StrData(4) <> "CE" And StrData(4) <> "CA" Then
                                theFileUploadForm.lstValidationError.Items.Add("OptionType field to be PE/PA/CE/CA for OPT in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        ElseIf Mid(StrData(0), 1, 3) = "FUT" Then
                            If StrData(4) <> "XX" Then
                                theFileUploadForm.lstValidationError.Items.Add("OptionType field has to be XX for FUT in Row" & iline)
                                iErrorRow = iErrorRow + 1

                            End If

                        End If
                    End If
                    ' Margins sit at indexes 5 and 6 here and follow the same rules as the NSE
                    ' branch: both blank fails, a lone Adhoc must be filled, and filled values
                    ' must be numeric.
                    If UBound(StrData) >= 6 Then
                        If Trim(StrData(5)) = "" And Trim(StrData(6)) = "" Then
                            theFileUploadForm.lstValidationError.Items.Add("Adhoc/Scrip Margin value has to be numeric in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If


                    If UBound(StrData) = 5 Then

                        If Trim(StrData(5)) = "" Then
                            theFileUploadForm.lstValidationError.Items.Add("Adhoc/Scrip Margin value has to be numeric in Row " & iline)
                            iErrorRow = iErrorRow + 1

                        End If

                    End If
                    If Trim(StrData(5)) <> "" Then

                        If IsNumeric(StrData(5)) = False Then
                            theFileUploadForm.lstValidationError.Items.Add("Adhoc Margin to be numeric in Row" & iline)
                            iErrorRow = iErrorRow + 1

                        End If
                    End If

                    ' Field 6 is tested for being numeric only when the row has exactly seven
                    ' fields.
                    If UBound(StrData) = 6 Then
                        If Trim(StrData(6)) <> "" Then
                            If IsNumeric(StrData(6)) = False Then
                                theFileUploadForm.lstValidationError.Items.Add("Scrip Margin  to be numeric in Row" & iline)
                                iErrorRow = iErrorRow + 1

                            End If
                        End If
                    End If

                Else
                    ' Fewer than six fields is reported with the generic margin message,
                    ' regardless of which field is missing.
                    theFileUploadForm.lstValidationError.Items.Add("Adhoc/Scrip Margin value has to be numeric in Row " & iline)
                    iErrorRow = iErrorRow + 1


                End If

            End If
        Else
            ' A row of only spaces does not come here; it is not empty, so it splits into one
            ' element and hits the separator message box instead.
            theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
            iErrorRow = iErrorRow + 1
        End If
        ' Each check above only adds to iErrorRow, so any failure in this row makes it nonzero.
        ' lValidateErrorCount then rises once per row, however many messages were added, and the
        ' raw row is listed under its messages.
        If iErrorRow <> 0 Then
            lValidateErrorCount = lValidateErrorCount + 1
            theFileUploadForm.lstValidationError.Items.Add(strRow)
            theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")

        End If

        ' Keeps normal completion from falling through into the error handler below.
        Exit Function

' Any runtime error, including an unset theFileUploadForm, lands here. The rest of the checks are
' skipped for this row, and it is counted as faulty.
ErrTrap:
        MsgBox(Err.Description)
        iErrorRow = iErrorRow + 1
        lValidateErrorCount = lValidateErrorCount + 1

    End Function

    ''' <summary>
    ''' Uses the same splitting, messaging and tallying as CheckScripMargin, but each segment needs
    ''' an exact field count. NSE needs four (Symbol|Series|High|Low), BSE needs three
    ''' (Scripcode|High|Low) and NSEFO needs seven, with High and Low at 5 and 6. A row with any
    ''' other count, or any other strType, adds no message and leaves iErrorRow as it came in.
    ''' </summary>
    Public Function CheckPriceRange(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer, ByVal strType As String)
        On Error GoTo ErrTrap

        Dim StrData() As String
        If strRow <> "" Then
            StrData = Split(strRow, "|")

            If UBound(StrData) = 0 Then
                MsgBox("Seperator has to be '|'")
                iErrorRow = iErrorRow + 1
                lValidateErrorCount = lValidateErrorCount + 1
                Exit Function
            End If

            If strType = "NSE" Then
                If UBound(StrData) = 3 Then
                    If Trim(StrData(0)) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Symbol field is blank in Row" & iline)
                        iErrorRow = iErrorRow + 1

                    Else

                        CheckWidth(Trim(StrData(0)), 10, "Symbol", iline)
                    End If

                    If Trim(StrData(1)) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Series field is blank in Row" & iline)
                        iErrorRow = iErrorRow + 1

                    Else

                        CheckWidth(Trim(StrData(1)), 2, "Series", iline)

                    End If

                    ' High and low must each pass IsNumeric, which also rejects blanks; the two
                    ' are never compared, so a high below the low passes.
                    If IsNumeric(StrData(2)) = False Then
                        theFileUploadForm.lstValidationError.Items.Add("High price range value has to be numeric in Row" & iline)
                        iErrorRow = iErrorRow + 1

                    End If
                    If IsNumeric(StrData(3)) = False Then
                        theFileUploadForm.lstValidationError.Items.Add("Low price range value has to be numeric in Row" & iline)
                        iErrorRow = iErrorRow + 1

                    End If

                End If
            ElseIf strType = "BSE" Then
                If UBound(StrData) = 2 Then
                    If IsNumeric(StrData(0)) = False Then
                        theFileUploadForm.lstValidationError.Items.Add("Scripcode value has to be numeric in Row" & iline)
                        iErrorRow = iErrorRow + 1

                    End If
                    If IsNumeric(StrData(1)) = False Then
                        theFileUploadForm.lstValidationError.Items.Add("High price range value has to be numeric in Row" & iline)
                        iErrorRow = iErrorRow + 1

                    End If
                    If IsNumeric(StrData(2)) = False Then
                        theFileUploadForm.lstValidationError.Items.Add("Low price range value has to be numeric in Row" & iline)
                        iErrorRow = iErrorRow + 1

                    End If
                End If
            ElseIf strType = "NSEFO" Then

                ' The identifying fields follow the NSEFO rules of CheckScripMargin, including the
                ' "OPT"/"FUT" prefix test for field 4, and there is no NSEL case here.
                If UBound(StrData) = 6 Then

                    If StrData(0) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Instrument Name field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                        CheckWidth(StrData(0), 6, "Instrument Name", iline)

                    End If

                    If StrData(1) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Symbol field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                        CheckWidth(StrData(1), 10, "Symbol", iline)

                    End If

                    If StrData(2) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Expiry Date field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1

                    Else

                        CheckExpiryDate(UCase(StrData(2)), 6, "Expiry Date", iline)
                    End If
                    If StrData(3) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("StrikePrice field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1

                    End If

                    If Mid(StrData(0), 1, 3) = "OPT" Then
                        If StrData(4) <> "PE" And StrData(4) <> "PA" And StrData(4) <> "CE" And StrData(4) <> "CA" Then
                            theFileUploadForm.lstValidationError.Items.Add("OptionType field to be PE/PA/CE/CA for OPT in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    ElseIf Mid(StrData(0), 1, 3) = "FUT" Then
                        If StrData(4) <> "XX" Then
                            theFileUploadForm.lstValidationError.Items.Add("OptionType field has to be XX for FUT in Row" & iline)
                            iErrorRow = iErrorRow + 1

                        End If

                    End If
                    If IsNumeric(StrData(5)) = False Then
                        theFileUploadForm.lstValidationError.Items.Add("High price rangeto be numeric in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If

                    If IsNumeric(StrData(6)) = False Then
                        theFileUploadForm.lstValidationError.Items.Add("Low price range to be numeric in Row" & iline)
                        iErrorRow = iErrorRow + 1

                    End If


                End If
            End If
        Else
            theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
            iErrorRow = iErrorRow + 1
        End If
        If iErrorRow <> 0 Then
            lValidateErrorCount = lValidateErrorCount + 1
            theFileUploadForm.lstValidationError.Items.Add(strRow)
            theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")

        End If

        Exit Function

' Recovery matches CheckScripMargin: the error text is shown and the row is counted as faulty, but
' the row text is not echoed to the list.
ErrTrap:
        MsgBox(Err.Description)
        iErrorRow = iErrorRow + 1
        lValidateErrorCount = lValidateErrorCount + 1

    End Function
    ''' <summary>
    ''' Compares the character count against iLen; for example an 11-character symbol against limit
    ''' 10 adds "FieldLength of Symbol is greater than 10". iErrorRow is not a parameter here, so
    ''' the increment goes to a variable declared outside this method rather than to a calling
    ''' check's own ByRef parameter.
    ''' </summary>
    Public Function CheckWidth(ByVal StrField As String, ByVal iLen As Integer, ByVal StrFieldName As String, ByVal irow As Integer, Optional ByVal boolchk As Boolean = False)
        If Len(StrField) > iLen Then

            theFileUploadForm.lstValidationError.Items.Add("FieldLength of " & StrFieldName & " is greater than " & iLen & " in Row" & irow)
            iErrorRow = iErrorRow + 1
        End If
    End Function
    ''' <summary>
    ''' Returns True when the field holds at least one ordinary space anywhere, leading and trailing
    ''' ones included; tabs do not count. A Nothing argument makes Contains throw, the exception is
    ''' shown in a message box, and the function returns its default False.
    ''' </summary>
    Public Function CheckSpace(ByVal StrField As String) As Boolean
        Try
            If StrField.Contains(" ") Then
                CheckSpace = True
            Else
                CheckSpace = False
            End If
        Catch ex As Exception
            MsgBox("CheckSpace" & ex.Message)
        End Try

    End Function
End Module
