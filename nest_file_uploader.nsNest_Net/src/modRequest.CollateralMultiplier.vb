' Pushes collateral haircut values to a messaging engine, one message per matched exchange
' segment, and records one summary row per input line in a freshly built or reused Hair_cut table
' of the shared HaircutDS dataset. Input comes either from pipe-separated lines in the form's
' validated list or from the shared File_To_DataTable, keyed by symbol and series plus scrip code,
' or by ISIN. For each line, tokens are resolved through GetToken or lookup tables. Each hit sends
' an OMNM message carrying the segment string, the token and the haircut through oTPlantEngine,
' while misses are listed on the form. HaircutGenerated is called right after the empty table is
' added and before any row is filled, because rows are written by column name. A separate routine
' sends one clear-collateral-cap message through oNestNexusEngine.
Option Strict Off
Option Explicit On

Imports System.Data
Imports System.IO
Imports System.Data.SqlClient
Imports nest_file_uploader.nsNest_Net.modGeneral
Imports nest_file_uploader.com.prideren.rel
Imports nest_file_uploader.nsNest_Net.modRestrictions
Imports nest_file_uploader.nsNest_Net.modNest
Imports nest_file_uploader.com.prideren.omne.om
Imports Microsoft.Office.Interop


Partial Module modRequest

    ''' <summary>
    ''' Reads each validated line as pipe-separated fields: 0 symbol, 1 series, 2 haircut, 3 scrip
    ''' code, 4 and 5 MCX symbol and series. For example, "ABC|EQ|25|500001" sends an nse_cm message
    ''' and a bse_cm message with haircut 25, and builds a single row holding both the NSE token and
    ''' the scrip code.
    ''' </summary>
    Public Function ReqCollateralMultiplier()

        Try
            Dim oCb As New CRqCb
            Dim oContext As New Object
            Dim lngRowCount As Integer
            Dim strRowValue() As String
            Dim OMNMObj As OMNM
            Dim dr As System.Data.DataRow
            Dim lngSecCount As Integer
            Dim dblPercentage As Double

            Dim strtoken As String

            ' The same count serves as the loop bound and as the progress total, and Progress_Bar
            ' receives a 1-based position, so the last line reports count of count.
            lngRowCount = theFileUploadForm.lstValidationFine.Items.Count
            dblPercentage = theFileUploadForm.lstValidationFine.Items.Count
            'makes haircut dataset null
            If Not HaircutDS Is Nothing Then HaircutDS = Nothing
            'creates collateral haircut dataset
            HaircutDS = New DataSet("CollateralHaircut")
            'define haircut table
            HaircutTable = HaircutDS.Tables.Add("Hair_cut")
            ' Discards any earlier haircut data, so only this run's lines end up in HaircutTable.
            HaircutGenerated()

            For lngSecCount = 0 To lngRowCount - 1
                OMNMObj = New OMNM
                ' Cleared for every line so the later "dr Is Nothing" checks show whether an
                ' earlier segment on this same line already built the row.
                dr = Nothing
                Dim strline As String
                strline = theFileUploadForm.lstValidationFine.Items.Item(lngSecCount)
                strtoken = CStr(0)
                Call Progress_Bar(dblPercentage, lngSecCount + 1)
                ' Fields 0 to 2 are read without a bounds check. A line with fewer than three
                ' fields therefore throws, and the Catch below then ends the whole loop.
                strRowValue = Split(strline, "|")

                ' A blank haircut skips the line entirely: no messages are sent, no row is built
                ' and no failure is listed.
                If Trim(strRowValue(2)) <> "" Then
                    ' NSE lookup runs only when both symbol and series are present. Otherwise the
                    ' line goes straight to the BSE and MCX checks.
                    If Trim(strRowValue(0)) <> "" And Trim(strRowValue(1)) <> "" Then
                        strtoken = ""
                        ' An empty string back from GetToken is the only signal of no match, which
                        ' is why strtoken is cleared first.
                        strtoken = GetToken("NSE", Trim(strRowValue(0)), Trim(strRowValue(1)), "", "", 0L, "", "", "", "", "", "")
                        If strtoken <> "" Then
                            dr = HaircutTable.NewRow
                            dr("Token") = strtoken
                            dr("Haircut") = strRowValue(2)
                            ' The segment string, the token and the haircut are added under three
                            ' numeric keys. The BSE and MCX blocks below build the same three-part
                            ' message with their own segment and token.
                            OMNMObj.OMaddData(63001, "nse_cm")
                            OMNMObj.OMaddData(10100, strtoken)
                            OMNMObj.OMaddData(64172, strRowValue(2))
                            ' The message is sent immediately, before the summary row exists. A
                            ' later failure on the same line therefore does not undo it.
                            oTPlantEngine.sendMsg(OMNMObj)
                            OMNMObj = Nothing
                        Else
                            theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the nnf_Security file uploaded" & " " & strRowValue(0) & "," & strRowValue(1))
                            ' Skips the BSE and MCX fields of this line as well, so an NSE
                            ' mismatch drops the whole line, and the row built so far is never
                            ' created.
                            Continue For
                        End If
                    End If
                    ' UBound guards let lines with only three fields pass without an index error.
                    ' The fields beyond the haircut are optional.
                    If UBound(strRowValue) >= 3 Then
                        If Trim(strRowValue(3)) <> "" Then
                            ' A new summary row starts only when no NSE row was built for this line;
                            ' otherwise the scrip code is written onto the row already built for
                            ' the NSE token, giving one row per input line.
                            If dr Is Nothing Then
                                dr = HaircutTable.NewRow
                                ' With no NSE match the trimmed scrip code also fills the Token
                                ' column, so Token is never empty in a row built here.
                                dr("Token") = Trim(strRowValue(3))
                                dr("Haircut") = strRowValue(2)
                            End If
                            dr("Scripcode") = strRowValue(3)
                            OMNMObj = New OMNM
                            OMNMObj.OMaddData(63001, "bse_cm")
                            OMNMObj.OMaddData(10100, Trim(strRowValue(3)))
                            OMNMObj.OMaddData(64172, strRowValue(2))
                            oTPlantEngine.sendMsg(OMNMObj)
                            OMNMObj = Nothing
                        End If
                    End If
                    ' Both MCX fields must be present, and the line must have at least six fields.
                    If UBound(strRowValue) >= 5 Then
                        If (Trim(strRowValue(4)) <> "" And Trim(strRowValue(5)) <> "") Then
                            strtoken = ""
                            ' Unlike the NSE lookup, an MCX miss here is silent and adds nothing
                            ' to the failure list.
                            strtoken = GetToken("MCXSX-EQ", Trim(strRowValue(4)), Trim(strRowValue(5)), "", "", 0L, "", "", "", "", "", "")
                            If strtoken <> "" Then
                                If dr Is Nothing Then
                                    dr = HaircutTable.NewRow
                                    dr("MCXToken") = strtoken
                                    dr("Haircut") = strRowValue(2)
                                End If
                                ' Reassigned even when the row was just created with it, so a row
                                ' already built for NSE or BSE also gets its MCXToken.
                                dr("MCXToken") = strtoken
                                OMNMObj = New OMNM
                                OMNMObj.OMaddData(63001, "mcx_cm")
                                OMNMObj.OMaddData(10100, strtoken)
                                OMNMObj.OMaddData(64172, strRowValue(2))
                                oTPlantEngine.sendMsg(OMNMObj)
                                OMNMObj = Nothing
                            End If
                        End If
                    End If
                    ' One summary row is added per input line that has a haircut and a match,
                    ' holding whichever of Token, Scripcode and MCXToken were found.
                    If Not dr Is Nothing Then HaircutTable.Rows.Add(dr)
                End If
            Next
        Catch ex As Exception
            ' Any exception shows its text and abandons the remaining lines. Messages already sent
            ' and rows already added stay in place.
            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same per-row logic as ReqCollateralMultiplier to File_To_DataTable columns 0 to
    ''' 5, skipping rows marked VALIDATE_ERROR. At the end it logs how many rows remain counted as
    ''' updated.
    ''' </summary>
    Public Function ReqCollateralMultiplier_Dataset()
        Try
            Dim oCb As New CRqCb
            Dim oContext As New Object
            Dim lngColu As Integer
            Dim lngValue As Integer
            Dim dblPercentage As Double
            Dim strtoken As String
            Dim drF As DataRow()
            Dim totaldataentriesinfile As String
            Dim OMNMObj As OMNM
            Dim dr As System.Data.DataRow

            lngValue = File_To_DataTable.Rows.Count
            ' Kept as a string but decremented arithmetically, which Option Strict Off allows
            ' through implicit conversion. For example, 10 rows with 2 VALIDATE_ERROR rows and 1
            ' NSE mismatch give "7" in the log.
            totaldataentriesinfile = CStr(File_To_DataTable.Rows.Count)

            dblPercentage = lngValue + 1
            strRemarks = ""

            ' With neither the NSE nor the BSE option checked, the table is rebuilt from scratch.
            ' With either one checked, an existing HaircutDS is kept, so rows from this file are
            ' appended to earlier results.
            If theFileUploadForm.RadButton_NSE.Checked = False And theFileUploadForm.RadButton_BSE.Checked = False Then
                If Not HaircutDS Is Nothing Then HaircutDS = Nothing
                'creates collateral haircut dataset
                HaircutDS = New DataSet("CollateralHaircut")
                'define haircut table
                HaircutTable = HaircutDS.Tables.Add("Hair_cut")
                'Defines Datable
                HaircutGenerated()
            Else
                ' Empty branch: the existing dataset and table are reused as they are. They are
                ' created only when none exists yet.
                If Not HaircutDS Is Nothing Then

                Else
                    'creates collateral haircut dataset
                    HaircutDS = New DataSet("CollateralHaircut")
                    'define haircut table
                    HaircutTable = HaircutDS.Tables.Add("Hair_cut")
                    HaircutGenerated()
                End If

            End If
            For lngColu = 0 To lngValue - 1
                ' The progress total is the row count plus one, so this loop never reaches the
                ' full bar.
                Call Progress_Bar(dblPercentage, lngColu + 1)

                ' Column 0 also carries the symbol, so a validation error is marked by that exact
                ' text in place of the symbol.
                If File_To_DataTable.Rows(lngColu).Item(0) <> "VALIDATE_ERROR" Then
                    OMNMObj = New OMNM
                    dr = Nothing
                    strtoken = CStr(0)
                    Call Progress_Bar(dblPercentage, lngColu + 1)
                    ' Here the haircut check wraps only the NSE block, so the BSE and MCX blocks
                    ' below still run, and send, when the haircut column is blank.
                    If Trim(File_To_DataTable.Rows(lngColu).Item(2)) <> "" Then
                        'apply if Symbol and Series are not blank
                        If (Trim(File_To_DataTable.Rows(lngColu).Item(0)) <> "" And Trim(File_To_DataTable.Rows(lngColu).Item(1)) <> "") Then
                            strtoken = ""
                            strtoken = GetToken("NSE", Trim(File_To_DataTable.Rows(lngColu).Item(0)), Trim(File_To_DataTable.Rows(lngColu).Item(1)), "", "", 0L, "", "", "", "", "", "")
                            If strtoken <> "" Then
                                dr = HaircutTable.NewRow
                                dr("Token") = strtoken
                                dr("Haircut") = File_To_DataTable.Rows(lngColu).Item(2)
                                OMNMObj.OMaddData(63001, "nse_cm")
                                OMNMObj.OMaddData(10100, strtoken)
                                OMNMObj.OMaddData(64172, File_To_DataTable.Rows(lngColu).Item(2))
                                oTPlantEngine.sendMsg(OMNMObj)
                                OMNMObj = Nothing
                            Else
                                theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the nnf_Security file uploaded" & " " & File_To_DataTable.Rows(lngColu).Item(0) & "," & File_To_DataTable.Rows(lngColu).Item(1))
                                ' An NSE mismatch lowers the logged count and skips the rest of
                                ' the row, as in the list-based version.
                                totaldataentriesinfile = totaldataentriesinfile - 1
                                Continue For
                            End If
                        End If
                    End If

                    'apply if ScripCode field is not blank. Apply Scripcode and haircut for all securities
                    If Trim(File_To_DataTable.Rows(lngColu).Item(3)) <> "" Then
                        ' As in the list version, a row with no NSE match takes the scrip code as
                        ' its Token value.
                        If dr Is Nothing Then
                            dr = HaircutTable.NewRow
                            dr("Token") = Trim(File_To_DataTable.Rows(lngColu).Item(3))
                            dr("Haircut") = File_To_DataTable.Rows(lngColu).Item(2)
                        End If
                        dr("Scripcode") = File_To_DataTable.Rows(lngColu).Item(3)
                        OMNMObj = New OMNM
                        OMNMObj.OMaddData(63001, "bse_cm")
                        OMNMObj.OMaddData(10100, Trim(File_To_DataTable.Rows(lngColu).Item(3)))
                        OMNMObj.OMaddData(64172, File_To_DataTable.Rows(lngColu).Item(2))
                        oTPlantEngine.sendMsg(OMNMObj)
                        OMNMObj = Nothing
                    End If

                    ' Unlike the list version, the MCX columns are read without a length check, so
                    ' the data table must have at least six columns.
                    If (Trim(File_To_DataTable.Rows(lngColu).Item(4)) <> "" And Trim(File_To_DataTable.Rows(lngColu).Item(5)) <> "") Then
                        strtoken = ""
                        strtoken = GetToken("MCXSX-EQ", Trim(File_To_DataTable.Rows(lngColu).Item(4)), Trim(File_To_DataTable.Rows(lngColu).Item(5)), "", "", 0L, "", "", "", "", "", "")
                        If strtoken <> "" Then
                            If dr Is Nothing Then
                                dr = HaircutTable.NewRow
                                dr("MCXToken") = strtoken
                                dr("Haircut") = File_To_DataTable.Rows(lngColu).Item(2)
                            End If
                            dr("MCXToken") = strtoken
                            OMNMObj = New OMNM
                            OMNMObj.OMaddData(63001, "mcx_cm")
                            OMNMObj.OMaddData(10100, strtoken)
                            OMNMObj.OMaddData(64172, File_To_DataTable.Rows(lngColu).Item(2))
                            oTPlantEngine.sendMsg(OMNMObj)
                            OMNMObj = Nothing
                        Else
                            ' The failure text uses columns 0 and 1, the symbol and series.
                            ' Continue For skips adding this line's row even when NSE or BSE
                            ' messages were already sent, and the logged count is not lowered for
                            ' it.
                            theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the MCX-SX security file uploaded" & " " & File_To_DataTable.Rows(lngColu).Item(0) & "," & File_To_DataTable.Rows(lngColu).Item(1))
                            Continue For
                        End If
                    End If
                    If Not dr Is Nothing Then HaircutTable.Rows.Add(dr)
                Else
                    totaldataentriesinfile = totaldataentriesinfile - 1
                End If
            Next
            ' The string count is concatenated directly into the log text.
            WriteLog("File Uploaded." + totaldataentriesinfile + " " + "Rows Updated", "Sucess")
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Handles lines of the form ISIN|haircut. It resolves the NSE token and MCX token through
    ''' GetToken with the ISIN as the last argument, and the BSE scrip code from ISINBSETable. All
    ''' hits for one ISIN share one summary row.
    ''' </summary>
    Public Function ReqCollateralMultiplierISIN()
        Try
            Dim oCb As New CRqCb
            Dim oContext As New Object
            Dim strRowValue() As String
            Dim lngRowCount As Integer
            Dim OMNMObj As OMNM
            Dim dr As System.Data.DataRow
            Dim lngSecCount As Integer
            Dim dblPercentage As Double
            Dim exist_Scripcode As Boolean
            Dim exist_Symbol As Boolean
            Dim NseToken As String
            Dim Scripcode As String
            Dim MCXToken As String
            Dim strline As String
            Dim Drscript() As DataRow
            lngRowCount = theFileUploadForm.lstValidationFine.Items.Count
            dblPercentage = theFileUploadForm.lstValidationFine.Items.Count
            'makes haircut dataset null
            If Not HaircutDS Is Nothing Then HaircutDS = Nothing
            'creates collateral haircut dataset
            HaircutDS = New DataSet("CollateralHaircut")
            'define haircut table
            HaircutTable = HaircutDS.Tables.Add("Hair_cut")
            ''defines hair cut table
            HaircutGenerated()

            For lngSecCount = 0 To lngRowCount - 1
                ' The flags record which segment created the row for this line, so later segments
                ' add their column to that row instead of starting a new one.
                exist_Scripcode = False
                exist_Symbol = False
                OMNMObj = New OMNM
                strline = theFileUploadForm.lstValidationFine.Items.Item(lngSecCount)
                NseToken = ""
                MCXToken = ""
                Scripcode = ""
                Call Progress_Bar(dblPercentage, lngSecCount + 1)
                strRowValue = Split(strline, "|")

                ' A blank ISIN skips the line with no failure entry.
                If (Trim(strRowValue(0)) <> "") Then
                    NseToken = GetToken("NSE", "", "", "", "", 0L, "", "", "", "", "", Trim(strRowValue(0)))
                    If NseToken <> "" Then
                        dr = HaircutTable.NewRow
                        dr("Token") = NseToken
                        dr("Haircut") = strRowValue(1)
                        exist_Symbol = True
                        OMNMObj.OMaddData(63001, "nse_cm")
                        OMNMObj.OMaddData(10100, NseToken)
                        OMNMObj.OMaddData(64172, strRowValue(1))
                        oTPlantEngine.sendMsg(OMNMObj)
                        OMNMObj = Nothing
                    End If

                    ' The scrip code ranges are compared as strings. "532540" passes the first
                    ' range, "600123" fails every range, and "950000" passes the last. The ISIN is
                    ' spliced into the filter text.
                    Drscript = ISINBSETable.Select("ISIN='" + Trim(strRowValue(0)) + "' and ((Scripcode>='500000' and Scripcode<'600000') or (Scripcode>='700000' and Scripcode<'800000') or Scripcode>='900000')")
                    If Drscript.Length > 0 Then
                        ' When several scrip codes match, only the first returned row is used.
                        Scripcode = Drscript(0).Item("Scripcode").ToString
                        If exist_Symbol = False Then
                            dr = HaircutTable.NewRow
                            dr("Haircut") = strRowValue(1)
                            exist_Scripcode = True
                        End If
                        ' Writes to the row from the NSE step when one was built, otherwise to the
                        ' row just created. Token stays empty in a BSE-only row.
                        dr("Scripcode") = Scripcode
                        OMNMObj = New OMNM
                        OMNMObj.OMaddData(63001, "bse_cm")
                        OMNMObj.OMaddData(10100, Trim(Scripcode))
                        OMNMObj.OMaddData(64172, strRowValue(1))
                        oTPlantEngine.sendMsg(OMNMObj)
                        OMNMObj = Nothing
                    End If
                    MCXToken = GetToken("MCXSX-EQ", "", "", "", "", 0L, "", "", "", "", "", Trim(strRowValue(0)))
                    If MCXToken <> "" Then
                        ' Only when neither NSE nor BSE created a row does MCX start one, holding
                        ' just Haircut and MCXToken.
                        If exist_Symbol = False And exist_Scripcode = False Then
                            dr = HaircutTable.NewRow
                            dr("Haircut") = strRowValue(1)
                        End If
                        dr("MCXToken") = MCXToken
                        OMNMObj = New OMNM
                        OMNMObj.OMaddData(63001, "mcx_cm")
                        OMNMObj.OMaddData(10100, MCXToken)
                        OMNMObj.OMaddData(64172, strRowValue(1))
                        oTPlantEngine.sendMsg(OMNMObj)
                        OMNMObj = Nothing
                    End If
                    ' The failure entry quotes the whole original line. At least one match means
                    ' dr was built during this iteration, so it is safe to add.
                    If NseToken = "" And Scripcode = "" And MCXToken = "" Then
                        theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the nnf_Security\BSE Scrip file uploaded " & theFileUploadForm.lstValidationFine.Items(lngSecCount))
                    Else
                        HaircutTable.Rows.Add(dr)
                    End If

                End If
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Reads the same ISIN|haircut lines as ReqCollateralMultiplierISIN. It looks up ISINmasTable1
    ''' first and takes Scripcode and Token from there. Each blank value falls back to ISINBSETable
    ''' with the scrip code ranges, or to SecurityTable respectively. MCX comes from GetToken.
    ''' </summary>
    Public Function ReqCollateralMultiplierISIN_Dataset()
        Try
            Dim oCb As New CRqCb
            Dim oContext As New Object
            Dim strRowValue() As String
            Dim lngValue As Integer
            Dim lngColu As Integer
            Dim OMNMObj As OMNM
            Dim dblPercentage As Double
            Dim exist_NSE As Boolean
            Dim exist_BSE As Boolean
            Dim exist_MCX As Boolean
            Dim strtoken As String
            Dim dr As System.Data.DataRow
            Dim drF() As DataRow
            Dim drScrip() As DataRow
            Dim NseToken As String
            Dim Scripcode As String
            Dim MCXToken As String
            Dim strline As String
            Dim strcolumnValue As String


            ' Each send below creates its own OMNM, so this first instance is never sent.
            OMNMObj = New OMNM
            lngValue = theFileUploadForm.lstValidationFine.Items.Count
            dblPercentage = theFileUploadForm.lstValidationFine.Items.Count

            ' Always rebuilds the dataset, unlike ReqCollateralMultiplier_Dataset, so earlier
            ' results are discarded.
            If Not HaircutDS Is Nothing Then HaircutDS = Nothing
            'creates collateral haircut dataset
            HaircutDS = New DataSet("CollateralHaircut")
            'define haircut table
            HaircutTable = HaircutDS.Tables.Add("Hair_cut")
            ''defines hair cut table
            HaircutGenerated()

            For lngColu = 0 To lngValue - 1
                strline = theFileUploadForm.lstValidationFine.Items.Item(lngColu)
                strRowValue = Split(strline, "|")
                ' Only the first field decides whether the line is processed. The haircut in field
                ' 1 is read later without a bounds check.
                strcolumnValue = Trim(strRowValue(0))
                If strcolumnValue <> "" Then
                    exist_NSE = False
                    exist_BSE = False
                    exist_MCX = False
                    Scripcode = ""
                    strtoken = ""
                    MCXToken = ""

                    ' An ISIN missing from ISINmasTable1 is skipped silently. No fallback lookup,
                    ' no message and no failure entry follow.
                    drF = ISINmasTable1.Select("ISIN='" + Trim(strcolumnValue) + "'")
                    If drF.Length > 0 Then
                        ' A non-blank Scripcode in the master row wins. Only a blank one triggers
                        ' the range-filtered ISINBSETable search.
                        If drF(0).Item("Scripcode").ToString <> "" Then
                            Scripcode = drF(0).Item("Scripcode").ToString
                            exist_BSE = True
                        Else
                            drScrip = ISINBSETable.Select("ISIN='" + Trim(strcolumnValue) + "' and ((Scripcode>='500000' and Scripcode<'600000') or (Scripcode>='700000' and Scripcode<'800000') or Scripcode>='900000')")
                            If drScrip.Length > 0 Then
                                Scripcode = drScrip(0).Item("Scripcode").ToString
                                exist_BSE = True
                            End If
                        End If
                        If drF(0).Item("Token").ToString <> "" Then
                            strtoken = drF(0).Item("Token").ToString
                            exist_NSE = True
                        Else
                            ' The NSE fallback takes the first active security for the ISIN whose
                            ' series is neither BL nor IL.
                            drScrip = SecurityTable.Select("ISIN='" + Trim(strcolumnValue) + "' AND ActiveScrip='1' AND Series<>'BL' AND Series<>'IL'")
                            If drScrip.Length > 0 Then
                                strtoken = drScrip(0).Item("Token").ToString
                                exist_NSE = True
                            End If
                        End If
                        ' MCX is resolved by ISIN alone, independent of what the master row holds.
                        MCXToken = GetToken("MCXSX-EQ", "", "", "", "", 0L, "", "", "", "", "", Trim(strcolumnValue))
                        If MCXToken <> "" Then
                            exist_MCX = True
                        End If

                        '************ For NSE
                        If strtoken <> "" Then
                            ' NSE, when found, always starts the row, and BSE and MCX then add
                            ' their columns to it.
                            dr = HaircutTable.NewRow
                            dr("Token") = strtoken
                            dr("Haircut") = strRowValue(1)
                            exist_NSE = True
                            OMNMObj = New OMNM
                            OMNMObj.OMaddData(63001, "nse_cm")
                            OMNMObj.OMaddData(10100, strtoken)
                            OMNMObj.OMaddData(64172, strRowValue(1))
                            oTPlantEngine.sendMsg(OMNMObj)
                            OMNMObj = Nothing
                        End If
                        '************ For BSE
                        If Scripcode <> "" Then
                            ' exist_NSE is true exactly when strtoken is non-empty here, so it
                            ' tells whether the NSE block already created the row.
                            If exist_NSE = False Then
                                dr = HaircutTable.NewRow
                                dr("Haircut") = strRowValue(1)
                                exist_BSE = True
                            End If
                            dr("Scripcode") = Scripcode
                            OMNMObj = New OMNM
                            OMNMObj.OMaddData(63001, "bse_cm")
                            OMNMObj.OMaddData(10100, Trim(Scripcode))
                            OMNMObj.OMaddData(64172, strRowValue(1))
                            oTPlantEngine.sendMsg(OMNMObj)
                            OMNMObj = Nothing
                        End If
                        '************ For MCX
                        If MCXToken <> "" Then
                            ' A new row is started only when no NSE or BSE row exists for this
                            ' ISIN.
                            If exist_NSE = False And exist_BSE = False Then
                                dr = HaircutTable.NewRow
                                dr("Haircut") = strRowValue(1)
                            End If
                            dr("MCXToken") = MCXToken
                            OMNMObj = New OMNM
                            OMNMObj.OMaddData(63001, "mcx_cm")
                            OMNMObj.OMaddData(10100, MCXToken)
                            OMNMObj.OMaddData(64172, strRowValue(1))
                            oTPlantEngine.sendMsg(OMNMObj)
                            OMNMObj = Nothing
                        End If
                        ' Same rule as the list-based ISIN version: the row is added only if at
                        ' least one segment matched.
                        If strtoken = "" And Scripcode = "" And MCXToken = "" Then
                            theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the nnf_Security\BSE Scrip file uploaded " & theFileUploadForm.lstValidationFine.Items(lngColu))
                        Else
                            HaircutTable.Rows.Add(dr)
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sends one message holding the fixed text under key 0 through oNestNexusEngine rather than
    ''' oTPlantEngine. It has no Try block, so a send failure goes to the caller instead of a
    ''' message box.
    ''' </summary>
    Public Function ReqClearCollateralCap() 'Clears collateral cap
        Dim oCB As New CRqCb
        Dim oContext As New Object
        Dim OMNMObj As New OMNM
        OMNMObj.OMaddData(0, Trim("rs_clear_collateral_cap"))
        oNestNexusEngine.sendMsg(OMNMObj)
        OMNMObj = Nothing
    End Function
End Module
