' Validates single pipe-separated rows from an upload file, with one routine each for category
' details, custom-product categories, RMS remarks, branch adhoc limits, branch adhoc per client
' and maximum collateral values. Each routine splits the row on "|", checks the field count first
' and then checks the fields by position. For most faults it adds a message to the form's
' lstValidationError list and raises the caller's ByRef iErrorRow. All six routines end in the
' same ErrorCheck step: when iErrorRow is nonzero, the shared lValidateErrorCount rises by one and
' the raw row is listed under its messages, followed by a dash line. The Functions set no return
' value, so results flow only through iErrorRow, the shared counters and the list.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports OmneStreamEngine

Imports Microsoft.Win32
Imports System.Runtime.InteropServices

Imports Microsoft.Office.Interop

Partial Module modGeneral
#Region "Variables Declaration"


#End Region
    ''' <summary>
    ''' Validates a category row of 2 to 106 fields. Field 0 is the category name and field 1 is the
    ''' rules. The margin-factor pairs are checked only on longer rows, and in Modify Category
    ''' Details mode the name must already be in ArrCategory.
    ''' </summary>
    Sub CheckCategoryDetails(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer, ByVal strType As String)
        Try

            ' An empty row returns at once. Nothing is listed and neither counter changes, so
            ' blank lines pass silently.
            If strRow = "" Then Exit Sub

            Dim strtocheck() As String

            ' Split keeps empty fields, so "A||B" gives three fields and UBound 2. A trailing "|"
            ' adds an empty last field that still counts toward the limits below.
            strtocheck = Split(strRow, "|")
            Dim iUbound As Integer
            iUbound = UBound(strtocheck)

            ' Split on a non-empty string always returns at least one element. UBound 0 therefore
            ' means the row has no "|" at all. Such a row shows a message box, is counted as an error
            ' and returns without being listed.
            If iUbound = 0 Then
                MsgBox("Seperator has to be '|'")
                iErrorRow = iErrorRow + 1
                lValidateErrorCount = lValidateErrorCount + 1
                Exit Sub
            End If

            If iUbound < 1 Then
                theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                iErrorRow = iErrorRow + 1
                GoTo ErrorCheck
            End If

            ' UBound is one less than the field count, so this rejects rows of more than 106
            ' fields. It uses the same message as a short row.
            If iUbound > 105 Then
                theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                iErrorRow = iErrorRow + 1
                GoTo ErrorCheck
            End If
            'Check for Category_Name
            If Trim(strtocheck(0)) = "" Then
                theFileUploadForm.lstValidationError.Items.Add("Category Name field blank in Row" & iline)
                iErrorRow = iErrorRow + 1
            Else

                ' Only the trimmed name is passed to the width check, and the same trimmed value
                ' is used for the ArrCategory lookup below.
                CheckWidth((Trim(strtocheck(0))), 32, "Category Name", iline, False)
            End If

            ' The mode is read from the form's cboOptions text, trimmed and compared exactly. In
            ' any other mode an unknown category name is not a fault here.
            If (Trim(theFileUploadForm.cboOptions.Text) = "Modify Category Details") Then
                If Not ArrCategory.Contains(Trim(strtocheck(0))) Then
                    theFileUploadForm.lstValidationError.Items.Add(Trim(strtocheck(0)) & " Category doesn't exist , Row " & iline)
                    iErrorRow = iErrorRow + 1
                End If
            End If

            ' Field 1 always exists at this point, because rows with UBound below 1 have already
            ' left.
            If Trim(strtocheck(1)) = "" Then
                theFileUploadForm.lstValidationError.Items.Add("Rules field blank in Row" & iline)
                iErrorRow = iErrorRow + 1
            End If
            ' The margin pairs are read only from rows with at least 22 fields, so shorter rows
            ' skip them even when field 18 or 20 is filled. Field 18 needs field 21, and field 20
            ' needs field 22.
            If iUbound >= 21 Then
                If Trim(strtocheck(18)) <> "" AndAlso Trim(strtocheck(21)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("With NRML_FO margin factor set NRML_COM margin factor in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If
                ' Field 22 exists only with 23 or more fields. With exactly 22 fields (UBound 21)
                ' and field 20 set, OrElse stops at iUbound < 22 and reports the missing field
                ' without indexing past the array.
                If Trim(strtocheck(20)) <> "" AndAlso (iUbound < 22 OrElse Trim(strtocheck(22)) = "") Then
                    theFileUploadForm.lstValidationError.Items.Add("With MIS_FO margin factor set MIS_COM margin factor in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If
            End If

ErrorCheck:
            ' iErrorRow is ByRef and is tested as a running total, not as the faults found in this
            ' call. If it arrives nonzero, the row is listed and counted even with no new fault.
            ' lValidateErrorCount rises once per listed row, however many messages the row
            ' produced.
            If iErrorRow <> 0 Then
                lValidateErrorCount = lValidateErrorCount + 1
                theFileUploadForm.lstValidationError.Items.Add(strRow)
                theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
            End If
        Catch ex As Exception
            ' Any exception shows a message box and counts the row as an error, but the row text
            ' itself is not listed.
            MsgBox(ex.Message)
            iErrorRow = iErrorRow + 1
            lValidateErrorCount = lValidateErrorCount + 1
        End Try
    End Sub

    ''' <summary>
    ''' Validates a custom-product category row of 2 to 30 fields, whose field 0 must be an enabled
    ''' product. Unlike CheckCategoryDetails, an empty row here is a fault rather than being
    ''' skipped.
    ''' </summary>
    Sub CheckCategoryDetailsCustomProducts(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer, ByVal strType As String)

        Dim iInstrIndex As Integer
        Try

            ' An empty row adds the short-row message, raises iErrorRow, and then through
            ' ErrorCheck is counted and listed as an empty line.
            If strRow = "" Then
                theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                iErrorRow = iErrorRow + 1
                GoTo ErrorCheck
            End If

            Dim strtocheck() As String

            strtocheck = Split(strRow, "|")
            Dim iUbound As Integer
            iUbound = UBound(strtocheck)

            If iUbound = 0 Then
                MsgBox("Seperator has to be '|'")
                iErrorRow = iErrorRow + 1
                lValidateErrorCount = lValidateErrorCount + 1
                Exit Sub
            End If

            If iUbound < 1 Then
                GoTo ErrorCheck
            End If

            ' A row with more than 30 fields is rejected and skips the product check.
            If iUbound > 29 Then
                theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                iErrorRow = iErrorRow + 1
                GoTo ErrorCheck
            End If

            ' Array.BinarySearch returns a negative number when the value is absent. It gives
            ' reliable results only if ProductList is sorted by the default comparer; on an
            ' unsorted array an enabled product could be reported missing. The same holds for
            ' every product lookup below.
            iInstrIndex = Array.BinarySearch(ProductList, Trim(strtocheck(0)))
            If iInstrIndex < 0 Then
                theFileUploadForm.lstValidationError.Items.Add("Product Enabled to be " & strProductList & " in Row " & iline)
                iErrorRow = iErrorRow + 1
            End If

ErrorCheck:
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
    End Sub

    ''' <summary>
    ''' Validates an RMS remarks row of at least 4 fields: account id, optional exchange, segment
    ''' and product, then optional remarks of up to 50 characters and an optional numeric amount.
    ''' Rows that pass the field-count gate raise the shared iDataRow counter.
    ''' </summary>
    Function CheckRMSRemarks(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        ' Errors here go to ErrCode, show a message box and count the row as an error. The row
        ' is then not listed in the error list.
        On Error GoTo ErrCode

        If strRow = "" Then Exit Function
        Dim strtocheck() As String
        strtocheck = Split(strRow, "|")
        Dim iUbound As Integer
        iUbound = UBound(strtocheck)

        If iUbound = 0 Then
            MsgBox("Seperator has to be '|'")
            iErrorRow = iErrorRow + 1
            lValidateErrorCount = lValidateErrorCount + 1
            Exit Function
        End If

        If iUbound < 3 Then
            theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
            iErrorRow = iErrorRow + 1
            GoTo ErrorCheck
        End If

        ' Fields 0 to 2 are compared without trimming, so a field of spaces is not blank, and "
        ' NSE" fails the exchange check.
        If strtocheck(0) = "" Then
            theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row" & iline)
            iErrorRow = iErrorRow + 1
        Else
        End If

        If strtocheck(1) <> "" Then
            If strtocheck(1) <> "NSE" And strtocheck(1) <> "BSE" Then
                theFileUploadForm.lstValidationError.Items.Add("Exchange to be set to NSE/BSE if specified in Row" & iline)
                iErrorRow = iErrorRow + 1
            End If
        End If

        If strtocheck(2) <> "" Then
            If strtocheck(2) <> "FO" And strtocheck(2) <> "COM" And strtocheck(2) <> "CASH" And strtocheck(2) <> "SPOT" Then
                theFileUploadForm.lstValidationError.Items.Add("Segment to have values FO/COM/CASH/SPOT if specified in Row" & iline)
                iErrorRow = iErrorRow + 1
            End If
        End If

        ' Only the product field is trimmed before the lookup, and a blank product is allowed.
        If Trim(strtocheck(3)) <> "" Then
            Dim iInstrumentIdPos As String
            iInstrumentIdPos = Array.BinarySearch(ProductList, Trim(strtocheck(3)))
            If iInstrumentIdPos < 0 Then
                theFileUploadForm.lstValidationError.Items.Add("Product Enabled to be " & strProductList & " in Row " & iline)
                iErrorRow = iErrorRow + 1
            End If
        End If

        If iUbound >= 4 Then
            If Trim(strtocheck(4)) <> "" Then
                CheckWidth((Trim(strtocheck(4))), 50, "Remarks", iline, False)

            End If
        End If

        ' The amount is checked only when the row has exactly 6 fields. With 7 or more fields,
        ' field 5 is not checked at all.
        If iUbound = 5 Then
            If Trim(strtocheck(5)) <> "" Then
                If Not IsNumeric(strtocheck(5)) Then
                    theFileUploadForm.lstValidationError.Items.Add("Remarks Text Amount field should have a numeric value in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If
            End If
        End If
        ' iDataRow counts rows that reached the field checks, including rows that raised iErrorRow
        ' along the way. Empty, separator-less and short rows skip this increment.
        iDataRow = iDataRow + 1
ErrorCheck:
        If iErrorRow <> 0 Then
            lValidateErrorCount = lValidateErrorCount + 1
            theFileUploadForm.lstValidationError.Items.Add(strRow)
            theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
        End If

        ' Exit Function stops the normal path from falling into the ErrCode handler below.
        Exit Function

ErrCode:
        MsgBox(Err.Description)
        iErrorRow = iErrorRow + 1
        lValidateErrorCount = lValidateErrorCount + 1

    End Function

    ''' <summary>
    ''' Validates a branch adhoc limit row of exactly 6 fields: branch id, optional exchange,
    ''' segment and product, then the branch limit and the max-to-client value, both of which must
    ''' be numbers.
    ''' </summary>
    Function CheckBranchAdhocLimit(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        Try
            ' An empty row goes straight to ErrorCheck, so it is listed only if iErrorRow was
            ' already nonzero.
            If strRow = "" Then GoTo ErrorCheck

            Dim strtocheck() As String

            strtocheck = Split(strRow, "|")
            Dim iUbound As Integer
            iUbound = UBound(strtocheck)

            ' Unlike the routines above, a row without "|" shows no message box: it is listed and
            ' processing goes on. Its single field then also takes the Else branch below, so the
            ' row ends with two messages and iErrorRow raised by 2.
            If iUbound = 0 Then
                iErrorRow = iErrorRow + 1
                theFileUploadForm.lstValidationError.Items.Add("Seperator has to be '|' in Row " & iline)
            End If

            ' Exactly 6 fields are required, and rows with more or fewer take the Else branch. The
            ' exchange and segment lists here are longer than in the RMS and collateral checks.
            If iUbound = 5 Then
                If strtocheck(0) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("BranchId field blank in Row " & iline)
                    iErrorRow = iErrorRow + 1
                Else
                    CheckWidth((strtocheck(0)), 30, "BranchID", iline, False)
                End If

                If strtocheck(1) <> "" Then
                    If strtocheck(1) <> "NSE" And strtocheck(1) <> "NCX" And strtocheck(1) <> "CDS" And strtocheck(1) <> "BSE" And strtocheck(1) <> "NMCE" And strtocheck(1) <> "MFSS" And strtocheck(1) <> "ICEX" And strtocheck(1) <> "ACE" Then
                        theFileUploadForm.lstValidationError.Items.Add("Exchange to be set to NSE/NCX/CDS/BSE/NMCE/MFSS/ICEX/ACE if specified in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If

                If strtocheck(2) <> "" Then
                    If strtocheck(2) <> "FO" And strtocheck(2) <> "COM" And strtocheck(2) <> "CASH" And strtocheck(2) <> "MF" And strtocheck(2) <> "SPOT" And strtocheck(2) <> "SLBM" Then
                        theFileUploadForm.lstValidationError.Items.Add("Segment to have values FO/COM/CASH/MF/SPOT/SLBM if specified in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If

                If Trim(strtocheck(3)) <> "" Then
                    Dim iInstrumentIdPos As Integer
                    iInstrumentIdPos = Array.BinarySearch(ProductList, Trim(strtocheck(3)))
                    If iInstrumentIdPos < 0 Then
                        theFileUploadForm.lstValidationError.Items.Add("Product Enabled to be " & strProductList & " in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If

                ' IsNumeric fails on a blank value, so both amounts are required. The comparison
                ' below runs only when both are numeric, so a bad value gets one message, not two.
                If Not IsNumeric(strtocheck(4)) Then
                    theFileUploadForm.lstValidationError.Items.Add("Branch Adhoc Limit value has to be numeric in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If

                If Not IsNumeric(strtocheck(5)) Then
                    theFileUploadForm.lstValidationError.Items.Add("Max Branch Adhoc to Client value has to be numeric in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If

                ' CDbl reads the whole value as IsNumeric does, so "1,500" is 1500. With limit
                ' 1000 and client max 1500 the row fails. Equal values pass.
                If IsNumeric(strtocheck(4)) AndAlso IsNumeric(strtocheck(5)) AndAlso CDbl(strtocheck(5)) > CDbl(strtocheck(4)) Then
                    theFileUploadForm.lstValidationError.Items.Add("Max Branch Adhoc to Client value has to be less then Branch Adhoc Limit in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If
            Else
                theFileUploadForm.lstValidationError.Items.Add("No sufficient fields in row " & iline)
                iErrorRow = iErrorRow + 1
            End If

ErrorCheck:
            If iErrorRow <> 0 Then
                lValidateErrorCount = lValidateErrorCount + 1
                theFileUploadForm.lstValidationError.Items.Add(strRow)
                theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
            End If
        Catch ex As Exception
            MsgBox(ex.Message, , "Nest_File_Uploader")
            iErrorRow = iErrorRow + 1
            lValidateErrorCount = lValidateErrorCount + 1
        End Try
    End Function

    ''' <summary>
    ''' Validates a per-client branch adhoc row of exactly 6 fields: branch id of up to 30
    ''' characters, account id of up to 10, optional exchange, segment and product, then a required
    ''' numeric amount. The separator and field-count paths work as in CheckBranchAdhocLimit, with
    ''' every later field shifted one place by the account id.
    ''' </summary>
    Function CheckBranchAdhocClient(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        Try
            If strRow = "" Then GoTo ErrorCheck

            Dim strtocheck() As String

            strtocheck = Split(strRow, "|")
            Dim iUbound As Integer
            iUbound = UBound(strtocheck)

            If iUbound = 0 Then
                iErrorRow = iErrorRow + 1
                theFileUploadForm.lstValidationError.Items.Add("Seperator has to be '|' in Row " & iline)
            End If

            If iUbound = 5 Then
                If strtocheck(0) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("BranchId field blank in Row " & iline)
                    iErrorRow = iErrorRow + 1
                Else
                    CheckWidth((strtocheck(0)), 30, "BranchID", iline, False)
                End If
                If strtocheck(1) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row " & iline)
                    iErrorRow = iErrorRow + 1
                Else
                    CheckWidth((strtocheck(1)), 10, "AccountId", iline, False)
                End If

                If strtocheck(2) <> "" Then
                    If strtocheck(2) <> "NSE" And strtocheck(2) <> "NCX" And strtocheck(2) <> "CDS" And strtocheck(2) <> "BSE" And strtocheck(2) <> "NMCE" And strtocheck(2) <> "MFSS" And strtocheck(2) <> "ICEX" And strtocheck(2) <> "ACE" Then
                        theFileUploadForm.lstValidationError.Items.Add("Exchange to be set to NSE/NCX/CDS/BSE/NMCE/MFSS/ICEX/ACE if specified in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If

                If strtocheck(3) <> "" Then
                    If strtocheck(3) <> "FO" And strtocheck(3) <> "COM" And strtocheck(3) <> "CASH" And strtocheck(3) <> "MF" And strtocheck(3) <> "SPOT" And strtocheck(3) <> "SLBM" Then
                        theFileUploadForm.lstValidationError.Items.Add("Segment to have values FO/COM/CASH/MF/SPOT/SLBM if specified in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If

                If Trim(strtocheck(4)) <> "" Then
                    Dim iInstrumentIdPos As Integer
                    iInstrumentIdPos = Array.BinarySearch(ProductList, Trim(strtocheck(4)))
                    If iInstrumentIdPos < 0 Then
                        theFileUploadForm.lstValidationError.Items.Add("Product Enabled to be " & strProductList & " in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If

                ' A blank amount fails IsNumeric, so the amount is required. It is not compared
                ' with any other limit.
                If Not IsNumeric(strtocheck(5)) Then
                    theFileUploadForm.lstValidationError.Items.Add("Branch Adhoc value has to be numeric in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If
            Else
                theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                iErrorRow = iErrorRow + 1
            End If

ErrorCheck:
            If iErrorRow <> 0 Then
                lValidateErrorCount = lValidateErrorCount + 1
                theFileUploadForm.lstValidationError.Items.Add(strRow)
                theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
            End If
        Catch ex As Exception
            MsgBox(ex.Message, , "Nest_File_Uploader")
            iErrorRow = iErrorRow + 1
            lValidateErrorCount = lValidateErrorCount + 1
        End Try
    End Function

    ''' <summary>
    ''' Validates a max-collateral row of at least 5 fields: branch id, optional NSE/BSE exchange,
    ''' segment and product, a required numeric value in field 4 and an optional numeric field 5. No
    ''' comparison between fields 4 and 5 is made.
    ''' </summary>
    Function CheckMaxCollateralValue(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        Try
            If strRow = "" Then GoTo ErrorCheck

            Dim strtocheck() As String

            strtocheck = Split(strRow, "|")
            Dim iUbound As Integer
            iUbound = UBound(strtocheck)

            ' A row without "|" shows a message box and returns without raising iErrorRow or
            ' lValidateErrorCount, so the caller sees no error for it.
            If iUbound = 0 Then
                MsgBox("Seperator has to be '|'")
                Exit Function
            End If

            If iUbound < 4 Then
                theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                iErrorRow = iErrorRow + 1
                GoTo ErrorCheck
            End If

            ' The branch id is only tested for being empty. It is not trimmed and has no width
            ' check here.
            If strtocheck(0) = "" Then
                theFileUploadForm.lstValidationError.Items.Add("BranchId field blank in Row" & iline)
                iErrorRow = iErrorRow + 1
            Else

            End If
            If strtocheck(1) <> "" Then
                If strtocheck(1) <> "NSE" And strtocheck(1) <> "BSE" Then
                    theFileUploadForm.lstValidationError.Items.Add("Exchange to be set to NSE/BSE if specified in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If
            End If
            If strtocheck(2) <> "" Then
                If strtocheck(2) <> "FO" And strtocheck(2) <> "COM" And strtocheck(2) <> "CASH" And strtocheck(2) <> "SPOT" Then
                    theFileUploadForm.lstValidationError.Items.Add("Segment to have values FO/COM/CASH/SPOT if specified in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If
            End If

            If Trim(strtocheck(3)) <> "" Then
                Dim iInstrumentIdPos As Integer
                iInstrumentIdPos = Array.BinarySearch(ProductList, Trim(strtocheck(3)))
                If iInstrumentIdPos < 0 Then
                    theFileUploadForm.lstValidationError.Items.Add("Product Enabled to be " & strProductList & " in Row " & iline)
                    iErrorRow = iErrorRow + 1
                End If
            End If


            ' A blank field 4 fails IsNumeric, so this value is required on every row that passes
            ' the count check.
            If Not IsNumeric(strtocheck(4)) Then
                theFileUploadForm.lstValidationError.Items.Add("BRANCH_ADHOC_LIMIT field should have a numeric value in Row" & iline)
                iErrorRow = iErrorRow + 1
            End If

            ' Field 5 is checked only for rows of exactly 6 fields and only when not blank. Rows
            ' of 5 fields, and rows of 7 or more, pass without this check.
            If UBound(strtocheck) = 5 Then
                If strtocheck(5) <> "" Then
                    If Not IsNumeric(strtocheck(5)) Then
                        theFileUploadForm.lstValidationError.Items.Add("MAX_BRANCH_ADHOC_TO_CLIENT field should have a numeric value in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
            End If

            ' Counts rows that got past the field-count gate, as CheckRMSRemarks does.
            iDataRow = iDataRow + 1

ErrorCheck:
            If iErrorRow <> 0 Then
                lValidateErrorCount = lValidateErrorCount + 1
                theFileUploadForm.lstValidationError.Items.Add(strRow)
                theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
            End If
        Catch ex As Exception
            ' An exception here only shows its message. Neither iErrorRow nor lValidateErrorCount
            ' changes, and the row is not listed.
            MsgBox(ex.Message)
        End Try
    End Function

End Module
