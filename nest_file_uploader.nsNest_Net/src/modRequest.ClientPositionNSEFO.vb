' Turns each validated upload row into a client position request and queues it on the
' order-management engine. ReqClientPositionNSEFO walks the rows in the form's validation list and
' splits each one on commas. It then scales the strike, widens a two-digit expiry year, and finds
' the matching contract in the row segment's contract table. Quantities and prices are converted
' into that segment's integer units, and one request per row goes out through a single shared
' callback object. Rows with no matching contract go to the failure list instead, and Option
' Strict is off because DataRow items and list entries, typed Object, are compared and assigned
' through late binding.
Option Strict Off
Option Explicit On
Imports ENCDECLib
Imports System
Imports System.IO
Imports System.Data
Imports System.Data.SqlClient
Imports System.Math
Imports com.prideren.omne.om
Partial Module modRequest
    ''' <summary>
    ''' Reads the contract tables and the module-level broker and user values, so these must be
    ''' filled before it is called.
    ''' </summary>
    Function ReqClientPositionNSEFO() As Object
        Dim n As Integer
        Dim datarow_n() As DataRow
        ' Declared outside the loop, so these keep the previous row's contract values; they are
        ' read only for segments that set them earlier in the same row.
        Dim lotsize As Long
        Dim l_PNum As Double
        Dim l_PDen As Double
        Dim l_GNum As Double
        Dim l_GDen As Double
        Try
            Dim l_CallBack As New modCallBack.CRqCb
            Dim l_OUserData As New Object
            Dim str() As String
            Dim str_currentnse As String

            Dim l_Retailer As Double
            Dim kk As Integer

            ' kk bounds the loop and l_Retailer is the same count passed to the progress bar as
            ' its total.
            kk = theFileUploadForm.lstValidationFine.Items.Count
            l_Retailer = theFileUploadForm.lstValidationFine.Items.Count
            ' One request template serves every row; each row takes a fresh message from it
            ' through OMgetRqMsg.
            Dim l_OMRequest As New OMRequest("om_publish_cf_positions_fu")

            Dim InWeights As String = ""
            ' INWEIGHTS is consulted only for ncx_fo rows, where it decides whether quantities are
            ' multiplied by lot size.
            fetche_config_value("INWEIGHTS", InWeights)

            For n = 0 To (kk - 1)
                str_currentnse = theFileUploadForm.lstValidationFine.Items.Item(n)
                ' Progress advances before the skip test, so skipped rows still move the bar.
                Progress_Bar(l_Retailer, n + 1)
                str = Split(str_currentnse, ",")
                ' Rows whose fields 7 and 9 both evaluate to zero are skipped with no request and
                ' no failure entry. Val also gives 0 for non-numeric text, so such rows are
                ' skipped too.
                If (Val(str(7)) = 0 And Val(str(9)) = 0) Then
                    GoTo Label1
                End If
                Dim o_OMRequest As New OMNM(l_OMRequest.OMgetRqMsg())
                Dim strike_no As Long = 0
                Dim strA As Object
                Dim strMonthCode As String

                ' Futures carry strike -1; option strikes are scaled to the segment's integer
                ' form, for example 1.25 on cde_fo becomes 12500000 and 5100 on nse_fo becomes
                ' 510000.
                If (Mid(str(3), 1, 3) = "FUT") Then
                    strike_no = -1
                ElseIf (Mid(str(3), 1, 3) = "OPT") Then

                    If (str(1) = "cde_fo" Or str(1) = "bcs_fo") Then
                        strike_no = Val(str(5)) * 10 ^ 7
                    ElseIf (str(1) = "mcx_sx") Then
                        strike_no = Val(str(5)) * 10000
                    Else
                        strike_no = Val(str(5)) * 100
                    End If
                End If

                If (str(1) <> "nsel_sm") Then
                    strA = Split(Trim(str(4)), "-")
                    ' A two-digit year gets the current century prefix, so "28-mar-24" becomes
                    ' "28-MAR-2024". An expiry with fewer than three hyphen-separated parts raises
                    ' an exception that ends the whole loop through the Catch.
                    If ((Len(strA(2)) <> 4) AndAlso (Len(strA(2)) = 2)) Then
                        strMonthCode = Mid(CStr(Year(Now)), 1, 2)
                        strA(2) = strMonthCode & strA(2)
                        str(4) = UCase(strA(0) & "-" & strA(1) & "-" & strA(2))
                    End If
                End If

                Dim tokr_no As String = ""
                If (str(1) = "nse_fo") Then ' these values will fetch from Contract File  at the time reading
                    ' The filter appends one space after the trimmed instrument name, so the
                    ' table's InstrumentName must end in that space to match. Strike is compared
                    ' as the scaled value.
                    datarow_n = ContractTable.Select("InstrumentName='" & Trim(str(3)) & " " & "' AND Symbol='" & Trim(str(2)) & "' AND ExpiryDate='" & Trim(str(4)) & "' AND StrikePrice ='" & Val(strike_no) & "' and OptionType='" & Trim(str(6)) & "'")
                ElseIf (str(1) = "ncx_fo") Then
                    datarow_n = ncdexContractTable.Select("InstrumentName='" & Trim(str(3)) & " " & "' AND Symbol='" & Trim(str(2)) & "' AND ExpiryDate='" & Trim(str(4)) & "' AND StrikePrice ='" & Val(strike_no) & "' and OptionType='" & Trim(str(6)) & "'")
                ElseIf (str(1) = "mcx_fo") Then
                    datarow_n = mcxContractTable.Select("InstrumentName='" & Trim(str(3)) & " " & "' AND Symbol='" & Trim(str(2)) & "' AND ExpiryDate='" & Trim(str(4)) & "' AND StrikePrice ='" & Val(strike_no) & "' and OptionType='" & Trim(str(6)) & "'")
                ElseIf (str(1) = "mcx_sx") Then
                    datarow_n = mcxsxContractTable.Select("InstrumentName='" & Trim(str(3)) & " " & "' AND Symbol='" & Trim(str(2)) & "' AND ExpiryDate='" & Trim(str(4)) & "' AND StrikePrice ='" & Val(strike_no) & "' and OptionType='" & Trim(str(6)) & "'")
                ElseIf (str(1) = "cde_fo") Then
                    datarow_n = CDContractTable.Select("InstrumentName='" & Trim(str(3)) & " " & "' AND Symbol='" & Trim(str(2)) & "' AND ExpiryDate='" & Trim(str(4)) & "' AND StrikePrice ='" & Val(strike_no) & "' and OptionType='" & Trim(str(6)) & "'")
                ElseIf (str(1) = "bcs_fo") Then
                    datarow_n = bse_CDContractTable.Select("InstrumentName='" & Trim(str(3)) & " " & "' AND Symbol='" & Trim(str(2)) & "' AND ExpiryDate='" & Trim(str(4)) & "' AND StrikePrice ='" & Val(strike_no) & "' and OptionType='" & Trim(str(6)) & "'")
                ElseIf (str(1) = "nsel_sm") Then
                    ' nsel_sm contracts are matched on instrument and symbol only, ignoring
                    ' expiry, strike and option type.
                    datarow_n = NSELContractTable.Select("InstrumentName='" & Trim(str(3)) & " " & "' AND Symbol='" & Trim(str(2)) & "'")
                ElseIf (str(1) = "mcx_cmfo") Then

                    ' mcx_cmfo futures are looked up with strike 0 rather than the -1 used
                    ' elsewhere.
                    If (Mid(str(3), 1, 3) = "FUT") Then
                        strike_no = 0
                    End If

                    datarow_n = ContractTableMCXFO.Select("InstrumentName='" & Trim(str(3)) & " " & "' AND Symbol='" & Trim(str(2)) & "' AND ExpiryDate='" & Trim(UCase(str(4))) & "' AND StrikePrice ='" & Val(strike_no) & "' and OptionType='" & Trim(str(6)) & "'")
                ElseIf (str(1) = "bse_com") Then
                    datarow_n = BCX_CO_ContractTable.Select("InstrumentName='" & Trim(str(3)) & " " & "' AND Symbol='" & Trim(str(2)) & "' AND ExpiryDate='" & Trim(UCase(str(4))) & "' AND StrikePrice ='" & Val(strike_no) & "' and OptionType='" & Trim(str(6)) & "'")
                ElseIf (str(1) = "nse_com") Then
                    datarow_n = NSE_CO_ContractTable.Select("InstrumentName='" & Trim(str(3)) & " " & "' AND Symbol='" & Trim(str(2)) & "' AND ExpiryDate='" & Trim(UCase(str(4))) & "' AND StrikePrice ='" & Val(strike_no) & "' and OptionType='" & Trim(str(6)) & "'")
                End If

                ' Only the first matching contract row is used; no match sends the row to the
                ' failure list.
                If datarow_n.Length > 0 Then
                    tokr_no = datarow_n(0).Item("Token").ToString
                    If (str(1) = "mcx_fo" Or str(1) = "ncx_fo" Or str(1) = "mcx_sx" Or str(1) = "nsel_sm") Then
                        lotsize = CLng(datarow_n(0).Item("LotSize"))

                        ' An empty or zero factor is treated as 1, which keeps the divisions below
                        ' from dividing by zero.
                        If (datarow_n(0).Item("PriceNum") = "" OrElse datarow_n(0).Item("PriceNum") = 0) Then
                            l_PNum = 1
                        Else
                            l_PNum = CDbl(datarow_n(0).Item("PriceNum"))
                        End If

                        If (datarow_n(0).Item("PriceDen") = "" OrElse datarow_n(0).Item("PriceDen") = 0) Then
                            l_PDen = 1
                        Else
                            l_PDen = CDbl(datarow_n(0).Item("PriceDen"))
                        End If

                        If (datarow_n(0).Item("GeneralNum") = "" OrElse datarow_n(0).Item("GeneralNum") = 0) Then
                            l_GNum = 1
                        Else
                            l_GNum = CDbl(datarow_n(0).Item("GeneralNum"))
                        End If

                        If (datarow_n(0).Item("GeneralDen") = "" OrElse datarow_n(0).Item("GeneralDen") = 0) Then
                            l_GDen = 1
                        Else
                            l_GDen = CDbl(datarow_n(0).Item("GeneralDen"))
                        End If
                    End If

                    Dim L_Precision, L_Multiplier As Integer

                    ' Currency segments read precision and multiplier from the contract, while
                    ' mcx_sx fixes precision at 4; other segments leave both at 0 and do not use
                    ' them.
                    If (str(1) = "cde_fo" Or str(1) = "bcs_fo") Then
                        L_Precision = Integer.Parse(datarow_n(0).Item("Precision").ToString)
                        L_Multiplier = CInt(datarow_n(0).Item("Multiplier"))
                    ElseIf (str(1) = "mcx_sx") Then
                        L_Precision = 4
                    End If

                    ' When the form's postfix option is checked, the client code and the account
                    ' name both get "-" plus BrokerCode appended.
                    If (theFileUploadForm.chkPostFixBroker.Checked) Then
                        o_OMRequest.OMaddData(54001, Trim(UCase(str(0))) & "-" & BrokerCode)
                    Else
                        o_OMRequest.OMaddData(54001, Trim(UCase(str(0))))
                    End If

                    If (theFileUploadForm.chkPostFixBroker.Checked) Then
                        o_OMRequest.OMaddData(64050, "account" & "-" & Trim(UCase(str(0))) & "-" & BrokerCode)
                    Else
                        o_OMRequest.OMaddData(64050, "account" & "-" & Trim(UCase(str(0))))
                    End If

                    o_OMRequest.OMaddData(63001, Trim(str(1)))
                    o_OMRequest.OMaddData(10100, Trim(tokr_no))

                    ' Quantities become units by multiplying by lot size. Prices are multiplied by
                    ' 100 and divided by both contract ratios: price 100 with general ratio 10 and
                    ' price ratio 1 gives 1000.
                    If (str(1) = "mcx_fo" Or str(1) = "nsel_sm") Then
                        o_OMRequest.OMaddData(54041, CStr(Val(str(7)) * lotsize))
                        o_OMRequest.OMaddData(54043, CStr(Val(str(8)) * 100 / ((l_GNum / l_GDen) * (l_PNum / l_PDen))))

                        o_OMRequest.OMaddData(54042, CStr(Val(str(9)) * lotsize))
                        o_OMRequest.OMaddData(54044, CStr(Val(str(10)) * 100 / ((l_GNum / l_GDen) * (l_PNum / l_PDen))))

                    ElseIf (str(1) = "ncx_fo") Then

                        ' An INWEIGHTS value other than N or Y adds no quantity or price tags for
                        ' ncx_fo.
                        If (UCase(InWeights) = "N") Then
                            o_OMRequest.OMaddData(54041, CStr(Val(str(7)) * lotsize))
                            o_OMRequest.OMaddData(54043, CStr(Val(str(8)) * 100 / ((l_GNum / l_GDen) * (l_PNum / l_PDen))))

                            o_OMRequest.OMaddData(54042, CStr(Val(str(9)) * lotsize))
                            o_OMRequest.OMaddData(54044, CStr(Val(str(10)) * 100 / ((l_GNum / l_GDen) * (l_PNum / l_PDen))))
                        ElseIf (UCase(InWeights) = "Y") Then
                            o_OMRequest.OMaddData(54041, CStr(Val(str(7))))
                            o_OMRequest.OMaddData(54043, CStr(Val(str(8)) * 100 / ((l_GNum / l_GDen) * (l_PNum / l_PDen))))

                            o_OMRequest.OMaddData(54042, CStr(Val(str(9))))
                            o_OMRequest.OMaddData(54044, CStr(Val(str(10)) * 100 / ((l_GNum / l_GDen) * (l_PNum / l_PDen))))
                        End If


                    ElseIf (str(1) = "mcx_sx") Then ''this should be the yes ,here the client input value is 1.4 then multiply by power(10,Precision)
                        o_OMRequest.OMaddData(54041, CStr(Val(str(7)) * lotsize))
                        ' Prices are scaled by 10^4 instead of 100, so 1.4 with unit ratios
                        ' becomes 14000.
                        o_OMRequest.OMaddData(54043, CStr(Val(str(8)) * 10 ^ L_Precision / ((l_GNum / l_GDen) * (l_PNum / l_PDen))))
                        o_OMRequest.OMaddData(54042, CStr(Val(str(9)) * lotsize))
                        o_OMRequest.OMaddData(54044, CStr(Val(str(10)) * 10 ^ L_Precision / ((l_GNum / l_GDen) * (l_PNum / l_PDen))))
                    ElseIf (str(1) = "cde_fo") Then
                        o_OMRequest.OMaddData(54041, CStr(Val(str(7))))
                        ' Precision 4 and multiplier 1000 turn 1.4 into 1.4 * 10000 / 1 = 14000.
                        o_OMRequest.OMaddData(54043, CStr(Val(str(8)) * 10 ^ L_Precision / (L_Multiplier / 1000)))
                        o_OMRequest.OMaddData(54042, CStr(Val(str(9))))
                        o_OMRequest.OMaddData(54044, CStr(Val(str(10)) * 10 ^ L_Precision / (L_Multiplier / 1000)))
                    ElseIf (str(1) = "bcs_fo") Then
                        o_OMRequest.OMaddData(54041, CStr(Val(str(7))))
                        ' Unlike cde_fo, the multiplier is not divided by 1000 first, so precision
                        ' 4 and multiplier 1 also give 14000 for 1.4.
                        o_OMRequest.OMaddData(54043, CStr(Val(str(8)) * (10 ^ L_Precision / L_Multiplier)))
                        o_OMRequest.OMaddData(54042, CStr(Val(str(9))))
                        o_OMRequest.OMaddData(54044, CStr(Val(str(10)) * (10 ^ L_Precision / L_Multiplier)))
                    Else
                        ' Remaining segments, including nse_fo, pass quantities as given and
                        ' multiply prices by 100, so 250.5 becomes 25050.
                        o_OMRequest.OMaddData(54041, CStr(Val(str(7))))
                        o_OMRequest.OMaddData(54043, CStr(Val(str(8)) * 100))

                        o_OMRequest.OMaddData(54042, CStr(Val(str(9))))
                        o_OMRequest.OMaddData(54044, CStr(Val(str(10)) * 100))
                    End If

                    o_OMRequest.OMaddData(64030, Trim(str(11)))
                    o_OMRequest.OMaddData(54211, "NP")

                    ' Field 12 is optional. Its value is used only for SUPER_ADMIN users and only
                    ' when not blank; otherwise UserIdBroker is used.
                    If (UBound(str) >= 12) Then
                        If (Str_UserType = "SUPER_ADMIN" And Trim(str(12)) <> "") Then
                            o_OMRequest.OMaddData(64056, Trim(str(12)))
                        Else
                            o_OMRequest.OMaddData(64056, UserIdBroker)
                        End If

                    Else
                        o_OMRequest.OMaddData(64056, UserIdBroker)
                    End If

                    o_OMRequest.OMaddData(54247, Trim(SourceUserId))
                    o_OMRequest.OMaddData(50100, CStr(getDateBOE(Now)))
                    o_OMRequest.OMaddData(63059, "1")
                    ' Sends the zero-based row index and the total row count, for example "0,25"
                    ' for the first of 25 rows.
                    o_OMRequest.OMaddData(32760, n & "," & kk)
                    ' The request is queued with the shared callback and user-data object; the
                    ' local reference is then dropped so the next row starts from a new message.
                    Dim o_ONRequest As OMRequest = oNestNexusEngine.addRq(o_OMRequest, l_CallBack, l_OUserData)
                    o_OMRequest = Nothing
                Else
                    o_OMRequest = Nothing
                    ' Each failed row adds three entries: the reason, the original row text and a
                    ' separator line.
                    theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the Contract file uploaded")
                    theFileUploadForm.lstUpdationFailure.Items.Add(theFileUploadForm.lstValidationFine.Items.Item(n))
                    theFileUploadForm.lstUpdationFailure.Items.Add("----------------------------------------------")
                End If

Label1:
            Next

        Catch ex As Exception
            ' Any exception shows its message and stops the loop, so no later rows are processed.
            MsgBox(ex.Message)
        End Try
    End Function

End Module
