' Turns the rows already accepted into the upload form's lstValidationFine list into OMNM request
' messages, with one upload type per function, and sends them to a messaging engine. Each function
' walks the list in order and splits each row on "|". It updates Progress_Bar with the total row
' count and the 1-based row position. Where a row names a contract, it resolves a token through
' GetToken, then fills the message fields by position and sends the message. Rows whose lookup
' fails go to lstUpdationFailure instead of being sent, so the form's two lists and the engines
' act as shared state for every function here.
Imports System.Data.SqlClient
Imports com.prideren.omne.om

Partial Module modRequest
    ''' <summary>
    ''' Sends one collateral-cap message per row through oNestNexusEngine, where the other functions
    ''' here use oTPlantEngine. Field 3 is the amount. Fields 0, 1–2 and 4–5 each add an exchange
    ''' key and token when present, so one message can carry several key/token pairs. There is no
    ''' Try here, so a row with fewer than four fields raises IndexOutOfRangeException to the
    ''' caller. It is declared without a return type, so it returns Nothing as an Object.
    ''' </summary>
    Public Function ReqCollateralCap()
        Dim RqCallBack As New CRqCb
        Dim o As New Object
        Dim i As Integer
        Dim strString As String = ""
        Dim arrString() As String
        ' The row count is read once before the loop, and the same count as a Double is the total
        ' passed to Progress_Bar.
        Dim intRowNo As Integer = modGeneral.theFileUploadForm.lstValidationFine.Items.Count
        Dim dblCount As Double = modGeneral.theFileUploadForm.lstValidationFine.Items.Count
        Dim u As OMRequest
        Dim strSymbol As String
        Dim lngToken As Double
        For i = 0 To intRowNo - 1
            Dim strScrip As String = ""

            strString = modGeneral.theFileUploadForm.lstValidationFine.Items.Item(i)
            ' Progress_Bar gets the total and the 1-based position, so the first of 10 rows passes
            ' (10, 1).
            modGeneral.Progress_Bar(dblCount, i + 1)
            arrString = Split(strString, "|")
            Dim m As New OMNM
            m.OMAddData(OMFieldId.edtData, Trim("collateral cap"))

            ' Val reads the leading number of field 0, so a blank or non-numeric code gives 0 and
            ' no BSE pair is added; "532" gives 532.
            If Val(arrString(0)) > 0 Then
                m.OMAddData(OMFieldId.edtKey, "bse_cm")
                m.OMAddData(OMFieldId.TokenNo, Val(arrString(0)))
            End If

            If Trim(arrString(1)) <> "" Then
                ' Field 1 is the symbol and field 2 its series. An empty result is listed as a
                ' mismatch, and the message still goes out without an NSE pair.
                strScrip = GetToken("NSE", Trim(arrString(1)), Trim(arrString(2)))
                If strScrip <> "" Then
                    m.OMAddData(OMFieldId.edtKey, "nse_cm")
                    m.OMAddData(OMFieldId.TokenNo, strScrip)
                Else
                    modGeneral.theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the nnfSecurity file uploaded " & arrString(1) & "," & arrString(2))
                End If
            End If

            ' The MCX symbol and series sit in fields 4 and 5, so the UBound check lets rows of
            ' four or five fields skip this block without an index error.
            If UBound(arrString) >= 5 Then
                ' VB's And evaluates both sides, which is harmless here because UBound >= 5
                ' already guarantees both indexes exist.
                If Trim(arrString(4)) <> "" And Trim(arrString(5)) <> "" Then
                    strScrip = ""
                    strScrip = GetToken("MCXSX-EQ", Trim(arrString(4)), Trim(arrString(5)))

                    If strScrip <> "" Then
                        m.OMAddData(OMFieldId.edtKey, "mcx_cm")
                        m.OMAddData(OMFieldId.TokenNo, strScrip)
                    Else
                        modGeneral.theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the MCX-SX-EQ_SCRIP file uploaded " & arrString(4) & "," & arrString(5))
                    End If

                End If
            End If

            ' Val turns a blank or non-numeric amount into 0, and that 0 is sent as the amount.
            m.OMAddData(OMFieldId.Amount, Val(arrString(3)))
            ' DeviceId carries the 0-based row index and the total, so the third of 10 rows sends
            ' "2,10".
            m.OMAddData(OMFieldId.DeviceId, i & "," & intRowNo)
            oNestNexusEngine.sendMsg(m)
            m = Nothing

        Next

    End Function
    ''' <summary>
    ''' Sends one margin message per row whose field 0, the segment, is non-blank; blank rows are
    ''' skipped without any failure entry. Fields 1 to 5 go through unconverted as the item, VAR
    ''' margin, margin percentage, additional margin and spread margin, so each row needs six
    ''' fields. Any exception, such as one from a short row, ends the loop in the Catch, and rows
    ''' after it are not sent.
    ''' </summary>
    Public Function ReqExposureMargin()
        Try
            Dim RqCallBack As New CRqCb
            Dim o As New Object
            Dim i, intRowNo As Integer
            Dim strString As String = ""
            Dim arrString() As String
            Dim dblCount As Double = modGeneral.theFileUploadForm.lstValidationFine.Items.Count
            Dim strToken, strExchangeSeg, strExchange As String
            Dim dsTokens() As DataRow
            Dim dblValue As Double
            intRowNo = modGeneral.theFileUploadForm.lstValidationFine.Items.Count
            Dim mn As OMNM
            Dim dr As DataRow
            For i = 0 To intRowNo - 1

                mn = New OMNM

                strString = modGeneral.theFileUploadForm.lstValidationFine.Items.Item(i)
                strToken = 0

                modGeneral.Progress_Bar(dblCount, i + 1)
                arrString = Split(strString, "|")

                If Trim(arrString(0)) <> "" Then

                    ' The segment text is passed through Segments to get the edtKey value.
                    mn.OMAddData(OMFieldId.edtKey, Segments(arrString(0)))
                    mn.OMAddData(OMFieldId.edtData, arrString(1))
                    mn.OMAddData(OMFieldId.VarMargin, arrString(2))
                    mn.OMAddData(OMFieldId.MarginPercentage, arrString(3))
                    mn.OMAddData(OMFieldId.AddMargin, arrString(4))
                    mn.OMAddData(OMFieldId.SpreadMargin, arrString(5))

                    oTPlantEngine.sendMsg(mn)

                    mn = Nothing
                End If

            Next
        Catch ex As Exception
            ' Only the message text is shown. Rows sent before the failing one stay sent, and the
            ' rest are not attempted.
            MsgBox(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Field 3 is the day volume, and a row with it blank sends nothing. A row can yield two
    ''' messages. One is for BSE, keyed by the code in field 0 as it stands. The other is for NSE,
    ''' after the symbol in field 1 and the series in field 2 resolve to a token. Only the NSE
    ''' lookup can fail and be listed.
    ''' </summary>
    Public Function ReqHistoricalVolume()
        Try
            Dim RqCallBack As New CRqCb
            Dim o As New Object
            Dim i, intRowNo As Integer
            Dim strString As String = ""
            Dim arrString() As String
            Dim dblCount As Double = modGeneral.theFileUploadForm.lstValidationFine.Items.Count
            Dim strToken, strExchangeSeg, strExchange As String
            Dim dsTokens() As DataRow
            Dim dblValue As Double
            intRowNo = modGeneral.theFileUploadForm.lstValidationFine.Items.Count
            Dim mn As OMNM
            Dim dr As DataRow
            For i = 0 To intRowNo - 1

                ' Only the BSE branch uses this message; the NSE branch always builds its own
                ' after mn may have been cleared.
                mn = New OMNM

                strString = modGeneral.theFileUploadForm.lstValidationFine.Items.Item(i)
                strToken = 0

                modGeneral.Progress_Bar(dblCount, i + 1)
                arrString = Split(strString, "|")

                If Trim(arrString(3)) <> "" Then

                    If Trim(arrString(0)) <> "" Then
                        ' The BSE path needs no lookup, so field 0 is sent directly as the item.
                        mn.OMAddData(OMFieldId.edtKey, "bse_cm")
                        mn.OMAddData(OMFieldId.edtData, Trim(arrString(0)))
                        mn.OMAddData(OMFieldId.DayVolume, Trim(arrString(3)))
                        oTPlantEngine.sendMsg(mn)
                        mn = Nothing

                    End If

                    If Trim(arrString(1)) <> "" And Trim(arrString(2)) <> "" Then
                        ' Both symbol and series must be non-blank before the lookup is tried;
                        ' otherwise the NSE half is skipped without a failure entry.
                        strToken = GetToken("NSE", Trim(arrString(1)), Trim(arrString(2)))
                        If strToken <> "" Then
                            mn = New OMNM
                            mn.OMAddData(OMFieldId.edtKey, "nse_cm")
                            mn.OMAddData(OMFieldId.edtData, strToken)
                            mn.OMAddData(OMFieldId.DayVolume, arrString(3))

                            oTPlantEngine.sendMsg(mn)
                            mn = Nothing

                        Else
                            modGeneral.theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the nnf_Security file uploaded " & arrString(0) & "," & arrString(1))
                        End If
                    End If

                End If
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sends cover-order trigger settings for derivative contracts. Field 0 is the instrument type,
    ''' 1 the symbol, 2 the expiry, 3 the strike, 4 the option type, 5 the trigger percentage and 6
    ''' the based-on value. Fields 7 to 10 are optional extras, and field 11 is an optional exchange
    ''' that overrides strExchange for that row. Each exchange builds its GetToken arguments
    ''' differently, mostly in how the strike is scaled. An exchange that matches no branch leaves
    ''' the token empty, so the row is listed as a mismatch.
    ''' </summary>
    Public Function ReqCoverOrderTriggerPercenatge(ByVal strExchange As String)
        Try
            Dim RqCallBack As New CRqCb
            Dim o As New Object
            Dim i, intRowNo As Integer
            Dim strString As String = ""
            Dim arrString(), arrString2() As String
            Dim dblCount As Double = modGeneral.theFileUploadForm.lstValidationFine.Items.Count
            Dim strToken, strExchangeSeg As String
            Dim dsTokens() As DataRow
            Dim dblValue As Double
            intRowNo = modGeneral.theFileUploadForm.lstValidationFine.Items.Count
            Dim mn As OMNM
            Dim dr As DataRow
            Dim strScrip As String
            Dim lngStrikePrice As Integer
            ' Keeps the exchange passed in, so a row without field 11 goes back to it after an
            ' earlier row overrode it.
            Dim strBaseExchange As String = strExchange
            For i = 0 To intRowNo - 1

                mn = New OMNM

                strString = modGeneral.theFileUploadForm.lstValidationFine.Items.Item(i)
                ' Cleared per row so that a row reaching no branch ends with "" and is reported,
                ' rather than reusing the previous row's token.
                strToken = ""

                modGeneral.Progress_Bar(dblCount, i + 1)
                arrString = Split(strString, "|")

                If Trim(arrString(0)) <> "" Then
                    strExchange = strBaseExchange
                    If UBound(arrString) >= 11 Then
                        If Trim(arrString(11)) <> "" Then
                            ' This assigns to the parameter for this row only. Each row starts
                            ' again from the exchange that was passed in.
                            strExchange = arrString(11)
                        End If
                    End If


                    If strExchange = "MCX" Then
                        ' MCX lookups use month and year instead of the expiry. Month parses field
                        ' 2 as a date, MonthName(..., True) gives the abbreviated name, and Mid
                        ' takes characters 3–4 of the four-digit year. A field 2 that is not a
                        ' date throws, and the Catch ends the run.
                        Dim strMonth As String = MonthName(Month(arrString(2)), True)
                        Dim strYear As String = Mid(Year(Trim(arrString(2))), 3, 2)
                        strToken = GetToken(strExchange, arrString(1), "", arrString(0), "", 0, "", strMonth, strYear)
                    End If

                    If strExchange = "NCDEX" Then
                        ' With strike and option type both blank, the lookup uses the same -1
                        ' strike and "XX" option type that the futures rows of the later branches
                        ' use. Otherwise fields 3 and 4 go through raw.
                        If Trim(arrString(3)) = "" And Trim(arrString(4)) = "" Then
                            strToken = GetToken(strExchange, arrString(1), "", arrString(0), arrString(2), -1, "XX")
                        Else
                            strToken = GetToken(strExchange, arrString(1), "", arrString(0), arrString(2), arrString(3), arrString(4))
                        End If
                    End If
                    If strExchange = "NFO" Then
                        ' Reset per row. Futures use -1, and options use Val(strike) × 100, so
                        ' 1234.5 becomes 123450; other types stay 0. Assigning the Double to this
                        ' Integer rounds it.
                        lngStrikePrice = 0
                        If Mid(arrString(0), 1, 3) = "FUT" Then
                            lngStrikePrice = -1
                        ElseIf Mid(arrString(0), 1, 3) = "OPT" Then
                            lngStrikePrice = Val(arrString(3)) * 100
                        End If
                        strToken = GetToken(strExchange, arrString(1), "", arrString(0), arrString(2), lngStrikePrice, arrString(4))
                    End If
                    ' CDS passes fields 3 and 4 unscaled. GetToken can return a comma-separated
                    ' value, and only its first part is kept.
                    If strExchange = "CDS" Then
                        strToken = GetToken(strExchange, Trim(arrString(1)), "", Trim(arrString(0)), Trim(arrString(2)), Trim(arrString(3)), Trim(arrString(4)))
                        If strToken <> "" Then
                            arrString2 = Split(strToken, ",")
                            strToken = arrString2(0)
                        End If
                    End If

                    ' These four exchanges share one GetToken call with trimmed fields and differ
                    ' only in the strike and, for futures, the option type.
                    If strExchange = "NSE-COM" Or strExchange = "BSE-COM" Or strExchange = "BCD" Or strExchange = "BFO" Then
                        If strExchange = "NSE-COM" Then
                            If Mid(arrString(0), 1, 3) = "FUT" Then
                                lngStrikePrice = -1
                                ' Futures overwrite field 4 with "XX" before the lookup, so
                                ' whatever the row held there is ignored.
                                arrString(4) = "XX"
                            ElseIf Mid(arrString(0), 1, 3) = "OPT" Then
                                lngStrikePrice = Val(arrString(3)) * 100
                            End If
                        ElseIf strExchange = "BSE-COM" Then
                            If Mid(arrString(0), 1, 3) = "FUT" Then
                                lngStrikePrice = -1
                                arrString(4) = "XX"
                            ElseIf Mid(arrString(0), 1, 3) = "OPT" Then
                                ' BSE-COM option strikes are used unscaled. The string is
                                ' converted to Integer on assignment, so a non-numeric strike
                                ' throws.
                                lngStrikePrice = arrString(3)
                            End If
                        ElseIf strExchange = "BCD" Then
                            If Mid(arrString(0), 1, 3) = "FUT" Then
                                lngStrikePrice = -1
                                arrString(4) = "XX"
                            ElseIf Trim(arrString(0)) = "OPTCUR" Then
                                lngStrikePrice = Val(arrString(3)) * 100000 * 100
                            ElseIf Mid(arrString(0), 1, 3) = "OPT" Then
                                lngStrikePrice = Val(arrString(3)) * 100
                            End If
                        ElseIf strExchange = "BFO" Then
                            ' BFO uses two-letter types: futures get strike 0 rather than -1 and
                            ' keep their own option type, while options are scaled by 100.
                            If Trim(arrString(0)) = "EF" Or Trim(arrString(0)) = "IF" Or Trim(arrString(0)) = "SF" Then
                                lngStrikePrice = 0
                            ElseIf Trim(arrString(0)) = "EO" Or Trim(arrString(0)) = "IO" Or Trim(arrString(0)) = "SO" Then
                                lngStrikePrice = Val(arrString(3)) * 100
                            End If
                        End If

                        strToken = GetToken(Trim(strExchange), Trim(arrString(1)), "", Trim(arrString(0)), Trim(arrString(2)), lngStrikePrice, Trim(arrString(4)))
                    End If
                    ' Whatever any branch returned is cut at the first comma, so only the leading
                    ' token is used.
                    If strToken <> "" Then
                        arrString2 = Split(strToken, ",")
                        strToken = arrString2(0)
                        If strToken <> "" Then
                            mn.OMAddData(OMFieldId.edtKey, Segments(strExchange))
                            mn.OMAddData(OMFieldId.edtData, strToken)
                            mn.OMAddData(OMFieldId.TriggerPercentage, arrString(5))
                            mn.OMAddData(OMFieldId.BasedOn, arrString(6))
                            ' Fields 7 to 10 are added only when present and non-blank, so rows
                            ' may end after field 6.
                            If UBound(arrString) >= 7 Then
                                If Trim(arrString(7)) <> "" Then
                                    mn.OMAddData(OMFieldId.TriggerVariationA, arrString(7))
                                End If
                            End If
                            If UBound(arrString) >= 8 Then
                                If Trim(arrString(8)) <> "" Then
                                    mn.OMAddData(OMFieldId.TriggerVariationB, arrString(8))
                                End If
                            End If
                            If UBound(arrString) >= 9 Then
                                If Trim(arrString(9)) <> "" Then
                                    mn.OMAddData(OMFieldId.AddShiftCircuitLimit, arrString(9))
                                End If
                            End If
                            If UBound(arrString) >= 10 Then
                                If Trim(arrString(10)) <> "" Then
                                    mn.OMAddData(OMFieldId.PermittedTotalTriggerPer, arrString(10))
                                End If
                            End If

                        End If
                        oTPlantEngine.sendMsg(mn)
                        mn = Nothing
                    Else
                        mn = Nothing

                        ' The whole original row is listed so the user can find it in the upload.
                        modGeneral.theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the contract file uploaded " & modGeneral.theFileUploadForm.lstValidationFine.Items(i))
                    End If


                End If
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cash-market version of the trigger upload, with shorter rows. For NSE, field 0 (symbol) and
    ''' field 1 (series) resolve a token; the trigger percentage and based-on value follow, with
    ''' optional fields 4 to 7. For BSE, field 0 is sent as the code directly, and every later field
    ''' sits one position earlier, in fields 1 to 6.
    ''' </summary>
    Public Function ReqCoverOrderTriggerPercenatgeNSEBSE(ByVal strExchange As String)
        Try
            Dim RqCallBack As New CRqCb
            Dim o As New Object
            Dim i, intRowNo As Integer
            Dim strString As String = ""
            Dim arrString(), arrString2() As String
            Dim dblCount As Double = modGeneral.theFileUploadForm.lstValidationFine.Items.Count
            Dim strToken, strScrip As String
            Dim lngStrikePrice As Integer
            intRowNo = modGeneral.theFileUploadForm.lstValidationFine.Items.Count
            Dim mn As OMNM
            For i = 0 To intRowNo - 1

                mn = New OMNM

                strString = modGeneral.theFileUploadForm.lstValidationFine.Items.Item(i)
                strToken = 0

                modGeneral.Progress_Bar(dblCount, i + 1)
                arrString = Split(strString, "|")

                If Trim(arrString(0)) <> "" Then

                    If strExchange = "NSE" Then
                        ' Only this branch can produce an empty token, which is the case listed as
                        ' a mismatch below.
                        strToken = GetToken(strExchange, arrString(0), arrString(1))
                        If strToken <> "" Then
                            mn.OMAddData(OMFieldId.edtKey, Segments(strExchange))
                            mn.OMAddData(OMFieldId.edtData, strToken)
                            mn.OMAddData(OMFieldId.TriggerPercentage, arrString(2))
                            mn.OMAddData(OMFieldId.BasedOn, arrString(3))
                            If UBound(arrString) >= 4 Then
                                If Trim(arrString(4)) <> "" Then
                                    mn.OMAddData(OMFieldId.TriggerVariationA, arrString(4))
                                End If
                            End If
                            If UBound(arrString) >= 5 Then
                                If Trim(arrString(5)) <> "" Then
                                    mn.OMAddData(OMFieldId.TriggerVariationB, arrString(5))
                                End If
                            End If
                            If UBound(arrString) >= 6 Then
                                If Trim(arrString(6)) <> "" Then
                                    mn.OMAddData(OMFieldId.AddShiftCircuitLimit, arrString(6))
                                End If
                            End If
                            If UBound(arrString) >= 7 Then
                                If Trim(arrString(7)) <> "" Then
                                    mn.OMAddData(OMFieldId.PermittedTotalTriggerPer, arrString(7))
                                End If
                            End If
                        End If
                    ElseIf strExchange = "BSE" Then
                        ' BSE rows need no lookup, so any row with a non-blank field 0 is sent.
                        strToken = arrString(0)
                        mn.OMAddData(OMFieldId.edtKey, Segments(strExchange))
                        mn.OMAddData(OMFieldId.edtData, strToken)
                        mn.OMAddData(OMFieldId.TriggerPercentage, arrString(1))
                        mn.OMAddData(OMFieldId.BasedOn, arrString(2))
                        If UBound(arrString) >= 3 Then
                            If Trim(arrString(3)) <> "" Then
                                mn.OMAddData(OMFieldId.TriggerVariationA, arrString(3))
                            End If
                        End If
                        If UBound(arrString) >= 4 Then
                            If Trim(arrString(4)) <> "" Then
                                mn.OMAddData(OMFieldId.TriggerVariationB, arrString(4))
                            End If
                        End If
                        If UBound(arrString) >= 5 Then
                            If Trim(arrString(5)) <> "" Then
                                mn.OMAddData(OMFieldId.AddShiftCircuitLimit, arrString(5))
                            End If
                        End If
                        If UBound(arrString) >= 6 Then
                            If Trim(arrString(6)) <> "" Then
                                mn.OMAddData(OMFieldId.PermittedTotalTriggerPer, arrString(6))
                            End If
                        End If
                    End If

                    If strToken <> "" Then

                        oTPlantEngine.sendMsg(mn)
                        mn = Nothing
                    Else
                        mn = Nothing
                        modGeneral.theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the contract file uploaded " & modGeneral.theFileUploadForm.lstValidationFine.Items(i))
                    End If

                End If
            Next

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sends an open-order quantity limit per contract. Only rows whose field 0 is NSEFO are looked
    ''' up. Fields 1 to 5 are the instrument type, symbol, expiry, strike and option type, and field
    ''' 6 is the quantity sent as RejectQuntity. Each failure adds three lines to
    ''' lstUpdationFailure: a heading, the row, and a separator.
    ''' </summary>
    Public Function ReqOpenOrderQuantityLimit()
        Try
            Dim RqCallBack As New CRqCb
            Dim o As New Object
            Dim i, intRowNo As Integer
            Dim strString As String = ""
            Dim arrString() As String
            Dim dblCount As Double = modGeneral.theFileUploadForm.lstValidationFine.Items.Count
            Dim strToken, strExchangeSeg, strExchange As String
            Dim dsTokens() As DataRow
            Dim dblValue As Double
            intRowNo = modGeneral.theFileUploadForm.lstValidationFine.Items.Count
            Dim mn As OMNM
            Dim dr As DataRow
            Dim arrString2() As String
            Dim lngStrike As Long
            For i = 0 To intRowNo - 1

                mn = New OMNM

                strString = modGeneral.theFileUploadForm.lstValidationFine.Items.Item(i)
                strToken = 0

                modGeneral.Progress_Bar(dblCount, i + 1)
                arrString = Split(strString, "|")

                ' Rows for any other segment skip the lookup and are listed as a mismatch.
                If Trim(arrString(0)) = "NSEFO" Then
                    lngStrike = 0
                    If Mid(arrString(1), 1, 3) = "FUT" Then
                        lngStrike = -1
                    ElseIf Mid(arrString(1), 1, 3) = "OPT" Then
                        ' lngStrike is a Long, so scaled strikes have more headroom than the
                        ' Integer used elsewhere; 250 becomes 25000.
                        lngStrike = Val(arrString(4)) * 100
                    End If

                    ' The trimmed field 0 is passed as the exchange, so GetToken receives "NSEFO"
                    ' here, where ReqCoverOrderTriggerPercenatge passes "NFO".
                    strToken = GetToken(Trim(arrString(0)), arrString(2), "", arrString(1), arrString(3), lngStrike, arrString(5))
                Else
                    strToken = ""
                End If
                If strToken <> "" Then
                    arrString2 = Split(strToken, ",")
                    strToken = arrString2(0)

                    If strToken <> "" Then
                        mn.OMAddData(OMFieldId.edtKey, Segments(Trim(arrString(0))))
                        mn.OMAddData(OMFieldId.edtData, strToken)
                        mn.OMAddData(OMFieldId.RejectQuntity, arrString(6))
                        ' DeviceId follows the same "index,total" form as in ReqCollateralCap.
                        mn.OMAddData(OMFieldId.DeviceId, i & "," & intRowNo)
                    End If
                    oTPlantEngine.sendMsg(mn)
                    mn = Nothing
                Else
                    mn = Nothing
                    modGeneral.theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the contract file uploaded")
                    modGeneral.theFileUploadForm.lstUpdationFailure.Items.Add(modGeneral.theFileUploadForm.lstValidationFine.Items(i))
                    modGeneral.theFileUploadForm.lstUpdationFailure.Items.Add("----------------------------------------------")

                End If
            Next
        Catch ex As Exception
            ' An exception stops the loop here, leaving rows before it sent and rows after it
            ' untried.
            MsgBox(ex.Message)
        End Try
    End Function
End Module
