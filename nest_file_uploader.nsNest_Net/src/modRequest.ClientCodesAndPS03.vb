' Turns the rows of the upload form's validated list into requests handed to oNestNexusEngine.
' AddClientPCode and AddClientUCC split each row on "|" and build one "om_modify_account_fu"
' message per row from account fields. ReqPS03File splits each row on commas, looks up the
' contract token in ContractTable and builds one "om_publish_cf_positions_fu" position message per
' usable row. ReqRSClearPrevPosition sends a single "om_clear_update_prev_pos_fu" message for a
' segment. All of them read shared state (theFileUploadForm, BrokerCode, SourceUserId,
' oNestNexusEngine), and none sets a return value, so each returns Nothing.
Imports System.Math
Imports com.prideren.omne.om

Partial Module modRequest

    ''' <summary>
    ''' Sends one account-modify request per list row. Column 0 is the account id, and columns 1 to
    ''' 17 each map to a fixed tag. A column is skipped when it is missing or blank, and "-1" is
    ''' sent as a single space. For example, "abc|5|-1" gives 54001 "ABC", 64700 "5" and 64703 " ".
    ''' </summary>
    Public Function AddClientPCode() As Object
        Dim objRqCb As modCallBack.CRqCb
        objRqCb = New modCallBack.CRqCb
        Dim oDummy As Object
        Dim dblProgressCount As Double
        oDummy = New Object
        ' Built once and used only as a template, since every row gets a fresh OMNM from
        ' OMgetRqMsg so no fields carry over between rows.
        Dim omRqPROD As New com.prideren.omne.om.OMRequest("om_modify_account_fu")
        Dim omRq As com.prideren.omne.om.OMRequest
        Dim omnm As com.prideren.omne.om.OMNM
        Dim array1() As String
        Dim index As Integer
        Dim itemValue As String
        Dim indexCode As Integer
        ' The total row count goes into tag 32760 of every message, next to the row's own index.
        indexCode = theFileUploadForm.lstValidationFine.Items.Count
        dblProgressCount = theFileUploadForm.lstValidationFine.Items.Count
        For index = 0 To theFileUploadForm.lstValidationFine.Items.Count - 1
            ' Progress_Bar receives the total and a 1-based count, so the last row reports Count
            ' of Count.
            Progress_Bar(dblProgressCount, index + 1)
            omnm = New com.prideren.omne.om.OMNM(omRqPROD.OMgetRqMsg())
            itemValue = theFileUploadForm.lstValidationFine.Items(index)
            array1 = Split(itemValue, "|")
            ' With the postfix box checked, "abc" becomes "ABC-" followed by BrokerCode; only tag
            ' 54001 gets the postfix.
            If theFileUploadForm.chkPostFixBroker.Checked = True Then
                omnm.OMaddData(54001, Trim(UCase(array1(0))) & "-" & BrokerCode)
            Else
                omnm.OMaddData(54001, Trim(UCase(array1(0))))
            End If
            ' In these single-line Ifs, Else binds to the innermost If. The UBound guard stops
            ' short rows from indexing past the end, blank cells send nothing, "-1" sends a space,
            ' and any other value is sent trimmed.
            If UBound(array1) >= 1 Then If Trim(array1(1)) <> "" Then If Trim(array1(1)) = "-1" Then omnm.OMaddData(64700, " ") Else omnm.OMaddData(64700, Trim(array1(1)))
            If UBound(array1) >= 2 Then If Trim(array1(2)) <> "" Then If Trim(array1(2)) = "-1" Then omnm.OMaddData(64703, " ") Else omnm.OMaddData(64703, Trim(array1(2)))
            If UBound(array1) >= 3 Then If Trim(array1(3)) <> "" Then If Trim(array1(3)) = "-1" Then omnm.OMaddData(64701, " ") Else omnm.OMaddData(64701, Trim(array1(3)))
            If UBound(array1) >= 4 Then If Trim(array1(4)) <> "" Then If Trim(array1(4)) = "-1" Then omnm.OMaddData(64702, " ") Else omnm.OMaddData(64702, Trim(array1(4)))
            If UBound(array1) >= 5 Then If Trim(array1(5)) <> "" Then If Trim(array1(5)) = "-1" Then omnm.OMaddData(64706, " ") Else omnm.OMaddData(64706, Trim(array1(5)))
            If UBound(array1) >= 6 Then If Trim(array1(6)) <> "" Then If Trim(array1(6)) = "-1" Then omnm.OMaddData(64704, " ") Else omnm.OMaddData(64704, Trim(array1(6)))
            If UBound(array1) >= 7 Then If Trim(array1(7)) <> "" Then If Trim(array1(7)) = "-1" Then omnm.OMaddData(64705, " ") Else omnm.OMaddData(64705, Trim(array1(7)))
            If UBound(array1) >= 8 Then If Trim(array1(8)) <> "" Then If Trim(array1(8)) = "-1" Then omnm.OMaddData(64733, " ") Else omnm.OMaddData(64733, Trim(array1(8)))
            If UBound(array1) >= 9 Then If Trim(array1(9)) <> "" Then If Trim(array1(9)) = "-1" Then omnm.OMaddData(64732, " ") Else omnm.OMaddData(64732, Trim(array1(9)))
            If UBound(array1) >= 10 Then If Trim(array1(10)) <> "" Then If Trim(array1(10)) = "-1" Then omnm.OMaddData(64731, " ") Else omnm.OMaddData(64731, Trim(array1(10)))
            If UBound(array1) >= 11 Then If Trim(array1(11)) <> "" Then If Trim(array1(11)) = "-1" Then omnm.OMaddData(64734, " ") Else omnm.OMaddData(64734, Trim(array1(11)))
            If UBound(array1) >= 12 Then If Trim(array1(12)) <> "" Then If Trim(array1(12)) = "-1" Then omnm.OMaddData(64735, " ") Else omnm.OMaddData(64735, Trim(array1(12)))
            If UBound(array1) >= 13 Then If Trim(array1(13)) <> "" Then If Trim(array1(13)) = "-1" Then omnm.OMaddData(64739, " ") Else omnm.OMaddData(64739, Trim(array1(13)))
            If UBound(array1) >= 14 Then If Trim(array1(14)) <> "" Then If Trim(array1(14)) = "-1" Then omnm.OMaddData(64707, " ") Else omnm.OMaddData(64707, Trim(array1(14)))
            If UBound(array1) >= 15 Then If Trim(array1(15)) <> "" Then If Trim(array1(15)) = "-1" Then omnm.OMaddData(61625, " ") Else omnm.OMaddData(61625, Trim(array1(15)))
            If UBound(array1) >= 16 Then If Trim(array1(16)) <> "" Then If Trim(array1(16)) = "-1" Then omnm.OMaddData(61626, " ") Else omnm.OMaddData(61626, Trim(array1(16)))
            If UBound(array1) >= 17 Then If Trim(array1(17)) <> "" Then If Trim(array1(17)) = "-1" Then omnm.OMaddData(64737, " ") Else omnm.OMaddData(64737, Trim(array1(17)))
            ' Tag 54247 records the uploading user on every request.
            omnm.OMaddData(54247, Trim(SourceUserId))
            ' The correlation tag holds the un-postfixed id, the zero-based row and the total. The
            ' first of three rows for "abc" gives "ABC,0,3".
            omnm.OMaddData(32760, Trim(UCase(array1(0))) & "," & (index) & "," & indexCode)
            ' Hands the message to the engine with objRqCb as the callback; omnm is then released
            ' before the next row builds its own.
            omRq = oNestNexusEngine.addRq(omnm, objRqCb, oDummy)
            omnm = Nothing
        Next
    End Function

    ''' <summary>
    ''' Same flow as AddClientPCode, but only columns 1 to 8 map to tags, and there is no "-1"
    ''' handling. A blank column is always skipped, so this path cannot send a blank value.
    ''' </summary>
    Public Function AddClientUCC() As Object
        Dim objRqCb As modCallBack.CRqCb
        objRqCb = New modCallBack.CRqCb
        Dim oDummy As Object
        Dim dblProgressCount As Double
        oDummy = New Object
        Dim omRqPROD As New com.prideren.omne.om.OMRequest("om_modify_account_fu")
        Dim omRq As com.prideren.omne.om.OMRequest
        Dim omnm As com.prideren.omne.om.OMNM
        Dim array1() As String
        Dim index As Integer
        Dim itemValue As String
        Dim indexCode As Integer
        indexCode = theFileUploadForm.lstValidationFine.Items.Count
        dblProgressCount = theFileUploadForm.lstValidationFine.Items.Count
        For index = 0 To theFileUploadForm.lstValidationFine.Items.Count - 1
            Progress_Bar(dblProgressCount, index + 1)
            omnm = New com.prideren.omne.om.OMNM(omRqPROD.OMgetRqMsg())
            itemValue = theFileUploadForm.lstValidationFine.Items(index)
            array1 = Split(itemValue, "|")
            If theFileUploadForm.chkPostFixBroker.Checked = True Then
                omnm.OMaddData(54001, Trim(UCase(array1(0))) & "-" & BrokerCode)
            Else
                omnm.OMaddData(54001, Trim(UCase(array1(0))))
            End If
            ' The UBound check keeps rows with fewer fields from failing; missing trailing columns
            ' simply add no tag.
            If UBound(array1) >= 1 Then If Trim(array1(1)) <> "" Then omnm.OMaddData(64840, Trim(array1(1)))
            If UBound(array1) >= 2 Then If Trim(array1(2)) <> "" Then omnm.OMaddData(64841, Trim(array1(2)))
            If UBound(array1) >= 3 Then If Trim(array1(3)) <> "" Then omnm.OMaddData(64842, Trim(array1(3)))
            If UBound(array1) >= 4 Then If Trim(array1(4)) <> "" Then omnm.OMaddData(64843, Trim(array1(4)))
            If UBound(array1) >= 5 Then If Trim(array1(5)) <> "" Then omnm.OMaddData(64846, Trim(array1(5)))
            If UBound(array1) >= 6 Then If Trim(array1(6)) <> "" Then omnm.OMaddData(64844, Trim(array1(6)))
            If UBound(array1) >= 7 Then If Trim(array1(7)) <> "" Then omnm.OMaddData(64845, Trim(array1(7)))
            If UBound(array1) >= 8 Then If Trim(array1(8)) <> "" Then omnm.OMaddData(64852, Trim(array1(8)))
            omnm.OMaddData(54247, Trim(SourceUserId))
            omnm.OMaddData(32760, Trim(UCase(array1(0))) & "," & (index) & "," & indexCode)
            omRq = oNestNexusEngine.addRq(omnm, objRqCb, oDummy)
            omnm = Nothing
        Next
    End Function

    ''' <summary>
    ''' Sends exactly one request carrying the segment name and the source user, with a callback
    ''' type that expects no response. It resets the module-level strRemarks before sending.
    ''' </summary>
    Public Function ReqRSClearPrevPosition(ByVal strSegemnt As String) As Object

        Dim objRqCb As modCallBack.CRqCbNoResponseNeeded
        objRqCb = New modCallBack.CRqCbNoResponseNeeded

        Dim oDummy As Object
        Dim dblProgressCount As Double
        oDummy = New Object

        dblProgressCount = theFileUploadForm.lstValidationFine.Items.Count
        strRemarks = ""
        Dim omRq As com.prideren.omne.om.OMRequest
        Dim omRqClearPrevPOS As New com.prideren.omne.om.OMRequest("om_clear_update_prev_pos_fu")
        Dim omnmClearPrevPOS As com.prideren.omne.om.OMNM
        Dim arrValidatedValue() As String
        Dim index As Double
        Dim dr() As DataRow

        ' Unlike the per-row functions, there is no loop: one message per call, whatever the list
        ' holds.
        omnmClearPrevPOS = New com.prideren.omne.om.OMNM(omRqClearPrevPOS.OMgetRqMsg())
        omnmClearPrevPOS.OMaddData(63001, strSegemnt)
        omnmClearPrevPOS.OMaddData(54247, Trim(SourceUserId))
        omRq = oNestNexusEngine.addRq(omnmClearPrevPOS, objRqCb, oDummy)
        omnmClearPrevPOS = Nothing

    End Function

    ''' <summary>
    ''' Each comma-split row must have at least 37 fields, because indexes up to 36 are read without
    ''' a bounds check. Rows with zero buy (28) and sell (30) quantities, or with a non-zero value
    ''' in column 35 or 36, are skipped and counted in intValiadateProgress.
    ''' </summary>
    Public Function ReqPS03File() As Object
        Dim objRqCb As modCallBack.CRqCb
        objRqCb = New modCallBack.CRqCb
        Dim oDummy As Object
        Dim dblProgressCount As Double
        oDummy = New Object
        Dim index1 As Long
        Dim stritemValue As String
        Dim idx As Integer
        Dim stringarray() As String
        Dim dr() As DataRow
        Dim contract_Rs_code1 As String
        Dim strCentury As String
        Dim variable As Object
        Dim intStrickPrice As Long
        Dim intValiadateProgress As Integer
        Dim indexCode As Integer
        indexCode = theFileUploadForm.lstValidationFine.Items.Count
        dblProgressCount = theFileUploadForm.lstValidationFine.Items.Count
        Dim omRqPOS As New com.prideren.omne.om.OMRequest("om_publish_cf_positions_fu")
        For idx = 0 To indexCode - 1
            ' Dim ... As New inside the loop creates a new message on every pass, built from the
            ' omRqPOS template.
            Dim omnmPos As New com.prideren.omne.om.OMNM(omRqPOS.OMgetRqMsg())
            Progress_Bar(dblProgressCount, idx + 1)
            stritemValue = theFileUploadForm.lstValidationFine.Items(idx)
            stringarray = Split(stritemValue, ",")
            ' Val turns non-numeric text into 0, so unreadable quantities fall into this skip
            ' branch.
            If Val(stringarray(28)) = 0 And Val(stringarray(30)) = 0 Then
                intValiadateProgress = intValiadateProgress + 1
            ElseIf Val(stringarray(35)) <> 0 Or Val(stringarray(36)) <> 0 Then
                intValiadateProgress = intValiadateProgress + 1
            Else
                ' Futures use strike -1 and option type "XX" for the contract lookup. Options
                ' scale column 11 by 100, so "245.5" becomes 24550.
                If Mid(stringarray(8), 1, 3) = "FUT" Then
                    intStrickPrice = -1
                    stringarray(12) = "XX"
                ElseIf Mid(stringarray(8), 1, 3) = "OPT" Then
                    intStrickPrice = (Val(stringarray(11)) * 100)
                End If
                ' The expiry is split on "-" and needs at least three parts. A two-digit year gets
                ' the first two digits of the current year, and a one-digit day is zero-padded:
                ' day 7 becomes 07, and year 25 becomes 2025 while the current year starts with
                ' 20. Other year lengths are left as they are.
                variable = Split(Trim(stringarray(10)), "-")
                If Len(variable(2)) <> 4 Then
                    If Len(variable(2)) = 2 Then
                        strCentury = Mid(CStr(Year(Now)), 1, 2)
                        variable(2) = strCentury & variable(2)
                        If Len(variable(0)) = 1 Then variable(0) = "0" & variable(0)
                        stringarray(10) = UCase(variable(0) & "-" & variable(1) & "-" & variable(2))
                    End If
                End If
                ' Matches instrument, symbol, expiry, strike and option type. The strike is
                ' compared as text, so it must equal the table's formatting exactly.
                dr = ContractTable.Select("InstrumentName='" & Trim(stringarray(8)) & " ' AND Symbol='" & Trim(stringarray(9)) & "' AND ExpiryDate='" & Trim(stringarray(10)) & "' AND StrikePrice ='" & Val(intStrickPrice) & "' and OptionType='" & Trim(stringarray(12)) & "'")
                If dr.Length > 0 Then
                    ' Runs the same filter again and takes the Token of the first matching row as
                    ' the contract code.
                    contract_Rs_code1 = ContractTable.Select("InstrumentName='" & Trim(stringarray(8)) & " ' AND Symbol='" & Trim(stringarray(9)) & "' AND ExpiryDate='" & Trim(stringarray(10)) & "' AND StrikePrice ='" & Val(intStrickPrice) & "' and OptionType='" & Trim(stringarray(12)) & "'")(0)("Token").ToString
                    ' A "P" in column 6 books the position to the firm account UserFirmID. Any
                    ' other value uses the client id from column 7, with the same optional broker
                    ' postfix in both 54001 and the "account-" tag 64050.
                    If Trim(stringarray(6)) = "P" Then
                        omnmPos.OMaddData(54001, Trim(UserFirmID))
                        omnmPos.OMaddData(64050, "account-" & Trim(UserFirmID))
                    Else
                        If theFileUploadForm.chkPostFixBroker.Checked = True Then
                            omnmPos.OMaddData(54001, Trim(UCase(stringarray(7))) & "-" & BrokerCode)
                        Else
                            omnmPos.OMaddData(54001, Trim(UCase(stringarray(7))))
                        End If
                        If theFileUploadForm.chkPostFixBroker.Checked = True Then
                            omnmPos.OMaddData(64050, "account-" & Trim(UCase(stringarray(7))) & "-" & BrokerCode)
                        Else
                            omnmPos.OMaddData(64050, "account-" & Trim(UCase(stringarray(7))))
                        End If
                    End If
                    ' The segment is fixed to "nse_fo", and 10100 carries the token found above.
                    omnmPos.OMaddData(63001, "nse_fo")
                    omnmPos.OMaddData(10100, Trim(contract_Rs_code1))
                    ' The value is quantity times column 32 times 100. A buy of 50 at 12.5 gives
                    ' 62500, and a zero side sends "0" for both quantity and value.
                    If Val(stringarray(28)) <> 0 Then
                        omnmPos.OMaddData(54041, Val(stringarray(28)))
                        omnmPos.OMaddData(54043, Val(stringarray(28)) * Val(stringarray(32)) * 100)
                    Else
                        omnmPos.OMaddData(54041, "0")
                        omnmPos.OMaddData(54043, "0")
                    End If
                    ' The sell side mirrors the buy side, using column 30 with the same column 32
                    ' multiplier.
                    If Val(stringarray(30)) <> 0 Then
                        omnmPos.OMaddData(54042, Val(stringarray(30)))
                        omnmPos.OMaddData(54044, Val(stringarray(30)) * Val(stringarray(32)) * 100)
                    Else
                        omnmPos.OMaddData(54042, "0")
                        omnmPos.OMaddData(54044, "0")
                    End If
                    ' The product code comes from the form's combo box, and the posting date from
                    ' getDateBOE(Now).
                    omnmPos.OMaddData(64030, Trim(theFileUploadForm.cmbProductCode.Text))
                    omnmPos.OMaddData(54211, "NP")
                    omnmPos.OMaddData(64056, UserIdBroker)
                    omnmPos.OMaddData(54247, Trim(SourceUserId))
                    omnmPos.OMaddData(50100, (getDateBOE(Now)))
                    omnmPos.OMaddData(63059, "1")
                    ' Unlike the account functions, the correlation tag here holds only the row
                    ' index and total, such as "4,10".
                    omnmPos.OMaddData(32760, idx & "," & (indexCode))
                    Dim omRq As com.prideren.omne.om.OMRequest = oNestNexusEngine.addRq(omnmPos, objRqCb, oDummy)
                    omnmPos = Nothing
                Else
                    ' With no matching contract, no request is sent. The failure list gets a
                    ' message, the raw row and a separator line.
                    omnmPos = Nothing
                    theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the Contract file uploaded")
                    theFileUploadForm.lstUpdationFailure.Items.Add(theFileUploadForm.lstValidationFine.Items(idx))
                    theFileUploadForm.lstUpdationFailure.Items.Add("----------------------------------------------")
                End If
            End If
        Next
        ' One log line reports the combined count of rows skipped by both skip branches above.
        If intValiadateProgress > 0 Then
            WriteLog("Buy and Sell Qty are ZERO in " & intValiadateProgress & " rows", "")
        End If
    End Function

End Module
