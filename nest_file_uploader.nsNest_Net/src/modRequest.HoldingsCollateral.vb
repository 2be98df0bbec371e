' Turns each validated, pipe-delimited upload line into one "om_add_holdings_fu" message and
' submits it through oNestNexusEngine, one message per line. ReqHoldingsCollateral reads lines
' from the form's lstValidationFine list, resolves NSE tokens from SecurityTable and always sends
' "CNC" and "MIS". ReqHoldingsCollateral1 reads ArrValidationFine, resolves NSE and MCXSX-EQ
' tokens through GetToken, and lets columns 16 and 17 override those defaults. Both share the
' module-level BrokerCode, SourceUserId, UserIdBroker, HaircutDS/HaircutTable and Progress_Bar,
' and both stop at the first line that throws.
Imports com.prideren.omne

Partial Module modRequest

    ''' <summary>
    ''' Every addRq call in the loop gets the same cRqCb callback object and the same uniqueID
    ''' object.
    ''' </summary>
    Public Sub ReqHoldingsCollateral()
        ' Add Holdings with Collateral Qty Starts
        Dim cRqCb As New modCallBack.CRqCb
        Dim uniqueID As New System.Object()
        Dim UploaHoldCollaData() As String
        Dim count As Integer
        Dim FileRecord As String

        Try

            ' count and total hold the same value; total is a Double only because Progress_Bar
            ' takes it that way.
            count = theFileUploadForm.lstValidationFine.Items.Count
            Dim total As Double
            Dim i As Integer

            total = theFileUploadForm.lstValidationFine.Items.Count
            Dim token As String
            Dim hairCut As Double
            Dim ResultRecord() As DataRow
            Dim oRq As New om.OMRequest("om_add_holdings_fu")

            For i = 0 To count - 1
                ' DoEvents lets the progress bar repaint during a long upload, but it also lets
                ' other form events run partway through the loop.
                System.Windows.Forms.Application.DoEvents()
                ' token and hairCut are cleared per line so a token found for one row never steers
                ' the haircut lookup of the next.
                token = ""
                hairCut = 0.0
                Call Progress_Bar(total, i + 1)
                FileRecord = theFileUploadForm.lstValidationFine.Items(i)
                ' Columns 0 to 6 are indexed with no bounds check, so a line with fewer than seven
                ' fields throws and ends the whole remaining upload in the Catch.
                UploaHoldCollaData = Split(FileRecord, "|")
                Dim oNM = New om.OMNM(oRq.OMgetRqMsg)

                ' The account is trimmed and upper-cased, so " ab1 " becomes "AB1", or "AB1-"
                ' followed by BrokerCode when the postfix box is ticked.
                If theFileUploadForm.chkPostFixBroker.Checked = True Then
                    oNM.OMaddData(54001, Trim(UCase((UploaHoldCollaData(0)))) & "-" & BrokerCode)
                Else
                    oNM.OMaddData(54001, Trim(UCase(UploaHoldCollaData(0))))
                End If

                ' Val gives 0 for blank or non-numeric text, so the BSE pair is skipped then; a
                ' line with both a BSE code and an NSE symbol carries both 63001/10100 pairs, BSE
                ' first.
                If Val(UploaHoldCollaData(1)) > 0 Then
                    oNM.OMaddData(63001, "bse_cm")
                    oNM.OMaddData(10100, Val(UploaHoldCollaData(1)))
                End If

                If (Trim(UploaHoldCollaData(2)) <> "") Then

                    ' Single quotes are doubled so symbols such as "A'B" stay valid inside the
                    ' DataTable.Select filter; the same Select runs again below to read the Token.
                    ResultRecord = SecurityTable.Select("Symbol='" & Replace(Trim(UploaHoldCollaData(2)), "'", "''") & "' AND Series='" & Replace(Trim(UploaHoldCollaData(3)), "'", "''") & "'")
                    If ResultRecord.Length > 0 Then
                        token = SecurityTable.Select("Symbol='" & Replace(Trim(UploaHoldCollaData(2)), "'", "''") & "' AND Series='" & Replace(Trim(UploaHoldCollaData(3)), "'", "''") & "'")(0).Item("Token").ToString
                        oNM.OMaddData(63001, "nse_cm")
                        oNM.OMaddData(10100, token)
                    End If
                End If

                ' Quantity is floored, so "12.9" is sent as 12.
                oNM.OMaddData(64044, Math.Floor(Val(UploaHoldCollaData(4))))
                ' Tag 64172 is only added when column 5 equals 1. A positive column 8 is used as
                ' is. Otherwise HaircutTable is searched: by Scripcode when no NSE token was
                ' found, else by Token. If no row matches, "1" is sent. When HaircutDS is Nothing,
                ' no 64172 is sent at all.
                If (Val(UploaHoldCollaData(5)) = 1) Then
                    If UBound(UploaHoldCollaData, 1) >= 8 AndAlso Val(UploaHoldCollaData(8)) > 0 Then
                        oNM.OMaddData(64172, Val(UploaHoldCollaData(8)))
                    Else
                        If Not HaircutDS Is Nothing Then
                            If token Is Nothing Or token = "" Then
                                ResultRecord = HaircutTable.Select("Scripcode='" & Val(UploaHoldCollaData(1)) & "'")
                            Else
                                ResultRecord = HaircutTable.Select("Token='" & token & "'")
                            End If
                            If ResultRecord.Length > 0 Then
                                ' The haircut is taken from the second column of the first
                                ' matching row.
                                hairCut = Val(ResultRecord(0)(1))
                                oNM.OMaddData(64172, hairCut)
                            Else
                                oNM.OMaddData(64172, "1")
                            End If
                        End If
                    End If

                End If
                oNM.OMaddData(64170, Val(UploaHoldCollaData(5)))
                oNM.OMaddData(64171, Val(UploaHoldCollaData(6)))

                ' Columns 7, 9 and 10 are sent whenever present, even blank, in which case
                ' Floor(Val("")) gives 0; columns 11 to 13 also have to be non-blank.
                If UBound(UploaHoldCollaData, 1) >= 7 Then oNM.OMaddData(64297, Math.Floor(Val(UploaHoldCollaData(7))))
                If UBound(UploaHoldCollaData, 1) >= 9 Then oNM.OMaddData(64301, Math.Floor(Val(UploaHoldCollaData(9))))
                If UBound(UploaHoldCollaData, 1) >= 10 Then oNM.OMaddData(64300, Math.Floor(Val(UploaHoldCollaData(10))))
                ' Column 11 is scaled by 100, so "2.5" is sent as 250.
                If (UBound(UploaHoldCollaData, 1) >= 11 AndAlso Trim(UploaHoldCollaData(11)) <> "") Then oNM.OMaddData(59351, Val(UploaHoldCollaData(11)) * 100)
                If (UBound(UploaHoldCollaData, 1) >= 12 AndAlso Trim(UploaHoldCollaData(12)) <> "") Then oNM.OMaddData(64461, Math.Floor(Val(UploaHoldCollaData(12))))
                If (UBound(UploaHoldCollaData, 1) >= 13 AndAlso Trim(UploaHoldCollaData(13)) <> "") Then oNM.OMaddData(64462, Math.Floor(Val(UploaHoldCollaData(13))))

                oNM.OMaddData(64182, "MIS")
                oNM.OMaddData(64030, "CNC")

                oNM.OMaddData(64056, UserIdBroker)

                oNM.OMaddData(54247, Trim(SourceUserId))
                ' Carries the zero-based line index and the total, so the third of ten lines sends
                ' "2,10".
                oNM.OMaddData(32760, i & "," & count)

                Dim oOmneRq As om.OMRequest = oNestNexusEngine.addRq(oNM, cRqCb, uniqueID)

                oNM.OMreset()
                UploaHoldCollaData = Nothing
                ResultRecord = Nothing
                oNM = Nothing
                oOmneRq = Nothing
            Next
            oRq = Nothing
        Catch excep As Exception
            ' The message includes the text of the line that failed; lines before it have already
            ' been submitted.
            MsgBox(excep.Message & FileRecord)
        End Try

        ' Add Holdings with Collateral Qty Ends

    End Sub

    ''' <summary>
    ''' Sends the same message as ReqHoldingsCollateral, but each line is sent through
    ''' addRqDontStore with a CRqCbDontStore callback, and the engine's requests are cleared after
    ''' every line.
    ''' </summary>
    Public Sub ReqHoldingsCollateral1()
        ' Add Holdings with Collateral Qty Starts

        Dim UploaHoldCollaData() As String
        Dim count As Integer
        Dim FileRecord As String

        Try
            Dim cRqCb As New modCallBack.CRqCbDontStore
            Dim uniqueID As New System.Object()

            count = ArrValidationFine.Count
            Dim total As Double
            Dim i As Integer

            total = ArrValidationFine.Count
            Dim ismaintoken As String
            Dim fotoken As String
            Dim hairCut As Double
            Dim ResultRecord() As DataRow
            Dim oRq As om.OMRequest
            Dim oNM As om.OMNM


            For i = 0 To count - 1
                System.Windows.Forms.Application.DoEvents()
                Call Progress_Bar(total, i + 1)
                fotoken = ""
                ismaintoken = ""
                hairCut = 0.0
                FileRecord = ArrValidationFine.Item(i)
                UploaHoldCollaData = Split(FileRecord, "|")
                ' A fresh OMNM is built per line, with the request name placed under tag 0 instead
                ' of being taken from an OMRequest.
                oNM = New om.OMNM
                oNM.OMaddData(0, "om_add_holdings_fu")

                If theFileUploadForm.chkPostFixBroker.Checked = True Then
                    oNM.OMaddData(54001, Trim(UCase((UploaHoldCollaData(0)))) & "-" & BrokerCode)
                Else
                    oNM.OMaddData(54001, Trim(UCase(UploaHoldCollaData(0))))
                End If

                If Val(UploaHoldCollaData(1)) > 0 Then
                    oNM.OMaddData(63001, "bse_cm")
                    oNM.OMaddData(10100, Val(UploaHoldCollaData(1)))
                End If

                If (Trim(UploaHoldCollaData(2)) <> "") Then

                    ' GetToken returns an empty string when the NSE symbol/series pair is not
                    ' found, and then no NSE pair is added.
                    fotoken = GetToken("NSE", Trim(UploaHoldCollaData(2)), Trim(UploaHoldCollaData(3)), "", "", 0, "", "", "", "", "", "")
                    If fotoken <> "" Then
                        oNM.OMaddData(63001, "nse_cm")
                        oNM.OMaddData(10100, fotoken)
                    End If
                End If

                ' When column 14 is non-blank, column 15 is read as its series, so such a line has
                ' to have at least 16 fields. An MCX pair is added after any BSE and NSE pairs.
                If UBound(UploaHoldCollaData, 1) >= 14 Then
                    If (Trim(UploaHoldCollaData(14)) <> "") Then
                        ismaintoken = GetToken("MCXSX-EQ", Trim(UploaHoldCollaData(14)), Trim(UploaHoldCollaData(15)), "", "", 0, "", "", "", "", "", "")
                        If ismaintoken <> "" Then
                            oNM.OMaddData(63001, "mcx_cm")
                            oNM.OMaddData(10100, ismaintoken)
                        End If
                    End If
                End If

                oNM.OMaddData(64044, Math.Floor(Val(UploaHoldCollaData(4))))

                If (Val(UploaHoldCollaData(5)) = 1) Then
                    If UBound(UploaHoldCollaData, 1) >= 8 AndAlso Val(UploaHoldCollaData(8)) > 0 Then
                        oNM.OMaddData(64172, Val(UploaHoldCollaData(8)))
                    Else
                        If Not HaircutDS Is Nothing Then
                            ' Lookup order is by Scripcode when column 1 is non-blank and no NSE
                            ' token was found, else by NSE Token, else by MCXToken. A non-numeric
                            ' column 1 such as "abc" searches Scripcode='0'.
                            If (Trim(UploaHoldCollaData(1)) <> "") And (fotoken Is Nothing Or fotoken = "") Then
                                ResultRecord = HaircutTable.Select("Scripcode='" & Val(UploaHoldCollaData(1)) & "'")
                            Else
                                If (fotoken <> "") Then
                                    ResultRecord = HaircutTable.Select("Token='" & fotoken & "'")
                                Else
                                    If (ismaintoken <> "") Then
                                        ResultRecord = HaircutTable.Select("MCXToken='" & ismaintoken & "'")
                                    End If
                                End If

                            End If
                            ' ResultRecord is Nothing when no key applied (it is cleared at the
                            ' end of every line), and that case falls through to the default "1".
                            If ResultRecord IsNot Nothing AndAlso ResultRecord.Length > 0 Then
                                hairCut = Val(ResultRecord(0)(1))
                                oNM.OMaddData(64172, hairCut)
                            Else
                                oNM.OMaddData(64172, "1")
                            End If
                        End If
                    End If

                End If
                oNM.OMaddData(64170, Val(UploaHoldCollaData(5)))
                oNM.OMaddData(64171, Val(UploaHoldCollaData(6)))

                ' Unlike the first routine, blank columns 7, 9 and 10 are skipped rather than sent
                ' as 0.
                If UBound(UploaHoldCollaData, 1) >= 7 Then
                    If (UploaHoldCollaData(7)) <> "" Then
                        oNM.OMaddData(64297, Math.Floor(Val(UploaHoldCollaData(7))))
                    End If
                End If

                If UBound(UploaHoldCollaData, 1) >= 9 Then
                    If (UploaHoldCollaData(9)) <> "" Then
                        oNM.OMaddData(64301, Math.Floor(Val(UploaHoldCollaData(9))))
                    End If
                End If

                If UBound(UploaHoldCollaData, 1) >= 10 Then
                    If (UploaHoldCollaData(10)) <> "" Then
                        oNM.OMaddData(64300, Math.Floor(Val(UploaHoldCollaData(10))))
                    End If
                End If
                If (UBound(UploaHoldCollaData, 1) >= 11 AndAlso Trim(UploaHoldCollaData(11)) <> "") Then oNM.OMaddData(59351, Val(UploaHoldCollaData(11)) * 100)
                If (UBound(UploaHoldCollaData, 1) >= 12 AndAlso Trim(UploaHoldCollaData(12)) <> "") Then oNM.OMaddData(64461, Math.Floor(Val(UploaHoldCollaData(12))))
                If (UBound(UploaHoldCollaData, 1) >= 13 AndAlso Trim(UploaHoldCollaData(13)) <> "") Then oNM.OMaddData(64462, Math.Floor(Val(UploaHoldCollaData(13))))

                ' Columns 16 and 17 are sent untrimmed and replace the "CNC" and "MIS" defaults.
                If (UBound(UploaHoldCollaData, 1) >= 16 AndAlso Trim(UploaHoldCollaData(16)) <> "") Then
                    oNM.OMaddData(64030, UploaHoldCollaData(16))
                Else
                    oNM.OMaddData(64030, "CNC")
                End If

                If (UBound(UploaHoldCollaData, 1) >= 17 AndAlso Trim(UploaHoldCollaData(17)) <> "") Then
                    oNM.OMaddData(64182, UploaHoldCollaData(17))
                Else
                    oNM.OMaddData(64182, "MIS")
                End If

                oNM.OMaddData(54247, Trim(SourceUserId))
                oNM.OMaddData(64056, UserIdBroker)
                oRq = oNestNexusEngine.addRqDontStore(oNM, cRqCb, uniqueID)
                oNM.OMreset()
                UploaHoldCollaData = Nothing
                ResultRecord = Nothing
                oRq = Nothing
                ' Requests are cleared right after each line is submitted.
                oNestNexusEngine.removeAllRqs()
            Next
            oNM = Nothing

            ' The log entry is only written when every line went through without an exception.
            WriteLog("Holdings With Collateral Qty - File Uploaded.", "")
        Catch excep As Exception
            MsgBox(excep.Message)
        End Try
    End Sub

End Module
