' Validates comma-separated distribution-profile rows of seven fields (name, description,
' exchange, symbol or ISIN, USER/POV type, interval time and volume percentage), reporting each
' problem to theFileUploadForm.lstValidationError. Errors are counted in two places: per problem
' in the caller's ByRef iErrorRow, and once per failed row in the shared lValidateErrorCount. A
' row with no errors is merged into the shared DistributionList under a
' "name,symbol,type,exchange" key, and repeated keys have their percentages summed and checked
' against 100. CheckDistributionData handles plain symbols. CheckDistributionDataISIN also accepts
' ISINs when cboOptions reads "Distribution Data ISIN" and turns each ISIN into a symbol through
' SecurityTable or ISINmasTable before building the key. The caller should pass iErrorRow as zero
' for each row, because any nonzero value blocks the merge and triggers the closing error block.
Partial Module modGeneral

    Sub CheckDistributionData(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        Try
            Dim strtoken As String
            Dim strData() As String
            Dim iDistProfile As Integer

            ' iDistProfile is set here but plays no part in any check below.
            iDistProfile = 0

            ' An empty row adds no message and nothing to DistributionList.
            If strRow = "" Then
            Else
                ' Split honours no quoting, so a comma inside a field shifts every later column
                ' and usually fails the seven-field test.
                strData = Split(strRow, ",")
                ' A non-empty row with no comma stops with a message box and is counted in iErrorRow
                ' and lValidateErrorCount; nothing goes to the error list.
                If UBound(strData) = 0 Then
                    ' Seperator has not been registered
                    MsgBox("Seperator has to be ','")
                    iErrorRow = iErrorRow + 1
                    lValidateErrorCount = lValidateErrorCount + 1
                    Exit Sub
                Else
                    ' Exactly seven fields, indexes 0 to 6, are required; a row with six or eight
                    ' fields gets only the "No sufficient fields" message.
                    If UBound(strData) = 6 Then
                        ' The blank tests compare the raw field without trimming, so a name made
                        ' only of spaces passes.
                        If strData(0) = "" Then
                            theFileUploadForm.lstValidationError.Items.Add("Distribution Name field blank in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                        If strData(1) = "" Then
                            theFileUploadForm.lstValidationError.Items.Add("Description field blank in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If


                        ' A trimmed, case-insensitive DEFAULT in the symbol column skips every
                        ' security lookup, and only the exchange is checked, in the Else branch.
                        If Trim(UCase(strData(3))) <> "DEFAULT" Then
                            ' The exchange comparisons are exact and untrimmed, so "nse" or " NSE"
                            ' falls through to the SegmentList search instead of the NSE lookup.
                            If strData(2) = "NSE" Then
                                Dim iCols As Integer
                                Dim strValue, strSeries As String

                                ' Taking getCol as returning the indx-th "-"-separated piece,
                                ' pieces 1 to iCols-1 are rejoined as the symbol and the last
                                ' piece is the series. For example, "M-M-EQ" gives three pieces,
                                ' symbol "M-M" and series "EQ", so symbols containing hyphens
                                ' survive.
                                iCols = getColCount(strData(3), "-")
                                strValue = ""

                                For indx = 1 To iCols - 1
                                    strValue = strValue & getCol(strData(3), "-", indx) & "-"
                                Next indx

                                ' Drops the trailing hyphen added by the loop. With no hyphen at
                                ' all the loop does not run, strValue stays empty, and the row
                                ' takes the mismatch branch.
                                If Len(strValue) > 0 Then
                                    strValue = Left(strValue, Len(strValue) - 1)
                                End If
                                strSeries = getCol(strData(3), "-", iCols)

                                If strValue <> "" And strSeries <> "" Then
                                    ' Only the exchange, symbol and series arguments are filled;
                                    ' an empty token is treated as no match in the security data.
                                    strtoken = GetToken(Trim(strData(2)), Trim(strValue), Trim(strSeries), "", "", 0, "", "", "", "", "", "")
                                    ' Early exits write strRow, the separator and the
                                    ' lValidateErrorCount increment themselves, because Exit Sub
                                    ' skips the closing block; checks on the later fields are
                                    ' never reported for this row.
                                    If strtoken = "" Then
                                        theFileUploadForm.lstValidationError.Items.Add("Mismatch with the nnfSecurity file uploaded")
                                        theFileUploadForm.lstValidationError.Items.Add(strRow)
                                        theFileUploadForm.lstValidationError.Items.Add("----------------------------------------------")
                                        iErrorRow = iErrorRow + 1
                                        lValidateErrorCount = lValidateErrorCount + 1
                                        Exit Sub
                                    End If
                                Else
                                    theFileUploadForm.lstValidationError.Items.Add("Mismatch with the nnfSecurity file uploaded")
                                    theFileUploadForm.lstValidationError.Items.Add(strRow)
                                    theFileUploadForm.lstValidationError.Items.Add("----------------------------------------------")
                                    iErrorRow = iErrorRow + 1
                                    lValidateErrorCount = lValidateErrorCount + 1
                                    Exit Sub
                                End If
                            ElseIf strData(2) = "BSE" Then
                                Try
                                    Dim masrows() As DataRow
                                    ' The TradingSymbol lookup is made only when the form is in
                                    ' "Distribution Data" mode.
                                    If theFileUploadForm.cboOptions.Text = "Distribution Data" Then
                                        ' Single quotes are doubled for the DataTable.Select
                                        ' filter syntax, so O'NEIL becomes
                                        ' TradingSymbol='O''NEIL'.
                                        masrows = SCRIPmasTable.Select("TradingSymbol='" & Replace(Trim(strData(3)), "'", "''") & "'")
                                    End If
                                    If masrows.Length > 0 Then
                                        ' valid Security Ref Key
                                    Else
                                        theFileUploadForm.lstValidationError.Items.Add("Invalid Scrip in Row " & iline)
                                        theFileUploadForm.lstValidationError.Items.Add(strRow)
                                        theFileUploadForm.lstValidationError.Items.Add("----------------------------------------------")
                                        iErrorRow = iErrorRow + 1
                                        lValidateErrorCount = lValidateErrorCount + 1
                                        Exit Sub
                                    End If
                                Catch ex As Exception

                                End Try
                            ElseIf strData(2) = "BOTH" Then
                                Try
                                    Dim masrows() As DataRow
                                    ' For BOTH, the symbol column is matched against ScripRefKey
                                    ' rather than TradingSymbol.
                                    masrows = SCRIPmasTable.Select("ScripRefKey='" & Replace(Trim(strData(3)), "'", "''") & "'")
                                    If masrows.Length > 0 Then
                                        ' valid Security Ref Key
                                    Else
                                        theFileUploadForm.lstValidationError.Items.Add("Invalid ScripRefKey in Row " & iline)
                                        theFileUploadForm.lstValidationError.Items.Add(strRow)
                                        theFileUploadForm.lstValidationError.Items.Add("----------------------------------------------")
                                        iErrorRow = iErrorRow + 1
                                        lValidateErrorCount = lValidateErrorCount + 1
                                        Exit Sub
                                    End If
                                Catch ex As Exception

                                End Try
                            Else
                                Dim iSegment As Integer
                                ' Array.BinarySearch needs SegmentList sorted in the default
                                ' comparer's order, and a negative result means the exchange is
                                ' absent. Unlike the lookups above, this failure is not an early
                                ' exit, so the remaining fields are still checked.
                                iSegment = Array.BinarySearch(SegmentList, strData(2))
                                If iSegment < 0 Then
                                    ' strSegmentList is shown as the text of the allowed segments.
                                    theFileUploadForm.lstValidationError.Items.Add("Segment Enabled to be " & strSegmentList & " in Row " & iline)
                                    iErrorRow = iErrorRow + 1
                                End If
                            End If
                        Else
                            ' For DEFAULT rows, BOTH is accepted without being present in
                            ' SegmentList.
                            If strData(2) <> "BOTH" Then
                                Dim iDisplay As Integer
                                iDisplay = Array.BinarySearch(SegmentList, strData(2))
                                If iDisplay < 0 Then
                                    theFileUploadForm.lstValidationError.Items.Add("Segment Enabled to be " & strSegmentList & " in Row " & iline)
                                    iErrorRow = iErrorRow + 1
                                End If
                            End If
                        End If

                        ' Tests the raw symbol field, again without trimming.
                        If strData(3) = "" Then
                            theFileUploadForm.lstValidationError.Items.Add("Trading Symbol field blank in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If

                        ' Must be exactly USER or POV after trimming; lower case such as "user" is
                        ' rejected.
                        If Trim(strData(4)) <> "USER" And Trim(strData(4)) <> "POV" Then
                            theFileUploadForm.lstValidationError.Items.Add("Distribution Type field to be USER or POV in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If

                        Dim strInterval As String
                        Try
                            ' CDate serves only as a parse test: values such as "09:30" or "9:30
                            ' AM" convert, while "abc" throws and is reported. The converted value
                            ' is not used afterwards.
                            strInterval = CDate(strData(5))
                        Catch ex As Exception
                            theFileUploadForm.lstValidationError.Items.Add("Intervals Type invalid in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End Try

                        ' Only blankness is checked here. Val later reads "25%" as 25 and "abc" as
                        ' 0, so a non-numeric percentage adds nothing to the total.
                        If strData(6) = "" Then
                            theFileUploadForm.lstValidationError.Items.Add("Volume Percentages field blank in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If

                        Dim strArr(1) As String
                        ' The key joins trimmed name, trimmed symbol and trimmed type with the
                        ' untrimmed exchange, for example "PROF1,ABC-EQ,USER,NSE". strArr(1) keeps
                        ' the raw percentage text.
                        strArr(0) = Trim(strData(0)) & "," & Trim(strData(3)) & "," & Trim(strData(4)) & "," & strData(2)
                        strArr(1) = strData(6)

                        Dim iCount As Integer
                        Dim iAdded As Boolean
                        iAdded = False
                        ' Only a row with no problems so far, given that the caller passed zero,
                        ' touches DistributionList, so invalid rows never change the totals.
                        If iErrorRow = 0 Then
                            iCount = DistributionList.Count
                            If iCount > 0 Then
                                ' A linear scan stops at the first item whose key matches; items
                                ' are string arrays of key and percentage.
                                For Indx = 0 To DistributionList.Count - 1
                                    If DistributionList.Item(Indx)(0) = Trim(strData(0)) & "," & Trim(strData(3)) & "," & Trim(strData(4)) & "," & strData(2) Then
                                        ' The sum is written back as invariant-culture text, which
                                        ' matches Val's period-decimal parsing: "40" plus "35.5"
                                        ' is stored as "75.5".
                                        DistributionList.Item(Indx)(1) = (Val(DistributionList.Item(Indx)(1)) + Val(strData(6))).ToString(System.Globalization.CultureInfo.InvariantCulture)
                                        ' The check runs after the write-back, so an over-limit
                                        ' total stays stored. For example, 75.5 plus a later 30
                                        ' leaves 105.5 and reports that later row.
                                        If Val(DistributionList.Item(Indx)(1)) > 100 Then
                                            theFileUploadForm.lstValidationError.Items.Add("Volume total Percentage exceeds 100% in Row " & iline)
                                            iErrorRow = iErrorRow + 1
                                        End If
                                        iAdded = True
                                        Exit For
                                    End If
                                Next

                                ' A key not yet present is appended, and a single row above 100 is
                                ' reported at once.
                                If iAdded = False Then
                                    DistributionList.Add(strArr)
                                    If Val(strData(6)) > 100 Then
                                        theFileUploadForm.lstValidationError.Items.Add("Volume total Percentage exceeds 100% in Row " & iline)
                                        iErrorRow = iErrorRow + 1
                                    End If
                                End If
                            Else
                                ' With an empty list the row is appended directly, with the same
                                ' single-row limit of 100.
                                DistributionList.Add(strArr)
                                If Val(strData(6)) > 100 Then
                                    theFileUploadForm.lstValidationError.Items.Add("Volume total Percentage exceeds 100% in Row " & iline)
                                    iErrorRow = iErrorRow + 1
                                End If
                            End If
                        End If
                    Else
                        ' The number of fields, not a field value, decides this message; a row
                        ' with no comma never reaches it.
                        theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
            End If
            ' Any nonzero iErrorRow counts as True, so a row with several problems still adds only
            ' one to lValidateErrorCount, followed by the raw row and a separator.
            If iErrorRow Then

                lValidateErrorCount = lValidateErrorCount + 1
                theFileUploadForm.lstValidationError.Items.Add(strRow)
                theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")

            End If
        Catch ex As Exception

        End Try
  
    End Sub

    ''' <summary>
    ''' Same row checks and merge as CheckDistributionData, but the symbol column is read according
    ''' to cboOptions. In "Distribution Data ISIN" mode it holds an ISIN, which is validated against
    ''' GetToken or ISINmasTable and then replaced by its symbol or ScripRefKey in the
    ''' DistributionList key.
    ''' </summary>
    Sub CheckDistributionDataISIN(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        Try

            Dim strtoken As String
            Dim strScrip As String
            Dim strData() As String
            Dim iDistProfile As Integer
            Dim strScripToken() As String
            Dim strSymbol As String
            Dim strSeries As String
            Dim masrows() As DataRow

            iDistProfile = 0
            strSymbol = ""
            strSeries = ""


            ' As before, an empty row adds no message and nothing to DistributionList.
            If strRow = "" Then

            Else
                strData = Split(strRow, ",")
                ' Same rule as in CheckDistributionData: no comma means a message box and a counted
                ' error.
                If UBound(strData) = 0 Then
                    ' Seperator has not been registered
                    MsgBox("Seperator has to be ','")
                    iErrorRow = iErrorRow + 1
                    lValidateErrorCount = lValidateErrorCount + 1
                    Exit Sub
                Else
                    ' Seven fields, indexes 0 to 6, are required here as well.
                    If UBound(strData) = 6 Then
                        If strData(0) = "" Then
                            theFileUploadForm.lstValidationError.Items.Add("Distribution Name field blank in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                        If strData(1) = "" Then
                            theFileUploadForm.lstValidationError.Items.Add("Description field blank in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If


                        ' DEFAULT rows skip the lookups; their exchange is checked in the ElseIf
                        ' further down.
                        If Trim(UCase(strData(3))) <> "DEFAULT" Then
                            If strData(2) = "NSE" Then
                                ' In ISIN mode the ISIN is passed as GetToken's last argument with
                                ' symbol and series left empty, and an empty token means no match.
                                If theFileUploadForm.cboOptions.Text = "Distribution Data ISIN" Then
                                    strtoken = GetToken(Trim(strData(2)), "", "", "", "", 0, "", "", "", "", "", strData(3))
                                    If strtoken = "" Then
                                        theFileUploadForm.lstValidationError.Items.Add("Mismatch with the nnfSecurity file uploaded")
                                        theFileUploadForm.lstValidationError.Items.Add(strRow)
                                        theFileUploadForm.lstValidationError.Items.Add("----------------------------------------------")
                                        iErrorRow = iErrorRow + 1
                                        lValidateErrorCount = lValidateErrorCount + 1
                                        Exit Sub
                                    End If
                                Else
                                    ' Outside ISIN mode the field must split into exactly two
                                    ' pieces: "ABC-EQ" is looked up, while "M-M-EQ" gives three
                                    ' pieces and is reported as a mismatch, unlike the rejoining
                                    ' in CheckDistributionData.
                                    strScripToken = Split(strData(3), "-")
                                    If UBound(strScripToken) = 1 Then
                                        strtoken = GetToken(Trim(strData(2)), Trim(strScripToken(0)), Trim(strScripToken(1)), "", "", 0, "", "", "", "", "", "")
                                        If strtoken = "" Then
                                            theFileUploadForm.lstValidationError.Items.Add("Mismatch with the nnfSecurity file uploaded")
                                            theFileUploadForm.lstValidationError.Items.Add(strRow)
                                            theFileUploadForm.lstValidationError.Items.Add("----------------------------------------------")
                                            iErrorRow = iErrorRow + 1
                                            lValidateErrorCount = lValidateErrorCount + 1
                                            Exit Sub
                                        End If
                                    Else
                                        theFileUploadForm.lstValidationError.Items.Add("Mismatch with the nnfSecurity file uploaded")
                                        theFileUploadForm.lstValidationError.Items.Add(strRow)
                                        theFileUploadForm.lstValidationError.Items.Add("----------------------------------------------")
                                        iErrorRow = iErrorRow + 1
                                        lValidateErrorCount = lValidateErrorCount + 1
                                        Exit Sub
                                    End If
                                End If
                            ElseIf strData(2) = "BSE" Then
                                Try
                                    ' The table searched depends on the mode: TradingSymbol in
                                    ' SCRIPmasTable for "Distribution Data", ISIN in ISINmasTable
                                    ' for "Distribution Data ISIN".
                                    If theFileUploadForm.cboOptions.Text = "Distribution Data" Then
                                        masrows = SCRIPmasTable.Select("TradingSymbol='" & Replace(Trim(strData(3)), "'", "''") & "'")
                                    End If
                                    If theFileUploadForm.cboOptions.Text = "Distribution Data ISIN" Then
                                        masrows = ISINmasTable.Select("ISIN='" & Replace(Trim(strData(3)), "'", "''") & "'")
                                    End If

                                    If masrows.Length > 0 Then
                                        ' valid Security Ref Key
                                    Else
                                        theFileUploadForm.lstValidationError.Items.Add("Invalid Scrip in Row " & iline)
                                        theFileUploadForm.lstValidationError.Items.Add(strRow)
                                        theFileUploadForm.lstValidationError.Items.Add("----------------------------------------------")
                                        iErrorRow = iErrorRow + 1
                                        lValidateErrorCount = lValidateErrorCount + 1
                                        Exit Sub
                                    End If
                                Catch ex As Exception

                                End Try
                            ElseIf strData(2) = "BOTH" Then
                                ' In plain mode BOTH is matched against ScripRefKey; in ISIN mode
                                ' the checks below apply instead.
                                Try
                                    If theFileUploadForm.cboOptions.Text = "Distribution Data" Then
                                        masrows = SCRIPmasTable.Select("ScripRefKey='" & Replace(Trim(strData(3)), "'", "''") & "'")

                                        If masrows.Length > 0 Then
                                            ' valid Security Ref Key
                                        Else
                                            theFileUploadForm.lstValidationError.Items.Add("Invalid ScripRefKey in Row " & iline)
                                            theFileUploadForm.lstValidationError.Items.Add(strRow)
                                            theFileUploadForm.lstValidationError.Items.Add("----------------------------------------------")
                                            iErrorRow = iErrorRow + 1
                                            lValidateErrorCount = lValidateErrorCount + 1
                                            Exit Sub
                                        End If
                                    End If

                                    ' In ISIN mode a BOTH row needs two things: a nonempty NSE
                                    ' token for the ISIN and a matching ISINmasTable row. Failing
                                    ' either gives the same "Invalid ISIN" message.
                                    If theFileUploadForm.cboOptions.Text = "Distribution Data ISIN" Then

                                        strtoken = ""
                                        ' Cleared first so that only this call's result decides
                                        ' the test.
                                        strtoken = GetToken("NSE", "", "", "", "", 0, "", "", "", "", "", strData(3))
                                        If strtoken <> "" Then
                                            masrows = ISINmasTable.Select("ISIN='" & Replace(Trim(strData(3)), "'", "''") & "'")

                                            If masrows.Length > 0 Then
                                                ' valid ISIN
                                            Else
                                                theFileUploadForm.lstValidationError.Items.Add("Invalid ISIN in Row " & iline)
                                                theFileUploadForm.lstValidationError.Items.Add(strRow)
                                                theFileUploadForm.lstValidationError.Items.Add("----------------------------------------------")
                                                iErrorRow = iErrorRow + 1
                                                lValidateErrorCount = lValidateErrorCount + 1
                                                Exit Sub
                                            End If
                                        Else
                                            theFileUploadForm.lstValidationError.Items.Add("Invalid ISIN in Row " & iline)
                                            theFileUploadForm.lstValidationError.Items.Add(strRow)
                                            theFileUploadForm.lstValidationError.Items.Add("----------------------------------------------")
                                            iErrorRow = iErrorRow + 1
                                            lValidateErrorCount = lValidateErrorCount + 1
                                            Exit Sub
                                        End If
                                    End If

                                Catch ex As Exception

                                End Try
                            ElseIf strData(2) <> "BOTH" Then
                                Dim iDisplay As Integer
                                ' As in CheckDistributionData, this runs for non-DEFAULT rows
                                ' whose exchange is not NSE, BSE or BOTH. DEFAULT rows get theirs
                                ' below. SegmentList must be sorted for this search too.
                                iDisplay = Array.BinarySearch(SegmentList, strData(2))
                                If iDisplay < 0 Then
                                    theFileUploadForm.lstValidationError.Items.Add("Segemnt Enabled to be " & strSegmentList & " in Row " & iline)
                                    iErrorRow = iErrorRow + 1
                                End If

                            End If
                        ElseIf strData(2) <> "BOTH" And Array.BinarySearch(SegmentList, strData(2)) < 0 Then
                            theFileUploadForm.lstValidationError.Items.Add("Segemnt Enabled to be " & strSegmentList & " in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If

                        ' Raw, untrimmed blank test, as in CheckDistributionData.
                        If strData(3) = "" Then
                            theFileUploadForm.lstValidationError.Items.Add("Trading Symbol field blank in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If

                        ' Exact USER or POV after trimming, as in CheckDistributionData.
                        If Trim(strData(4)) <> "USER" And Trim(strData(4)) <> "POV" Then
                            theFileUploadForm.lstValidationError.Items.Add("Distribution Type field to be USER or POV in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If

                        Dim strInterval As String
                        Try
                            ' Only a parse test, as in CheckDistributionData; the converted value
                            ' is not used later.
                            strInterval = CDate(strData(5))
                        Catch ex As Exception
                            theFileUploadForm.lstValidationError.Items.Add("Intervals Type invalid in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End Try

                        ' Only blankness is checked here; the merge below reads the percentage
                        ' with Val.
                        If strData(6) = "" Then
                            theFileUploadForm.lstValidationError.Items.Add("Volume Percentages field blank in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If

                        Dim strArr(1) As String
                        ' Chooses the symbol text for the key. In ISIN mode DEFAULT is kept as
                        ' "DEFAULT", and a real ISIN is replaced by the matching symbol, so rows
                        ' written by ISIN and by symbol can share one key.
                        If theFileUploadForm.cboOptions.Text = "Distribution Data ISIN" Then
                            If Trim(UCase(strData(3))) = "DEFAULT" Then
                                strScrip = "DEFAULT"
                            Else
                                If strData(2) = "NSE" Then
                                    ' Only active rows (ActiveScrip='1') are considered, and the
                                    ' first match supplies the symbol. An ISIN whose row has
                                    ' Symbol "ABC" and Series "EQ" becomes "ABC-EQ".
                                    masrows = SecurityTable.Select("ISIN='" & Replace(Trim(strData(3)), "'", "''") & "' AND ActiveScrip='1'")
                                    If masrows.Length > 0 Then
                                        strScrip = masrows(0).Item("Symbol").ToString & "-" & masrows(0).Item("Series").ToString
                                    End If
                                ElseIf strData(2) = "BSE" Then
                                    ' BSE and BOTH both take ScripRefKey from the first
                                    ' ISINmasTable row for the ISIN.
                                    masrows = ISINmasTable.Select("ISIN='" & Replace(Trim(strData(3)), "'", "''") & "'")
                                    If masrows.Length > 0 Then
                                        strScrip = masrows(0).Item("ScripRefKey").ToString
                                    End If
                                ElseIf strData(2) = "BOTH" Then
                                    masrows = ISINmasTable.Select("ISIN='" & Replace(Trim(strData(3)), "'", "''") & "'")
                                    If masrows.Length > 0 Then
                                        strScrip = masrows(0).Item("ScripRefKey").ToString
                                    End If
                                End If
                            End If
                        ElseIf theFileUploadForm.cboOptions.Text = "Distribution Data" Then
                            strScrip = Trim(strData(3))
                        End If
                        ' The key has the same shape as in CheckDistributionData,
                        ' "name,symbol,type,exchange", but uses the converted strScrip in place of
                        ' the raw field.
                        strArr(0) = Trim(strData(0)) & "," & strScrip & "," & Trim(strData(4)) & "," & strData(2)
                        strArr(1) = strData(6)

                        Dim iCount As Integer
                        Dim iAdded As Boolean
                        iAdded = False
                        ' As in CheckDistributionData, only a row with no problems so far is
                        ' merged.
                        If iErrorRow = 0 Then
                            iCount = DistributionList.Count
                            If iCount > 0 Then
                                For Indx = 0 To DistributionList.Count - 1
                                    If DistributionList.Item(Indx)(0) = Trim(strData(0)) & "," & strScrip & "," & Trim(strData(4)) & "," & strData(2) Then
                                        ' The Double sum is stored through implicit conversion to
                                        ' String rather than through an invariant ToString. The
                                        ' following comparison converts that string back
                                        ' implicitly to compare it with 100.
                                        DistributionList.Item(Indx)(1) = Val(DistributionList.Item(Indx)(1)) + Val(strData(6))
                                        If DistributionList.Item(Indx)(1) > 100 Then
                                            theFileUploadForm.lstValidationError.Items.Add("Volume total Percentage exceeds 100% in Row " & iline)
                                            iErrorRow = iErrorRow + 1
                                        End If
                                        iAdded = True
                                        Exit For
                                    End If
                                Next

                                ' A new key is appended, and a single row above 100 is reported.
                                If iAdded = False Then
                                    DistributionList.Add(strArr)
                                    If Val(strData(6)) > 100 Then
                                        theFileUploadForm.lstValidationError.Items.Add("Volume total Percentage exceeds 100% in Row " & iline)
                                        iErrorRow = iErrorRow + 1
                                    End If
                                End If
                            Else
                                ' With an empty list the row is appended directly, under the same
                                ' limit of 100.
                                DistributionList.Add(strArr)
                                If Val(strData(6)) > 100 Then
                                    theFileUploadForm.lstValidationError.Items.Add("Volume total Percentage exceeds 100% in Row " & iline)
                                    iErrorRow = iErrorRow + 1
                                End If
                            End If
                        End If
                    Else
                        ' Reported for any field count other than seven, once the row contains at
                        ' least one comma.
                        theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
            End If

            ' Nonzero means True; the whole row adds one to lValidateErrorCount, followed by the
            ' raw row and a separator.
            If iErrorRow Then

                lValidateErrorCount = lValidateErrorCount + 1
                theFileUploadForm.lstValidationError.Items.Add(strRow)
                theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")

            End If
        Catch ex As Exception

        End Try
    End Sub

End Module
