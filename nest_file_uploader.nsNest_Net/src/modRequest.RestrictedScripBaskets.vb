' Creates and assigns restricted scrip baskets from the pipe-delimited rows in the upload form's
' lstValidationFine list, one row at a time, advancing Progress_Bar for each. The two create
' functions turn each row into an instrument token, looking it up in SecurityTable or
' NSELContractTable or getting it from GetToken. They put every token they find into a single OMNM
' message, add the basket name, product, broker and source user, and submit it once through
' oNestNexusEngine.addRq with a count-style callback. The assign function builds and submits a
' separate message for each row. Rows that cannot be resolved are listed in lstUpdationFailure.
Option Strict Off
Option Explicit On
Imports com.prideren.omne
Imports com.prideren.omne.om
Partial Module modRequest

    ''' <summary>
    ''' Each row is read as "Symbol|Series|...", and rows whose first field is blank are skipped.
    ''' The request is sent only if at least one row matched; otherwise the function logs and
    ''' returns before addRq.
    ''' </summary>
    Function ReqNSERestrictedScripBasket()
        Dim objCallBack As New modCallBack.CRqCb_Response_count_OnlyOne '- Response callback exit
        Dim obj As New Object

        Dim intcount As Integer = theFileUploadForm.lstValidationFine.Items.Count

        Dim arr As String
        Dim arr1() As String
        Dim tempstr As Double
        Dim ScripToken As String
        Dim i As Integer
        Dim flag As Boolean

        Dim DrContract() As DataRow

        flag = False

        tempstr = theFileUploadForm.lstValidationFine.Items.Count()

        ' The message is created once, before the loop, so the tokens from every row go into the
        ' same request.
        Dim om_req1 As New OMRequest("om_add_rest_scrip_basket")
        Dim om_nm1 As New OMNM(om_req1.OMgetRqMsg())

        Dim om_req As OMRequest

        ' i starts at the Integer default of 0, so the loop covers indexes 0 to intcount-1 and
        ' leaves i equal to intcount afterwards.
        Do While i <= (intcount - 1)
            arr = CStr(theFileUploadForm.lstValidationFine.Items.Item(i))
            Call Progress_Bar(tempstr, CInt(i + 1))
            arr1 = Split(arr, "|")
            If Trim(arr1(0)) <> "" Then

                ' A row with a non-blank first field but no second field throws here when arr1(1)
                ' is read.
                DrContract = SecurityTable.Select("Symbol='" & Trim(arr1(0)) & "' AND Series='" & Trim(arr1(1)) & "'")
                If DrContract.Length > 0 Then
                    flag = True
                    ' The same filter is run again and the Token of the first matching row is
                    ' used, so if several rows match, the others are ignored.
                    ScripToken = SecurityTable.Select("Symbol='" & Trim(arr1(0)) & "' AND Series='" & Trim(arr1(1)) & "'")(0)("Token").ToString()
                    om_nm1.OMaddData(10100, ScripToken)
                Else
                    theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the nnf_Security file uploaded " & arr1(0) & "," & arr1(1))
                End If
            End If

            i = i + 1
        Loop

        If flag = False Then
            WriteLog("No Rows to upload", "")
            Exit Function
        End If

        om_nm1.OMaddData(63001, "nse_cm")
        ' The basket name and product come from the form, as for the other restricted baskets.
        om_nm1.OMaddData(64029, Trim(theFileUploadForm.txtBasketName.Text))
        om_nm1.OMaddData(64030, Trim(theFileUploadForm.cmbProductCode.Text))
        om_nm1.OMaddData(64056, UserIdBroker)
        om_nm1.OMaddData(54247, Trim(SourceUserId))
        ' Because i equals intcount after the loop, five rows send "5,5".
        om_nm1.OMaddData(32760, i & "," & intcount)
        ' With five rows this stores 4.
        resp_count = intcount - 1

        om_req = oNestNexusEngine.addRq(om_nm1, objCallBack, obj)


        om_nm1 = Nothing

    End Function

    ''' <summary>
    ''' strExch is the default exchange. A sixth field (index 5) on a row replaces it, and the
    ''' replacement carries over to later rows and to the segment and basket fields added after the
    ''' loop. The expected row is instrument|symbol|expiry|strike|option type|exchange.
    ''' </summary>
    Function ReqNFORestrictedScripBasket(ByVal strExch As String)
        Dim objCallBack As New modCallBack.CRqCb_Response_count_OnlyOne '- Response callback exit
        Dim obj As New Object

        Dim arr As String
        Dim arr1() As String
        Dim arr3() As String
        Dim i As Integer
        Dim lngStrikePrice As Long
        Dim tempstr As Double
        Dim strExpd As String
        Dim strExpm As String
        Dim strExpy As String
        Dim strTempCM() As String
        Dim strToken As String
        Dim CheckRestrictedScripFlag As Boolean = False
        Dim NSELContractTableRow() As System.Data.DataRow

        Dim intcount As Integer = theFileUploadForm.lstValidationFine.Items.Count

        tempstr = theFileUploadForm.lstValidationFine.Items.Count()
        Dim OmUpload As String = "om_add_rest_scrip_basket_fu"


        Dim om_req1 As New OMRequest(OmUpload)
        Dim om_nm1 As New OMNM(om_req1.OMgetRqMsg())

        Dim om_req As OMRequest

        Do While i <= (intcount - 1)

            ' Cleared for every row so that a failed lookup cannot reuse the token from the row
            ' before.
            strToken = ""
            arr = CStr(theFileUploadForm.lstValidationFine.Items.Item(i))

            Call Progress_Bar(tempstr, CInt(i + 1))
            arr1 = Split(arr, "|")

            If UBound(arr1) >= 5 Then
                If arr1(5) <> "" Then
                    strExch = arr1(5)
                End If
            End If

            If Trim(arr1(0)) <> "" Then
                If strExch = "NSEL" Then
                    NSELContractTableRow = NSELContractTable.Select("InstrumentName='" & Trim(arr1(0)) & " ' AND Symbol='" & Trim(arr1(1)) & "'")

                    If (NSELContractTableRow.Length > 0) Then
                        strToken = NSELContractTableRow(0)("Token").ToString()

                    End If
                ElseIf strExch = "MCX" Or strExch = "NFO" Or strExch = "NCDEX" Then
                    ' For FUT the strike is -1. For OPT it is the strike field times 100, so
                    ' "250.5" becomes 25050. An OPT row with fewer than four fields keeps the
                    ' strike from an earlier row, or 0.
                    If Mid(arr1(0), 1, 3) = "FUT" Then
                        lngStrikePrice = -1
                    ElseIf Mid(arr1(0), 1, 3) = "OPT" Then
                        If UBound(arr1) < 3 Then
                        Else
                            lngStrikePrice = Val(arr1(3)) * 100
                        End If
                    End If

                    ' The expiry must have three dash-separated parts. A two-digit year takes its
                    ' century from the current year, so "28-MAR-24" becomes "28-MAR-2024" in the
                    ' 2000s.
                    arr3 = Split(Trim(arr1(2)), "-")
                    If Len(arr3(2)) <> 4 Then
                        If Len(arr3(2)) = 2 Then
                            strExpy = Mid(Year(Now), 1, 2)
                            arr3(2) = strExpy & arr3(2)
                            arr1(2) = UCase(arr3(0) & "-" & arr3(1) & "-" & arr3(2))
                        End If
                    End If
                    If strExch = "MCX" Then

                        strExpd = arr1(2)
                        ' MCX also passes the uppercase month abbreviation and the last two digits
                        ' of the year, so 28-MAR-2024 gives "MAR" and "24".
                        strExpm = UCase(MonthName(Month(CDate(strExpd)), True))
                        strExpy = Mid(Year(CDate(strExpd)), 3, 4)
                        strToken = GetToken(strExch, Trim(arr1(1)), "", Trim(arr1(0)), Trim(arr1(2)), Trim(CStr(lngStrikePrice)), Trim(arr1(4)), strExpm, strExpy, "", "", "")
                    Else
                        strToken = GetToken(strExch, Trim(arr1(1)), "", Trim(arr1(0)), Trim(arr1(2)), lngStrikePrice, Trim(arr1(4)), "", "", "", "", "")
                    End If


                    If strExch = "NFO" Then

                    ElseIf strExch = "NCDEX" Or strExch = "MCX" Then
                        ' For NCDEX and MCX, a token holding exactly one comma keeps only the part
                        ' before it; any other result is left whole. An NFO token is used
                        ' unchanged.
                        strTempCM = Split(strToken, ",")
                        If UBound(strTempCM) = 1 Then
                            strToken = strTempCM(0)
                        End If

                    End If


                End If
                ' This check is separate from the one above and sets the strike scale for each
                ' exchange. For futures on NSE-COM, BSE-COM and BCD it also sets the option-type
                ' field to "XX", which needs a fifth field to exist.
                If (strExch = "NSE-COM") Or (strExch = "BSE-COM") Or (strExch = "BCD") Or (strExch = "BFO") Or (strExch = "CDS") Then
                    If strExch = "NSE-COM" Then
                        If Mid(arr1(0), 1, 3) = "FUT" Then
                            lngStrikePrice = -1
                            arr1(4) = "XX"
                        ElseIf Mid(arr1(0), 1, 3) = "OPT" Then
                            lngStrikePrice = Val(arr1(3)) * 100
                        End If
                    ElseIf strExch = "BSE-COM" Then
                        If Mid(arr1(0), 1, 3) = "FUT" Then
                            lngStrikePrice = -1
                            arr1(4) = "XX"
                        ElseIf Mid(arr1(0), 1, 3) = "OPT" Then
                            ' BSE-COM option strikes are converted as given, with no scaling.
                            lngStrikePrice = arr1(3)
                        End If
                    ElseIf strExch = "BCD" Then
                        If Mid(arr1(0), 1, 3) = "FUT" Then
                            lngStrikePrice = -1
                            arr1(4) = "XX"
                        ElseIf Trim(arr1(0)) = "OPTCUR" Then
                            ' A BCD OPTCUR strike is multiplied by 10,000,000, so 82.5 becomes
                            ' 825,000,000, while other BCD options use ×100.
                            lngStrikePrice = Val(arr1(3)) * 100000 * 100
                        ElseIf Mid(arr1(0), 1, 3) = "OPT" Then
                            lngStrikePrice = Val(arr1(3)) * 100
                        End If
                    ElseIf strExch = "BFO" Then

                        ' The BFO futures codes EF, IF and SF use a strike of 0, and the option
                        ' codes EO, IO and SO use ×100.
                        If Trim(arr1(0)) = "EF" Or Trim(arr1(0)) = "IF" Or Trim(arr1(0)) = "SF" Then
                            lngStrikePrice = 0
                        ElseIf Trim(arr1(0)) = "EO" Or Trim(arr1(0)) = "IO" Or Trim(arr1(0)) = "SO" Then
                            lngStrikePrice = Val(arr1(3)) * 100
                        End If
                    ElseIf strExch = "CDS" Then


                        If Mid(arr1(0), 1, 3) = "FUT" Then
                            lngStrikePrice = -1
                        ElseIf Mid(arr1(0), 1, 3) = "OPT" Then

                            If UBound(arr1) < 3 Then
                            Else
                                ' A CDS option strike is multiplied by 10,000,000, so 83.25
                                ' becomes 832,500,000.
                                lngStrikePrice = Val(arr1(3)) * 10000000
                            End If
                        End If

                    End If
                    strToken = GetToken(strExch, Trim(arr1(1)), "", Trim(arr1(0)), Trim(arr1(2)), lngStrikePrice, Trim(arr1(4)), "", "", "", "", "")
                    ' For CDS, a non-empty token always keeps only the text before its first
                    ' comma.
                    If strExch = "CDS" Then
                        If strToken <> "" Then
                            strTempCM = Split(strToken, ",")
                            strToken = strTempCM(0)
                        End If
                    End If

                End If

                ' An exchange not handled above leaves strToken empty, so the row is reported as a
                ' mismatch.
                If strToken <> "" Then
                    CheckRestrictedScripFlag = True
                    om_nm1.OMaddData(10100, strToken)
                Else
                    theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the contract file uploaded :" & arr1(0) & " " & arr1(1))
                End If
            End If

            i = i + 1
        Loop


        If CheckRestrictedScripFlag = False Then
            WriteLog("No Rows to upload", "")
            Exit Function
        End If
        ' The segment comes from strExch as it stood after the last row, which may be a per-row
        ' override.
        om_nm1.OMaddData(63001, Segments(strExch))


        ' The field that carries the basket name depends on the exchange group, using the same
        ' grouping as the segment check in ReqAssignRestrictedScripBasket. An exchange outside
        ' these groups gets neither a basket name nor a product code.
        If strExch = "NFO" Or strExch = "BCD" Or strExch = "BFO" Or strExch = "CDS" Then
            om_nm1.OMaddData(64416, Trim(theFileUploadForm.txtBasketName.Text))
            om_nm1.OMaddData(64030, Trim(theFileUploadForm.cmbProductCode.Text))

        ElseIf strExch = "NCDEX" Or strExch = "MCX" Or strExch = "NSE-COM" Or strExch = "BSE-COM" Then
            om_nm1.OMaddData(41041, Trim(theFileUploadForm.txtBasketName.Text))
            om_nm1.OMaddData(64030, Trim(theFileUploadForm.cmbProductCode.Text))
        ElseIf strExch = "NSEL" Then

            om_nm1.OMaddData(41233, Trim(theFileUploadForm.txtBasketName.Text))

            om_nm1.OMaddData(64030, Trim(theFileUploadForm.cmbProductCode.Text))
        End If

        om_nm1.OMaddData(64056, UserIdBroker)
        om_nm1.OMaddData(54247, Trim(SourceUserId))
        om_nm1.OMaddData(32760, i & "," & intcount)

        resp_count = intcount - 1

        om_req = oNestNexusEngine.addRq(om_nm1, objCallBack, obj)

        om_nm1 = Nothing

    End Function
    ''' <summary>
    ''' Each row is read as "basket|segment|product|client|client|...". One request is sent per row
    ''' with a callback that has no exit, and resp_count is not set. A row needs at least three
    ''' fields.
    ''' </summary>
    Function ReqAssignRestrictedScripBasket()
        Dim objSimpleCallBack As New modCallBack.CRqCb  '- Response callback with no exit
        Dim obj As New Object
        Dim arr As String
        Dim arr1() As String
        Dim i As Integer
        Dim j As Integer
        Dim tempstr As Double
        Dim intcount As Integer = theFileUploadForm.lstValidationFine.Items.Count
        Dim Segment As String

        tempstr = theFileUploadForm.lstValidationFine.Items.Count()
        Dim DrContract() As DataRow
        Dim OmUpload As String = "om_assign_rest_scrip_baskets_fu"


        Dim om_req As New OMRequest(OmUpload)

        Do While i <= (intcount - 1)
            ' A fresh message is built from the shared OMRequest for each row, so the rows stay
            ' independent requests.
            Dim om_nm1 As New OMNM(om_req.OMgetRqMsg())
            arr = CStr(theFileUploadForm.lstValidationFine.Items.Item(i))
            Call Progress_Bar(tempstr, CInt(i + 1))
            arr1 = Split(arr, "|")
            Segment = Trim(arr1(1))
            ' A segment outside these groups gets no basket-name field, but its segment and
            ' product are still sent.
            If (Segment = "nse_fo") Or (Segment = "bcs_fo") Or (Segment = "bse_fo") Or (Segment = "cde_fo") Then
                om_nm1.OMaddData(64416, Trim(arr1(0)))
            ElseIf (Segment = "ncx_fo") Or (Segment = "mcx_fo") Or (Segment = "nse_com") Or (Segment = "bse_com") Then
                om_nm1.OMaddData(41041, Trim(arr1(0)))
            ElseIf (Segment = "nsel_sm") Then
                om_nm1.OMaddData(41233, Trim(arr1(0)))
            ElseIf (Segment = "nse_cm") Or (Segment = "bse_cm") Or (Segment = "mcx_cm") Then
                om_nm1.OMaddData(64029, Trim(arr1(0)))
            End If

            om_nm1.OMaddData(63001, Trim(arr1(1)))
            om_nm1.OMaddData(64030, Trim(arr1(2)))

            ' Every field from index 3 onward is added as its own 13034 entry. With
            ' chkPostFixBroker checked, "C001" is sent as "C001-" followed by BrokerCode.
            j = 3
            Do While j <= UBound(arr1)
                If theFileUploadForm.chkPostFixBroker.Checked = True Then
                    om_nm1.OMaddData(13034, Trim(arr1(j)) & "-" & BrokerCode)
                Else
                    om_nm1.OMaddData(13034, Trim(arr1(j)))
                End If
                j = j + 1
            Loop

            om_nm1.OMaddData(64056, UserIdBroker)
            om_nm1.OMaddData(54247, Trim(SourceUserId))
            ' i is the current zero-based row index here, so the values run from "0,n" to "n-1,n",
            ' unlike the create functions, which send "n,n".
            om_nm1.OMaddData(32760, i & "," & intcount)

            Dim om_req1 As OMRequest

            om_req1 = oNestNexusEngine.addRq(om_nm1, objSimpleCallBack, obj)

            om_nm1 = Nothing

            i = i + 1
        Loop


    End Function
End Module
