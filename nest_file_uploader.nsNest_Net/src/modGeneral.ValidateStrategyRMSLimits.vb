' Checks the rows of an uploaded file, held in the shared File_To_DataTable, with one routine for
' each upload layout: multi-field RMS limits, strategy client limits, strategy dealer limits and
' strategy block/unblock rules. Each routine walks every row and reads a field count and a source
' row number from fixed trailing columns. It then applies that layout's rules and adds one message
' per failure to the upload form's lstValidationError list. A failing row has column 0 overwritten
' with VALIDATE_ERROR, raises lValidateErrorCount, and has a trailing column plus a dashed
' separator listed. The three strategy routines also raise om_count for each row that passes. The
' shared iErrorRow counter is reset only when a row has enough fields.
Option Strict Off
Option Explicit On

Imports OmneStreamEngine
Imports OmneStreamEngine.DatabaseMaster
Imports OmneStreamEngine.Surveillance
Imports OmneStreamEngine.SecurityMaster
Imports OmneStreamEngine.CommonUtils
Imports System.Runtime.InteropServices
Imports System
Imports System.Data.SqlClient
Imports System.Collections
Imports System.Text.RegularExpressions
Partial Module modGeneral


    ''' <summary>
    ''' Returns True when the text parses as numeric and has no uppercase "E+" exponent. For
    ''' example, "12.5" gives True, while "1E+5" is numeric but gives False.
    ''' </summary>
    Private Function chk_numeric_E9(ByVal str_val As String) As Boolean

        'Function checks whether the value is numeric and not in exponential notation

        Try
            chk_numeric_E9 = True
            ' Or evaluates both sides. For Nothing input, IsNumeric is False but Contains still
            ' runs and throws, so the catch below shows a box and the function returns True, the
            ' value already assigned.
            If Not IsNumeric(str_val) Or str_val.Contains("E+") Then
                chk_numeric_E9 = False
            End If
        Catch ex As Exception
            ' Any exception leaves the result at True, because it was set before the test.
            MsgBox("chk_numeric_E9 " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Validates the multi-field RMS limit layout. strType only labels the blank account-id
    ''' message. The function assigns no return value, so callers get Nothing and read results from
    ''' lValidateErrorCount, the VALIDATE_ERROR markers and the form's list.
    ''' </summary>
    Public Function CheckRMSLimitsMult(ByVal strType As String)
        Dim iTotalRows As Integer
        Dim i As Integer
        Dim iLocation As Integer
        Dim iRowNo As Integer

        Try
            iTotalRows = File_To_DataTable.Rows.Count

            For i = 0 To iTotalRows - 1
                ' A Try inside the loop means an exception on one row marks that row and moves on
                ' to the next row, instead of ending the whole scan.
                Try
                ' Column 77 is the row's field count. At least 3 is required before columns 0 to 3
                ' are checked. Category (column 75) is only checked from 75 fields, and the yes/no
                ' indicator (column 76) only from 76. Column 78 is the row number used in
                ' messages.
                If File_To_DataTable.Rows(i).Item(77) >= 3 Then
                    iErrorRow = 0
                    iRowNo = File_To_DataTable.Rows(i).Item(78)
                    'Account ID
                    If File_To_DataTable.Rows(i).Item(0) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add(strType + "  field blank in Row " & iRowNo)
                        iErrorRow = iErrorRow + 1
                    End If
                    'Exchange
                    If File_To_DataTable.Rows(i).Item(1) <> "" Then
                        ' The comparison is exact and case-sensitive, and a blank exchange passes.
                        ' "nse" or " NSE" is therefore reported, while "" is accepted.
                        If File_To_DataTable.Rows(i).Item(1) <> "NSE" And File_To_DataTable.Rows(i).Item(1) <> "BSE" And File_To_DataTable.Rows(i).Item(1) <> "NCX" And File_To_DataTable.Rows(i).Item(1) <> "CDS" And File_To_DataTable.Rows(i).Item(1) <> "DGCX" And File_To_DataTable.Rows(i).Item(1) <> "MFSS" And File_To_DataTable.Rows(i).Item(1) <> "MCX" And File_To_DataTable.Rows(i).Item(1) <> "MCXSX" And File_To_DataTable.Rows(i).Item(1) <> "USE" And File_To_DataTable.Rows(i).Item(1) <> "NSEL" Then
                            theFileUploadForm.lstValidationError.Items.Add("Exchange to be set to NSE/BSE/NCX/CDS/DGCX/MFSS/MCX/MCXSX/USE/NSEL if specified in Row" & iRowNo)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                    'Segment
                    If File_To_DataTable.Rows(i).Item(2) <> "" Then
                        If File_To_DataTable.Rows(i).Item(2) <> "FO" And File_To_DataTable.Rows(i).Item(2) <> "COM" And File_To_DataTable.Rows(i).Item(2) <> "CASH" And File_To_DataTable.Rows(i).Item(2) <> "MF" And File_To_DataTable.Rows(i).Item(2) <> "CUR" And File_To_DataTable.Rows(i).Item(2) <> "SPOT" And File_To_DataTable.Rows(i).Item(2) <> "SLBM" Then
                            theFileUploadForm.lstValidationError.Items.Add("Segment to have values FO/COM/CASH/MF/CUR/SPOT/SLBM if specified in Row" & iRowNo)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                    'Product Type
                    If File_To_DataTable.Rows(i).Item(3) <> "" Then
                        ' BinarySearch returns a negative index when the value is absent. Its
                        ' answer holds only if ProductList is sorted in the default comparer's
                        ' order. strProductList is the text shown to the user.
                        iLocation = Array.BinarySearch(ProductList, File_To_DataTable.Rows(i).Item(3))
                        If iLocation < 0 Then
                            theFileUploadForm.lstValidationError.Items.Add("Product Enabled to be " & strProductList & " in Row " & iRowNo)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 75 Then
                        'Category - IB/COM
                        If File_To_DataTable.Rows(i).Item(75) <> "" Then
                            ' With the broker postfix box ticked, the category is trimmed and
                            ' suffixed before lookup. For example, " IB " with BrokerCode "X" is
                            ' looked up as "IB-X". Unticked, only "IB" is looked up in
                            ' ArrCategory.
                            If theFileUploadForm.chkPostFixBroker.Checked = True Then
                                If Not ArrCategory.Contains(Trim(File_To_DataTable.Rows(i).Item(75)) & "-" & BrokerCode) Then
                                    'if category is not present then give message even if postfix brokercode is not selected
                                    theFileUploadForm.lstValidationError.Items.Add((Trim(File_To_DataTable.Rows(i).Item(75) & "-" & BrokerCode) & " Category doesn't exist ," & " Row " & iRowNo))
                                    iErrorRow = iErrorRow + 1
                                End If
                            Else
                                If Not ArrCategory.Contains(Trim(File_To_DataTable.Rows(i).Item(75))) Then
                                    theFileUploadForm.lstValidationError.Items.Add((Trim(File_To_DataTable.Rows(i).Item(75)) & " Category doesn't exist ," & " Row " & iRowNo))
                                    iErrorRow = iErrorRow + 1
                                End If
                            End If
                        End If
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 76 Then
                        If Trim(File_To_DataTable.Rows(i).Item(76)) <> "" Then
                            ' LCase makes the check case-insensitive, so "YES", "No" and "yes" all
                            ' pass. A blank (after Trim) value skips the check entirely.
                            If LCase(File_To_DataTable.Rows(i).Item(76)) <> "yes" And LCase(File_To_DataTable.Rows(i).Item(76)) <> "no" Then
                                theFileUploadForm.lstValidationError.Items.Add("Group wise validation indicator should be yes or no in Row " & iRowNo)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If
                Else
                    ' The row number is still read here so that the short-row message can name the
                    ' source row.
                    iRowNo = File_To_DataTable.Rows(i).Item(78)
                    theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iRowNo)
                    iErrorRow = iErrorRow + 1
                End If

                ' Any counted failure replaces the account id in column 0 with the VALIDATE_ERROR
                ' marker. Column 79 is then listed under the row's messages.
                If (iErrorRow <> 0) Then
                    File_To_DataTable.Rows(i).Item(0) = "VALIDATE_ERROR"
                    lValidateErrorCount += 1
                    theFileUploadForm.lstValidationError.Items.Add(File_To_DataTable.Rows(i).Item(79))
                    theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
                End If


                Catch exRow As Exception
                    theFileUploadForm.lstValidationError.Items.Add(exRow.Message)
                    ' If the row was already marked before the exception, it is not counted a
                    ' second time. Each failing row therefore adds exactly one to
                    ' lValidateErrorCount.
                    If Convert.ToString(File_To_DataTable.Rows(i).Item(0)) <> "VALIDATE_ERROR" Then
                        File_To_DataTable.Rows(i).Item(0) = "VALIDATE_ERROR"
                        lValidateErrorCount += 1
                    End If
                    theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
                End Try
            Next
        Catch ex As Exception
            ' Reached only for failures outside the per-row Try, such as a missing table. The
            ' remaining rows are then left unchecked.
            MsgBox(ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Validates the strategy client layout. Column 6 is the field count, column 7 the row number
    ''' and column 8 the text listed under a failing row. Rows that pass raise om_count.
    ''' </summary>
    Function checkStrategyRMSLimitsClient()

        Dim iTotalRows As Integer
        Dim i As Integer
        Dim iLocation As Integer
        Dim iRowNo As Integer

        Try
            iTotalRows = File_To_DataTable.Rows.Count

            For i = 0 To iTotalRows - 1
                ' Without a per-row Try, an exception on any row jumps to the outer catch and
                ' stops the scan for all later rows.
                If File_To_DataTable.Rows(i).Item(6) >= 1 Then
                    iErrorRow = 0
                    iRowNo = File_To_DataTable.Rows(i).Item(7)
                    'Account ID
                    If File_To_DataTable.Rows(i).Item(0) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row " & iRowNo)
                        iErrorRow = iErrorRow + 1
                    End If
                    'Account Level
                    If File_To_DataTable.Rows(i).Item(1) <> "" Then
                    End If
                    'Sub Type
                    If File_To_DataTable.Rows(i).Item(6) >= 2 Then
                        ' The sub-type column (2) must be yes or no in any case, and only when the
                        ' row has at least 2 fields. A blank value is allowed.
                        If Trim(File_To_DataTable.Rows(i).Item(2)) <> "" Then
                            If LCase(File_To_DataTable.Rows(i).Item(2)) <> "yes" And LCase(File_To_DataTable.Rows(i).Item(2)) <> "no" Then
                                theFileUploadForm.lstValidationError.Items.Add("Group wise validation indicator should be yes or no in Row " & iRowNo)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If
                Else
                    theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iRowNo)
                    iErrorRow = iErrorRow + 1
                End If

                ' Passing rows are counted in om_count and failing rows in lValidateErrorCount, so
                ' together they account for every row scanned.
                If (iErrorRow <> 0) Then
                    File_To_DataTable.Rows(i).Item(0) = "VALIDATE_ERROR"
                    lValidateErrorCount += 1
                    theFileUploadForm.lstValidationError.Items.Add(File_To_DataTable.Rows(i).Item(8))
                    theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
                Else
                    om_count = om_count + 1
                End If


            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Validates the strategy dealer layout. The only rule is a non-blank account id in column 0.
    ''' Column 5 is the field count, column 6 the row number and column 7 the listed text.
    ''' </summary>
    Function checkStrategyRMSLimitsDealer()

        Dim iTotalRows As Integer
        Dim i As Integer
        Dim iLocation As Integer
        Dim iRowNo As Integer

        Try
            iTotalRows = File_To_DataTable.Rows.Count

            For i = 0 To iTotalRows - 1
                If File_To_DataTable.Rows(i).Item(5) >= 1 Then
                    iErrorRow = 0
                    iRowNo = File_To_DataTable.Rows(i).Item(6)
                    'Account ID
                    If File_To_DataTable.Rows(i).Item(0) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row " & iRowNo)
                        iErrorRow = iErrorRow + 1
                    End If

                Else
                    ' Unlike the client routine, this one reads the row number before reporting a
                    ' short row.
                    iRowNo = File_To_DataTable.Rows(i).Item(6)
                    theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iRowNo)
                    iErrorRow = iErrorRow + 1
                End If

                If (iErrorRow <> 0) Then
                    File_To_DataTable.Rows(i).Item(0) = "VALIDATE_ERROR"
                    lValidateErrorCount += 1
                    theFileUploadForm.lstValidationError.Items.Add(File_To_DataTable.Rows(i).Item(7))
                    theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
                Else
                    om_count = om_count + 1
                End If


            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Validates the strategy block/unblock layout. Column 11 is the field count, column 12 the row
    ''' number and column 13 the listed text. Columns 1, 2 and 10 accept a blank to mean "any".
    ''' </summary>
    Function checkStrategyRMSBlockUnBlock()

        Dim iTotalRows As Integer
        Dim i As Integer
        Dim iLocation As Integer
        Dim iRowNo As Integer

        Try
            iTotalRows = File_To_DataTable.Rows.Count

            For i = 0 To iTotalRows - 1
                If File_To_DataTable.Rows(i).Item(11) >= 1 Then
                    iErrorRow = 0
                    iRowNo = File_To_DataTable.Rows(i).Item(12)
                    'Account ID
                    If Trim(File_To_DataTable.Rows(i).Item(0)) = "" Then
                        ' Column 0 is trimmed first, so a value made only of spaces counts as
                        ' blank.
                        theFileUploadForm.lstValidationError.Items.Add("Client|Dealer|Client Group|Category any ONE field to be set in Row" & iRowNo)
                        iErrorRow = iErrorRow + 1
                    End If
                    'B/S
                    If Trim(File_To_DataTable.Rows(i).Item(1)) <> "B" And Trim(File_To_DataTable.Rows(i).Item(1)) <> "S" And Trim(File_To_DataTable.Rows(i).Item(1)) <> "" Then
                        ' After trimming, Buy/Sell must be exactly B or S. A blank means both
                        ' sides, and lowercase "b" is reported.
                        theFileUploadForm.lstValidationError.Items.Add("Buy/Sell field to be B or S or Blank if Both in Row" & iRowNo)
                        iErrorRow = iErrorRow + 1
                    End If
                    'Block Type
                    If Trim(File_To_DataTable.Rows(i).Item(2)) <> "SQROFF" And Trim(File_To_DataTable.Rows(i).Item(2)) <> "ALL" And Trim(File_To_DataTable.Rows(i).Item(2)) <> "" Then
                        ' After trimming, the block type must be SQROFF or ALL. A blank is
                        ' accepted.
                        theFileUploadForm.lstValidationError.Items.Add("Block Type field to be SQROFF or ALL in Row" & iRowNo)
                        iErrorRow = iErrorRow + 1
                    End If

                    'Segment
                    If File_To_DataTable.Rows(i).Item(3) <> "" Then
                        ' As with ProductList, this lookup needs SegmentList sorted for
                        ' BinarySearch; a negative result means the segment is not enabled.
                        iLocation = Array.BinarySearch(SegmentList, File_To_DataTable.Rows(i).Item(3))
                        If iLocation < 0 Then
                            theFileUploadForm.lstValidationError.Items.Add("Segemnt Enabled to be " & strSegmentList & " in Row " & iRowNo)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If

                    'Symbol
                    If File_To_DataTable.Rows(i).Item(4) <> "" Then
                        ' Appending "" hands CheckWidth a String. The width limits are 10 for
                        ' symbol, 2 for series, 6 for instrument name and 2 for option type.
                        ' Whatever CheckWidth reports is left to that routine, since none of these
                        ' calls touch iErrorRow here.
                        CheckWidth(File_To_DataTable.Rows(i).Item(4) & "", 10, "Symbol", iRowNo, False)
                    End If

                    'Series
                    If File_To_DataTable.Rows(i).Item(5) <> "" Then
                        CheckWidth(File_To_DataTable.Rows(i).Item(5) & "", 2, "Series", iRowNo, False)
                    End If
                    'Instrument Name
                    If File_To_DataTable.Rows(i).Item(6) <> "" Then
                        CheckWidth(File_To_DataTable.Rows(i).Item(6) & "", 6, "Instrument Name", iRowNo, False)
                    End If
                    'Option Type
                    If File_To_DataTable.Rows(i).Item(7) <> "" Then
                        CheckWidth(File_To_DataTable.Rows(i).Item(7) & "", 2, "Option Type ", iRowNo, False)
                    End If
                    ' The order type is compared untrimmed and case-sensitively against the listed
                    ' codes. For example, "MKT" and "" pass, while "mkt" or "MKT " are reported.
                    If File_To_DataTable.Rows(i).Item(10) <> "L" And File_To_DataTable.Rows(i).Item(10) <> "MKT" And File_To_DataTable.Rows(i).Item(10) <> "SL" And File_To_DataTable.Rows(i).Item(10) <> "SL-M" And File_To_DataTable.Rows(i).Item(10) <> "SP" And File_To_DataTable.Rows(i).Item(10) <> "2L" And File_To_DataTable.Rows(i).Item(10) <> "3L" And File_To_DataTable.Rows(i).Item(10) <> "AU" And File_To_DataTable.Rows(i).Item(10) <> "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Order type to be set to L\AU\MKT\SL\SL-M\SP\2L\3L in Row " & iRowNo)
                        iErrorRow = iErrorRow + 1
                    End If
                Else
                    theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iRowNo)
                    iErrorRow = iErrorRow + 1
                End If

                ' The marker in column 0 and the row count work the same way as in the other
                ' routines. Here column 13 is the text added after the row's messages.
                If (iErrorRow <> 0) Then
                    File_To_DataTable.Rows(i).Item(0) = "VALIDATE_ERROR"
                    lValidateErrorCount += 1
                    theFileUploadForm.lstValidationError.Items.Add(File_To_DataTable.Rows(i).Item(13))
                    theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
                Else
                    om_count = om_count + 1
                End If


            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Function


End Module
