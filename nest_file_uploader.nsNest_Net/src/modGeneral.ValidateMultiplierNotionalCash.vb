' Validates uploaded rows for several upload kinds: collateral multiplier by symbol or by ISIN,
' historical average volume, exposure margin and notional cash. The string-based checks split one
' pipe-delimited row and take a caller-owned ByRef iErrorRow counter. The _dataset checks walk
' File_To_DataTable and use the shared iErrorRow instead. Every failure adds a message to
' theFileUploadForm.lstValidationError, and a failing row raises the module-wide
' lValidateErrorCount once and is echoed to the list followed by a dashed separator. The dataset
' checks also overwrite column 0 of a failing row with "VALIDATE_ERROR" and add passing rows to
' om_count.
Option Strict Off
Option Explicit On
Imports stdole


Imports OmneStreamEngine.modEncryption
Imports Microsoft.Office.Interop

Partial Module modGeneral
	
	''' <summary>
	''' Checks each row already loaded into File_To_DataTable. Column 6 is compared as a count that
	''' must be at least 2, column 7 gives the row number used in messages, and column 8 is the text
	''' echoed when the row fails. iErrorRow is reset only inside the branch where the count check
	''' passes.
	''' </summary>
	Function CheckCollateralMultiplier_dataset()


		Dim iCount As Integer
		Dim i As Integer
		Dim iline As Integer

		Try
			iCount = File_To_DataTable.Rows.Count


			For i = 0 To iCount - 1
				' With Option Strict Off, the cell value is compared to 2 late-bound, so a numeric
				' string in the cell also compares as a number.
				If File_To_DataTable.Rows.Item(i).Item(6) >= 2 Then
					iErrorRow = 0
					iline = File_To_DataTable.Rows.Item(i).Item(7)

                       ' In VB, And binds tighter than Or, so this is an exclusive test: the row
                       ' fails when exactly one of symbol (col 0) and series (col 1) is filled.
                       ' "ABC" with "" fails, while both blank or both filled pass.
                       If Trim(File_To_DataTable.Rows.Item(i).Item(0)) <> "" And Trim(File_To_DataTable.Rows.Item(i).Item(1)) = "" Or Trim(File_To_DataTable.Rows.Item(i).Item(0)) = "" And Trim(File_To_DataTable.Rows.Item(i).Item(1)) <> "" Then
                           theFileUploadForm.lstValidationError.Items.Add("Symbol and Series both to be entered in Row " & iline)
                           iErrorRow = iErrorRow + 1
                       End If
                       If Not IsNumeric(File_To_DataTable.Rows.Item(i).Item(2)) Then
                           theFileUploadForm.lstValidationError.Items.Add("Haircut value has to be numeric in Row" & iline)
						iErrorRow = iErrorRow + 1
					End If

					' The scripcode in column 3 is optional; it is tested as numeric only when
					' something other than spaces is present.
					If Trim(File_To_DataTable.Rows.Item(i).Item(3)) <> "" Then
						If Not IsNumeric(File_To_DataTable.Rows.Item(i).Item(3)) Then
							theFileUploadForm.lstValidationError.Items.Add("Scripcode to be numeric in Row" & iline)
							iErrorRow = iErrorRow + 1
						End If
					End If
                       ' Same either-both-or-neither rule as above, applied to the pair in columns
                       ' 4 and 5.
                       If Trim(File_To_DataTable.Rows.Item(i).Item(4)) <> "" And Trim(File_To_DataTable.Rows.Item(i).Item(5)) = "" Or Trim(File_To_DataTable.Rows.Item(i).Item(4)) = "" And Trim(File_To_DataTable.Rows.Item(i).Item(5)) <> "" Then
                           theFileUploadForm.lstValidationError.Items.Add("MCXSX Symbol and Series both to be entered in Row " & iline)
                           iErrorRow = iErrorRow + 1
                       End If

				Else
					iline = File_To_DataTable.Rows.Item(i).Item(7)
                       theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
					iErrorRow = iErrorRow + 1
				End If

				' The Integer counter is used as a Boolean, so any nonzero count marks the row as
				' failed.
				If iErrorRow Then
					' Marks the row in place; the original column 0 value is replaced by the
					' marker.
					File_To_DataTable.Rows.Item(i).Item(0) = "VALIDATE_ERROR"
					lValidateErrorCount = lValidateErrorCount + 1
					theFileUploadForm.lstValidationError.Items.Add(File_To_DataTable.Rows.Item(i).Item(8))
                       theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
                   Else
					om_count = om_count + 1
				End If
			Next 
			
		Catch ex As Exception
               ' An exception ends the whole loop, so later rows are not checked, while counts and
               ' marks already made stay as they are.
               MsgBox(ex.Message)
           End Try

       End Function
	

	''' <summary>
	''' Validates a four-field row. Field 0 is a scripcode, fields 1 and 2 can stand in for it, and
	''' field 3 must be numeric. Errors add to the caller's iErrorRow.
	''' </summary>
	Function CheckHistoricalAverageVolume(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)


		Dim sField() As String

		Try


			' An empty row skips every field check. The final test still reads the ByRef counter,
			' so a nonzero value passed in by the caller still counts the row.
			If strRow <> "" Then
				sField = Split(strRow, "|")

				' No '|' gives one field. The error is counted and this exits before the counting
				' below, so the row is not listed.
				If UBound(sField) = 0 Then
					MsgBox("Seperator has to be '|'")
					iErrorRow = iErrorRow + 1
					lValidateErrorCount = lValidateErrorCount + 1
					Exit Function
				ElseIf UBound(sField) = 3 Then

                       ' The scripcode must be numeric only when fields 1 and 2 are both blank.
                       ' For "|||100", IsNumeric("") is False, so this adds one error and the
                       ' blank check below adds a second, giving iErrorRow = 2.
                       If Trim(sField(1)) = "" And Trim(sField(2)) = "" Then
                           If Not IsNumeric(sField(0)) Then
                               theFileUploadForm.lstValidationError.Items.Add("Scripcode to be numeric in Row" & iline)
                               iErrorRow = iErrorRow + 1
                           End If
                       End If

                       If Trim(sField(0)) = "" Then
                           If Trim(sField(1)) = "" And Trim(sField(2)) = "" Then
                               theFileUploadForm.lstValidationError.Items.Add("Symbol and Scripcode field is blank in Row" & iline)
                               iErrorRow = iErrorRow + 1
                           End If
                       End If
                       ' Field 3 is not trimmed before the test and has no blank exemption, so an
                       ' empty value fails.
                       If Not IsNumeric(sField(3)) Then
                           theFileUploadForm.lstValidationError.Items.Add("Historical Average Volume value has to be numeric in Row" & iline)
                           iErrorRow = iErrorRow + 1
                       End If
                   Else
                       theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                       iErrorRow = iErrorRow + 1
                   End If

				
			Else

			End If

               If iErrorRow Then
                   lValidateErrorCount = lValidateErrorCount + 1
                   theFileUploadForm.lstValidationError.Items.Add(strRow)
                   theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
               End If
           Catch ex As Exception
               MsgBox(ex.Message)
               iErrorRow = iErrorRow + 1
               lValidateErrorCount = lValidateErrorCount + 1
           End Try

	End Function

	''' <summary>
	''' Expects at least two fields: field 0 non-empty, field 1 numeric. Any runtime error shows
	''' a message, counts the row as an error and leaves.
	''' </summary>
	Function CheckCollateralMultiplierISIN(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)

		
           Dim sField() As String

           ' Any runtime error jumps to Err_Handler, which counts the row as an error without
           ' echoing it to the list.
           On Error GoTo Err_Handler

		If strRow <> "" Then
			sField = Split(strRow, "|")

			If UBound(sField) = 0 Then
				MsgBox("Seperator has to be '|'")
				iErrorRow = iErrorRow + 1
				lValidateErrorCount = lValidateErrorCount + 1
				Exit Function
               ElseIf UBound(sField) < 1 Then
                   theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                   iErrorRow = iErrorRow + 1
               Else
                   ' Field 0 is compared without Trim, so a value made only of spaces is not
                   ' treated as blank by this check.
                   If sField(0) = "" Then
                       theFileUploadForm.lstValidationError.Items.Add("ISIN field blank in Row" & iline)
                       iErrorRow = iErrorRow + 1
                   Else
                       ' Passes field 0 to CheckWidth with a limit of 20, the label "ISIN" and the
                       ' row number; iErrorRow is not passed.
                       CheckWidth(sField(0), 20, "ISIN", iline, False)
                   End If

                   ' Only fields 0 and 1 are read; any further fields are ignored.
                   If Not IsNumeric(sField(1)) Then
                       theFileUploadForm.lstValidationError.Items.Add("Haircut value has to be numeric in Row" & iline)
                       iErrorRow = iErrorRow + 1
                   End If
               End If
           Else

		End If

           If iErrorRow Then
               lValidateErrorCount = lValidateErrorCount + 1
               theFileUploadForm.lstValidationError.Items.Add(strRow)
               theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
           End If
           Exit Function
Err_Handler:
           MsgBox(Err.Description)
           iErrorRow = iErrorRow + 1
           lValidateErrorCount = lValidateErrorCount + 1
       End Function
	
	''' <summary>
	''' Validates an exposure margin row. Field 0 must be found in SegmentList, field 1 is not
	''' checked, and fields 2 to 5 are optional but must be numeric when not blank. Each of fields 2
	''' to 5 is tested only if the row is long enough to reach it.
	''' </summary>
	Function CheckExposureMargin(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)


		Dim sField() As String

		Try


			If strRow <> "" Then
				sField = Split(strRow, "|")

				' Unlike the first string checks, this exit shows the message but changes neither
				' iErrorRow nor lValidateErrorCount.
				If UBound(sField) = 0 Then
					MsgBox("Seperator has to be '|'")
					Exit Function
				ElseIf UBound(sField) >= 1 Then
                       Dim iFound As Integer
                       ' Array.BinarySearch returns a negative index when no match is found and
                       ' depends on SegmentList being sorted in its comparer's order. Field 0 is
                       ' not trimmed, so "FO " does not match "FO".
                       iFound = System.Array.BinarySearch(SegmentList, sField(0))
                       If iFound < 0 Then
                           theFileUploadForm.lstValidationError.Items.Add("Segemnt Enabled to be " & strSegmentList & " in Row " & iline)
                           iErrorRow = iErrorRow + 1
                       End If

                       If UBound(sField) >= 2 Then
                           If Trim(sField(2)) <> "" Then
                               If Not IsNumeric(sField(2)) Then
                                   theFileUploadForm.lstValidationError.Items.Add("Fut Sell exposure margin value has to be numeric in Row" & iline)
                                   iErrorRow = iErrorRow + 1
                               End If
                           End If
                       End If

                       If UBound(sField) >= 3 Then
                           If Trim(sField(3)) <> "" Then
                               If Not IsNumeric(sField(3)) Then
                                   theFileUploadForm.lstValidationError.Items.Add("Fut Buy exposure margin value has to be numeric in Row" & iline)
                                   iErrorRow = iErrorRow + 1
                               End If
                           End If
                       End If

                       If UBound(sField) >= 4 Then
                           If Trim(sField(4)) <> "" Then
                               If Not IsNumeric(sField(4)) Then
                                   theFileUploadForm.lstValidationError.Items.Add("Opt Sell exposure margin value has to be numeric in Row" & iline)
                                   iErrorRow = iErrorRow + 1
                               End If
                           End If
                       End If

                       If UBound(sField) >= 5 Then
                           If Trim(sField(5)) <> "" Then
                               If Not IsNumeric(sField(5)) Then
                                   theFileUploadForm.lstValidationError.Items.Add("Opt Buy exposure margin value has to be numeric in Row" & iline)
                                   iErrorRow = iErrorRow + 1
                               End If
                           End If
                       End If
                   Else
                       theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                       iErrorRow = iErrorRow + 1
                   End If
               End If

               If iErrorRow Then
                   lValidateErrorCount = lValidateErrorCount + 1
                   theFileUploadForm.lstValidationError.Items.Add(strRow)
                   theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
               End If
           Catch ex As Exception
               MsgBox(ex.Message)
               ' Jumps from the Catch block to the label below, which does nothing, so the
               ' function returns after showing the message and counts nothing for this row.
               GoTo Err_Handler
           End Try

           Exit Function

Err_Handler:

       End Function


	''' <summary>
	''' Validates a notional cash row. It needs an account id (field 0) and a numeric amount (field
	''' 1). Exchange (2), segment (3) and product (4) are optional but must come from fixed lists,
	''' or from ProductList, when given.
	''' </summary>
	Function CheckNotionalCash(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)


		Dim sField() As String

		Try


			If strRow <> "" Then
				sField = Split(strRow, "|")

				' As in CheckExposureMargin, a row with no separator only shows a message; no
				' error is counted.
				If UBound(sField) = 0 Then
					MsgBox("Seperator has to be '|'")
					Exit Function
				ElseIf UBound(sField) >= 1 Then
					If Trim(sField(0)) = "" Then
                           theFileUploadForm.lstValidationError.Items.Add("Account Id field is blank in Row" & iline)
                           iErrorRow = iErrorRow + 1
                       Else
                       End If

                       If Not IsNumeric(sField(1)) Then
                           theFileUploadForm.lstValidationError.Items.Add("Amount value has to be numeric in Row" & iline)
                           iErrorRow = iErrorRow + 1
                       End If

                       If UBound(sField) >= 2 Then
                           If Trim(sField(2)) <> "" Then
                               ' The value is compared untrimmed against the ten accepted codes,
                               ' so " NSE" with a leading space fails even though Trim made it
                               ' look non-blank.
                               If sField(2) <> "NSE" And sField(2) <> "BSE" And sField(2) <> "NCX" And sField(2) <> "CDS" And sField(2) <> "DGCX" And sField(2) <> "MFSS" And sField(2) <> "MCX" And sField(2) <> "MCXSX" And sField(2) <> "USE" And sField(2) <> "NSEL" Then
                                   theFileUploadForm.lstValidationError.Items.Add("Exchange to be set to NSE/BSE/NCX/CDS/DGCX/MFSS/MCX/MCXSX/USE/NSEL if specified in Row" & iline)
                                   iErrorRow = iErrorRow + 1
                               End If
                           End If
                       End If

                       If UBound(sField) >= 3 Then
                           If Trim(sField(3)) <> "" Then
                               ' The segment is also compared untrimmed, and it must be one of six
                               ' fixed codes.
                               If sField(3) <> "FO" And sField(3) <> "COM" And sField(3) <> "CASH" And sField(3) <> "MF" And sField(3) <> "CUR" And sField(3) <> "SPOT" Then
                                   theFileUploadForm.lstValidationError.Items.Add("Segment to have values FO/COM/CASH/MF/CUR/SPOT if specified in Row" & iline)
                                   iErrorRow = iErrorRow + 1
                               End If
                           End If
                       End If

                       If UBound(sField) >= 4 Then
                           If Trim(sField(4)) <> "" Then
                               Dim iFound As Integer
                               ' The product is trimmed before the binary search, unlike the
                               ' segment lookup in CheckExposureMargin. ProductList must be sorted
                               ' for the lookup to be reliable.
                               iFound = System.Array.BinarySearch(ProductList, Trim(sField(4)))
                               If iFound < 0 Then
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

               If iErrorRow Then
                   lValidateErrorCount = lValidateErrorCount + 1
                   theFileUploadForm.lstValidationError.Items.Add(strRow)
                   theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
               End If
           Catch ex As Exception
               ' The exception is only shown. Neither iErrorRow nor lValidateErrorCount is
               ' changed, so a row that fails this way is not reported as an error.
               MsgBox(ex.Message)
           End Try

	End Function
	
	''' <summary>
	''' Applies the CheckNotionalCash rules to each row of File_To_DataTable. Column 5 gates the
	''' optional checks the way UBound does in the string version, column 6 supplies the row number,
	''' and column 7 is echoed on failure.
	''' </summary>
	Function CheckNotionalCash_dataset()


		Dim iCount As Integer
		Dim i As Integer
		Dim iline As String

		Try
               iCount = File_To_DataTable.Rows.Count


               For i = 0 To iCount - 1

                   ' Reset at the start of every row, so one row's errors never carry into the
                   ' next.
                   iErrorRow = 0
                   iline = File_To_DataTable.Rows.Item(i).Item(6)

                   ' The account id and amount checks run on every row, whatever the count in
                   ' column 5.
                   If Trim(File_To_DataTable.Rows.Item(i).Item(0)) = "" Then
                       theFileUploadForm.lstValidationError.Items.Add("Account Id field is blank in Row" & iline)
                       iErrorRow = iErrorRow + 1
                   Else
                   End If

                   If Not IsNumeric(File_To_DataTable.Rows.Item(i).Item(1)) Then
                       theFileUploadForm.lstValidationError.Items.Add("Notional Cash has to be numeric in Row" & iline)
                       iErrorRow = iErrorRow + 1
                   End If

                   ' The count decides which optional columns are read. A value of 3 enables the
                   ' exchange and segment checks but not the product check, which needs 4.
                   If File_To_DataTable.Rows.Item(i).Item(5) >= 2 Then
                       If Trim(File_To_DataTable.Rows.Item(i).Item(2)) <> "" Then
                           If File_To_DataTable.Rows.Item(i).Item(2) <> "NSE" And File_To_DataTable.Rows.Item(i).Item(2) <> "BSE" And File_To_DataTable.Rows.Item(i).Item(2) <> "NCX" And File_To_DataTable.Rows.Item(i).Item(2) <> "CDS" And File_To_DataTable.Rows.Item(i).Item(2) <> "DGCX" And File_To_DataTable.Rows.Item(i).Item(2) <> "MFSS" And File_To_DataTable.Rows.Item(i).Item(2) <> "MCX" And File_To_DataTable.Rows.Item(i).Item(2) <> "MCXSX" And File_To_DataTable.Rows.Item(i).Item(2) <> "USE" And File_To_DataTable.Rows.Item(i).Item(2) <> "NSEL" Then
                               theFileUploadForm.lstValidationError.Items.Add("Exchange to be set to NSE/BSE/NCX/CDS/DGCX/MFSS/MCX/MCXSX/USE/NSEL if specified in Row" & iline)
                               iErrorRow = iErrorRow + 1
                           End If
                       End If
                   End If

                   If File_To_DataTable.Rows.Item(i).Item(5) >= 3 Then
                       If Trim(File_To_DataTable.Rows.Item(i).Item(3)) <> "" Then
                           If File_To_DataTable.Rows.Item(i).Item(3) <> "FO" And File_To_DataTable.Rows.Item(i).Item(3) <> "COM" And File_To_DataTable.Rows.Item(i).Item(3) <> "CASH" And File_To_DataTable.Rows.Item(i).Item(3) <> "MF" And File_To_DataTable.Rows.Item(i).Item(3) <> "CUR" And File_To_DataTable.Rows.Item(i).Item(3) <> "SPOT" Then
                               theFileUploadForm.lstValidationError.Items.Add("Segment to have values FO/COM/CASH/MF/CUR/SPOT if specified in Row" & iline)
                               iErrorRow = iErrorRow + 1
                           End If
                       End If
                   End If

                   If File_To_DataTable.Rows.Item(i).Item(5) >= 4 Then
                       If Trim(File_To_DataTable.Rows.Item(i).Item(4)) <> "" Then
                           Dim iFound As Integer
                           iFound = System.Array.BinarySearch(ProductList, Trim(File_To_DataTable.Rows.Item(i).Item(4)))
                           If iFound < 0 Then
                               theFileUploadForm.lstValidationError.Items.Add("Product Enabled to be " & strProductList & " in Row " & iline)
                               iErrorRow = iErrorRow + 1
                           End If
                       End If
                   End If

                   ' A failing row gets the marker in column 0, raises lValidateErrorCount once
                   ' and is echoed with a separator; a passing row adds one to om_count instead.
                   If iErrorRow Then
                       File_To_DataTable.Rows.Item(i).Item(0) = "VALIDATE_ERROR"
                       lValidateErrorCount = lValidateErrorCount + 1
                       theFileUploadForm.lstValidationError.Items.Add(File_To_DataTable.Rows.Item(i).Item(7))
                       theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
                   Else
                       om_count = om_count + 1
                   End If

               Next

           Catch ex As Exception
               ' An exception stops the loop and leaves any later rows unchecked and uncounted.
               MsgBox(ex.Message)
           End Try

       End Function
	
End Module
