' Turns validated comma-separated position rows from the upload form's lstValidationFine list into
' one message each and queues them on oNestNexusEngine under the om_publish_cf_positions_fu
' request. ReqPS03DGCXFile_cf handles the DGCX layout and resolves each row against
' DGCXContractTable. ReqACEPS03File and ReqACEPS03File_cf handle the ACE layout against
' ACEContractTable. All three read the same form controls and module-level values such as
' BrokerCode, UserIdBroker and SourceUserId, and advance Progress_Bar once per row. ReqACEPS03File
' passes a CRqCb callback, tags each message with its row position and lists unmatched contracts
' in lstUpdationFailure; the two _cf variants pass CRqCbNoResponseNeeded and drop unmatched rows
' without a report.
Option Explicit On 

Imports System
Imports System.Windows.Forms
Imports System.Data
Imports com.prideren.omne.om
Imports com.prideren.omne.ose
Imports System.IO

Partial Module modRequest

    ''' <summary>
    ''' Sends one message per DGCX row, with long and short quantities scaled by the contract's lot
    ''' size and price precision. Any exception ends the loop and shows its message in a box, so
    ''' rows after the failing one are not sent.
    ''' </summary>
    Public Function ReqPS03DGCXFile_cf()

        Try

            Dim oRqCbNoResp As New modCallBack.CRqCbNoResponseNeeded
            Dim oContextData As Object
            Dim strTemp() As String
            Dim dblTotal As Double
            Dim lngqty As Long
            Dim intValCount, intNO As Integer
            Dim strRecord As String
            Dim strToken As String
            Dim intFamNoLoop As Integer
            Dim intCorrUser As Integer
            Dim strLotsize As String
            Dim intQtyFactor As String
            Dim strExp As String

            oContextData = New Object
            intValCount = theFileUploadForm.lstValidationFine.Items.Count
            dblTotal = theFileUploadForm.lstValidationFine.Items.Count
            ' Only this request's message is used: each row constructs its own OMNM from
            ' oRq.OMgetRqMsg(), and that OMNM is what goes to addRq.
            Dim oRq As OMRequest = New OMRequest("om_publish_cf_positions_fu")
            For intNO = 0 To (intValCount - 1)
                Dim oNm As OMNM = New OMNM(oRq.OMgetRqMsg())
                ' Progress is reported 1-based, so the last row passes a position equal to the
                ' total.
                Call Progress_Bar(dblTotal, intNO + 1)

                strRecord = theFileUploadForm.lstValidationFine.Items(intNO)
                ' Split keeps empty fields, so every field keeps its index. A row too short for an
                ' index read below throws IndexOutOfRangeException, and the Catch then abandons
                ' the remaining rows.
                strTemp = Microsoft.VisualBasic.Split(strRecord, ",")

                ' Val gives 0 for empty or non-numeric text. A row whose fields 24 and 26 are both
                ' blank or zero has nothing to publish and is skipped before any other check.
                If Val(strTemp(24)) = 0 And Val(strTemp(26)) = 0 Then GoTo skipLine
                If Mid((strTemp(5)), 1, 3) = "FUT" Then
                    lngqty = 0
                    strTemp(9) = ""

                ElseIf Mid((strTemp(5)), 1, 3) = "OPT" Then
                    lngqty = Val(strTemp(8))
                End If


                ' Rows whose date in field 7 is on or before the date in field 0 are dropped
                ' without a message. CDate parses with the current culture and throws on
                ' unparsable text, which ends the whole run through the Catch.
                If CDate(strTemp(7)) <= CDate(strTemp(0)) Then
                    oNm = Nothing
                    GoTo skipLine
                End If
                Dim rowDGCXContr As DataRow()
                ' The trimmed field 6 is matched against UniqueIdentifier and only the first match
                ' is used. A row with no match falls to the Else and is dropped without any
                ' report.
                rowDGCXContr = DGCXContractTable.Select("UniqueIdentifier='" & Trim(strTemp(6)) & "'")
                If rowDGCXContr.Length > 0 Then

                    strToken = rowDGCXContr(0)("Token").ToString
                    strLotsize = rowDGCXContr(0)("LotSize").ToString
                    ' CInt throws if Precision is empty or not numeric, ending the run.
                    Dim intPrcsn As Integer = CInt(rowDGCXContr(0)("Precision").ToString)

                    ' When field 3 is P, the message posts under the firm's own ID. Any other
                    ' value uses the client code from field 4, upper-cased and, when
                    ' chkPostFixBroker is ticked, suffixed with -BrokerCode, in both 54001 and the
                    ' account name in 64050.
                    If Trim(strTemp(3)) = "P" Then
                        Call oNm.OMaddData(54001, Trim(UserFirmID))
                        Call oNm.OMaddData(64050, "account-" & Trim(UserFirmID))
                    Else
                        If theFileUploadForm.chkPostFixBroker.Checked = True Then

                            Call oNm.OMaddData(54001, Trim(UCase(strTemp(4))) & "-" & BrokerCode)
                        Else
                            Call oNm.OMaddData(54001, Trim(UCase(strTemp(4))))
                        End If
                        If theFileUploadForm.chkPostFixBroker.Checked = True Then
                            Call oNm.OMaddData(64050, "account-" & Trim(UCase(strTemp(4))) & "-" & BrokerCode)
                        Else
                            Call oNm.OMaddData(64050, "account-" & Trim(UCase(strTemp(4))))
                        End If
                    End If


                    Call oNm.OMaddData(63001, "dgx_fo")
                    Call oNm.OMaddData(10100, Trim(strToken))
                    If Val(strTemp(24)) <> 0 Then
                        ' strLotsize is a string multiplied through implicit conversion. Example:
                        ' field 24 = 2, LotSize 10, field 28 = 1.25 and Precision 2 give 64770 =
                        ' 20 and 64772 = 2 × 1.25 × 100 × 10 = 2500.
                        Call oNm.OMaddData(64770, CStr(Val(strTemp(24)) * strLotsize))
                        Call oNm.OMaddData(64772, CStr(Val(strTemp(24)) * Val(strTemp(28)) * 10 ^ intPrcsn * strLotsize))
                    Else
                        Call oNm.OMaddData(64770, "0")
                        Call oNm.OMaddData(64772, "0")
                    End If

                    ' Field 26 is scaled the same way into 64771 and 64773. A side with zero
                    ' quantity is still sent, with explicit zeros.
                    If Val(strTemp(26)) <> 0 Then
                        Call oNm.OMaddData(64771, CStr(Val(strTemp(26)) * strLotsize))

                        Call oNm.OMaddData(64773, CStr(Val(strTemp(26)) * Val(strTemp(28)) * 10 ^ intPrcsn * strLotsize))
                    Else
                        Call oNm.OMaddData(64771, "0")
                        Call oNm.OMaddData(64773, "0")
                    End If
                    ' The product code comes from the form's combo box, so it is the same for
                    ' every row of the file.
                    Call oNm.OMaddData(64030, Trim(theFileUploadForm.cmbProductCode.Text))
                    Call oNm.OMaddData(54211, "cf pos")
                    Call oNm.OMaddData(64056, UserIdBroker)
                    Call oNm.OMaddData(54247, Trim(SourceUserId))

                    ' The date tag is the current time converted by getDateBOE, not a date taken
                    ' from the file.
                    Call oNm.OMaddData(50100, CStr(getDateBOE(Now())))

                    Call oNm.OMaddData(63059, "1")
                    ' CRqCbNoResponseNeeded is the callback, and the same empty oContextData
                    ' object goes with every row.
                    Dim oReq As com.prideren.omne.om.OMRequest = oNestNexusEngine.addRq(oNm, oRqCbNoResp, oContextData)
                    oNm = Nothing
                Else

                    oNm = Nothing

                End If
skipLine:
            Next


        Catch oExcep As Exception
            MsgBox(oExcep.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sends one message per ACE row, netting the quantity fields into a single long or short side.
    ''' Rows whose contract is not found are reported in lstUpdationFailure. An exception stops the
    ''' loop and is shown in a message box.
    ''' </summary>
    Public Function ReqACEPS03File()

        Try

            Dim oRqCb As New modCallBack.CRqCb
            Dim oContextData As Object
            Dim strTemp() As String
            Dim dblTotal As Double
            Dim lngqty As Long
            Dim intValCount, intNO As Integer
            Dim strRecord As String
            Dim strContractCode As String
            Dim intFamNoLoop As Integer
            Dim intCorrUser As Integer
            Dim strLotsize As String
            Dim intQtyFactor As String
            Dim strMaturity As String
            Dim strFutOptType As String
            Dim intTotalCount As Integer
            Dim strPriceUnit As String
            Dim strPriceLot As String 'mnimum tradible lot f ace
            oContextData = New Object
            intValCount = theFileUploadForm.lstValidationFine.Items.Count
            dblTotal = theFileUploadForm.lstValidationFine.Items.Count
            ' strRemarks is module-level state and is cleared at the start of each run.
            strRemarks = ""
            Dim oRq As OMRequest = New OMRequest("om_publish_cf_positions_fu")
            Dim intNoCounter As Integer = 0
            For intNO = 0 To (intValCount - 1)
                Dim dblLS As Double = 0
                Dim dblSS As Double = 0
                Dim dblFinalSS As Double = 0
                Dim lngAvgP As Long = 0
                Call Progress_Bar(dblTotal, intNO + 1)
                Dim oNm As OMNM = New OMNM(oRq.OMgetRqMsg())
                strRecord = theFileUploadForm.lstValidationFine.Items(intNO)
                strTemp = Microsoft.VisualBasic.Split(strRecord, ",")

                ' A row is skipped when fields 10 and 12 are both zero and fields 14 and 16 cancel
                ' out, meaning there is no net position. Such rows are only counted, and the count
                ' is written to the log after the loop.
                If Val(strTemp(10)) = 0 And Val(strTemp(12)) = 0 And Val(strTemp(14)) - Val(strTemp(16)) = 0 Then
                    intNoCounter = intNoCounter + 1
                    GoTo endingLoop

                End If

                strContractCode = Trim(strTemp(7))

                ' With chkPostFixBroker ticked, the client code keeps its original case; the
                ' unticked branch upper-cases it.
                If theFileUploadForm.chkPostFixBroker.Checked = True Then
                    Call oNm.OMaddData(54001, Trim(strTemp(3)) & "-" & BrokerCode)
                    Call oNm.OMaddData(64050, "account-" & Trim(strTemp(3)) & "-" & BrokerCode)
                Else
                    Call oNm.OMaddData(54001, Trim(UCase(strTemp(3))))
                    Call oNm.OMaddData(64050, "account-" & Trim(UCase(strTemp(3))))
                End If
                Call oNm.OMaddData(63001, "ace_fo")
                Call oNm.OMaddData(10100, Trim(strTemp(6)))

                Dim rowACEContr As DataRow()
                ' The trimmed field 7 is matched against UniqueIdentifier, and only the first
                ' match is used.
                rowACEContr = ACEContractTable.Select("UniqueIdentifier='" & Trim(strContractCode) & "'")
                Dim strTradingLot As String = ""
                Dim strtradeUnit As String
                strPriceLot = "" 'empty it bcoz if not expired contract will  be empty
                If rowACEContr.Length > 0 Then
                    strTradingLot = rowACEContr(0)("TradingLot")

                    strPriceLot = rowACEContr(0)("TradingLot")
                    ' Double.Parse throws on a non-numeric TradingLot where Val would return 0, so
                    ' a bad value ends the run. A fractional lot in KG or MT is multiplied by
                    ' 1000, so 0.5 MT becomes 500. Whole-number lots and other units are used as
                    ' they stand.
                    If Math.Round(Val(strTradingLot), 0) <> Double.Parse(strTradingLot) Then
                        strtradeUnit = rowACEContr(0)("TradingUnit")
                        If strtradeUnit = "KG" Or strtradeUnit = "MT" Then
                            strTradingLot = rowACEContr(0)("TradingLot") * 1000
                        End If
                    End If

                    ' The difference of fields 14 and 16 is stored in a Long, so a fractional
                    ' difference is rounded to a whole number with banker's rounding (2.5 becomes
                    ' 2).
                    If Val(strTemp(14)) - Val(strTemp(16)) <> 0 Then
                        lngAvgP = Val(strTemp(14)) - Val(strTemp(16))
                    End If
                    ' Field 12 is used only when field 10 is zero, and the chosen field plus the
                    ' difference gives the net. Example: field 10 = 3, field 14 = 5 and field 16 =
                    ' 2 give 3 + 3 = 6, a long of 6. With field 10 = 0 and field 12 = -4, the same
                    ' difference gives -1, a short of 1.
                    If Val(strTemp(10)) <> 0 Then
                        dblFinalSS = Val(strTemp(10)) + lngAvgP
                    ElseIf Val(strTemp(12)) <> 0 Then
                        dblFinalSS = Val(strTemp(12)) + lngAvgP
                    ElseIf Val(strTemp(10)) = 0 And Val(strTemp(12)) = 0 Then
                        dblFinalSS = lngAvgP
                    End If
                    ' The sign picks the side: a negative net fills only the short quantity, a
                    ' positive net only the long one, and the other side stays 0.
                    If dblFinalSS < 0 Then
                        dblSS = Math.Abs(dblFinalSS)
                    End If

                    If dblFinalSS > 0 Then
                        dblLS = Math.Abs(dblFinalSS)
                    End If
                    If Val(dblLS) <> 0 Then

                        ' Example: a long of 6, trading lot 10 and field 18 = 1.5 give 54041 = 60
                        ' and 54043 = 60 × 1.5 × 100 = 9000.
                        Call oNm.OMaddData(54041, CStr(dblLS * strTradingLot))
                        Call oNm.OMaddData(54043, CStr(dblLS * strTradingLot * Val(strTemp(18)) * 100))
                    Else
                        Call oNm.OMaddData(54041, "0")
                        Call oNm.OMaddData(54043, "0")
                    End If

                    If Val(dblSS) <> 0 Then

                        ' The short side uses the same formula, written to 54042 and 54044.
                        Call oNm.OMaddData(54042, CStr(dblSS * strTradingLot))
                        Call oNm.OMaddData(54044, CStr(dblSS * strTradingLot * Val(strTemp(18)) * 100))
                    Else
                        Call oNm.OMaddData(54042, "0")
                        Call oNm.OMaddData(54044, "0")
                    End If
                    ' Unlike the DGCX path, the product code comes from field 22 of each row, and
                    ' 54211 is NP rather than cf pos.
                    Call oNm.OMaddData(64030, Trim(strTemp(22)))
                    Call oNm.OMaddData(54211, "NP")
                    Call oNm.OMaddData(50100, CStr(getDateBOE(Now())))

                    Call oNm.OMaddData(63059, "1")

                    Call oNm.OMaddData(54247, Trim(SourceUserId))
                    Call oNm.OMaddData(64056, UserIdBroker)
                    ' Tag 32760 carries field 0, the zero-based row index and the row count,
                    ' comma-separated, alongside the CRqCb callback passed to addRq.
                    Call oNm.OMaddData(32760, Trim(strTemp(0)) & "," & intNO & "," & intValCount)
                    intTotalCount = intTotalCount + 1
                    Dim oReq_ACE As com.prideren.omne.om.OMRequest = oNestNexusEngine.addRq(oNm, oRqCb, oContextData)
                    oNm = Nothing
                Else
                    oNm = Nothing
                    ' An unmatched contract adds three lines to lstUpdationFailure: the reason,
                    ' the raw row and a separator.
                    theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the Contract file uploaded")
                    theFileUploadForm.lstUpdationFailure.Items.Add(theFileUploadForm.lstValidationFine.Items(intNO))
                    theFileUploadForm.lstUpdationFailure.Items.Add("----------------------------------------------")
                End If
endingLoop:
            Next
            ' Only the skipped zero rows are logged here; unmatched rows are reported in the
            ' failure list instead.
            If intNoCounter > 0 Then
                WriteLog("Buy and Sell Qty are ZERO in " & intNoCounter & " rows", "")
            End If
        Catch oExcep As Exception
            MsgBox(oExcep.Message)
        End Try

    End Function

    ''' <summary>
    ''' Uses the same ACE netting as ReqACEPS03File, but labels messages cf pos, sends them with
    ''' CRqCbNoResponseNeeded and leaves out the 32760 row tag. Unmatched contracts are dropped
    ''' without any report. With no Try/Catch, a parse or index error propagates to the caller after
    ''' earlier rows have been queued.
    ''' </summary>
    Public Function ReqACEPS03File_cf()
        Dim oRqCbNoRes As New modCallBack.CRqCbNoResponseNeeded
        Dim oContextData As New Object
        Dim strTemp() As String
        Dim dblTotal As Double
        Dim lngqty As Long
        Dim intValCount, intNO As Integer
        Dim strRecord As String
        Dim strContractCode As String
        Dim intFamNoLoop As Integer
        Dim intCorrUser As Integer
        Dim strLotsize As String
        Dim intQtyFactor As String
        Dim strMaturity As String
        Dim strFutOptType As String
        Dim intSentRows, intSkippedRows As Integer
        Dim strPriceUnit As String
        Dim strPriceLot As String 'mnimum tradible lot f ace
        intValCount = theFileUploadForm.lstValidationFine.Items.Count
        dblTotal = theFileUploadForm.lstValidationFine.Items.Count
        strRemarks = ""
        Dim oRq As OMRequest = New OMRequest("om_publish_cf_positions_fu")
        intSentRows = 0
        intSkippedRows = 0
        For intNO = 0 To (intValCount - 1)
            Dim dblLS As Double = 0
            Dim dblSS As Double = 0
            Dim dblFinalSS As Double = 0
            Dim lngAvgP As Long = 0
            Call Progress_Bar(dblTotal, intNO + 1)
            Dim oNm As OMNM = New OMNM(oRq.OMgetRqMsg())
            strRecord = theFileUploadForm.lstValidationFine.Items(intNO)
            strTemp = Microsoft.VisualBasic.Split(strRecord, ",")

            ' Applies the same no-net-position test as ReqACEPS03File; skipped rows are counted in
            ' intSkippedRows.
            If Val(strTemp(10)) = 0 And Val(strTemp(12)) = 0 And Val(strTemp(14)) - Val(strTemp(16)) = 0 Then
                intSkippedRows = intSkippedRows + 1
                GoTo endingLoop
            End If

            strContractCode = Trim(strTemp(7))

            If theFileUploadForm.chkPostFixBroker.Checked = True Then
                ' Both 54001 and the account in 64050 are upper-cased here.
                Call oNm.OMaddData(54001, Trim(UCase(strTemp(3))) & "-" & BrokerCode)
                Call oNm.OMaddData(64050, "account-" & Trim(UCase(strTemp(3))) & "-" & BrokerCode)
            Else
                Call oNm.OMaddData(54001, Trim(UCase(strTemp(3))))
                Call oNm.OMaddData(64050, "account-" & Trim(UCase(strTemp(3))))
            End If
            Call oNm.OMaddData(63001, "ace_fo")
            Call oNm.OMaddData(10100, Trim(strTemp(6)))

            Dim rowACEContr As DataRow()
            rowACEContr = ACEContractTable.Select("UniqueIdentifier='" & Trim(strContractCode) & "'")
            Dim strTradingLot As String = ""
            Dim strtradeUnit As String
            strPriceLot = "" 'empty it bcoz if not expired contract will  be empty
            If rowACEContr.Length > 0 Then
                strTradingLot = rowACEContr(0)("TradingLot")

                strPriceLot = rowACEContr(0)("TradingLot")
                ' Uses the same conversion: a fractional KG or MT lot is scaled by 1000, and a
                ' non-numeric lot throws.
                If Math.Round(Val(strTradingLot), 0) <> Double.Parse(strTradingLot) Then
                    strtradeUnit = rowACEContr(0)("TradingUnit")
                    If strtradeUnit = "KG" Or strtradeUnit = "MT" Then
                        strTradingLot = rowACEContr(0)("TradingLot") * 1000
                    End If
                End If

                If Val(strTemp(14)) - Val(strTemp(16)) <> 0 Then
                    lngAvgP = Val(strTemp(14)) - Val(strTemp(16))
                End If
                ' Netting matches ReqACEPS03File: field 10, else field 12, plus the rounded
                ' difference of fields 14 and 16, with the sign choosing long or short.
                If Val(strTemp(10)) <> 0 Then
                    dblFinalSS = Val(strTemp(10)) + lngAvgP
                ElseIf Val(strTemp(12)) <> 0 Then
                    dblFinalSS = Val(strTemp(12)) + lngAvgP
                ElseIf Val(strTemp(10)) = 0 And Val(strTemp(12)) = 0 Then
                    dblFinalSS = lngAvgP
                End If
                If dblFinalSS < 0 Then
                    dblSS = Math.Abs(dblFinalSS)
                End If

                If dblFinalSS > 0 Then
                    dblLS = Math.Abs(dblFinalSS)
                End If
                If Val(dblLS) <> 0 Then

                    Call oNm.OMaddData(54041, CStr(dblLS * strTradingLot))
                    Call oNm.OMaddData(54043, CStr(dblLS * strTradingLot * Val(strTemp(18)) * 100))

                Else
                    Call oNm.OMaddData(54041, "0")
                    Call oNm.OMaddData(54043, "0")
                End If

                If Val(dblSS) <> 0 Then

                    Call oNm.OMaddData(54042, CStr(dblSS * strTradingLot))
                    Call oNm.OMaddData(54044, CStr(dblSS * strTradingLot * Val(strTemp(18)) * 100))

                Else
                    Call oNm.OMaddData(54042, "0")
                    Call oNm.OMaddData(54044, "0")
                End If
                ' The product code from field 22 and the label cf pos set these messages apart
                ' from the NP messages of ReqACEPS03File.
                Call oNm.OMaddData(64030, Trim(strTemp(22)))
                Call oNm.OMaddData(54211, "cf pos")
                Call oNm.OMaddData(50100, CStr(getDateBOE(Now())))


                Call oNm.OMaddData(63059, "1")

                Call oNm.OMaddData(54247, Trim(SourceUserId))
                Call oNm.OMaddData(64056, UserIdBroker)

                intSentRows = intSentRows + 1
                Dim oReq_ACE As com.prideren.omne.om.OMRequest = oNestNexusEngine.addRq(oNm, oRqCbNoRes, oContextData)

            End If
endingLoop:
            ' The line sits after the label, so the message reference is released on every path,
            ' including skipped and unmatched rows.
            oNm = Nothing
        Next

    End Function


End Module
