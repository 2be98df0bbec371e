' Each function here reads the comma-separated rows held in theFileUploadForm.lstValidationFine,
' skips rows whose two quantity columns are both zero, and resolves the row's instrument to a
' token. For each resolved row it fills an OMNM message with numbered fields and hands it to
' oNestNexusEngine. ReqClientPositionDGCX and ReqClientPositionNSE build messages from the
' "om_publish_cf_positions_fu" request template and submit them through addRq with a CRqCb
' callback. ReqClientPositionNSEFO_cf builds bare messages and calls sendMsg. Progress_Bar is
' advanced once per row, and any exception ends that function's loop with a single message box.
Imports Microsoft.VisualBasic
Imports System
Imports System.IO
Imports System.Data
Imports System.Web
Imports System.Windows.Forms
Imports com.prideren.omne
Imports com.prideren.omne.om
Imports com.prideren.expander

Partial Module modRequest

    ''' <summary>
    ''' Row columns: 0 client code, 1 UniqueIdentifier, 2 and 3 the "B" quantity and price, 4 and 5
    ''' the "S" quantity and price, 6 the value for field 64030, and an optional 7 overriding field
    ''' 64056. Rows with no matching contract are listed in lstUpdationFailure.
    ''' </summary>
    Public Function ReqClientPositionDGCX()
        Try
            Dim theRqCb As New CRqCb
            Dim oCx As New Object
            Dim lCount As Integer
            Dim iCount As Double
            Dim tempToken As String
            Dim i, j As Integer
            Dim strvalues, temp1 As String
            Dim strvalues1() As String
            Dim dr() As DataRow
            Dim lotsize As Long
            Dim precision As Integer
            ' Both counters hold the same row count; iCount is the Double form passed to
            ' Progress_Bar as the total.
            lCount = theFileUploadForm.lstValidationFine.Items.Count
            iCount = theFileUploadForm.lstValidationFine.Items.Count
            ' One request template is created before the loop, and each row's message is built
            ' from its OMgetRqMsg.
            Dim theRqDes As New OMRequest("om_publish_cf_positions_fu")
            For j = 0 To lCount - 1
                strvalues = theFileUploadForm.lstValidationFine.Items(j)
                modGeneral.Progress_Bar(iCount, (j + 1))
                strvalues1 = Split(strvalues, ",")
                ' And evaluates both sides, so a row with fewer than five columns throws here and
                ' the outer Catch abandons the remaining rows.
                If Val(strvalues1(2)) = 0 And Val(strvalues1(4)) = 0 Then
                    Continue For
                End If
                Dim theNew As New OMNM(theRqDes.OMgetRqMsg)

                ' The lookup matches the trimmed identifier exactly, and only the first matching
                ' contract row is used.
                dr = modDataset.DGCXContractTable.Select("UniqueIdentifier='" & Trim(strvalues1(1)) & "'")
                If dr.Length > 0 Then
                    tempToken = dr(0).Item("Token").ToString()
                    ' LotSize and Precision go through their string forms and are converted
                    ' implicitly, so a non-numeric value throws and stops the loop.
                    lotsize = dr(0).Item("LotSize").ToString()
                    precision = dr(0).Item("Precision").ToString()
                    ' With the box checked the code becomes, e.g., client "abc" with BrokerCode
                    ' "B1" giving "ABC-B1", and field 64050 below becomes "account-ABC-B1".
                    If theFileUploadForm.chkPostFixBroker.Checked Then
                        theNew.OMaddData(54001, Trim(UCase(strvalues1(0))) & "-" & BrokerCode)

                    Else
                        theNew.OMaddData(54001, Trim(UCase(strvalues1(0))))
                    End If
                    If theFileUploadForm.chkPostFixBroker.Checked Then
                        theNew.OMaddData(64050, "account-" & Trim(UCase(strvalues1(0))) & "-" & BrokerCode)
                    Else
                        theNew.OMaddData(64050, "account-" & Trim(UCase(strvalues1(0))))
                    End If
                    theNew.OMaddData(63001, "dgx_fo")
                    theNew.OMaddData(10100, Trim(tempToken))
                    ' ElseIf sends only one side: when both quantities are non-zero, only the "B"
                    ' columns 2 and 3 are sent.
                    If Val(strvalues1(2)) <> 0 Then
                        theNew.OMaddData(12003, "B")
                        theNew.OMaddData(54041, Val(strvalues1(2)) * lotsize)
                        ' The price is scaled by 10^precision and the lot size, e.g. price 12.5,
                        ' precision 2, lot size 10 gives 12.5 * 100 * 10 = 12500; the quantity is
                        ' 3 lots * 10 = 30.
                        theNew.OMaddData(54043, Val(strvalues1(3)) * ((10 ^ precision)) * lotsize)
                    ElseIf Val(strvalues1(4)) <> 0 Then
                        theNew.OMaddData(12003, "S")
                        theNew.OMaddData(54042, Val(strvalues1(4)) * lotsize)
                        theNew.OMaddData(54044, Val(strvalues1(5)) * ((10 ^ precision)) * lotsize)
                    End If
                    theNew.OMaddData(64030, Trim(strvalues1(6)))
                    theNew.OMaddData(54211, "NP")
                    ' The override column is used only for a SUPER_ADMIN user with a non-blank
                    ' value; every other case falls back to UserIdBroker.
                    If UBound(strvalues1) > 6 Then
                        If Str_UserType = "SUPER_ADMIN" AndAlso Trim(strvalues1(7)) <> "" Then
                            theNew.OMaddData(64056, Trim(strvalues1(7)))
                        Else
                            theNew.OMaddData(64056, UserIdBroker)
                        End If
                    Else
                        theNew.OMaddData(64056, UserIdBroker)
                    End If
                    theNew.OMaddData(54247, Trim(SourceUserId))
                    theNew.OMaddData(50100, getDateBOE(Now()))
                    theNew.OMaddData(63059, "1")

                    ' Field 32760 carries the zero-based row index and total, e.g. "4,10" for the
                    ' fifth of ten rows.
                    theNew.OMaddData(32760, j & "," & lCount)
                    ' The message is queued with theRqCb as callback; the returned request is not
                    ' used here.
                    Dim rqNest2 As OMRequest = oNestNexusEngine.addRq(theNew, theRqCb, oCx)
                    theNew = Nothing
                Else
                    theNew = Nothing
                    ' The failure entry repeats the raw row text after the prefix.
                    theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the Contract file uploaded " & theFileUploadForm.lstValidationFine.Items(j))

                End If
            Next


        Catch exp As Exception
            ' Rows already queued before the exception stay queued; the rows after it are not
            ' processed.
            MsgBox(exp.Message)
        End Try

    End Function
    ''' <summary>
    ''' Row columns: 0 client, 1 segment code, 2 symbol, 3 instrument name, 4 expiry, 5 strike, 6
    ''' option type, 7 and 8 the first quantity and price, 9 and 10 the second quantity and price,
    ''' 11 the value for field 64030, and an optional 12 overriding field 64056. Both sides are
    ''' always sent. Rows with no matching contract are dropped without a failure entry.
    ''' </summary>
    Public Function ReqClientPositionNSEFO_cf()
        Try
            Dim tempval As DataRow()
            Dim theRqCb As New CRqCb
            Dim oCx As New Object
            Dim lCount As Integer
            Dim iCount As Double
            Dim tempToken As String
            Dim i, j, k As Integer
            Dim Exchange As String
            Dim strvalues As String
            Dim strvalues1() As String
            Dim tempstrike, tempfinstrname, tempsymbol, Finstrname As String
            Dim temp1 As String
            Dim strikeprice As Long
            Dim lotsize As Long
            Dim multiplier As Integer
            Dim precision As Integer
            Dim tempexp, tempexp1, tempexp2, tempexp3 As String

            Dim arydate As Object
            Dim temparrydate1, temparrydate2 As String

            lCount = theFileUploadForm.lstValidationFine.Items.Count
            iCount = theFileUploadForm.lstValidationFine.Items.Count


            For i = 0 To lCount - 1
                strvalues = theFileUploadForm.lstValidationFine.Items(i)
                modGeneral.Progress_Bar(iCount, (i + 1))

                strvalues1 = Split(strvalues, ",")
                ' A row is skipped only when both quantities are zero, so rows need at least ten
                ' columns to get this far.
                If Val(strvalues1(7)) = 0 And Val(strvalues1(9)) = 0 Then
                    Continue For

                End If
                Dim theNew As New OMNM
                strikeprice = 0
                ' Futures use strike -1. Option strikes are scaled by segment: cde_fo by 10^7,
                ' mcx_sx by 10^4, and others by 100, e.g. 105.5 on nse_fo becomes 10550. Any other
                ' instrument prefix keeps strike 0, and assigning to Long rounds fractional
                ' results.
                If Mid(strvalues1(3), 1, 3) = "FUT" Then
                    strikeprice = -1
                ElseIf Mid(strvalues1(3), 1, 3) = "OPT" Then

                    If strvalues1(1) = "cde_fo" Then
                        strikeprice = Val(strvalues1(5)) * 10000000
                    ElseIf strvalues1(1) = "mcx_sx" Then
                        strikeprice = Val(strvalues1(5)) * 10000
                    Else
                        strikeprice = Val(strvalues1(5)) * 100
                    End If

                End If
                Dim pos1, pos2, pos3, pos4 As Double
                Dim tempexp5 As String
                ' The expiry must split into three dash-separated parts. A two-digit year gets the
                ' first two digits of the current year prefixed, and the rebuilt string is
                ' uppercased. Years of any other length are left as they are.
                arydate = Split(Trim(strvalues1(4)), "-")
                If Len(arydate(2)) <> 4 Then
                    If Len(arydate(2)) = 2 Then
                        tempexp5 = Mid(Year(Now()), 1, 2)
                        arydate(2) = tempexp5 & arydate(2)
                        strvalues1(4) = UCase(arydate(0) & "-" & arydate(1) & "-" & arydate(2))

                    End If
                End If
                Dim dr() As DataRow = Nothing
                tempToken = ""
                ' dr is only assigned inside these branches, so a row whose column 1 is none of
                ' these six segments finds no contract.
                If strvalues1(1) = "nse_fo" Then
                    ' The lookup needs the strike in the same scaled form as the contract table,
                    ' so a futures row matches only a contract stored with StrikePrice -1.
                    dr = modDataset.ContractTable.Select("InstrumentName='" & Trim(strvalues1(3)) & " ' AND Symbol='" & Trim(strvalues1(2)) & "' AND ExpiryDate='" & Trim(strvalues1(4)) & "' AND StrikePrice ='" & Val(strikeprice) & "' and OptionType='" & Trim(strvalues1(6)) & "'")
                ElseIf strvalues1(1) = "ncx_fo" Then
                    dr = modDataset.ncdexContractTable.Select("InstrumentName='" & Trim(strvalues1(3)) & " ' AND Symbol='" & Trim(strvalues1(2)) & "' AND ExpiryDate='" & Trim(strvalues1(4)) & "' AND StrikePrice ='" & Val(strikeprice) & "' and OptionType='" & Trim(strvalues1(6)) & "'")
                ElseIf strvalues1(1) = "mcx_fo" Then
                    dr = modDataset.mcxContractTable.Select("InstrumentName='" & Trim(strvalues1(3)) & " ' AND Symbol='" & Trim(strvalues1(2)) & "' AND ExpiryDate='" & Trim(strvalues1(4)) & "' AND StrikePrice ='" & Val(strikeprice) & "' and OptionType='" & Trim(strvalues1(6)) & "'")
                ElseIf strvalues1(1) = "mcx_sx" Then
                    dr = modDataset.mcxsxContractTable.Select("InstrumentName='" & Trim(strvalues1(3)) & " ' AND Symbol='" & Trim(strvalues1(2)) & "' AND ExpiryDate='" & Trim(strvalues1(4)) & "' AND StrikePrice ='" & Val(strikeprice) & "' and OptionType='" & Trim(strvalues1(6)) & "'")
                ElseIf strvalues1(1) = "cde_fo" Then
                    dr = modDataset.CDContractTable.Select("InstrumentName='" & Trim(strvalues1(3)) & " ' AND Symbol='" & Trim(strvalues1(2)) & "' AND ExpiryDate='" & Trim(strvalues1(4)) & "' AND StrikePrice ='" & Val(strikeprice) & "' and OptionType='" & Trim(strvalues1(6)) & "'")
                ElseIf strvalues1(1) = "nsel_sm" Then
                    ' nsel_sm matches on instrument name and symbol alone; expiry, strike and
                    ' option type are ignored.
                    dr = modDataset.NSELContractTable.Select("InstrumentName='" & Trim(strvalues1(3)) & " ' AND Symbol='" & Trim(strvalues1(2)) & "'")
                End If

                ' When no contract matched, the message is discarded and the row produces nothing.
                If dr IsNot Nothing AndAlso dr.Length > 0 Then
                    tempToken = dr(0).Item("Token").ToString()
                    ' These four segments read the lot size and four scaling factors. A blank or
                    ' zero factor becomes 1, so the price divisor used below is never zero.
                    If strvalues1(1) = "mcx_fo" Or strvalues1(1) = "ncx_fo" Or strvalues1(1) = "mcx_sx" Or strvalues1(1) = "nsel_sm" Then
                        lotsize = dr(0).Item("LotSize")
                        If dr(0).Item("PriceNum").ToString() = "" OrElse dr(0).Item("PriceNum") = 0 Then
                            pos1 = 1
                        Else
                            pos1 = dr(0).Item("PriceNum")
                        End If
                        If dr(0).Item("PriceDen").ToString() = "" OrElse dr(0).Item("PriceDen") = 0 Then
                            pos2 = 1
                        Else
                            pos2 = dr(0).Item("PriceDen")
                        End If

                        If dr(0).Item("GeneralNum").ToString() = "" OrElse dr(0).Item("GeneralNum") = 0 Then
                            pos3 = 1
                        Else
                            pos3 = dr(0).Item("GeneralNum")
                        End If
                        If dr(0).Item("GeneralDen").ToString() = "" OrElse dr(0).Item("GeneralDen") = 0 Then
                            pos4 = 1
                        Else
                            pos4 = dr(0).Item("GeneralDen")
                        End If

                    End If
                    If strvalues1(1) = "cde_fo" Then
                        ' Precision is read only for cde_fo, because that is the only segment
                        ' whose prices are scaled by it below.
                        precision = Integer.Parse(dr(0).Item("Precision").ToString())
                        multiplier = dr(0).Item("Multiplier")
                    End If

                    If theFileUploadForm.chkPostFixBroker.Checked Then
                        theNew.OMaddData(54001, Trim(UCase(strvalues1(0))) & "-" & BrokerCode)

                    Else
                        theNew.OMaddData(54001, Trim(UCase(strvalues1(0))))
                    End If
                    If theFileUploadForm.chkPostFixBroker.Checked Then
                        theNew.OMaddData(64050, "account-" & Trim(UCase(strvalues1(0))) & "-" & BrokerCode)

                    Else
                        theNew.OMaddData(64050, "account-" & Trim(UCase(strvalues1(0))))
                    End If
                    theNew.OMaddData(63001, Trim(strvalues1(1)))
                    theNew.OMaddData(10100, Trim(tempToken))
                    If strvalues1(1) = "mcx_fo" Or strvalues1(1) = "ncx_fo" Or strvalues1(1) = "mcx_sx" Or strvalues1(1) = "nsel_sm" Then
                        ' Quantities are multiplied by lot size. Prices are multiplied by 100 and
                        ' divided by (GeneralNum/GeneralDen)*(PriceNum/PriceDen), e.g. price 50
                        ' with GeneralNum 10 and the other factors 1 gives 50 * 100 / 10 = 500.
                        theNew.OMaddData(64770, Val(strvalues1(7)) * lotsize)
                        theNew.OMaddData(64772, (Val(strvalues1(8)) * 100) / ((pos3 / pos4) * (pos1 / pos2)))
                        theNew.OMaddData(64771, Val(strvalues1(9)) * lotsize)
                        theNew.OMaddData(64773, (Val(strvalues1(10)) * 100) / ((pos3 / pos4) * (pos1 / pos2)))


                    ElseIf strvalues1(1) = "cde_fo" Then
                        ' cde_fo quantities are sent as given and prices scaled by 10^precision,
                        ' e.g. 82.1234 with precision 4 becomes 821234.
                        theNew.OMaddData(64770, Val(strvalues1(7)))
                        theNew.OMaddData(64772, Val(strvalues1(8)) * (10 ^ precision))
                        theNew.OMaddData(64771, Val(strvalues1(9)))
                        theNew.OMaddData(64773, Val(strvalues1(10)) * (10 ^ precision))

                    Else
                        ' Every remaining segment, including nse_fo, sends quantities as given and
                        ' prices multiplied by 100.
                        theNew.OMaddData(64770, Val(strvalues1(7)))
                        theNew.OMaddData(64772, Val(strvalues1(8)) * 100)
                        theNew.OMaddData(64771, Val(strvalues1(9)))
                        theNew.OMaddData(64773, Val(strvalues1(10)) * 100)
                    End If
                    theNew.OMaddData(64030, Trim(strvalues1(11)))
                    theNew.OMaddData(54211, "cf pos")
                    ' The override column exists only when the row has at least thirteen columns.
                    If UBound(strvalues1) >= 12 Then
                        If Str_UserType = "SUPER_ADMIN" AndAlso Trim(strvalues1(12)) <> "" Then
                            theNew.OMaddData(64056, Trim(strvalues1(12)))
                        Else
                            theNew.OMaddData(64056, UserIdBroker)
                        End If
                    Else
                        theNew.OMaddData(64056, UserIdBroker)
                    End If
                    theNew.OMaddData(54247, Trim(SourceUserId))
                    theNew.OMaddData(50100, getDateBOE(Now()))
                    ' Field 63059 is the constant "1" here, whereas ReqClientPositionNSE takes it
                    ' from the row.
                    theNew.OMaddData(63059, "1")
                    ' Sent directly, without a request template, callback or the 32760 progress
                    ' field used by the other two functions.
                    oNestNexusEngine.sendMsg(theNew)
                    theNew = Nothing

                Else
                    theNew = Nothing

                End If
            Next
        Catch exp As Exception
            MsgBox(exp.Message)
        End Try
    End Function
    ''' <summary>
    ''' Row columns: 0 client, 1 the value for field 63001, 2 and 3 passed to GetToken, 4 and 5 the
    ''' first quantity and price, 6 and 7 the second quantity and price, 8 the value for field
    ''' 64030, 9 the value for field 63059, and an optional 10 overriding field 64056. Both sides
    ''' are sent, with prices multiplied by 100.
    ''' </summary>
    Public Function ReqClientPositionNSE()
        Try
            Dim theRqCb As New CRqCb
            Dim oCx As New Object
            Dim lCount As Integer
            Dim iCount As Double
            Dim tempToken As String
            Dim i, j As Integer
            Dim strvalues As String
            Dim strvalues1() As String
            lCount = theFileUploadForm.lstValidationFine.Items.Count
            iCount = theFileUploadForm.lstValidationFine.Items.Count
            Dim theRqDes As New OMRequest("om_publish_cf_positions_fu")
            For j = 0 To lCount - 1
                strvalues = theFileUploadForm.lstValidationFine.Items(j)
                modGeneral.Progress_Bar(iCount, (j + 1))
                strvalues1 = Split(strvalues, ",")
                ' Both quantity columns are read before the check, so rows need at least seven
                ' columns.
                If Val(strvalues1(4)) = 0 And Val(strvalues1(6)) = 0 Then
                    Continue For
                End If
                Dim theNew As New OMNM(theRqDes.OMgetRqMsg)
                ' If the combo text matches neither option, tempToken is never assigned and stays
                ' Nothing. Nothing compares equal to "", so every row then lands in the failure
                ' list.
                If theFileUploadForm.cboOptions.Text = "Client Position Information - NSE" Then
                    tempToken = GetToken("NSE", Trim(strvalues1(2)), Trim(strvalues1(3)), "", "", 0, "", "", "", "", "", "")
                ElseIf theFileUploadForm.cboOptions.Text = "Client Position Information - MCXSX-CM" Then
                    tempToken = GetToken("MCXSX-EQ", Trim(strvalues1(2)), Trim(strvalues1(3)), "", "", 0, "", "", "", "", "", "")
                End If
                ' A row without a token adds three failure entries: the message, the raw row and a
                ' separator line.
                If tempToken <> "" Then
                    If theFileUploadForm.chkPostFixBroker.Checked Then
                        theNew.OMaddData(54001, Trim(UCase(strvalues1(0))) & "-" & BrokerCode)
                    Else
                        theNew.OMaddData(54001, Trim(UCase(strvalues1(0))))
                    End If
                    If theFileUploadForm.chkPostFixBroker.Checked Then
                        theNew.OMaddData(64050, "account-" & Trim(UCase(strvalues1(0))) & "-" & BrokerCode)
                    Else
                        theNew.OMaddData(64050, "account-" & Trim(UCase(strvalues1(0))))
                    End If
                    theNew.OMaddData(63001, Trim(strvalues1(1)))
                    theNew.OMaddData(10100, Trim(tempToken))
                    ' E.g. quantity 100 at price 245.5 sends 100 in field 54041 and 24550 in field
                    ' 54043.
                    theNew.OMaddData(54041, Val(strvalues1(4)))
                    theNew.OMaddData(54043, Val(strvalues1(5)) * 100)
                    theNew.OMaddData(54042, Val(strvalues1(6)))
                    theNew.OMaddData(54044, Val(strvalues1(7)) * 100)
                    theNew.OMaddData(64030, Trim(strvalues1(8)))
                    theNew.OMaddData(63059, Trim(strvalues1(9)))
                    theNew.OMaddData(54211, "NP")
                    If UBound(strvalues1) >= 10 Then
                        If Str_UserType = "SUPER_ADMIN" AndAlso Trim(strvalues1(10)) <> "" Then
                            theNew.OMaddData(64056, Trim(strvalues1(10)))
                        Else
                            theNew.OMaddData(64056, UserIdBroker)
                        End If
                    Else
                        theNew.OMaddData(64056, UserIdBroker)
                    End If

                    theNew.OMaddData(50100, getDateBOE(Now()))
                    theNew.OMaddData(54247, Trim(SourceUserId))
                    ' Same "index,total" progress field as in ReqClientPositionDGCX.
                    theNew.OMaddData(32760, j & "," & lCount)
                    Dim rqNest2 As OMRequest = oNestNexusEngine.addRq(theNew, theRqCb, oCx)
                    theNew = Nothing
                Else
                    theNew = Nothing
                    theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the Scripmaster file uploaded")
                    theFileUploadForm.lstUpdationFailure.Items.Add(theFileUploadForm.lstValidationFine.Items(j))
                    theFileUploadForm.lstUpdationFailure.Items.Add("----------------------------------------------")
                End If
            Next
        Catch exp As Exception
            MsgBox(exp.Message)
        End Try

    End Function

End Module
