' Validates one pipe-delimited upload row at a time, with one function per change-file layout
' (client segment, product, branch, dealer branch/broker, client group, cancel open orders, user
' access type). Each function splits the row on '|', checks its field count and required or
' enumerated fields, and adds a message to theFileUploadForm.lstValidationError for each problem
' while raising the caller's ByRef iErrorRow. When a row ends with errors, the function usually
' adds one to the module-level lValidateErrorCount and then lists the raw row and a dashed
' separator. The segment check also stores each clean row in ClientSegmentList, grouped by account
' id, and advances iDataRow. Allowed values are looked up with Array.BinarySearch in SegmentList,
' ProductList and UserAccessTypeList, so those arrays must be sorted in the default comparer's
' order for lookups to succeed.
Option Strict Off
Option Explicit On
Partial Module modGeneral

    ''' <summary>
    ''' Expects 7 or 8 fields: user id, account id, segment, exchange user id, expiry date, exchange
    ''' user info, enabled flag and an optional proxy user id. When boolChk is True, a blank account
    ''' id counts as an error, but a row with errors is neither counted nor listed at the end.
    ''' </summary>
    Public Function CheckInvestorClientSegemnt(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer, Optional ByVal boolChk As Boolean = False)
        ' Any runtime error jumps to L0, which counts the whole row as one failed row.
        On Error GoTo L0
        Dim strArray() As String
        ' splt the file record
        If strRow <> "" Then
            ' Empty fields are kept by Split, so "U1||NSE" gives three elements with strArray(1) =
            ' "".
            strArray = Split(strRow, "|")
            ' A single field means the row has no '|'. The function counts the error and returns
            ' without listing the row.
            If UBound(strArray) = 0 Then
                MsgBox("Seperator has to be '|'")
                iErrorRow = iErrorRow + 1
                lValidateErrorCount = lValidateErrorCount + 1
                Exit Function
            End If
            ' UBound 6 or 7 means 7 or 8 fields, e.g. "U1|A1|NSE|X1|01/01/2030|123456789012|Y" has
            ' UBound 6; any other count falls to the insufficient-fields branch.
            If UBound(strArray) >= 6 And UBound(strArray) <= 7 Then
                ' The counter is reset here, so only this row's field errors decide below whether
                ' the row is stored in ClientSegmentList and listed.
                iErrorRow = 0

                ' user id
                If strArray(0) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("UserId field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If

                ' account id
                If strArray(1) = "" Then
                    ' A blank account id is only reported in the boolChk mode; otherwise the row
                    ' can still pass and be stored under an empty account key.
                    If boolChk = True Then
                        theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row" & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
                Dim iIndex As Integer
                ' BinarySearch returns a negative index when the exact text is absent, so the
                ' segment must match a list entry exactly, including case and surrounding spaces.
                iIndex = Array.BinarySearch(SegmentList, strArray(2))
                If iIndex < 0 Then
                    ' strSegmentList is the display text of the allowed segments shown to the
                    ' user.
                    theFileUploadForm.lstValidationError.Items.Add("Segemnt Enabled to be " & strSegmentList & " in Row " & iline)
                    iErrorRow = iErrorRow + 1
                End If

                ' exchange userid
                If strArray(3) = "" Then
                    ' Unlike the other messages, this one is prefixed with "1 | " and followed by
                    ' the row's user id.
                    theFileUploadForm.lstValidationError.Items.Add("1 | Exchange Userid field blank in Row" & iline & " | " & strArray(0))
                    iErrorRow = iErrorRow + 1
                Else
                    ' Width limit is 15 characters; iErrorRow is not passed, so this call does not
                    ' change the row's error count here.
                    CheckWidth(strArray(3) & "", 15, "Exchange Userid", iline, boolChk)
                End If

                ' Expiry Date
                If strArray(4) = "" Then
                    ' A blank expiry takes the configured SEGMENT_EXPIRYDATE value, which is then
                    ' validated exactly like a supplied date; strArray is local, so strRow itself
                    ' is not changed.
                    Dim strsegmentexpiry As String = ""
                    Dim strkey As String = "SEGMENT_EXPIRYDATE"
                    fetche_config_value(strkey, strsegmentexpiry)
                    If Trim(strsegmentexpiry) <> "" Then
                        strArray(4) = strsegmentexpiry
                    End If
                End If
                If strArray(4) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("ExpiryDate field blank in Row " & iline)
                    iErrorRow = iErrorRow + 1
                Else
                    ' The format is checked first so date_expiry_validate only receives text
                    ' already accepted as dd/MM/yyyy.
                    If ddmmyyyy(strArray(4)) = False Then
                        theFileUploadForm.lstValidationError.Items.Add("Expiry date to be in format dd/MM/yyyy in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    Else
                        If date_expiry_validate(strArray(4)) = False Then
                            theFileUploadForm.lstValidationError.Items.Add("Date entered is already expiryed in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If
                ' exchange userinfo
                If strArray(5) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Exchange UserInfo field blank in Row" & iline)
                    iErrorRow = iErrorRow + 1
                Else
                    ' The BSE family of segments needs 13 characters of user info and every other
                    ' segment needs 12; Len counts characters, so e.g. "1234567890123" passes for
                    ' BFO but fails for NSE.
                    If strArray(2) = "BSE" Or strArray(2) = "BFO" Or strArray(2) = "BCD" Or strArray(2) = "BSE-IPO" Or strArray(2) = "BSE-COM" Then
                        If Not Len(strArray(5)) = 13 Then
                            theFileUploadForm.lstValidationError.Items.Add("Exchange UserInfo Should be 13 digits in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    Else
                        If Not Len(strArray(5)) = 12 Then
                            theFileUploadForm.lstValidationError.Items.Add("Exchange UserInfo should be 12 digits in Row" & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                End If

                ' enabled flag
                If UCase(strArray(6)) <> "Y" And UCase(strArray(6)) <> "N" Then
                    theFileUploadForm.lstValidationError.Items.Add("Enabled Flag to be set to Y/N in Row" & iline)
                    iErrorRow = iErrorRow + 1
                End If

                ' The eighth field is optional and is only read when it is present.
                If UBound(strArray) >= 7 Then
                    If strArray(7) <> "" Then
                        ' A non-blank proxy user id is an error for any segment other than ICEX,
                        ' while the 20-character width check below still runs for every segment.
                        If strArray(2) <> "ICEX" Then
                            If strArray(7) <> "" Then
                                theFileUploadForm.lstValidationError.Items.Add("Proxy UserId can be set only for ICEX in Row " & iline)
                                iErrorRow = iErrorRow + 1
                            End If
                        End If
                        CheckWidth(strArray(7) & "", 20, "Proxy UserId", iline, False)
                    End If
                End If
                ' iDataRow counts every row with an acceptable field count, whether or not its
                ' field checks failed.
                iDataRow = iDataRow + 1
            Else
                theFileUploadForm.lstValidationError.Items.Add("No sufficient fields in row " & iline)
                iErrorRow = iErrorRow + 1

            End If
        End If
        Dim bFound As Boolean
        bFound = False
        ' Only error-free rows are stored, as "account|segment,flag" entries with later segments
        ' appended to the same entry; e.g. A1/NSE/Y then A1/BSE/N gives "A1|NSE,Y|BSE,N".
        If iErrorRow = 0 AndAlso strRow <> "" Then
            Dim iCnt As Integer
            iCnt = ClientSegmentList.Count
            If iCnt > 0 Then
                For i = 0 To iCnt - 1
                    ' Appending "|" to the account id keeps account A1 from matching an entry that
                    ' starts with A10.
                    If ClientSegmentList.Item(i).ToString.StartsWith(Trim(strArray(1)) & "|") Then
                        ClientSegmentList.Item(i) = ClientSegmentList.Item(i) & "|" & Trim(strArray(2)) & "," & Trim(strArray(6))
                        bFound = True
                        Exit For
                    End If
                Next
                If bFound = False Then
                    ClientSegmentList.Add(Trim(strArray(1)) & "|" & Trim(strArray(2)) & "," & Trim(strArray(6)))
                End If
            Else
                ClientSegmentList.Add(Trim(strArray(1)) & "|" & Trim(strArray(2)) & "," & Trim(strArray(6)))
            End If
        End If

        If iErrorRow <> 0 Then
            ' In boolChk mode the caller decides what to do with a failed row, so nothing is
            ' counted or listed here; the separator and error-handler paths still count it.
            If boolChk = True Then Exit Function
            lValidateErrorCount = lValidateErrorCount + 1
            theFileUploadForm.lstValidationError.Items.Add(strRow)
            theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
        End If
        Exit Function
' Runtime-error handler: shows the message and counts the row as one error in both counters.
L0:
        MsgBox(Err.Description)
        iErrorRow = iErrorRow + 1
        lValidateErrorCount = lValidateErrorCount + 1
    End Function
    ''' <summary>
    ''' Expects user id, account id and then any number of product codes from the third field
    ''' onward, each looked up in ProductList. Unlike the segment check, iErrorRow is not reset, so
    ''' any count the caller passes in carries into the decision to list the row.
    ''' </summary>
    Public Function CheckInvestorClientProductEnabled(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        On Error GoTo L0
        Dim strArray() As String
        ' splt the file record
        If strRow <> "" Then
            strArray = Split(strRow, "|")
            If UBound(strArray) = 0 Then
                MsgBox("Seperator has to be '|'")
                iErrorRow = iErrorRow + 1
                lValidateErrorCount = lValidateErrorCount + 1
                Exit Function
            End If
            ' After the single-field exit above, every remaining row has at least two fields, so a
            ' row with only a user id and account id has no products to check.
            If UBound(strArray) >= 1 Then
                If strArray(0) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("User id field blank in Row " & iline)
                    iErrorRow = iErrorRow + 1
                End If

                If strArray(1) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row " & iline)
                    iErrorRow = iErrorRow + 1
                End If
                Dim iIndex As Integer
                ' Checking stops at the first unknown product, so a row gets at most one product
                ' message however many codes are wrong.
                For i = 2 To UBound(strArray)
                    iIndex = Array.BinarySearch(ProductList, strArray(i))
                    If iIndex < 0 Then
                        theFileUploadForm.lstValidationError.Items.Add("Product Enabled to be " & strProductList & " in Row " & iline)
                        iErrorRow = iErrorRow + 1
                        Exit For
                    End If
                Next
            End If
        End If

        If iErrorRow <> 0 Then
            lValidateErrorCount = lValidateErrorCount + 1
            theFileUploadForm.lstValidationError.Items.Add(strRow)
            theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
        End If
        Exit Function
L0:
        MsgBox(Err.Description)
        iErrorRow = iErrorRow + 1
        lValidateErrorCount = lValidateErrorCount + 1

    End Function


    ''' <summary>
    ''' Expects at least four fields: user id, account id, old branch and new branch, each required;
    ''' extra fields are ignored.
    ''' </summary>
    Public Function CheckInvestorClientBranchChange(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        Dim strArray() As String
        Try
            ' splt the file record
            If strRow <> "" Then
                strArray = Split(strRow, "|")
                If UBound(strArray) = 0 Then
                    MsgBox("Seperator has to be '|'")
                    iErrorRow = iErrorRow + 1
                    lValidateErrorCount = lValidateErrorCount + 1
                    Exit Function
                End If
                ' A row of fewer than four fields gets the insufficient-fields message rather than
                ' individual blank-field messages.
                If UBound(strArray) >= 3 Then
                    ' user id
                    If strArray(0) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("User id field blank in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                    If strArray(1) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                    If strArray(2) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Old Branch field blank in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                    If strArray(3) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("New Branch field blank in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                Else
                    theFileUploadForm.lstValidationError.Items.Add("No sufficient fields in row " & iline)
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
            ' The jump only leads to the end of the function; the error has already been counted
            ' above.
            GoTo L0
        End Try
L0:
    End Function
    ''' <summary>
    ''' Requires the user id and at least one of the branch (second field) and broker (third field)
    ''' values.
    ''' </summary>
    Public Function CheckDealerBranchBrokerChange(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        Dim strArray() As String
        Try
            ' splt the file record
            If strRow <> "" Then
                strArray = Split(strRow, "|")
                If UBound(strArray) = 0 Then
                    MsgBox("Seperator has to be '|'")
                    iErrorRow = iErrorRow + 1
                    lValidateErrorCount = lValidateErrorCount + 1
                    Exit Function
                End If
                If UBound(strArray) >= 1 Then
                    ' user id
                    If strArray(0) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("User Id field blank in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                    ' With only two fields the branch/broker pair is not checked, so "U1|"
                    ' produces only the user id check.
                    If UBound(strArray) >= 2 Then
                        ' branch + broker id
                        If Trim(strArray(1)) = "" And Trim(strArray(2)) = "" Then
                            theFileUploadForm.lstValidationError.Items.Add("Branch/Broker Id field blank in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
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
            GoTo L0
        End Try
L0:
    End Function
    ''' <summary>
    ''' Expects user id, old group id and new group id in the first three fields, with a fourth
    ''' field present.
    ''' </summary>
    Public Function CheckClientGroupChange(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        Dim strArray() As String
        Try
            ' splt the file record
            If strRow <> "" Then
                strArray = Split(strRow, "|")
                If UBound(strArray) = 0 Then
                    ' This separator branch returns without changing iErrorRow or
                    ' lValidateErrorCount, unlike the other functions.
                    MsgBox("Seperator has to be '|'")
                    Exit Function
                End If
                ' Rows of fewer than four fields produce no messages here and are only listed if
                ' the caller's iErrorRow is already non-zero.
                If UBound(strArray) >= 3 Then
                    ' user id
                    If strArray(0) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("User Id field blank in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                    ' The old group id is required only when the row has exactly four fields; with
                    ' five or more it may be blank.
                    If UBound(strArray) = 3 Then
                        If Trim(strArray(1)) = "" Then
                            theFileUploadForm.lstValidationError.Items.Add("Old GroupID Id field blank in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    End If
                    If Trim(strArray(2)) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("New GroupID Id field blank in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                End If
            End If

            If iErrorRow <> 0 Then
                lValidateErrorCount = lValidateErrorCount + 1
                theFileUploadForm.lstValidationError.Items.Add(strRow)
                theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
            End If
        Catch ex As Exception
            ' The exception is shown but no counter is changed.
            MsgBox(ex.Message)
            GoTo L0
        End Try
L0:
    End Function
    ''' <summary>
    ''' The row is not split; it must be exactly 15 characters long, and failing rows are listed
    ''' without a specific message.
    ''' </summary>
    Public Function CheckCancelOpenOrders(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        Try
            If strRow <> "" Then
                ' Under Option Strict Off the string "15" is converted to a number before being
                ' compared with the length.
                If Len(strRow) <> "15" Then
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
        End Try
    End Function
    ''' <summary>
    ''' Expects user id, account id and a third field holding one or more comma-separated access
    ''' types, e.g. "U1|A1|TYPE1,TYPE2", each looked up in UserAccessTypeList.
    ''' </summary>
    Public Function CheckInvestorClientUserAccessTypeEnabled(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        Try
            If strRow <> "" Then
                Dim strArray() As String
                ' splt the file record
                strArray = Split(strRow, "|")
                If UBound(strArray) = 0 Then
                    MsgBox("Seperator has to be '|'")
                    iErrorRow = iErrorRow + 1
                    lValidateErrorCount = lValidateErrorCount + 1
                    Exit Function
                End If
                If UBound(strArray) >= 1 Then
                    If strArray(0) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("User id field blank in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If

                    If strArray(1) = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("AccountId field blank in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
                    ' A missing or blank third field is an error, because at least one access type
                    ' must be given.
                    If UBound(strArray) >= 2 Then    ' UserAccess field available
                        If Trim(strArray(2)) <> "" Then
                            Dim strSplt() = Split(strArray(2), ",")
                            Dim iIndex As Integer
                            ' The single-value and multi-value branches apply the same lookup; the
                            ' loop stops at the first unknown type, so only one message is added
                            ' per row.
                            If UBound(strSplt) = 0 Then
                                iIndex = Array.BinarySearch(UserAccessTypeList, strSplt(0))
                                If iIndex < 0 Then
                                    theFileUploadForm.lstValidationError.Items.Add("User Access Type to be " & strUserAccessType & " in Row " & iline)
                                    iErrorRow = iErrorRow + 1
                                End If
                            Else
                                Dim iCnt2 As Integer
                                For iCnt2 = 0 To UBound(strSplt)
                                    iIndex = Array.BinarySearch(UserAccessTypeList, strSplt(iCnt2))
                                    If iIndex < 0 Then
                                        theFileUploadForm.lstValidationError.Items.Add("User Access Type to be " & strUserAccessType & " in Row " & iline)
                                        iErrorRow = iErrorRow + 1
                                        Exit For
                                    End If
                                Next
                            End If
                        Else
                            theFileUploadForm.lstValidationError.Items.Add("User Access Type field blank in Row " & iline)
                            iErrorRow = iErrorRow + 1
                        End If
                    Else    ' enable useraccess type
                        theFileUploadForm.lstValidationError.Items.Add("User Access Type field blank in Row " & iline)
                        iErrorRow = iErrorRow + 1
                    End If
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
            ' The jump only leads to the end of the function; the error has already been counted
            ' above.
            GoTo L0
        End Try
L0:
    End Function

End Module
