' Validates the rows of an uploaded OFS file and writes one message per failed check into the
' upload form's validation list. The two table-based functions walk the shared File_To_DataTable
' by index and reset the shared iErrorRow for each row. On any failure they overwrite column 0
' with "VALIDATE_ERROR", add one to lValidateErrorCount and echo a trailing column; a row that
' passes adds one to om_count. CheckOFSScripBasket instead checks one pipe-delimited text line per
' call and reports through a ByRef error count. These counters are only ever increased in this
' code, so callers must reset them before a run.
Option Strict Off
Option Explicit On

Imports System
Imports System.Data.OleDb
Imports OmneStreamEngine
Imports OmneVerse
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel


Partial Module modGeneral


    ''' <summary>
    ''' Checks every row against the add/modify company issue layout. Column 37 holds the row label
    ''' used in messages, and column 38 holds the text echoed after a failed row. Every check runs
    ''' on every row, so one row can produce many messages, but lValidateErrorCount grows by only
    ''' one per failing row. No return value is assigned, so the function returns Nothing; its
    ''' results live in the table, the list and the counters.
    ''' </summary>
    Function Check_OFS_Add_Modify_Company_Issue(ByVal strMode As String)

        Dim iRowCount As Integer
        Dim i As Integer
        Dim strExcelRow As String

        Try

            ' Read once before the loop; the loop changes only column 0 and adds no rows, so the
            ' count stays valid.
            iRowCount = File_To_DataTable.Rows.Count
            For i = 0 To iRowCount - 1 Step 1
                ' iErrorRow is shared state and must be zeroed for each row; without this, one bad
                ' row would mark every later row as failed.
                iErrorRow = 0
                ' With Option Strict Off the cell converts implicitly to String; it serves only as
                ' the row label in messages.
                strExcelRow = File_To_DataTable.Rows(i).Item(37)

                If Trim(File_To_DataTable.Rows(i).Item(0)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Company Id field is blank in Row " & strExcelRow)
                    iErrorRow = iErrorRow + 1

                End If

                If Trim(File_To_DataTable.Rows(i).Item(1)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Symbol field is blank in Row " & strExcelRow)
                    iErrorRow = iErrorRow + 1

                End If

                If (Trim(File_To_DataTable.Rows(i).Item(2)) = "") Then
                    theFileUploadForm.lstValidationError.Items.Add("Group field is blank in Row " & strExcelRow)
                    iErrorRow = iErrorRow + 1
                End If

                If Trim(File_To_DataTable.Rows(i).Item(3)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("SymbolName field is blank in Row " & strExcelRow)
                    iErrorRow = iErrorRow + 1
                End If


                If Trim(File_To_DataTable.Rows(i).Item(4)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Issue_Type field is blank in Row " & strExcelRow)
                    iErrorRow = iErrorRow + 1
                End If

                If Trim(File_To_DataTable.Rows(i).Item(5)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Instrument_Type field is blank in Row " & strExcelRow)
                    iErrorRow = iErrorRow + 1
                End If

                If Trim(File_To_DataTable.Rows(i).Item(6)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Face_Value field is blank in Row " & strExcelRow)
                    iErrorRow = iErrorRow + 1
                End If

                ' IsNumeric rejects an empty cell, so a blank numeric column is reported as
                ' non-numeric. For example, "" fails and " 12.5" passes.
                If Not IsNumeric(File_To_DataTable.Rows(i).Item(7)) Then
                    theFileUploadForm.lstValidationError.Items.Add("Low_Band to be Numeric in Row " & strExcelRow)
                    iErrorRow = iErrorRow + 1
                End If

                If Not IsNumeric(File_To_DataTable.Rows(i).Item(8)) Then
                    theFileUploadForm.lstValidationError.Items.Add("High_Band field to be Numeric in Row " & strExcelRow)
                    iErrorRow = iErrorRow + 1
                End If
                ' A False result from ddmmyyyy counts as a bad date. CStr on a DBNull cell raises
                ' an exception, which ends the whole loop in the Catch below.
                If Not ddmmyyyy(CStr(File_To_DataTable.Rows(i).Item(9))) Then
                    theFileUploadForm.lstValidationError.Items.Add("Open_Date to be in format dd/MM/yyyy in Row " & strExcelRow)
                    iErrorRow = iErrorRow + 1

                End If

                If Not ddmmyyyy(CStr(File_To_DataTable.Rows(i).Item(10))) Then
                    theFileUploadForm.lstValidationError.Items.Add("Close_Date to be in format dd/MM/yyyy in Row " & strExcelRow)
                    iErrorRow = iErrorRow + 1

                End If

                If Not ddmmyyyy(CStr(File_To_DataTable.Rows(i).Item(11))) Then
                    theFileUploadForm.lstValidationError.Items.Add("Final_Mod_Date to be in format dd/MM/yyyy in Row " & strExcelRow)
                    iErrorRow = iErrorRow + 1

                End If

                ' Close_Date (column 10) is the first argument and Open_Date (column 9) the
                ' second. Any result from Comparedate other than the string "1" counts as a
                ' failure, including whatever it returns for equal or unreadable dates.
                If Comparedate(CStr(File_To_DataTable.Rows(i).Item(10)), CStr(File_To_DataTable.Rows(i).Item(9))) <> "1" Then
                    theFileUploadForm.lstValidationError.Items.Add("Close Date to be greater then Open Date in Row " & strExcelRow)
                    iErrorRow = iErrorRow + 1
                End If

                ' Same pattern, with Final_Mod_Date (column 11) as the first argument and
                ' Open_Date (column 9) as the second.
                If Comparedate(CStr(File_To_DataTable.Rows(i).Item(11)), CStr(File_To_DataTable.Rows(i).Item(9))) <> "1" Then
                    theFileUploadForm.lstValidationError.Items.Add("Open Date to be greater then Final_Mod_Date in Row " & strExcelRow)
                    iErrorRow = iErrorRow + 1
                End If

                ' Close_Date (column 10) is compared first and Final_Mod_Date (column 11) second,
                ' so the three date checks depend on this argument order.
                If Comparedate(CStr(File_To_DataTable.Rows(i).Item(10)), CStr(File_To_DataTable.Rows(i).Item(11))) <> "1" Then
                    theFileUploadForm.lstValidationError.Items.Add("Close Date to be greater then Final_Mod_Date in Row " & strExcelRow)
                    iErrorRow = iErrorRow + 1
                End If

                If Not IsNumeric(File_To_DataTable.Rows(i).Item(12)) Then
                    theFileUploadForm.lstValidationError.Items.Add("Bid_Lot to be Numeric in Row " & strExcelRow)
                    iErrorRow = iErrorRow + 1
                End If

                If Not IsNumeric(File_To_DataTable.Rows(i).Item(13)) Then
                    theFileUploadForm.lstValidationError.Items.Add("Issue_Size to be Numeric in Row " & strExcelRow)
                    iErrorRow = iErrorRow + 1
                End If

                If Not IsNumeric(File_To_DataTable.Rows(i).Item(14)) Then
                    theFileUploadForm.lstValidationError.Items.Add("Min_Bid_Amt to be Numeric in Row " & strExcelRow)
                    iErrorRow = iErrorRow + 1
                End If

                If Not IsNumeric(File_To_DataTable.Rows(i).Item(15)) Then
                    theFileUploadForm.lstValidationError.Items.Add("Mult_Qty to be Numeric in Row " & strExcelRow)
                    iErrorRow = iErrorRow + 1
                End If

                ' Only the trimmed values Y and N pass here. "Y " passes because Trim removes the
                ' space, while "Yes" fails.
                If Trim(File_To_DataTable.Rows(i).Item(16)) <> "Y" And Trim(File_To_DataTable.Rows(i).Item(16)) <> "N" Then
                    theFileUploadForm.lstValidationError.Items.Add("Is_Quasalix_Cert to be Y/N in Row " & strExcelRow)
                    iErrorRow = iErrorRow + 1
                End If

                If Trim(File_To_DataTable.Rows(i).Item(17)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Issue_Notes field is blank in Row " & strExcelRow)
                    iErrorRow = iErrorRow + 1
                End If

                If Trim(File_To_DataTable.Rows(i).Item(18)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Prospectus_URL field is blank in Row " & strExcelRow)
                    iErrorRow = iErrorRow + 1
                End If

                If Not IsNumeric(File_To_DataTable.Rows(i).Item(19)) Then
                    theFileUploadForm.lstValidationError.Items.Add("Start_App_No to be Numeric in Row " & strExcelRow)
                    iErrorRow = iErrorRow + 1
                End If

                If Not IsNumeric(File_To_DataTable.Rows(i).Item(20)) Then
                    theFileUploadForm.lstValidationError.Items.Add("End_App_No to be Numeric in Row " & strExcelRow)
                    iErrorRow = iErrorRow + 1
                End If

                If Trim(File_To_DataTable.Rows(i).Item(21)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Close_Time field is blank in Row " & strExcelRow)
                    iErrorRow = iErrorRow + 1
                Else

                End If

                If Trim(File_To_DataTable.Rows(i).Item(22)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Cheque_Or_DD field is blank in Row " & strExcelRow)
                    iErrorRow = iErrorRow + 1
                End If

                If Trim(File_To_DataTable.Rows(i).Item(23)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Cheque_Branch field is blank in Row " & strExcelRow)
                    iErrorRow = iErrorRow + 1
                End If

                If Trim(File_To_DataTable.Rows(i).Item(24)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Cheque_Payable_To field is blank in Row " & strExcelRow)
                    iErrorRow = iErrorRow + 1
                End If

                If Not IsNumeric(File_To_DataTable.Rows(i).Item(25)) Then
                    theFileUploadForm.lstValidationError.Items.Add("Retail_Limit field is blank in Row " & strExcelRow)
                    iErrorRow = iErrorRow + 1
                End If

                If Not IsNumeric(File_To_DataTable.Rows(i).Item(26)) Then
                    theFileUploadForm.lstValidationError.Items.Add("Non_Inst_Limit to be Numeric in Row " & strExcelRow)
                    iErrorRow = iErrorRow + 1
                End If

                If Not IsNumeric(File_To_DataTable.Rows(i).Item(27)) Then
                    theFileUploadForm.lstValidationError.Items.Add("IPO_Partial_Price to be Numeric in Row " & strExcelRow)
                    iErrorRow = iErrorRow + 1
                End If
                If Not IsNumeric(File_To_DataTable.Rows(i).Item(28)) Then
                    theFileUploadForm.lstValidationError.Items.Add("IPO_Discount_Perc to be Numeric in Row " & strExcelRow)
                    iErrorRow = iErrorRow + 1
                End If
                If Not IsNumeric(File_To_DataTable.Rows(i).Item(29)) Then
                    theFileUploadForm.lstValidationError.Items.Add("TickSize to be Numeric in Row " & strExcelRow)
                    iErrorRow = iErrorRow + 1
                End If
                If Not IsNumeric(File_To_DataTable.Rows(i).Item(30)) Then
                    theFileUploadForm.lstValidationError.Items.Add("ChequeNoRangeStart to be Numeric in Row " & strExcelRow)
                    iErrorRow = iErrorRow + 1
                End If
                If Not IsNumeric(File_To_DataTable.Rows(i).Item(31)) Then
                    theFileUploadForm.lstValidationError.Items.Add("ChequeNoRangeEnd to be Numeric in Row " & strExcelRow)
                    iErrorRow = iErrorRow + 1
                End If

                ' Only the trimmed values V and P pass for Disc_VP.
                If Trim(File_To_DataTable.Rows(i).Item(32)) <> "V" And Trim(File_To_DataTable.Rows(i).Item(32)) <> "P" Then
                    theFileUploadForm.lstValidationError.Items.Add("Disc_VP field to be V/P in Row " & strExcelRow)
                    iErrorRow = iErrorRow + 1
                End If
                If Trim(File_To_DataTable.Rows(i).Item(34)) <> "Y" And Trim(File_To_DataTable.Rows(i).Item(34)) <> "N" Then
                    theFileUploadForm.lstValidationError.Items.Add("CutoffAllowed to be set to Y/N Row " & strExcelRow)
                    iErrorRow = iErrorRow + 1
                End If
                ' These are the same two exchange values the other two functions accept.
                If Trim(File_To_DataTable.Rows(i).Item(35)) <> "nse_ipo" And Trim(File_To_DataTable.Rows(i).Item(35)) <> "bse_ipo" Then
                    theFileUploadForm.lstValidationError.Items.Add("Exchange to be nse_ipo or bse_ipo in Row " & strExcelRow)
                    iErrorRow = iErrorRow + 1
                End If
                ' Example: a row with a blank Symbol and a non-numeric Bid_Lot reaches here with
                ' iErrorRow at 2. It has already added two messages and now adds column 38 and a
                ' separator, and lValidateErrorCount rises by 1.
                If iErrorRow <> 0 Then
                    ' Overwriting column 0 replaces the Company Id in the table, so the marker is
                    ' the per-row failure flag kept with the data.
                    File_To_DataTable.Rows(i).Item(0) = "VALIDATE_ERROR"
                    lValidateErrorCount = lValidateErrorCount + 1
                    theFileUploadForm.lstValidationError.Items.Add(File_To_DataTable.Rows(i).Item(38))
                    theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
                Else
                    ' om_count counts passing rows only. Passing and failing rows add up to the
                    ' row count only when the loop runs to the end.
                    om_count = om_count + 1

                End If

            Next

        Catch ex As Exception
            ' Any exception ends the loop, so rows after the failing one stay unchecked and
            ' uncounted, and the function still returns normally.
            MsgBox(ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Validates broker application-number ranges row by row. Column 6 gives the row label for
    ''' messages and column 7 the text echoed for a failed row. The per-row reset, the marking and
    ''' the counting work as in the company issue check.
    ''' </summary>
    Function OFSBrokerAppNumRange()

        Dim iRowCount As Integer
        Dim i As Integer
        Dim strExcelRow As String


        Try
            iRowCount = File_To_DataTable.Rows.Count
            For i = 0 To iRowCount - 1 Step 1
                ' Reset per row for the same reason as in the company issue check.
                iErrorRow = 0

                ' Column 6 is used only as the label in messages.
                strExcelRow = File_To_DataTable.Rows(i).Item(6)

                If Trim(File_To_DataTable.Rows(i).Item(0)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Broker Id field is blank in Row " & strExcelRow)
                    iErrorRow = iErrorRow + 1
                End If
                If Trim(File_To_DataTable.Rows(i).Item(1)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("IssueId is blank in Row " & strExcelRow)
                    iErrorRow = iErrorRow + 1
                End If
                If Not IsNumeric(File_To_DataTable.Rows(i).Item(2)) Then
                    theFileUploadForm.lstValidationError.Items.Add("StartAppNo to be Numeric in Row " & strExcelRow)
                    iErrorRow = iErrorRow + 1
                End If
                If Not IsNumeric(File_To_DataTable.Rows(i).Item(3)) Then
                    theFileUploadForm.lstValidationError.Items.Add("EndAppNo to be Numeric in Row " & strExcelRow)
                    iErrorRow = iErrorRow + 1
                End If
                ' Val reads a leading number and gives 0 for text, so this check still runs when a
                ' field has already failed as non-numeric. Example: a start of "500" and an end of
                ' "100" gives 500 > 100 and adds an error. Equal start and end values pass.
                If Val(File_To_DataTable.Rows(i).Item(2)) > Val(File_To_DataTable.Rows(i).Item(3)) Then
                    theFileUploadForm.lstValidationError.Items.Add("StartAppNo to be less then EndAppNo in Row " & strExcelRow)
                    iErrorRow = iErrorRow + 1
                End If

                If Trim(File_To_DataTable.Rows(i).Item(4)) <> "nse_ipo" And Trim(File_To_DataTable.Rows(i).Item(4)) <> "bse_ipo" Then
                    theFileUploadForm.lstValidationError.Items.Add("Exchange to be nse_ipo or bse_ipo in Row " & strExcelRow)
                    iErrorRow = iErrorRow + 1
                End If

                ' One failing row adds one to lValidateErrorCount however many of its checks
                ' failed.
                If iErrorRow <> 0 Then
                    File_To_DataTable.Rows(i).Item(0) = "VALIDATE_ERROR"
                    lValidateErrorCount = lValidateErrorCount + 1
                    theFileUploadForm.lstValidationError.Items.Add(File_To_DataTable.Rows(i).Item(7))
                    theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
                Else
                    om_count = om_count + 1
                End If

            Next

        Catch ex As Exception
            ' As above, an exception stops the loop for all remaining rows.
            MsgBox(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Checks one line of a pipe-delimited scrip basket: a scripcode, an optional margin rate and
    ''' an optional exchange segment. The caller supplies the line number for messages and its own
    ''' error counter by reference. This function only adds to that counter, so the caller must zero
    ''' it for each line. The parameter hides the shared iErrorRow used by the other two functions.
    ''' </summary>
    Function CheckOFSScripBasket(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        ' A runtime error jumps to L0, and the function ends there without resuming.
        On Error GoTo L0

        If strRow <> "" Then
            Dim sData() As String
            ' Example: "ABC|1.5|nse_ipo" gives UBound 2, and "ABC|" gives UBound 1 with an empty
            ' second field.
            sData = Split(strRow, "|")

            ' A line with no pipe shows a message box, is counted as an error and leaves.
            If UBound(sData) = 0 Then
                MsgBox("Seperator has to be '|'")
                iErrorRow = iErrorRow + 1
                ' This exit skips the counting block below, so the line is counted once here and
                ' its text is not echoed.
                lValidateErrorCount = lValidateErrorCount + 1
                Exit Function
            End If
            ' sData(1) always exists from here, because a single-field line has already left;
            ' fields after the third are never read.
            If UBound(sData) >= 1 Or UBound(sData) <= 2 Then
                If sData(0) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Scripcode cannot be blank Row" & CStr(iline))
                    iErrorRow = iErrorRow + 1
                End If

                ' An empty margin rate is allowed; only a non-empty one must be numeric.
                If sData(1) <> "" Then
                    If Not IsNumeric(sData(1)) Then
                        theFileUploadForm.lstValidationError.Items.Add("Margin Rate value has to be numeric in Row" & CStr(iline))
                        iErrorRow = iErrorRow + 1
                    End If
                End If

                ' The segment is checked only when a third field is present, so "ABC|1.5" passes
                ' without one.
                If UBound(sData) >= 2 Then
                    If sData(2) <> "nse_ipo" And sData(2) <> "bse_ipo" Then
                        theFileUploadForm.lstValidationError.Items.Add("Exchange Segment to be nse_ipo or bse_ipo in Row" & CStr(iline))
                        iErrorRow = iErrorRow + 1
                    End If
                End If

            Else
                theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & CStr(iline))
                iErrorRow = iErrorRow + 1
            End If
        End If

        ' An empty strRow reaches here with no new messages. It is counted only if the caller's
        ' iErrorRow was already nonzero on entry.
        If iErrorRow <> 0 Then
            lValidateErrorCount = lValidateErrorCount + 1

            ' The raw line is echoed so the failing input can be seen next to its messages.
            theFileUploadForm.lstValidationError.Items.Add(strRow)

            theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
        End If
        Exit Function

L0:
        ' Any runtime error in this function shows its description and leaves the function. The
        ' line is then counted as an error but not listed.
        MsgBox(Err.Description)
        ' Both counters are raised so the failed line still counts toward the totals.
        iErrorRow = iErrorRow + 1
        lValidateErrorCount = lValidateErrorCount + 1
    End Function


End Module
