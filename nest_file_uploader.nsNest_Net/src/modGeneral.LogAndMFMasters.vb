' Checks pipe-separated upload rows, writes the on-screen and file logs, and loads two mutual fund
' security files into in-memory tables. The two row checkers split a row on "|", add one message
' per problem to the form's validation list and raise the caller's ByRef iErrorRow. When a row
' ends with a nonzero tally, they also raise the shared lValidateErrorCount once and echo the row.
' WriteLog and WriteLog1 put the newest entry first in the shared data and color lists, and
' UpdateLog and UpdateLog_hold build their summary lines through WriteLog. The two master loaders
' rebuild their table, read the file from sAppPath after its header line, and set a ready flag
' only after every line is loaded.
Option Strict Off
Option Explicit On

Imports System.IO
Imports VB = Microsoft.VisualBasic

Partial Module modGeneral
    ''' <summary>
    ''' Validates one row of the delete-allowed-groups upload: category, segment, instrument name,
    ''' symbol, expiry, buy/sell and product by field position. Fields past the end of a short row
    ''' are skipped, not reported. iErrorRow is only ever added to here, so the caller must zero it
    ''' per row; a nonzero value passed in also triggers the row echo at the end. An empty strRow is
    ''' not checked at all.
    ''' </summary>
    Public Function CheckDeleteAllowedGroups(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        Dim arrLine() As String
        Try
            If strRow <> "" Then
                arrLine = Split(strRow, "|")
                ' A row with no pipe shows a message box, is counted in lValidateErrorCount and
                ' returns before the error tally below.
                If UBound(arrLine) = 0 Then
                    MsgBox("Seperator has to be '|'")
                    iErrorRow = iErrorRow + 1
                    lValidateErrorCount = lValidateErrorCount + 1
                    Exit Function
                ElseIf UBound(arrLine) >= 1 Then
                    ' With the broker-postfix box ticked, the category is looked up with "-" and
                    ' BrokerCode appended. For example, a first field " ABC " is trimmed and
                    ' looked up as "ABC-" followed by BrokerCode. The lookup is an exact Contains
                    ' match, which is why the message warns about case.
                    If theFileUploadForm.chkPostFixBroker.Checked Then
                        If ArrCategory.Contains(Trim(arrLine(0)) & "-" & BrokerCode) = False Then
                            theFileUploadForm.lstValidationError.Items.Add(Trim(arrLine(0)) & "-" & BrokerCode & " Category doesn't exist. Category is Case Sensitive. " & ", Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    Else
                        If ArrCategory.Contains(Trim(arrLine(0))) = False Then
                            theFileUploadForm.lstValidationError.Items.Add(Trim(arrLine(0)) & " Category doesn't exist. Category is Case Sensitive. " & ", Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                    Dim ind As Integer
                    ' BinarySearch assumes SegmentList is sorted and returns a negative index when
                    ' there is no exact match. The segment field is searched untrimmed, so
                    ' surrounding spaces make a valid segment fail.
                    ind = Array.BinarySearch(SegmentList, arrLine(1))
                    If ind < 0 Then


                        theFileUploadForm.lstValidationError.Items.Add("Segemnt Enabled to be " & strSegmentList & " in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                    If UBound(arrLine) >= 2 Then
                        If arrLine(2) <> "" Then
                            ' Only non-blank values are handed to CheckWidth, with a limit of 6
                            ' for the instrument name. iErrorRow is not passed, so this call does
                            ' not change the tally here.
                            CheckWidth(arrLine(2), 6, "Instrument Name", iline, False)
                        End If
                    End If
                    If UBound(arrLine) >= 3 Then
                        If Trim(arrLine(3)) <> "" Then
                            ' The symbol is trimmed before both the blank test and the width check
                            ' of 10.
                            CheckWidth(Trim(arrLine(3)), 10, "Symbol", iline, False)
                        End If
                    End If
                    If UBound(arrLine) >= 4 Then
                        If arrLine(4) = "" Then

                        End If
                    End If
                    If UBound(arrLine) >= 5 Then
                        If arrLine(5) = "" Then

                        End If
                    End If
                    If UBound(arrLine) >= 6 Then
                        If arrLine(6) = "" Then

                        End If
                    End If
                    If UBound(arrLine) >= 7 Then
                        If arrLine(7) <> "" Then
                            ' A blank expiry is accepted; any other text must pass ddmmyyyy.
                            If ddmmyyyy(arrLine(7)) = False Then
                                theFileUploadForm.lstValidationError.Items.Add("Expiry date to be in format dd/MM/yyyy in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If

                        End If
                    End If
                    If UBound(arrLine) >= 8 Then
                        If arrLine(8) <> "" Then
                            ' The value is trimmed before comparison, so " B " passes, while "b"
                            ' fails because the comparison is plain string equality.
                            If Trim(arrLine(8)) <> "B" And Trim(arrLine(8)) <> "S" Then
                                theFileUploadForm.lstValidationError.Items.Add("Buy/Sell field to be B or S or Blank if Both in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If
                    If UBound(arrLine) >= 9 Then
                        If arrLine(9) <> "" Then
                            ' The product field is trimmed before the search, and ProductList must
                            ' be sorted for BinarySearch to find it.
                            ind = Array.BinarySearch(ProductList, Trim(arrLine(9)))
                            If ind < 0 Then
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
            ' lValidateErrorCount counts failing rows, not messages: a row with three problems
            ' adds three to iErrorRow but one here. The raw row and a divider follow its messages
            ' in the list.
            If iErrorRow <> 0 Then
                lValidateErrorCount = lValidateErrorCount + 1
                theFileUploadForm.lstValidationError.Items.Add(strRow)
                theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
            End If
        Catch ex As Exception
            ' Any exception is shown in a message box and counted as one more row error and one
            ' more failing row.
            MsgBox(ex.Message)
            iErrorRow = iErrorRow + 1
            lValidateErrorCount = lValidateErrorCount + 1
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Validates one branch row: field 0 is the branch id, field 1 the branch name. It uses the
    ''' same tally, echo and exception handling as CheckDeleteAllowedGroups.
    ''' </summary>
    Public Function CheckAddBranch(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        Dim arrLine() As String
        Try
            If strRow <> "" Then
                arrLine = Split(strRow, "|")
                If UBound(arrLine) = 0 Then
                    MsgBox("Seperator has to be '|'")
                    iErrorRow = iErrorRow + 1
                    lValidateErrorCount = lValidateErrorCount + 1
                    Exit Function
                ElseIf UBound(arrLine) >= 1 Then
                    If arrLine(0) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Branch Id field blank in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                        ' The id is compared with its upper-case copy, and any difference is
                        ' reported. The width limit of 20 is checked only when the case test
                        ' passes. For example, "br01|Main" gets the upper-case message and no
                        ' width check.
                        If StrComp(arrLine(0), UCase(arrLine(0))) <> 0 Then
                            theFileUploadForm.lstValidationError.Items.Add("Branch Id field has to be in Upper Case in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        Else
                            CheckWidth(arrLine(0), 20, "Branch Id", iline, False)

                        End If
                    End If
                    ' The blank test trims the name, but CheckWidth receives it untrimmed, so
                    ' trailing spaces count toward the 30-character limit.
                    If Trim(arrLine(1)) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Branch Name field blank in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                        CheckWidth(arrLine(1), 30, "Branch Name", iline, False)
                    End If

                Else
                    theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                    iErrorRow = iErrorRow + 1
                End If

            End If
            If iErrorRow <> 0 Then
                lValidateErrorCount = lValidateErrorCount + 1
                theFileUploadForm.lstValidationError.Items.Add(strRow)
                theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            iErrorRow = iErrorRow + 1
            lValidateErrorCount = lValidateErrorCount + 1
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Adds a timestamped line to the top of the on-screen log, rebinds the list, then forwards the
    ''' text to ReqSendLog and writeto_log.
    ''' </summary>
    Public Sub WriteLog(ByVal strString As String, Optional ByVal srOpt As String = "")
        Try

            ' Inserting at index 0 keeps the newest entry first. The time uses 12-hour hh with an
            ' AM/PM marker, e.g. "05-03-2024 02:15:09 PM: text".
            data.Insert(0, (Format(Now, "dd-MM-yyyy hh:mm:ss tt") & ": " & strString))
            ' Only "", "Error" and the spelling "Sucess" add a colour. The colour goes in at index
            ' 0 so it sits at the same position as its data line.
            If srOpt = "" Then
                color.Insert(0, System.Drawing.Color.Black)
            ElseIf srOpt = "Error" Then
                color.Insert(0, System.Drawing.Color.Red)
            ElseIf srOpt = "Sucess" Then
                color.Insert(0, System.Drawing.Color.Blue)
            End If
            ' The list is bound to a fresh array copy, so it only shows new lines when the
            ' DataSource is set again here.
            theMDIform.lstLogs.DataSource = data.ToArray
            theMDIform.lstLogs.Update()
            ReqSendLog(strString)
            writeto_log(Now & ": " & strString)
        Catch ex As Exception
            MsgBox(ex.Message)
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' Same on-screen logging as WriteLog, but the text is not passed to ReqSendLog or writeto_log.
    ''' </summary>
    Public Sub WriteLog1(ByVal strString As String, Optional ByVal srOpt As String = "")
        Try

            data.Insert(0, (Format(Now, "dd-MM-yyyy hh:mm:ss tt") & ": " & strString))
            If srOpt = "" Then
                color.Insert(0, System.Drawing.Color.Black)
            ElseIf srOpt = "Error" Then
                color.Insert(0, System.Drawing.Color.Red)
            ElseIf srOpt = "Sucess" Then
                color.Insert(0, System.Drawing.Color.Blue)
            End If
            theMDIform.lstLogs.DataSource = data.ToArray
            theMDIform.lstLogs.Update()
        Catch ex As Exception
            MsgBox(ex.Message)
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' Builds the end-of-upload summary from the failure list's item count and the text after the
    ''' first comma in sMsg, which is taken as the record count. If sMsg has no comma, InStr gives 0
    ''' and the whole string is used. Any exception is swallowed, so a failed summary leaves no log
    ''' line.
    ''' </summary>
    Public Function UpdateLog(ByVal sMsg As String)
        Try
            If theFileUploadForm.lstUpdationFailure.Items.Count > 0 Then
                ' For these options the failure count is the failure list's item count divided by
                ' 3 and truncated. That count is also subtracted from the uploaded count.
                If Trim(theFileUploadForm.cboOptions.Text) = "PS03 File Upload-nfo" Or Trim(theFileUploadForm.cboOptions.Text) = "PS04 File Upload-nfo" Or Trim(theFileUploadForm.cboOptions.Text) = "PS03 File Upload ncdex" _
                    Or Trim(theFileUploadForm.cboOptions.Text) = "PS03 File Upload BINX" Then
                    WriteLog(Trim(theFileUploadForm.cboOptions.Text) & " File Uploaded. But failed to update " & Math.Truncate(theFileUploadForm.lstUpdationFailure.Items.Count / 3) & ". Pls Check the log.", "Error")
                    WritetoFullLog(Trim(theFileUploadForm.cboOptions.Text) & " File Uploaded. But failed to update " & Math.Truncate(theFileUploadForm.lstUpdationFailure.Items.Count / 3) & ".")
                    ' Subtraction binds tighter than &, so the number after the comma is converted
                    ' and reduced before it is joined into the text. For example, sMsg "x,100"
                    ' with 7 failure-list items gives 2 failed and "98 Records Uploaded
                    ' Successfully".
                    WriteLog(Trim(theFileUploadForm.cboOptions.Text) & " File Uploaded. " & Mid(sMsg, InStr(sMsg, ",") + 1, Len(sMsg)) - Math.Truncate(theFileUploadForm.lstUpdationFailure.Items.Count / 3) & " Records Uploaded Successfully", "Sucess")
                    WritetoFullLog(Trim(theFileUploadForm.cboOptions.Text) & " File Uploaded. " & Mid(sMsg, InStr(sMsg, ",") + 1, Len(sMsg)) - Math.Truncate(theFileUploadForm.lstUpdationFailure.Items.Count / 3) & " Records Uploaded Successfully")
                ElseIf Trim(theFileUploadForm.cboOptions.Text) = "Clear and Upload ISIN - Holdings" Or Trim(theFileUploadForm.cboOptions.Text) = "ISIN - Holdings" Or Trim(theFileUploadForm.cboOptions.Text) = "Holdings Mutual Fund - BSE STAR" Then
                    WriteLog(Trim(theFileUploadForm.cboOptions.Text) & " File Uploaded. But failed to update " & theFileUploadForm.lstUpdationFailure.Items.Count & ". Pls Check the log.", "Error")
                    WritetoFullLog(Trim(theFileUploadForm.cboOptions.Text) & " File Uploaded. But failed to update " & theFileUploadForm.lstUpdationFailure.Items.Count & ".")
                    If Mid(sMsg, InStr(sMsg, ",") + 1, Len(sMsg)) > 0 Then
                        WriteLog(Trim(theFileUploadForm.cboOptions.Text) & " File Uploaded. " & Mid(sMsg, InStr(sMsg, ",") + 1, Len(sMsg)) & " Records Uploaded Successfully", "Sucess")
                    End If
                    If Mid(sMsg, InStr(sMsg, ",") + 1, Len(sMsg)) > 0 Then
                        WritetoFullLog(Trim(theFileUploadForm.cboOptions.Text) & " File Uploaded. " & Mid(sMsg, InStr(sMsg, ",") + 1, Len(sMsg)) & " Records Uploaded Successfully")
                    End If
                Else
                    ' For all other options, a failure means only the failure lines are written,
                    ' with no success count.
                    WriteLog(Trim(theFileUploadForm.cboOptions.Text) & " File Uploaded. But failed to update " & theFileUploadForm.lstUpdationFailure.Items.Count & ". Pls Check the log.", "Error")
                    WritetoFullLog(Trim(theFileUploadForm.cboOptions.Text) & " File Uploaded. But failed to update " & theFileUploadForm.lstUpdationFailure.Items.Count & ".")
                End If
            Else
                WriteLog(Trim(theFileUploadForm.cboOptions.Text) & " File Uploaded. : " & Mid(sMsg, InStr(sMsg, ",") + 1, Len(sMsg)) & " Records Uploaded.", "Sucess")
                WritetoFullLog(Trim(theFileUploadForm.cboOptions.Text) & " File Uploaded. : " & Mid(sMsg, InStr(sMsg, ",") + 1, Len(sMsg)) & " Records Uploaded.")
            End If

        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Same summary idea driven by the numeric lstUpdationFailure_hold. Here sMsg is written whole
    ''' as the record count, not split at a comma.
    ''' </summary>
    Public Function UpdateLog_hold(ByVal sMsg As String)
        If lstUpdationFailure_hold > 0 Then
            WriteLog("File Uploaded. But failed to update " & lstUpdationFailure_hold & ". Pls Check the log.", "Error")
        Else
            WriteLog("File Uploaded. : " & sMsg & " Records Uploaded.", "Sucess")
        End If
    End Function
    ''' <summary>
    ''' Writes each array element as one line to FullPath, creating or overwriting the file. It
    ''' returns True only after every line is written and the file is closed; otherwise it returns
    ''' False with the exception message in ErrInfo. A zero-length array has UBound -1, so the loop
    ''' is skipped and an empty file is written.
    ''' </summary>
    Public Function SaveTextToFile(ByVal arrRow() As String, ByVal FullPath As String, Optional ByRef ErrInfo As String = "") As Boolean
        Dim i As Long
        Dim filewrite As System.IO.StreamWriter
        Dim bAns As Boolean
        bAns = False
        Try
            filewrite = New System.IO.StreamWriter(FullPath)
            For i = 0 To UBound(arrRow)
                filewrite.WriteLine(arrRow(i))
            Next
            filewrite.Close()
            bAns = True
        Catch ex As Exception
            ErrInfo = ex.Message
        End Try
        Return bAns
    End Function

    ''' <summary>
    ''' Rebuilds MutualFundTable from mf_security.txt in the application folder. boolMF is set only
    ''' after every data line is loaded.
    ''' </summary>
    Public Function MutualFundMaster()
        Dim k As Integer
        Dim FileReader As System.IO.StreamReader

        k = 0

        Dim sStr As String
        Dim arrFile() As String
        Dim dr As DataRow

        Try
            CreateMutualFundtable()
            ' When the size check is switched on, compare_the_file_size can stop the load before
            ' the file is opened.
            If boolcontract_size Then
                If Not compare_the_file_size("mf_security.txt") Then
                    Exit Function
                End If
            End If
            ' The name is joined straight onto sAppPath, so sAppPath must already end with a path
            ' separator.
            If File.Exists(sAppPath & "mf_security.txt") Then
                WriteLog("Uploading the mf_security.txt File dated " & Format(File.GetLastWriteTime(sAppPath & "mf_security.txt"), "dd-MM-yyyy hh:mm:ss tt"))
                WritetoFullLog("Uploading the mf_security.txt File dated " & Format(File.GetLastWriteTime(sAppPath & "mf_security.txt"), "dd-MM-yyyy hh:mm:ss tt"))
                FileReader = File.OpenText(sAppPath & "mf_security.txt")
            Else
                MsgBox("mf_security.txt File does not exists", MsgBoxStyle.OkOnly, "Nest_File_Uploader")
                Exit Function
            End If
            ' The first line is read and discarded as a header. The second read fetches the first
            ' data line, so a file with only a header adds no rows.
            sStr = FileReader.ReadLine
            sStr = FileReader.ReadLine()

            While Not sStr Is Nothing
                arrFile = Split(sStr, "|")
                dr = MutualFundTable.NewRow
                ' Each data line needs at least 9 fields, because the ISIN comes from field 8. A
                ' shorter line throws, sends the error to WriteLog and leaves boolMF unset, with
                ' rows added so far still in the table.
                dr("Token") = arrFile(0)
                dr("Symbol") = arrFile(1)
                dr("Series") = arrFile(2)
                dr("ISIN") = arrFile(8)
                MutualFundTable.Rows.Add(dr)
                sStr = FileReader.ReadLine()

            End While ' While loop ends here
            ' AcceptChanges marks all loaded rows as unchanged before boolMF reports the table
            ' ready.
            MutualFundTable.AcceptChanges()
            boolMF = True
            WriteLog("mf_security.txt File Uploaded")

            WritetoFullLog("mf_security.txt File Uploaded")

        Catch ex As Exception
            WriteLog("MutualFundMaster " & ex.Message)
            Exit Function
        Finally
            ' The reader is closed on every path that opened it, including errors.
            If FileReader IsNot Nothing Then FileReader.Close()
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds bse_MutualFundTable from schemecodemaster.txt in the same way as MutualFundMaster.
    ''' On an error it exits silently with no log line.
    ''' </summary>
    Public Function MutualFundMaster_BSE()
        Dim k As Integer
        Dim FileReader As System.IO.StreamReader

        k = 0

        Dim sStr As String
        Dim arrFile() As String
        Dim dr As DataRow

        Try
            CreateMutualFundtable_bse()
            ' The view is made right after the table is created and before any rows exist. It
            ' still tracks rows added later, showing only rows with RedemptionAllowed 'Y', sorted
            ' by ISIN, then transaction mode.
            dv_bse_MutualFund = New DataView(bse_MutualFundTable, "RedemptionAllowed='Y'", "ISIN,RedemptionTransactionMode,RedemptionAllowed", DataViewRowState.CurrentRows)
            If boolcontract_size Then
                If Not compare_the_file_size("schemecodemaster.txt") Then
                    Exit Function
                End If
            End If
            If File.Exists(sAppPath & "schemecodemaster.txt") Then
                WriteLog("Uploading the schemecodemaster.txt File dated " & Format(File.GetLastWriteTime(sAppPath & "schemecodemaster.txt"), "dd-MM-yyyy hh:mm:ss tt"))
                WritetoFullLog("Uploading the schemecodemaster.txt File dated " & Format(File.GetLastWriteTime(sAppPath & "schemecodemaster.txt"), "dd-MM-yyyy hh:mm:ss tt"))
                FileReader = File.OpenText(sAppPath & "schemecodemaster.txt")
            Else
                MsgBox("schemecodemaster.txt File does not exists", MsgBoxStyle.OkOnly, "Nest_File_Uploader")
                Exit Function
            End If
            sStr = FileReader.ReadLine
            sStr = FileReader.ReadLine()

            While Not sStr Is Nothing
                arrFile = Split(sStr, "|")
                dr = bse_MutualFundTable.NewRow
                ' Each data line needs at least 18 fields, because the transaction mode comes from
                ' field 17. A shorter line ends the load through the silent catch, and boolMF_bse
                ' stays unset.
                dr("Token") = arrFile(0)
                dr("Symbol") = arrFile(1)
                dr("ISIN") = arrFile(4)
                dr("RedemptionAllowed") = arrFile(16)
                dr("RedemptionTransactionMode") = arrFile(17)
                bse_MutualFundTable.Rows.Add(dr)
                sStr = FileReader.ReadLine()

            End While ' While loop ends here
            bse_MutualFundTable.AcceptChanges()
            boolMF_bse = True
            WriteLog("schemecodemaster.txt File Uploaded")

            WritetoFullLog("schemecodemaster.txt File Uploaded")
        Catch ex As Exception
            Exit Function
        Finally
            If FileReader IsNot Nothing Then FileReader.Close()
        End Try
    End Function
End Module
