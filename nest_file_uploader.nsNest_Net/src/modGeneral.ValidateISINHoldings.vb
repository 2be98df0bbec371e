' Validates uploaded holdings and segment-wise haircut rows that are keyed by ISIN. Every problem
' is written to the validation list box on the upload form, and each failing row adds one to
' lValidateErrorCount. The routines that take a single pipe-delimited text line only check fields,
' and raise the counter the caller passes in. The routines that walk DataView rows also resolve
' each ISIN to a scrip code, a token and an MCX token, using the in-memory master tables and
' GetToken, and write those codes back into the row. They mark failing rows with "VALIDATE_ERROR",
' count good rows in om_count, and reuse the previous lookup when consecutive rows repeat an ISIN.
Option Strict Off
Option Explicit On

Imports System.Security.Cryptography.X509Certificates

Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports System.Xml.Serialization
Imports Microsoft.Office.Interop
Imports System.IO.Compression
Imports nest_file_uploader.nsnest_file_uploader
Imports System.Net.Security
Imports ENCDECLib
Imports System.Runtime.InteropServices
Imports nest_file_uploader.nsNest_Net.modWebCall
Imports System.Linq

Partial Module modGeneral

    ''' <summary>
    ''' Checks each row of the supplied view for the segment-wise haircut upload. Columns 0 to 3
    ''' hold ISIN, haircut, segment and flag. Columns 4 to 6 receive the resolved scrip code, token
    ''' and MCX token. Column 8 is the row label used in messages, and column 9 is the original line
    ''' shown under a failing row.
    ''' </summary>
    Public Function CheckHaircutSegmentwiseISIN_Dataset(ByVal dv As DataView)
        Try

            ' Edits are enabled because the loop writes the canonical segment, the resolved codes
            ' and the error marker back into the view's rows.
            dv.AllowEdit = True

            Dim lTxnCnt As Integer

            Dim lSrNo As Integer
            lTxnCnt = File_To_DataTable.Rows.Count

            ' Lets the forms process pending messages before the row loop starts.
            System.Windows.Forms.Application.DoEvents()

            For lSrNo = 0 To dv.Count - 1
                Dim strLine As String
                strLine = dv.Item(lSrNo).Item(8)
                ' The shared counter is reset for each row, so the decision at the end of the loop
                ' reflects only this row's checks.
                iErrorRow = 0
                If dv.Item(lSrNo).Item(0) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("ISIN field blank in Row " & strLine)
                    iErrorRow = iErrorRow + 1
                End If

                If IsNumeric(dv.Item(lSrNo).Item(1)) <> True Then
                    theFileUploadForm.lstValidationError.Items.Add("Haircut field should have a numeric value in Row" & strLine)
                    iErrorRow = iErrorRow + 1
                End If

                ' A segment found as a key in dict is replaced in the row by its mapped value,
                ' before the allowed-value test. An unmapped value is tested exactly as uploaded.
                If dict.ContainsKey(dv.Item(lSrNo).Item(2)) Then
                    dv.Item(lSrNo).Item(2) = dict.Item(dv.Item(lSrNo).Item(2))
                End If

                If dv.Item(lSrNo).Item(2) <> "CASH" And dv.Item(lSrNo).Item(2) <> "CUR" And dv.Item(lSrNo).Item(2) <> "FO" And dv.Item(lSrNo).Item(2) <> "MTF" Then
                    theFileUploadForm.lstValidationError.Items.Add("Segment Account to be set to CASH/CUR/FO/MTF in Row " & strLine)
                    iErrorRow = iErrorRow + 1
                End If

                ' A blank flag is accepted. UCase makes the test ignore case, so "add" and
                ' "Modify" both pass.
                If dv.Item(lSrNo).Item(3) <> "" And UCase(dv.Item(lSrNo).Item(3)) <> "ADD" And UCase(dv.Item(lSrNo).Item(3)) <> "MODIFY" Then
                    theFileUploadForm.lstValidationError.Items.Add("Flag to be set to Add or Modify in Row " & strLine)
                    iErrorRow = iErrorRow + 1
                End If

                'validate ISIN
                Dim strIsin As String
                ' These locals have no initializer, so VB.NET keeps their values from the previous
                ' iteration. That is what lets the Else branch below reuse the last row's lookup
                ' when the ISIN repeats.
                Dim boolISIN2Name As Boolean
                Dim boolISIN2Scrip As Boolean
                Dim boolISIN2MCX As Boolean
                Dim strScripCode As String
                Dim strToken As String
                Dim strTokenMCX As String

                ' On the first row strIsin is Nothing, which compares equal to an empty string. A
                ' blank first ISIN therefore takes the Else branch with every flag False and is
                ' reported as unmatched.
                If strIsin <> Trim(dv.Item(lSrNo).Item(0)) Then
                    strIsin = Trim(dv.Item(lSrNo).Item(0))
                    boolISIN2Name = False
                    boolISIN2Scrip = False
                    boolISIN2MCX = False
                    strScripCode = ""
                    strToken = ""
                    strTokenMCX = ""

                    Dim NameRows() As System.Data.DataRow
                    ' Quotes in the ISIN are doubled so the value stays a single literal inside
                    ' the filter expression. Only the first matching master row is used.
                    NameRows = ISINmasTable1.Select("ISIN='" & Replace(Trim(strIsin), "'", "''") & "'")
                    If NameRows.Length > 0 Then
                        ' The master table's scrip code is preferred. The BSE table is consulted
                        ' only when the master has the ISIN with a blank scrip code.
                        If NameRows(0).Item("Scripcode").ToString <> "" Then
                            strScripCode = NameRows(0).Item("Scripcode").ToString
                            boolISIN2Name = True
                            dv.Item(lSrNo).Item(4) = strScripCode
                        Else
                            Dim ScripRows() As System.Data.DataRow
                            ' The fallback keeps only scrip codes in the bands 500000–599999,
                            ' 700000 up to below 820001, and 900000 upward. The first row that
                            ' qualifies is taken.
                            ScripRows = ISINBSETable.Select("ISIN='" & Replace(Trim(dv.Item(lSrNo).Item(0)), "'", "''") & "' and ((Scripcode>='500000' and Scripcode<'600000') or (Scripcode>='700000' and Scripcode<'820001') or Scripcode>='900000')")
                            If ScripRows.Length > 0 Then
                                strScripCode = ScripRows(0).Item("Scripcode").ToString
                                boolISIN2Name = True
                                dv.Item(lSrNo).Item(4) = strScripCode
                            End If
                        End If

                        ' The token follows the same pattern: master value first, then the
                        ' security table when the master token is blank.
                        If NameRows(0).Item("Token").ToString <> "" Then
                            strToken = NameRows(0).Item("Token").ToString
                            boolISIN2Scrip = True
                            dv.Item(lSrNo).Item(5) = strToken
                        Else
                            Dim ScripRows() As System.Data.DataRow
                            ' The security-table fallback takes only active scrips, and skips
                            ' series BL and IL.
                            ScripRows = SecurityTable.Select("ISIN='" & Replace(Trim(dv.Item(lSrNo).Item(0)), "'", "''") & "' AND ActiveScrip='1' AND Series<>'BL' AND Series<>'IL'")
                            If ScripRows.Length > 0 Then
                                strToken = ScripRows(0).Item("Token").ToString
                                boolISIN2Scrip = True
                                dv.Item(lSrNo).Item(5) = strToken
                            End If
                        End If
                        ' The MCX token comes from GetToken keyed by the trimmed ISIN. An empty
                        ' return means no MCX match. None of these lookups run when the ISIN is
                        ' missing from the master table, so such a row ends with every flag False.
                        strTokenMCX = GetToken("MCXSX-EQ", "", "", "", "", 0, "", "", "", "", "", Trim(strIsin))
                        If strTokenMCX <> "" Then
                            boolISIN2MCX = True
                            dv.Item(lSrNo).Item(6) = strTokenMCX
                        End If
                    End If
                Else
                    ' Same ISIN as the previous row: only the codes that lookup actually found are
                    ' copied, so unresolved columns keep their current content.
                    If boolISIN2Name Then dv.Item(lSrNo).Item(4) = strScripCode
                    If boolISIN2Scrip Then dv.Item(lSrNo).Item(5) = strToken
                    If boolISIN2MCX Then dv.Item(lSrNo).Item(6) = strTokenMCX
                End If

                ' The ISIN passes if any one of the three sources produced a code. It fails only
                ' when all three came back empty.
                If boolISIN2Name = False And boolISIN2Scrip = False And boolISIN2MCX = False Then
                    theFileUploadForm.lstValidationError.Items.Add("ISIN does not match with any of the Contract files " & dv.Item(lSrNo).Item(0))
                    iErrorRow = iErrorRow + 1
                End If

                ' A failing row has its haircut column overwritten with the "VALIDATE_ERROR"
                ' marker, so the failure is carried in the row data itself. Its original line
                ' (column 9) and a separator are then listed under its messages.
                If iErrorRow <> 0 Then
                    dv.Item(lSrNo).Item(1) = "VALIDATE_ERROR"
                    lValidateErrorCount = lValidateErrorCount + 1
                    theFileUploadForm.lstValidationError.Items.Add(dv.Item(lSrNo).Item(9))
                    theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
                Else
                    ' om_count grows only for rows that passed every check.
                    om_count = om_count + 1
                End If
                System.Windows.Forms.Application.DoEvents()
                ' Progress is shown 1-based: after index 0 the box reads "Validate Row Count = 1".
                theMDIform.txt_om_response.Text = "Validate Row Count = " & lSrNo + 1
            Next

        Catch ex As Exception
            ' Any exception ends the loop at the current row. Later rows are neither validated nor
            ' counted, and only the message is shown.
            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Validates one pipe-delimited holdings line of 5 or 6 fields: AccountId, ISIN, Quantity, Is
    ''' Collateral, EvaluationMethod, and an optional Holding Update Qty. iErrorRow is ByRef and
    ''' never reset here. Errors add to the caller's count, and a non-zero value on entry gets the
    ''' row reported even when every field passes.
    ''' </summary>
    Public Function CheckISINHoldings(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        On Error GoTo ErrHandler

        ' A blank line skips the field checks but still reaches the reporting step with whatever
        ' count the caller passed in.
        If strRow <> "" Then
            Dim StrFlds() As String
            StrFlds = Split(strRow, "|")
            ' A line with no "|" splits into one element (UBound 0). It triggers a message box and
            ' an early exit, without raising iErrorRow or lValidateErrorCount.
            If UBound(StrFlds) = 0 Then
                MsgBox("Seperator has to be '|'")
                Exit Function
            End If

            ' UBound 4 or 5 means 5 or 6 fields. For example, "A1|ISIN|10|1|0" has UBound 4 and is
            ' checked, while a 7-field line is rejected as insufficient.
            If UBound(StrFlds) >= 4 And UBound(StrFlds) <= 5 Then

                If StrFlds(0) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If

                If StrFlds(1) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("ISIN field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else
                    ' The width result is not added to iErrorRow here, because the call is made as
                    ' a statement.
                    CheckWidth(StrFlds(1) & "", 20, "ISIN", iline, False)
                End If

                If StrFlds(2) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Quantity field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If

                ' Val parses the leading number, and the Double is compared numerically with "0"
                ' and "1" under Option Strict Off. So "1.0" passes this check, while the
                ' EvaluationMethod check below needs the exact text "0" or "1".
                If Val(StrFlds(3)) <> "0" And Val(StrFlds(3)) <> "1" Then
                    theFileUploadForm.lstValidationError.Items.Add("Is Collateral is not set to 1 or 0 in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If

                If StrFlds(4) <> "0" And StrFlds(4) <> "1" Then
                    theFileUploadForm.lstValidationError.Items.Add("EvaluationMethod is not set to 1 or 0 in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If


                ' The sixth field is checked only when the line actually has it.
                If UBound(StrFlds) = 5 Then

                    If IsNumeric(StrFlds(5)) <> True Then
                        theFileUploadForm.lstValidationError.Items.Add("Holding Update Qty field should have a numeric value in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If

            Else
                theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                iErrorRow = iErrorRow + 1
            End If

        End If

        ' A row adds exactly one to lValidateErrorCount, however many field messages it produced.
        If iErrorRow <> 0 Then
            lValidateErrorCount = lValidateErrorCount + 1
            theFileUploadForm.lstValidationError.Items.Add(strRow)
            theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
        End If

        Exit Function

' A runtime error shows its description, and the function returns without counting or listing the
' row.
ErrHandler:
        MsgBox(Err.Description)

    End Function

    ''' <summary>
    ''' Dataset form of the holdings check, run over File_To_DataTable. Columns 0 to 7 hold
    ''' AccountId, ISIN, Quantity, Is Collateral, EvaluationMethod, Holding Update Qty and two
    ''' product fields. Columns 10 to 12 receive scrip code, token and MCX token. Column 14 labels
    ''' the row and column 15 holds its original line.
    ''' </summary>
    Public Function CheckISINHoldings_Dataset()
        Try

            Dim lTxnCnt As Integer

            Dim lSrNo As Integer
            Dim NameRows() As System.Data.DataRow
            Dim ScripRows() As System.Data.DataRow

            Dim boolISIN2Name As Boolean

            Dim strIsin As String
            Dim strTokenMCXCM As String
            Dim strScripCode As String
            Dim strToken As String
            Dim strTokenMCX As String

            ' The cache variables are declared outside the loop and start empty. They carry the
            ' last looked-up ISIN and its codes from row to row.
            strIsin = ""
            strTokenMCXCM = ""
            strScripCode = ""
            strToken = ""
            strTokenMCX = ""

            Dim dv As DataView

            ' Rows are visited in the view's sort order on Column1, not file order. That is why
            ' messages use the label in column 14 rather than the loop index.
            dv = New DataView(File_To_DataTable, "", "Column1", DataViewRowState.CurrentRows)
            dv.AllowEdit = True

            lTxnCnt = File_To_DataTable.Rows.Count

            For lSrNo = 0 To dv.Count - 1
                Dim strLine As String
                strLine = dv.Item(lSrNo).Item(14)
                iErrorRow = 0
                If dv.Item(lSrNo).Item(0) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row" & strLine)
                    iErrorRow = iErrorRow + 1
                End If

                If dv.Item(lSrNo).Item(1) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("ISIN field blank in Row" & strLine)
                    iErrorRow = iErrorRow + 1
                Else
                    CheckWidth(dv.Item(lSrNo).Item(1) & "", 20, "ISIN", dv.Item(lSrNo).Item(14), False)
                End If

                If dv.Item(lSrNo).Item(2) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Quantity field blank in Row" & strLine)
                    iErrorRow = iErrorRow + 1
                End If

                If Val(dv.Item(lSrNo).Item(3)) <> "0" And Val(dv.Item(lSrNo).Item(3)) <> "1" Then
                    theFileUploadForm.lstValidationError.Items.Add("Is Collateral is not set to 1 or 0 in Row" & strLine)
                    iErrorRow = iErrorRow + 1
                End If

                ' EvaluationMethod must be the exact text "0", "1" or "2".
                If dv.Item(lSrNo).Item(4) <> "0" And dv.Item(lSrNo).Item(4) <> "1" And dv.Item(lSrNo).Item(4) <> "2" Then
                    theFileUploadForm.lstValidationError.Items.Add("EvaluationMethod is not set to 0/1/2 (0–CP,1-LTP,2-WC) in Row" & strLine)
                    iErrorRow = iErrorRow + 1
                End If


                ' The DBNull test comes first so that an absent Holding Update Qty is skipped, not
                ' compared. A null or blank value needs no numeric check.
                If dv.Item(lSrNo).Item(5) Is System.DBNull.Value = False Then
                    If dv.Item(lSrNo).Item(5) <> "" Then
                        If IsNumeric(dv.Item(lSrNo).Item(5)) <> True Then
                            theFileUploadForm.lstValidationError.Items.Add("Holding Update Qty field should have a numeric value in Row" & strLine)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If

                If Trim(dv.Item(lSrNo).Item(6)) <> "" Then
                    ' BinarySearch requires ProductList to be sorted in the default comparer's
                    ' order. A negative result means the trimmed product is not in the list.
                    Dim lResult As Integer = Array.BinarySearch(ProductList, Trim(dv.Item(lSrNo).Item(6)))

                    If lResult < 0 Then
                        theFileUploadForm.lstValidationError.Items.Add("Product Enabled to be " & strProductList & " in Row " & strLine)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
                If Trim(dv.Item(lSrNo).Item(7)) <> "" Then
                    Dim lResult As Integer = Array.BinarySearch(ProductList, Trim(dv.Item(lSrNo).Item(7)))

                    If lResult < 0 Then
                        theFileUploadForm.lstValidationError.Items.Add("Product Enabled to be " & strProductList & " in Row " & strLine)
                        iErrorRow = iErrorRow + 1
                    End If
                End If

                ' The ISIN lookup runs only for rows with no field errors. strIsin therefore
                ' tracks the last ISIN that was looked up, which need not be the previous row's.
                If iErrorRow = 0 Then

                    ' The cache key is the untrimmed ISIN text, while the lookups use the trimmed
                    ' value. Only consecutive rows with identical text reuse the cache.
                    If strIsin <> dv.Item(lSrNo).Item(1) Then

                        boolISIN2Name = False
                        strScripCode = ""
                        strToken = ""
                        strTokenMCX = ""
                        strIsin = dv.Item(lSrNo).Item(1)
                        ' The cached codes are cleared before the new lookup. strTokenMCXCM is
                        ' refilled from the master row before it is read.
                        NameRows = ISINmasTable1.Select("ISIN='" & Replace(Trim(dv.Item(lSrNo).Item(1)), "'", "''") & "'")
                        If NameRows.Length > 0 Then

                            strScripCode = NameRows(0).Item("Scripcode").ToString
                            strToken = NameRows(0).Item("Token").ToString
                            strTokenMCXCM = NameRows(0).Item("Token_MCXSX_CM").ToString

                            dv.Item(lSrNo).Item(10) = NameRows(0).Item("Scripcode").ToString
                            dv.Item(lSrNo).Item(11) = NameRows(0).Item("Token").ToString
                            dv.Item(lSrNo).Item(12) = NameRows(0).Item("Token_MCXSX_CM").ToString
                            ' Finding the ISIN in the master table is enough to make the row
                            ' valid, even if all three code columns are blank there.
                            boolISIN2Name = True

                            If Trim(NameRows(0).Item("Scripcode").ToString) = "" Then
                                ' Same BSE scrip-code bands as the haircut routine. Used only when
                                ' the master scrip code is blank after trimming.
                                ScripRows = ISINBSETable.Select("ISIN='" & Replace(Trim(dv.Item(lSrNo).Item(1)), "'", "''") & "' and ((Scripcode>='500000' and Scripcode<'600000') or (Scripcode>='700000' and Scripcode<'820001') or Scripcode>='900000')")
                                If ScripRows.Length > 0 Then
                                    strScripCode = ScripRows(0).Item("Scripcode").ToString
                                    dv.Item(lSrNo).Item(10) = ScripRows(0).Item("Scripcode").ToString
                                    boolISIN2Name = True
                                End If
                            End If

                            If NameRows(0).Item("Token").ToString = "" Then
                                ScripRows = SecurityTable.Select("ISIN='" & Replace(Trim(dv.Item(lSrNo).Item(1)), "'", "''") & "' AND ActiveScrip='1' AND Series<>'BL' AND Series<>'IL'")
                                If ScripRows.Length > 0 Then
                                    strToken = ScripRows(0).Item("Token").ToString
                                    dv.Item(lSrNo).Item(11) = ScripRows(0).Item("Token").ToString
                                    boolISIN2Name = True
                                End If
                            End If

                            ' GetToken is consulted only when the master row has no MCX token.
                            If NameRows(0).Item("Token_MCXSX_CM").ToString = "" Then
                                strTokenMCXCM = GetToken("MCXSX-EQ", "", "", "", "", 0, "", "", "", "", "", Trim(dv.Item(lSrNo).Item(1)))
                            End If
                            If strTokenMCXCM <> "" Then
                                ' Only a non-empty MCX token reaches the cache. Otherwise
                                ' strTokenMCX stays empty, and repeated rows receive an empty
                                ' column 12.
                                strTokenMCX = strTokenMCXCM
                                dv.Item(lSrNo).Item(12) = strTokenMCXCM
                                boolISIN2Name = True
                            End If

                        End If


                        If boolISIN2Name Then
                            om_count = om_count + 1
                        End If

                        ' An ISIN absent from the master table fails, because none of the
                        ' fallbacks run without a master row.
                        If boolISIN2Name = False Then
                            theFileUploadForm.lstValidationError.Items.Add("ISIN " & Trim(dv.Item(lSrNo).Item(1)) & " doesn't exist. Row No. " & strLine)
                            iErrorRow = iErrorRow + 1

                        End If
                    ElseIf boolISIN2Name = False Then
                        ' A repeated ISIN whose earlier lookup failed is reported again, without a
                        ' new lookup.
                        theFileUploadForm.lstValidationError.Items.Add("ISIN " & Trim(dv.Item(lSrNo).Item(1)) & " doesn't exist. Row No. " & strLine)
                        iErrorRow = iErrorRow + 1

                    Else
                        ' A repeated ISIN that resolved earlier gets the cached codes, and counts
                        ' as a good row.
                        dv.Item(lSrNo).Item(10) = strScripCode
                        dv.Item(lSrNo).Item(11) = strToken
                        dv.Item(lSrNo).Item(12) = strTokenMCX

                        om_count = om_count + 1
                    End If
                End If

                If iErrorRow <> 0 Then
                    ' A failing row is marked by overwriting its AccountId (column 0) with
                    ' "VALIDATE_ERROR".
                    dv.Item(lSrNo).Item(0) = "VALIDATE_ERROR"
                    lValidateErrorCount = lValidateErrorCount + 1
                    theFileUploadForm.lstValidationError.Items.Add(dv.Item(lSrNo).Item(15))
                    theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
                End If
                System.Windows.Forms.Application.DoEvents()

                Dim strRowCount As String

                strRowCount = lSrNo + 1

                ' Invoke runs ResponseCount on the thread that owns theMDIform and waits for it to
                ' finish. After the third row the text reads "Validate Row Count = 3".
                theMDIform.Invoke(New MDIForm.ResponsecountDelegate(AddressOf theMDIform.ResponseCount), "Validate Row Count = " & strRowCount)
            Next

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Variant for T1 holdings lines of 3 to 8 fields. Only AccountId, ISIN and Quantity are
    ''' mandatory. Each later field is checked only when the line has it and it is non-blank.
    ''' iErrorRow accumulates into the caller's count, as in CheckISINHoldings.
    ''' </summary>
    Public Function CheckISINT1Holdings(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        On Error GoTo ErrHandler

        If strRow <> "" Then
            Dim StrFlds() As String
            StrFlds = Split(strRow, "|")
            If UBound(StrFlds) = 0 Then
                MsgBox("Seperator has to be '|'")
                Exit Function
            End If

            ' UBound 2 to 7 allows 3 to 8 fields, so "ACC|ISIN|100" is accepted with only the
            ' mandatory fields.
            If UBound(StrFlds) >= 2 And UBound(StrFlds) <= 7 Then

                If StrFlds(0) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If

                If StrFlds(1) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("ISIN field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else
                    CheckWidth(StrFlds(1) & "", 20, "ISIN", iline, False)
                End If

                If StrFlds(2) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Quantity field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If

                If UBound(StrFlds) >= 3 Then
                    If StrFlds(3) <> "" Then
                        ' Is Collateral uses Val, so "1.0" counts as 1 here.
                        If Val(StrFlds(3)) <> "0" And Val(StrFlds(3)) <> "1" Then
                            theFileUploadForm.lstValidationError.Items.Add("Is Collateral is not set to 1 or 0 in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If

                If UBound(StrFlds) >= 4 Then
                    If StrFlds(4) <> "" Then
                        ' EvaluationMethod, when present, must be the exact text "0", "1" or "2".
                        If StrFlds(4) <> "0" And StrFlds(4) <> "1" And StrFlds(4) <> "2" Then
                            theFileUploadForm.lstValidationError.Items.Add("EvaluationMethod is not set to 0/1/2 (0–CP,1-LTP,2-WC) in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If

                If UBound(StrFlds) >= 5 Then
                    If StrFlds(5) <> "" Then
                        If IsNumeric(StrFlds(5)) <> True Then
                            theFileUploadForm.lstValidationError.Items.Add("Quantity field should have a numeric value in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        Else
                            ' The collateral quantity is compared numerically with the holdings
                            ' quantity, and equal values pass. Quantity 100 with collateral 150
                            ' fails; 100 with 100 passes.
                            If Val(StrFlds(5)) > Val(StrFlds(2)) Then
                                theFileUploadForm.lstValidationError.Items.Add("Collateral qty has to be less than Holdings qty in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If
                End If

                If UBound(StrFlds) >= 6 Then
                    If StrFlds(6) <> "" Then
                        ' Haircut, when present, must be numeric.
                        If IsNumeric(StrFlds(6)) <> True Then
                            theFileUploadForm.lstValidationError.Items.Add("Haircut field should have a numeric value in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If


                If UBound(StrFlds) >= 7 Then
                    If StrFlds(7) <> "" Then
                        ' Closing price, when present, must be numeric.
                        If IsNumeric(StrFlds(7)) <> True Then
                            theFileUploadForm.lstValidationError.Items.Add("Closing Price field should have a numeric value in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If

            Else
                theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                iErrorRow = iErrorRow + 1
            End If

        End If

        ' A failing line adds one to lValidateErrorCount and is echoed below its messages with a
        ' separator.
        If iErrorRow <> 0 Then
            lValidateErrorCount = lValidateErrorCount + 1
            theFileUploadForm.lstValidationError.Items.Add(strRow)
            theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
        End If

        Exit Function

' A runtime error shows its description and returns, leaving the row unreported.
ErrHandler:
        MsgBox(Err.Description)

    End Function
End Module
