' Validates rows of an uploaded file in two ways. For holdings/collateral uploads and for DPID or
' AccountId holding quantity updates, it checks rows already loaded into File_To_DataTable and
' writes the resolved scrip code, tokens and haircut back into the rows. For client position
' uploads, it checks one comma-separated line at a time. Both dataset checks walk a DataView in
' order and keep the last ISIN lookup, so a row whose ISIN equals the previous row's reuses those
' values instead of querying the tables again. Errors go to theFileUploadForm.lstValidationError,
' and the module-level counters lValidateErrorCount (failed rows) and om_count (passed rows)
' accumulate across calls.
Option Strict Off
Option Explicit On

Imports nsDB.clsDB
Imports System.Xml.XPath
Imports Excel = Microsoft.Office.Interop.Excel
Imports nsExpander.modZip
Imports System.Data.SqlClient
Imports Microsoft.Office.Interop


Partial Module modGeneral

   ''' <summary>
   ''' Column layout used here: 0 AccountId, 1 ISIN, 2 holdings qty, 3 collateral flag, 4 evaluation
   ''' method, 5 collateral qty, 6 haircut, 7 closing price, 8 and 9 products, 10–12 filled with
   ''' scrip code and tokens, 13 gates the optional columns, 14 line number, 15 the raw row echoed
   ''' on failure.
   ''' </summary>
   Public Function CheckBTSTHoldingsCollateralISIN_Dataset()
      Try
         Dim ISINRows() As DataRow, iISINRows As Integer
         Dim BSERow() As DataRow

         Dim i As Integer, j As Integer
         Dim strlineno As String
         Dim strISIN As String
         Dim iissetScripCode As Boolean, iissetToken As Boolean, iissetTokenMCXSXCM As Boolean
         Dim stringScripCode As String, stringToken As String, stringTokenMCXSXCM As String
         Dim i1 As Integer
         Dim rowtest As String
         Dim sText As String
         Dim Row2 As String
         Dim effectiveDate1 As String
         Dim strSuffix1 As String
         Dim strPrefix1 As String

         Dim View1 As DataView, iindex
         ' With AllowEdit set, assigning through View1.Item(i).Item(n) writes straight into the
         ' underlying File_To_DataTable rows, which is how resolved codes and the error marker
         ' reach later processing.
         View1 = New DataView(File_To_DataTable, "", "Column1", DataViewRowState.CurrentRows)
         View1.AllowEdit = True
         i = File_To_DataTable.Rows.Count
         Dim Row As String
         Row = ""
         j = 0
         For i = 0 To View1.Count - 1
            strlineno = View1.Item(i).Item(14)
            ' iErrorRow is module-level and is reset per row, so each row is judged only on its
            ' own checks.
            iErrorRow = 0
            If View1.Item(i).Item(0) = "" Then
               theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row " & strlineno)
               iErrorRow = iErrorRow + 1
            End If
            If View1.Item(i).Item(1) = "" Then
               theFileUploadForm.lstValidationError.Items.Add("ISIN field blank in Row " & strlineno)
               iErrorRow = iErrorRow + 1
            End If
            If Not IsNumeric(View1.Item(i).Item(2)) Then
               theFileUploadForm.lstValidationError.Items.Add("Quantity field should have a numeric value in Row " & strlineno)
               iErrorRow = iErrorRow + 1
            End If
            ' Val gives a number that is compared numerically with "0" and "1", so "1.0" passes.
            ' Text such as "x" gives 0 from Val and is accepted as 0.
            If Val(View1.Item(i).Item(3)) <> "0" And Val(View1.Item(i).Item(3)) <> "1" Then
                theFileUploadForm.lstValidationError.Items.Add("Is Collateral is not set to 1 or 0 in Row " & strlineno)
                iErrorRow = iErrorRow + 1
            End If
            ' This is a plain string comparison, unlike the Val check above: "1" passes but " 1"
            ' or "1.0" is rejected.
            If View1.Item(i).Item(4) <> "0" And View1.Item(i).Item(4) <> "1" And View1.Item(i).Item(4) <> "2" Then
               theFileUploadForm.lstValidationError.Items.Add("EvaluationMethod is not set to 0/1/2 (0–CP,1-LTP,2-WC) in Row " & strlineno)
               iErrorRow = iErrorRow + 1
            End If
            ' Columns 5, 6 and 7 are checked only when column 13 reaches 5, 6 or 7 respectively.
            ' For example, a value of 6 checks collateral qty and haircut but not closing price.
            If View1.Item(i).Item(13) >= 5 Then
               If Trim(View1.Item(i).Item(5)) <> "" Then

                  If Not IsNumeric(View1.Item(i).Item(5)) Then
                     theFileUploadForm.lstValidationError.Items.Add("Quantity field should have a numeric value in Row" & strlineno)
                     iErrorRow = iErrorRow + 1
                  Else

                     ' Equal quantities pass, since only a strictly greater collateral qty is
                     ' flagged. Holdings 100 with collateral 100 is accepted; collateral 101 is
                     ' rejected.
                     If Val(View1.Item(i).Item(5)) > Val(View1.Item(i).Item(2)) Then
                        theFileUploadForm.lstValidationError.Items.Add("Collateral qty has to be less than Holdings qty in Row" & strlineno)
                        iErrorRow = iErrorRow + 1
                     End If
                  End If
               End If
            End If
            If View1.Item(i).Item(13) >= 6 Then
               If Trim(View1.Item(i).Item(6)) <> "" Then
                  If Not IsNumeric(View1.Item(i).Item(6)) Then
                     theFileUploadForm.lstValidationError.Items.Add("Haircut field should have a numeric value in Row" & strlineno)
                     iErrorRow = iErrorRow + 1
                  End If
               End If
            End If
            If View1.Item(i).Item(13) >= 7 Then
               If Trim(View1.Item(i).Item(7)) <> "" Then
                  If Not IsNumeric(View1.Item(i).Item(7)) Then
                     theFileUploadForm.lstValidationError.Items.Add("Closing Price field should have a numeric value in Row" & strlineno)
                     iErrorRow = iErrorRow + 1
                  End If
               End If
            End If
            If Trim(View1.Item(i).Item(8)) <> "" Then
               Dim iProdexists As Integer
               ' Array.BinarySearch needs ProductList sorted in the default comparer's order. A
               ' negative result means the trimmed product is absent.
               iProdexists = Array.BinarySearch(ProductList, Trim(View1.Item(i).Item(8)))
               If iProdexists < 0 Then
                  theFileUploadForm.lstValidationError.Items.Add("Product Enabled to be " & strProductList & " in Row " & strlineno)
                  iErrorRow = iErrorRow + 1
               End If
            End If
            If Trim(View1.Item(i).Item(9)) <> "" Then
               Dim iProdexists As Integer
               iProdexists = Array.BinarySearch(ProductList, Trim(View1.Item(i).Item(9)))
               If iProdexists < 0 Then
                  theFileUploadForm.lstValidationError.Items.Add("Target Product Enabled to be " & strProductList & " in Row " & strlineno)
                  iErrorRow = iErrorRow + 1
               End If
            End If
            ' strISIN starts as Nothing, which VB compares as an empty string. A first row with a
            ' blank ISIN therefore takes the Else branch with all flags False and fails the
            ' contract-file check below.
            If strISIN <> Trim(View1.Item(i).Item(1)) Then
               strISIN = Trim(View1.Item(i).Item(1))
               iissetScripCode = False
               iissetToken = False
               iissetTokenMCXSXCM = False
               stringScripCode = ""
               stringToken = ""
               stringTokenMCXSXCM = ""
               ' The ISIN from the file goes into the filter text with any quote doubled.
               ISINRows = ISINmasTable1.Select("ISIN='" & Replace(Trim(strISIN), "'", "''") & "'")
               ' An ISIN absent from ISINmasTable1 gets no fallback lookups at all. Its three
               ' flags stay False and the row fails at the contract-file check.
               If ISINRows.Length > 0 Then
                  ' Only the first matching master row is used. When its Scripcode is empty, the
                  ' BSE table is searched for the same ISIN within the Scripcode bands below, e.g.
                  ' 532540 falls in the first band.
                  If ISINRows(0).Item("Scripcode").ToString <> "" Then
                     stringScripCode = ISINRows(0).Item("Scripcode").ToString
                     iissetScripCode = True
                     View1.Item(i).Item(10) = stringScripCode
                  Else

                     BSERow = ISINBSETable.Select("ISIN='" & Replace(Trim(View1.Item(i).Item(1)), "'", "''") & "' and ((Scripcode>='500000' and Scripcode<'600000') or (Scripcode>='700000' and Scripcode<'820001') or Scripcode>='900000')")
                     If BSERow.Length > 0 Then
                        stringScripCode = BSERow(0).Item("Scripcode").ToString
                        iissetScripCode = True
                        View1.Item(i).Item(10) = stringScripCode
                     End If
                  End If

                  ' When the master token is blank, the message is added without raising
                  ' iErrorRow, even if the SecurityTable fallback (active scrip, series other than
                  ' BL and IL) then supplies a token.
                  If ISINRows(0).Item("Token").ToString <> "" Then
                     stringToken = ISINRows(0).Item("Token").ToString
                     iissetToken = True
                     View1.Item(i).Item(11) = stringToken
                  Else
                     theFileUploadForm.lstValidationError.Items.Add("NSE Token not fetched in  " & View1.Item(i).Item(1))
                     BSERow = SecurityTable.Select("ISIN='" & Replace(Trim(View1.Item(i).Item(1)), "'", "''") & "' AND ActiveScrip='1' AND Series<>'BL' AND Series<>'IL'")
                     If BSERow.Length > 0 Then
                        stringToken = BSERow(0).Item("Token").ToString
                        iissetToken = True
                        View1.Item(i).Item(11) = stringToken
                     End If
                  End If
                  ' The MCXSX token comes only from the master table; there is no fallback.
                  If ISINRows(0).Item("Token_MCXSX_CM").ToString <> "" Then
                     stringTokenMCXSXCM = ISINRows(0).Item("Token_MCXSX_CM").ToString
                     iissetTokenMCXSXCM = True
                     View1.Item(i).Item(12) = stringTokenMCXSXCM
                  End If

               End If
            Else
               ' Later rows with the same ISIN copy the cached values, but only while those rows
               ' follow each other in view order.
               If iissetScripCode = True Then View1.Item(i).Item(10) = stringScripCode
               If iissetToken = True Then View1.Item(i).Item(11) = stringToken
               If iissetTokenMCXSXCM = True Then View1.Item(i).Item(12) = stringTokenMCXSXCM

            End If
            ' A row fails this check only when none of the three identifiers was found; any single
            ' one is enough.
            If Not iissetScripCode And Not iissetToken And Not iissetTokenMCXSXCM Then
               theFileUploadForm.lstValidationError.Items.Add("ISIN does not match with any of the Contract files " & View1.Item(i).Item(1))
               iErrorRow = iErrorRow + 1

            End If

            ' A failing row is marked in place by overwriting column 0 and is counted once,
            ' however many checks it failed.
            If iErrorRow <> 0 Then
               View1.Item(i).Item(0) = "VALIDATE_ERROR"
               lValidateErrorCount = lValidateErrorCount + 1

               theFileUploadForm.lstValidationError.Items.Add(View1.Item(i).Item(15))
               theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
            Else
               om_count = om_count + 1
            End If

            ' DoEvents lets the error list and the running count repaint during a long loop, and
            ' it also lets other UI events run mid-validation.
            Application.DoEvents()

            theMDIform.txt_om_response.Text = "Validate Row Count = " & i + 1
         Next
      Catch ex As Exception
         ' An exception ends the whole loop, so the rows after it are neither validated nor
         ' counted.
         MsgBox(ex.Message())
      End Try
   End Function
   ''' <summary>
   ''' Runs in two passes over File_To_DataTable. For the DPID option, the first pass resolves each
   ''' DPID in column 0 to a ClientId in column 4. The second pass validates ISIN (column 1) and
   ''' quantity (column 2), then fills scrip code, tokens and haircut into columns 5, 6, 7 and 11.
   ''' Column 9 holds the line number and column 10 the raw row.
   ''' </summary>
   Public Function CheckDPIDISINHoldingUpdateQty()
      Try
         Dim i As Integer, j As Integer
         Dim strISIN As String
         Dim ISINRows() As DataRow, iISINRows As Integer
         Dim BSERow() As DataRow
         Dim iissetScripCode As Boolean, iissetToken As Boolean, iissetTokenMCXSXCM As Boolean
         Dim stringScripCode As String, stringToken As String, stringTokenMCXSXCM As String
         Dim strDPID As String, stringClientID As String
         Dim ClientIDRows() As DataRow, iClientIDRows As Integer
         Dim strlineno As String
         Dim row1 As String
         Dim row2 As String

         Dim iUniqueValue As Integer

         Dim strPrefix As String
         Dim strSuffix As String
         Dim j1 As Integer

         'Check each row against the following validations
         i = File_To_DataTable.Rows.Count

         Dim View0 As DataView
         View0 = New DataView(File_To_DataTable, "", "Column0", DataViewRowState.CurrentRows)
         View0.AllowEdit = True

         Dim headercheck(6) As String

         Dim strCurrPrefix As String
         strCurrPrefix = ""

         If theFileUploadForm.cboOptions.Text = "DPID-ISIN Holding Update Qty" Then

            For i = 0 To View0.Count - 1
               ' strCurrPrefix starts empty, so the first row always triggers a lookup, and each
               ' change of the column 0 value triggers a new one.
               If strCurrPrefix <> View0.Item(i).Item(0) Then

                  strCurrPrefix = View0.Item(i).Item(0)
                  stringClientID = ""

                  ' Only the first matching row's ClientId is used. With no match, stringClientID
                  ' stays empty and is copied to the following rows with the same DPID, so they
                  ' all fail the AccountId check later.
                  ClientIDRows = DPID_ClientID_Table.Select("DPID ='" & View0.Item(i).Item(0) & "'")
                  If ClientIDRows.Length > 0 Then
                     stringClientID = ClientIDRows(0).Item("ClientId").ToString
                     View0.Item(i).Item(4) = stringClientID
                  End If

               Else
                  View0.Item(i).Item(4) = stringClientID
               End If
            Next
         End If
         Dim View1 As DataView
         View1 = New DataView(File_To_DataTable, "", "Column1", DataViewRowState.CurrentRows)
         View1.AllowEdit = True
         Dim headercheck0(6) As String
         Dim Row As String
         Row = ""

         j = 0
         For i = 0 To View1.Count - 1
            strlineno = View1.Item(i).Item(9)
            iErrorRow = 0
            ' For the AccountId option, column 0 already holds the account, so it is copied into
            ' column 4. The blank-AccountId check below then depends only on column 0.
            If theFileUploadForm.cboOptions.Text = "AccountId-ISIN Holding Update Qty" Then
               View1.Item(i).Item(4) = View1.Item(i).Item(0)
            End If
            If View1.Item(i).Item(0) = "" Then
               theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row " & strlineno)
               iErrorRow = iErrorRow + 1
            End If
            If View1.Item(i).Item(1) = "" Then
               theFileUploadForm.lstValidationError.Items.Add("ISIN field blank in Row " & strlineno)
               iErrorRow = iErrorRow + 1
            End If
            If Not IsNumeric(View1.Item(i).Item(2)) Then
               theFileUploadForm.lstValidationError.Items.Add("Quantity field should have a numeric value in Row" & strlineno)
               iErrorRow = iErrorRow + 1
            End If
            ' For the DPID option, column 4 is blank exactly when the first pass found no ClientId
            ' for that DPID.
            If View1.Item(i).Item(4) = "" Then
               theFileUploadForm.lstValidationError.Items.Add("Failed to fetch AccountId for the DPID in Row " & strlineno)
               iErrorRow = iErrorRow + 1
            End If
            If strISIN <> Trim(View1.Item(i).Item(1)) Then
               strISIN = Trim(View1.Item(i).Item(1))
               iissetScripCode = False
               iissetToken = False
               iissetTokenMCXSXCM = False
               stringScripCode = ""
               stringToken = ""
               stringTokenMCXSXCM = ""
               strSuffix = ""

               ISINRows = ISINmasTable1.Select("ISIN='" & Replace(Trim(strISIN), "'", "''") & "'")
               If ISINRows.Length > 0 Then
                  If ISINRows(0).Item("Scripcode").ToString <> "" Then
                     stringScripCode = ISINRows(0).Item("Scripcode").ToString
                     iissetScripCode = True
                     View1.Item(i).Item(5) = stringScripCode
                  Else

                     ' This uses the same BSE fallback as the holdings check, except that the
                     ' second band stops below 800000 here rather than at 820001.
                     BSERow = ISINBSETable.Select("ISIN='" & Replace(Trim(View1.Item(i).Item(1)), "'", "''") & "' and ((Scripcode>='500000' and Scripcode<'600000') or (Scripcode>='700000' and Scripcode<'800000') or Scripcode>='900000')")
                     If BSERow.Length > 0 Then
                        stringScripCode = BSERow(0).Item("Scripcode").ToString
                        iissetScripCode = True
                        View1.Item(i).Item(5) = stringScripCode
                     End If
                  End If

                  If ISINRows(0).Item("Token").ToString <> "" Then
                     stringToken = ISINRows(0).Item("Token").ToString
                     iissetToken = True
                     View1.Item(i).Item(6) = stringToken
                  Else
                     ' Unlike the holdings check, a missing master token adds no message here
                     ' before the SecurityTable fallback.
                     BSERow = SecurityTable.Select("ISIN='" & Replace(Trim(View1.Item(i).Item(1)), "'", "''") & "' AND ActiveScrip='1' AND Series<>'BL' AND Series<>'IL'")
                     If BSERow.Length > 0 Then
                        stringToken = BSERow(0).Item("Token").ToString
                        iissetToken = True
                        View1.Item(i).Item(6) = stringToken
                     End If
                  End If
                  If ISINRows(0).Item("Token_MCXSX_CM").ToString <> "" Then
                     stringTokenMCXSXCM = ISINRows(0).Item("Token_MCXSX_CM").ToString
                     iissetTokenMCXSXCM = True
                     View1.Item(i).Item(7) = stringTokenMCXSXCM
                  End If
               End If

               Dim str_HaircutFromTable As String

               str_HaircutFromTable = ""
               ' The setting is read again for each new ISIN. The haircut lookup runs only when it
               ' equals Y in any letter case.
               fetche_config_value("DPIDHOLDINGHAIRCUT", str_HaircutFromTable)
               If UCase(str_HaircutFromTable) = "Y" Then
                  ' Column 11 is cleared first, so an ISIN with no haircut match ends up blank
                  ' rather than keeping the file's value.
                  View1.Item(i).Item(11) = ""
                  If stringScripCode <> "" Then
                     ' The scrip code takes precedence. The Token lookup is tried only when no
                     ' scrip code was resolved, and only the first match's second column is used.
                     ISINRows = HaircutTable.Select("Scripcode='" & stringScripCode & "'")
                     If ISINRows.Length > 0 Then
                        ' Val turns the table value into a number, so non-numeric text becomes 0.
                        View1.Item(i).Item(11) = Val(ISINRows(0).Item(1))
                     End If
                  ElseIf stringToken <> "" Then
                     ISINRows = HaircutTable.Select("Token='" & stringToken & "'")
                     If ISINRows.Length > 0 Then
                        View1.Item(i).Item(11) = Val(ISINRows(0).Item(1))
                     End If
                  End If

                  ' strSuffix keeps the haircut so that rows repeating this ISIN get the same
                  ' value in column 11.
                  strSuffix = View1.Item(i).Item(11)

               End If
            Else
               If iissetScripCode = True Then View1.Item(i).Item(5) = stringScripCode
               If iissetToken = True Then View1.Item(i).Item(6) = stringToken
               If iissetTokenMCXSXCM = True Then View1.Item(i).Item(7) = stringTokenMCXSXCM
               View1.Item(i).Item(11) = strSuffix

            End If
            If Not iissetScripCode And Not iissetToken And Not iissetTokenMCXSXCM Then
               theFileUploadForm.lstValidationError.Items.Add("ISIN does not match with any of the Contract files " & View1.Item(i).Item(1))
               iErrorRow = iErrorRow + 1

            End If

            ' As in the holdings check, failures are marked by the sentinel in column 0 and
            ' counted once per row, while passing rows add to om_count.
            If iErrorRow <> 0 Then
               View1.Item(i).Item(0) = "VALIDATE_ERROR"
               lValidateErrorCount = lValidateErrorCount + 1

               theFileUploadForm.lstValidationError.Items.Add(View1.Item(i).Item(10))
               theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
            Else
               om_count = om_count + 1
            End If
         Next
      Catch ex As Exception
         ' Any exception stops both passes at that point and shows only its message.
         MsgBox(ex.Message())
      End Try
   End Function

   ''' <summary>
   ''' Checks one comma-separated position line. iErrorRow is ByRef and only ever added to here, so
   ''' a nonzero value on entry also sends the row to the failure block, even for an empty line.
   ''' </summary>
   Public Function CheckClientPositionNSEFO(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
      ' A runtime error jumps past the failure count at the end; the handler counts such a row.
      On Error GoTo ErrHandl
      ' An empty line skips all field checks, but it still reaches the failure block below.
      If strRow <> "" Then
         Dim strLine() As String
         Dim i As Integer
         Dim strErrorMessage As String, lcount As Long
         Dim idatatype As Integer
         Dim iCheckNumber As Integer
         Dim iCheckFloatNumber As Double
         Dim iCheckDate As Date
         'Do validations
         strLine = Split(strRow, ",")
         ' A row with no comma shows a message, is counted as an error and returns.
         If UBound(strLine) = 0 Then
            MsgBox("Seperator has to be ','")
            iErrorRow = iErrorRow + 1
            lValidateErrorCount = lValidateErrorCount + 1
            Exit Function
         End If
         ' UBound below 11 means fewer than 12 fields; a line with 11 commas has UBound 11 and is
         ' checked field by field. A short line skips every field check but still reaches the
         ' failure block below.
         If UBound(strLine) < 11 Then
            theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
            iErrorRow = iErrorRow + 1

         Else
            If strLine(0) = "" Then
               theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row" & iline)
               iErrorRow = iErrorRow + 1
            End If
            ' Segment names must match exactly in lower case, so "NSE_FO" is rejected.
            If strLine(1) <> "nse_fo" And strLine(1) <> "ncx_fo" And strLine(1) <> "mcx_fo" And strLine(1) <> "cde_fo" And strLine(1) <> "mcx_sx" And strLine(1) <> "nsel_sm" And strLine(1) <> "mcx_cmfo" And strLine(1) <> "bcs_fo" Then
               theFileUploadForm.lstValidationError.Items.Add("Exchange Segemnt field to be set to nse_fo/ncx_fo/mcx_fo/cde_fo/mcx_sx/nsel_sm/mcx_cmfo/bcs_fo in Row " & iline)
               iErrorRow = iErrorRow + 1
            End If
            If strLine(2) = "" Then
               theFileUploadForm.lstValidationError.Items.Add("Symbol field blank in Row" & iline)
               iErrorRow = iErrorRow + 1
            Else
               ' 10 is the width limit passed to CheckWidth for Symbol; Instrument Name below is
               ' given 6.
               Call CheckWidth(strLine(2), 10, "Symbol", iline, False)
            End If
            If strLine(3) = "" Then
               theFileUploadForm.lstValidationError.Items.Add("Instrument Name field blank in Row" & iline)
               iErrorRow = iErrorRow + 1
            Else
               Call CheckWidth(strLine(3), 6, "Instrument Name", iline, False)
            End If
            ' Lines for nsel_sm skip the expiry, strike price and option type checks entirely.
            If strLine(1) <> "nsel_sm" Then
               If strLine(4) = "" Then
                  theFileUploadForm.lstValidationError.Items.Add("Expiry Date field blank in Row" & iline)
                  iErrorRow = iErrorRow + 1
               Else
                  ' The expiry is upper-cased before CheckExpiryDate sees it.
                  Call CheckExpiryDate(UCase(strLine(4)), 6, "Expiry Date", iline)
               End If
               If strLine(5) = "" Then
                  theFileUploadForm.lstValidationError.Items.Add("StrikePrice field blank in Row" & iline)
                  iErrorRow = iErrorRow + 1
               Else
                  If Not IsNumeric(strLine(5)) Then
                     theFileUploadForm.lstValidationError.Items.Add("Strikeprice has to be numeric in Row " & iline)
                     iErrorRow = iErrorRow + 1
                  End If

               End If
               ' The first three letters of the instrument name choose the option type rule.
               ' "OPTIDX" needs PE, PA, CE or CA, "FUTSTK" needs XX, and any other prefix gets no
               ' option type check.
               If Mid(strLine(3), 1, 3) = "OPT" Then
                  If strLine(6) <> "PE" And strLine(6) <> "PA" And strLine(6) <> "CE" And strLine(6) <> "CA" Then
                     theFileUploadForm.lstValidationError.Items.Add("OptionType field to be PE/PA/CE/CA for OPT in Row" & iline)
                     iErrorRow = iErrorRow + 1

                  End If
               Else
                  If Mid(strLine(3), 1, 3) = "FUT" Then
                     If strLine(6) <> "XX" Then
                        theFileUploadForm.lstValidationError.Items.Add("OptionType field has to be XX for FUT in Row" & iline)
                        iErrorRow = iErrorRow + 1
                     End If
                  End If
               End If
            End If
            If strLine(1) = "mcx_fo" Then
               ' Fields 8 and 10 are checked only for mcx_fo. Because Val is used, non-numeric
               ' text becomes 0 and passes.
               If Val(strLine(8)) < 0 Or Val(strLine(10)) < 0 Then
                  theFileUploadForm.lstValidationError.Items.Add("Amount cannot have Negative value in Row" & iline)
                  iErrorRow = iErrorRow + 1
               End If
            End If
            Dim iProdexists As Integer
            ' The product in field 11 is trimmed and looked up in the sorted ProductList, as in
            ' the dataset check.
            iProdexists = Array.BinarySearch(ProductList, Trim(strLine(11)))
            If iProdexists < 0 Then
               theFileUploadForm.lstValidationError.Items.Add("Product Enabled to be " & strProductList & " in Row" & iline)
               iErrorRow = iErrorRow + 1
            End If
         End If

      End If
      ' A failing line adds one to lValidateErrorCount however many checks failed, and the raw
      ' line is echoed under its messages.
      If iErrorRow <> 0 Then
         lValidateErrorCount = lValidateErrorCount + 1
         theFileUploadForm.lstValidationError.Items.Add(strRow)
         theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")

      End If
      Exit Function
' The handler shows the runtime error's text. Unlike the normal failure path, it does not add the
' raw line to the error list.
ErrHandl:
      MsgBox(Err.Description)
      iErrorRow = iErrorRow + 1
      lValidateErrorCount = lValidateErrorCount + 1
   End Function

End Module
