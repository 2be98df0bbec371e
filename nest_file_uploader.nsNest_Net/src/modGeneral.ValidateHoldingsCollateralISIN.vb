' Validates pipe-separated holdings and collateral upload rows, adding each problem to the upload
' form's validation list and counting failed rows in lValidateErrorCount.
' CheckHoldingsCollateralISIN checks one raw text row field by field.
' CheckHoldingsCollateralISIN_Dataset walks the loaded File_To_DataTable through a sorted view,
' repeats the same field rules, checks the product columns and resolves each ISIN against the
' master, BSE, security and MCX contract data. The dataset pass writes the resolved codes into
' columns 14 to 16 and overwrites column 0 with VALIDATE_ERROR on failed rows, so the table itself
' records which rows failed.
Imports System.Security.Cryptography.X509Certificates
Imports System.IO
Imports System.Security.Cryptography
Imports nest_file_uploader.nsNest_Net.modConst
Imports nest_file_uploader.nsNest_Net.modTable
Imports nest_file_uploader.nsNest_Net.modDataset
Partial Module modGeneral
    '##### TRAPRECO-1182 End
#Region "CheckHoldingsCollateralISIN"
    ''' <summary>
    ''' Checks one raw row and adds to the caller's iErrorRow through ByRef for every failed rule.
    ''' The summary at the end tests that shared count rather than a local one, so the caller has to
    ''' reset it before each row. Otherwise a clean row that follows a bad one is still reported and
    ''' counted. No return value is ever assigned.
    ''' </summary>
    Public Function CheckHoldingsCollateralISIN(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        Try
            Dim strRowVariables() As String
            ' An empty row is skipped without any message. The summary check below still runs on
            ' whatever count the caller passed in.
            If strRow <> "" Then
                strRowVariables = Split(strRow, "|")
                ' Split always yields at least one element, so a bound of 0 means no pipe was
                ' found, e.g. "ACC1,INE000" gives one field. This exits before the summary block,
                ' so the row is not added to lValidateErrorCount or echoed to the list.
                If UBound(strRowVariables) = 0 Then ' no pipe seperator found
                    MsgBox("Seperator has to be '|'")
                    Exit Function
                Else
                    ' Bounds 4 to 11 accept 5 to 12 fields. "A|B|C|D" has bound 3 and falls to the
                    ' insufficient-fields branch, and so does a row of 13 or more fields.
                    If UBound(strRowVariables) >= 4 And UBound(strRowVariables) <= 11 Then
                        If strRowVariables(0) = "" Then

                            theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        Else
                        End If

                        If strRowVariables(1) = "" Then
                            theFileUploadForm.lstValidationError.Items.Add("ISIN field blank in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        Else
                            CheckWidth(strRowVariables(1), 20, "ISIN", iline, False)
                        End If

                        ' IsNumeric rejects a blank string, so an empty holdings quantity counts
                        ' as an error here, unlike the optional columns below.
                        If Not IsNumeric(strRowVariables(2)) Then
                            theFileUploadForm.lstValidationError.Items.Add("Quantity field should have a numeric value in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If

                        ' Non-numeric text such as "abc" or "1abc" fails, as do values that read
                        ' as some other number; a blank reads as 0.
                        If (Trim(strRowVariables(3)) <> "" And Not IsNumeric(strRowVariables(3))) Or (Val(strRowVariables(3)) <> "0" And Val(strRowVariables(3)) <> "1") Then
                            theFileUploadForm.lstValidationError.Items.Add("Is Collateral is not set to 1 or 0 in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If

                        ' This is an exact string comparison, so " 1" or "01" fail even though
                        ' they read as valid numbers.
                        If strRowVariables(4) <> "0" And _
                            strRowVariables(4) <> "1" And _
                            strRowVariables(4) <> "2" Then
                            theFileUploadForm.lstValidationError.Items.Add("EvaluationMethod is not set to 0/1/2 (0–CP,1-LTP,2-WC) in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If

                        '##### TRAPRECO-1182 Start
                        If UBound(strRowVariables) >= 5 Then
                            ' Collateral quantity is optional. When the column is absent or blank,
                            ' both the numeric check and the comparison with holdings are skipped.
                            If Trim(strRowVariables(5)) <> "" Then
                                If Not IsNumeric(strRowVariables(5)) Then
                                    theFileUploadForm.lstValidationError.Items.Add("Quantity field should have a numeric value in Row" & iline)
                                    iErrorRow = iErrorRow + 1
                                Else
                                    ' Val turns both sides into numbers. Holdings 100 with
                                    ' collateral 150 fails, while 100 with 100 passes. If column 2
                                    ' is not numeric, Val reads only its leading digits, so
                                    ' "12abc" compares as 12.
                                    If Val(strRowVariables(5)) > Val(strRowVariables(2)) Then
                                        theFileUploadForm.lstValidationError.Items.Add("Collateral qty has to be less than Holdings qty in Row" & iline)
                                        iErrorRow = iErrorRow + 1
                                    End If
                                End If
                            End If
                        End If
                        '##### TRAPRECO-1182 End 
                        '## Column 6 HairCut
                        If UBound(strRowVariables) >= 6 Then
                            ' Columns 6 to 11 follow one pattern: a missing or blank column
                            ' passes, and a present non-blank value must satisfy IsNumeric.
                            If Trim(strRowVariables(6)) <> "" Then
                                If Not IsNumeric(strRowVariables(6)) Then
                                    theFileUploadForm.lstValidationError.Items.Add("Haircut field should have a numeric value in Row" & iline)
                                    iErrorRow = iErrorRow + 1
                                End If
                            End If
                        End If
                        '## Column 7 Col Upd Qty
                        If UBound(strRowVariables) >= 7 Then
                            If Trim(strRowVariables(7)) <> "" Then
                                If Not IsNumeric(strRowVariables(7)) Then
                                    theFileUploadForm.lstValidationError.Items.Add("Collateral Update Qty field should have a numeric value in Row" & iline)
                                    iErrorRow = iErrorRow + 1
                                End If
                            End If
                        End If
                        '## Column 8 Holding Update Qty
                        If UBound(strRowVariables) >= 8 Then
                            If Trim(strRowVariables(8)) <> "" Then
                                If Not IsNumeric(strRowVariables(8)) Then
                                    theFileUploadForm.lstValidationError.Items.Add("Holding Update Qty field should have a numeric value in Row" & iline)
                                    iErrorRow = iErrorRow + 1
                                End If
                            End If
                        End If
                        '## Column 9 Closing Price
                        If UBound(strRowVariables) >= 9 Then
                            If Trim(strRowVariables(9)) <> "" Then
                                If Not IsNumeric(strRowVariables(9)) Then
                                    theFileUploadForm.lstValidationError.Items.Add("Closing Price field should have a numeric value in Row" & iline)
                                    iErrorRow = iErrorRow + 1
                                End If
                            End If
                        End If
                        '## Column 10
                        If UBound(strRowVariables) >= 10 Then
                            If Trim(strRowVariables(10)) <> "" Then
                                If Not IsNumeric(strRowVariables(10)) Then
                                    theFileUploadForm.lstValidationError.Items.Add("Withheld Holding Qty field should have a numeric value in Row" & iline)
                                    iErrorRow = iErrorRow + 1
                                End If
                            End If
                        End If

                        '## Column 11
                        If UBound(strRowVariables) >= 11 Then
                            If Trim(strRowVariables(11)) <> "" Then
                                If Not IsNumeric(strRowVariables(11)) Then
                                    theFileUploadForm.lstValidationError.Items.Add("Withheld Collateral Qty field should have a numeric value in Row" & iline)
                                    iErrorRow = iErrorRow + 1
                                End If
                            End If
                        End If
                    Else
                        ' Rows with fewer than 5 or more than 12 fields get this message, and no
                        ' individual field is checked.
                        theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
            End If
            strRowVariables = Nothing

            ' The raw row is echoed after its messages and followed by a separator line. This lets
            ' a reader group the messages of each failed row in the list.
            If iErrorRow <> 0 Then
                lValidateErrorCount = lValidateErrorCount + 1
                theFileUploadForm.lstValidationError.Items.Add(strRow)
                theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
            End If
        Catch excep As Exception
            ' The exception is only shown, not rethrown. Messages and counts already added for
            ' this row stay as they are.
            MsgBox(excep.Message)
        End Try
    End Function
#End Region
#Region "CheckHoldingsCollateralISIN_Dataset"
    ''' <summary>
    ''' Validates every row of File_To_DataTable in place and fills columns 14, 15 and 16 with the
    ''' Scripcode, Token and MCX token found for the row's ISIN. Column 18 supplies the row position
    ''' used in messages and column 19 the raw row text. Valid rows increase om_count, and failed
    ''' rows increase lValidateErrorCount.
    ''' </summary>
    Public Function CheckHoldingsCollateralISIN_Dataset()
        Dim strPrevISIN As String
        Dim strScripISIN As String
        Dim strTokenISIN As String
        Dim strMcxTokenISIN As String
        Dim bIsScripExists As Boolean
        Dim bIsTokenExists As Boolean
        Dim bIsMcxTokenExists As Boolean
        Dim strcPosition As String
        Try
            ' The view is sorted by Column1. The ISIN cache below only avoids repeated lookups
            ' when rows with the same ISIN are adjacent in this order. AllowEdit is set because
            ' the loop writes codes and error marks back through the view.
            Dim dv As New System.Data.DataView(File_To_DataTable, "", "Column1", System.Data.DataViewRowState.CurrentRows)
            dv.AllowEdit = True
            Dim icount As Integer
            Dim idx As Integer
            icount = File_To_DataTable.Rows.Count
            System.Windows.Forms.Application.DoEvents()
            For idx = 0 To dv.Count - 1 Step 1
                ' Messages name this stored position instead of the loop index, because the sort
                ' can put the rows in a different order from the file.
                strcPosition = dv.Item(idx).Item(18) '##### TRAPRECO-1182

                ' iErrorRow is reset for every row here, which makes each row's error summary
                ' independent of earlier rows.
                iErrorRow = 0
                If dv.Item(idx).Item(0) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row " & strcPosition)
                    iErrorRow = iErrorRow + 1
                End If
                If dv.Item(idx).Item(1) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("ISIN field blank in Row " & strcPosition)
                    iErrorRow = iErrorRow + 1
                End If
                If Not IsNumeric(dv.Item(idx).Item(2)) Then
                    theFileUploadForm.lstValidationError.Items.Add("Quantity field should have a numeric value in Row " & strcPosition)
                    iErrorRow = iErrorRow + 1
                End If

                ' This is the same Is Collateral rule as in the row checker. A blank value reads
                ' as 0 and passes, while "2" or "x" fails.
                If (Trim(dv.Item(idx).Item(3)) <> "" And Not IsNumeric(dv.Item(idx).Item(3))) Or (Val(dv.Item(idx).Item(3)) <> "0" And Val(dv.Item(idx).Item(3)) <> "1") Then
                    theFileUploadForm.lstValidationError.Items.Add("Is Collateral is not set to 1 or 0 in Row " & strcPosition)
                    iErrorRow = iErrorRow + 1
                End If

                If dv.Item(idx).Item(4) <> "0" And _
                    dv.Item(idx).Item(4) <> "1" And _
                    dv.Item(idx).Item(4) <> "2" Then


                    theFileUploadForm.lstValidationError.Items.Add("EvaluationMethod is not set to 0/1/2 (0–CP,1-LTP,2-WC) in Row " & strcPosition)
                    iErrorRow = iErrorRow + 1
                End If

                '##### TRAPRECO-1182 Start
                If dv.Item(idx).Item(17) >= 5 Then
                    ' Column 17 plays the role that UBound plays in the row checker. Each optional
                    ' column is validated only when column 17 reaches that column's index, so a
                    ' value of 7 enables checks up to column 7.
                    If Trim(dv.Item(idx).Item(5)) <> "" Then
                        If Not IsNumeric(dv.Item(idx).Item(5)) Then
                            theFileUploadForm.lstValidationError.Items.Add("Quantity field should have a numeric value in Row" & strcPosition)
                            iErrorRow = iErrorRow + 1
                        Else
                            ' Collateral may equal holdings but not exceed it, e.g. 150 against
                            ' 100 fails.
                            If Val(dv.Item(idx).Item(5)) > Val(dv.Item(idx).Item(2)) Then
                                theFileUploadForm.lstValidationError.Items.Add("Collateral qty has to be less than Holdings qty in Row" & strcPosition)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If
                End If
                '##### TRAPRECO-1182 End 

                If dv.Item(idx).Item(17) >= 6 Then
                    If Trim(dv.Item(idx).Item(6)) <> "" Then
                        If Not IsNumeric(dv.Item(idx).Item(6)) Then
                            theFileUploadForm.lstValidationError.Items.Add("Haircut field should have a numeric value in Row" & strcPosition)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If

                If dv.Item(idx).Item(17) >= 7 Then
                    If Trim(dv.Item(idx).Item(7)) <> "" Then
                        If Not IsNumeric(dv.Item(idx).Item(7)) Then
                            theFileUploadForm.lstValidationError.Items.Add("Collateral Update Qty field should have a numeric value in Row" & strcPosition)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If

                If dv.Item(idx).Item(17) >= 8 Then
                    If Trim(dv.Item(idx).Item(8)) <> "" Then
                        If Not IsNumeric(dv.Item(idx).Item(8)) Then
                            theFileUploadForm.lstValidationError.Items.Add("Holding Update Qty field should have a numeric value in Row" & strcPosition)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
                If dv.Item(idx).Item(17) >= 9 Then
                    If Trim(dv.Item(idx).Item(9)) <> "" Then
                        If Not IsNumeric(dv.Item(idx).Item(9)) Then
                            theFileUploadForm.lstValidationError.Items.Add("Closing Price field should have a numeric value in Row" & strcPosition)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
                If dv.Item(idx).Item(17) >= 10 Then
                    If Trim(dv.Item(idx).Item(10)) <> "" Then
                        If Not IsNumeric(dv.Item(idx).Item(10)) Then
                            theFileUploadForm.lstValidationError.Items.Add("Withheld Holding Qty field should have a numeric value in Row" & strcPosition)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
                If dv.Item(idx).Item(17) >= 11 Then
                    If Trim(dv.Item(idx).Item(11)) <> "" Then
                        If Not IsNumeric(dv.Item(idx).Item(11)) Then
                            theFileUploadForm.lstValidationError.Items.Add("Withheld Collateral Qty field should have a numeric value in Row" & strcPosition)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
                If dv.Item(idx).Item(17) >= 12 Then
                    ' Array.BinarySearch only finds values correctly when ProductList is sorted. A
                    ' negative result means the trimmed product is not in the list, and the error
                    ' message then lists the allowed values from strProductList.
                    If Trim(dv.Item(idx).Item(12)) <> "" Then
                        Dim iPos As Integer
                        iPos = Array.BinarySearch(ProductList, Trim(dv.Item(idx).Item(12)))
                        If iPos < 0 Then
                            theFileUploadForm.lstValidationError.Items.Add("Product Enabled to be " & (strProductList) & " in Row " & (strcPosition))
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
                If dv.Item(idx).Item(17) >= 13 Then
                    ' The target product column is checked against the same list but reports its
                    ' own message.
                    If Trim(dv.Item(idx).Item(13)) <> "" Then
                        Dim iPos As Integer
                        iPos = Array.BinarySearch(ProductList, Trim(dv.Item(idx).Item(13)))
                        If iPos < 0 Then
                            theFileUploadForm.lstValidationError.Items.Add("Target Product Enabled to be " & (strProductList) & " in Row " & (strcPosition))
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
                ' Lookups run only when the ISIN changes from the previous row. Otherwise the
                ' cached codes and flags are reused. strPrevISIN starts as Nothing, which VB
                ' compares equal to an empty string. As a result, a blank ISIN on the first row
                ' takes the cached branch with every flag False and is reported as unmatched.
                If strPrevISIN <> Trim(dv.Item(idx).Item(1)) Then
                    Dim drrow() As DataRow
                    Dim drrow_1() As DataRow
                    Dim drrow_2() As DataRow
                    strPrevISIN = Trim(dv.Item(idx).Item(1))
                    bIsScripExists = False
                    bIsTokenExists = False
                    bIsMcxTokenExists = False
                    strScripISIN = ""
                    strTokenISIN = ""
                    strMcxTokenISIN = ""
                    ' The ISIN is quoted into the filter with any single quote doubled.
                    drrow = ISINmasTable1.Select("ISIN='" & Replace(Trim(strPrevISIN), "'", "''") & "'")
                    ' If the ISIN is missing from ISINmasTable1, no fallback or MCX lookup
                    ' happens. All three flags stay False, and the match error below fires.
                    If drrow.Length > 0 Then
                        '..Acc update from nse and bse file
                        If drrow(0)("Scripcode").ToString() <> "" Then
                            strScripISIN = drrow(0)("Scripcode").ToString()
                            bIsScripExists = True
                            dv.Item(idx).Item(14) = strScripISIN
                        Else
                            ' This BSE fallback keeps only scrip codes in the ranges 500000 to
                            ' below 600000, 700000 to below 820001, or 900000 and above. For
                            ' example, 532540 qualifies and 650000 does not.
                            drrow_1 = ISINBSETable.Select("ISIN='" & Replace(Trim(dv.Item(idx).Item(1)), "'", "''") & "' and ((Scripcode>='500000' and Scripcode<'600000') or (Scripcode>='700000' and Scripcode<'820001') or Scripcode>='900000')")
                            If drrow_1.Length > 0 Then
                                strScripISIN = drrow_1(0)("Scripcode").ToString()
                                bIsScripExists = True
                                dv.Item(idx).Item(14) = strScripISIN
                            End If
                        End If

                        ' Scripcode and Token are resolved independently. An ISIN can therefore
                        ' end up with only one of them, and either one is enough to pass the match
                        ' check.
                        If drrow(0)("Token").ToString() <> "" Then
                            strTokenISIN = drrow(0)("Token").ToString()
                            bIsTokenExists = True
                            dv.Item(idx).Item(15) = strTokenISIN
                        Else
                            ' This fallback takes only active scrips and excludes the BL and IL
                            ' series. Only the first matching row's token is used.
                            drrow_2 = SecurityTable.Select("ISIN='" & Replace(Trim(dv.Item(idx).Item(1)), "'", "''") & "' AND ActiveScrip='1' AND Series<>'BL' AND Series<>'IL'")
                            If drrow_2.Length > 0 Then
                                strTokenISIN = drrow_2(0)("Token").ToString()
                                bIsTokenExists = True
                                dv.Item(idx).Item(15) = strTokenISIN
                            End If
                        End If
                        'Mcx_Token
                        strMcxTokenISIN = GetToken("MCXSX-EQ", "", "", "", "", 0, "", "", "", "", "", Trim(strPrevISIN))
                        If strMcxTokenISIN <> "" Then
                            bIsMcxTokenExists = True
                            dv.Item(idx).Item(16) = strMcxTokenISIN
                        End If

                    End If
                Else
                    ' On a repeated ISIN, only the codes found for the first row of that ISIN are
                    ' copied. Columns whose flag is False are left untouched.
                    If bIsScripExists = True Then
                        dv.Item(idx).Item(14) = strScripISIN
                    End If
                    If bIsTokenExists = True Then
                        dv.Item(idx).Item(15) = strTokenISIN
                    End If
                    If bIsMcxTokenExists = True Then
                        dv.Item(idx).Item(16) = strMcxTokenISIN
                    End If

                End If
                ' The row fails only when none of the three sources matched. The flags still hold
                ' the last lookup's results when the ISIN was reused from the cache.
                If bIsScripExists = False And bIsTokenExists = False And bIsMcxTokenExists = False Then
                    theFileUploadForm.lstValidationError.Items.Add("ISIN does not match with any of the Contract files " & dv.Item(idx).Item(1))
                    iErrorRow = iErrorRow + 1
                End If

                If iErrorRow <> 0 Then
                    ' Overwriting the account column with VALIDATE_ERROR marks the row as failed
                    ' inside the table itself. The original account id is lost as a result.
                    dv.Item(idx).Item(0) = "VALIDATE_ERROR"
                    lValidateErrorCount = lValidateErrorCount + 1
                    ' Column 19 is echoed as the raw row text, in the same way as the row checker
                    ' echoes strRow.
                    theFileUploadForm.lstValidationError.Items.Add(dv.Item(idx).Item(19))
                    theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
                Else
                    ' om_count counts only rows that passed every check.
                    om_count = om_count + 1
                End If
                ' DoEvents keeps the form responsive and lets the progress text show the number of
                ' rows processed so far.
                System.Windows.Forms.Application.DoEvents()
                theMDIform.txt_om_response.Text = "Validate Row Count = " & (idx + 1)
            Next idx
        Catch excep As Exception
            ' An exception ends the whole loop. Later rows are neither validated nor counted, and
            ' earlier marks and counts remain.
            MsgBox(excep.Message)
        End Try
    End Function
#End Region
End Module
