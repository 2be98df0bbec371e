' Reads an uploaded delimited file into the form's File_To_DataTable and lets the user list one
' chosen column of the rows that passed validation. Copy_FileToDataTable reads the file named in
' txtBrowse, skips its first line, splits each non-blank line, checks the field count and appends
' a row with three trailing bookkeeping columns. chkViewRows_CheckedChanged then fills
' lstValidationFine from that table, using the upload type in cboOptions to pick the column. Parse
' failures are counted in iErrorRow and lValidateErrorCount and written to
' theFileUploadForm.lstValidationError. Haircut_Upload_check asks the user whether to continue
' when a configuration flag requires a collateral multiplier upload and HaircutDS is empty.
Imports System.IO


Partial Public Class frmFileUpload
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Picks one column per upload type in cboOptions and lists that column's value for each table
    ''' row that does not hold "VALIDATE_ERROR" in its first column. Types that match no branch fall
    ''' through to the last column of the table.
    ''' </summary>
    Private Sub chkViewRows_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkViewRows.CheckedChanged

        ' This first test compares cboOptions.Text without Trim, so these four names match only
        ' when the text has no surrounding spaces; every later branch trims first.
        If cboOptions.Text = "Holdings" Or cboOptions.Text = "Clear and Upload Holdings" Or cboOptions.Text = "Client Margin" Or cboOptions.Text = "Notional Cash" Then

            ' Unchecking the box does nothing in this branch, so the list keeps whatever it
            ' showed. The Holdings With Collateral Qty, ISIN - Holdings, DPID-ISIN, Segmentwise
            ' and Haircut branches clear it instead.
            If chkViewRows.Checked = True Then
                ' With no parsed table there is nothing to show, so the list is only cleared.
                If File_To_DataTable IsNot Nothing Then
                    lstValidationFine.Items.Clear()
                    Dim MyRowcount As Integer
                    MyRowcount = File_To_DataTable.Rows.Count
                    Dim s As Long

                    ' With zero rows the loop does not run and the list stays empty after the
                    ' Clear above.
                    For s = 0 To MyRowcount - 1
                        If cboOptions.Text = "Client Margin" Or cboOptions.Text = "Notional Cash" Then

                            ' Rows marked "VALIDATE_ERROR" in their first column are left out, so
                            ' the list shows only rows that passed validation.
                            If File_To_DataTable.Rows(s).Item(0) <> "VALIDATE_ERROR" Then
                                ' Client Margin and Notional Cash show column 7. The Holdings
                                ' options below show column 13. For example, a Holdings row whose
                                ' column 13 is "X" adds "X" to the list.
                                lstValidationFine.Items.Add(File_To_DataTable.Rows(s).Item(7))
                            End If
                        Else
                            If File_To_DataTable.Rows(s).Item(0) <> "VALIDATE_ERROR" Then
                                lstValidationFine.Items.Add(File_To_DataTable.Rows(s).Item(13))
                            End If
                        End If
                    Next
                Else
                    lstValidationFine.Items.Clear()
                End If
            End If
        ElseIf Trim(cboOptions.Text) = "RMS Limits Multiplier" Or Trim(cboOptions.Text) = "RMS Limits Multiplier-UserId" Or Trim(cboOptions.Text) = "RMS Limits Multiplier-Client Group Level" Or Trim(cboOptions.Text) = "RMS Limits Multiplier-Branch Level" Or Trim(cboOptions.Text) = "RMS Limits Multiplier-Broker Level" Then
            If chkViewRows.Checked = True Then
                If File_To_DataTable IsNot Nothing Then
                    lstValidationFine.Items.Clear()
                    Dim MyRowcount As Integer
                    MyRowcount = File_To_DataTable.Rows.Count
                    Dim s As Long
                    For s = 0 To MyRowcount - 1
                        If File_To_DataTable.Rows(s).Item(0) <> "VALIDATE_ERROR" Then
                            lstValidationFine.Items.Add(File_To_DataTable.Rows(s).Item(79))
                        End If
                    Next
                Else
                    lstValidationFine.Items.Clear()
                End If
            End If
        ElseIf Trim(cboOptions.Text) = "RMS Limits" Or Trim(cboOptions.Text) = "RMS Limits-UserId" Or Trim(cboOptions.Text) = "RMS Limits-Client Group Level" Or Trim(cboOptions.Text) = "RMS Limits-Branch Level" Or Trim(cboOptions.Text) = "RMS Limits-Broker Level" Then
            If chkViewRows.Checked = True Then
                If File_To_DataTable IsNot Nothing Then
                    lstValidationFine.Items.Clear()
                    Dim MyRowcount As Integer
                    MyRowcount = File_To_DataTable.Rows.Count
                    Dim s As Long
                    For s = 0 To MyRowcount - 1
                        If File_To_DataTable.Rows(s).Item(0) <> "VALIDATE_ERROR" Then
                            lstValidationFine.Items.Add(File_To_DataTable.Rows(s).Item(57))
                        End If
                    Next
                Else
                    lstValidationFine.Items.Clear()
                End If
            End If
        ElseIf Trim(cboOptions.Text) = "Collateral Multiplier" Then
            If chkViewRows.Checked = True Then
                If File_To_DataTable IsNot Nothing Then
                    lstValidationFine.Items.Clear()
                    Dim MyRowcount As Integer
                    MyRowcount = File_To_DataTable.Rows.Count
                    Dim s As Long

                    For s = 0 To MyRowcount - 1
                        If File_To_DataTable.Rows(s).Item(0) <> "VALIDATE_ERROR" Then
                            lstValidationFine.Items.Add(File_To_DataTable.Rows(s).Item(8))
                        End If
                    Next
                Else
                    lstValidationFine.Items.Clear()
                End If
            End If
        ElseIf Trim(cboOptions.Text) = "Holdings With Collateral Qty" Or Trim(cboOptions.Text) = "Clear and Upload Holdings With Collateral Qty" Then
            If chkViewRows.Checked = True Then
                If File_To_DataTable IsNot Nothing Then
                    lstValidationFine.Items.Clear()
                    Dim MyRowcount As Integer
                    MyRowcount = File_To_DataTable.Rows.Count
                    Dim s As Long
                    For s = 0 To MyRowcount - 1
                        If File_To_DataTable.Rows(s).Item(0) <> "VALIDATE_ERROR" Then
                            lstValidationFine.Items.Add(File_To_DataTable.Rows(s).Item(20))
                        End If
                    Next
                Else
                    lstValidationFine.Items.Clear()
                End If
            Else
                lstValidationFine.Items.Clear()
            End If
        ElseIf Trim(cboOptions.Text) = "Holdings With Collateral Qty - ISIN" Or Trim(cboOptions.Text) = "Clear and Upload Holdings With Collateral Qty - ISIN" Then
            If chkViewRows.Checked = True Then
                If File_To_DataTable IsNot Nothing Then
                    lstValidationFine.Items.Clear()
                    Dim MyRowcount As Integer
                    MyRowcount = File_To_DataTable.Rows.Count
                    Dim s As Long
                    For s = 0 To MyRowcount - 1
                        If File_To_DataTable.Rows(s).Item(0) <> "VALIDATE_ERROR" Then
                            lstValidationFine.Items.Add(File_To_DataTable.Rows(s).Item(19))
                        End If
                    Next
                Else
                    lstValidationFine.Items.Clear()
                End If
            End If
        ElseIf Trim(cboOptions.Text) = "ISIN - Holdings" Or Trim(cboOptions.Text) = "Clear and Upload ISIN - Holdings" Then
            If chkViewRows.Checked = True Then
                If File_To_DataTable IsNot Nothing Then
                    lstValidationFine.Items.Clear()
                    Dim MyRowcount As Integer
                    MyRowcount = File_To_DataTable.Rows.Count
                    Dim s As Long

                    For s = 0 To MyRowcount - 1
                        If File_To_DataTable.Rows(s).Item(0) <> "VALIDATE_ERROR" Then
                            lstValidationFine.Items.Add(File_To_DataTable.Rows(s).Item(15))
                        End If
                    Next
                Else
                    lstValidationFine.Items.Clear()
                End If
            Else
                lstValidationFine.Items.Clear()
            End If


        ElseIf Trim(cboOptions.Text) = "DPID-ISIN Holding Update Qty" Or Trim(cboOptions.Text) = "AccountId-ISIN Holding Update Qty" Then
            If chkViewRows.Checked = True Then
                If File_To_DataTable IsNot Nothing Then
                    lstValidationFine.Items.Clear()
                    Dim mycolcount As Integer
                    ' Despite its name, mycolcount holds the row count, just as MyRowcount does in
                    ' the other branches.
                    mycolcount = File_To_DataTable.Rows.Count
                    Dim s As Long

                    For s = 0 To mycolcount - 1
                        If File_To_DataTable.Rows(s).Item(0) <> "VALIDATE_ERROR" Then
                            lstValidationFine.Items.Add(File_To_DataTable.Rows(s).Item(10))
                        End If
                    Next
                Else
                    lstValidationFine.Items.Clear()
                End If
            Else
                lstValidationFine.Items.Clear()
            End If

        ElseIf Trim(cboOptions.Text) = "ISIN Holding - Segmentwise" Then

            If chkViewRows.Checked = True Then
                If File_To_DataTable IsNot Nothing Then
                    lstValidationFine.Items.Clear()
                    Dim MyRowcount As Integer
                    MyRowcount = File_To_DataTable.Rows.Count
                    Dim s As Long

                    For s = 0 To MyRowcount - 1
                        If File_To_DataTable.Rows(s).Item(0) <> "VALIDATE_ERROR" Then
                            lstValidationFine.Items.Add(File_To_DataTable.Rows(s).Item(17))
                        End If
                    Next
                Else
                    lstValidationFine.Items.Clear()
                End If
            Else
                lstValidationFine.Items.Clear()
            End If

        ElseIf Trim(cboOptions.Text) = "ISIN Holding - Segmentwise - Incr" Then

            If chkViewRows.Checked = True Then
                If File_To_DataTable IsNot Nothing Then
                    lstValidationFine.Items.Clear()
                    Dim MyRowcount As Integer
                    MyRowcount = File_To_DataTable.Rows.Count
                    Dim s As Long

                    For s = 0 To MyRowcount - 1
                        If File_To_DataTable.Rows(s).Item(0) <> "VALIDATE_ERROR" Then
                            lstValidationFine.Items.Add(File_To_DataTable.Rows(s).Item(12))
                        End If
                    Next
                Else
                    lstValidationFine.Items.Clear()
                End If
            Else
                lstValidationFine.Items.Clear()
            End If

        ElseIf Trim(cboOptions.Text) = "ISIN Haircut - Segmentwise" Then

            If chkViewRows.Checked = True Then
                If File_To_DataTable IsNot Nothing Then
                    lstValidationFine.Items.Clear()
                    Dim MyRowcount As Integer
                    MyRowcount = File_To_DataTable.Rows.Count
                    Dim s As Long

                    For s = 0 To MyRowcount - 1
                        If File_To_DataTable.Rows(s).Item(0) <> "VALIDATE_ERROR" Then
                            lstValidationFine.Items.Add(File_To_DataTable.Rows(s).Item(9))
                        End If
                    Next
                Else
                    lstValidationFine.Items.Clear()
                End If
            Else
                lstValidationFine.Items.Clear()
            End If

        Else
            If chkViewRows.Checked = True Then
                If File_To_DataTable IsNot Nothing Then
                    lstValidationFine.Items.Clear()
                    Dim MyRowcount As Integer
                    Dim s As Long
                    MyRowcount = File_To_DataTable.Rows.Count
                    For s = 0 To MyRowcount - 1
                        If File_To_DataTable.Rows(s).Item(0) <> "VALIDATE_ERROR" Then
                            ' The index is the table's last column. For example, a table with 25
                            ' columns lists Item(24) for each row.
                            lstValidationFine.Items.Add(File_To_DataTable.Rows(s).Item(File_To_DataTable.Columns.Count - 1))
                        End If
                    Next
                Else
                    lstValidationFine.Items.Clear()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Appends one DataRow per accepted line to File_To_DataTable. iColoumSize fixes where the
    ''' bookkeeping columns go, and iminsize/imaxsize bound UBound of the split fields, which is the
    ''' field count minus one. iline is ByRef, so the caller's counter continues from its current
    ''' value and shows how many non-blank lines were read. Example: "a|b|c" gives UBound 2, which
    ''' is accepted with iminsize=2 and imaxsize=0 but rejected with iminsize=3.
    ''' </summary>
    Private Sub Copy_FileToDataTable(ByVal iColoumSize As Integer, ByVal strSeperator As String, ByRef iline As Long, Optional ByVal iminsize As Integer = 0, Optional ByVal imaxsize As Integer = 0)

        Dim myFileLine As String
        Dim strFileName2Read As String

        Try
            'Opens the file from the text box containing the FileName
            strFileName2Read = txtBrowse.Text

            ' The Using block closes the reader even when a row insert throws into the Catch
            ' below.
            Using sr As New StreamReader(strFileName2Read)
            ' The first line is read and never used; the loop reads again before its first check,
            ' so the line is treated as a header.
            myFileLine = sr.ReadLine()

            'This loops until the end of the file is reached
            Do While (sr.Peek() <> -1)

                ' Peek returns -1 at end of stream, so each pass reads one more line until the
                ' file is exhausted.
                myFileLine = sr.ReadLine()
                ' Blank or whitespace-only lines are skipped before iline is incremented. Reported
                ' row numbers therefore count non-blank lines, and the third non-blank line is
                ' reported as row 3 even if blank lines come before it.
                If Trim(myFileLine) <> "" Then
                    iline = iline + 1
                    ' iErrorRow is reset for each line, so it only shows whether the current line
                    ' failed.
                    iErrorRow = 0
                    If Trim(myFileLine) <> "" Then
                        Dim iStartColoum As Integer

                        ' Splits on the whole separator string with binary (case-sensitive)
                        ' comparison and no limit on the number of pieces.
                        Dim colArr() As String = Split(myFileLine, strSeperator, -1, CompareMethod.Binary)

                        ' UBound 0 means the separator never appeared in the line. The message
                        ' always names '|' whatever strSeperator is. Exit Do stops reading the
                        ' rest of the file, but rows already added stay in the table.
                        If UBound(colArr) = 0 Then
                            iErrorRow = iErrorRow + 1
                            lValidateErrorCount = lValidateErrorCount + 1
                            theFileUploadForm.lstValidationError.Items.Add("Seperator has to be '|' in Row " & iline)
                            Exit Do
                        ElseIf iminsize > 0 And imaxsize > 0 Then
                            ' A rejected line is logged and counted, and reading continues with
                            ' the next line.
                            If UBound(colArr) < iminsize Or UBound(colArr) > imaxsize Then
                                theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                                theFileUploadForm.lstValidationError.Items.Add("----------------------------------------------")
                                iErrorRow = iErrorRow + 1
                                lValidateErrorCount = lValidateErrorCount + 1
                            Else
                                Dim drFileRow As DataRow
                                drFileRow = File_To_DataTable.NewRow()
                                For iStartColoum = 0 To UBound(colArr)
                                    ' Fields that are empty or only whitespace are stored as "",
                                    ' while non-blank values are stored untrimmed.
                                    If Trim(colArr(iStartColoum)) <> "" Then
                                        ' The table must already have columns named Column0
                                        ' upward. A field index with no matching column makes the
                                        ' DataRow indexer throw, and the Catch below ends the
                                        ' whole read.
                                        drFileRow("Column" & iStartColoum) = colArr(iStartColoum)
                                    Else
                                        drFileRow("Column" & iStartColoum) = ""
                                    End If
                                Next
                                ' The three bookkeeping columns sit after ColumnN, where N is
                                ' iColoumSize; Column(iColoumSize) itself is not written here.
                                ' With iColoumSize=13 they are Column14 (UBound, not the field
                                ' count), Column15 (line counter) and Column16 (the raw line).
                                drFileRow("Column" & (iColoumSize + 1)) = UBound(colArr) 'column count
                                drFileRow("Column" & (iColoumSize + 2)) = iline 'line number
                                drFileRow("Column" & (iColoumSize + 3)) = myFileLine 'Complete line
                                File_To_DataTable.Rows.Add(drFileRow)

                            End If
                        ElseIf iminsize > 0 And imaxsize = 0 Then
                            ' With only iminsize given, UBound must equal it exactly. For example,
                            ' iminsize=5 accepts only lines of 6 fields.
                            If UBound(colArr) <> iminsize Then
                                theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                                theFileUploadForm.lstValidationError.Items.Add("----------------------------------------------")
                                iErrorRow = iErrorRow + 1
                                lValidateErrorCount = lValidateErrorCount + 1
                            Else
                                Dim drFileRow As DataRow
                                drFileRow = File_To_DataTable.NewRow()
                                For iStartColoum = 0 To UBound(colArr)
                                    If Trim(colArr(iStartColoum)) <> "" Then
                                        drFileRow("Column" & iStartColoum) = colArr(iStartColoum)
                                    Else
                                        drFileRow("Column" & iStartColoum) = ""
                                    End If
                                Next
                                drFileRow("Column" & (iColoumSize + 1)) = UBound(colArr) 'column count
                                drFileRow("Column" & (iColoumSize + 2)) = iline 'line number
                                drFileRow("Column" & (iColoumSize + 3)) = myFileLine 'Complete line
                                File_To_DataTable.Rows.Add(drFileRow)
                            End If
                        Else
                            ' With no bounds, any line that contains the separator is stored,
                            ' limited only by the columns the table has.
                            Dim drFileRow As DataRow
                            drFileRow = File_To_DataTable.NewRow()
                            For iStartColoum = 0 To UBound(colArr)
                                If Trim(colArr(iStartColoum)) <> "" Then
                                    drFileRow("Column" & iStartColoum) = colArr(iStartColoum)
                                Else
                                    drFileRow("Column" & iStartColoum) = ""
                                End If
                            Next
                            drFileRow("Column" & (iColoumSize + 1)) = UBound(colArr) 'column count
                            drFileRow("Column" & (iColoumSize + 2)) = iline 'line number
                            drFileRow("Column" & (iColoumSize + 3)) = myFileLine 'Complete line
                            File_To_DataTable.Rows.Add(drFileRow)

                        End If
                    End If
                End If
            Loop
            End Using

        Catch ex As Exception
            ' Errors are shown in a message box and the method returns normally. Rows added before
            ' the failure stay in the table, and iline keeps its count.
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Function AddDataToDataTable()

    End Function

    Private Sub txtBasketPer_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtBasketPer.KeyPress
        ' Setting Handled suppresses the key, so only digits and '.' reach the box. Every other
        ' character, Backspace included, is dropped. The filter checks single keystrokes, so it
        ' does not limit how many dots are typed or what is pasted.
        e.Handled = Not (Char.IsDigit(e.KeyChar) Or e.KeyChar = ".")
    End Sub

    Private Sub txtBasketPer_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBasketPer.TextChanged

    End Sub

    Private Sub btnBrowse1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse1.Click
        Dim strLine As String
        Dim sr As StreamReader
        Dim cols() As String
        Try

            ' Sets txtBrowse1, not the txtBrowse that Copy_FileToDataTable reads. Cancelling the
            ' dialog leaves the current path unchanged.
            With OpenFileDialog1
                .Filter = "All files|*.*"
                If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                    txtBrowse1.Text = .FileName
                End If
            End With

        Catch ex As Exception

            MessageBox.Show(ex.Message)

        Finally
            If Not sr Is Nothing Then
                sr.Close()
            End If

        End Try
    End Sub

    Private Sub cboOptions_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboOptions.SelectedIndexChanged

    End Sub

    Private Sub RadButton_BSE_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadButton_BSE.CheckedChanged

    End Sub

    ''' <summary>
    ''' Returns "Proceed" or "Dont Proceed" only when the COLLATERALMULTIPLIER_CHECK flag is Y and
    ''' HaircutDS is Nothing. In every other case, including an exception swallowed by the empty
    ''' Catch, the function ends without assigning a result and returns Nothing, so callers must
    ''' treat Nothing as "no prompt was needed".
    ''' </summary>
    Private Function Haircut_Upload_check() As String

        Try
            Dim check_value As String
            check_value = ""
            Dim keycode As String
            keycode = "COLLATERALMULTIPLIER_CHECK"
            fetche_config_value(keycode, check_value)

            ' UCase makes the flag case-insensitive, so "y" also turns the check on. Any other
            ' value, including "", skips the prompt.
            If UCase(check_value) = "Y" Then
                If HaircutDS Is Nothing Then
                    If MsgBox("Collateral Multiplier file is not uploaded." & "Do you want to Proceed?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                        Haircut_Upload_check = "Proceed"
                        Exit Function
                    Else
                        Haircut_Upload_check = "Dont Proceed"
                        Exit Function
                    End If
                End If
            End If
        Catch ex As Exception

        End Try

    End Function

End Class
