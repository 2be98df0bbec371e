' Validates each row of the uploaded table modDataset.File_To_DataTable against per-column
' risk-limit rules and writes every problem into the upload form's validation list. Each row
' carries bookkeeping values in three columns: column 55 is the field count that decides which
' columns are examined, column 56 is the row number quoted in messages, and column 57 is echoed
' after a failed row's messages. Each failed check adds one message and increments the
' module-level iErrorRow. A row that ends with a non-zero count is marked in column 0 and counted
' in lValidateErrorCount, while a clean row adds to om_count. The table, dict, ProductList,
' strProductList, ArrCategory and BrokerCode are read here, so they must be filled before the
' call.
Option Strict Off
Option Explicit On
Imports System
Imports System.Data.SqlClient
Imports System.Math
Imports System.Text.RegularExpressions
Imports Microsoft.VisualBasic

Partial Module modGeneral
    ''' <summary>
    ''' A bad row never stops the walk through the rows; only an exception does. No result is
    ''' assigned, so the outcome is read from the list box and from the counters iErrorRow,
    ''' lValidateErrorCount and om_count. strType is used only as the field name in the message for
    ''' a blank first column.
    ''' </summary>
    Public Function CheckRMSLimits_Dataset(ByVal strType As String)
        ' Under late binding, a cell that cannot be converted (for example a non-numeric column 55
        ' compared with 3) raises an exception and jumps to the handler. Rows already processed
        ' keep their marks and counts, and later rows are not checked.
        Try
            Dim iLoop As Integer
            Dim iAllRows As Integer
            Dim iTempCount As Integer
            Dim iRowNo As Integer

            ' The count is read once. The loop only edits cells and never adds or removes rows, so
            ' this bound stays valid.
            iAllRows = modDataset.File_To_DataTable.Rows.Count

            ' Rows are visited in table order, so each row's own messages appear before its
            ' summary lines at the bottom of the loop.
            For iLoop = 0 To iAllRows - 1

                ' Rows whose field count is below 3 are reported as too short in the Else branch.
                ' Every later check reads column N only when this count is at least N. For
                ' example, a count of 10 checks columns up to 10 and silently skips column 11
                ' onward.
                If modDataset.File_To_DataTable.Rows(iLoop)(55) >= 3 Then

                    ' iErrorRow is shared module state, not a local. It is reset here for each
                    ' full-length row and raised by one for every failed check below.
                    iErrorRow = 0
                    ' Messages quote this stored row number rather than the zero-based loop index.
                    iRowNo = modDataset.File_To_DataTable.Rows(iLoop)(56)

                    ' An empty first column is always an error, whatever the other columns hold.
                    If modDataset.File_To_DataTable.Rows(iLoop)(0) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add(strType & "  field blank in Row " & iRowNo)
                        iErrorRow = iErrorRow + 1
                    End If

                    ' Exchange is optional. When present it must equal one of ten codes exactly,
                    ' with no trimming, so " NSE" with a leading space fails.
                    If modDataset.File_To_DataTable.Rows(iLoop)(1) <> "" Then
                        If (modDataset.File_To_DataTable.Rows(iLoop)(1) <> "NSE" And modDataset.File_To_DataTable.Rows(iLoop)(1) <> "BSE" And modDataset.File_To_DataTable.Rows(iLoop)(1) <> "NCX" And modDataset.File_To_DataTable.Rows(iLoop)(1) <> "CDS" And modDataset.File_To_DataTable.Rows(iLoop)(1) <> "DGCX" And modDataset.File_To_DataTable.Rows(iLoop)(1) <> "MFSS" And modDataset.File_To_DataTable.Rows(iLoop)(1) <> "MCX" And modDataset.File_To_DataTable.Rows(iLoop)(1) <> "MCXSX" And modDataset.File_To_DataTable.Rows(iLoop)(1) <> "USE" And modDataset.File_To_DataTable.Rows(iLoop)(1) <> "NSEL") Then
                            theFileUploadForm.lstValidationError.Items.Add("Exchange to be set to NSE/BSE/NCX/CDS/DGCX/MFSS/MCX/MCXSX/USE/NSEL if specified in Row" & iRowNo)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If

                    ' A segment value found as a key of dict is replaced in the table by its
                    ' mapped value before the check. The rewritten value is what the allowed-list
                    ' test below and any later reader of the table see.
                    If (dict.ContainsKey(modDataset.File_To_DataTable.Rows(iLoop)(2))) Then modDataset.File_To_DataTable.Rows(iLoop)(2) = dict(modDataset.File_To_DataTable.Rows(iLoop)(2).ToString)
                    ' Segment is optional. When present it must equal one of eight codes exactly,
                    ' again without trimming.
                    If modDataset.File_To_DataTable.Rows(iLoop)(2) <> "" Then
                        If (modDataset.File_To_DataTable.Rows(iLoop)(2) <> "FO" And modDataset.File_To_DataTable.Rows(iLoop)(2) <> "COM" And modDataset.File_To_DataTable.Rows(iLoop)(2) <> "CASH" And modDataset.File_To_DataTable.Rows(iLoop)(2) <> "MF" And modDataset.File_To_DataTable.Rows(iLoop)(2) <> "CUR" And modDataset.File_To_DataTable.Rows(iLoop)(2) <> "SPOT" And modDataset.File_To_DataTable.Rows(iLoop)(2) <> "MTF" And modDataset.File_To_DataTable.Rows(iLoop)(2) <> "SLBM") Then
                            theFileUploadForm.lstValidationError.Items.Add("Segment to have values FO/COM/CASH/MF/CUR/SPOT/MTF/SLBM if specified in Row" & iRowNo)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If

                    If modDataset.File_To_DataTable.Rows(iLoop)(3) <> "" Then
                        ' Array.BinarySearch requires ProductList to be sorted under the default
                        ' comparer. It returns a negative number when the value is absent, and
                        ' only that sign is tested; the index itself is not used.
                        iTempCount = Array.BinarySearch(ProductList, modDataset.File_To_DataTable.Rows(iLoop)(3))
                        If iTempCount < 0 Then
                            ' strProductList supplies the allowed product values shown to the
                            ' user.
                            theFileUploadForm.lstValidationError.Items.Add("Product Enabled to be " & strProductList & " in Row " & iRowNo)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If


                    ' Columns 4 to 14 share one pattern. A column is skipped if it lies beyond the
                    ' field count or is empty. Otherwise it must be accepted by chk_numeric_E9,
                    ' and each failing column adds its own message and one error.
                    If modDataset.File_To_DataTable.Rows(iLoop)(55) >= 4 Then
                        If modDataset.File_To_DataTable.Rows(iLoop)(4) <> "" Then
                            If Not chk_numeric_E9(modDataset.File_To_DataTable.Rows(iLoop)(4)) Then
                                theFileUploadForm.lstValidationError.Items.Add("Collateral/Margin value to be Numeric in Row " & iRowNo)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If


                    If modDataset.File_To_DataTable.Rows(iLoop)(55) >= 5 Then
                        If modDataset.File_To_DataTable.Rows(iLoop)(5) <> "" Then
                            If Not chk_numeric_E9(modDataset.File_To_DataTable.Rows(iLoop)(5)) Then
                                theFileUploadForm.lstValidationError.Items.Add("Exposure Limit value to be Numeric in Row " & iRowNo)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If

                    If modDataset.File_To_DataTable.Rows(iLoop)(55) >= 6 Then
                        If modDataset.File_To_DataTable.Rows(iLoop)(6) <> "" Then
                            If Not chk_numeric_E9(modDataset.File_To_DataTable.Rows(iLoop)(6)) Then
                                theFileUploadForm.lstValidationError.Items.Add("Sell Exposure Limit value to be Numeric in Row " & iRowNo)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If

                    If modDataset.File_To_DataTable.Rows(iLoop)(55) >= 7 Then
                        If modDataset.File_To_DataTable.Rows(iLoop)(7) <> "" Then
                            If Not chk_numeric_E9(modDataset.File_To_DataTable.Rows(iLoop)(7)) Then
                                theFileUploadForm.lstValidationError.Items.Add("Buy Exposure Limit value to be Numeric in Row " & iRowNo)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If

                    If modDataset.File_To_DataTable.Rows(iLoop)(55) >= 8 Then
                        If modDataset.File_To_DataTable.Rows(iLoop)(8) <> "" Then
                            If Not chk_numeric_E9(modDataset.File_To_DataTable.Rows(iLoop)(8)) Then
                                theFileUploadForm.lstValidationError.Items.Add("Turnover Limit value to be Numeric in Row " & iRowNo)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If

                    If modDataset.File_To_DataTable.Rows(iLoop)(55) >= 9 Then
                        If modDataset.File_To_DataTable.Rows(iLoop)(9) <> "" Then
                            If Not chk_numeric_E9(modDataset.File_To_DataTable.Rows(iLoop)(9)) Then
                                theFileUploadForm.lstValidationError.Items.Add("Loss Limit value to be Numeric in Row " & iRowNo)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If

                    If modDataset.File_To_DataTable.Rows(iLoop)(55) >= 10 Then
                        If modDataset.File_To_DataTable.Rows(iLoop)(10) <> "" Then
                            If Not chk_numeric_E9(modDataset.File_To_DataTable.Rows(iLoop)(10)) Then
                                theFileUploadForm.lstValidationError.Items.Add("Del Amount value to be Numeric in Row " & iRowNo)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If

                    If modDataset.File_To_DataTable.Rows(iLoop)(55) >= 11 Then
                        If modDataset.File_To_DataTable.Rows(iLoop)(11) <> "" Then
                            If Not chk_numeric_E9(modDataset.File_To_DataTable.Rows(iLoop)(11)) Then
                                theFileUploadForm.lstValidationError.Items.Add("Finance Limit value to be Numeric in Row " & iRowNo)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If

                    If modDataset.File_To_DataTable.Rows(iLoop)(55) >= 12 Then
                        If modDataset.File_To_DataTable.Rows(iLoop)(12) <> "" Then
                            If Not chk_numeric_E9(modDataset.File_To_DataTable.Rows(iLoop)(12)) Then
                                theFileUploadForm.lstValidationError.Items.Add("Buy Security Limit value to be Numeric in Row " & iRowNo)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If

                    If modDataset.File_To_DataTable.Rows(iLoop)(55) >= 13 Then
                        If modDataset.File_To_DataTable.Rows(iLoop)(13) <> "" Then
                            If Not chk_numeric_E9(modDataset.File_To_DataTable.Rows(iLoop)(13)) Then
                                theFileUploadForm.lstValidationError.Items.Add("Sell Security Limit value to be Numeric in Row " & iRowNo)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If

                    If modDataset.File_To_DataTable.Rows(iLoop)(55) >= 14 Then
                        If modDataset.File_To_DataTable.Rows(iLoop)(14) <> "" Then
                            If Not chk_numeric_E9(modDataset.File_To_DataTable.Rows(iLoop)(14)) Then
                                theFileUploadForm.lstValidationError.Items.Add("Add hoc margin value to be Numeric in Row " & iRowNo)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If

                    If modDataset.File_To_DataTable.Rows(iLoop)(55) >= 15 Then
                        If modDataset.File_To_DataTable.Rows(iLoop)(15) <> "" Then
                            ' Column 15 is tested with IsNumeric rather than chk_numeric_E9, so
                            ' its accepted forms follow IsNumeric alone.
                            If Not IsNumeric(modDataset.File_To_DataTable.Rows(iLoop)(15)) Then
                                theFileUploadForm.lstValidationError.Items.Add("Entity level margin value to be Numeric in Row " & iRowNo)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If

                    If modDataset.File_To_DataTable.Rows(iLoop)(55) >= 16 Then
                        If modDataset.File_To_DataTable.Rows(iLoop)(16) <> "" Then
                            ' With chkPostFixBroker ticked, the category is looked up with "-" and
                            ' BrokerCode appended to the trimmed cell. A cell " GOLD " with
                            ' BrokerCode "B1" is searched as "GOLD-B1". Otherwise the trimmed cell
                            ' is searched as it stands.
                            If theFileUploadForm.chkPostFixBroker.Checked = True Then
                                If ArrCategory.Contains(Trim(modDataset.File_To_DataTable.Rows(iLoop)(16)) & "-" & BrokerCode) = False Then
                                    ' Trim here wraps the whole joined text, not just the cell, so
                                    ' the listed name can differ from the lookup key when the cell
                                    ' has a trailing space.
                                    theFileUploadForm.lstValidationError.Items.Add(Trim(modDataset.File_To_DataTable.Rows(iLoop)(16) & "-" & BrokerCode) & " Category doesn't exist , Row " & iRowNo)
                                    iErrorRow = iErrorRow + 1
                                End If

                            Else
                                If ArrCategory.Contains(Trim((modDataset.File_To_DataTable.Rows(iLoop)(16)))) = False Then
                                    theFileUploadForm.lstValidationError.Items.Add(Trim((modDataset.File_To_DataTable.Rows(iLoop)(16))) & " Category doesn't exist , Row " & iRowNo)
                                    iErrorRow = iErrorRow + 1
                                End If
                            End If
                        End If
                    End If

                    If modDataset.File_To_DataTable.Rows(iLoop)(55) >= 17 Then
                        If Trim(modDataset.File_To_DataTable.Rows(iLoop)(17)) <> "" Then
                            ' The blank test trims, and so does this comparison.
                            ' "YES", "No" and "yes " with a trailing space all pass.
                            If LCase(Trim(modDataset.File_To_DataTable.Rows(iLoop)(17))) <> "yes" And LCase(Trim(modDataset.File_To_DataTable.Rows(iLoop)(17))) <> "no" Then
                                theFileUploadForm.lstValidationError.Items.Add("Group wise validation indicator should be yes or no in Row " & iRowNo)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If


                    ' From this column on, the blank test trims the cell, so a value made only of
                    ' spaces counts as empty and is not checked. Column 19 is never examined.
                    If modDataset.File_To_DataTable.Rows(iLoop)(55) >= 18 Then
                        If Trim(modDataset.File_To_DataTable.Rows(iLoop)(18)) <> "" Then
                            If Not chk_numeric_E9(modDataset.File_To_DataTable.Rows(iLoop)(18)) Then
                                theFileUploadForm.lstValidationError.Items.Add(("Exposure Derivate Limit to be Numeric in Row " & iRowNo))
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If


                    ' Columns 20 to 25 follow the numeric pattern when present. Column 26 is never
                    ' examined.
                    If modDataset.File_To_DataTable.Rows(iLoop)(55) >= 20 Then
                        If Trim(modDataset.File_To_DataTable.Rows(iLoop)(20)) <> "" Then
                            If Not chk_numeric_E9(modDataset.File_To_DataTable.Rows(iLoop)(20)) Then
                                theFileUploadForm.lstValidationError.Items.Add("Collateral value to be Numeric in Row " & iRowNo)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If


                    If modDataset.File_To_DataTable.Rows(iLoop)(55) >= 21 Then
                        If Trim(modDataset.File_To_DataTable.Rows(iLoop)(21)) <> "" Then
                            If Not chk_numeric_E9(modDataset.File_To_DataTable.Rows(iLoop)(21)) Then
                                theFileUploadForm.lstValidationError.Items.Add(("Buy Exposure Limit for Futures to be Numeric in Row " & iRowNo))

                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If


                    If modDataset.File_To_DataTable.Rows(iLoop)(55) >= 22 Then
                        If Trim(modDataset.File_To_DataTable.Rows(iLoop)(22)) <> "" Then
                            If Not chk_numeric_E9(modDataset.File_To_DataTable.Rows(iLoop)(22)) Then
                                theFileUploadForm.lstValidationError.Items.Add(("Sell Exposure Limit for Futures to be Numeric in Row " & iRowNo))

                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If


                    If modDataset.File_To_DataTable.Rows(iLoop)(55) >= 23 Then
                        If Trim(modDataset.File_To_DataTable.Rows(iLoop)(23)) <> "" Then
                            If Not chk_numeric_E9(modDataset.File_To_DataTable.Rows(iLoop)(23)) Then
                                theFileUploadForm.lstValidationError.Items.Add(("Buy Exposure Limit for OptionsCollateral value to be Numeric in Row " & iRowNo))

                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If


                    If modDataset.File_To_DataTable.Rows(iLoop)(55) >= 24 Then
                        If Trim(modDataset.File_To_DataTable.Rows(iLoop)(24)) <> "" Then
                            If Not chk_numeric_E9(modDataset.File_To_DataTable.Rows(iLoop)(24)) Then
                                theFileUploadForm.lstValidationError.Items.Add(("Sell Exposure Limit for Options to be Numeric in Row " & iRowNo))

                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If


                    If modDataset.File_To_DataTable.Rows(iLoop)(55) >= 25 Then
                        If Trim(modDataset.File_To_DataTable.Rows(iLoop)(25)) <> "" Then
                            If Not chk_numeric_E9(modDataset.File_To_DataTable.Rows(iLoop)(25)) Then
                                theFileUploadForm.lstValidationError.Items.Add("Notional Cash to be Numeric in Row " & iRowNo)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If


                    ' Columns 27 to 35 are checked in a loop with one shared message. A row with
                    ' three bad values in this range gets three identical lines that do not say
                    ' which column failed. Each index beyond the field count is skipped.
                    For iCur As Integer = 27 To 35
                        If modDataset.File_To_DataTable.Rows(iLoop)(55) >= iCur Then
                            If Trim(modDataset.File_To_DataTable.Rows(iLoop)(iCur)) <> "" Then
                                If Not chk_numeric_E9(modDataset.File_To_DataTable.Rows(iLoop)(iCur)) Then
                                    theFileUploadForm.lstValidationError.Items.Add("Adhoc Margin to be Numeric in Row " & iRowNo)
                                    iErrorRow = iErrorRow + 1
                                End If
                            End If
                        End If
                    Next


                    ' Columns 36 and 37 follow the numeric pattern. Column 38 is never examined.
                    If modDataset.File_To_DataTable.Rows(iLoop)(55) >= 36 Then
                        If Trim(modDataset.File_To_DataTable.Rows(iLoop)(36)) <> "" Then
                            If Not chk_numeric_E9(modDataset.File_To_DataTable.Rows(iLoop)(36)) Then
                                theFileUploadForm.lstValidationError.Items.Add(("SLBM Limit for OptionsCollateral value to be Numeric in Row " & iRowNo))

                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If


                    If modDataset.File_To_DataTable.Rows(iLoop)(55) >= 37 Then
                        If Trim(modDataset.File_To_DataTable.Rows(iLoop)(37)) <> "" Then
                            If Not chk_numeric_E9(modDataset.File_To_DataTable.Rows(iLoop)(37)) Then
                                theFileUploadForm.lstValidationError.Items.Add(("DANE Limit for OptionsCollateral value to be Numeric in Row " & iRowNo))

                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If


                    ' Columns 39 to 44 each follow the same numeric pattern when present.
                    If modDataset.File_To_DataTable.Rows(iLoop)(55) >= 39 Then
                        If Trim(modDataset.File_To_DataTable.Rows(iLoop)(39)) <> "" Then
                            If Not chk_numeric_E9(modDataset.File_To_DataTable.Rows(iLoop)(39)) Then
                                theFileUploadForm.lstValidationError.Items.Add("OPT NRML Adhoc value to be Numeric in Row " & iRowNo)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If

                    If modDataset.File_To_DataTable.Rows(iLoop)(55) >= 40 Then
                        If Trim(modDataset.File_To_DataTable.Rows(iLoop)(40)) <> "" Then
                            If Not chk_numeric_E9(modDataset.File_To_DataTable.Rows(iLoop)(40)) Then
                                theFileUploadForm.lstValidationError.Items.Add("OPT MIS Adhoc value to be Numeric in Row " & iRowNo)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If

                    If modDataset.File_To_DataTable.Rows(iLoop)(55) >= 41 Then
                        If Trim(modDataset.File_To_DataTable.Rows(iLoop)(41)) <> "" Then
                            If Not chk_numeric_E9(modDataset.File_To_DataTable.Rows(iLoop)(41)) Then
                                theFileUploadForm.lstValidationError.Items.Add("CUR OPT NRML Adhoc value to be Numeric in Row " & iRowNo)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If

                    If modDataset.File_To_DataTable.Rows(iLoop)(55) >= 42 Then
                        If Trim(modDataset.File_To_DataTable.Rows(iLoop)(42)) <> "" Then
                            If Not chk_numeric_E9(modDataset.File_To_DataTable.Rows(iLoop)(42)) Then
                                theFileUploadForm.lstValidationError.Items.Add("CUR OPT MIS Adhoc value to be Numeric in Row " & iRowNo)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If

                    If modDataset.File_To_DataTable.Rows(iLoop)(55) >= 43 Then
                        If Trim(modDataset.File_To_DataTable.Rows(iLoop)(43)) <> "" Then
                            If Not chk_numeric_E9(modDataset.File_To_DataTable.Rows(iLoop)(43)) Then
                                theFileUploadForm.lstValidationError.Items.Add(("Buy TurnOver Derivate Limit value to be Numeric in Row " & iRowNo))

                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If


                    If modDataset.File_To_DataTable.Rows(iLoop)(55) >= 44 Then
                        If Trim(modDataset.File_To_DataTable.Rows(iLoop)(44)) <> "" Then
                            If Not chk_numeric_E9(modDataset.File_To_DataTable.Rows(iLoop)(44)) Then
                                theFileUploadForm.lstValidationError.Items.Add(("Sell TurnOver Derivate Limit value to be Numeric in Row " & iRowNo))

                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If

                    ' Columns 45 to 49 are never examined. Columns 50 and 51 follow the numeric
                    ' pattern.
                    If modDataset.File_To_DataTable.Rows(iLoop)(55) >= 50 Then
                        If Trim(modDataset.File_To_DataTable.Rows(iLoop)(50)) <> "" Then
                            If Not chk_numeric_E9(modDataset.File_To_DataTable.Rows(iLoop)(50)) Then
                                theFileUploadForm.lstValidationError.Items.Add(("Order Value Entity value to be Numeric in Row " & iRowNo))

                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If

                    If modDataset.File_To_DataTable.Rows(iLoop)(55) >= 51 Then
                        If Trim(modDataset.File_To_DataTable.Rows(iLoop)(51)) <> "" Then
                            If Not chk_numeric_E9(modDataset.File_To_DataTable.Rows(iLoop)(51)) Then
                                theFileUploadForm.lstValidationError.Items.Add(("Order Quantity Entity value to be Numeric in Row " & iRowNo))

                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If
                    If modDataset.File_To_DataTable.Rows(iLoop)(55) >= 52 Then
                        If Trim(modDataset.File_To_DataTable.Rows(iLoop)(52)) <> "" Then
                            ' Remarks are passed to CheckWidth with a width of 50. The appended ""
                            ' makes the argument a String. This block does not touch iErrorRow
                            ' itself, so any effect on the row's error count happens inside
                            ' CheckWidth.
                            CheckWidth(Trim(modDataset.File_To_DataTable.Rows(iLoop)(52)) & "", 50, "Remarks", iRowNo, False)
                        End If
                    End If

                    If modDataset.File_To_DataTable.Rows(iLoop)(55) >= 53 Then
                        If Trim(modDataset.File_To_DataTable.Rows(iLoop)(53)) <> "" Then
                            ' Column 53 uses IsNumeric, like column 15. Column 54 is never
                            ' examined.
                            If Not IsNumeric(modDataset.File_To_DataTable.Rows(iLoop)(53)) Then
                                theFileUploadForm.lstValidationError.Items.Add("Remarks Amount field should have a numeric value in Row " & iRowNo)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If

                Else
                    ' This branch also sets iRowNo from column 56, so the message names the
                    ' file's row.
                    iRowNo = modDataset.File_To_DataTable.Rows(iLoop)(56)
                    ' This branch does not reset iErrorRow first, but adding one always leaves it
                    ' non-zero, so a short row is always marked as failed below.
                    theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iRowNo)
                    iErrorRow = iErrorRow + 1
                End If

                ' A row with any error has column 0 overwritten with VALIDATE_ERROR, which
                ' replaces the original first value in the table. lValidateErrorCount counts
                ' failed rows, not individual errors.
                If iErrorRow <> 0 Then
                    modDataset.File_To_DataTable.Rows(iLoop)(0) = "VALIDATE_ERROR"
                    lValidateErrorCount = lValidateErrorCount + 1
                    ' The value from column 57 and a dashed separator close each failed row's
                    ' group of messages in the list.
                    theFileUploadForm.lstValidationError.Items.Add(modDataset.File_To_DataTable.Rows(iLoop)(57))
                    theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
                Else
                    ' om_count counts rows with no errors. Neither counter is reset in this
                    ' function, so both keep growing across calls unless the caller clears them.
                    om_count = om_count + 1
                End If
            Next
        Catch ex As Exception
            ' The exception is shown in a message box and swallowed. The caller gets no other
            ' signal, and the counters stay as they were when the failure happened.
            MsgBox(ex.Message)
        End Try
    End Function
End Module
