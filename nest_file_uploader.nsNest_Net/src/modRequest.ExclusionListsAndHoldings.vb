' Turns validated upload rows into OM messages for the nest engine: client positions priced from
' ACE contract data, an auto square-off exclusion list, RMS exclusion-list append/delete, and
' holdings. Three routines read delimited strings from the form's lstValidationFine list, the
' append/delete routine reads File_To_DataTable, and the holdings routine reads both, indexing the
' table by the same position as the list. Position and holdings rows are each queued as a separate
' request through oNestNexusEngine.addRq with a callback object, while the exclusion routines pack
' all their rows into one message. When chkPostFixBroker is checked, account identifiers get "-"
' plus BrokerCode appended. Option Strict Off lets list items, DataRow fields and strings convert
' implicitly to the declared types.
Option Strict Off
Option Explicit On

Imports com.prideren.omne
Imports com.prideren.omne.om
Imports com.prideren.omne.ose
Imports com.prideren.rest.om
Imports com.prideren.rest
Imports com.prideren.ose
Imports System.Collections.Generic
Imports System.IO
Imports Microsoft.VisualBasic

Partial Module modRequest

    ''' <summary>
    ''' Sends one om_publish_cf_positions_fu request per list row that has a nonzero buy or sell
    ''' quantity and whose field 3 matches a UniqueIdentifier in ACEContractTable; unmatched rows
    ''' are dropped without any failure entry. Fields are comma-separated: 0 goes to 31003, 1 is the
    ''' account, 2 goes to 63001, 4/5 are buy quantity and price, 6/7 are sell quantity and price,
    ''' and 8 goes to 64030. A row too short for the fields it reaches throws, and the Catch shows a
    ''' message box and stops the remaining rows.
    ''' </summary>
    Public Function ReqDealerClientPositionACE_cf()
        Try
            Dim RqCbReq_DealerClientPosition_ACECF As New modCallBack.CRqCb
            Dim aObject As New Object
            Dim arrCFPositions As String()
            Dim strCFPositions As String
            Dim strInstrument As String
            Dim dr_aceContract_rows As DataRow()
            Dim Count As Integer = theFileUploadForm.lstValidationFine.Items.Count
            Dim dividend As Double = theFileUploadForm.lstValidationFine.Items.Count
            Dim product As Double
            Dim iLoop As Integer
            Dim strCode As String

            Dim iLotSize As Long
            Dim iMultiplier As Integer

            Dim dblMultipli As Double
            Dim dblModQuotient As Double


            Dim omRqDealerPositions As New OMRequest("om_publish_cf_positions_fu")
            For iLoop = 0 To Count - 1
                strCFPositions = theFileUploadForm.lstValidationFine.Items(iLoop)

                ' Progress advances before the skip checks, so skipped rows still count toward the
                ' bar.
                Progress_Bar(dividend, iLoop + 1)
                arrCFPositions = Split(strCFPositions, ",")

                ' VB And evaluates both sides, so field 6 must exist even when field 4 is nonzero.
                ' Rows with neither a buy nor a sell quantity produce no request.
                If Val(arrCFPositions(4)) = 0 And Val(arrCFPositions(6)) = 0 Then
                    Continue For
                End If

                ' Each row builds its own message from the one request object's template.
                Dim DealerPosi_OMNM As New OMNM(omRqDealerPositions.OMgetRqMsg)
                ' With chkPostFixBroker checked, both identifiers and the derived "account-" value
                ' get the broker suffix; for example, field 1 "ab1" becomes "AB1-" + BrokerCode.
                ' Without it they are only trimmed and upper-cased.
                If theFileUploadForm.chkPostFixBroker.Checked Then
                    DealerPosi_OMNM.OMaddData(31003, Trim(UCase(arrCFPositions(0))) + "-" + BrokerCode)
                Else
                    DealerPosi_OMNM.OMaddData(31003, Trim(UCase(arrCFPositions(0))))
                End If
                If theFileUploadForm.chkPostFixBroker.Checked Then
                    DealerPosi_OMNM.OMaddData(54001, Trim(UCase(arrCFPositions(1))) + "-" + BrokerCode)
                Else
                    DealerPosi_OMNM.OMaddData(54001, Trim(UCase(arrCFPositions(1))))
                End If
                If theFileUploadForm.chkPostFixBroker.Checked Then
                    DealerPosi_OMNM.OMaddData(64050, "account-" + Trim(UCase(arrCFPositions(1))) + "-" + BrokerCode)
                Else
                    DealerPosi_OMNM.OMaddData(64050, "account-" + Trim(UCase(arrCFPositions(1))))
                End If
                DealerPosi_OMNM.OMaddData(63001, Trim(arrCFPositions(2)))


                ' Field 3 is placed inside a quoted filter expression, and only the first matching
                ' contract row is used.
                dr_aceContract_rows = ACEContractTable.Select("UniqueIdentifier='" + Trim(Trim(arrCFPositions(3))) + "'")
                strInstrument = ""
                If dr_aceContract_rows.Length > 0 Then

                    strInstrument = dr_aceContract_rows(0)("SecurityTypeName")
                    iMultiplier = dr_aceContract_rows(0)("Multiplier")
                    iLotSize = dr_aceContract_rows(0)("TradingLot")


                    dblMultipli = 1
                    ' Prices are scaled by 100 and divided by Multiplier/TradingLot, with
                    ' dblMultipli fixed at 1. For example, Multiplier 10 and TradingLot 5 give 2,
                    ' so a buy price of 50 is sent as 50*100/2 = 2500, and a buy quantity of 3
                    ' lots is sent as 3*5 = 15.
                    dblModQuotient = iMultiplier / iLotSize


                    DealerPosi_OMNM.OMaddData(10100, strInstrument)


                    ' A nonzero buy quantity takes precedence: a row with both sides filled is
                    ' sent as a buy only, and its sell fields are ignored.
                    If Val(arrCFPositions(4)) <> 0 Then
                        DealerPosi_OMNM.OMaddData(12003, "B")
                        DealerPosi_OMNM.OMaddData(64770, Val(arrCFPositions(4)) * iLotSize)
                        DealerPosi_OMNM.OMaddData(64772, (Val(arrCFPositions(5)) * 100 / (dblModQuotient / dblMultipli)))
                    ElseIf Val(arrCFPositions(6)) <> 0 Then
                        DealerPosi_OMNM.OMaddData(12003, "S")
                        DealerPosi_OMNM.OMaddData(64771, Val(arrCFPositions(6)) * iLotSize)
                        DealerPosi_OMNM.OMaddData(64773, (Val(arrCFPositions(7)) * 100 / (dblModQuotient / dblMultipli)))
                    End If

                    DealerPosi_OMNM.OMaddData(64030, Trim(arrCFPositions(8)))
                    DealerPosi_OMNM.OMaddData(63059, "1")

                    DealerPosi_OMNM.OMaddData(54211, "user cf pos")
                    DealerPosi_OMNM.OMaddData(64056, UserIdBroker)
                    DealerPosi_OMNM.OMaddData(50100, getDateBOE(Now))
                    DealerPosi_OMNM.OMaddData(63059, "1")
                    DealerPosi_OMNM.OMaddData(54247, Trim(SourceUserId))

                    ' 32760 carries the row's zero-based index and the total list count, for
                    ' example "4,10" for the fifth of ten rows. Skipped rows leave gaps in the
                    ' indexes.
                    DealerPosi_OMNM.OMaddData(32760, iLoop & "," & Count)
                    ' addRq queues the request with the shared callback object. The returned
                    ' request is not used further.
                    Dim rq As OMRequest = oNestNexusEngine.addRq(DealerPosi_OMNM, RqCbReq_DealerClientPosition_ACECF, aObject)
                    DealerPosi_OMNM = Nothing
                Else
                    DealerPosi_OMNM = Nothing
                End If

            Next iLoop

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Collects every accepted list row into a single "rms exclution list" message and sends it
    ''' once with sendMsg, so no callback is attached. Nothing is sent when the list is empty.
    ''' </summary>
    Public Function ReqAutoSqrExclClient()
        Try

            Dim rqDealerRMSExclusion As modCallBack.CRqCb
            Dim aobject As Object
            Dim rqdealerAutoSqrOffPosi As OMRequest
            Dim strautosqroff() As String
            Dim dbldividend As Double
            Dim intCount As Integer

            Dim intLoop As Integer
            Dim strAuotSqrOff As String

            rqDealerRMSExclusion = New modCallBack.CRqCb
            aobject = New Object

            intCount = theFileUploadForm.lstValidationFine.Items.Count
            dbldividend = theFileUploadForm.lstValidationFine.Items.Count
            If intCount > 0 Then
                Dim Dealer_GenMsg As OMNM
                Dealer_GenMsg = New OMNM
                Dealer_GenMsg.OMaddData(54211, Trim("rms exclution list"))

                For intLoop = 0 To intCount - 1
                    strAuotSqrOff = theFileUploadForm.lstValidationFine.Items(intLoop)
                    strautosqroff = Split(strAuotSqrOff, "|")
                    ' Rows split on "|". A single field is the whole account. Two fields give an
                    ' account plus a 63002 value, but the row is ignored when that second value is
                    ' blank. Rows with three or more fields add nothing. Each accepted row appends
                    ' its own 54001 entry to the same message.
                    If UBound(strautosqroff) = 0 Then
                        If theFileUploadForm.chkPostFixBroker.Checked Then
                            Dealer_GenMsg.OMaddData(54001, Trim(UCase(strAuotSqrOff)) + "-" + BrokerCode)
                        Else
                            Dealer_GenMsg.OMaddData(54001, Trim(UCase(strAuotSqrOff)))
                        End If

                    ElseIf UBound(strautosqroff) = 1 Then
                        If (Trim(strautosqroff(1)) <> "") Then
                            If theFileUploadForm.chkPostFixBroker.Checked Then
                                Dealer_GenMsg.OMaddData(54001, Trim(UCase(strautosqroff(0))) + "-" + BrokerCode)
                            Else
                                Dealer_GenMsg.OMaddData(54001, Trim(UCase(strautosqroff(0))))
                            End If
                            If UBound(strautosqroff) >= 1 Then
                                If (Trim(strautosqroff(1)) <> "") Then
                                    Dealer_GenMsg.OMaddData(63002, Trim(strautosqroff(1)))
                                End If
                            End If
                        End If

                    End If
                    ' Progress advances for every row, including ignored ones.
                    Progress_Bar(dbldividend, intLoop + 1)

                Next

                ' The message goes out only after the loop, so all accounts travel together.
                oNestNexusEngine.sendMsg(Dealer_GenMsg)
                Dealer_GenMsg = Nothing

            End If

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Builds one om_append_delete_acct_id_exclution_list request from column 0 of every
    ''' File_To_DataTable row. When strListType is "Append", each account goes under 54001; when it
    ''' is "Delete", each goes under 64970. Any other value, including a different letter case, adds
    ''' no accounts.
    ''' </summary>
    Public Function ReqRMSExclutionListAppendDelete(ByVal strListType As String)

        Try
            Dim rqDealerAutoSqrOff_ReponseOneCount As modCallBack.CRqCb_Response_count_OnlyOne
            Dim aobject As Object
            Dim rqdealerAutoSqrOffPosi As OMRequest
            Dim strautosqroff() As String
            Dim intCount As Integer
            Dim dbldividend As Double

            Dim intLoop As Integer
            Dim strAuotSqrOff As String
            rqDealerAutoSqrOff_ReponseOneCount = New modCallBack.CRqCb_Response_count_OnlyOne
            aobject = New Object
            intCount = File_To_DataTable.Rows.Count
            intCount = File_To_DataTable.Rows.Count
            dbldividend = intCount

            Dim strFunctionName As String
            rqdealerAutoSqrOffPosi = New OMRequest("om_append_delete_acct_id_exclution_list")
            Dim Dealer_GenMsg As OMNM
            Dealer_GenMsg = New OMNM(rqdealerAutoSqrOffPosi.OMgetRqMsg)
            Dim rq As OMRequest
            For intLoop = 0 To intCount - 1
                If strListType = "Append" Then
                    strFunctionName = "RMS Exclution List - Append"

                    If theFileUploadForm.chkPostFixBroker.Checked Then
                        Dealer_GenMsg.OMaddData(54001, Trim(UCase(File_To_DataTable.Rows(intLoop)(0))) + "-" + BrokerCode)
                    Else
                        Dealer_GenMsg.OMaddData(54001, Trim(UCase(File_To_DataTable.Rows(intLoop)(0))))
                    End If

                ElseIf strListType = "Delete" Then
                    strFunctionName = "RMS Exclution List - Delete"

                    If theFileUploadForm.chkPostFixBroker.Checked Then
                        Dealer_GenMsg.OMaddData(64970, Trim(UCase(File_To_DataTable.Rows(intLoop)(0))) + "-" + BrokerCode)
                    Else
                        Dealer_GenMsg.OMaddData(64970, Trim(UCase(File_To_DataTable.Rows(intLoop)(0))))
                    End If

                End If
            Next

            ' Only the first row's column 1 is sent as 63002, so that value applies to the whole
            ' batch. An empty table makes Rows(0) throw, which ends in the message box with
            ' nothing sent.
            If (Trim(File_To_DataTable.Rows(0)(1)) <> "") Then
                Dealer_GenMsg.OMaddData(63002, Trim(File_To_DataTable.Rows(0)(1)))
            End If
            Dealer_GenMsg.OMaddData(54247, Trim(SourceUserId))

            ' After the For loop completes, intLoop equals intCount, so 32760 reads like "5,5" for
            ' five rows.
            Dealer_GenMsg.OMaddData(32760, intLoop & "," & intCount)
            ' resp_count is set to one less than the row count before the request is queued with
            ' the single-response callback type.
            resp_count = intCount - 1

            rq = oNestNexusEngine.addRq(Dealer_GenMsg, rqDealerAutoSqrOff_ReponseOneCount, aobject)
            Dealer_GenMsg = Nothing

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sends one om_add_holdings_fu request per list row with a nonzero field 4 or field 6. Fields
    ''' split on "|": 0 is the account, 1 the BSE scrip code, 2/3 the NSE symbol and series, 4 the
    ''' quantity, 5 a flag that triggers a haircut lookup when it equals 1, and 6 the value sent as
    ''' 64171. Product fields come from columns 12 and 13 of File_To_DataTable row II, so the list
    ''' and the table must stay in the same order and length.
    ''' </summary>
    Public Function ReqHoldings()

        Try

            Dim rqholdings As modCallBack.CRqCb
            Dim aObject As Object
            Dim arrholdings() As String
            Dim strholdings As String
            Dim strToken As String
            Dim Count As Integer = theFileUploadForm.lstValidationFine.Items.Count
            Dim dividend As Double = theFileUploadForm.lstValidationFine.Items.Count
            Dim product As Double
            Dim II As Integer
            Dim dr_symbol_series() As DataRow
            Dim dblHircut As Double
            Dim strCode As String

            rqholdings = New modCallBack.CRqCb
            aObject = New Object

            Dim rqholding As OMRequest
            rqholding = New OMRequest("om_add_holdings_fu")
            For II = 0 To Count - 1
                strholdings = theFileUploadForm.lstValidationFine.Items(II)


                Progress_Bar(dividend, II + 1)
                arrholdings = Split(strholdings, "|")
                ' strToken starts as "0" and is replaced only by a token found in SecurityTable.
                strToken = 0
                If Val(arrholdings(4)) = 0 And Val(arrholdings(6)) = 0 Then
                    Continue For
                End If

                Dim oHoldingMsg As OMNM
                oHoldingMsg = New OMNM(rqholding.OMgetRqMsg)
                dr_symbol_series = Nothing
                If (theFileUploadForm.chkPostFixBroker.Checked) Then oHoldingMsg.OMaddData(54001, Trim(UCase(arrholdings(0))) + "-" + BrokerCode) Else oHoldingMsg.OMaddData(54001, Trim(UCase(arrholdings(0))))
                ' A positive field 1 marks bse_cm with the numeric scrip code. If symbol and
                ' series are also present, nse_cm and the token are added as well, so one message
                ' can hold both.
                If Val(arrholdings(1)) > 0 Then
                    oHoldingMsg.OMaddData(63001, "bse_cm")
                    oHoldingMsg.OMaddData(10100, Val(arrholdings(1)))
                End If
                If Trim(arrholdings(2)) <> "" And Trim(arrholdings(3)) <> "" Then
                    dr_symbol_series = SecurityTable.Select("Symbol='" + Trim(arrholdings(2)) + "' AND Series='" + Trim(arrholdings(3)) + "'")
                    If dr_symbol_series.Length > 0 Then
                        strToken = SecurityTable.Select("Symbol='" + Trim(arrholdings(2)) + "' AND Series='" + Trim(arrholdings(3)) + "'")(0)("Token").ToString()
                        oHoldingMsg.OMaddData(63001, "nse_cm")
                        oHoldingMsg.OMaddData(10100, strToken)
                    Else
                        ' An unknown symbol/series pair is logged to lstUpdationFailure and the
                        ' row is skipped, even when a BSE code was already added.
                        theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the Contract file uploaded " + arrholdings(2) + "," + arrholdings(3))
                        Continue For
                    End If
                End If
                ' The quantity is floored, so 12.7 becomes 12.
                oHoldingMsg.OMaddData(64044, Math.Floor(Val(arrholdings(4))))

                If Val(arrholdings(5)) = 1 And Trim(arrholdings(2)) <> "" And Trim(arrholdings(3)) <> "" Then
                    ' Without the haircut data set, the row is logged as a failure but is still
                    ' sent, just without 64172.
                    If HaircutDS Is Nothing Then
                        theFileUploadForm.lstUpdationFailure.Items.Add("Collateral Multiplier file is not uploaded " + Trim(arrholdings(2)) + "," + Trim(arrholdings(3)))
                    Else
                        If Trim(arrholdings(2)) <> "" And Trim(arrholdings(3)) <> "" Then
                            Dim dr_HaircutToken() As DataRow
                            ' The haircut is looked up by the NSE token found above. A token
                            ' absent from HaircutTable sets 64172 to 1.
                            dr_HaircutToken = HaircutTable.Select("Token='" + strToken + "'")
                            If dr_HaircutToken.Length > 0 Then
                                dblHircut = HaircutTable.Select("Token='" + strToken + "'")(0)("Haircut").ToString()
                                oHoldingMsg.OMaddData(64172, dblHircut)
                            Else
                                oHoldingMsg.OMaddData(64172, 1)
                            End If
                        End If
                    End If
                ElseIf Val(arrholdings(5)) = 1 And Trim(arrholdings(1)) <> "" Then
                    ' When symbol or series is blank, the lookup uses the BSE Scripcode instead
                    ' and also defaults to 1.
                    Dim dr_HaircutChr() As DataRow
                    dr_HaircutChr = HaircutTable.Select("Scripcode='" + Trim(arrholdings(1)) + "'")
                    If dr_HaircutChr.Length > 0 Then
                        dblHircut = HaircutTable.Select("Scripcode='" + Trim(arrholdings(1)) + "'")(0)("Haircut").ToString()
                        oHoldingMsg.OMaddData(64172, dblHircut)
                    Else
                        oHoldingMsg.OMaddData(64172, 1)
                    End If

                End If
                oHoldingMsg.OMaddData(64170, Val(arrholdings(5)))
                oHoldingMsg.OMaddData(64171, Val(arrholdings(6)))
                ' Blank product columns fall back to CNC for 64030 and MIS for 64182.
                If Trim(File_To_DataTable.Rows(II)(12)) <> "" Then
                    oHoldingMsg.OMaddData(64030, File_To_DataTable.Rows(II)(12))
                Else
                    oHoldingMsg.OMaddData(64030, "CNC")
                End If

                If Trim(File_To_DataTable.Rows(II)(13)) <> "" Then
                    oHoldingMsg.OMaddData(64182, File_To_DataTable.Rows(II)(13))
                Else
                    oHoldingMsg.OMaddData(64182, "MIS")
                End If
                oHoldingMsg.OMaddData(64056, UserIdBroker)
                oHoldingMsg.OMaddData(54247, Trim(SourceUserId))
                ' As with positions, this is the zero-based row index plus the list count, and
                ' skipped rows leave gaps.
                oHoldingMsg.OMaddData(32760, II & "," & Count)

                Dim rq As OMRequest = oNestNexusEngine.addRq(oHoldingMsg, rqholdings, aObject)
                oHoldingMsg = Nothing
            Next II
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

End Module
