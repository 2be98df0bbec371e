' Validates single rows of a pipe-separated upload file in three row layouts and writes one
' message per failed field to theFileUploadForm.lstValidationError. Each function splits the row
' on delimFUp, checks the field count, then checks each field in place, and hands width and expiry
' checks to CheckWidth and CheckExpiryDate. For each fault it finds itself, a function adds one to
' the caller's ByRef iErrorRow. A nonzero iErrorRow then makes the function count the row once in
' the shared lValidateErrorCount and list the raw row and a dashed divider under its messages.
' iErrorRow is never reset here, so callers must pass zero for each row.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.io
Partial Module modGeneral
    ''' <summary>The separator of the fields of a file-upload row, as the other validators name it.</summary>
    Public delimFUp As String = "|"

#Region "FileUpload_Validate"
    ''' <summary>
    ''' Checks a row of at least seven fields: account id, numeric limit, instrument name, symbol,
    ''' expiry date, strike price and option type. An optional eighth and ninth field hold a
    ''' category/client profile and a product. No return value is assigned, so callers read the
    ''' outcome from iErrorRow and lValidateErrorCount.
    ''' </summary>
    Public Function CheckSecurityLimitsNSEFO(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        On Error GoTo ErrHandler

        ' An empty row skips every check but still reaches the tally below, so it is listed only
        ' if iErrorRow was already nonzero on entry.
        If strRow <> "" Then
            Dim arrRow() As String

            ' Split keeps empty fields, so "a||b" gives three fields with a blank middle one;
            ' consecutive separators are not merged, and field positions stay fixed.
            arrRow = Split(strRow, delimFUp)
            ' With no separator the row is one field. It is counted in lValidateErrorCount but not
            ' listed, and this box appears again for every such row.
            If UBound(arrRow) = 0 Then
                MsgBox("Seperator has to be '" & delimFUp & "'")
                iErrorRow = iErrorRow + 1
                lValidateErrorCount = lValidateErrorCount + 1
                Exit Function
            End If
            ' UBound 6 means seven fields. A row with two to six fields gets only the "No
            ' sufficient fields" message and none of the per-field checks.
            If UBound(arrRow) >= 6 Then
                'AccountId
                If Trim(arrRow(0)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Account Id field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else
                End If
                'limit
                If Not IsNumeric(arrRow(1)) Then
                    theFileUploadForm.lstValidationError.Items.Add("Security limit to be numeric in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If
                'InstName
                If arrRow(2) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Instrument Name field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else
                    ' CheckWidth and CheckExpiryDate are not given iErrorRow, so faults they
                    ' report are not counted by these lines; only the blank, numeric and
                    ' option-type checks here add to it.
                    CheckWidth(arrRow(2), 6, "Instrument Name", iline, False)
                End If
                'Symbol
                If arrRow(3) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Symbol field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else
                    CheckWidth(arrRow(3), 10, "Symbol", iline, False)
                End If
                'ExpiryDate
                If arrRow(4) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Expiry Date field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else
                    ' The expiry is upper-cased before checking, so the check sees the same text
                    ' whatever letter case the file used.
                    CheckExpiryDate(UCase(arrRow(4)), 6, "Expiry Date", iline)
                End If
                'StrikePrice
                If arrRow(5) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("StrikePrice field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If
                'Option Type
                If Mid(arrRow(2), 1, 3) = "OPT" Then
                    If arrRow(6) <> "PE" And arrRow(6) <> "PA" And arrRow(6) <> "CE" And arrRow(6) <> "CA" Then
                        theFileUploadForm.lstValidationError.Items.Add("OptionType field to be PE/PA/CE/CA for OPT in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                ElseIf Mid(arrRow(2), 1, 3) = "FUT" Then
                    If arrRow(6) <> "XX" Then
                        theFileUploadForm.lstValidationError.Items.Add("OptionType field has to be XX for FUT in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
                'category_Client_Profile
                If UBound(arrRow) >= 7 Then
                    ' Field 7 is optional; when present it is trimmed and only width-checked, so a
                    ' blank value passes these lines.
                    CheckWidth(Trim(arrRow(7)), 20, "Category/Client profile", iline, False)
                End If
                ' The product is checked only when the row has exactly nine fields, so with ten or
                ' more it is skipped. A blank product is allowed.
                If UBound(arrRow) = 8 Then
                    If arrRow(8) <> "" Then
                        Dim iMatch As Integer
                        ' Array.BinarySearch with no comparer gives a reliable answer only if
                        ' ProductList is sorted by the default comparer. A negative result means
                        ' no match was found.
                        iMatch = Array.BinarySearch(ProductList, Trim(arrRow(8)))
                        If iMatch < 0 Then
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

        ' The row counts once in lValidateErrorCount however many messages it produced. For
        ' example, three bad fields give three messages, one count, then the raw row and a
        ' divider.
        If iErrorRow <> 0 Then
            lValidateErrorCount = lValidateErrorCount + 1
            theFileUploadForm.lstValidationError.Items.Add(strRow)
            theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
        End If

        Exit Function

' Any runtime error jumps here and shows its text. The row is counted, but the messages already
' added are left without the raw row and divider beneath them.
ErrHandler:
        MsgBox(Err.Description)
        iErrorRow = iErrorRow + 1
        lValidateErrorCount = lValidateErrorCount + 1
    End Function
    ''' <summary>
    ''' Checks a symbol|series|limits row. The symbol is width-checked to 10 and the series to 2,
    ''' then one to three limit columns are read, depending on the field count. At least one limit
    ''' must be filled, and each filled limit must be numeric.
    ''' </summary>
    Public Function CheckPositionLimitsNSE(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        On Error GoTo ErrHandler
        If strRow <> "" Then
            Dim arrRow() As String
            arrRow = Split(strRow, delimFUp)
            If UBound(arrRow) = 0 Then
                MsgBox("Seperator has to be '" & delimFUp & "'")
                iErrorRow = iErrorRow + 1
                lValidateErrorCount = lValidateErrorCount + 1
                Exit Function
            End If
            Dim iMatch As Boolean
            iMatch = False
            ' Three fields are the minimum here; a two-field row gets only the "No sufficient
            ' fields" message.
            If UBound(arrRow) >= 2 Then
                'Symbol
                If Trim(arrRow(0)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Symbol field is blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else
                    CheckWidth(Trim(arrRow(0)), 10, "Symbol", iline, False)
                End If
                'Series
                If Trim(arrRow(1)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Series field is blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else
                    CheckWidth(Trim(arrRow(1)), 2, "Series", iline, False)
                End If

                ' Limits are read for three or more fields. Fields after the dealer limit are not
                ' checked.
                If UBound(arrRow) >= 4 Then

                    ' With five or more fields, the row fails the presence test only when all
                    ' three limits are blank. For example, "ABC|EQ||500|" has UBound 4, a blank
                    ' broker and dealer limit and a numeric account limit of 500, so no message is
                    ' added.
                    If (Trim(arrRow(2)) = "") And (Trim(arrRow(3)) = "") And (Trim(arrRow(4)) = "") Then
                        theFileUploadForm.lstValidationError.Items.Add("Broker or Account or Dealer Position Limit to be numeric in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                    If Trim(arrRow(2)) <> "" Then
                        If Not IsNumeric(arrRow(2)) Then
                            theFileUploadForm.lstValidationError.Items.Add("Broker Position Limit to be numeric in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If

                    End If
                    If Trim(arrRow(3)) <> "" Then
                        If Not IsNumeric(arrRow(3)) Then
                            theFileUploadForm.lstValidationError.Items.Add("Account Position Limit  to be numeric in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                    If Trim(arrRow(4)) <> "" Then
                        If Not IsNumeric(arrRow(4)) Then
                            theFileUploadForm.lstValidationError.Items.Add("Dealer Position Limit  to be numeric in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If


                ElseIf UBound(arrRow) = 3 Then
                    ' With four fields only the broker and account limits exist, and at least one
                    ' of them must be filled.
                    If (Trim(arrRow(2)) = "") And (Trim(arrRow(3)) = "") Then
                        theFileUploadForm.lstValidationError.Items.Add("Broker or Account or Dealer Position Limit to be numeric in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                    If Trim(arrRow(2)) <> "" Then
                        If Not IsNumeric(arrRow(2)) Then
                            theFileUploadForm.lstValidationError.Items.Add("Broker Position Limit to be numeric in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If

                    End If
                    If Trim(arrRow(3)) <> "" Then
                        If Not IsNumeric(arrRow(3)) Then
                            theFileUploadForm.lstValidationError.Items.Add("Account Position Limit  to be numeric in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                ElseIf UBound(arrRow) = 2 Then
                    ' With three fields the broker limit is the only limit. A blank one gets the
                    ' combined message, and a non-numeric one gets the broker message.
                    If Trim(arrRow(2)) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Broker or Account or Dealer Position Limit to be numeric in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                    If Trim(arrRow(2)) <> "" Then
                        If Not IsNumeric(arrRow(2)) Then
                            theFileUploadForm.lstValidationError.Items.Add("Broker Position Limit to be numeric in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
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

        Exit Function

ErrHandler:
        MsgBox(Err.Description)
        iErrorRow = iErrorRow + 1
        lValidateErrorCount = lValidateErrorCount + 1
    End Function
    ''' <summary>
    ''' Runs the same limit checks as CheckPositionLimitsNSE but keys the row on a numeric scrip
    ''' code in field 0 with no series, so the broker, account and dealer limits sit in fields 1 to
    ''' 3.
    ''' </summary>
    Public Function CheckPositionLimitsBSE(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        On Error GoTo ErrHandler
        If strRow <> "" Then
            Dim arrRow() As String
            arrRow = Split(strRow, delimFUp)
            If UBound(arrRow) = 0 Then
                MsgBox("Seperator has to be '" & delimFUp & "'")
                iErrorRow = iErrorRow + 1
                lValidateErrorCount = lValidateErrorCount + 1
                Exit Function
            End If
            If UBound(arrRow) >= 1 Then


                ' IsNumeric is false for an empty or blank field, so a missing scrip code is also
                ' reported by this message.
                If Not IsNumeric(arrRow(0)) Then
                    theFileUploadForm.lstValidationError.Items.Add("Scripcode value has to be numeric in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If
                If UBound(arrRow) >= 3 Then

                    ' "123|||" splits to UBound 3 with all limits blank and gets one message for
                    ' the row. "123|||50" passes with only the dealer limit set.
                    If (Trim(arrRow(1)) = "") And (Trim(arrRow(2)) = "") And (Trim(arrRow(3)) = "") Then
                        theFileUploadForm.lstValidationError.Items.Add("Broker or Account or Dealer Position Limit to be numeric in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                    If Trim(arrRow(1)) <> "" Then
                        If Not IsNumeric(arrRow(1)) Then
                            theFileUploadForm.lstValidationError.Items.Add("Broker Position Limit to be numeric in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If

                    End If
                    If Trim(arrRow(2)) <> "" Then
                        If Not IsNumeric(arrRow(2)) Then
                            theFileUploadForm.lstValidationError.Items.Add("Account Position Limit  to be numeric in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                    If Trim(arrRow(3)) <> "" Then
                        If Not IsNumeric(arrRow(3)) Then
                            theFileUploadForm.lstValidationError.Items.Add("Dealer Position Limit  to be numeric in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If


                ElseIf UBound(arrRow) = 2 Then
                    ' With three fields only the broker and account limits exist, and at least one
                    ' of them must be filled.
                    If (Trim(arrRow(1)) = "") And (Trim(arrRow(2)) = "") Then
                        theFileUploadForm.lstValidationError.Items.Add("Broker or Account or Dealer Position Limit to be numeric in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                    If Trim(arrRow(1)) <> "" Then
                        If Not IsNumeric(arrRow(1)) Then
                            theFileUploadForm.lstValidationError.Items.Add("Broker Position Limit to be numeric in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If

                    End If
                    If Trim(arrRow(2)) <> "" Then
                        If Not IsNumeric(arrRow(2)) Then
                            theFileUploadForm.lstValidationError.Items.Add("Account Position Limit  to be numeric in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                ElseIf UBound(arrRow) = 1 Then
                    ' With two fields the broker limit is the only limit. "123|" fails as blank,
                    ' and "123|abc" fails as non-numeric.
                    If Trim(arrRow(1)) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Broker or Account or Dealer Position Limit to be numeric in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                    If Trim(arrRow(1)) <> "" Then
                        If Not IsNumeric(arrRow(1)) Then
                            theFileUploadForm.lstValidationError.Items.Add("Broker Position Limit to be numeric in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If

                End If
            Else
                theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                iErrorRow = iErrorRow + 1


            End If
        End If

        ' The tally matches the other two validators, so a BSE row also counts once and is listed
        ' after its messages.
        If iErrorRow <> 0 Then
            lValidateErrorCount = lValidateErrorCount + 1
            theFileUploadForm.lstValidationError.Items.Add(strRow)
            theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
        End If

        Exit Function

' As above, an error here counts the row but does not list it, and any messages already added stay
' in the list.
ErrHandler:
        MsgBox(Err.Description)
        iErrorRow = iErrorRow + 1
        lValidateErrorCount = lValidateErrorCount + 1
    End Function

#End Region

End Module
