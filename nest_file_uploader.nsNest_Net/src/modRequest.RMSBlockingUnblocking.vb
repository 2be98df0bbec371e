' Turns each validated upload row into a block or unblock request and sends it to the engine. Each
' row is split on "|", with the 15th column choosing add or delete. The first non-empty target
' column sets who is blocked, and the segment, symbol, series, option type, strike and expiry
' columns narrow what is blocked. Rows whose symbol and series are not found are written to the
' failure list and skipped. The rest are queued through oNestNexusEngine.addRq with one shared
' callback object and context.
Imports System.Data.OleDb
Imports com.prideren.omne.om

Partial Module modRequest

    ''' <summary>
    ''' Declared without a return type, so it returns Object, and since no value is ever assigned,
    ''' callers always get Nothing.
    ''' </summary>
    Public Function ReqRMSBlockingUnBlocking()
        Try
            Dim theRqCb As New modCallBack.CRqCbBlock
            Dim oContext As New Object
            Dim flag As String = False

            Dim theRqOMRequest As OMRequest
            Dim theRequestText As String = ""
            Dim intRecordCount As Integer
            Dim intLoop As Integer
            Dim dblIntRecordCount As Double
            Dim dblCntr As Long
            '-----------------------------------
            Dim strText As String
            Dim strToken() As String
            Dim strExprDt As String
            Dim rows() As DataRow
            Dim arrDateParts() As String
            Dim sYear2 As String
            Dim expYear As String
            Dim expDate As String

            '-----------------------------------
            intRecordCount = theFileUploadForm.lstValidationFine.Items.Count
            dblIntRecordCount = theFileUploadForm.lstValidationFine.Items.Count
            dblCntr = 0
            For intLoop = 0 To intRecordCount - 1
                strText = theFileUploadForm.lstValidationFine.Items(intLoop)
                ' Progress is reported 1-based, so the last row reports the full count.
                Progress_Bar(dblIntRecordCount, intLoop + 1)
                strToken = Split(strText, "|")

                ' Column 14 picks the request. If it is neither "Y" nor "N", theRequestText keeps
                ' the name set by the previous row.
                If Trim(strToken(14)) = "Y" Then
                    theRequestText = "om_add_block_fu"

                ElseIf Trim(strToken(14)) = "N" Then
                    theRequestText = "om_delete_block_fu"

                End If

                flag = False

                theRqOMRequest = New OMRequest(theRequestText)

                Dim theNM As OMNM = New OMNM(theRqOMRequest.OMgetRqMsg())

                ' Only the first non-empty column among 0, 1, 2, 3, 4 and 15, checked in that
                ' order, becomes the target. "ALL" in column 0 adds no target field at all.
                If Trim(strToken(0)) <> "" Then

                    If Trim(strToken(0)) = "ALL" Then

                    Else
                        theNM.OMaddData(64056, Trim(strToken(0)))
                        flag = True
                    End If
                ElseIf Trim(strToken(1)) <> "" Then
                    ' With the broker postfix box ticked, the value is upper-cased and suffixed,
                    ' so "abc" becomes "ABC-" followed by BrokerCode. Column 3 is suffixed but not
                    ' upper-cased.
                    If theFileUploadForm.chkPostFixBroker.Checked Then
                        theNM.OMaddData(64053, Trim(UCase(strToken(1))) + "-" + BrokerCode)
                    Else
                        theNM.OMaddData(64053, Trim(UCase(strToken(1))))
                    End If
                ElseIf Trim(strToken(2)) <> "" Then
                    If theFileUploadForm.chkPostFixBroker.Checked Then
                        theNM.OMaddData(31003, Trim(UCase(strToken(2))) + "-" + BrokerCode)
                    Else
                        theNM.OMaddData(31003, Trim(UCase(strToken(2))))
                    End If
                ElseIf Trim(strToken(3)) <> "" Then
                    If theFileUploadForm.chkPostFixBroker.Checked Then
                        theNM.OMaddData(64052, Trim(strToken(3)) + "-" + BrokerCode)
                    Else
                        theNM.OMaddData(64052, Trim(strToken(3)))
                    End If
                ElseIf Trim(strToken(4)) <> "" Then
                    ' "ALL-WITHOUT-PRO" is sent as the fixed value "C" in field 54056 instead of a
                    ' named value in 54001.
                    If Trim(strToken(4)) = "ALL-WITHOUT-PRO" Then
                        theNM.OMaddData(54056, "C")
                    Else
                        If theFileUploadForm.chkPostFixBroker.Checked Then
                            theNM.OMaddData(54001, Trim(UCase(strToken(4))) + "-" + BrokerCode)
                        Else
                            theNM.OMaddData(54001, Trim(UCase(strToken(4))))
                        End If
                    End If

                ElseIf Trim(strToken(15)) <> "" Then
                    If theFileUploadForm.chkPostFixBroker.Checked Then
                        theNM.OMaddData(13034, Trim(UCase(strToken(15))) + "-" + BrokerCode)
                    Else
                        theNM.OMaddData(13034, Trim(UCase(strToken(15))))
                    End If
                End If

                '--------------------------------------------
                If Trim(strToken(5)) <> "" Then
                    theNM.OMaddData(12003, Trim(strToken(5)))

                End If

                If Trim(strToken(6)) <> "" Then
                    theNM.OMaddData(64030, Trim(strToken(6)))

                End If

                If Trim(strToken(7)) <> "" Then
                    theNM.OMaddData(64253, Trim(strToken(7)))

                End If
                ' A segment of "ALL" sends no segment field, and it matches none of the segment
                ' branches below.
                If Trim(strToken(8)) <> "" And Trim(strToken(8)) <> "ALL" Then
                    theNM.OMaddData(63001, Trim(strToken(8)))
                End If

                'nse_cm,mcx_cm, nse_fo,bse_fo, ncx_fo
                If Trim(strToken(8)) = "nse_cm" Or Trim(strToken(8)) = "mcx_cm" Then
                    ' When both symbol and series are given, the pair must exist as an active
                    ' scrip in the segment's security table. nse_cm requires ActiveScrip '1' and
                    ' mcx_cm requires 'N'.
                    If Trim(strToken(9)) <> "" And Trim(strToken(10)) <> "" Then


                        If Trim(strToken(8)) = "nse_cm" Then
                            ' Single quotes are doubled so that a quote in a symbol or series
                            ' stays inside the DataTable filter literal.
                            rows = SecurityTable.Select("Symbol='" & Replace(Trim(strToken(9)), "'", "''") & "' AND Series='" & Replace(Trim(strToken(10)), "'", "''") & "' AND ActiveScrip='1'")

                        End If
                        If Trim(strToken(8)) = "mcx_cm" Then
                            rows = SecurityTable_MCXSX_CM.Select("Symbol='" & Replace(Trim(strToken(9)), "'", "''") & "' AND Series='" & Replace(Trim(strToken(10)), "'", "''") & "' AND ActiveScrip='N'")

                        End If

                        If rows.Length > 0 Then
                            ' For example, symbol "ABC" and series "EQ" are sent as the single
                            ' value "ABC-EQ".
                            theNM.OMaddData(63100, Trim(strToken(9)) & "-" & Trim(strToken(10)))
                        Else

                            ' The row number is 1-based. Continue For skips the rest of the row,
                            ' so no request is queued for it.
                            theFileUploadForm.lstUpdationFailure.Items.Add("Invalid SYMBOL SERIES : " & strToken(9) & ", " & strToken(10) & ", Row no. " & (intLoop + 1) & ", " & strText)
                            Continue For
                        End If


                    ElseIf Trim(strToken(9)) <> "" And Trim(strToken(10)) = "" Then
                        theNM.OMaddData(3, Trim(strToken(9)))
                    ElseIf Trim(strToken(9)) = "" And Trim(strToken(10)) <> "" Then
                        theNM.OMaddData(10610, Trim(strToken(10)))
                    End If
                ElseIf Trim(strToken(8)) = "bse_cm" Then
                    If Trim(strToken(9)) <> "" Then
                        theNM.OMaddData(10100, Trim(strToken(9)))
                    End If
                    If Trim(strToken(10)) <> "" Then
                        theNM.OMaddData(10610, Trim(strToken(10)))
                    End If
                ElseIf Trim(strToken(8)) = "nsel_sm" Then
                    If Trim(strToken(9)) <> "" Then
                        theNM.OMaddData(3, Trim(strToken(9)))
                    End If
                    If Trim(strToken(10)) <> "" Then
                        theNM.OMaddData(10106, Trim(strToken(10)))
                    End If
                ElseIf Trim(strToken(8)) = "icx_fo" Then
                    If Trim(strToken(13)) <> "" Then
                        ' The year is cut to two digits. "2024" gives Mid from position 3, that is
                        ' "24", while a two-digit year such as "24" is kept as it is.
                        arrDateParts = Split(Trim(strToken(13)), "/")
                        If Len(arrDateParts(2)) <> 4 AndAlso Len(arrDateParts(2)) = 2 Then
                            sYear2 = arrDateParts(2)
                        Else
                            sYear2 = Mid(arrDateParts(2), 3, 2)
                        End If
                    End If
                    ' The combined contract name is sent only when symbol, series, option type,
                    ' strike and expiry are all present. Otherwise each present column is sent as
                    ' its own field.
                    If Trim(strToken(9)) <> "" And Trim(strToken(10)) <> "" And Trim(strToken(11)) <> "" And Trim(strToken(12)) <> "" And Trim(strToken(13)) <> "" Then
                        ' This reuses arrDateParts from the split above. For example, symbol "GOLD" with
                        ' date "05/03/2024" gives "GOLD05MAR24". Column 9 is not trimmed before it
                        ' is joined.
                        expDate = strToken(9) & arrDateParts(0) & UCase(MonthName(arrDateParts(1), True)) & sYear2
                        theNM.OMaddData(63100, Trim(expDate))
                    Else
                        If Trim(strToken(9)) <> "" Then
                            theNM.OMaddData(3, Trim(strToken(9)))
                        End If
                        If Trim(strToken(10)) <> "" Then
                            theNM.OMaddData(10106, Trim(strToken(10)))
                        End If
                        If Trim(strToken(11)) <> "" Then
                            theNM.OMaddData(63006, Trim(strToken(11)))
                        End If
                        If Trim(strToken(12)) <> "" Then
                            ' The strike is scaled by 100 for this segment, so "1500.5" is sent as
                            ' 150050.
                            theNM.OMaddData(66, CDbl(Trim(strToken(12))) * 100)
                        End If
                        If Trim(strToken(13)) <> "" Then
                            arrDateParts = Split(Trim(strToken(13)), "/")
                            Try
                                ' Column 13 is read as day/month/year, with the year in arrDateParts(2) and
                                ' the day in arrDateParts(0).
                                strExprDt = New Date(CInt(arrDateParts(2)), CInt(twoDigit(arrDateParts(1))), CInt(twoDigit(arrDateParts(0))))
                            Catch ex As Exception
                                ' On a bad date the message is shown and processing goes on, and
                                ' the expiry below is then computed from whatever strExprDt
                                ' already holds.
                                MsgBox(ex.Message)
                            End Try
                            ' The expiry value is getDateBOE of the date plus 86399, converted to
                            ' text.
                            theNM.OMaddData(46002, CStr(getDateBOE(CDate(Trim(strExprDt))) + 86399))
                        End If
                    End If
                ElseIf Trim(strToken(8)) = "nse_fo" Or Trim(strToken(8)) = "ncx_fo" Or Trim(strToken(8)) = "mcx_fo" Or Trim(strToken(8)) = "cde_fo" Or Trim(strToken(8)) = "mcx_sx" Or Trim(strToken(8)) = "bse_fo" Or Trim(strToken(8)) = "mcx_cmfo" Or Trim(strToken(8)) = "bcs_fo" Or Trim(strToken(8)) = "bse_com" Or Trim(strToken(8)) = "nse_com" Or Trim(strToken(8)) = "binx_fo" Then
                    If Trim(strToken(9)) <> "" Then
                        theNM.OMaddData(3, Trim(strToken(9)))

                    End If
                    If Trim(strToken(10)) <> "" Then
                        theNM.OMaddData(10106, Trim(strToken(10)))

                    End If

                    If Trim(strToken(11)) <> "" Then
                        theNM.OMaddData(63006, Trim(strToken(11)))

                    End If
                    ' The strike multiplier depends on the segment. mcx_sx and bcs_fo use 10000,
                    ' cde_fo uses 10000000 (so "2.5" becomes 25000000), and every other segment in
                    ' this branch uses 100.
                    If Trim(strToken(8)) = "mcx_sx" Then
                        If Trim(strToken(12)) <> "" Then
                            theNM.OMaddData(66, CDbl(Trim(strToken(12))) * 10000)

                        End If
                    ElseIf Trim(strToken(8)) = "cde_fo" Then
                        If Trim(strToken(12)) <> "" Then
                            theNM.OMaddData(66, CDbl(Trim(strToken(12))) * 10000000)
                        End If
                    ElseIf Trim(strToken(8)) = "bcs_fo" Then
                        If Trim(strToken(12)) <> "" Then
                            theNM.OMaddData(66, CDbl(Trim(strToken(12))) * 10000)
                        End If
                    Else
                        If Trim(strToken(12)) <> "" Then
                            theNM.OMaddData(66, CDbl(Trim(strToken(12))) * 100)
                        End If
                    End If

                    If Trim(strToken(13)) <> "" Then
                        arrDateParts = Split(Trim(strToken(13)), "/")
                        Try
                            strExprDt = New Date(CInt(arrDateParts(2)), CInt(twoDigit(arrDateParts(1))), CInt(twoDigit(arrDateParts(0))))
                        Catch ex As Exception
                            MsgBox(ex.Message)
                        End Try
                        ' The offset added to getDateBOE also depends on the segment. The bse_fo,
                        ' bse_com and bcs_fo segments add 86399, the mcx_fo, mcx_sx and mcx_cmfo
                        ' segments add 106199, and the rest add 52200 after subtracting 315513000.
                        If Trim(strToken(8)) = "bse_fo" Or Trim(strToken(8)) = "bse_com" Then

                            theNM.OMaddData(46002, CStr(getDateBOE(CDate(strExprDt)) + 86399))
                        ElseIf Trim(strToken(8)) = "bcs_fo" Then
                            theNM.OMaddData(46002, CStr(getDateBOE(CDate(Trim(strExprDt))) + 86399))
                        ElseIf Trim(strToken(8)) = "mcx_fo" Or Trim(strToken(8)) = "mcx_sx" Or Trim(strToken(8)) = "mcx_cmfo" Then
                            theNM.OMaddData(46002, CStr(getDateBOE(CDate(Trim(strExprDt))) + 106199))
                        Else
                            If Trim(strToken(8)) <> "mcx_fo" Then
                                theNM.OMaddData(46002, CStr(getDateBOE(CDate(Trim(strExprDt))) - 315513000 + 52200))
                            End If
                        End If
                    End If
                End If
                '--------------------------------------------
                If UBound(strToken) >= 16 Then
                    If Trim(strToken(16)) <> "" Then
                        theNM.OMaddData(64174, Trim(UCase(strToken(16))))

                    End If

                End If
                '--------------------------------------------
                If UBound(strToken) >= 17 Then
                    If Trim(strToken(17)) <> "" Then
                        theNM.OMaddData(20008, Trim(strToken(17)))

                    End If

                End If
                '-------------------------------------------
                If UBound(strToken) >= 18 Then
                    If Trim(strToken(18)) <> "" Then
                        theNM.OMaddData(12008, Trim(strToken(18)))

                    End If

                End If
                '--------------------------------------------
                theNM.OMaddData(54247, Trim(SourceUserId))
                theNM.OMaddData(50100, CStr(getDateBOE(Now)))
                ' The marker is the 0-based row index and the total, so the third of 10 rows sends
                ' "2,10".
                theNM.OMaddData(32760, CStr(intLoop) + "," + CStr(intRecordCount))
                ' The same theRqCb and oContext instances are passed for every row, so any state
                ' they hold is shared across the whole upload.
                Dim theOMRequest As OMRequest = oNestNexusEngine.addRq(theNM, theRqCb, oContext)

                theNM = Nothing
            Next intLoop
        Catch ex As Exception
            ' Any exception thrown outside the inner date Try blocks ends the loop here. Rows
            ' already queued stay sent, and later rows are not processed.
            MsgBox(ex.Message)
        End Try
    End Function

End Module
