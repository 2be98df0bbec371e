' Turns each row of the upload form's lstValidationFine list into outgoing OMNM messages: per-user
' throttle settings, order cancellations, extra exposure margins per contract, and open-interest
' limits per contract. Each routine advances Progress_Bar with the row count and the 1-based row
' position, and stamps SourceUserId under field 54247. Throttle and cancel messages go to
' oNestNexusEngine. Margin and open-interest rows are first matched against the loaded contract
' DataTables to find tokens, and those messages go to oTPlantEngine. The contract-based routines
' list unmatched rows in lstUpdationFailure and log a row count, and in every routine an exception
' stops the remaining rows and is shown in a message box.
Imports System.Windows.Forms
Imports System.Data
Imports Microsoft.Office.Interop
Imports com.prideren.rli.core
Imports com.prideren.omne.om
Imports com.prideren.omne.ose
Imports com.prideren.omne.util
Imports OmneStreamEngine
Partial Module modRequest

    ''' <summary>
    ''' Sends one message per pipe-delimited row, each built on a new OMNM made from the
    ''' og_set_user_level_time_count template. Field 0 goes under 31003. Fields 1 to 6 are sent as
    ''' pairs (1-2, 3-4, 5-6) under 11221 to 11226, and a pair is added only when the row holds both
    ''' of its fields. For example, "U1|10|20|30" has UBound 3, so 11221 and 11222 are sent while
    ''' field 3 is dropped. No return value is assigned, so callers receive Nothing.
    ''' </summary>
    Public Function ReqSettingThrottleLimit() As Object
        Try
            Dim theCb As New modCallBack.CRqCb
            Dim dummy1 As Object = New Object
            Dim msgRequest As OMRequest = New OMRequest("og_set_user_level_time_count")
            Dim OMNM As OMNM
            Dim i As Integer
            Dim actual_value As Double
            Dim iTotalrows As Integer = theFileUploadForm.lstValidationFine.Items.Count

            actual_value = theFileUploadForm.lstValidationFine.Items.Count
            For i = 0 To iTotalrows - 1
                OMNM = New OMNM(msgRequest.OMgetRqMsg())
                Progress_Bar(actual_value, i + 1)
                Dim str As String = theFileUploadForm.lstValidationFine.Items(i)
                Dim arrStr() As String
                arrStr = Split(str, "|")
                OMNM.OMaddData(31003, arrStr(0))
                If UBound(arrStr) < 2 Then
                Else
                    OMNM.OMaddData(11221, arrStr(1))
                    OMNM.OMaddData(11222, arrStr(2))
                End If
                If UBound(arrStr) < 4 Then
                Else
                    OMNM.OMaddData(11223, arrStr(3))
                    OMNM.OMaddData(11224, arrStr(4))
                End If
                If UBound(arrStr) < 6 Then
                Else
                    OMNM.OMaddData(11225, arrStr(5))
                    OMNM.OMaddData(11226, arrStr(6))
                End If
                ' Carries the zero-based row index and the total, so with five rows the first
                ' sends "0,5" and the last sends "4,5".
                OMNM.OMaddData(32760, CStr(i) & "," & CStr(iTotalrows))
                OMNM.OMaddData(54247, Trim(SourceUserId))
                oNestNexusEngine.sendMsg(OMNM)
                OMNM = Nothing
            Next

        Catch er As Exception
            MsgBox(er.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes each list item whole as an order number, with no splitting. Blank or whitespace-only
    ''' items send nothing but still advance the progress bar. Unlike the other routines, requests
    ''' are queued through addRq together with theCb and dummy1 rather than sendMsg. The request
    ''' returned by addRq is held only in a local. No return value is assigned.
    ''' </summary>
    Public Function ReqCancelOpenOrders() As Object
        Try
            Dim theCb As New modCallBack.CRq_Cb
            Dim dummy1 As Object = New Object
            Dim actual_value As Double
            Dim msgRequest As OMRequest = New OMRequest("om_cancel_order")
            Dim msgNMRequest As OMRequest
            Dim OMNM As OMNM
            Dim i As Integer
            Dim iTotalrows As Integer = theFileUploadForm.lstValidationFine.Items.Count
            Dim order_no As String
            Dim m_exchange As String
            actual_value = theFileUploadForm.lstValidationFine.Items.Count
            ' Set before anything is sent, so it counts every list item, including blank ones that
            ' send no request.
            om_count = iTotalrows
            For i = 0 To iTotalrows - 1
                order_no = theFileUploadForm.lstValidationFine.Items(i)
                m_exchange = CStr(0)
                Progress_Bar(actual_value, i + 1)
                OMNM = New OMNM(msgRequest.OMgetRqMsg())

                If Not Trim(order_no) = "" Then
                    OMNM.OMaddData(64001, Trim(order_no))
                    ' SourceUserId goes out twice: untrimmed under 31003 and trimmed under 54247.
                    OMNM.OMaddData(31003, SourceUserId)
                    OMNM.OMaddData(54247, Trim(SourceUserId))
                    OMNM.OMaddData(64756, "FU")
                    OMNM.OMaddData(32760, CStr(i) & "," & CStr(iTotalrows))
                    msgNMRequest = oNestNexusEngine.addRq(OMNM, theCb, dummy1)
                    OMNM = Nothing
                End If
            Next

        Catch er As Exception
            MsgBox(er.Message)

        End Try
    End Function
    ''' <summary>
    ''' Rows are "instrument|symbol|expiry|v3|v4|v5|v6". The exchange comes from cmbExchangeExtra
    ''' rather than from the row, so one upload targets one exchange: NSEFO searches ContractTable
    ''' and CDS searches CDContractTable. One message is sent per matching contract token. A row
    ''' with a blank expiry therefore sends to every contract of that instrument and symbol. Values
    ''' 3 to 6 are sent under 41028 to 41031 only when the row has that field and it is non-empty.
    ''' </summary>
    Public Sub ReqExposureMarginExtra()
        Try
            Dim theCb As New modCallBack.CRqCb
            Dim dummy1 As Object = New Object
            Dim arrStr() As String
            Dim arrExpiry() As String
            Dim actual_value As Double
            Dim iTotalrows As Integer = theFileUploadForm.lstValidationFine.Items.Count
            Dim strexp As String
            Dim m_Token As String
            Dim tempCounter As Integer
            actual_value = theFileUploadForm.lstValidationFine.Items.Count
            ' Starts at the full row count and loses one per unmatched row. Rows with a blank
            ' first field are skipped without a decrement, so they still count toward the logged
            ' total.
            tempCounter = iTotalrows
            For i = 0 To iTotalrows - 1
                Dim dr() As DataRow
                Dim pExchangeSegment As String
                ' The segment sent under 63001 is derived from the combo text, not from the row.
                pExchangeSegment = Segments(theFileUploadForm.cmbExchangeExtra.Text)
                Dim str As String = theFileUploadForm.lstValidationFine.Items(i)
                Dim m_exchange As String
                m_exchange = CStr(0)
                Progress_Bar(actual_value, i + 1)
                arrStr = Split(str, "|")
                If Not Trim(arrStr(0)) = "" Then
                    strexp = ""
                    If Not Trim(arrStr(2)) = "" Then
                        ' The expiry must split into at least three hyphen-separated parts, or
                        ' indexing part 2 throws and ends the upload.
                        arrExpiry = Split(Trim(arrStr(2)), "-")

                        ' A two-digit year is widened with the first two digits of the current
                        ' year, so "25" becomes "2025" while the year starts with "20", and the
                        ' rebuilt expiry is uppercased. Any other year length is kept as the
                        ' trimmed original text, without case change.
                        If Not Len(arrExpiry(2)) = 4 AndAlso Len(arrExpiry(2)) = 2 Then

                            Dim mytmpstr As String
                            mytmpstr = Mid(CStr(Year(Now)), 1, 2)
                            arrExpiry(2) = mytmpstr & arrExpiry(2)
                            strexp = UCase(arrExpiry(0) & "-" & arrExpiry(1) & "-" & arrExpiry(2))

                        Else

                            strexp = Trim(arrStr(2))
                        End If
                    End If


                    If theFileUploadForm.cmbExchangeExtra.Text = "NSEFO" Then
                        If Not strexp = "" Then
                            ' A single space is appended after the instrument name, so the filter
                            ' matches only InstrumentName values stored with that trailing space.
                            ' ExpiryDate is compared as text, so the expiry must be in the same
                            ' form as the table's values.
                            dr = ContractTable.Select("InstrumentName='" & Trim(arrStr(0)) & " " & "' AND Symbol='" & Trim(arrStr(1)) & "' AND ExpiryDate='" & Trim(strexp) & "'")
                        Else
                            dr = ContractTable.Select("InstrumentName='" & Trim(arrStr(0)) & " " & "' AND Symbol='" & Trim(arrStr(1)) & "'")
                        End If

                    ElseIf theFileUploadForm.cmbExchangeExtra.Text = "CDS" Then


                        If Not strexp = "" Then
                            dr = CDContractTable.Select("InstrumentName='" & Trim(arrStr(0)) & " " & "' AND Symbol='" & Trim(arrStr(1)) & "' AND ExpiryDate='" & Trim(strexp) & "'")
                        Else
                            dr = CDContractTable.Select("InstrumentName='" & Trim(arrStr(0)) & " " & "' AND Symbol='" & Trim(arrStr(1)) & "'")
                        End If

                    End If
                    If dr.Length > 0 Then

                        For j As Integer = 0 To dr.Length - 1

                            If dr.Length > 0 Then

                                Dim oLimitMsg As OMNM
                                oLimitMsg = New OMNM
                                oLimitMsg.OMaddData(63001, pExchangeSegment)
                                ' The matched contract's Token is what identifies the instrument
                                ' in the message, under 10100.
                                m_Token = dr(j)("Token")

                                oLimitMsg.OMaddData(10100, m_Token)
                                If UBound(arrStr) >= 3 Then
                                    If Not arrStr(3) = "" Then
                                        oLimitMsg.OMaddData(41028, arrStr(3))
                                    End If
                                End If
                                If UBound(arrStr) >= 4 Then
                                    If Not arrStr(4) = "" Then
                                        oLimitMsg.OMaddData(41029, arrStr(4))
                                    End If
                                End If
                                If UBound(arrStr) >= 5 Then
                                    If Not arrStr(5) = "" Then
                                        oLimitMsg.OMaddData(41030, arrStr(5))
                                    End If

                                End If
                                If UBound(arrStr) >= 6 Then
                                    If Not arrStr(6) = "" Then
                                        oLimitMsg.OMaddData(41031, arrStr(6))
                                    End If
                                End If
                                oLimitMsg.OMaddData(54247, Trim(SourceUserId))
                                oTPlantEngine.sendMsg(oLimitMsg)
                                oLimitMsg = Nothing
                            End If
                        Next
                    Else
                        ' Reports the 1-based row number, matching what the user sees in the list.
                        theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the Contract file uploaded. Row " & i + 1)
                        tempCounter = tempCounter - 1
                    End If
                End If
            Next
            ' The logged figure is rows minus unmatched rows, not messages sent, since one row can
            ' send several messages.
            WriteLog("File Uploaded." & CStr(tempCounter) & " Rows Updated", "Sucess")
        Catch er As Exception
            MsgBox(er.Message)
        End Try
    End Sub


    ''' <summary>
    ''' The row layout is exchange|instrument|symbol|expiry|strike|option type, plus limit values.
    ''' Field 0 picks the contract table (NFO, BFO, CDS, BCD, NCDEX, MCX) and, through Segments, the
    ''' value sent under 63001. strOption "Expirywise" matches on instrument, symbol and an optional
    ''' expiry. "Symbolwise" additionally matches on scaled strike and option type, and runs no
    ''' query when the expiry is blank. Each matched token gets its own message.
    ''' </summary>
    Public Sub ReqOpenInterestLimit(ByVal strOption As String)
        Try
            Dim theCb As New modCallBack.CRqCb
            Dim dummy1 As Object = New Object
            Dim arrStr() As String
            Dim arrExpiry() As String
            Dim actual_value As Double
            Dim iTotalrows As Integer = theFileUploadForm.lstValidationFine.Items.Count
            Dim inst As String
            Dim tmpExpiry As String
            Dim m_Token As String
            Dim tempCounter As Integer
            Dim iLimitField As Integer
            Dim nStrikePrice As Long
            actual_value = theFileUploadForm.lstValidationFine.Items.Count
            ' Decremented once per row that matches nothing. Rows with a blank exchange field are
            ' skipped and still count in the logged total.
            tempCounter = iTotalrows
            For i = 0 To iTotalrows - 1
                ' Starts as an empty array, so an unrecognised exchange code or strOption, or a
                ' blank Symbolwise expiry, leaves no query run and the row is reported as a
                ' mismatch.
                Dim dr() As DataRow = New DataRow() {}
                Dim str As String = theFileUploadForm.lstValidationFine.Items(i)
                Dim m_exchange As String
                m_exchange = CStr(0)
                Progress_Bar(actual_value, i + 1)
                arrStr = Split(str, "|")
                If Not Trim(arrStr(0)) = "" Then
                    inst = Segments(arrStr(0))
                    tmpExpiry = ""
                    If Not Trim(arrStr(3)) = "" Then
                        arrExpiry = Split(Trim(arrStr(3)), "-")

                        ' Uses the same two-digit-year widening and uppercasing as the margin
                        ' upload, applied to field 3.
                        If Not Len(arrExpiry(2)) = 4 AndAlso Len(arrExpiry(2)) = 2 Then

                            Dim mytmpstr As String
                            mytmpstr = Mid(CStr(Year(Now)), 1, 2)
                            arrExpiry(2) = mytmpstr & arrExpiry(2)
                            tmpExpiry = UCase(arrExpiry(0) & "-" & arrExpiry(1) & "-" & arrExpiry(2))

                        Else

                            tmpExpiry = Trim(arrStr(3))
                        End If
                    End If


                    If strOption = "Expirywise" Then
                        ' iLimitField is the field index of the value sent under 62101: field 4 for
                        ' Expirywise and field 6 for Symbolwise. A row too short for that index
                        ' throws and ends the upload.
                        iLimitField = 4

                        If Trim(arrStr(0)) = "NFO" Then
                            If Not tmpExpiry = "" Then
                                ' The trailing space after the instrument name and the text
                                ' comparison of ExpiryDate apply to every table queried here.
                                dr = ContractTable.Select("InstrumentName='" & Trim(arrStr(1)) & " " & "' AND Symbol='" & Trim(arrStr(2)) & "' AND ExpiryDate='" & Trim(tmpExpiry) & "'")
                            Else
                                dr = ContractTable.Select("InstrumentName='" & Trim(arrStr(1)) & " " & "' AND Symbol='" & Trim(arrStr(2)) & "'")
                            End If
                        ElseIf Trim(arrStr(0)) = "BFO" Then

                            If Not tmpExpiry = "" Then
                                dr = BFOContractTable.Select("InstrumentName='" & Trim(arrStr(1)) & " " & "' AND Symbol='" & Trim(arrStr(2)) & "' AND ExpiryDate='" & Trim(tmpExpiry) & "'")
                            Else
                                dr = BFOContractTable.Select("InstrumentName='" & Trim(arrStr(1)) & " " & "' AND Symbol='" & Trim(arrStr(2)) & "'")
                            End If
                        ElseIf Trim(arrStr(0)) = "CDS" Then

                            If Not tmpExpiry = "" Then
                                dr = CDContractTable.Select("InstrumentName='" & Trim(arrStr(1)) & " " & "' AND Symbol='" & Trim(arrStr(2)) & "' AND ExpiryDate='" & Trim(tmpExpiry) & "'")
                            Else
                                dr = CDContractTable.Select("InstrumentName='" & Trim(arrStr(1)) & " " & "' AND Symbol='" & Trim(arrStr(2)) & "'")
                            End If

                        ElseIf Trim(arrStr(0)) = "BCD" Then
                            If Not tmpExpiry = "" Then
                                dr = bse_CDContractTable.Select("InstrumentName='" & Trim(arrStr(1)) & " " & "' AND Symbol='" & Trim(arrStr(2)) & "' AND ExpiryDate='" & Trim(tmpExpiry) & "'")
                            Else
                                dr = bse_CDContractTable.Select("InstrumentName='" & Trim(arrStr(1)) & " " & "' AND Symbol='" & Trim(arrStr(2)) & "'")
                            End If

                        ElseIf Trim(arrStr(0)) = "NCDEX" Then
                            If Not tmpExpiry = "" Then
                                dr = ncdexContractTable.Select("InstrumentName='" & Trim(arrStr(1)) & " " & "' AND Symbol='" & Trim(arrStr(2)) & "' AND ExpiryDate='" & Trim(tmpExpiry) & "'")
                            Else
                                dr = ncdexContractTable.Select("InstrumentName='" & Trim(arrStr(1)) & " " & "' AND Symbol='" & Trim(arrStr(2)) & "'")
                            End If

                        ElseIf Trim(arrStr(0)) = "MCX" Then

                            If Not tmpExpiry = "" Then
                                dr = mcxContractTable.Select("InstrumentName='" & Trim(arrStr(1)) & " " & "' AND Symbol='" & Trim(arrStr(2)) & "' AND ExpiryDate='" & Trim(tmpExpiry) & "'")
                            Else
                                dr = mcxContractTable.Select("InstrumentName='" & Trim(arrStr(1)) & " " & "' AND Symbol='" & Trim(arrStr(2)) & "'")
                            End If
                        End If

                    ElseIf strOption = "Symbolwise" Then
                        iLimitField = 6
                        If Trim(arrStr(0)) = "NFO" Then
                            ' Contract tables hold strikes as scaled integers, compared as text.
                            ' Futures use -1, and NFO options multiply by 100, so "17500.5"
                            ' becomes 1750050. Val turns non-numeric text into 0.
                            If Mid(arrStr(1), 1, 3) = "FUT" Then
                                nStrikePrice = -1
                            ElseIf Mid(arrStr(1), 1, 3) = "OPT" Then
                                nStrikePrice = CLng(Val(arrStr(4)) * 100)
                            End If
                            If Not tmpExpiry = "" Then
                                ' Symbolwise needs an expiry. Without one, no query runs and the
                                ' row counts as a mismatch.
                                dr = ContractTable.Select("InstrumentName='" & Trim(arrStr(1)) & " " & "' AND Symbol='" & Trim(arrStr(2)) & "' AND ExpiryDate='" & Trim(tmpExpiry) & "' AND StrikePrice ='" & Trim(CStr(nStrikePrice)) & "' and OptionType='" & Trim(arrStr(5)) & "'")

                            End If
                        ElseIf Trim(arrStr(0)) = "BFO" Then
                            ' BFO is keyed by instrument code rather than by prefix: IF and SF are
                            ' futures with strike 0, and IO and SO are options scaled by 100.
                            If Trim(arrStr(1)) = "IF" Or Trim(arrStr(1)) = "SF" Then
                                nStrikePrice = CLng(0)
                            ElseIf Trim(arrStr(1)) = "IO" Or Trim(arrStr(1)) = "SO" Then
                                nStrikePrice = CLng(Val(arrStr(4)) * 100)
                            End If
                            If Not tmpExpiry = "" Then
                                dr = BFOContractTable.Select("InstrumentName='" & Trim(arrStr(1)) & " " & "' AND Symbol='" & Trim(arrStr(2)) & "' AND ExpiryDate='" & Trim(tmpExpiry) & "' AND StrikePrice ='" & Trim(CStr(nStrikePrice)) & "' and OptionType='" & Trim(arrStr(5)) & "'")

                            End If
                        ElseIf Trim(arrStr(0)) = "CDS" Then
                            If Mid(arrStr(1), 1, 3) = "FUT" Then
                                nStrikePrice = -1
                            ElseIf Mid(arrStr(1), 1, 3) = "OPT" Then
                                ' CDS option strikes are scaled by 10,000,000, so "82.25" becomes
                                ' 822500000.
                                nStrikePrice = CLng(Val(arrStr(4)) * 10000000)
                            End If
                            If Not tmpExpiry = "" Then
                                dr = CDContractTable.Select("InstrumentName='" & Trim(arrStr(1)) & " " & "' AND Symbol='" & Trim(arrStr(2)) & "' AND ExpiryDate='" & Trim(tmpExpiry) & "' AND StrikePrice ='" & Trim(CStr(nStrikePrice)) & "' and OptionType='" & Trim(arrStr(5)) & "'")

                            End If
                        ElseIf Trim(arrStr(0)) = "BCD" Then

                            If Mid(arrStr(1), 1, 3) = "FUT" Then
                                nStrikePrice = -1
                            ElseIf Trim(arrStr(1)) = "OPTCUR" Then
                                nStrikePrice = CLng(Val(arrStr(4)) * 100000 * 100)
                            ElseIf Mid(arrStr(1), 1, 3) = "OPT" Then
                                nStrikePrice = CLng(Val(arrStr(4)) * 100)
                            End If
                            If Not tmpExpiry = "" Then
                                dr = bse_CDContractTable.Select("InstrumentName='" & Trim(arrStr(1)) & " " & "' AND Symbol='" & Trim(arrStr(2)) & "' AND ExpiryDate='" & Trim(tmpExpiry) & "' AND StrikePrice ='" & Trim(CStr(nStrikePrice)) & "' and OptionType='" & Trim(arrStr(5)) & "'")

                            End If

                        ElseIf Trim(arrStr(0)) = "NCDEX" Then
                            If Mid(arrStr(1), 1, 3) = "FUT" Then
                                nStrikePrice = -1
                            ElseIf Mid(arrStr(1), 1, 3) = "OPT" Then
                                nStrikePrice = CLng(Val(arrStr(4)) * 100)
                            End If
                            If Not tmpExpiry = "" Then
                                ' The strike is formatted through Val and CStr here instead of
                                ' Trim and CStr, which gives the same digits for these
                                ' whole-number strikes, so -1 becomes "-1".
                                dr = ncdexContractTable.Select("InstrumentName='" & Trim(arrStr(1)) & " " & "' AND Symbol='" & Trim(arrStr(2)) & "' AND ExpiryDate='" & Trim(tmpExpiry) & "' AND StrikePrice ='" & CStr(Val(nStrikePrice)) & "' and OptionType='" & Trim(arrStr(5)) & "'")

                            End If

                        ElseIf Trim(arrStr(0)) = "MCX" Then
                            If Mid(arrStr(1), 1, 3) = "FUT" Then
                                nStrikePrice = -1
                            ElseIf Mid(arrStr(1), 1, 3) = "OPT" Then
                                nStrikePrice = CLng(Val(arrStr(4)) * 100)
                            End If

                            If Not tmpExpiry = "" Then
                                dr = mcxContractTable.Select("InstrumentName='" & Trim(arrStr(1)) & " " & "' AND Symbol='" & Trim(arrStr(2)) & "' AND ExpiryDate='" & Trim(tmpExpiry) & "' AND StrikePrice ='" & Trim(CStr(nStrikePrice)) & "' and OptionType='" & Trim(arrStr(5)) & "'")
                            End If
                        End If
                    End If
                    If dr.Length > 0 Then

                        For j As Integer = 0 To dr.Length - 1

                            If dr.Length > 0 Then

                                Dim oLimitMsg As OMNM
                                oLimitMsg = New OMNM
                                oLimitMsg.OMaddData(63001, inst)
                                m_Token = dr(j)("Token")

                                oLimitMsg.OMaddData(10100, m_Token)

                                ' The limit value comes from the row field chosen by strOption,
                                ' and the same value is sent for every token the row matched.
                                oLimitMsg.OMaddData(62101, arrStr(iLimitField))

                                oLimitMsg.OMaddData(54247, Trim(SourceUserId))
                                oTPlantEngine.sendMsg(oLimitMsg)
                                oLimitMsg = Nothing
                            End If
                        Next
                    Else
                        theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the Contract file uploaded. Row " & i + 1)
                        tempCounter = tempCounter - 1
                    End If
                End If
            Next
            ' As in the margin upload, the count is rows minus mismatches, not messages sent.
            WriteLog("File Uploaded." & CStr(tempCounter) & " Rows Updated", "Sucess")
        Catch er As Exception
            ' Messages already sent for earlier rows stay sent. The completion log is not written
            ' when an exception occurs.
            MsgBox(er.Message)
        End Try
    End Sub



End Module
