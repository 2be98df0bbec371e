' Builds one "om_add_holdings_fu" message per uploaded holdings row and submits it to
' oNestNexusEngine, with two entry points for two input shapes. ReqHoldingsCollateralISIN splits
' pipe-delimited strings from ArrValidationFine and resolves the ISIN itself: the BSE scrip code
' comes from ISINmasTable, and the NSE and MCXSX-EQ tokens come from GetToken.
' ReqHoldingsCollateralISIN_dataset reads File_To_DataTable, where those codes already sit in
' columns 14 to 16. Both apply the same haircut rule against HaircutTable, fill the header fields
' from theFileUploadForm, BrokerCode, SourceUserId and UserIdBroker, and call DoEvents and
' Progress_Bar on every row. Any exception ends the whole loop and is shown in a message box.
Imports OmneStreamEngine
Imports OmneVerse
Partial Module modRequest
    ''' <summary>
    ''' Fields are read by position after splitting on "|": field 1 is the ISIN, and fields 0, 2, 3
    ''' and 4 are read without a bounds check, so a row with fewer than five fields throws and stops
    ''' the remaining rows; fields 5 to 11 are optional and guarded with UBound.
    ''' </summary>
    Public Sub ReqHoldingsCollateralISIN()
        Dim oCbDontStore As modCallBack.CRqCbDontStore
        Dim oReq As com.prideren.omne.om.OMRequest
        Dim oNest As com.prideren.omne.om.OMNM
        Dim oRequestState As New Object
        Try
            oCbDontStore = New modCallBack.CRqCbDontStore

            Dim iCnt1 As Integer, iTotCnt As Integer

            Dim iDblRowCnt As Double, iItem As Integer
            Dim strRow As String, arrRow() As String
            Dim strScripCode As String, strScripCodeNSE As String
            Dim BSE As Boolean, NSE As Boolean
            Dim showMsg As Boolean
            Dim Haircut As Double
            Dim HC() As DataRow
            Dim MCXS As String = "", MCX As Boolean
            iTotCnt = ArrValidationFine.Count

            iDblRowCnt = ArrValidationFine.Count
            For iItem = 0 To iTotCnt - 1
                System.Windows.Forms.Application.DoEvents()

                Progress_Bar(iDblRowCnt, iItem + 1)

                strScripCode = ""
                strScripCodeNSE = ""
                MCXS = ""
                showMsg = False
                BSE = False
                NSE = False
                MCX = False
                Haircut = 0
                strRow = ArrValidationFine(iItem)
                arrRow = Split(strRow, "|")

                ' A fresh OMNM is built per row, and the message name goes in at key 0 before any
                ' other data.
                oNest = New com.prideren.omne.om.OMNM
                oNest.OMaddData(0, "om_add_holdings_fu")
                ' The value is trimmed and upper-cased first, so with the checkbox ticked " ab12 "
                ' is sent as "AB12-" followed by BrokerCode.
                If theFileUploadForm.chkPostFixBroker.Checked Then
                    oNest.OMaddData(54001, Trim(UCase(arrRow(0))) + "-" + BrokerCode)
                Else
                    oNest.OMaddData(54001, Trim(UCase(arrRow(0))))
                End If

                ' Only the first matching ISINmasTable row is used, and its Scripcode is kept for
                ' the haircut lookup further down.
                Dim drr() As DataRow = ISINmasTable.Select("ISIN='" & Trim(arrRow(1)) & "'")
                If drr.Length > 0 Then
                    strScripCode = drr(0)("Scripcode").ToString
                    ' The exchange checks are independent, so an ISIN found on BSE, NSE and MCX
                    ' adds three 63001/10100 pairs to the same message.
                    oNest.OMaddData(63001, "bse_cm")
                    oNest.OMaddData(10100, strScripCode)
                    BSE = True
                End If

                ' An empty result from GetToken is taken to mean the ISIN has no token on that
                ' exchange.
                strScripCodeNSE = GetToken("NSE", "", "", "", "", 0, "", "", "", "", "", Trim(arrRow(1)))
                If strScripCodeNSE <> "" Then
                    oNest.OMaddData(63001, "nse_cm")
                    oNest.OMaddData(10100, strScripCodeNSE)
                    NSE = True
                End If

                MCXS = GetToken("MCXSX-EQ", "", "", "", "", 0, "", "", "", "", "", Trim(arrRow(1)))
                If MCXS <> "" Then
                    oNest.OMaddData(63001, "mcx_cm")
                    oNest.OMaddData(10100, MCXS)
                    MCX = True
                End If

                ' A row resolved on no exchange is listed in lstUpdationFailure with its ISIN and
                ' nothing is sent for it.
                If Not BSE And Not NSE And Not MCX Then
                    theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the nnf_Security\BSE Scrip file uploaded " + arrRow(1))
                    Continue For
                End If

                ' Val reads only the leading numeric part and Floor drops the fraction, so "150.9"
                ' is sent as "150" and "abc" as "0".
                oNest.OMaddData(64044, "" & Math.Floor(Val(arrRow(2))))

                ' Field 6 is used as the haircut only when it exists and is above zero. Otherwise
                ' HaircutTable is searched using the first exchange that matched, in the order
                ' BSE, NSE, MCX, and the second column of the first hit is sent. "1" is sent when
                ' nothing matches, and no 64172 value is sent when HaircutDS is Nothing.
                If Val(arrRow(3)) = 1 Then
                    If UBound(arrRow) >= 6 AndAlso Val(arrRow(6)) > 0 Then
                        oNest.OMaddData(64172, "" & Val(arrRow(6)))
                    Else
                        If HaircutDS Is Nothing = False Then
                            If BSE Then
                                ' Val turns a code such as "0500325" into 500325, so the filter
                                ' compares the code without leading zeros.
                                HC = HaircutTable.Select("Scripcode='" & Val(strScripCode) & "'")
                            ElseIf NSE Then
                                HC = HaircutTable.Select("Token='" & strScripCodeNSE & "'")
                            ElseIf MCX Then
                                HC = HaircutTable.Select("MCXToken='" & Val(MCXS) & "'")
                            End If

                            ' HC is always assigned at this point, because a row with no exchange
                            ' match has already been skipped.
                            If HC.Length > 0 Then
                                Haircut = Val(HC(0)(1))
                                oNest.OMaddData(64172, "" & Haircut)
                            Else
                                oNest.OMaddData(64172, "1")
                            End If
                        End If
                    End If
                End If
                ' Fields 3 and 4 are always sent as numbers without flooring, so "2.5" stays 2.5.
                oNest.OMaddData(64170, "" & Val(arrRow(3)))
                oNest.OMaddData(64171, "" & Val(arrRow(4)))

                If UBound(arrRow) >= 5 Then
                    If arrRow(5) <> "" Then
                        oNest.OMaddData(64297, "" & Math.Floor(Val(arrRow(5))))
                    End If
                End If

                If UBound(arrRow) >= 7 Then
                    If arrRow(7) <> "" Then
                        oNest.OMaddData(64301, "" & Math.Floor(Val(arrRow(7))))
                    End If
                End If

                If UBound(arrRow) >= 8 Then
                    If arrRow(8) <> "" Then
                        oNest.OMaddData(64300, "" & Math.Floor(Val(arrRow(8))))
                    End If
                End If

                If UBound(arrRow) >= 9 Then
                    If Trim(arrRow(9)) <> "" Then
                        ' Field 9 is scaled by 100 and not floored, so "12.5" is sent as "1250".
                        oNest.OMaddData(59351, "" & Val(arrRow(9)) * 100)
                    End If
                End If

                If UBound(arrRow) >= 10 Then
                    If Trim(arrRow(10)) <> "" Then
                        oNest.OMaddData(64461, "" & Math.Floor(Val(arrRow(10))))
                    End If
                End If

                If UBound(arrRow) >= 11 Then
                    If Trim(arrRow(11)) <> "" Then
                        oNest.OMaddData(64462, "" & Math.Floor(Val(arrRow(11))))
                    End If
                End If

                ' In this path these two values are fixed; the dataset path can take them from
                ' columns 12 and 13 instead.
                oNest.OMaddData(64182, "MIS")
                oNest.OMaddData(54247, Trim(SourceUserId))
                oNest.OMaddData(64030, "CNC")
                oNest.OMaddData(64056, UserIdBroker)

                ' Every row is sent through addRqDontStore with the same callback and state
                ' object. The message is then reset, and removeAllRqs runs before the next row is
                ' built.
                oReq = oNestNexusEngine.addRqDontStore(oNest, oCbDontStore, oRequestState)
                oNest.OMreset()

                arrRow = Nothing
                HC = Nothing
                oReq = Nothing
                Call oNestNexusEngine.removeAllRqs()
            Next
            ' The upload log entry is written only when every row has been processed without an
            ' exception.
            oNest = Nothing
            WriteLog("Holdings With Collateral Qty - File Uploaded.", "")
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Columns 0 and 2 to 11 are the same fields as in the pipe format. Columns 12 and 13 override
    ''' "CNC" and "MIS", and columns 14 to 16 hold the BSE, NSE and MCX codes already resolved,
    ''' where an empty value means absent.
    ''' </summary>
    Public Sub ReqHoldingsCollateralISIN_dataset()

        Dim oCbDontStore As modCallBack.CRqCbDontStoreRMS
        Dim oRequestState As New Object
        Try
            oCbDontStore = New modCallBack.CRqCbDontStoreRMS

            Dim iCnt1 As Integer, iTotCnt As Integer

            Dim iDblRowCnt As Double, iItem As Integer
            Dim BSE As Boolean, NSE As Boolean
            Dim showMsg As Boolean
            Dim Haircut As Double
            Dim HC() As DataRow
            Dim MCXS As Boolean
            iTotCnt = File_To_DataTable.Rows.Count
            iCnt1 = File_To_DataTable.Rows.Count

            iDblRowCnt = iTotCnt
            ' A single OMRequest is created before the loop, and each row's OMNM is built from its
            ' request message.
            Dim oReq As New com.prideren.omne.om.OMRequest("om_add_holdings_fu")
            For iItem = 0 To iTotCnt - 1
                System.Windows.Forms.Application.DoEvents()

                Progress_Bar(iDblRowCnt, iItem + 1)
                showMsg = False
                BSE = False
                NSE = False
                MCXS = False
                Haircut = 0

                ' Rows marked VALIDATE_ERROR in column 0 are skipped without any entry in the
                ' failure list.
                If File_To_DataTable.Rows(iItem)(0) = "VALIDATE_ERROR" Then Continue For

                Dim oNest As New com.prideren.omne.om.OMNM(oReq.OMgetRqMsg)


                If theFileUploadForm.chkPostFixBroker.Checked Then
                    oNest.OMaddData(54001, Trim(UCase(File_To_DataTable.Rows(iItem)(0))) + "-" + BrokerCode)
                Else
                    oNest.OMaddData(54001, Trim(UCase(File_To_DataTable.Rows(iItem)(0))))
                End If

                ' There is no check that at least one exchange code is present, so a row with
                ' columns 14 to 16 all empty is still sent, just without any 63001/10100 pair.
                If File_To_DataTable.Rows(iItem)(14) <> "" Then
                    oNest.OMaddData(63001, "bse_cm")
                    oNest.OMaddData(10100, File_To_DataTable.Rows(iItem)(14))
                    BSE = True
                End If

                If File_To_DataTable.Rows(iItem)(15) <> "" Then
                    oNest.OMaddData(63001, "nse_cm")
                    oNest.OMaddData(10100, File_To_DataTable.Rows(iItem)(15))
                    NSE = True
                End If

                If File_To_DataTable.Rows(iItem)(16) <> "" Then
                    oNest.OMaddData(63001, "mcx_cm")
                    oNest.OMaddData(10100, File_To_DataTable.Rows(iItem)(16))
                    MCXS = True
                End If

                oNest.OMaddData(64044, "" & Math.Floor(Val(File_To_DataTable.Rows(iItem)(2))))

                If Val(File_To_DataTable.Rows(iItem)(3)) = 1 Then
                    ' Any non-blank column 6 is taken as the haircut, including "0", which differs
                    ' from the other method's rule that the value must be above zero.
                    If File_To_DataTable.Rows(iItem)(6) IsNot DBNull.Value AndAlso Trim(File_To_DataTable.Rows(iItem)(6)) <> "" Then
                        oNest.OMaddData(64172, "" & Val(File_To_DataTable.Rows(iItem)(6)))
                    Else
                        If HaircutDS Is Nothing = False Then
                            If File_To_DataTable.Rows(iItem)(14) <> "" Then
                                ' The lookup picks its exchange from whichever of columns 14 to 16
                                ' is filled first. Only the BSE code goes through Val; the MCX
                                ' code is matched as text, unlike the other method.
                                HC = HaircutTable.Select("Scripcode='" & Val(File_To_DataTable.Rows(iItem)(14)) & "'")
                            ElseIf File_To_DataTable.Rows(iItem)(15) <> "" Then
                                HC = HaircutTable.Select("Token='" & File_To_DataTable.Rows(iItem)(15) & "'")
                            ElseIf File_To_DataTable.Rows(iItem)(16) <> "" Then
                                HC = HaircutTable.Select("MCXToken='" & File_To_DataTable.Rows(iItem)(16) & "'")
                            End If

                            If HC.Length > 0 Then
                                Haircut = Val(HC(0)(1))
                                oNest.OMaddData(64172, "" & Haircut)
                            Else
                                oNest.OMaddData(64172, "1")
                            End If
                        End If
                    End If
                End If
                oNest.OMaddData(64170, "" & Val(File_To_DataTable.Rows(iItem)(3)))
                oNest.OMaddData(64171, "" & Val(File_To_DataTable.Rows(iItem)(4)))

                If File_To_DataTable.Rows(iItem)(5) IsNot DBNull.Value AndAlso Trim(File_To_DataTable.Rows(iItem)(5)) <> "" Then
                    oNest.OMaddData(64297, "" & Math.Floor(Val(File_To_DataTable.Rows(iItem)(5))))
                End If

                If File_To_DataTable.Rows(iItem)(7) IsNot DBNull.Value AndAlso Trim(File_To_DataTable.Rows(iItem)(7)) <> "" Then
                    oNest.OMaddData(64301, "" & Math.Floor(Val(File_To_DataTable.Rows(iItem)(7))))
                End If

                If File_To_DataTable.Rows(iItem)(8) IsNot DBNull.Value AndAlso Trim(File_To_DataTable.Rows(iItem)(8)) <> "" Then
                    oNest.OMaddData(64300, "" & Math.Floor(Val(File_To_DataTable.Rows(iItem)(8))))
                End If

                If File_To_DataTable.Rows(iItem)(9) IsNot DBNull.Value AndAlso Trim(File_To_DataTable.Rows(iItem)(9)) <> "" Then
                    ' As in the pipe path, "12.5" in column 9 becomes "1250".
                    oNest.OMaddData(59351, "" & Val(File_To_DataTable.Rows(iItem)(9)) * 100)
                End If

                If File_To_DataTable.Rows(iItem)(10) IsNot DBNull.Value AndAlso Trim(File_To_DataTable.Rows(iItem)(10)) <> "" Then
                    oNest.OMaddData(64461, "" & Math.Floor(Val(File_To_DataTable.Rows(iItem)(10))))
                End If

                If File_To_DataTable.Rows(iItem)(11) IsNot DBNull.Value AndAlso Trim(File_To_DataTable.Rows(iItem)(11)) <> "" Then
                    oNest.OMaddData(64462, "" & Math.Floor(Val(File_To_DataTable.Rows(iItem)(11))))
                End If

                ' A blank or null column 12 falls back to "CNC", and the same fallback to "MIS"
                ' applies to column 13 below.
                If File_To_DataTable.Rows(iItem)(12) IsNot DBNull.Value AndAlso Trim(File_To_DataTable.Rows(iItem)(12)) <> "" Then
                    oNest.OMaddData(64030, File_To_DataTable.Rows(iItem)(12))
                Else
                    oNest.OMaddData(64030, "CNC")
                End If

                If File_To_DataTable.Rows(iItem)(13) IsNot DBNull.Value AndAlso Trim(File_To_DataTable.Rows(iItem)(13)) <> "" Then
                    oNest.OMaddData(64182, File_To_DataTable.Rows(iItem)(13))
                Else
                    oNest.OMaddData(64182, "MIS")
                End If

                oNest.OMaddData(54247, Trim(SourceUserId))

                oNest.OMaddData(64056, UserIdBroker)

                ' Each message carries its zero-based row index and the total row count, so the
                ' third of 40 rows sends "2,40".
                oNest.OMaddData(32760, iItem & "," & iTotCnt)
                ' This path uses addRq with the RMS callback. It does not reset the message or
                ' call removeAllRqs, and it writes no completion log.
                Dim oRqAdded As com.prideren.omne.om.OMRequest = oNestNexusEngine.addRq(oNest, oCbDontStore, oRequestState)
                oNest = Nothing

            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

End Module
