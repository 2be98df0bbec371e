' Checks one pipe-delimited row of a limits upload file field by field, adding a line to the
' upload form's validation list for each problem and counting it in the caller's error counter.
' The caller passes the raw row, its line number, a ByRef error count and a type that labels the
' first field. Shared module values (ProductList, strProductList, ArrCategory, BrokerCode) supply
' the lookups, while iDataRow and lValidateErrorCount receive running totals. Only the first four
' fields must be present; later fields are checked only when the row reaches them and they are not
' blank.
Imports Microsoft.VisualBasic
Imports System
Imports System.Windows.Forms
Imports Microsoft.Office.Interop
Imports System.Collections
Imports System.Reflection
Imports System.Security.Cryptography


Partial Module modGeneral



#Region " First Validation "
    ''' <summary>
    ''' No return value is assigned; results come back through iErrorRow, the form's list and the
    ''' shared counters.
    ''' </summary>
    Public Function CheckRMSLimits(ByVal strRow As String, _
                                        ByVal iline As Integer, _
                                        ByRef iErrorRow As Integer, ByVal strType As String)

        Try
            ' A blank row is skipped, but the error summary at the end still runs, so a nonzero
            ' iErrorRow passed in will echo the empty row.
            If strRow = "" Then
            Else

                Dim LinStr() As String = Split(strRow, "|")

                ' With no "|" the split gives a single element, so UBound is 0; the function exits
                ' here, skipping the error summary and iDataRow.
                If UBound(LinStr) = 0 Then
                    MsgBox("Seperator has to be '|'")
                    Exit Function
                End If

                ' Fields 0 to 3 are required, so at least three separators are needed; for example
                ' "A|NSE|FO" has UBound 2 and is rejected.
                If UBound(LinStr) < 3 Then
                    theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                    iErrorRow = iErrorRow + 1
                Else

                    ' strType only chooses the label in the message for a blank first field; any
                    ' other strType skips the first-field check entirely.
                    If strType = "AccountId" Then
                        If LinStr(0) = "" Then
                            theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        Else

                        End If
                    ElseIf strType = "UserId" Then
                        If LinStr(0) = "" Then
                            theFileUploadForm.lstValidationError.Items.Add("UserId field blank in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        Else

                        End If
                    ElseIf strType = "ClientGroup" Then
                        If LinStr(0) = "" Then
                            theFileUploadForm.lstValidationError.Items.Add("ClientGroup field blank in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        Else
                        End If
                    ElseIf strType = "BranchLevel" Then
                        If LinStr(0) = "" Then
                            theFileUploadForm.lstValidationError.Items.Add("BranchLevel field blank in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        Else
                        End If
                    ElseIf strType = "Broker" Then
                        If LinStr(0) = "" Then
                            theFileUploadForm.lstValidationError.Items.Add("Broker field blank in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        Else

                        End If
                    End If

                    ' A blank exchange is allowed; a non-blank one must match one of the listed
                    ' codes exactly, with case and spaces significant, so "nse" is reported.
                    If Not (LinStr(1) = "") Then
                        If Not (LinStr(1) = "NSE") And Not (LinStr(1) = "BSE") And Not (LinStr(1) = "NCX") And Not (LinStr(1) = "CDS") And Not (LinStr(1) = "DGCX") And Not (LinStr(1) = "MFSS") And Not (LinStr(1) = "MCX") And Not (LinStr(1) = "MCXSX") And Not (LinStr(1) = "USE") And Not (LinStr(1) = "NSEL") Then
                            theFileUploadForm.lstValidationError.Items.Add("Exchange to be set to NSE/BSE/NCX/CDS/DGCX/MFSS/MCX/MCXSX/USE/NSEL if specified in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        Else
                        End If
                    End If

                    ' Same rule as the exchange: a blank segment passes, otherwise it must match a
                    ' listed code exactly.
                    If Not (LinStr(2) = "") Then
                        If Not (LinStr(2) = "FO") And Not (LinStr(2) = "COM") And Not (LinStr(2) = "CASH") And Not (LinStr(2) = "MF") And Not (LinStr(2) = "CUR") And Not (LinStr(2) = "SPOT") And Not (LinStr(2) = "SLBM") Then
                            theFileUploadForm.lstValidationError.Items.Add("Segment to have values FO/COM/CASH/MF/CUR/SPOT/SLBM if specified in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        Else
                        End If

                    End If


                    If Not (Trim(LinStr(3)) = "") Then

                        Dim iInteger As Integer
                        ' BinarySearch gives correct results only if ProductList is sorted in the
                        ' default comparer's order; a negative result means not found. If
                        ' ProductList is Nothing the call throws and the Catch below reports it.
                        iInteger = Array.BinarySearch(ProductList, Trim(LinStr(3)))

                        If iInteger < 0 Then
                            ' strProductList supplies the list of allowed values shown to the
                            ' user.
                            theFileUploadForm.lstValidationError.Items.Add("Product Enabled to be " & strProductList & " in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If

                    If UBound(LinStr) >= 16 Then

                        If Not (LinStr(16) = "") Then

                            ' When broker postfixing is on, categories are stored with the broker
                            ' code appended, so " Retail " with BrokerCode "X" is looked up as
                            ' "Retail-X".
                            If theFileUploadForm.chkPostFixBroker.Checked = True Then
                                If Not (ArrCategory.Contains(Strings.Trim(LinStr(16)) & "-" & BrokerCode)) Then
                                    theFileUploadForm.lstValidationError.Items.Add(Strings.Trim(LinStr(16) & "-" & BrokerCode) & " Category doesn't exist , Row " & iline)
                                    iErrorRow = iErrorRow + 1
                                End If
                            Else
                                If Not (ArrCategory.Contains(Strings.Trim(LinStr(16)))) Then
                                    theFileUploadForm.lstValidationError.Items.Add(Strings.Trim(LinStr(16)) & " Category doesn't exist , Row " & iline)
                                    iErrorRow = iErrorRow + 1
                                End If
                            End If


                        End If
                    End If

                    If UBound(LinStr) >= 17 Then
                        If Not (Trim(LinStr(17)) = "") Then

                            ' The blank test trims but this comparison does not, so "YES" passes
                            ' while " yes" is reported.
                            If (Not (LCase(LinStr(17)) = "yes")) And (Not (LCase(LinStr(17)) = "no")) Then
                                theFileUploadForm.lstValidationError.Items.Add("Group wise validation indicator should be yes or no in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If

                        End If

                    End If


                    If UBound(LinStr) >= 20 Then

                        If Not (Trim(LinStr(20)) = "") Then
                            ' IsNumeric accepts anything Visual Basic can convert to a number,
                            ' such as "1,000" or "-5".
                            If Not (IsNumeric(LinStr(20))) Then
                                theFileUploadForm.lstValidationError.Items.Add("Collateral value to be Numeric in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If


                    If UBound(LinStr) >= 21 Then

                        If Not (Trim(LinStr(21)) = "") Then
                            If Not (IsNumeric(LinStr(21))) Then
                                theFileUploadForm.lstValidationError.Items.Add("Buy Exposure Limit for Futures to be Numeric in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If

                    If UBound(LinStr) >= 22 Then

                        If Not (Trim(LinStr(22)) = "") Then
                            If Not (IsNumeric(LinStr(22))) Then
                                theFileUploadForm.lstValidationError.Items.Add("Sell Exposure Limit for Futures to be Numeric in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If

                    If UBound(LinStr) >= 23 Then

                        If Not (Trim(LinStr(23)) = "") Then
                            If Not (IsNumeric(LinStr(23))) Then
                                theFileUploadForm.lstValidationError.Items.Add("Buy Exposure Limit for Options to be Numeric in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If

                    If UBound(LinStr) >= 24 Then

                        If Not (Trim(LinStr(24)) = "") Then
                            If Not (IsNumeric(LinStr(24))) Then
                                theFileUploadForm.lstValidationError.Items.Add("Sell Exposure Limit for Options to be Numeric in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If

                    If UBound(LinStr) >= 25 Then

                        If Not (Trim(LinStr(25)) = "") Then
                            If Not (IsNumeric(LinStr(25))) Then
                                theFileUploadForm.lstValidationError.Items.Add("Notional Cash to be Numeric in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If


                    ' Columns 18, 19 and 26 are not checked. Each non-numeric column from 27 to 35
                    ' adds its own identical message and counts separately, so three bad columns
                    ' add 3 to iErrorRow.
                    For i1 As Integer = 27 To 35
                        If UBound(LinStr) >= i1 Then
                            If Not (Trim(LinStr(i1)) = "") Then
                                If Not (IsNumeric(LinStr(i1))) Then
                                    theFileUploadForm.lstValidationError.Items.Add("Adhoc Margin to be Numeric in Row " & iline)
                                    iErrorRow = iErrorRow + 1
                                End If
                            End If
                        End If
                    Next



                    ' Counts every row that had at least four fields, whether or not it produced
                    ' errors.
                    iDataRow = iDataRow + 1
                End If

            End If

            ' lValidateErrorCount rises once per faulty row, however many messages it produced,
            ' and the raw row plus a separator follows that row's messages.
            If iErrorRow <> 0 Then
                lValidateErrorCount = lValidateErrorCount + 1
                theFileUploadForm.lstValidationError.Items.Add(strRow)
                theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
            End If
        Catch ex As Exception
            ' Any exception is shown to the user and swallowed, so the caller carries on with
            ' whatever iErrorRow reached before the failure.
            MsgBox(ex.Message)
        Finally
        End Try
    End Function
#End Region

End Module
