' Validates uploaded rows for mutual fund holdings and for BTST positions, and reports each
' problem as a message in the upload form's validation list. The mutual fund holdings come in two
' forms: pipe-delimited BSE STAR text rows, or ISIN rows already loaded into a data table. Every
' failed check adds to a per-row error counter. When a row ends with a nonzero count, the function
' adds one to the module-wide lValidateErrorCount and echoes the row, followed by a dashed
' separator. The holdings checks also raise om_count for rows they count, and the ISIN check
' writes the looked-up Token into the table. No function sets a return value, so results flow only
' through ByRef counters, module state and the table.
Option Strict Off
Option Explicit On


Partial Module modGeneral

    ''' <summary>
    ''' Checks one BSE STAR holdings row with 8 or 9 pipe-separated fields: account, scheme code,
    ''' quantity, collateral flag, collateral quantity, haircut, withheld quantity, settlement mode
    ''' and an optional folio number. The caller must pass iErrorRow as zero, because the final test
    ''' looks at its total, not at errors added here.
    ''' </summary>
    Function CheckHoldingsMFBSESTAR(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        Try
            Dim sVals() As String
            Dim bCounted As Boolean = False

            ' An empty row adds no message and does not change om_count, but the final error test
            ' below still runs.
            If strRow = "" Then

            Else


                sVals = Split(strRow, "|")
                ' A row with no pipe has one field, so it also fails the field-count test below
                ' and gets a second message.
                If UBound(sVals) = 0 Then
                    iErrorRow = iErrorRow + 1
                    theFileUploadForm.lstValidationError.Items.Add("Seperator has to be '|' in Row " & iline)

                End If
                ' A UBound of 7 or 8 means 8 or 9 fields, where the ninth field is the folio
                ' number. Any other count skips all field checks.
                If UBound(sVals) >= 7 And UBound(sVals) <= 8 Then


                    ' Not trimmed, so an account of only spaces passes.
                    If sVals(0) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    Else

                    End If


                    If Trim(sVals(1)) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("MF Scheme Code field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                        modGeneral.CheckWidth(sVals(1) & "", 20, "MF Symbol", iline, False)
                    End If

                    If Not IsNumeric(sVals(2)) Then
                        theFileUploadForm.lstValidationError.Items.Add("Quantity field should have a numeric value in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    ElseIf Val(sVals(2)) < 0 Then
                        theFileUploadForm.lstValidationError.Items.Add("Quantity field should be positive numeric value in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If

                    ' Always true inside this block. Val gives 0 for blank or non-numeric text, so
                    ' those pass as 0. A value such as "1.0" gives 1 and also passes.
                    If UBound(sVals) >= 3 Then
                        If Val(sVals(3)) <> "0" And Val(sVals(3)) <> "1" Then
                            theFileUploadForm.lstValidationError.Items.Add("Is Collateral is not set to 1 or 0 in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If

                    If UBound(sVals) >= 4 Then
                        If Trim(sVals(4)) <> "" Then

                            If Not IsNumeric(sVals(4)) Then
                                theFileUploadForm.lstValidationError.Items.Add("Collateral Quantity field should have a numeric value in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            ElseIf Val(sVals(4)) < 0 Then
                                theFileUploadForm.lstValidationError.Items.Add("Collateral Quantity field should be positive numeric value in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            ElseIf Val(sVals(4)) > Val(sVals(2)) Then
                                theFileUploadForm.lstValidationError.Items.Add("Collateral qty has to be less than Holdings qty in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If

                    End If

                    If UBound(sVals) >= 5 Then
                        If Trim(sVals(5)) <> "" Then

                            If Not IsNumeric(sVals(5)) Then
                                theFileUploadForm.lstValidationError.Items.Add("Haircut field should have a numeric value in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If

                    End If

                    If UBound(sVals) >= 6 Then
                        If Trim(sVals(6)) <> "" Then

                            If Not IsNumeric(sVals(6)) Then
                                theFileUploadForm.lstValidationError.Items.Add("Withheld Holding Qty field should have a numeric value in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If

                    End If


                    ' The comparison is exact and case-sensitive after trimming, so "demat" fails.
                    ' The Else branch gives the same message when the field is blank.
                    If UBound(sVals) >= 7 AndAlso Trim(sVals(7)) <> "" Then

                        If Trim(sVals(7)) <> "Physical" And Trim(sVals(7)) <> "Demat" Then
                            theFileUploadForm.lstValidationError.Items.Add("Mode of settlement has to be Physical or Demat in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If

                    Else
                        theFileUploadForm.lstValidationError.Items.Add("Mode of settlement has to be Physical or Demat in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If


                    ' With only eight fields there is no folio column, so a Physical row can never
                    ' pass.
                    If UBound(sVals) = 7 Then
                        If Trim(sVals(7)) = "Physical" Then
                            theFileUploadForm.lstValidationError.Items.Add("Folio number cannot be blank if Mode of settlement is Physical. in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If

                    ' A ninth field lets a Physical row pass, provided the folio number is not
                    ' blank after trimming.
                    If UBound(sVals) >= 8 Then

                        If Trim(sVals(7)) = "Physical" And Trim(sVals(8)) = "" Then
                            theFileUploadForm.lstValidationError.Items.Add("Folio number cannot be blank if Mode of settlement is Physical. in Row " & iline)
                            iErrorRow = iErrorRow + 1

                        End If
                    End If
                    ' The row is counted before the final test. If any error was recorded,
                    ' including one passed in, the count is taken back below.
                    om_count = om_count + 1
                    bCounted = True
                Else
                    theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                    iErrorRow = iErrorRow + 1
                End If
            End If

            ' A row such as "A1|S1|100|1|150|||Demat" reaches here with one error (collateral 150
            ' over holding 100). Its om_count increment is undone, and the raw row is listed after
            ' its messages.
            If iErrorRow <> 0 Then
                If bCounted Then om_count = om_count - 1
                lValidateErrorCount = lValidateErrorCount + 1
                theFileUploadForm.lstValidationError.Items.Add(strRow)
                theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
            End If
        Catch ex As Exception
            ' Any exception marks the row as failed and counts it toward lValidateErrorCount, just
            ' as validation errors do.
            MsgBox(ex.Message)
            iErrorRow = iErrorRow + 1
            lValidateErrorCount = lValidateErrorCount + 1
        End Try

    End Function
	
    ''' <summary>
    ''' Validates every row of modDataset.File_To_DataTable in place, through a view sorted by the
    ''' column named Column1. Column 8 supplies the row number used in messages and column 9 the
    ''' text echoed for a failed row. Each row's error count is kept in modConst.iErrorRow, which is
    ''' reset per row.
    ''' </summary>
    Function CheckHoldingsMFISIN()

        Try

            Dim instrument As String = ""
            Dim token As String = ""
            Dim tot As Integer

            Dim ent As Integer


            Dim FundsRows() As System.Data.DataRow
            Dim mftrue As Boolean

            ' AllowEdit lets the loop write the token into column 6 and the error marker into
            ' column 0 through the view.
            Dim dvCashData As New DataView(modDataset.File_To_DataTable, "", "Column1", DataViewRowState.CurrentRows)
            dvCashData.AllowEdit = True
            tot = modDataset.File_To_DataTable.Rows.Count
            For iCount As Integer = 0 To dvCashData.Count - 1

                ' Reset here so that each row's failure is judged only on its own checks.
                modConst.iErrorRow = 0
                ent = dvCashData.Item(iCount).Item(8)
                If dvCashData.Item(iCount).Item(0) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row" & ent)
                    modConst.iErrorRow = modConst.iErrorRow + 1
                Else


                End If

                If dvCashData.Item(iCount).Item(1) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("ISIN field blank in Row" & ent)
                    modConst.iErrorRow = modConst.iErrorRow + 1
                Else
                    modGeneral.CheckWidth((dvCashData.Item(iCount).Item(1) & ""), 20, "ISIN", ent, False)
                End If

                ' Only a blank quantity is reported as non-numeric. Text that is not a number
                ' gives Val 0 and passes the sign test.
                If dvCashData.Item(iCount).Item(2) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Quantity field should have a numeric value in Row " & ent)
                    modConst.iErrorRow = modConst.iErrorRow + 1
                ElseIf Val(dvCashData.Item(iCount).Item(2)) < 0 Then
                    theFileUploadForm.lstValidationError.Items.Add("Quantity field should be positive numeric value in Row " & ent)
                    modConst.iErrorRow = modConst.iErrorRow + 1
                End If
                ' Val turns blank or non-numeric text into 0, so such values pass the 0-or-1 test.
                If Val(dvCashData.Item(iCount).Item(3)) <> "0" And Val(dvCashData.Item(iCount).Item(3)) <> "1" Then
                    theFileUploadForm.lstValidationError.Items.Add("Is Collateral is not set to 1 or 0 in Row" & ent)
                    modConst.iErrorRow = modConst.iErrorRow + 1
                End If

                ' Columns 4 and 5 may be DBNull, so they are tested for that before any string
                ' comparison.
                If dvCashData.Item(iCount).Item(4) IsNot DBNull.Value Then
                    If dvCashData.Item(iCount).Item(4) <> "" Then
                        If Not IsNumeric(dvCashData.Item(iCount).Item(4)) Then
                            theFileUploadForm.lstValidationError.Items.Add("Collateral Quantity field should have a numeric value in Row" & ent)
                            modConst.iErrorRow = modConst.iErrorRow + 1
                        ElseIf Val(dvCashData.Item(iCount).Item(4)) < 0 Then
                            theFileUploadForm.lstValidationError.Items.Add("Collateral Quantity field should be positive numeric value in Row " & ent)
                            modConst.iErrorRow = modConst.iErrorRow + 1
                        ElseIf Val(dvCashData.Item(iCount).Item(4)) > Val(dvCashData.Item(iCount).Item(2)) Then
                            theFileUploadForm.lstValidationError.Items.Add("Collateral qty has to be less than Holdings qty in Row " & ent)
                            modConst.iErrorRow = modConst.iErrorRow + 1
                        End If
                    End If

                End If

                If dvCashData.Item(iCount).Item(5) IsNot DBNull.Value Then
                    If dvCashData.Item(iCount).Item(5) <> "" Then

                        If Not IsNumeric(dvCashData.Item(iCount).Item(5)) Then
                            theFileUploadForm.lstValidationError.Items.Add("Haircut field should have a numeric value in Row " & ent)
                            modConst.iErrorRow = modConst.iErrorRow + 1
                        End If
                    End If

                End If

                ' instrument, token and mftrue carry the previous row's ISIN lookup. A new ISIN
                ' triggers a MutualFundTable lookup, while rows with the same ISIN as the row
                ' before reuse that result. For example, three consecutive rows for one ISIN cost
                ' one Select, and if that ISIN is unknown, each of the three gets an error.
                If instrument <> dvCashData.Item(iCount).Item(1) Then
                    mftrue = False
                    token = ""
                    instrument = dvCashData.Item(iCount).Item(1)

                    ' The lookup uses the trimmed ISIN, but the cache key stored above is
                    ' untrimmed. Only the first matching fund's Token is used.
                    FundsRows = modDataset.MutualFundTable.Select("ISIN='" & Trim(dvCashData.Item(iCount).Item(1)) & "'")

                    If FundsRows.Length > 0 Then
                        token = FundsRows(0).Item("Token").ToString
                        dvCashData.Item(iCount).Item(6) = token

                        mftrue = True
                    End If
                    If mftrue = True Then
                        ' om_count rises for every row whose ISIN is found, whether or not the row
                        ' failed other checks.
                        om_count = om_count + 1
                    End If
                    If mftrue = False Then
                        theFileUploadForm.lstValidationError.Items.Add("ISIN " & Trim(dvCashData.Item(iCount).Item(1)) & " doesn't exist. Row No. " & ent)
                        modConst.iErrorRow = modConst.iErrorRow + 1

                    End If
                ElseIf mftrue = True Then
                    om_count = om_count + 1
                    dvCashData.Item(iCount).Item(6) = token
                Else
                    theFileUploadForm.lstValidationError.Items.Add("ISIN " & Trim(dvCashData.Item(iCount).Item(1)) & " doesn't exist. Row No. " & ent)
                    modConst.iErrorRow = modConst.iErrorRow + 1


                End If

                ' A failed row gets the marker VALIDATE_ERROR written over its account column in
                ' the table. Column 9 is echoed to the error list.
                If modConst.iErrorRow <> 0 Then

                    dvCashData.Item(iCount).Item(0) = "VALIDATE_ERROR"
                    lValidateErrorCount = lValidateErrorCount + 1
                    theFileUploadForm.lstValidationError.Items.Add(dvCashData.Item(iCount).Item(9))
                    theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
                End If
            Next iCount

        Catch ex As Exception

            ' The Try wraps the whole loop, so one exception ends validation of all remaining rows
            ' after showing the message.
            MsgBox(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Checks one BTST row with 5 to 14 pipe-separated fields. Fields 0 to 4 (account, NSE symbol,
    ''' series and quantity) are always present, and each field from 5 on is checked only when the
    ''' row reaches it and it is not empty. As in the holdings check, iErrorRow must come in as
    ''' zero, and no om_count is kept.
    ''' </summary>
    Function CheckBTST(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        Try
            Dim sVals() As String
            Dim iIndex As Integer

            If strRow <> "" Then


                sVals = Split(strRow, "|")
                If UBound(sVals) = 0 Then
                    theFileUploadForm.lstValidationError.Items.Add("Seperator has to be '|' in Row " & iline)
                    iErrorRow = iErrorRow + 1
                End If
                ' A UBound from 4 to 13 means 5 to 14 fields. The checks below read field 4
                ' unguarded and guard every later field.
                If UBound(sVals) >= 4 And UBound(sVals) <= 13 Then


                    If sVals(0) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    Else

                    End If

                    ' A symbol given without a series is an error. A series given without a symbol
                    ' is not.
                    If Trim(sVals(2)) <> "" And Trim(sVals(3)) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("NSE Series field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1

                    End If

                    If sVals(2) <> "" Then
                        CheckWidth(sVals(2) & "", 10, "NSE Symbol", iline, False)
                    End If
                    If sVals(3) <> "" Then
                        CheckWidth(sVals(3) & "", 2, "NSE Series", iline, False)
                    End If
                    ' The quantity only has to be numeric. Unlike collateral quantity, negative
                    ' values are not rejected.
                    If Not IsNumeric(sVals(4)) Then
                        theFileUploadForm.lstValidationError.Items.Add("Quantity field should have a numeric value in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If

                    If UBound(sVals) >= 5 Then
                        If sVals(5) <> "" Then
                            If Val(sVals(5)) <> "0" And Val(sVals(5)) <> "1" Then
                                theFileUploadForm.lstValidationError.Items.Add("Is Collateral is not set to 1 or 0 in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If

                    If UBound(sVals) >= 6 Then
                        If sVals(6) <> "" Then
                            ' This is an exact string comparison, so " 1" or "1.0" fails here even
                            ' though the collateral flag above would accept "1.0".
                            If sVals(6) <> "0" And sVals(6) <> "1" And sVals(6) <> "2" Then
                                theFileUploadForm.lstValidationError.Items.Add("EvaluationMethod is not set to 0/1/2 (0–CP,1-LTP,2-WC) in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If

                    If UBound(sVals) >= 7 Then
                        If sVals(7) <> "" Then
                            If Not IsNumeric(sVals(7)) Then
                                theFileUploadForm.lstValidationError.Items.Add("Quantity field should have a numeric value in Row" & iline)
                                iErrorRow = iErrorRow + 1

                            ElseIf Val(sVals(7)) < 0 Then
                                theFileUploadForm.lstValidationError.Items.Add("Collateral Quantity field should be positive numeric value in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            ElseIf Val(sVals(7)) > Val(sVals(4)) Then
                                theFileUploadForm.lstValidationError.Items.Add("Collateral qty has to be less than Holdings qty in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            End If

                        End If
                    End If


                    If UBound(sVals) >= 8 Then
                        If sVals(8) <> "" Then
                            If Not IsNumeric(sVals(8)) Then
                                theFileUploadForm.lstValidationError.Items.Add("Haircut field should have a numeric value in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            End If

                        End If
                    End If

                    If UBound(sVals) >= 9 Then
                        If sVals(9) <> "" Then
                            If Not IsNumeric(sVals(9)) Then
                                theFileUploadForm.lstValidationError.Items.Add("Closing Price field should have a numeric value in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If
                    ' Fields 10 and 11 are a symbol and series pair. They are checked only when
                    ' field 11 exists, so a row ending at field 10 is never flagged.
                    If UBound(sVals) >= 11 Then
                        If (Trim(sVals(10)) <> "" And Trim(sVals(11)) = "") Then
                            theFileUploadForm.lstValidationError.Items.Add("MCXSX-EQ Symbol\Series field blank in Row " & iline)
                            iErrorRow = iErrorRow + 1

                        End If
                    End If

                    If UBound(sVals) >= 12 Then
                        If sVals(12) <> "" Then
                            ' BinarySearch gives a negative result when the value is not found. It
                            ' relies on ProductList being sorted in the order the default
                            ' comparison uses, and the match is exact apart from trimming.
                            iIndex = Array.BinarySearch(ProductList, Trim(sVals(12)))
                            If iIndex < 0 Then
                                theFileUploadForm.lstValidationError.Items.Add("Product Enabled to be " & strProductList & " in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If

                        End If
                    End If

                    If UBound(sVals) >= 13 Then
                        If sVals(13) <> "" Then
                            iIndex = Array.BinarySearch(ProductList, Trim(sVals(13)))
                            If iIndex < 0 Then
                                theFileUploadForm.lstValidationError.Items.Add("Target Product Enabled to be " & strProductList & " in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If

                Else
                    theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                    iErrorRow = iErrorRow + 1
                End If
            End If

            ' As in the holdings check, the failure test uses the total in iErrorRow. The raw row
            ' follows its messages in the list.
            If iErrorRow <> 0 Then
                lValidateErrorCount = lValidateErrorCount + 1
                theFileUploadForm.lstValidationError.Items.Add(strRow)
                theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            iErrorRow = iErrorRow + 1
            lValidateErrorCount = lValidateErrorCount + 1

        End Try

    End Function
End Module
