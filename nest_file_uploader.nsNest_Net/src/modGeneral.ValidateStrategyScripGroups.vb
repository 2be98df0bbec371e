' Validates uploaded rows for several upload types and reports problems in the upload form's
' lstValidationError list. The four Function checks walk every row of the shared
' File_To_DataTable; CheckExposureMarginExtra instead checks one raw pipe-separated line passed in
' by its caller. Each function counts a row's problems in iErrorRow. A failing row adds one to
' lValidateErrorCount, and in the table checks its column 0 is overwritten with "VALIDATE_ERROR".
' In the table checks a passing row adds one to om_count. Segment checks use Array.BinarySearch,
' so SegmentList must already be sorted before any check runs.
Imports Expander
Imports Microsoft.VisualBasic.FileIO
Imports excel = Microsoft.Office.Interop.Excel
Partial Module modGeneral
   Function checkStrategyAddScripGroup()
      Try
         Dim iRow As Integer
         Dim tmpRow As Integer
         Dim intRetVal As Integer

         ' Column 10 holds the flag, and a value of 1 or more means the row has enough fields.
         ' Column 11 holds the row number used in messages. Column 12 is listed under a failing
         ' row's messages.
         For iRow = 0 To File_To_DataTable.Rows.Count - 1
            If File_To_DataTable.Rows(iRow).Item(10) >= 1 Then 'Checks the Write Posting Flag
               iErrorRow = 0
               tmpRow = File_To_DataTable.Rows(iRow).Item(11)
               If Trim(File_To_DataTable.Rows(iRow).Item(0)) = "" Then
                  theFileUploadForm.lstValidationError.Items.Add("ScripGroupName field blank in Row" & tmpRow)
                  iErrorRow = iErrorRow + 1
               End If

               ' BinarySearch returns a negative number when the cell is not found, for example ~2
               ' = -3 when it would sort after both items of a two-item list. The result is only
               ' right if SegmentList is sorted ascending.
               intRetVal = Array.BinarySearch(SegmentList, File_To_DataTable.Rows(iRow).Item(1))
               If intRetVal < 0 Then
                  theFileUploadForm.lstValidationError.Items.Add("Segemnt Enabled to be " & strSegmentList & " in Row " & tmpRow)
                  iErrorRow = iErrorRow + 1
               End If
               ' Optional columns are width-checked only when non-blank, with limits of 10, 2, 6
               ' and 2 characters. Whether an over-wide value marks the row failed depends on what
               ' CheckWidth does with iErrorRow.
               If File_To_DataTable.Rows(iRow).Item(2) <> "" Then CheckWidth(File_To_DataTable.Rows(iRow).Item(2) & "", 10, "Symbol", tmpRow, False)
               If File_To_DataTable.Rows(iRow).Item(3) <> "" Then CheckWidth(File_To_DataTable.Rows(iRow).Item(3) & "", 2, "Series", tmpRow, False)
               If File_To_DataTable.Rows(iRow).Item(4) <> "" Then CheckWidth(File_To_DataTable.Rows(iRow).Item(4) & "", 6, "Instrument Name", tmpRow, False)
               If File_To_DataTable.Rows(iRow).Item(5) <> "" Then CheckWidth(File_To_DataTable.Rows(iRow).Item(5) & "", 2, "Option Type", tmpRow, False)
            Else
               ' A row without enough fields gets a single "No sufficient fields" error; none of
               ' its other fields are checked.
               tmpRow = File_To_DataTable.Rows(iRow).Item(11)
               theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & tmpRow)
               iErrorRow = iErrorRow + 1
            End If
            ' Any row with a nonzero count is marked failed. Overwriting column 0 changes the
            ' first data field to the marker, so later steps can pick out failed rows.
            If iErrorRow <> 0 Then
               File_To_DataTable.Rows(iRow).Item(0) = "VALIDATE_ERROR"
               lValidateErrorCount = lValidateErrorCount + 1
               theFileUploadForm.lstValidationError.Items.Add(File_To_DataTable.Rows(iRow).Item(12))
               theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
            Else
               om_count = om_count + 1
            End If
         Next
      Catch ex As Exception
         MsgBox(ex.Message)
      End Try
   End Function

   Function checkStrategyAssigningScripGroupToCategory()
      Try
         Dim iRow As Integer
         Dim tmpRow As Integer

         For iRow = 0 To File_To_DataTable.Rows.Count - 1
            ' This layout is narrower: column 2 is the flag, column 3 the row number and column 4
            ' the listed text. Unlike the other checks, the flag must equal exactly 1 here.
            If File_To_DataTable.Rows(iRow).Item(2) = 1 Then 'Checks the Write Posting Flag
               iErrorRow = 0
               tmpRow = File_To_DataTable.Rows(iRow).Item(3)
               ' Both Category and ScripGroupName are required. Each blank adds its own error, so
               ' a row with both blank has a count of 2 but is still counted once in
               ' lValidateErrorCount.
               If Trim(File_To_DataTable.Rows(iRow).Item(0)) = "" Then
                  theFileUploadForm.lstValidationError.Items.Add("Category field blank in Row" & tmpRow)
                  iErrorRow = iErrorRow + 1
               End If
               If Trim(File_To_DataTable.Rows(iRow).Item(1)) = "" Then
                  theFileUploadForm.lstValidationError.Items.Add("ScripGroupName field blank in Row" & tmpRow)
                  iErrorRow = iErrorRow + 1
               End If
            Else
               tmpRow = File_To_DataTable.Rows(iRow).Item(3)
               theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & tmpRow)
               iErrorRow = iErrorRow + 1
            End If
            If iErrorRow <> 0 Then
               File_To_DataTable.Rows(iRow).Item(0) = "VALIDATE_ERROR"
               lValidateErrorCount = lValidateErrorCount + 1
               theFileUploadForm.lstValidationError.Items.Add(File_To_DataTable.Rows(iRow).Item(4))
               theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
            Else
               om_count = om_count + 1
            End If
         Next
      Catch ex As Exception
         MsgBox(ex.Message)
      End Try
   End Function
   Function checkStrategyAdd_DeleteAllowedGroups()
      Try
         Dim iRow As Integer
         Dim tmpRow As Integer
         Dim intRetVal As Integer

         For iRow = 0 To File_To_DataTable.Rows.Count - 1
            ' Same layout as checkStrategyAddScripGroup, but the category is in column 0 and a
            ' Buy/Sell column is added, which moves segment, symbol and the other fields one
            ' column to the right.
            If File_To_DataTable.Rows(iRow).Item(10) >= 1 Then
               iErrorRow = 0
               tmpRow = File_To_DataTable.Rows(iRow).Item(11)
               If Trim(File_To_DataTable.Rows(iRow).Item(0)) = "" Then
                  theFileUploadForm.lstValidationError.Items.Add("Category field blank in Row" & tmpRow)
                  iErrorRow = iErrorRow + 1
               End If
               ' Trim is applied before comparing, so " B " is accepted. Anything other than B, S
               ' or blank, including a lower-case "b", is rejected.
               If Trim(File_To_DataTable.Rows(iRow).Item(1)) <> "B" And Trim(File_To_DataTable.Rows(iRow).Item(1)) <> "S" And Trim(File_To_DataTable.Rows(iRow).Item(1)) <> "" Then
                  theFileUploadForm.lstValidationError.Items.Add("Buy/Sell field to be B or S or Blank if Both in Row" & tmpRow)
                  iErrorRow = iErrorRow + 1
               End If
               intRetVal = Array.BinarySearch(SegmentList, File_To_DataTable.Rows(iRow).Item(2))
               If intRetVal < 0 Then
                  theFileUploadForm.lstValidationError.Items.Add("Segemnt Enabled to be " & strSegmentList & " in Row " & tmpRow)
                  iErrorRow = iErrorRow + 1
               End If
               ' The Symbol limit here is 11 characters, one more than the 10 used in
               ' checkStrategyAddScripGroup.
               If File_To_DataTable.Rows(iRow).Item(3) <> "" Then CheckWidth(File_To_DataTable.Rows(iRow).Item(3) & "", 11, "Symbol", tmpRow, False)
               If File_To_DataTable.Rows(iRow).Item(4) <> "" Then CheckWidth(File_To_DataTable.Rows(iRow).Item(4) & "", 2, "Series", tmpRow, False)
               If File_To_DataTable.Rows(iRow).Item(5) <> "" Then CheckWidth(File_To_DataTable.Rows(iRow).Item(5) & "", 6, "Instrument Name", tmpRow, False)
               If File_To_DataTable.Rows(iRow).Item(6) <> "" Then CheckWidth(File_To_DataTable.Rows(iRow).Item(6) & "", 2, "Option Type", tmpRow, False)


            Else
               ' tmpRow is not read from this row in this branch, so the message shows whatever
               ' row number was last assigned.
               theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & tmpRow)
               iErrorRow = iErrorRow + 1
            End If
            If iErrorRow <> 0 Then
               File_To_DataTable.Rows(iRow).Item(0) = "VALIDATE_ERROR"
               lValidateErrorCount = lValidateErrorCount + 1
               theFileUploadForm.lstValidationError.Items.Add(File_To_DataTable.Rows(iRow).Item(12))
               theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
            Else
               om_count = om_count + 1
            End If
         Next
      Catch ex As Exception
         MsgBox(ex.Message)
      End Try
   End Function

   Function checkGRSLimits()
      Try
         Dim iRow As Integer
         Dim tmpRow As Integer

         For iRow = 0 To File_To_DataTable.Rows.Count - 1
            If File_To_DataTable.Rows(iRow).Item(10) >= 1 Then 'Checks the Write Posting Flag
               iErrorRow = 0
               tmpRow = File_To_DataTable.Rows(iRow).Item(11)

               ' Column 0 is the only required field. Columns 1 to 9 form three optional groups of
               ' three.
               If Trim(File_To_DataTable.Rows(iRow).Item(0)) = "" Then
                  theFileUploadForm.lstValidationError.Items.Add("Broker\Client-Groupid field blank in Row" & tmpRow)
                  iErrorRow = iErrorRow + 1
               End If
               ' Each group is all-or-none. For example, with column 1 = "100", column 2 = "" and
               ' column 3 = "5", the outer test is true because something is filled and the inner
               ' test is true because one is blank, which gives one error. With all three blank,
               ' nothing is checked.
               If File_To_DataTable.Rows(iRow).Item(1) <> "" Or File_To_DataTable.Rows(iRow).Item(2) <> "" Or File_To_DataTable.Rows(iRow).Item(3) <> "" Then
                  If File_To_DataTable.Rows(iRow).Item(1) = "" Or File_To_DataTable.Rows(iRow).Item(2) = "" Or File_To_DataTable.Rows(iRow).Item(3) = "" Then
                     theFileUploadForm.lstValidationError.Items.Add("Open Order Value Limit,Pending Order Value Warning Per,Pending Order Value Warning Inc Per all of them has to be entered in Row " & tmpRow)
                     iErrorRow = iErrorRow + 1
                  End If
               End If

               ' The exposure group, columns 4 to 6, follows the same all-or-none rule.
               If File_To_DataTable.Rows(iRow).Item(4) <> "" Or File_To_DataTable.Rows(iRow).Item(5) <> "" Or File_To_DataTable.Rows(iRow).Item(6) <> "" Then
                  If File_To_DataTable.Rows(iRow).Item(4) = "" Or File_To_DataTable.Rows(iRow).Item(5) = "" Or File_To_DataTable.Rows(iRow).Item(6) = "" Then
                     theFileUploadForm.lstValidationError.Items.Add("Exposure Limit,Margin Warning Per,Margin Warning Inc Per all of them has to be entered in Row " & tmpRow)
                     iErrorRow = iErrorRow + 1
                  End If
               End If

               ' The turnover group, columns 7 to 9, follows the same rule. Only presence is
               ' checked here, not whether the values are numeric.
               If File_To_DataTable.Rows(iRow).Item(7) <> "" Or File_To_DataTable.Rows(iRow).Item(8) <> "" Or File_To_DataTable.Rows(iRow).Item(9) <> "" Then
                  If File_To_DataTable.Rows(iRow).Item(7) = "" Or File_To_DataTable.Rows(iRow).Item(8) = "" Or File_To_DataTable.Rows(iRow).Item(9) = "" Then
                     theFileUploadForm.lstValidationError.Items.Add("Turnover Limit,Turnover Warning Per,Turnover Warning Inc Per all of them has to be entered in Row " & tmpRow)
                     iErrorRow = iErrorRow + 1
                  End If
               End If
            Else
               theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & tmpRow)
               iErrorRow = iErrorRow + 1
            End If
            If iErrorRow <> 0 Then
               File_To_DataTable.Rows(iRow).Item(0) = "VALIDATE_ERROR"
               lValidateErrorCount = lValidateErrorCount + 1
               theFileUploadForm.lstValidationError.Items.Add(File_To_DataTable.Rows(iRow).Item(12))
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
   ''' Checks one raw line instead of a table row. iErrorRow is ByRef and is never reset here, so
   ''' the caller must zero it before each line, and any count it already holds makes the line fail.
   ''' </summary>
   Sub CheckExposureMarginExtra(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
      Try
         Dim strRowFields() As String
         ' An empty line skips all field checks. It is listed as failed only if iErrorRow already
         ' held errors when the sub was called.
         If strRow <> "" Then 'Not carraige return
            strRowFields = Split(strRow, "|")
            ' A line with no "|" gives a single element. A message box is shown, the error is
            ' counted and the sub exits without listing the line.
            If UBound(strRowFields) = 0 Then
               MsgBox("Seperator has to be '|'")
               iErrorRow = iErrorRow + 1
               lValidateErrorCount = lValidateErrorCount + 1
               Exit Sub
            End If
            ' At least four fields, which is three separators, are needed. The three later margin
            ' fields are optional and checked only when present.
            If UBound(strRowFields) >= 3 Then
               If strRowFields(0) = "" Then
                  theFileUploadForm.lstValidationError.Items.Add("Instrument Name field blank in Row" & iline)
                  iErrorRow = iErrorRow + 1
               Else
                  CheckWidth(strRowFields(0) & "", 6, "Instrument Name", iline, False)
               End If

               If strRowFields(1) = "" Then
                  theFileUploadForm.lstValidationError.Items.Add("Symbol field blank in Row" & iline)
                  iErrorRow = iErrorRow + 1
               Else
                  CheckWidth(strRowFields(1) & "", 10, "Symbol", iline, False)
               End If

               If strRowFields(2) <> "" Then
                  ' The expiry value is upper-cased before it is passed to CheckExpiryDate, so a
                  ' lower-case value is checked the same way as an upper-case one.
                  CheckExpiryDate(UCase(strRowFields(2)) & "", 6, "Expiry Date", iline)
               End If

               If UBound(strRowFields) >= 3 Then
                  If Trim(strRowFields(3)) <> "" Then
                     ' Whitespace-only values are skipped by the Trim test. "12.5" passes
                     ' IsNumeric, while "12a" is reported as not numeric.
                     If Not IsNumeric(strRowFields(3)) Then
                        theFileUploadForm.lstValidationError.Items.Add("Fut Buy Exposure Margin value has to be numeric in Row" & iline)
                        iErrorRow = iErrorRow + 1
                     End If
                  End If
               End If

               If UBound(strRowFields) >= 4 Then
                  If Trim(strRowFields(4)) <> "" Then
                     If Not IsNumeric(strRowFields(4)) Then
                        theFileUploadForm.lstValidationError.Items.Add("Fut Sell Exposure Margin value has to be numeric in Row" & iline)
                        iErrorRow = iErrorRow + 1
                     End If
                  End If
               End If

               If UBound(strRowFields) >= 5 Then
                  If Trim(strRowFields(5)) <> "" Then
                     If Not IsNumeric(strRowFields(5)) Then
                        theFileUploadForm.lstValidationError.Items.Add("Opt Buy Exposure Margin value has to be numeric in Row" & iline)
                        iErrorRow = iErrorRow + 1
                     End If
                  End If
               End If

               If UBound(strRowFields) >= 6 Then
                  If Trim(strRowFields(6)) <> "" Then
                     If Not IsNumeric(strRowFields(6)) Then
                        theFileUploadForm.lstValidationError.Items.Add("Opt Sell Exposure Margin value has to be numeric in Row" & iline)
                        iErrorRow = iErrorRow + 1
                     End If
                  End If
               End If
               ' iDataRow counts every line that had enough fields, whether or not those fields
               ' passed.
               iDataRow = iDataRow + 1
            Else
               theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
               iErrorRow = iErrorRow + 1
            End If

         End If
         ' A failed line is counted once and listed as its raw text followed by a separator line,
         ' matching the table checks.
         If iErrorRow <> 0 Then
            lValidateErrorCount = lValidateErrorCount + 1
            theFileUploadForm.lstValidationError.Items.Add(strRow)
            theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
         End If
         Exit Sub

      Catch ex As Exception
         ' An exception is counted in both the caller's iErrorRow and lValidateErrorCount, but the
         ' line itself is not listed.
         MsgBox(ex.Message)
         iErrorRow = iErrorRow + 1
         lValidateErrorCount = lValidateErrorCount + 1
      End Try
   End Sub
End Module
