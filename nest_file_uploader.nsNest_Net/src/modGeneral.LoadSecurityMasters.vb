' Loads exchange security masters from text files in sAppPath into shared DataTables, and
' validates single rows of user-uploaded files. nnfsecurity fills SecurityTable and records each
' NSE token against its ISIN in ISINmasTable1. When the MCX-SX equity box is checked, it then
' rebuilds the MCX-SX dataset and calls MCXSX_EQ_ScripMaster, which adds Token_MCXSX_CM to the
' same ISIN rows. CollateralMultiplier looks tokens up in SecurityTable, so it needs nnfsecurity
' to have run first. The Check functions each validate one line, add messages to
' lstValidationError and raise the ByRef iErrorRow and the shared lValidateErrorCount. Errors are
' shown with MsgBox and are not rethrown.
Option Strict Off
Option Explicit On
Imports OmneStreamEngine
Imports Microsoft.Win32
Imports System.Data.OleDb
Imports System.IO
Imports System.Data
Imports System.Data.SqlClient

Partial Module modGeneral


    '#####################################################
    Public Function nnfsecurity()
        ' The reader is declared outside Try so that Finally can close it on every exit, including
        ' the Exit Function calls inside Try.
        Dim sr As StreamReader = Nothing

        Try

            ' With boolcontract_size set, a False result from compare_the_file_size ends the
            ' function before any table or boolSecurity is touched.
            If (boolcontract_size = True) Then
                If (compare_the_file_size("nnf_security.dat") = False) Then
                    Exit Function
                End If
            End If

            Dim strRow As String
            Dim j, k As Integer
            j = 0
            ' This runs before the file-existence check, so it happens even when the file is then
            ' reported missing.
            CreateSecuritytable()

            If (System.IO.File.Exists(sAppPath & "nnf_security.dat") = True) Then
                Call WriteLog("Uploading the nnf_security.dat File dated " & Format(System.IO.File.GetLastWriteTime(sAppPath & "nnf_security.dat"), "dd-MM-yyyy hh:mm:ss tt"), "")
                sr = System.IO.File.OpenText(sAppPath & "nnf_security.dat")
            Else
                MsgBox("nnf_security.dat File does not exists")
                Exit Function
            End If

            ' The first line is read and discarded as a header, and the second read gives the
            ' first data row. An empty or header-only file skips the loop.
            strRow = sr.ReadLine
            strRow = sr.ReadLine()

            Dim strRec() As String

            Do Until strRow Is Nothing

                ' Fields 0 to 18 are read without a length check. A shorter line raises an index
                ' error, and the outer Catch ends the load at that row.
                strRec = Split(strRow, "|")

                Dim rowSecurity As DataRow
                Dim ActiveScrip As String
                rowSecurity = SecurityTable.NewRow()
                ' ActiveScrip is a String, so the implicit conversion stores the text "0" or "1".
                ActiveScrip = 0
                rowSecurity.Item("Token") = strRec(0)
                rowSecurity.Item("Symbol") = strRec(1)
                rowSecurity.Item("Series") = strRec(2)

                ' With Option Strict Off, the field text is converted to a number for these
                ' comparisons. Non-numeric text raises an exception, and the outer Catch then ends
                ' the whole load at that row with its message and boolSecurity left unset.
                If Trim(strRec(8)) = 1 Or Trim(strRec(12)) = 1 Or Trim(strRec(16)) = 1 Then
                    ActiveScrip = 1
                Else
                    ' This branch is reached only when fields 8, 12 and 16 are all not 1. Example:
                    ' a BL row with field 10 = "1" and field 8 = "0" becomes active. Because And
                    ' does not short-circuit, field 10 is converted for every row.
                    If strRec(2) = "BL" And Trim(strRec(10)) = 1 Then
                        ActiveScrip = 1
                    ElseIf Trim(strRec(15)) = 6 And Trim(strRec(16)) = 1 Then
                        ActiveScrip = 1
                    ElseIf Trim(strRec(17)) = 6 And Trim(strRec(18)) = 1 Then
                        ActiveScrip = 1
                    End If

                End If

                rowSecurity.Item("ActiveScrip") = ActiveScrip

                ' ISIN is the optional field 53. Shorter lines and blank values leave the column
                ' unset.
                If UBound(strRec) >= 53 Then
                    If Not Trim(strRec(53)) = "" Then
                        rowSecurity.Item("ISIN") = strRec(53)
                    End If
                End If

                ' The security row is added before the ISIN merge, so it is kept whatever the
                ' merge does.
                SecurityTable.Rows.Add(rowSecurity)

                ' AndAlso keeps strRec(53) from being read on lines with 53 or fewer fields.
                If UBound(strRec) >= 53 AndAlso Not Trim(strRec(53)) = "" Then
                    Dim ISINActiveScrip As String
                    ' This repeats the activity test without the BL rule. BL and IL series are
                    ' excluded from the ISIN table below in any case.
                    ISINActiveScrip = 0
                    If Trim(strRec(8)) = 1 Or Trim(strRec(12)) = 1 Or Trim(strRec(16)) = 1 Then
                        ISINActiveScrip = 1
                    Else
                        If Trim(strRec(15)) = 6 And Trim(strRec(16)) = 1 Then
                            ISINActiveScrip = 1
                        ElseIf Trim(strRec(17)) = 6 And Trim(strRec(18)) = 1 Then
                            ISINActiveScrip = 1
                        End If
                    End If

                    If ISINActiveScrip = 1 Then

                        Dim ISINView As DataView
                        ' The view filters ISINmasTable1 to current rows whose ISIN equals the
                        ' trimmed field 53.
                        ISINView = New DataView(ISINmasTable1, "ISIN='" & Trim(strRec(53)) & "'", "", DataViewRowState.CurrentRows)
                        ISINView.AllowEdit = True

                        ' If the ISIN already exists, only the first match gets this token, so a
                        ' later active row with the same ISIN replaces an earlier token. Otherwise
                        ' a new row is added holding only Token and ISIN.
                        If ISINView.Count > 0 Then
                            If strRec(2) <> "IL" And strRec(2) <> "BL" Then
                                ISINView.Item(0).Item("Token") = strRec(0)
                            End If
                        Else
                            If strRec(2) <> "IL" And strRec(2) <> "BL" Then
                                Dim row1 As DataRow
                                row1 = ISINmasTable1.NewRow()
                                row1.Item("Token") = strRec(0)
                                row1.Item("ISIN") = strRec(53)
                                ISINmasTable1.Rows.Add(row1)
                            End If
                        End If
                    End If
                End If
                strRow = sr.ReadLine
            Loop

            ' This commits all added rows at once, so they are left Unchanged rather than Added.
            SecurityTable.AcceptChanges()
            ' The flag is set only after the whole file has been read. An exception leaves it as
            ' it was.
            boolSecurity = True
            Call WriteLog("nnf_Security.dat File Uploaded", "")

            ' A new, empty dataset and table replace any previous MCX-SX data before
            ' MCXSX_EQ_ScripMaster refills them.
            If theMDIform.chkMCXSXEQ.Checked = True Then

                If Not custDS_MCXSX_CM Is Nothing Then
                    custDS_MCXSX_CM = Nothing
                End If

                custDS_MCXSX_CM = New DataSet("mcxsxeqScripMaster")
                SecurityTable_MCXSX_CM = custDS_MCXSX_CM.Tables.Add("mcxsxeq_ScripMaster")

                ' This runs after the NSE tokens are in ISINmasTable1, so matching ISIN rows gain
                ' Token_MCXSX_CM alongside their NSE Token.
                Call MCXSX_EQ_ScripMaster()

            End If

        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            If Not sr Is Nothing Then sr.Close()
        End Try

    End Function
    '##########################################################
    Public Function bse_scrip()
        Dim sr As StreamReader = Nothing

        Try
            Dim strRow As String
            Dim strRec() As String
            Dim j, k As Integer

            j = 0

            If (boolcontract_size = True) Then
                If (compare_the_file_size("SCRIP.TXT") = False) Then
                    Exit Function
                End If
            End If

            If (System.IO.File.Exists(sAppPath & "SCRIP.TXT") = True) Then
                Call WriteLog("Uploading the SCRIP.TXT File dated " & Format(System.IO.File.GetLastWriteTime(sAppPath & "SCRIP.TXT"), "dd-MM-yyyy hh:mm:ss tt"), "")
                sr = System.IO.File.OpenText(sAppPath & "SCRIP.TXT")
            Else
                MsgBox("SCRIP.TXT File does not exists")
                Exit Function
            End If

            ' Unlike nnfsecurity, no header line is skipped, so the first line is stored too.
            strRow = sr.ReadLine

            Do Until strRow Is Nothing

                ' Field 0 is the scrip code and field 17 is the ISIN. A line with fewer than 18
                ' fields jumps to Catch, which leaves the rows added so far uncommitted.
                strRec = Split(strRow, "|")
                Dim row As DataRow
                row = ISINBSETable.NewRow()
                row.Item("Scripcode") = strRec(0)
                row.Item("ISIN") = strRec(17)
                ISINBSETable.Rows.Add(row)
                strRow = sr.ReadLine
            Loop

            ' No loaded flag is set here; only the log records success.
            ISINBSETable.AcceptChanges()


            Call WriteLog("SCRIP.TXT File Uploaded", "")
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            If Not sr Is Nothing Then sr.Close()
        End Try

    End Function
    '#############################################################################################
    Public Function MCXSX_EQ_ScripMaster()
        Dim sr As StreamReader = Nothing

        Try
            Dim Strow As String
            Dim j, k As Integer
            Dim exstr() As String
            Dim isinstr() As String
            j = 0
            ' As in nnfsecurity, this table setup runs before the file-existence check.
            Create_MCXSX_EQ_Securitytable()
            If (System.IO.File.Exists(sAppPath & "MCX-SX-EQ_Scrips.bcp") = True) Then
                Call WriteLog("Uploading the MCX-SX-EQ_Scrips.bcp File dated " & Format(System.IO.File.GetLastWriteTime(sAppPath & "MCX-SX-EQ_Scrips.bcp"), "dd-MM-yyyy hh:mm:ss tt"), "")
                sr = System.IO.File.OpenText(sAppPath & "MCX-SX-EQ_Scrips.bcp")
            Else
                MsgBox("MCX-SX-EQ_SCRIP.bcp File does not exists")
                Exit Function
            End If
            ' No header is skipped, and a first line that fails the filter below is simply
            ' ignored.
            Strow = sr.ReadLine

            Do Until Strow Is Nothing
                ' Plain comma Split does no quote handling, so a quoted field containing a comma
                ' shifts every later index.
                exstr = Split(Strow, ",")

                ' Fields 38 and 53 are read on every line, so a line with 53 or fewer fields
                ' throws. Only rows with field 38 "N" and field 53 "EQUITY" are kept.
                If Trim(exstr(38)) = "N" And Trim(exstr(53)) = "EQUITY" Then

                    Dim rowsec As DataRow
                    rowsec = SecurityTable_MCXSX_CM.NewRow
                    rowsec("Token") = Trim(exstr(5))
                    rowsec("Symbol") = Trim(exstr(6))
                    rowsec("Series") = Trim(exstr(7))
                    ' Given the filter above, this always stores "N".
                    rowsec("ActiveScrip") = Trim(exstr(38))
                    rowsec("LotSize") = Trim(exstr(20))

                    ' Field 93 is read without a length check on every kept row.
                    If Not Trim(exstr(93)) = "" Then

                        rowsec("ISIN") = Trim(exstr(93))
                    End If

                    SecurityTable_MCXSX_CM.Rows.Add(rowsec)

                    ' Rows with a blank ISIN and IL or BL series stay in the scrip table but are
                    ' not merged into the ISIN table.
                    If Not Trim(exstr(93)) = "" And Trim(exstr(7)) <> "IL" And Trim(exstr(7)) <> "BL" Then

                        Dim ISINView As DataView
                        ISINView = New DataView(ISINmasTable1, "ISIN='" & Trim(exstr(93)) & "'", "", DataViewRowState.CurrentRows)
                        ISINView.AllowEdit = True

                        If ISINView.Count > 0 Then
                            ' Only Token_MCXSX_CM is set here, so the NSE Token on that row is
                            ' untouched. New rows carry only the MCX-SX token and the ISIN.
                            ISINView.Item(0).Item("Token_MCXSX_CM") = Trim(exstr(5))
                        Else
                            Dim row1 As DataRow
                            row1 = ISINmasTable1.NewRow()
                            row1.Item("Token_MCXSX_CM") = Trim(exstr(5))
                            row1.Item("ISIN") = Trim(exstr(93))
                            ISINmasTable1.Rows.Add(row1)
                        End If

                    End If
                End If

                Strow = sr.ReadLine
            Loop

            SecurityTable_MCXSX_CM.AcceptChanges()
            ' This flag is set only after a full read without exceptions.
            boolMCXSX_EQScrip = True
            Call WriteLog("MCX-SX-EQ_SCRIP.csv File Uploaded", "")
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            If Not sr Is Nothing Then sr.Close()
        End Try

    End Function

    Public Function CollateralMultiplier()

        Try

            Dim strRecs() As String

            ' The haircut dataset is replaced only when the file exists, so a missing file keeps
            ' the previous haircut data.
            If (System.IO.File.Exists(sAppPath & "CollateralMultiplier.txt") = True) Then

                If Not HaircutDS Is Nothing Then
                    HaircutDS = Nothing
                End If

                HaircutDS = New DataSet("CollateralHaircut")
                HaircutTable = HaircutDS.Tables.Add("Hair_cut")

                ' HaircutGenerated is run on the fresh table before any rows are added.
                Call HaircutGenerated()
                Dim rows() As DataRow
                Dim token_no As String
                Dim rows1 As Data.DataRow
                ' TextFieldParser splits on '|' and by default honours quoted fields. Using
                ' disposes it even when an exception reaches the Catch.
                Using MyReader As New Microsoft.VisualBasic.FileIO.TextFieldParser(sAppPath & "CollateralMultiplier.txt")
                    MyReader.SetDelimiters("|")
                    While Not MyReader.EndOfData

                        strRecs = MyReader.ReadFields()
                        ' Rows with a blank haircut are skipped. A row with fewer than three
                        ' fields goes to Catch, which leaves the table partly filled.
                        If Trim(strRecs(2)) <> "" Then
                            ' Symbol and series are matched in SecurityTable, so nnfsecurity must
                            ' have loaded it. Unmatched rows are dropped. Example: "ABC|EQ|1.5"
                            ' adds the token of the first ABC EQ row with Haircut "1.5".
                            rows = SecurityTable.Select("Symbol='" & Trim(strRecs(0)) & "' AND Series='" & Trim(strRecs(1)) & "'")
                            If (rows.Length > 0) Then
                                token_no = SecurityTable.Select("Symbol='" & Trim(strRecs(0)) & "' AND Series='" & Trim(strRecs(1)) & "'")(0)("Token").ToString
                                rows1 = HaircutTable.NewRow()
                                rows1.Item("Token") = token_no
                                rows1.Item("Haircut") = strRecs(2)
                                HaircutTable.Rows.Add(rows1)
                            End If
                        End If
                    End While

                End Using

            Else
                MsgBox("CollateralMultiplier.txt File does not exists")
                Exit Function
            End If


        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Function


    Public Function CheckCollateralCap(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        ' Any runtime error jumps to Errorhandler, which counts the row but does not list it in
        ' lstValidationError.
        On Error GoTo Errorhandler
        Dim actionmessage1 As String
        Dim strRecs() As String

        Dim objCRqCb As New CRqCb
        ' A blank or whitespace-only line skips every check but still reaches the iErrorRow test
        ' below.
        If (Trim(strRow) <> "") Then

            strRecs = Split(strRow, "|")

            ' A row with no '|' shows a message box, is counted in lValidateErrorCount and returns
            ' before the logging below, so it never reaches the error list.
            If (UBound(strRecs) = 0) Then
                MsgBox("Seperator has to be '|'")
                iErrorRow = iErrorRow + 1
                lValidateErrorCount = lValidateErrorCount + 1
                Exit Function
            End If

            ' Expected fields: 0 is the BSE scrip code, 1 and 2 are the NSE symbol and series, 3
            ' is the cap quantity, and 4 and 5 are an optional MCX-SX symbol and series.
            If (UBound(strRecs) >= 3) Then

                If Not IsNumeric(strRecs(0)) Then
                    theFileUploadForm.lstValidationError.Items.Add("BSE Scripcode to be Numeric in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If
                ' Only a symbol with a blank series is flagged; a series without a symbol passes.
                If Not Trim(strRecs(1)) = "" And Trim(strRecs(2)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("NSE Series field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If


                If strRecs(1) <> "" Then
                    ' Widths are checked through CheckWidth: 10 for the symbol and 2 for the
                    ' series.
                    actionmessage1 = CheckWidth(strRecs(1), 10, "NSE Symbol", iline, False)
                End If
                If strRecs(2) <> "" Then
                    actionmessage1 = CheckWidth(strRecs(2), 2, "NSE Series", iline, False)
                End If

                If Not IsNumeric(strRecs(3)) Then
                    theFileUploadForm.lstValidationError.Items.Add("Collateral Cap Quantity to be Numeric in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If

                If (UBound(strRecs) >= 4) Then
                    ' A line with exactly five fields is padded so strRecs(5) exists. Trim of the
                    ' added Nothing element gives an empty string.
                    If UBound(strRecs) = 4 Then ReDim Preserve strRecs(5)

                    ' And binds tighter than Or, so the error fires when exactly one of the pair
                    ' is blank. Example: "X|" flags a row, while both blank or both filled pass.
                    If Not Trim(strRecs(4)) = "" And Trim(strRecs(5)) = "" Or Trim(strRecs(4)) = "" And Not Trim(strRecs(5)) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("MCXSX-EQ Symbol\Series field blank in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If

                End If

            Else
                theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                iErrorRow = iErrorRow + 1
            End If

        End If
        ' iErrorRow is ByRef and tested as a whole, so a nonzero value passed in also lists this
        ' row and counts it again.
        If (iErrorRow <> 0) Then
            lValidateErrorCount = lValidateErrorCount + 1
            theFileUploadForm.lstValidationError.Items.Add((strRow))
            theFileUploadForm.lstValidationError.Items.Add(("------------------------------------------"))
        End If

        Exit Function
Errorhandler:
        ' Unlike the Try-based checks, the offending row text is not listed here.
        MsgBox(Err.Description)
        iErrorRow = iErrorRow + 1
        lValidateErrorCount = lValidateErrorCount + 1
    End Function
    '###############################################################################################
    Public Function CheckResearchFileUpload(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)

        Try
            Dim strRecs() As String
            Dim objCRqCb As New CRqCb

            ' The row is not trimmed here, so a whitespace-only line is split and fails the
            ' separator test.
            If (strRow <> "") Then

                strRecs = Split(strRow, "|")

                If (UBound(strRecs) = 0) Then
                    MsgBox("Seperator has to be '|'")
                    iErrorRow = iErrorRow + 1
                    lValidateErrorCount = lValidateErrorCount + 1
                    Exit Function
                End If

                ' Exactly five fields are required: date, ISIN, subject, description and report
                ' type. Any other count gives the insufficient-fields message.
                If UBound(strRecs) = 4 Then

                    ' IsDate parses with the current culture settings.
                    If (Not IsDate(strRecs(0))) Then
                        theFileUploadForm.lstValidationError.Items.Add("Check the Date format in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If

                    If Trim(strRecs(1)) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("ISIN field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                        ' The ISIN must be at most 20 characters, as checked by CheckWidth.
                        CheckWidth(strRecs(1), 20, "ISIN", iline, False)
                    End If

                    If Trim(strRecs(2)) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Subject field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If

                    If Trim(strRecs(3)) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Description field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If

                    If Trim(strRecs(4)) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Report Type field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If

                Else
                    theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                    iErrorRow = iErrorRow + 1

                End If

            End If

            ' As in CheckCollateralCap, any nonzero incoming iErrorRow also lists and counts this
            ' row.
            If (iErrorRow <> 0) Then

                lValidateErrorCount = lValidateErrorCount + 1
                theFileUploadForm.lstValidationError.Items.Add((strRow))
                theFileUploadForm.lstValidationError.Items.Add(("------------------------------------------"))

            End If

        Catch ex As Exception
            MsgBox(ex.Message)
            iErrorRow = iErrorRow + 1
            lValidateErrorCount = lValidateErrorCount + 1
        End Try

    End Function
    '#############################################################################################

    Public Function CheckAddAllowedGroups(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)

        Try
            Dim strRecs() As String

            If (strRow <> "") Then

                strRecs = Split(strRow, "|")

                If (UBound(strRecs) = 0) Then
                    MsgBox("Seperator has to be '|'")
                    iErrorRow = iErrorRow + 1
                    lValidateErrorCount = lValidateErrorCount + 1
                    Exit Function
                End If

                ' At least a category and a segment are required. Later fields are checked only
                ' when present.
                If (UBound(strRecs) >= 1) Then

                    ' With chkPostFixBroker checked, the category is looked up with "-" and
                    ' BrokerCode appended, so "X" is searched as "X-" followed by the broker code.
                    If theFileUploadForm.chkPostFixBroker.Checked Then

                        If ArrCategory.Contains(Trim(strRecs(0)) & "-" & BrokerCode) = False Then
                            theFileUploadForm.lstValidationError.Items.Add(Trim(strRecs(0)) & "-" & BrokerCode & " Category doesn't exist. Category is Case Sensitive. , Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If

                    Else

                        If ArrCategory.Contains(Trim(strRecs(0))) = False Then
                            theFileUploadForm.lstValidationError.Items.Add(Trim(strRecs(0)) & " Category doesn't exist. Category is Case Sensitive. , Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If

                    End If
                    Dim sIndex As Integer

                    ' Array.BinarySearch needs SegmentList sorted for the default comparer, and a
                    ' negative result means not found. The segment is not trimmed, unlike the
                    ' category.
                    sIndex = Array.BinarySearch(SegmentList, strRecs(1))
                    If sIndex < 0 Then
                        theFileUploadForm.lstValidationError.Items.Add("Segemnt Enabled to be " & strSegmentList & " in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If

                    ' Fields 4 to 6 are not validated. Field 2 may be up to 6 characters and field
                    ' 3 up to 10.
                    If UBound(strRecs) >= 2 Then
                        If Not strRecs(2) = "" Then
                            CheckWidth(strRecs(2), 6, "Instrument Name", iline, False)
                        End If
                    End If

                    If UBound(strRecs) >= 3 Then
                        If Not Trim(strRecs(3)) = "" Then
                            CheckWidth(Trim(strRecs(3)), 10, "Symbol", iline, False)
                        End If
                    End If

                    If UBound(strRecs) >= 7 Then

                        If strRecs(7) <> "" Then

                            ' The ddmmyyyy check is applied only to a non-empty expiry field.
                            If Not ddmmyyyy(strRecs(7)) Then
                                theFileUploadForm.lstValidationError.Items.Add("Expiry date to be in format dd/MM/yyyy in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If

                        End If

                    End If

                    If UBound(strRecs) >= 8 Then

                        If Not strRecs(8) = "" Then

                            ' Only a trimmed B or S is accepted. A blank field means both sides.
                            If Not Trim(strRecs(8)) = "B" And Not Trim(strRecs(8)) = "S" Then

                                theFileUploadForm.lstValidationError.Items.Add("Buy/Sell field to be B or S or Blank if Both in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            End If

                        End If

                    End If


                    If UBound(strRecs) >= 9 Then

                        If Not strRecs(9) = "" Then

                            ' Here the product is trimmed before the binary search, so ProductList
                            ' must also be sorted.
                            sIndex = Array.BinarySearch(ProductList, Trim(strRecs(9)))
                            If sIndex < 0 Then
                                theFileUploadForm.lstValidationError.Items.Add("Product Enabled to be " & strProductList & " in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If

                        End If

                    End If

                Else
                    theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                    iErrorRow = iErrorRow + 1

                End If

            End If

            ' This lists and counts the row whenever iErrorRow is nonzero, including a value
            ' carried in from the caller.
            If (iErrorRow <> 0) Then

                lValidateErrorCount = lValidateErrorCount + 1
                theFileUploadForm.lstValidationError.Items.Add((strRow))
                theFileUploadForm.lstValidationError.Items.Add(("------------------------------------------"))

            End If

        Catch ex As Exception
            MsgBox(ex.Message)
            iErrorRow = iErrorRow + 1
            lValidateErrorCount = lValidateErrorCount + 1
        End Try

    End Function
    '#############################################################################################
End Module
