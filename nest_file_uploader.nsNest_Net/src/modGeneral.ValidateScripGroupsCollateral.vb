' Validates single rows of pipe-delimited upload files, with one function per upload kind: adding
' and assigning scrip groups, deleting groups, collateral values, throttle limits, collateral
' master symbols, ISINs and collateral multipliers. Each function takes the row text, its line
' number and a ByRef per-row error counter. It splits the row on '|' and checks field counts,
' blanks, allowed codes and numeric fields, and it passes field widths to CheckWidth. Messages go
' to theFileUploadForm.lstValidationError, and each failed check raises iErrorRow. Most functions
' end by adding one to the shared lValidateErrorCount when iErrorRow is nonzero and echoing the
' row with a dashed line, so the caller must pass zero for each new row.
Imports System.Data.SqlClient
Imports Microsoft.Office.Interop
Imports System.Security.Cryptography

Partial Module modGeneral

    ''' <summary>
    ''' Expects at least three fields: group name (0), rules (1) and exchange segment (2). Fields 3
    ''' to 5 are never examined. Fields 6 to 8 are optional limits that are checked only when the
    ''' row reaches them. An empty row produces no messages and is tallied only if iErrorRow was
    ''' already nonzero.
    ''' </summary>
    Public Function CheckAddRMSScripGroup(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        Try
            If strRow <> "" Then


                Dim strData() As String
                strData = Split(strRow, "|")

                ' Split always yields at least one element, so UBound 0 means the row has no '|'.
                ' Such a row is counted as an error here, and exiting skips the tally below.
                If UBound(strData) = 0 Then
                    MsgBox("Seperator has to be '|'")
                    iErrorRow = iErrorRow + 1
                    lValidateErrorCount = lValidateErrorCount + 1
                    Exit Function
                End If
                ' UBound 2 means three fields, so "G1|R1|nse_fo" is the shortest row that gets its
                ' fields checked. "G1|R1" falls to the insufficient-fields branch.
                If UBound(strData) >= 2 Then
                    If strData(0) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Group Name field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                        ' strData(0) is not trimmed, so a name of only spaces passes the blank
                        ' test and goes to the 40-character width check.
                        CheckWidth(strData(0), 40, "Group Name", iline, False)
                    End If

                    If Trim(strData(1)) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Rules field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If


                    ' The trimmed segment must equal one of the seven listed codes. A blank or
                    ' missing segment fails this test, because an empty string matches none of
                    ' them.
                    If Trim(strData(2)) <> "nse_fo" And Trim(strData(2)) <> "ncx_fo" And Trim(strData(2)) <> "mcx_fo" And Trim(strData(2)) <> "nse_cm" And Trim(strData(2)) <> "cde_fo" And Trim(strData(2)) <> "bse_cm" And Trim(strData(2)) <> "bse_fo" Then
                        theFileUploadForm.lstValidationError.Items.Add("The Exchange Segment to be nse_fo/ncx_fo/mcx_fo/nse_cm/cde_fo/bse_cm/bse_fo in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If

                    ' A limit field may be blank. When it has text, IsNumeric must accept it, so
                    ' "100" passes and "1OO" is reported.
                    If UBound(strData) >= 6 Then
                        If Trim(strData(6)) <> "" Then
                            If Not IsNumeric(strData(6)) Then
                                theFileUploadForm.lstValidationError.Items.Add("Group Exposure Limit to be numeric in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If

                    If UBound(strData) >= 7 Then
                        If Trim(strData(7)) <> "" Then
                            If Not IsNumeric(strData(7)) Then
                                theFileUploadForm.lstValidationError.Items.Add("Group Position Limit to be numeric in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If

                    If UBound(strData) >= 8 Then
                        If Trim(strData(8)) <> "" Then
                            If Not IsNumeric(strData(8)) Then
                                theFileUploadForm.lstValidationError.Items.Add("Group Freeze Limit to be numeric in Row" & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                    End If

                Else
                    theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                    iErrorRow = iErrorRow + 1
                End If


            End If


            ' The row is tallied once however many checks failed. Three failed fields leave
            ' iErrorRow at 3 but add only one to lValidateErrorCount.
            If iErrorRow <> 0 Then
                lValidateErrorCount = lValidateErrorCount + 1   '7 Jan 2014
                theFileUploadForm.lstValidationError.Items.Add(strRow)
                theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
            End If

        Catch ex As Exception
            ' An exception ends the check here and skips the tally above, so the row is counted as
            ' an error but not echoed.
            MsgBox(ex.Message)
            iErrorRow = iErrorRow + 1
            lValidateErrorCount = lValidateErrorCount + 1
        End Try

    End Function

    ''' <summary>
    ''' Expects a category name in field 0 followed by any number of group names. At least two
    ''' fields are required, and the names are width-checked at 32 and 40 characters.
    ''' </summary>
    Public Function CheckAssignRMSScripGroup(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        ' Runtime errors jump to ErrorHandler, past the tally at the end, so a failing row is
        ' counted there but not echoed.
        On Error GoTo ErrorHandler


        If strRow <> "" Then


            Dim strData() As String
            Dim iCount As Integer
            strData = Split(strRow, "|")

            If UBound(strData) = 0 Then
                MsgBox("Seperator has to be '|'")
                iErrorRow = iErrorRow + 1
                lValidateErrorCount = lValidateErrorCount + 1
                Exit Function
            End If
            If UBound(strData) >= 1 Then
                If strData(0) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Category Name field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else
                    CheckWidth(strData(0), 32, "Category Name", iline, False)
                End If

                ' A trailing '|' produces an empty last field, which the blank test below skips.
                ' "CAT|G1|" therefore checks only G1.
                For iCount = 1 To UBound(strData)

                    If Trim(strData(iCount)) <> "" Then
                        CheckWidth(Trim(strData(iCount)), 40, "Group Name", iline, False)
                    End If

                Next iCount

            Else
                theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                iErrorRow = iErrorRow + 1
            End If


        End If


        If iErrorRow <> 0 Then
            lValidateErrorCount = lValidateErrorCount + 1  '7 Jan 2014
            theFileUploadForm.lstValidationError.Items.Add(strRow)
            theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
        End If
        ' Exit Function keeps a successful run from falling into ErrorHandler.
        Exit Function
ErrorHandler:
        MsgBox(Err.Description)
        iErrorRow = iErrorRow + 1
        lValidateErrorCount = lValidateErrorCount + 1

    End Function

    ''' <summary>
    ''' The whole row is treated as one scrip group value and is never split. Unlike the other
    ''' checks, an empty row is reported as an error and then echoed as an empty line.
    ''' </summary>
    Public Function CheckDeleteRMSScripGroup(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        Try
            Dim strData() As String

            If strRow = "" Then
                theFileUploadForm.lstValidationError.Items.Add("Scrip Group field blank in Row" & iline)
                iErrorRow = iErrorRow + 1
            End If
            If iErrorRow <> 0 Then
                lValidateErrorCount = lValidateErrorCount + 1   '7 Jan 2014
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
    ''' Requires exactly five fields: account, exchange, segment, product and collateral value. Four
    ''' or six fields both give the insufficient-fields message. "A1|NSE|FO|P|100" has UBound 4 and
    ''' is checked.
    ''' </summary>
    Public Function CheckSingleCollateralValue(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        On Error GoTo ErrorHandler
        If strRow <> "" Then

            Dim strData() As String
            strData = Split(strRow, "|")

            If UBound(strData) = 0 Then
                MsgBox("Seperator has to be '|'")
                iErrorRow = iErrorRow + 1
                lValidateErrorCount = lValidateErrorCount + 1
                Exit Function
            End If

            If UBound(strData) = 4 Then
                If Trim(strData(0)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Account Id field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If

                ' Exchange and segment may be left blank. When they are given, their trimmed
                ' values must be one of the listed codes.
                If Trim(strData(1)) <> "" Then
                    If Trim(strData(1)) <> "NSE" And Trim(strData(1)) <> "BSE" And Trim(strData(1)) <> "MFSS" And Trim(strData(1)) <> "ICEX" And Trim(strData(1)) <> "MCX" Then
                        theFileUploadForm.lstValidationError.Items.Add("The Exchange field to be NSE/BSE/MFSS/ICEX/MCX in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If

                If Trim(strData(2)) <> "" Then
                    If Trim(strData(2)) <> "FO" And Trim(strData(2)) <> "COM" And Trim(strData(2)) <> "CASH" And Trim(strData(2)) <> "MF" And Trim(strData(2)) <> "SPOT" And Trim(strData(2)) <> "CUR" And Trim(strData(2)) <> "SLBM" Then
                        theFileUploadForm.lstValidationError.Items.Add("The Segment field to be FO/COM/CASH/MF/SPOT/CUR/SLBM in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If

                If Trim(strData(3)) <> "" Then
                    Dim lookfor As Integer
                    ' Array.BinarySearch needs ProductList sorted in the default comparer's order,
                    ' otherwise a listed product can be missed. A negative result means the
                    ' product was not found.
                    lookfor = Array.BinarySearch(ProductList, Trim(strData(3)))
                    If lookfor < 0 Then
                        theFileUploadForm.lstValidationError.Items.Add("Product Enabled to be " & strProductList & " in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If

                ' The collateral value is mandatory. IsNumeric rejects an empty string, so a blank
                ' value is reported here.
                If Not IsNumeric(strData(4)) Then
                    theFileUploadForm.lstValidationError.Items.Add("Collateral value to be Numeric in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If
            Else
                theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                iErrorRow = iErrorRow + 1
            End If

        End If


        If iErrorRow <> 0 Then
            lValidateErrorCount = lValidateErrorCount + 1    '7 Jan 2014
            theFileUploadForm.lstValidationError.Items.Add(strRow)
            theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
        End If
        Exit Function
ErrorHandler:
        MsgBox(Err.Description)
        iErrorRow = iErrorRow + 1
        lValidateErrorCount = lValidateErrorCount + 1

    End Function


    ''' <summary>
    ''' Field 0 is a user id of up to 15 characters, and the later fields form count/seconds pairs
    ''' at (1,2), (3,4) and (5,6). This function has no closing tally, so a failed check raises
    ''' iErrorRow but does not raise lValidateErrorCount or echo the row. Rows with fewer than three
    ''' fields produce no message.
    ''' </summary>
    Public Function CheckSettingThrottleLimit(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        Try


            If strRow <> "" Then
                Dim strData() As String
                Dim iCount As Integer
                strData = Split(strRow, "|")

                If UBound(strData) = 0 Then
                    MsgBox("Seperator has to be '|'")
                    iErrorRow = iErrorRow + 1
                    lValidateErrorCount = lValidateErrorCount + 1
                    Exit Function
                End If

                If UBound(strData) >= 2 Then
                    If strData(0) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("UserId field blank in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                        CheckWidth(strData(0), 15, "UserID", iline, False)
                    End If

                    ' Every field after the user id must be numeric, including blank ones, because
                    ' IsNumeric("") is False. "U1|5||" reports both empty fields.
                    For iCount = 1 To UBound(strData)
                        If Not IsNumeric(strData(iCount)) Then
                            theFileUploadForm.lstValidationError.Items.Add(strData(iCount) & " value is to be numeric in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If

                    Next iCount


                    If UBound(strData) >= 2 Then
                        ' A pair must be both zero or both positive. "U1|5|0" is reported, while
                        ' "U1|0|0" and "U1|5|10" pass. A negative count with zero seconds passes
                        ' this test, since neither clause matches.
                        If (Val(strData(1)) > 0 And Val(strData(2)) = 0) Or (Val(strData(1)) = 0 And Val(strData(2)) > 0) Then
                            theFileUploadForm.lstValidationError.Items.Add("Pls enter the values of both Count and Seconds in numeric in Row " & iline)
                            iErrorRow = iErrorRow + 1

                        End If
                    End If


                    ' The second pair is tested only when field 4 exists. A row of exactly four
                    ' fields gets field 3 checked only for being numeric.
                    If UBound(strData) >= 4 Then
                        If (Val(strData(3)) > 0 And Val(strData(4)) = 0) Or (Val(strData(3)) = 0 And Val(strData(4)) > 0) Then
                            theFileUploadForm.lstValidationError.Items.Add("Pls enter the values of both Count and Seconds in numeric in Row " & iline)
                            iErrorRow = iErrorRow + 1

                        End If
                    End If


                    ' The third pair follows the same both-zero-or-both-positive rule and needs at
                    ' least seven fields.
                    If UBound(strData) >= 6 Then
                        If (Val(strData(5)) > 0 And Val(strData(6)) = 0) Or (Val(strData(5)) = 0 And Val(strData(6)) > 0) Then
                            theFileUploadForm.lstValidationError.Items.Add("Pls enter the values of both Count and Seconds in numeric in Row " & iline)
                            iErrorRow = iErrorRow + 1

                        End If
                    End If

                End If


            End If


        Catch ex As Exception
            MsgBox(ex.Message)
            iErrorRow = iErrorRow + 1
            lValidateErrorCount = lValidateErrorCount + 1
        End Try
    End Function

    ''' <summary>
    ''' Field 0 is an optional numeric scrip code. Fields 1 and 2 are a symbol and series that must
    ''' be both filled or both blank. An optional second symbol/series pair is read only when the
    ''' row has exactly five fields.
    ''' </summary>
    Public Function CheckCollateralMaster(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        On Error GoTo ErrorHandler

        If strRow <> "" Then

            Dim strData() As String
            strData = Split(strRow, "|")

            If UBound(strData) = 0 Then
                MsgBox("Seperator has to be '|'")
                iErrorRow = iErrorRow + 1
                lValidateErrorCount = lValidateErrorCount + 1
                Exit Function
            End If
            If UBound(strData) >= 2 Then


                If Trim(strData(0)) <> "" And Not IsNumeric(strData(0)) Then
                    theFileUploadForm.lstValidationError.Items.Add("Scripcode to be numeric in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If


                ' This test and the next one cover the two halves of a mismatch, so a mismatch
                ' reports only once. A symbol without a series is reported here, and a series
                ' without a symbol is reported below. When both are blank, CheckWidth receives
                ' empty strings.
                If (Trim(strData(1)) <> "" And Trim(strData(2)) = "") Then
                    theFileUploadForm.lstValidationError.Items.Add("Symbol/Series field is blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else
                    CheckWidth(Trim(strData(1)), 10, "Symbol", iline, False)
                End If

                If (Trim(strData(1)) = "" And Trim(strData(2)) <> "") Then
                    theFileUploadForm.lstValidationError.Items.Add("Symbol/Series field is blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else
                    CheckWidth(Trim(strData(2)), 2, "Series", iline, False)
                End If


                ' The second pair is read only when UBound is exactly 4. With four fields or with
                ' six or more fields, it is ignored entirely.
                If UBound(strData) = 4 Then
                    If (Trim(strData(3)) <> "" And Trim(strData(4)) <> "") Then
                        CheckWidth(Trim(strData(3)), 10, "Symbol", iline, False)
                        CheckWidth(Trim(strData(4)), 2, "Series", iline, False)
                    ElseIf (Trim(strData(3)) <> "" And Trim(strData(4)) = "") Or (Trim(strData(3)) = "" And Trim(strData(4)) <> "") Then
                        theFileUploadForm.lstValidationError.Items.Add("MCX-SX-EQ Symbol/Series field is blank in Row" & iline)
                        iErrorRow = iErrorRow + 1

                    End If

                End If


            Else
                theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                iErrorRow = iErrorRow + 1
            End If
        End If


        If iErrorRow <> 0 Then
            lValidateErrorCount = lValidateErrorCount + 1    '7 Jan 2014
            theFileUploadForm.lstValidationError.Items.Add(strRow)
            theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
        End If
        Exit Function
ErrorHandler:
        MsgBox(Err.Description)
        iErrorRow = iErrorRow + 1
        lValidateErrorCount = lValidateErrorCount + 1
    End Function

    ''' <summary>
    ''' Each row holds a single ISIN. The function checks only that it is non-empty and passes it to
    ''' CheckWidth with a 20-character width.
    ''' </summary>
    Public Function CheckCollateralMasterISIN(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        On Error GoTo ErrorHandler

        If strRow <> "" Then
            Dim strData() As String
            Dim sISIN As String
            sISIN = strRow

            strData = Split(strRow, "|")
            ' Only one ISIN is allowed per row. Any '|' stops the check with a message, and the
            ' row is counted as an error.
            If UBound(strData) <> 0 Then
                MsgBox("ISIN should be row seperated")
                iErrorRow = iErrorRow + 1
                lValidateErrorCount = lValidateErrorCount + 1
                Exit Function
            End If


            ' The value is not trimmed, so a row of spaces is not treated as blank and goes to the
            ' width check.
            If strData(0) = "" Then
                theFileUploadForm.lstValidationError.Items.Add("ISIN field blank in Row" & iline)
                iErrorRow = iErrorRow + 1
            Else
                CheckWidth(strData(0), 20, "ISIN", iline, False)
            End If


        End If


        If iErrorRow <> 0 Then
            lValidateErrorCount = lValidateErrorCount + 1    '7 Jan 2014
            theFileUploadForm.lstValidationError.Items.Add(strRow)
            theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
        End If
        Exit Function
ErrorHandler:
        MsgBox(Err.Description)
        iErrorRow = iErrorRow + 1
        lValidateErrorCount = lValidateErrorCount + 1


    End Function

    ''' <summary>
    ''' Fields 0 and 1 are a symbol/series pair, and field 2 is a mandatory numeric haircut. Field 3
    ''' is a scrip code that is checked only when the row has exactly four fields. Fields 4 and 5
    ''' form a second pair that is checked when there are at least six fields. Only the series width
    ''' is passed to CheckWidth.
    ''' </summary>
    Public Function CheckCollateralMultiplier(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        On Error GoTo ErrorHandler
        If strRow <> "" Then

            Dim strData() As String
            strData = Split(strRow, "|")

            ' Unlike the other functions, a row without '|' here only shows the message. Neither
            ' counter changes, so such a row is not counted as an error.
            If UBound(strData) = 0 Then
                MsgBox("Seperator has to be '|'")
                Exit Function
            End If
            If UBound(strData) >= 2 Or UBound(strData) = 5 Then

                If (Trim(strData(0)) <> "" And Trim(strData(1)) = "") Or (Trim(strData(0)) = "" And Trim(strData(1)) <> "") Then
                    theFileUploadForm.lstValidationError.Items.Add("Symbol and Series both to be entered in Row " & iline)
                    iErrorRow = iErrorRow + 1
                Else
                    CheckWidth(Trim(strData(1)), 2, "Series", iline, False)
                End If

                ' The haircut is required: a blank field 2 fails IsNumeric. "ABC|EQ|10" passes,
                ' and "ABC|EQ|" is reported.
                If Not IsNumeric(strData(2)) Then
                    theFileUploadForm.lstValidationError.Items.Add("Haircut value has to be numeric in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If

                ' Only a four-field row such as "ABC|EQ|10|500" has its scrip code checked. In a
                ' six-field row, UBound is 5 and field 3 is not examined.
                If UBound(strData) = 3 Then
                    If Not IsNumeric(strData(3)) Then
                        theFileUploadForm.lstValidationError.Items.Add("Scripcode to be numeric in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If

                ' UBound above 4 means field 5 exists, so the second pair must be both filled or
                ' both blank. Fields beyond 5 are not read.
                If UBound(strData) > 4 Then
                    If (Trim(strData(4)) <> "" And Trim(strData(5)) = "") Or (Trim(strData(4)) = "" And Trim(strData(5)) <> "") Then
                        theFileUploadForm.lstValidationError.Items.Add("Symbol and Series both to be entered in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
            Else
                theFileUploadForm.lstValidationError.Items.Add("No sufficient  fields in row " & iline)
                iErrorRow = iErrorRow + 1
            End If

        End If

        If iErrorRow <> 0 Then
            lValidateErrorCount = lValidateErrorCount + 1    '7 Jan 2014
            theFileUploadForm.lstValidationError.Items.Add(strRow)
            theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
        End If

        Exit Function
ErrorHandler:
        ' This handler only shows the message. It changes neither iErrorRow nor
        ' lValidateErrorCount, so a row that raises an error is neither counted nor echoed.
        MsgBox(Err.Description)
    End Function


End Module
