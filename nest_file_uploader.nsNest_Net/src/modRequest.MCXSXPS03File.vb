' Uploads carry-forward position rows that have already passed validation, turning each
' comma-separated line in the form's validated list into a tagged request queued on
' oNestNexusEngine. All three routines follow one path: split the line, skip rows whose quantity
' fields 24 and 26 are both zero, find the contract in a contract table to get its token and lot
' size, then add account, quantity and value fields and call addRq. ReqmcxPS04File_cf searches
' mcxContractTable, while the two ReqmcxsxPS03 routines search mcxsxContractTable and differ in
' callback type, field tags and failure reporting. Option Strict Off lets the date strings in
' column 7 convert implicitly where Month and Year read them.
Option Strict Off
Option Explicit On
Imports com.prideren.omne.om
Partial Module modRequest

#Region "mcx cft positions file"

    ''' <summary>
    ''' Publishes carry-forward positions against mcxContractTable using a callback that expects no
    ''' response. Rows with no match in the contract table are dropped without any report.
    ''' </summary>
    Public Sub ReqmcxPS04File_cf()

        Try

            Dim callback As New CRqCbNoResponseNeeded
            Dim UserData As Object = New Object()
            Dim LineArray() As String
            Dim BuyTokenSymbol As Object
            Dim Strikeprice As Long
            Dim LineData As String
            Dim expirydate As String
            Dim totRowFiltered As Double
            Dim RowNum As Integer
            Dim TotRows As Integer
            Dim ContractRows() As DataRow
            Dim ExpiryDate1 As String
            Dim MonthYear As String
            Dim omReq As OMRequest
            Dim Month As String
            Dim lots As Long
            Dim Token As String

            ' Both counts come from the same list, and totRowFiltered is only used to scale the
            ' progress bar.
            TotRows = theFileUploadForm.lstValidationFine.Items.Count
            totRowFiltered = theFileUploadForm.lstValidationFine.Items.Count
            ' One request object is created for the whole upload, and each row builds its own
            ' message from it inside the loop.
            omReq = New OMRequest("om_upload_ps04_clntwise_publish_fu")
            For RowNum = 0 To TotRows - 1

                Dim omMsg = New OMNM(omReq.OMgetRqMsg)

                LineData = theFileUploadForm.lstValidationFine.Items(RowNum)

                ' The progress bar moves before the zero check, so skipped rows still advance it.
                Progress_Bar(totRowFiltered, RowNum + 1)
                LineArray = Split(LineData, ",")

                ' Val returns 0 for blank or non-numeric text, so a row whose fields 24 and 26 are
                ' both empty or zero is skipped.
                If Val(LineArray(24)) = 0 And Val(LineArray(26)) = 0 Then Continue For

                ' Strikeprice is a Long declared outside the loop, so a row starting with neither
                ' FUT nor OPT keeps the previous row's strike.
                If (Mid((LineArray(5)), 1, 3) = "FUT") Then
                    Strikeprice = -1

                    ' Futures get option type "XX" in column 9, although the futures query below
                    ' does not read it.
                    LineArray(9) = "XX"
                ElseIf (Mid((LineArray(5)), 1, 3) = "OPT") Then
                    ' Column 8 is scaled by 100 and rounded into a Long, e.g. 1250.5 gives 125050,
                    ' to match StrikePrice in the table.
                    Strikeprice = Val(LineArray(8)) * 100
                End If

                If Mid((Trim(LineArray(5))), 1, 3) = "FUT" Then
                    ' The expiry text converts implicitly to a date, and its abbreviated month
                    ' name is upper-cased for the Month column, e.g. JAN in an English culture.
                    Month = UCase(MonthName(Microsoft.VisualBasic.DateAndTime.Month(Trim(LineArray(7))), True))
                    ' Keeps the last two digits of the expiry year, e.g. 2024 gives "24".
                    MonthYear = Mid(Year(Trim(LineArray(7))), 3, 2)
                    ContractRows = mcxContractTable.Select("InstrumentName='" & Trim(LineArray(5)) & " ' AND Symbol='" & Trim(LineArray(6)) & "' AND Month='" & Trim(UCase(Month)) & "' AND Year ='" & Trim(MonthYear) & "'")
                Else
                    ' Expects an undashed expiry such as 25JAN2024 and rebuilds it as 25-JAN-2024
                    ' for the ExpiryDate column.
                    ExpiryDate1 = Mid((Trim(LineArray(7))), 1, 2) & "-" & Mid((Trim(LineArray(7))), 3, 3) & "-" & Mid((Trim(LineArray(7))), 6, 4)
                    ContractRows = mcxContractTable.Select("InstrumentName='" & Trim(LineArray(5)) & " ' AND Symbol='" & Trim(LineArray(6)) & "' AND ExpiryDate='" & Trim(ExpiryDate1) & "' AND StrikePrice ='" & Val(Strikeprice) & "' and OptionType='" & Trim(LineArray(9)) & "'")
                End If
                ' Only the first matching contract row is used, so duplicate table entries never
                ' cause more than one message.
                If ContractRows.Length > 0 Then
                    Token = ContractRows(0)("Token")
                    lots = ContractRows(0)("LotSize")

                    ' Rows marked P in column 3 are booked to the firm's own account. Any other
                    ' row uses the client code in column 4.
                    If Trim(LineArray(3)) = "P" Then
                        omMsg.OMaddData(20008, Trim(UserFirmID))
                        omMsg.OMaddData(64050, "account-" & Trim(UserFirmID))
                    Else
                        ' When the broker-postfix box is ticked, the client code gets "-" and
                        ' BrokerCode appended, e.g. ABC1 becomes ABC1-BROKERCODE.
                        If theFileUploadForm.chkPostFixBroker.Checked = True Then
                            omMsg.OMaddData(20008, Trim(UCase(LineArray(4))) & "-" & BrokerCode)
                        Else
                            omMsg.OMaddData(20008, Trim(UCase(LineArray(4))))
                        End If
                    End If

                    omMsg.OMaddData(20003, "64704")
                    omMsg.OMaddData(63001, "mcx_fo")
                    omMsg.OMaddData(10100, Trim(Token))
                    ' Quantity is contracts times lot size, and value also multiplies by the price
                    ' in column 28 times 100. For example, 3 lots of size 10 at 45.5 give 30 and
                    ' 136500.
                    If Val(LineArray(24)) <> 0 Then
                        omMsg.OMaddData(64770, Val(LineArray(24)) * lots)
                        omMsg.OMaddData(64772, Val((LineArray(24))) * lots * Val(LineArray(28)) * 100)
                    Else
                        omMsg.OMaddData(64770, "0")
                        omMsg.OMaddData(64772, "0")

                    End If
                    ' The field 26 side repeats the same calculation into its own pair of tags. A
                    ' zero side is sent as the string "0".
                    If Val(LineArray(26)) <> 0 Then
                        omMsg.OMaddData(64771, Val(LineArray(26)) * lots)
                        omMsg.OMaddData(64773, Val((LineArray(26))) * lots * Val(LineArray(28)) * 100)
                    Else
                        omMsg.OMaddData(64771, "0")
                        omMsg.OMaddData(64773, "0")
                    End If

                    omMsg.OMaddData(64030, Trim(theFileUploadForm.cmbProductCode.Text))
                    omMsg.OMaddData(54211, "cf pos")
                    omMsg.OMaddData(64056, UserIdBroker)
                    omMsg.OMaddData(54247, Trim(SourceUserId))
                    omMsg.OMaddData(50100, getDateBOE(Now))
                    omMsg.OMaddData(63059, "1")
                    ' Queues the message on the engine with the shared no-response callback and
                    ' the same empty UserData object for every row.
                    oNestNexusEngine.addRq(omMsg, callback, UserData)

                    omMsg = Nothing
                Else
                    omMsg = Nothing
                End If

            Next

        Catch ex As Exception
            ' Any exception ends the loop and shows its message. Rows already queued stay queued.
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Publishes positions against mcxsxContractTable with a response callback. It counts
    ''' zero-quantity rows for the log and lists unmatched rows on the form's failure list.
    ''' </summary>
    Public Sub ReqmcxsxPS03File()
        Try
            Dim callback As New CRqCb
            Dim UserData As Object = New Object()
            Dim LineArray() As String
            Dim BuyTokenSymbol As Object
            Dim Strikeprice As Long
            Dim LineData As String
            Dim expirydate As String
            Dim totRowFiltered As Double
            Dim RowNum As Integer
            Dim TotRows As Integer
            Dim ContractRows() As DataRow
            Dim expiry() As String
            Dim ExpiryDate1 As String
            ' This local Year shadows the DateAndTime.Year function, so the function is called by
            ' its full name below.
            Dim MonthYear As String, Year As String
            Dim omReq As OMRequest
            Dim Month As String
            Dim lots As Long
            Dim Token As String
            Dim Flag As Integer
            Dim pricelength As Integer
            Dim StrikeData As Long

            TotRows = theFileUploadForm.lstValidationFine.Items.Count
            totRowFiltered = theFileUploadForm.lstValidationFine.Items.Count
            omReq = New OMRequest("om_publish_cf_positions_fu")
            For RowNum = 0 To TotRows - 1

                Dim omMsg = New OMNM(omReq.OMgetRqMsg)


                LineData = theFileUploadForm.lstValidationFine.Items(RowNum)


                Progress_Bar(totRowFiltered, RowNum + 1)
                LineArray = Split(LineData, ",")

                ' Zero rows are counted instead of skipped silently, and the total is written to
                ' the log once after the loop.
                If Val(LineArray(24)) = 0 And Val(LineArray(26)) = 0 Then
                    Flag += 1

                Else

                    ' Normalises column 7 before the lookup. An undashed value such as 25JAN2024
                    ' becomes 25-JAN-2024. A dashed value with a two-digit year gains the current
                    ' century.
                    expiry = Split(Trim(LineArray(7)), "-")
                    If UBound(expiry) = 0 Then
                        LineArray(7) = Mid((Trim(LineArray(7))), 1, 2) & "-" & Mid((Trim(LineArray(7))), 3, 3) & "-" & Mid((Trim(LineArray(7))), 6, 4)
                    ElseIf Len(expiry(2)) <> 4 Then
                        If Len(expiry(2)) = 2 Then
                            ' Takes the first two digits of the current year, so 25-jan-24 becomes
                            ' 25-JAN-2024 during the 2000s.
                            Year = Mid((Microsoft.VisualBasic.DateAndTime.Year(Now)), 1, 2)
                            expiry(2) = Year & expiry(2)
                            LineArray(7) = UCase(expiry(0) & "-" & expiry(1) & "-" & expiry(2))
                        End If

                    End If

                    Dim pricefigure As Integer
                    pricefigure = 4
                    ' CDbl, unlike Val, throws on non-numeric text. The strike is scaled by 10^4
                    ' into a Long, e.g. 1234.5 gives 12345000.
                    If Mid((Trim(LineArray(5))), 1, 3) <> "FUT" Then Strikeprice = CDbl(LineArray(8)) * (10 ^ pricefigure)


                    If Mid((Trim(LineArray(5))), 1, 3) = "FUT" Then
                        Month = UCase(MonthName(Microsoft.VisualBasic.DateAndTime.Month(Trim(LineArray(7))), True))
                        Year = Mid(Microsoft.VisualBasic.DateAndTime.Year(Trim(LineArray(7))), 3, 2)

                        ' The futures lookup matches by month and two-digit year, not by exact
                        ' expiry date, so any futures contract in that month matches.
                        ContractRows = mcxsxContractTable.Select("InstrumentName='" & Trim(LineArray(5)) & " ' AND Symbol='" & Trim(LineArray(6)) & "' AND Month='" & Trim(UCase(Month)) & "' AND Year ='" & Trim(Year) & "'")
                    Else

                        ' Options match on the normalised expiry, the scaled strike and the option
                        ' type from column 9.
                        ContractRows = mcxsxContractTable.Select("InstrumentName='" & Trim(LineArray(5)) & " ' AND Symbol='" & Trim(LineArray(6)) & "' AND ExpiryDate='" & Trim(LineArray(7)) & "' AND StrikePrice ='" & Val(Strikeprice) & "' and OptionType='" & Trim(LineArray(9)) & "'")
                    End If

                    If ContractRows.Length > 0 Then
                        Token = ContractRows(0)("Token")
                        lots = ContractRows(0)("LotSize")

                        ' Unlike the PS04 routine, non-P rows also get the account-prefixed tag.
                        ' It is built from the same client code and the same optional broker
                        ' postfix.
                        If Trim(LineArray(3)) = "P" Then
                            omMsg.OMaddData(54001, Trim(UserFirmID))
                            omMsg.OMaddData(64050, "account-" & Trim(UserFirmID))
                        Else
                            If theFileUploadForm.chkPostFixBroker.Checked = True Then
                                omMsg.OMaddData(54001, Trim(UCase(LineArray(4))) & "-" & BrokerCode)
                            Else
                                omMsg.OMaddData(54001, Trim(UCase(LineArray(4))))
                            End If
                            If theFileUploadForm.chkPostFixBroker.Checked = True Then
                                omMsg.OMaddData(64050, "account-" & Trim(UCase(LineArray(4))) & "-" & BrokerCode)
                            Else
                                omMsg.OMaddData(64050, "account-" & Trim(UCase(LineArray(4))))
                            End If
                        End If

                        omMsg.OMaddData(63001, "mcx_sx")
                        omMsg.OMaddData(10100, Trim(Token))

                        ' Values here use 10^4 instead of 100. For example, 2 lots of size 100 at
                        ' 55.25 give quantity 200 and value 110500000.
                        If Val(LineArray(24)) <> 0 Then
                            omMsg.OMaddData(54041, Val(LineArray(24)) * lots)
                            omMsg.OMaddData(54043, Val((LineArray(24))) * lots * Val(LineArray(28)) * (10 ^ pricefigure))
                        Else
                            omMsg.OMaddData(54041, "0")
                            omMsg.OMaddData(54043, "0")

                        End If
                        If Val(LineArray(26)) <> 0 Then
                            omMsg.OMaddData(54042, Val(LineArray(26)) * lots)
                            omMsg.OMaddData(54044, Val((LineArray(26))) * lots * Val(LineArray(28)) * (10 ^ pricefigure))
                        Else
                            omMsg.OMaddData(54042, "0")
                            omMsg.OMaddData(54044, "0")
                        End If

                        omMsg.OMaddData(64030, Trim(theFileUploadForm.cmbProductCode.Text))
                        ' Marks these messages with "NP", while the two _cf routines send "cf
                        ' pos".
                        omMsg.OMaddData(54211, "NP")
                        omMsg.OMaddData(64056, UserIdBroker)
                        omMsg.OMaddData(54247, Trim(SourceUserId))

                        omMsg.OMaddData(50100, getDateBOE(Now))
                        omMsg.OMaddData(63059, "1")

                        ' Sends the zero-based row index and the total row count, e.g. "4,10" for
                        ' the fifth of ten rows. Skipped rows still count toward both numbers.
                        omMsg.OMaddData(32760, RowNum & "," & TotRows)
                        oNestNexusEngine.addRq(omMsg, callback, UserData)
                        omMsg = Nothing
                    Else

                        omMsg = Nothing
                        ' An unmatched row is written to the failure list as a message, the
                        ' original line and a separator. Nothing is queued for that row.
                        theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the MCXScrips.bcp file uploaded")
                        theFileUploadForm.lstUpdationFailure.Items.Add(theFileUploadForm.lstValidationFine.Items(RowNum))
                        theFileUploadForm.lstUpdationFailure.Items.Add("----------------------------------------------")
                    End If

                End If
            Next
            ' Logs only when at least one row had both quantities at zero.
            If Flag > 0 Then WriteLog("Buy and Sell Qty are ZERO in " & Flag & " rows", "")


        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Runs the same parsing and lookup as ReqmcxsxPS03File, with these differences. It uses a
    ''' no-response callback and writes quantities to the same tags as ReqmcxPS04File_cf.
    ''' Zero-quantity rows are skipped silently, and no failure list is kept.
    ''' </summary>
    Public Sub ReqmcxsxPS03File_cf()

        Try
            Dim callback As New CRqCbNoResponseNeeded
            Dim UserData As Object = New Object()
            Dim LineArray() As String
            Dim BuyTokenSymbol As Object
            Dim Strikeprice As Long
            Dim LineData As String
            Dim expirydate As String
            Dim totRowFiltered As Double
            Dim RowNum As Integer
            Dim TotRows As Integer
            Dim ContractRows() As DataRow
            Dim expiry() As String
            Dim ExpiryDate1 As String
            Dim MonthYear As String, Year As String
            Dim omReq As OMRequest
            Dim Month As String
            Dim lots As Long
            Dim Token As String
            Dim Flag As Integer
            Dim pricelength As Integer
            Dim StrikeData As Long

            TotRows = theFileUploadForm.lstValidationFine.Items.Count
            totRowFiltered = theFileUploadForm.lstValidationFine.Items.Count
            omReq = New OMRequest("om_publish_cf_positions_fu")
            For RowNum = 0 To TotRows - 1

                Dim omMsg = New OMNM(omReq.OMgetRqMsg)


                LineData = theFileUploadForm.lstValidationFine.Items(RowNum)


                Progress_Bar(totRowFiltered, RowNum + 1)
                LineArray = Split(LineData, ",")

                If Val(LineArray(24)) = 0 And Val(LineArray(26)) = 0 Then
                    ' Skips the row without counting it, so no zero-quantity total is logged for
                    ' this upload.
                    Continue For


                Else

                    ' Applies the same expiry normalisation as ReqmcxsxPS03File, so both routines
                    ' send the same date text for the same input.
                    expiry = Split(Trim(LineArray(7)), "-")
                    If UBound(expiry) = 0 Then
                        LineArray(7) = Mid((Trim(LineArray(7))), 1, 2) & "-" & Mid((Trim(LineArray(7))), 3, 3) & "-" & Mid((Trim(LineArray(7))), 6, 4)
                    ElseIf Len(expiry(2)) <> 4 Then
                        If Len(expiry(2)) = 2 Then
                            Year = Mid((Microsoft.VisualBasic.DateAndTime.Year(Now)), 1, 2)
                            expiry(2) = Year & expiry(2)
                            LineArray(7) = UCase(expiry(0) & "-" & expiry(1) & "-" & expiry(2))
                        End If

                    End If

                    Dim pricefigure As Integer
                    pricefigure = 4
                    ' For futures, Strikeprice keeps its earlier value, but the futures query
                    ' below does not use it.
                    If Mid((Trim(LineArray(5))), 1, 3) <> "FUT" Then Strikeprice = CDbl(LineArray(8)) * (10 ^ pricefigure)


                    If Mid((Trim(LineArray(5))), 1, 3) = "FUT" Then
                        Month = UCase(MonthName(Microsoft.VisualBasic.DateAndTime.Month(Trim(LineArray(7))), True))
                        Year = Mid(Microsoft.VisualBasic.DateAndTime.Year(Trim(LineArray(7))), 3, 2)

                        ContractRows = mcxsxContractTable.Select("InstrumentName='" & Trim(LineArray(5)) & " ' AND Symbol='" & Trim(LineArray(6)) & "' AND Month='" & Trim(UCase(Month)) & "' AND Year ='" & Trim(Year) & "'")
                    Else

                        ContractRows = mcxsxContractTable.Select("InstrumentName='" & Trim(LineArray(5)) & " ' AND Symbol='" & Trim(LineArray(6)) & "' AND ExpiryDate='" & Trim(LineArray(7)) & "' AND StrikePrice ='" & Val(Strikeprice) & "' and OptionType='" & Trim(LineArray(9)) & "'")
                    End If

                    If ContractRows.Length > 0 Then
                        Token = ContractRows(0)("Token")
                        lots = ContractRows(0)("LotSize")

                        If Trim(LineArray(3)) = "P" Then
                            omMsg.OMaddData(54001, Trim(UserFirmID))
                            omMsg.OMaddData(64050, "account-" & Trim(UserFirmID))
                        Else
                            If theFileUploadForm.chkPostFixBroker.Checked = True Then
                                omMsg.OMaddData(54001, Trim(UCase(LineArray(4))) & "-" & BrokerCode)
                            Else
                                omMsg.OMaddData(54001, Trim(UCase(LineArray(4))))
                            End If
                            If theFileUploadForm.chkPostFixBroker.Checked = True Then
                                omMsg.OMaddData(64050, "account-" & Trim(UCase(LineArray(4))) & "-" & BrokerCode)
                            Else
                                omMsg.OMaddData(64050, "account-" & Trim(UCase(LineArray(4))))
                            End If
                        End If

                        omMsg.OMaddData(63001, "mcx_sx")
                        omMsg.OMaddData(10100, Trim(Token))

                        ' The same 10^4 scale as ReqmcxsxPS03File applies here, with the results
                        ' written to the carry-forward quantity and value tags.
                        If Val(LineArray(24)) <> 0 Then
                            omMsg.OMaddData(64770, Val(LineArray(24)) * lots)
                            omMsg.OMaddData(64772, Val((LineArray(24))) * lots * Val(LineArray(28)) * (10 ^ pricefigure))
                        Else
                            omMsg.OMaddData(64770, "0")
                            omMsg.OMaddData(64772, "0")

                        End If
                        If Val(LineArray(26)) <> 0 Then
                            omMsg.OMaddData(64771, Val(LineArray(26)) * lots)
                            omMsg.OMaddData(64773, Val((LineArray(26))) * lots * Val(LineArray(28)) * (10 ^ pricefigure))
                        Else
                            omMsg.OMaddData(64771, "0")
                            omMsg.OMaddData(64773, "0")
                        End If

                        omMsg.OMaddData(64030, Trim(theFileUploadForm.cmbProductCode.Text))
                        omMsg.OMaddData(54211, "cf pos")
                        omMsg.OMaddData(64056, UserIdBroker)
                        omMsg.OMaddData(54247, Trim(SourceUserId))

                        omMsg.OMaddData(50100, getDateBOE(Now))
                        omMsg.OMaddData(63059, "1")

                        ' No row index or count is added before queuing, unlike in
                        ' ReqmcxsxPS03File.
                        oNestNexusEngine.addRq(omMsg, callback, UserData)
                        omMsg = Nothing
                    Else

                        ' Unmatched contracts are dropped without any entry on the failure list.
                        omMsg = Nothing
                    End If

                End If
            Next


        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
#End Region

End Module
