' Turns the validated pipe-delimited lines in the upload form's lstValidationFine list into OMNM
' messages for scrip margins, price ranges and collateral scrip lists. For each line, the exchange
' token is resolved from in-memory contract tables or GetToken, Progress_Bar is advanced, and
' unmatched lines are logged to lstUpdationFailure. Margin rows each become one request submitted
' through oNestNexusEngine.addRq with a callback object. Price-range rows each become one message
' sent through oTPlantEngine.sendMsg. Both collateral functions add every line's segment/token
' pairs to one message and send it once at the end. The list and lookup tables must already be
' filled before any of these is called.
Imports com.prideren.omne.om
Imports com.prideren.omne
Partial Module modRequest

    ''' <summary>
    ''' strType picks the segment and column layout; any value outside the listed ones adds no
    ''' fields, so every line is logged as a mismatch.
    ''' </summary>
    Public Function ReqScripMargin(ByVal strType As String)
        Dim oOMR As New modCallBack.CRqCb
        Dim oRqState As New Object
        Dim objRej As OMRequest
        ' Serves only as a template: each line builds a fresh OMNM from this request's message, so
        ' fields never carry over between lines.
        objRej = New OMRequest("om_set_scrip_margin_fu")
        Dim oRow As DataRow()

        Dim strValidateFine() As String
        Dim s_Token As String
        Dim strSeries() As String
        Dim strExpYr As String
        Dim Strike_Price As Long
        Dim inti As Integer
        Dim intmax1 As Integer
        Dim strFineLine As String
        Dim dblstartupdation As Double
        ' The count is captured once; Progress_Bar receives this total and the 1-based line
        ' position, e.g. line index 4 of 10 reports 5 of 10.
        intmax1 = theFileUploadForm.lstValidationFine.Items.Count
        dblstartupdation = theFileUploadForm.lstValidationFine.Items.Count
        For inti = 0 To intmax1 - 1
            Dim objRejnm1 As OMNM = New OMNM(objRej.OMgetRqMsg)
            strFineLine = theFileUploadForm.lstValidationFine.Items.Item(inti)
            Progress_Bar(dblstartupdation, inti + 1)
            strValidateFine = Split(strFineLine, "|")
            ' Cleared per line because an empty token at the end of the loop is what marks a line
            ' as failed and keeps it from being submitted.
            s_Token = ""
            If strType = "NSE" Then
                ' NSE layout: column 0 symbol, 1 series, 2 and 3 the two margin values. With a
                ' blank series no lookup is done, the token stays empty and the line fails.
                If Trim(strValidateFine(1)) <> "" Then
                    oRow = SecurityTable.Select("Symbol='" & Trim(strValidateFine(0)) & "' AND Series='" & Trim(strValidateFine(1)) & "'")
                    If oRow.Length > 0 Then
                        ' Repeats the same filter and takes the first matching row's Token; 63001
                        ' carries the segment and 10100 the token.
                        s_Token = SecurityTable.Select("Symbol='" & Trim(strValidateFine(0)) & "' AND Series='" & Trim(strValidateFine(1)) & "'")(0)("Token").ToString
                        objRejnm1.OMaddData(63001, "nse_cm")
                        objRejnm1.OMaddData(10100, s_Token)
                    End If
                    ' The UBound guards make the trailing margin values optional, so a line with
                    ' only symbol and series is still submitted without them.
                    If UBound(strValidateFine) >= 2 Then objRejnm1.OMaddData(64185, strValidateFine(2))
                    If UBound(strValidateFine) >= 3 Then objRejnm1.OMaddData(64042, strValidateFine(3))
                End If
            ElseIf strType = "BSE" Then
                objRejnm1.OMaddData(63001, "bse_cm")
                ' BSE lines carry the scrip code in column 0 and it is used as the token without
                ' any table check, so only a blank column 0 leads to failure.
                s_Token = Trim(strValidateFine(0))
                objRejnm1.OMaddData(10100, s_Token)
                If UBound(strValidateFine) >= 1 Then objRejnm1.OMaddData(64185, strValidateFine(1))
                If UBound(strValidateFine) >= 2 Then objRejnm1.OMaddData(64042, strValidateFine(2))

            ElseIf strType = "NSEFO" Then
                objRejnm1.OMaddData(63001, "nse_fo")
                ' Futures are matched with strike -1; options use column 3 times 100, e.g. "250.5"
                ' gives 25050. Other prefixes leave Strike_Price as set by an earlier line, or 0
                ' on the first.
                If Mid(strValidateFine(0), 1, 3) = "FUT" Then
                    Strike_Price = -1
                ElseIf Mid(strValidateFine(0), 1, 3) = "OPT" Then
                    If UBound(strValidateFine) >= 3 Then Strike_Price = Val(strValidateFine(3)) * 100
                End If

                ' Expiry in column 2 must have at least two hyphens, or strSeries(2) throws. A
                ' two-character last part gets the first two digits of the current year prepended
                ' and the rebuilt value is upper-cased; other lengths are kept as given.
                strSeries = Split(Trim(strValidateFine(2)), "-")
                If Len(strSeries(2)) <> 4 Then
                    If Len(strSeries(2)) = 2 Then
                        strExpYr = Mid(Year(Now), 1, 2)
                        strSeries(2) = strExpYr & strSeries(2)
                        strValidateFine(2) = UCase(strSeries(0) & "-" & strSeries(1) & "-" & strSeries(2))
                    Else
                    End If
                End If

                ' This filter reads column 4 as option type, so FO lines need at least five
                ' columns; the strike is compared as the text of the Long computed above.
                oRow = ContractTable.Select("InstrumentName='" & Trim(strValidateFine(0)) & " ' AND Symbol='" & Trim(strValidateFine(1)) & "' AND ExpiryDate='" & Trim(strValidateFine(2)) & "' AND StrikePrice ='" & Trim(Strike_Price) & "' and OptionType='" & Trim(strValidateFine(4)) & "'")
                If oRow.Length > 0 Then
                    s_Token = ContractTable.Select("InstrumentName='" & Trim(strValidateFine(0)) & " ' AND Symbol='" & Trim(strValidateFine(1)) & "' AND ExpiryDate='" & Trim(strValidateFine(2)) & "' AND StrikePrice ='" & Trim(Strike_Price) & "' and OptionType='" & Trim(strValidateFine(4)) & "'")(0)("Token").ToString
                    objRejnm1.OMaddData(10100, Trim(s_Token))
                End If
                If UBound(strValidateFine) >= 5 Then objRejnm1.OMaddData(64185, strValidateFine(5))
                If UBound(strValidateFine) >= 6 Then objRejnm1.OMaddData(64042, strValidateFine(6))


            ElseIf strType = "NCDEX" Then
                ' Same normalization as the NSEFO branch; doing it before adding the segment
                ' changes nothing because the lookup only reads the rewritten column 2.
                strSeries = Split(Trim(strValidateFine(2)), "-")
                If Len(strSeries(2)) <> 4 Then
                    If Len(strSeries(2)) = 2 Then
                        strExpYr = Mid(Year(Now), 1, 2)
                        strSeries(2) = strExpYr & strSeries(2)
                        strValidateFine(2) = UCase(strSeries(0) & "-" & strSeries(1) & "-" & strSeries(2))
                    Else
                    End If
                End If
                objRejnm1.OMaddData(63001, "ncx_fo")
                If Mid(strValidateFine(0), 1, 3) = "FUT" Then
                    Strike_Price = -1
                ElseIf Mid(strValidateFine(0), 1, 3) = "OPT" Then
                    If UBound(strValidateFine) >= 3 Then Strike_Price = Val(strValidateFine(3)) * 100
                End If
                oRow = ncdexContractTable.Select("InstrumentName='" & Trim(strValidateFine(0)) & " ' AND Symbol='" & Trim(strValidateFine(1)) & "' AND ExpiryDate='" & Trim(strValidateFine(2)) & "' AND StrikePrice ='" & Trim(Strike_Price) & "' and OptionType='" & Trim(strValidateFine(4)) & "'")
                If oRow.Length > 0 Then
                    ' Reuses the row already selected rather than running the filter a second time
                    ' as the NSE and NSEFO branches do.
                    s_Token = oRow(0)("Token").ToString
                    objRejnm1.OMaddData(10100, Trim(s_Token))
                End If
                If UBound(strValidateFine) >= 5 Then objRejnm1.OMaddData(64185, strValidateFine(5))
                If UBound(strValidateFine) >= 6 Then objRejnm1.OMaddData(64042, strValidateFine(6))


            ElseIf strType = "MCX" Then
                objRejnm1.OMaddData(63001, "mcx_fo")
                If Mid(strValidateFine(0), 1, 3) = "FUT" Then
                    Strike_Price = -1
                ElseIf Mid(strValidateFine(0), 1, 3) = "OPT" Then
                    If UBound(strValidateFine) >= 3 Then Strike_Price = Val(strValidateFine(3)) * 100
                End If

                strSeries = Split(Trim(strValidateFine(2)), "-")
                If Len(strSeries(2)) <> 4 Then
                    If Len(strSeries(2)) = 2 Then
                        strExpYr = Mid(Year(Now), 1, 2)
                        strSeries(2) = strExpYr & strSeries(2)
                        strValidateFine(2) = UCase(strSeries(0) & "-" & strSeries(1) & "-" & strSeries(2))
                    Else
                    End If
                End If
                oRow = mcxContractTable.Select("InstrumentName='" & Trim(strValidateFine(0)) & " ' AND Symbol='" & Trim(strValidateFine(1)) & "' AND ExpiryDate='" & Trim(strValidateFine(2)) & "' AND StrikePrice ='" & Trim(Strike_Price) & "' and OptionType='" & Trim(strValidateFine(4)) & "'")
                If oRow.Length > 0 Then
                    s_Token = oRow(0)("Token").ToString
                    objRejnm1.OMaddData(10100, Trim(s_Token))
                End If
                If UBound(strValidateFine) >= 5 Then objRejnm1.OMaddData(64185, strValidateFine(5))
                If UBound(strValidateFine) >= 6 Then objRejnm1.OMaddData(64042, strValidateFine(6))
            ElseIf strType = "CDS" Then
                objRejnm1.OMaddData(63001, "cde_fo")
                If Mid(strValidateFine(0), 1, 3) = "FUT" Then
                    Strike_Price = -1
                ElseIf Mid(strValidateFine(0), 1, 3) = "OPT" Then
                    ' Currency options scale the strike by 10000000 instead of 100, e.g. "72.5"
                    ' becomes 725000000, to match how this table stores StrikePrice.
                    If UBound(strValidateFine) >= 3 Then Strike_Price = Val(strValidateFine(3)) * 10000000
                End If

                strSeries = Split(Trim(strValidateFine(2)), "-")
                If Len(strSeries(2)) <> 4 Then
                    If Len(strSeries(2)) = 2 Then
                        strExpYr = Mid(Year(Now), 1, 2)
                        strSeries(2) = strExpYr & strSeries(2)
                        strValidateFine(2) = UCase(strSeries(0) & "-" & strSeries(1) & "-" & strSeries(2))
                    Else
                    End If
                End If
                oRow = CDContractTable.Select("InstrumentName='" & Trim(strValidateFine(0)) & " ' AND Symbol='" & Trim(strValidateFine(1)) & "' AND ExpiryDate='" & Trim(strValidateFine(2)) & "' AND StrikePrice ='" & Trim(Strike_Price) & "' and OptionType='" & Trim(strValidateFine(4)) & "'")
                If oRow.Length > 0 Then
                    s_Token = oRow(0)("Token").ToString
                    objRejnm1.OMaddData(10100, Trim(s_Token))
                End If
                If UBound(strValidateFine) >= 5 Then objRejnm1.OMaddData(64185, strValidateFine(5))
                If UBound(strValidateFine) >= 6 Then objRejnm1.OMaddData(64042, strValidateFine(6))

            ElseIf strType = "NSEL" Then
                objRejnm1.OMaddData(63001, "nsel_sm")
                ' NSEL matches only instrument and symbol, yet still takes the margin values from
                ' columns 5 and 6 like the derivative layouts.
                oRow = NSELContractTable.Select("InstrumentName='" & Trim(strValidateFine(0)) & " ' AND Symbol='" & Trim(strValidateFine(1)) & "'")
                If oRow.Length > 0 Then
                    s_Token = oRow(0)("Token").ToString
                    objRejnm1.OMaddData(10100, Trim(s_Token))
                End If
                If UBound(strValidateFine) >= 5 Then objRejnm1.OMaddData(64185, strValidateFine(5))
                If UBound(strValidateFine) >= 6 Then objRejnm1.OMaddData(64042, strValidateFine(6))

            End If


            ' The failure text quotes column 1 whatever the segment, which is the series for NSE
            ' and the symbol for FO layouts.
            If s_Token = "" Then
                theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the contract file uploaded " & strValidateFine(1))
            Else
                ' User, date and progress fields are added only to lines that will be submitted.
                objRejnm1.OMaddData(64056, UserIdBroker)
                objRejnm1.OMaddData(54247, Trim(SourceUserId))
                objRejnm1.OMaddData(50100, getDateBOE(Now))
                ' Progress is "index,total" with a zero-based index, e.g. the third of ten lines
                ' sends "2,10".
                objRejnm1.OMaddData(32760, inti & "," & intmax1)
                ' Each line is queued separately with the shared callback and state objects, so
                ' replies arrive per line through modCallBack.CRqCb.
                Dim oProc As OMRequest = oNestNexusEngine.addRq(objRejnm1, oOMR, oRqState)
                objRejnm1 = Nothing
            End If


        Next
    End Function

    ''' <summary>
    ''' Same line-by-line pattern as ReqScripMargin, but it writes low/high bounds (63023, 63022)
    ''' and sends directly without a callback. Everything runs inside one Try.
    ''' </summary>
    Public Function ReqPriceRange(ByVal strType As String)
        Try

            Dim oOMR As New modCallBack.CRqCb
            Dim oRqState As New Object

            Dim strValidateFine() As String
            Dim s_Token As String
            Dim Strike_Price As Long
            Dim oRow As DataRow()
            Dim inti As Integer
            Dim dblstartupdation As Double
            Dim intmax1 As Integer

            intmax1 = theFileUploadForm.lstValidationFine.Items.Count
            dblstartupdation = theFileUploadForm.lstValidationFine.Items.Count
            For inti = 0 To intmax1 - 1
                ' Starts from an empty OMNM rather than a request template, so the message carries
                ' only the fields added below.
                Dim objRejnm1 As New OMNM
                Dim strFineLine As String
                strFineLine = theFileUploadForm.lstValidationFine.Items.Item(inti)
                Progress_Bar(dblstartupdation, inti + 1)
                strValidateFine = Split(strFineLine, "|")
                s_Token = ""
                If strType = "NSE" Then
                    If Trim(strValidateFine(0)) <> "" Then
                        ' GetToken gets segment, symbol and series with the derivative arguments
                        ' blank; an empty result is treated as no match.
                        s_Token = GetToken("NSE", Trim(strValidateFine(0)), Trim(strValidateFine(1)), "", "", 0, "", "", "", "", "", "")
                        If s_Token <> "" Then
                            objRejnm1.OMaddData(63001, "nse_cm")
                            objRejnm1.OMaddData(10100, s_Token)
                            objRejnm1.OMaddData(63023, strValidateFine(2))
                            objRejnm1.OMaddData(63022, strValidateFine(3))
                        Else
                            theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the nnf_Security file uploaded " & strValidateFine(0) & "," & strValidateFine(1))
                            ' Skips the send entirely for this line; later lines still run.
                            Continue For
                        End If

                    End If
                ElseIf strType = "BSE" Then
                    objRejnm1.OMaddData(63001, "bse_cm")
                    ' BSE codes are sent as given with no lookup, and columns 1 and 2 are the two
                    ' bounds.
                    objRejnm1.OMaddData(10100, Trim(strValidateFine(0)))
                    objRejnm1.OMaddData(63023, strValidateFine(1))
                    objRejnm1.OMaddData(63022, strValidateFine(2))

                ElseIf strType = "NSEFO" Then
                    If Mid(strValidateFine(0), 1, 3) = "FUT" Then
                        Strike_Price = -1
                    ElseIf Mid(strValidateFine(0), 1, 3) = "OPT" Then
                        ' No UBound guard here, so an option line must have column 3; the strike
                        ' scaling is the same times-100 rule used for margins.
                        Strike_Price = Val(strValidateFine(3)) * 100
                    End If
                    ' GetToken receives symbol, instrument, expiry, strike and option type;
                    ' columns 5 and 6 then hold the two bounds.
                    s_Token = GetToken("NSEFO", Trim(strValidateFine(1)), "", strValidateFine(0), strValidateFine(2), Strike_Price, strValidateFine(4), "", "", "", "", "")
                    If s_Token <> "" Then
                        objRejnm1.OMaddData(63001, "nse_fo")
                        objRejnm1.OMaddData(10100, Trim(s_Token))
                        objRejnm1.OMaddData(63023, strValidateFine(5))
                        objRejnm1.OMaddData(63022, strValidateFine(6))
                    Else
                        theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the contract file uploaded " & strValidateFine(1))
                        Continue For
                    End If
                End If


                objRejnm1.OMaddData(50100, getDateBOE(Now))
                objRejnm1.OMaddData(54247, Trim(SourceUserId))
                objRejnm1.OMaddData(32760, inti & "," & intmax1)
                ' Sent immediately on the trade-plant engine; unlike addRq there is no callback to
                ' track the reply.
                oTPlantEngine.sendMsg(objRejnm1)
                objRejnm1 = Nothing


            Next
        Catch ex As Exception
            ' Any exception, such as a short line, ends the loop here; lines already sent are not
            ' undone.
            MsgBox(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Builds one collateral request from all lines: each line can add up to three segment/token
    ''' pairs, and the whole set is sent in a single message.
    ''' </summary>
    Function ReqCollateralMaster()
        Try
            Dim oOMR As New modCallBack.CRqCb
            Dim oRqState As New Object
            Dim oRqMsg As OMRequest

            Dim oRow As DataRow()


            Dim strValidateFine() As String
            Dim s_Token As String
            Dim strFineLine As String
            Dim dblstartupdation As Double
            Dim intmax1 As Integer
            Dim inti As Integer
            Dim objRejnm111 As New OMNM

            ' Field 0 carries the request name, which is how this message is routed instead of
            ' through an OMRequest template.
            objRejnm111.OMaddData(0, Trim("rs_set_scrips_for_collateral_inclution"))

            ' With no item collection, a request carrying only its name is sent.
            If theFileUploadForm.lstValidationFine.Items Is Nothing Then
                oNestNexusEngine.sendMsg(objRejnm111)
                objRejnm111 = Nothing
            Else
                intmax1 = theFileUploadForm.lstValidationFine.Items.Count
                dblstartupdation = theFileUploadForm.lstValidationFine.Items.Count
                inti = 0
                While (inti <= intmax1 - 1)
                    strFineLine = theFileUploadForm.lstValidationFine.Items.Item(inti)
                    Progress_Bar(dblstartupdation, inti + 1)
                    strValidateFine = Split(strFineLine, "|")
                    ' Column 0 is an optional BSE code; Val returns 0 for blank or non-numeric
                    ' text, so such values add no BSE pair.
                    If Val(strValidateFine(0)) > 0 Then
                        objRejnm111.OMaddData(63001, "bse_cm")
                        objRejnm111.OMaddData(10100, Val(strValidateFine(0)))
                    End If

                    If Trim(strValidateFine(2)) <> "" Then
                        s_Token = ""

                        ' Columns 1 and 2 are NSE symbol and series; this lookup runs only when a
                        ' series is given, so a line needs at least three columns.
                        s_Token = GetToken("NSE", Trim(strValidateFine(1)), Trim(strValidateFine(2)), "", "", 0, "", "", "", "", "", "")
                        If s_Token <> "" Then
                            objRejnm111.OMaddData(63001, "nse_cm")
                            objRejnm111.OMaddData(10100, s_Token)
                        Else
                            theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the nnf_Security file uploaded " & strValidateFine(1) & "," & strValidateFine(2))
                            ' Jumps past the MCX-SX check for this line, but any BSE pair already
                            ' added stays in the shared message.
                            GoTo cont
                        End If
                    End If
                    ' MCX-SX symbol and series are read only when the line has exactly five
                    ' columns; longer lines skip this part.
                    If UBound(strValidateFine) = 4 Then
                        If Trim(strValidateFine(4)) <> "" Then
                            s_Token = ""
                            s_Token = GetToken("MCXSX-EQ", Trim(strValidateFine(3)), Trim(strValidateFine(4)), "", "", 0, "", "", "", "", "", "")
                            If s_Token <> "" Then
                                objRejnm111.OMaddData(63001, "mcx_cm")
                                objRejnm111.OMaddData(10100, s_Token)
                            Else
                                theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the MCX-SX-EQ_SCRIP file uploaded " & strValidateFine(3) & "," & strValidateFine(4))
                                GoTo cont
                            End If
                        End If
                    End If
cont:
                    inti = inti + 1
                End While
                ' After the loop inti equals the line count, so progress is sent as "n,n", e.g.
                ' "10,10".
                objRejnm111.OMaddData(32760, inti & "," & intmax1)
                oNestNexusEngine.sendMsg(objRejnm111)
                objRejnm111 = Nothing
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' ISIN-driven variant of the collateral request: each list line is an ISIN, and tokens for
    ''' BSE, NSE and MCX-SX are looked up per ISIN into one shared message.
    ''' </summary>
    Function ReqCollateralMasterISIN()
        Try
            Dim oOMR As New modCallBack.CRqCb
            Dim oRqState As New Object
            Dim oRqMsg As OMRequest

            Dim oRow As DataRow()

            Dim strValidateFine() As String
            Dim s_Token As String
            Dim s_Token_BSE As String
            Dim s_Token_MCXSX As String
            Dim strFineLine As String
            Dim dblstartupdation As Double
            Dim intmax1 As Integer
            Dim inti As Integer
            Dim objRejnm111 As New OMNM

            objRejnm111.OMaddData(0, Trim("rs_set_scrips_for_collateral_inclution"))

            If theFileUploadForm.lstValidationFine.Items Is Nothing Then
                oNestNexusEngine.sendMsg(objRejnm111)
                objRejnm111 = Nothing
            Else
                intmax1 = theFileUploadForm.lstValidationFine.Items.Count
                dblstartupdation = theFileUploadForm.lstValidationFine.Items.Count
                inti = 0
                While (inti <= intmax1 - 1)
                    Dim oRowISIN As DataRow()

                    ' All three tokens reset per ISIN so the failure test below reflects only this
                    ' line.
                    s_Token_BSE = ""
                    s_Token = ""
                    s_Token_MCXSX = ""
                    strFineLine = theFileUploadForm.lstValidationFine.Items.Item(inti)
                    ' The whole trimmed line is the ISIN; only the first matching master row is
                    ' used.
                    oRowISIN = ISINmasTable1.Select("ISIN='" & Trim(strFineLine) & "'")
                    Dim oRow1 As DataRow()
                    If oRowISIN.Length > 0 Then

                        ' The master row's own BSE code is preferred; the BSE table is consulted
                        ' only when it is blank.
                        If oRowISIN(0)("Scripcode").ToString <> "" Then
                            s_Token_BSE = oRowISIN(0)("Scripcode").ToString
                            objRejnm111.OMaddData(63001, "bse_cm")
                            objRejnm111.OMaddData(10100, s_Token_BSE)
                        Else
                            ' Scripcode is compared as text, so the three ranges hold for
                            ' six-digit codes, e.g. '512345' falls in the first range.
                            oRow1 = ISINBSETable.Select("ISIN='" & Trim(strFineLine) & "' and ((Scripcode>='500000' and Scripcode<'600000') or (Scripcode>='700000' and Scripcode<'800000') or Scripcode>='900000')")

                            If oRow1.Length > 0 Then
                                s_Token_BSE = oRow1(0)("Scripcode").ToString
                                objRejnm111.OMaddData(63001, "bse_cm")
                                objRejnm111.OMaddData(10100, s_Token_BSE)
                            End If
                        End If

                        If oRowISIN(0)("Token").ToString <> "" Then
                            s_Token = oRowISIN(0)("Token").ToString
                            objRejnm111.OMaddData(63001, "nse_cm")
                            objRejnm111.OMaddData(10100, s_Token)
                        Else

                            ' The NSE fallback takes the first active scrip for the ISIN outside
                            ' series BL and IL.
                            oRow1 = SecurityTable.Select("ISIN='" & Trim(strFineLine) & "' AND ActiveScrip='1' AND Series<>'BL' AND Series<>'IL'")

                            If oRow1.Length > 0 Then
                                s_Token = oRow1(0)("Token").ToString
                                objRejnm111.OMaddData(63001, "nse_cm")
                                objRejnm111.OMaddData(10100, s_Token)
                            End If
                        End If

                        ' MCX-SX has no fallback table; a blank master column means no MCX-SX
                        ' pair.
                        If oRowISIN(0)("Token_MCXSX_CM").ToString <> "" Then
                            s_Token_MCXSX = oRowISIN(0)("Token_MCXSX_CM").ToString
                            objRejnm111.OMaddData(63001, "mcx_cm")
                            objRejnm111.OMaddData(10100, s_Token_MCXSX)
                        End If

                    End If
                    ' The line is logged only when none of the three tokens was found, including
                    ' when the ISIN is missing from the master table; both branches advance the
                    ' index the same way.
                    If s_Token_BSE = "" And s_Token = "" And s_Token_MCXSX = "" Then
                        theFileUploadForm.lstUpdationFailure.Items.Add("ISIN code does not match for BSE and NSE" & " " & strFineLine)
                        inti = inti + 1
                    Else
                        inti = inti + 1
                    End If
                End While
                ' As in ReqCollateralMaster, the accumulated pairs go out once with progress "n,n"
                ' after all lines are processed.
                objRejnm111.OMaddData(32760, inti & "," & intmax1)
                oNestNexusEngine.sendMsg(objRejnm111)
                objRejnm111 = Nothing
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function
End Module
