' Validates uploaded segment-wise holding rows held in a DataView and writes them out as a grouped
' pipe-separated text file. Two validators apply the same checks to two column layouts, one
' shifted one column lower than the other. They send each message through AddToErrorListTable into
' ErrorListTable, mark failing rows and write looked-up scrip codes and tokens back into the view.
' The grouping pass reads the layout that starts at column 1, skips marked rows and merges
' consecutive rows of one account and ISIN into a single line. The methods share
' File_To_DataTable, ErrorListTable, dict and the counters iErrorRow, lValidateErrorCount and
' om_count; validation has to run before grouping, because grouping releases File_To_DataTable,
' which the validators read.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Security.Cryptography
Imports Microsoft.Office.Interop
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports ENCDECLib
Imports System.Text.RegularExpressions
Imports nest_file_uploader.nsNest_Net.modConst
Imports nest_file_uploader.nsNest_Net.modDataset
Imports excel = Microsoft.Office.Interop.Excel

Partial Module modGeneral

    ''' <summary>
    ''' Only consecutive rows are merged, so the view must be ordered by account (column 1) and then
    ''' ISIN (column 3) to get one line per pair. The Function has no Return, so callers always get
    ''' Nothing.
    ''' </summary>
    Public Function CheckHoldingsSegmentwiseISIN_group(ByVal dv As DataView)

        Dim iCnt As Integer
        Dim iCntFile As Integer
        Dim strTemp As String
        Dim myStream As StreamWriter
        Dim strOldAccountId As String
        Dim strOldstkName As String
        Dim newAccountId As String
        ' Holds the pending output line for the current group. It is not written until the next
        ' group starts or the loop ends.
        Dim segAccount As String
        Dim tempQty As String

        Try

            dv.AllowEdit = True
            ' Reading Rows throws when File_To_DataTable is Nothing, and the Catch then ends the
            ' method before any file is opened.
            iCntFile = File_To_DataTable.Rows.Count

            'Print log Text file
            Dim fileName As String
            fileName = sAppPath
            ' sAppPath is joined to "tmp" with no separator, so it must already end in a path
            ' separator for the folder to be created inside it.
            If Not Directory.Exists(fileName & "tmp") Then
                Directory.CreateDirectory(fileName & "tmp")
            End If
            ' Mid from position 3 keeps the last two digits of a four-digit year, so 2024
            ' contributes "24". A StreamWriter opened on a path alone overwrites, so a second run
            ' on the same day replaces the earlier file.
            fileName = fileName & "tmp\holding_segmentwise" & twoDigit(DateAndTime.Day(Now)) & "-" & twoDigit(Month(Now)) & "-" & Mid(Year(Now), 3) & ".txt"
            myStream = New StreamWriter(fileName)

            strOldAccountId = ""
            strOldstkName = ""

            myStream.WriteLine("ISIN Holding - Segmentwise")

            For iCnt = 0 To dv.Count - 1

                ' This marker is written into column 1 by
                ' CheckHoldingsSegmentwiseISIN_Dataset_temp, which uses the same column layout as
                ' this method.
                If (dv.Item(iCnt).Item(1) = "VALIDATE_ERROR") Then
                    Continue For
                End If

                ' MTF rows are never merged. The pending line is flushed and the MTF line is
                ' written at once. strOldAccountId and strOldstkName are not updated, so a
                ' following row matching the group before the MTF row takes the continuation
                ' branch with an empty pending line.
                If dv.Item(iCnt).Item(5) = "MTF" Then
                    ' An unassigned String is Nothing, which compares equal to "" in VB, so
                    ' nothing is written on the first row.
                    If segAccount <> "" Then
                        myStream.WriteLine(segAccount)
                    End If

                    segAccount = Trim(dv.Item(iCnt).Item(13))

                    Dim strArrayCash As String()
                    strArrayCash = Split(segAccount, "|")
                    If UBound(strArrayCash) = 6 Then ReDim Preserve strArrayCash(7)

                    ' Column 13 holds the raw pipe-separated line, and field 0 is dropped. With
                    ' six fields, five are kept and two empty slots are added, so "0|A|B|C|D|E"
                    ' becomes "A|B|C|D|E||"; with seven, the evaluation method slot stays empty.
                    ' Fewer than six fields index past the array end, and the outer Catch stops
                    ' the whole file.
                    If UBound(strArrayCash) <= 5 Then
                        segAccount = strArrayCash(1) & "|" & strArrayCash(2) & "|" & strArrayCash(3) & "|" & strArrayCash(4) & "|" & strArrayCash(5) & "||"
                    Else
                        segAccount = strArrayCash(1) & "|" & strArrayCash(2) & "|" & strArrayCash(3) & "|" & strArrayCash(4) & "|" & strArrayCash(5) & "|" & strArrayCash(6) & "|" & strArrayCash(7)
                    End If

                    myStream.WriteLine(segAccount)
                    ' Cleared so that the next group start or the final flush does not write this
                    ' MTF line a second time.
                    segAccount = ""

                Else

                    ' A new group starts when either the trimmed account or the trimmed ISIN
                    ' differs from the previous non-MTF row.
                    If (strOldAccountId <> Trim(dv.Item(iCnt).Item(1)) Or strOldstkName <> Trim(dv.Item(iCnt).Item(3))) Then
                        If segAccount <> "" Then
                            myStream.WriteLine(segAccount)
                        End If

                        strOldAccountId = Trim(dv.Item(iCnt).Item(1))
                        strOldstkName = Trim(dv.Item(iCnt).Item(3))
                        ' Starts from the raw line. Any segment other than CASH, CUR or FO leaves
                        ' it unreformatted, field 0 included; rows that pass validation carry only
                        ' the four checked values.
                        segAccount = dv.Item(iCnt).Item(13)

                        Dim strArray As String()
                        strArray = Split(segAccount, "|")
                        If UBound(strArray) = 6 Then ReDim Preserve strArray(7)

                        ' CASH lines always have seven fields: raw fields 1 to 5, then fields 6
                        ' and 7 or two empty slots. For example, "0|AC|X|IN1|10|CASH|1|0" becomes
                        ' "AC|X|IN1|10|CASH|1|0".
                        If (dv.Item(iCnt).Item(5) = "CASH") Then
                            If UBound(strArray) <= 5 Then
                                segAccount = strArray(1) & "|" & strArray(2) & "|" & strArray(3) & "|" & strArray(4) & "|" & strArray(5) & "||"
                            Else
                                segAccount = strArray(1) & "|" & strArray(2) & "|" & strArray(3) & "|" & strArray(4) & "|" & strArray(5) & "|" & strArray(6) & "|" & strArray(7)
                            End If
                        ElseIf (dv.Item(iCnt).Item(5) = "CUR") Then
                            If UBound(strArray) <= 5 Then
                                segAccount = strArray(1) & "|" & strArray(2) & "|" & strArray(3) & "|||||" & dv.Item(iCnt).Item(4) & "|" & dv.Item(iCnt).Item(5)
                            Else
                                segAccount = strArray(1) & "|" & strArray(2) & "|" & strArray(3) & "|||" & strArray(6) & "|" & strArray(7) & "|" & dv.Item(iCnt).Item(4) & "|" & dv.Item(iCnt).Item(5)
                            End If
                        ElseIf (dv.Item(iCnt).Item(5) = "FO") Then
                            If UBound(strArray) <= 5 Then
                                segAccount = strArray(1) & "|" & strArray(2) & "|" & strArray(3) & "|||||||" & dv.Item(iCnt).Item(4) & "|" & dv.Item(iCnt).Item(5)
                            Else
                                segAccount = strArray(1) & "|" & strArray(2) & "|" & strArray(3) & "|||" & strArray(6) & "|" & strArray(7) & "|||" & dv.Item(iCnt).Item(4) & "|" & dv.Item(iCnt).Item(5)
                            End If
                        End If

                    Else
                        strTemp = dv.Item(iCnt).Item(13)
                        tempQty = dv.Item(iCnt).Item(4)
                        ' Continuation rows extend the pending line according to its field count.
                        ' A group builds one complete line only when its rows arrive in CASH, CUR,
                        ' FO order.
                        Dim segmentType As String = dv.Item(iCnt).Item(5)


                        Dim strArray As String()
                        ' The field count shows which parts are already present: 7 fields (UBound
                        ' 6) after CASH, 9 after CUR and 11 after FO.
                        strArray = Split(segAccount, "|")

                        ' For CASH, the pending line is rebuilt from this row's own fields 1
                        ' onward, rather than extended.
                        If (segmentType = "CASH") Then
                            strArray = Split(strTemp, "|")
                            If UBound(strArray) = 6 Then ReDim Preserve strArray(7)
                            If UBound(strArray) <= 5 Then
                                segAccount = strArray(1) & "|" & strArray(2) & "|" & strArray(3) & "|" & strArray(4) & "|" & strArray(5) & "||"
                            Else
                                segAccount = strArray(1) & "|" & strArray(2) & "|" & strArray(3) & "|" & strArray(4) & "|" & strArray(5) & "|" & strArray(6) & "|" & strArray(7)
                            End If
                        ElseIf (segmentType = "CUR") Then
                            ' Appending to a seven-field CASH line puts the CUR values at slots 7
                            ' and 8. For example, "AC|X|IN1|10|CASH|1|0" plus quantity 5 gives
                            ' "AC|X|IN1|10|CASH|1|0|5|CUR". A pending line that already has 9 or
                            ' 11 fields is left as it is, so a second CUR row in a group is not
                            ' written.
                            If UBound(strArray) >= 4 Then
                                If UBound(strArray) = 4 Then
                                    segAccount = segAccount & "|||" & dv.Item(iCnt).Item(4) & "|" & dv.Item(iCnt).Item(5)
                                End If
                                If UBound(strArray) = 6 Then
                                    segAccount = segAccount & "|" & dv.Item(iCnt).Item(4) & "|" & dv.Item(iCnt).Item(5)
                                End If
                            End If
                        ElseIf (segmentType = "FO") Then
                            ' Padding depends on the count: from 5 fields four empties are added,
                            ' from 7 two, and from 9 none, so quantity and segment always land at
                            ' slots 9 and 10. For example, "AC|X|IN1|10|CASH|1|0" plus 7 gives
                            ' "AC|X|IN1|10|CASH|1|0|||7|FO". An eleven-field line is left
                            ' unchanged.
                            If UBound(strArray) >= 4 Then
                                If UBound(strArray) = 4 Then
                                    segAccount = segAccount & "|||||" & dv.Item(iCnt).Item(4) & "|" & dv.Item(iCnt).Item(5)
                                End If
                                If UBound(strArray) = 6 Then
                                    segAccount = segAccount & "|||" & dv.Item(iCnt).Item(4) & "|" & dv.Item(iCnt).Item(5)
                                End If
                                If UBound(strArray) = 8 Then
                                    segAccount = segAccount & "|" & dv.Item(iCnt).Item(4) & "|" & dv.Item(iCnt).Item(5)
                                End If
                            End If
                        End If
                    End If
                End If
            Next

            ' The last group is not followed by a new group start, so it has to be flushed here.
            If segAccount <> "" Then
                myStream.WriteLine(segAccount)
            End If

            myStream.Flush()
            myStream.Close()

            ' Reached only when the loop completes. After this, File_To_DataTable is Nothing, so a
            ' validator called later would throw on its Rows and stop in its Catch.
            File_To_DataTable.Clear()
            File_To_DataTable = Nothing

        Catch ex As Exception
            ' A message box is the only report. For example, a raw line with fewer than six fields
            ' ends the pass here, and File_To_DataTable is not cleared.
            MsgBox(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Column layout: 1 account, 3 ISIN, 4 quantity, 5 segment, 6 and 7 optional values, 8 to 10
    ''' receive looked-up codes, 11 is compared as a field count, 12 is the row number used in
    ''' messages, and 13 is the raw line. Each failed rule adds a message, and the row is marked
    ''' once at the end. lValidateErrorCount is not reset here, so it accumulates across calls
    ''' unless the caller resets it.
    ''' </summary>
    Public Function CheckHoldingsSegmentwiseISIN_Dataset_temp(ByVal dv As DataView)

        Dim iCnt As Integer
        Dim iCntFile As Integer
        Dim strCriteria As String

        Dim strBCODE As String
        Dim strOldBCodeContract As String
        Dim ISINrow As DataRow
        Dim ISINrows() As DataRow
        Dim BSEContractrow As DataRow
        Dim BSEContractrows() As DataRow
        Dim lExcelRowIndex As Integer
        Dim strRowNo As String
        Dim bIsISINFound As Boolean
        Dim bIsBSECodeNSECodeBlank As Boolean
        Dim bIsNSECodeFound As Boolean
        Dim bIsBSECodeFound As Boolean
        Dim strmsg As String
        Dim strNSECode As String
        Dim strBSECode As String
        Dim strCSECode As String
        Dim strNSEToken As String
        Dim strBSEToken As String
        Dim strMCXSXToken As String
        Dim bIsScripCodeInNSEContract As Boolean
        Dim bIsScripCodeInNSESecurity As Boolean
        Dim bIsScripCodeInCSEContract As Boolean
        Dim rowNSE As DataRow
        Dim bIsNatureMatching As Boolean
        Dim bIsScripCodeInNSESecurity1 As Boolean
        Dim strOldISIN As String
        Dim errorrow As DataRow
        Dim myRows() As DataRow

        Try
            dv.AllowEdit = True
            iCntFile = File_To_DataTable.Rows.Count

            Application.DoEvents()
            For iCnt = 0 To dv.Count - 1
                strRowNo = dv.Item(iCnt).Item(12)
                ' iErrorRow is not local. It is reset for every row and counts that row's failed
                ' rules.
                iErrorRow = 0
                If dv.Item(iCnt).Item(1) = "" Then
                    strmsg = "AccountId field blank in Row " & strRowNo
                    Call AddToErrorListTable(strmsg, errorrow)
                    iErrorRow = iErrorRow + 1
                End If

                If dv.Item(iCnt).Item(3) = "" Then
                    strmsg = "ISIN field blank in Row " & strRowNo
                    Call AddToErrorListTable(strmsg, errorrow)
                    iErrorRow = iErrorRow + 1
                End If


                ' IsNumeric accepts signed and decimal text, such as "-5" or "2.5". No range is
                ' checked.
                If Not IsNumeric(dv.Item(iCnt).Item(4)) Then
                    strmsg = "Quantity field should have a numeric value in Row " & strRowNo
                    Call AddToErrorListTable(strmsg, errorrow)
                    iErrorRow = iErrorRow + 1
                End If

                ' When the segment text is a key of dict, it is replaced in the view by the mapped
                ' value. The check below and the grouping pass then see the mapped name.
                If dict.ContainsKey(dv.Item(iCnt).Item(5)) Then
                    dv.Item(iCnt).Item(5) = dict(dv.Item(iCnt).Item(5).ToString)
                End If
                If dv.Item(iCnt).Item(5) <> "CASH" And dv.Item(iCnt).Item(5) <> "CUR" And dv.Item(iCnt).Item(5) <> "FO" _
                    And dv.Item(iCnt).Item(5) <> "MTF" Then
                    strmsg = "Segment Account to be set to CASH/CUR/FO/MTF in Row " & strRowNo
                    Call AddToErrorListTable(strmsg, errorrow)
                    iErrorRow = iErrorRow + 1
                End If

                ' Checked only when column 11 is at least 6, and a blank value is allowed. Val
                ' reads the leading number and compares numerically, so "1.0" passes as 1.
                If (dv.Item(iCnt).Item(11) >= 6) Then
                    If Trim(dv.Item(iCnt).Item(6)) <> "" Then
                        If Val(dv.Item(iCnt).Item(6)) <> "0" And Val(dv.Item(iCnt).Item(6)) <> "1" Then
                            strmsg = "Is Collateral is not set to 1 or 0 in Row " & strRowNo
                            Call AddToErrorListTable(strmsg, errorrow)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If

                If (dv.Item(iCnt).Item(11) >= 7) Then
                    If Trim(dv.Item(iCnt).Item(7)) <> "" Then
                        ' Unlike the collateral check, this comparison is on the text itself. "1"
                        ' passes, but "1.0" or " 1" fails, because Trim is used only in the blank
                        ' test.
                        If dv.Item(iCnt).Item(7) <> "0" And dv.Item(iCnt).Item(7) <> "1" And dv.Item(iCnt).Item(7) <> "2" Then
                            strmsg = "Evaluation Method is not set to 0/1/2 (0–CP,1-LTP,2-WC) in Row " & strRowNo
                            Call AddToErrorListTable(strmsg, errorrow)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If


                ' Lookups run only when the trimmed ISIN differs from the previous row's, and
                ' consecutive rows with the same ISIN reuse the results. A first row with a blank
                ' ISIN compares equal to the initial Nothing, skips the lookup and reaches the
                ' no-match error.
                If strOldISIN <> Trim(dv.Item(iCnt).Item(3)) Then
                    strOldISIN = Trim(dv.Item(iCnt).Item(3))

                    ' The flags and values are reset so that results for the previous ISIN cannot
                    ' be copied onto rows of this one.
                    bIsScripCodeInNSEContract = False
                    bIsScripCodeInNSESecurity = False
                    bIsScripCodeInCSEContract = False
                    strNSECode = ""
                    strNSEToken = ""
                    strMCXSXToken = ""

                    ' Single quotes are doubled for the DataTable filter syntax, so O'X becomes
                    ' 'O''X'.
                    ISINrows = ISINmasTable1.Select("ISIN='" & Replace(Trim(strOldISIN), "'", "''") & "'")

                    ' Without a master row, none of the fallback tables or GetToken are consulted,
                    ' and all three flags stay False.
                    If ISINrows.Length > 0 Then

                        '--> New Code
                        If ISINrows(0)("Scripcode").ToString() <> "" Then
                            strNSECode = ISINrows(0)("Scripcode").ToString()
                            bIsScripCodeInNSEContract = True
                            dv(iCnt)(8) = strNSECode
                        Else
                            ' The bounds are quoted strings in the filter expression. The first
                            ' matching row supplies the code.
                            BSEContractrows = ISINBSETable.Select("ISIN='" & Replace(Trim(dv.Item(iCnt).Item(3)), "'", "''") & "' and ((Scripcode>='500000' and Scripcode<'600000') or (Scripcode>='700000' and Scripcode<'820001') or Scripcode>='900000')")
                            If (BSEContractrows.Length > 0) Then
                                strNSECode = BSEContractrows(0)("Scripcode").ToString()
                                bIsScripCodeInNSEContract = True
                                dv(iCnt)(8) = strNSECode
                            End If
                        End If


                        If ISINrows(0)("Token").ToString() <> "" Then
                            strNSEToken = ISINrows(0)("Token").ToString()
                            bIsScripCodeInNSESecurity = True
                            dv(iCnt)(9) = strNSEToken
                        Else
                            ' The token fallback takes the first active row whose Series is
                            ' neither BL nor IL.
                            BSEContractrows = SecurityTable.Select("ISIN='" & Replace(Trim(dv.Item(iCnt).Item(3)), "'", "''") & "' AND ActiveScrip='1' AND Series<>'BL' AND Series<>'IL'")
                            If BSEContractrows.Length > 0 Then
                                strNSEToken = BSEContractrows(0)("Token").ToString()
                                bIsScripCodeInNSESecurity = True
                                dv(iCnt)(9) = strNSEToken
                            End If
                        End If

                        '--Code add for MCXSX
                        strMCXSXToken = GetToken("MCXSX-EQ", "", "", "", "", 0, "", "", "", "", "", Trim(strOldISIN))
                        ' An empty result from GetToken counts as no token.
                        If strMCXSXToken <> "" Then
                            bIsScripCodeInCSEContract = True
                            dv(iCnt)(10) = strMCXSXToken
                        End If
                        'end
                    End If
                Else
                    ' Cached values from the last looked-up row are written into this row, so
                    ' every row in a run of the same ISIN gets the same codes.
                    If bIsScripCodeInNSEContract Then
                        dv(iCnt)(8) = strNSECode
                    End If

                    If bIsScripCodeInNSESecurity Then
                        dv(iCnt)(9) = strNSEToken
                    End If
                    '--Code add for MCXSX
                    If bIsScripCodeInCSEContract Then
                        dv(iCnt)(10) = strMCXSXToken
                    End If
                    'end
                End If


                ' One found code or token is enough for the row to pass this check.
                If (bIsScripCodeInNSEContract = False And bIsScripCodeInNSESecurity = False And bIsScripCodeInCSEContract = False) Then
                    strmsg = "ISIN does not match with any of the Contract files " & dv.Item(iCnt).Item(3)
                    Call AddToErrorListTable(strmsg, errorrow)
                    iErrorRow = iErrorRow + 1
                End If
                ' The account column is overwritten with the marker that the grouping pass skips.
                ' After the row's own messages, the error list gets the raw line and then a dashed
                ' separator.
                If (iErrorRow <> 0) Then
                    dv.Item(iCnt).Item(1) = "VALIDATE_ERROR"

                    'Add Details to the ErrorList table
                    strmsg = dv.Item(iCnt).Item(13)
                    Call AddToErrorListTable(strmsg, errorrow)

                    strmsg = "------------------------------------------"
                    Call AddToErrorListTable(strmsg, errorrow)

                    lValidateErrorCount = lValidateErrorCount + 1
                Else
                    ' om_count counts rows that passed and is never reset in this file.
                    om_count = om_count + 1
                End If

                ' DoEvents keeps the form responsive during long files, and the progress text
                ' shows a 1-based row count.
                Application.DoEvents()
                theMDIform.txt_om_response.Text = "Validate Row Count = " & iCnt + 1

            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Appends one ErrorDesp row per message. AcceptChanges after each add leaves every row in the
    ''' Unchanged state, so the table never holds Added rows. Failures are shown and swallowed, and
    ''' the caller still counts the error.
    ''' </summary>
    Private Function AddToErrorListTable(ByVal strErrorDet As String, ByRef myrows1 As DataRow)

        Try
            Dim newErrorRow As DataRow = ErrorListTable.NewRow
            newErrorRow("ErrorDesp") = strErrorDet
            ErrorListTable.Rows.Add(newErrorRow)
            ErrorListTable.AcceptChanges()
        Catch ex As Exception
            MsgBox("AddToErrorListTable " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same rules as the _temp variant to a layout one column lower: 0 account, 2 ISIN,
    ''' 3 quantity, 4 segment, 5 and 6 optional values, 7 to 9 looked-up codes, 10 field count, 11
    ''' row number, 12 raw line. Its marker goes into column 0.
    ''' </summary>
    Public Function CheckHoldingsSegmentwiseISIN_Dataset(ByVal dv As DataView)

        Dim iCnt As Integer
        Dim iCntFile As Integer
        Dim strCriteria As String

        Dim strBCODE As String
        Dim strOldBCodeContract As String
        Dim ISINrow As DataRow
        Dim ISINrows() As DataRow
        Dim BSEContractrow As DataRow
        Dim BSEContractrows() As DataRow
        Dim lExcelRowIndex As Integer
        Dim strRowNo As String
        Dim bIsISINFound As Boolean
        Dim bIsBSECodeNSECodeBlank As Boolean
        Dim bIsNSECodeFound As Boolean
        Dim bIsBSECodeFound As Boolean
        Dim strmsg As String
        Dim strNSECode As String
        Dim strBSECode As String
        Dim strCSECode As String
        Dim strNSEToken As String
        Dim strBSEToken As String
        Dim strMCXSXToken As String
        Dim bIsScripCodeInNSEContract As Boolean
        Dim bIsScripCodeInNSESecurity As Boolean
        Dim bIsScripCodeInCSEContract As Boolean
        Dim rowNSE As DataRow
        Dim bIsNatureMatching As Boolean
        Dim bIsScripCodeInNSESecurity1 As Boolean
        Dim strOldISIN As String
        Dim errorrow As DataRow
        Dim myRows() As DataRow

        Try
            ' Resetting here means the count reflects only this call, unlike the _temp variant.
            lValidateErrorCount = 0
            dv.AllowEdit = True
            iCntFile = File_To_DataTable.Rows.Count

            Application.DoEvents()
            For iCnt = 0 To dv.Count - 1
                strRowNo = dv.Item(iCnt).Item(11)
                iErrorRow = 0
                If dv.Item(iCnt).Item(0) = "" Then
                    strmsg = "AccountId field blank in Row " & strRowNo
                    Call AddToErrorListTable(strmsg, errorrow)
                    iErrorRow = iErrorRow + 1
                End If

                If dv.Item(iCnt).Item(2) = "" Then
                    strmsg = "ISIN field blank in Row " & strRowNo
                    Call AddToErrorListTable(strmsg, errorrow)
                    iErrorRow = iErrorRow + 1
                End If


                If Not IsNumeric(dv.Item(iCnt).Item(3)) Then
                    strmsg = "Quantity field should have a numeric value in Row " & strRowNo
                    Call AddToErrorListTable(strmsg, errorrow)
                    iErrorRow = iErrorRow + 1
                End If

                If dict.ContainsKey(dv.Item(iCnt).Item(4)) Then
                    dv.Item(iCnt).Item(4) = dict(dv.Item(iCnt).Item(4).ToString)
                End If
                If dv.Item(iCnt).Item(4) <> "CASH" And dv.Item(iCnt).Item(4) <> "CUR" And dv.Item(iCnt).Item(4) <> "FO" _
                    And dv.Item(iCnt).Item(4) <> "MTF" Then
                    strmsg = "Segment Account to be set to CASH/CUR/FO/MTF in Row " & strRowNo
                    Call AddToErrorListTable(strmsg, errorrow)
                    iErrorRow = iErrorRow + 1
                End If

                ' The thresholds 5 and 6 are one lower than in the _temp variant, matching the
                ' shifted layout.
                If (dv.Item(iCnt).Item(10) >= 5) Then
                    If Trim(dv.Item(iCnt).Item(5)) <> "" Then
                        ' Numeric comparison through Val, as in the _temp variant. The evaluation
                        ' check below compares text.
                        If Val(dv.Item(iCnt).Item(5)) <> "0" And Val(dv.Item(iCnt).Item(5)) <> "1" Then
                            strmsg = "Is Collateral is not set to 1 or 0 in Row " & strRowNo
                            Call AddToErrorListTable(strmsg, errorrow)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If

                If (dv.Item(iCnt).Item(10) >= 6) Then
                    If Trim(dv.Item(iCnt).Item(6)) <> "" Then
                        If dv.Item(iCnt).Item(6) <> "0" And dv.Item(iCnt).Item(6) <> "1" And dv.Item(iCnt).Item(6) <> "2" Then
                            strmsg = "Evaluation Method is not set to 0/1/2 (0–CP,1-LTP,2-WC) in Row " & strRowNo
                            Call AddToErrorListTable(strmsg, errorrow)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If


                ' Same per-ISIN cache as the _temp variant. The lookups run again only when the
                ' trimmed ISIN changes between consecutive rows.
                If strOldISIN <> Trim(dv.Item(iCnt).Item(2)) Then
                    strOldISIN = Trim(dv.Item(iCnt).Item(2))

                    bIsScripCodeInNSEContract = False
                    bIsScripCodeInNSESecurity = False
                    bIsScripCodeInCSEContract = False
                    strNSECode = ""
                    strNSEToken = ""
                    strMCXSXToken = ""

                    ISINrows = ISINmasTable1.Select("ISIN='" & Replace(Trim(strOldISIN), "'", "''") & "'")

                    ' A missing master row skips every fallback, which leads to the no-match error
                    ' below.
                    If ISINrows.Length > 0 Then

                        '--> New Code
                        If ISINrows(0)("Scripcode").ToString() <> "" Then
                            strNSECode = ISINrows(0)("Scripcode").ToString()
                            bIsScripCodeInNSEContract = True
                            dv(iCnt)(7) = strNSECode
                        Else
                            BSEContractrows = ISINBSETable.Select("ISIN='" & Replace(Trim(dv.Item(iCnt).Item(2)), "'", "''") & "' and ((Scripcode>='500000' and Scripcode<'600000') or (Scripcode>='700000' and Scripcode<'820001') or Scripcode>='900000')")
                            If (BSEContractrows.Length > 0) Then
                                strNSECode = BSEContractrows(0)("Scripcode").ToString()
                                bIsScripCodeInNSEContract = True
                                dv(iCnt)(7) = strNSECode
                            End If
                        End If


                        If ISINrows(0)("Token").ToString() <> "" Then
                            strNSEToken = ISINrows(0)("Token").ToString()
                            bIsScripCodeInNSESecurity = True
                            dv(iCnt)(8) = strNSEToken
                        Else
                            BSEContractrows = SecurityTable.Select("ISIN='" & Replace(Trim(dv.Item(iCnt).Item(2)), "'", "''") & "' AND ActiveScrip='1' AND Series<>'BL' AND Series<>'IL'")
                            If BSEContractrows.Length > 0 Then
                                strNSEToken = BSEContractrows(0)("Token").ToString()
                                bIsScripCodeInNSESecurity = True
                                dv(iCnt)(8) = strNSEToken
                            End If
                        End If

                        '--Code add for MCXSX
                        strMCXSXToken = GetToken("MCXSX-EQ", "", "", "", "", 0, "", "", "", "", "", Trim(strOldISIN))
                        If strMCXSXToken <> "" Then
                            bIsScripCodeInCSEContract = True
                            dv(iCnt)(9) = strMCXSXToken
                        End If
                        'end
                    End If
                Else
                    If bIsScripCodeInNSEContract Then
                        dv(iCnt)(7) = strNSECode
                    End If

                    If bIsScripCodeInNSESecurity Then
                        dv(iCnt)(8) = strNSEToken
                    End If
                    '--Code add for MCXSX
                    If bIsScripCodeInCSEContract Then
                        dv(iCnt)(9) = strMCXSXToken
                    End If
                    'end
                End If


                If (bIsScripCodeInNSEContract = False And bIsScripCodeInNSESecurity = False And bIsScripCodeInCSEContract = False) Then
                    strmsg = "ISIN does not match with any of the Contract files " & dv.Item(iCnt).Item(1)
                    Call AddToErrorListTable(strmsg, errorrow)
                    iErrorRow = iErrorRow + 1
                End If
                ' Marks column 0 and logs the raw line from column 12 after the row's messages.
                If (iErrorRow <> 0) Then
                    dv.Item(iCnt).Item(0) = "VALIDATE_ERROR"

                    'Add Details to the ErrorList table
                    strmsg = dv.Item(iCnt).Item(12)
                    Call AddToErrorListTable(strmsg, errorrow)

                    strmsg = "------------------------------------------"
                    Call AddToErrorListTable(strmsg, errorrow)

                    lValidateErrorCount = lValidateErrorCount + 1
                Else
                    om_count = om_count + 1
                End If

                Application.DoEvents()
                ' Shows the 1-based row count after each row.
                theMDIform.txt_om_response.Text = "Validate Row Count = " & iCnt + 1

            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Function

End Module
