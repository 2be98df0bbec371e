' Turns each validated comma-separated line in the upload form's list into one OMNM
' client-position message, skipping lines whose two quantity columns are both zero. The two _cf
' routines build a bare message and push it with sendMsg. The BSE, ACE and BSEFO routines seed
' each message from an "om_publish_cf_positions_fu" request template, tag it with its row index
' and total, and submit it through addRq with a CRqCb callback. NSE_cf resolves a token with
' GetToken, while ACE and BSEFO look rows up in contract DataTables and write unmatched lines to
' the failure list. Any exception shows a message box and ends the whole loop.
Imports com.prideren.omne
Imports com.prideren.omne.om
Imports com.prideren.ose

Imports System.IO.Stream
Imports System.Security.Permissions

Imports System.Runtime.InteropServices.COMException
Imports System.Runtime.Serialization.Formatters

Imports System.Collections.Generic


Partial Module modRequest

#Region "Client Position Information Modules"
    ''' <summary>
    ''' Expects columns arr(0) trader, arr(1) into tag 63001, arr(2) and arr(3) as GetToken inputs,
    ''' arr(4) to arr(7) as quantity, price, quantity, price, then arr(8), arr(9) and an optional
    ''' arr(10).
    ''' </summary>
    Public Function ReqClientPositionNSE_cf()
        Dim oRqCb As modCallBack.CRqCb
        Dim oTmp As Object

        Dim s As String
        Dim iLoop, TotalCount As Integer
        Dim arr() As String
        Dim proCount As Double
        Dim theToken As String
        Try
            oRqCb = New modCallBack.CRqCb 'defining request callback to handle request related response and updation
            oTmp = New Object
            ' Both counts come from the same list, and proCount is the Double total passed to
            ' Progress_Bar.
            TotalCount = theFileUploadForm.lstValidationFine.Items.Count
            proCount = theFileUploadForm.lstValidationFine.Items.Count

            For iLoop = 0 To TotalCount - 1
                s = theFileUploadForm.lstValidationFine.Items(iLoop)
                ' The bar advances before the zero check, so skipped lines still count; iLoop + 1
                ' makes it 1-based, e.g. the third of 10 lines reports 3.
                Progress_Bar(proCount, iLoop + 1)
                arr = Split(s, ",")

                ' Val returns 0 for empty or non-numeric text, so "0" and "" in both quantity
                ' columns skip the line alike.
                If (Val(arr(4)) = 0) And (Val(arr(6)) = 0) Then
                    Continue For
                End If
                Dim newMsg As New om.OMNM
                ' The selected option text picks the exchange argument for GetToken, "NSE" or
                ' "MCXSX-EQ".
                If theFileUploadForm.cboOptions.Text = "Client Position Information - NSE" Then
                    theToken = GetToken("NSE", Trim(arr(2)), Trim(arr(3)), "", "", 0, "", "", "", "", "", "")
                ElseIf theFileUploadForm.cboOptions.Text = "Client Position Information - MCXSX-CM" Then
                    theToken = GetToken("MCXSX-EQ", Trim(arr(2)), Trim(arr(3)), "", "", 0, "", "", "", "", "", "")
                End If
                ' A line with no token is dropped here without any entry in the failure list.
                If theToken <> "" Then
                    ' Trader IDs are trimmed and uppercased, so " c101 " becomes "C101", or
                    ' "C101-" followed by BrokerCode when the postfix box is checked.
                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        newMsg.OMaddData(54001, Trim(UCase(arr(0))) & "-" & BrokerCode) ' Trader ID
                    Else
                        newMsg.OMaddData(54001, Trim(UCase(arr(0))))
                    End If
                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        ' The account value follows the same rule with an "account-" prefix, e.g.
                        ' "account-C101".
                        newMsg.OMaddData(64050, "account-" & Trim(UCase(arr(0))) & "-" & BrokerCode)
                    Else
                        newMsg.OMaddData(64050, "account-" & Trim(UCase(arr(0))))
                    End If

                    newMsg.OMaddData(63001, Trim(arr(1)))
                    newMsg.OMaddData(10100, Trim(theToken))
                    newMsg.OMaddData(64770, CStr(Val(arr(4))))
                    ' Prices go out scaled by 100, so "12.34" is sent as "1234", while quantities
                    ' pass through Val unscaled.
                    newMsg.OMaddData(64772, CStr(Val(arr(5)) * 100))
                    newMsg.OMaddData(64771, CStr(Val(arr(6))))
                    newMsg.OMaddData(64773, CStr(Val(arr(7)) * 100))
                    newMsg.OMaddData(64030, Trim(arr(8)))
                    newMsg.OMaddData(63059, Trim(arr(9)))
                    newMsg.OMaddData(54211, "cf pos")
                    ' AndAlso short-circuits, so arr(10) is read only when the line has at least
                    ' 11 fields. The file value replaces UserIdBroker only for a SUPER_ADMIN user
                    ' and a non-blank field.
                    If UBound(arr) >= 10 AndAlso Str_UserType = "SUPER_ADMIN" AndAlso Trim(arr(10)) <> "" Then
                        newMsg.OMaddData(64056, Trim(arr(10)))
                    Else
                        newMsg.OMaddData(64056, UserIdBroker) 'UserId Broker
                    End If

                    ' The date comes from Now at send time, so every line carries the current date
                    ' rather than one from the file.
                    newMsg.OMaddData(50100, getDateBOE(Now)) 'Trading Date
                    newMsg.OMaddData(54247, Trim(SourceUserId))

                    ' Sent directly without a callback or the 32760 index tag that the addRq
                    ' routines add.
                    oNestNexusEngine.sendMsg(newMsg)
                    newMsg = Nothing

                Else
                    newMsg = Nothing

                End If


            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same trader and account handling as NSE_cf, but the token is taken as-is from arr(2),
    ''' quantities and prices sit in arr(3) to arr(6), and tags 54041 to 54044 with "NP" are used.
    ''' </summary>
    Public Function ReqClientPositionBSE()
        Dim oRqCb As modCallBack.CRqCb
        Dim oTmp As Object

        Dim s As String
        Dim iLoop, TotalCount As Integer
        Dim arr() As String
        Dim proCount As Double
        Try
            oRqCb = New modCallBack.CRqCb 'defining request callback to handle request related response and updation
            oTmp = New Object
            TotalCount = theFileUploadForm.lstValidationFine.Items.Count
            proCount = theFileUploadForm.lstValidationFine.Items.Count

            ' A single template request is built once, and every line's message starts as a copy
            ' of its OMgetRqMsg content.
            Dim omRqCFPos As OMRequest = New OMRequest("om_publish_cf_positions_fu")

            Dim orq As OMRequest

            For iLoop = 0 To TotalCount - 1
                Progress_Bar(proCount, iLoop + 1)
                s = theFileUploadForm.lstValidationFine.Items(iLoop)
                arr = Split(s, ",")
                If (Val(arr(3)) = 0) And (Val(arr(5)) = 0) Then
                    Continue For
                End If
                Dim newMsg As New om.OMNM(omRqCFPos.OMgetRqMsg())
                If theFileUploadForm.chkPostFixBroker.Checked = True Then
                    newMsg.OMaddData(54001, Trim(UCase(arr(0))) & "-" & BrokerCode) ' Trader ID
                Else
                    newMsg.OMaddData(54001, Trim(UCase(arr(0))))
                End If
                If theFileUploadForm.chkPostFixBroker.Checked = True Then
                    newMsg.OMaddData(64050, "account-" & Trim(UCase(arr(0))) & "-" & BrokerCode)
                Else
                    newMsg.OMaddData(64050, "account-" & Trim(UCase(arr(0))))
                End If
                newMsg.OMaddData(63001, Trim(arr(1)))
                newMsg.OMaddData(10100, Trim(arr(2)))

                newMsg.OMaddData(54041, CStr(Val(arr(3))))
                newMsg.OMaddData(54043, CStr(Val(arr(4)) * 100))
                newMsg.OMaddData(54042, CStr(Val(arr(5))))
                newMsg.OMaddData(54044, CStr(Val(arr(6)) * 100))
                newMsg.OMaddData(64030, Trim(arr(7)))
                newMsg.OMaddData(63059, Trim(arr(8)))
                newMsg.OMaddData(54211, "NP")
                If UBound(arr) >= 9 AndAlso Str_UserType = "SUPER_ADMIN" AndAlso Trim(arr(9)) <> "" Then
                    newMsg.OMaddData(64056, Trim(arr(9)))
                Else
                    newMsg.OMaddData(64056, UserIdBroker) 'UserId Broker
                End If
                newMsg.OMaddData(50100, getDateBOE(Now)) 'Trading Date
                newMsg.OMaddData(54247, Trim(SourceUserId))
                ' Tag 32760 holds the zero-based index and the total, e.g. the third of 10 lines
                ' sends "2,10". Skipped lines still use up an index, so the sent indexes can have
                ' gaps.
                newMsg.OMaddData(32760, CStr(iLoop) & "," & CStr(TotalCount))

                ' All lines share the one oRqCb callback and oTmp object, and orq is overwritten
                ' each pass.
                orq = oNestNexusEngine.addRq(newMsg, oRqCb, oTmp) 'if error add it in error list
                newMsg = Nothing

            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Here arr(2) is a UniqueIdentifier resolved against ACEContractTable, and the quantities and
    ''' prices are rescaled with that contract's Multiplier and TradingLot.
    ''' </summary>
    Public Function ReqClientPositionACE()
        Dim oRqCb As modCallBack.CRqCb
        Dim oTmp As Object

        Dim s As String
        Dim iLoop, TotalCount As Integer
        Dim arr() As String
        Dim proCount As Double
        Try
            oRqCb = New modCallBack.CRqCb 'defining request callback to handle request related response and updation
            oTmp = New Object
            TotalCount = theFileUploadForm.lstValidationFine.Items.Count
            proCount = theFileUploadForm.lstValidationFine.Items.Count

            Dim omRqCFPos As OMRequest = New OMRequest("om_publish_cf_positions_fu")

            Dim orq As OMRequest

            Dim dr() As System.Data.DataRow
            Dim instType As String
            Dim TradingLot As Long
            Dim Multiplier As Integer
            Dim MultiplierFactor As Double
            Dim ToConvertFactor As Double


            For iLoop = 0 To TotalCount - 1
                Progress_Bar(proCount, iLoop + 1)
                s = theFileUploadForm.lstValidationFine.Items(iLoop)
                arr = Split(s, ",")
                If (Val(arr(3)) = 0) And (Val(arr(5)) = 0) Then
                    Continue For
                End If
                Dim newMsg As New om.OMNM(omRqCFPos.OMgetRqMsg())
                If theFileUploadForm.chkPostFixBroker.Checked = True Then
                    newMsg.OMaddData(54001, Trim(UCase(arr(0))) & "-" & BrokerCode) ' Trader ID
                Else
                    newMsg.OMaddData(54001, Trim(UCase(arr(0))))
                End If
                If theFileUploadForm.chkPostFixBroker.Checked = True Then
                    newMsg.OMaddData(64050, "account-" & Trim(UCase(arr(0))) & "-" & BrokerCode)
                Else
                    newMsg.OMaddData(64050, "account-" & Trim(UCase(arr(0))))
                End If
                newMsg.OMaddData(63001, Trim(arr(1)))
                ' Single quotes are doubled for the DataTable.Select filter, so A'B is matched as
                ' 'A''B'.
                dr = ACEContractTable.Select("UniqueIdentifier='" & Replace(Trim(arr(2)), "'", "''") & "'")
                instType = ""
                ' Only the first matching row is used; no match sends nothing and logs the line as
                ' a failure.
                If dr.Length > 0 Then
                    ' Tag 10100 receives the contract's SecurityTypeName here, not a token.
                    instType = dr(0).Item("SecurityTypeName")
                    Multiplier = dr(0).Item("Multiplier")
                    TradingLot = dr(0).Item("TradingLot")
                    ToConvertFactor = 1#
                    ' With Multiplier 100 and TradingLot 10, MultiplierFactor is 10.0, since "/"
                    ' yields a Double.
                    MultiplierFactor = Multiplier / TradingLot
                    newMsg.OMaddData(10100, instType)

                    ' File quantities are multiplied by TradingLot, so 5 with a lot of 10 is sent
                    ' as "50".
                    newMsg.OMaddData(54041, CStr(Val(arr(3)) * TradingLot))
                    ' Price times 100 is divided by MultiplierFactor; ToConvertFactor is fixed at
                    ' 1 and changes nothing. For example, 250.5 with factor 10 gives 25050 / 10 =
                    ' 2505.
                    newMsg.OMaddData(54043, CStr((Val(arr(4)) * 100) / (MultiplierFactor / ToConvertFactor)))
                    newMsg.OMaddData(54042, CStr(Val(arr(5)) * TradingLot))
                    newMsg.OMaddData(54044, CStr((Val(arr(6)) * 100) / (MultiplierFactor / ToConvertFactor)))
                    newMsg.OMaddData(64030, Trim(arr(7)))
                    ' Tag 63059 is fixed to "1" instead of read from the file, and the optional
                    ' override column moves to arr(8).
                    newMsg.OMaddData(63059, "1")
                    newMsg.OMaddData(54211, "NP")

                    If UBound(arr) >= 8 AndAlso Str_UserType = "SUPER_ADMIN" AndAlso Trim(arr(8)) <> "" Then
                        newMsg.OMaddData(64056, Trim(arr(8)))
                    Else
                        newMsg.OMaddData(64056, UserIdBroker) 'UserId Broker
                    End If
                    newMsg.OMaddData(50100, getDateBOE(Now)) 'Trading Date
                    newMsg.OMaddData(54247, Trim(SourceUserId))
                    newMsg.OMaddData(32760, CStr(iLoop) & "," & CStr(TotalCount))

                    orq = oNestNexusEngine.addRq(newMsg, oRqCb, oTmp) 'if error add it in error list
                    newMsg = Nothing

                Else
                    newMsg = Nothing
                    ' Each failure adds three list items: the reason, the raw line, and a
                    ' separator.
                    theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the Contract file uploaded")
                    theFileUploadForm.lstUpdationFailure.Items.Add(theFileUploadForm.lstValidationFine.Items(iLoop)) 'Failure list
                    theFileUploadForm.lstUpdationFailure.Items.Add("----------------------------------------------")

                End If

            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same column layout as ReqClientPositionBSE, but with the 64770 to 64773 tags and
    ''' "cf pos" of the NSE _cf routine. It builds a bare message, sends it with sendMsg and adds no
    ''' index tag.
    ''' </summary>
    Public Function ReqClientPositionBSE_cf()
        Dim oRqCb As modCallBack.CRqCb
        Dim oTmp As Object

        Dim s As String
        Dim iLoop, TotalCount As Integer
        Dim arr() As String
        Dim proCount As Double
        Try
            oRqCb = New modCallBack.CRqCb 'defining request callback to handle request related response and updation
            oTmp = New Object
            TotalCount = theFileUploadForm.lstValidationFine.Items.Count
            proCount = theFileUploadForm.lstValidationFine.Items.Count

            For iLoop = 0 To TotalCount - 1
                Progress_Bar(proCount, iLoop + 1)
                s = theFileUploadForm.lstValidationFine.Items(iLoop)
                arr = Split(s, ",")
                If (Val(arr(3)) = 0) And (Val(arr(5)) = 0) Then
                    Continue For
                End If
                Dim newMsg As New om.OMNM
                If theFileUploadForm.chkPostFixBroker.Checked = True Then
                    newMsg.OMaddData(54001, Trim(UCase(arr(0))) & "-" & BrokerCode) ' Trader ID
                Else
                    newMsg.OMaddData(54001, Trim(UCase(arr(0))))
                End If
                If theFileUploadForm.chkPostFixBroker.Checked = True Then
                    newMsg.OMaddData(64050, "account-" & Trim(UCase(arr(0))) & "-" & BrokerCode)
                Else
                    newMsg.OMaddData(64050, "account-" & Trim(UCase(arr(0))))
                End If

                newMsg.OMaddData(63001, Trim(arr(1)))
                newMsg.OMaddData(10100, Trim(arr(2)))

                newMsg.OMaddData(64770, CStr(Val(arr(3))))
                newMsg.OMaddData(64772, CStr(Val(arr(4)) * 100))
                newMsg.OMaddData(64771, CStr(Val(arr(5))))
                newMsg.OMaddData(64773, CStr(Val(arr(6)) * 100))
                newMsg.OMaddData(64030, Trim(arr(7)))
                newMsg.OMaddData(63059, Trim(arr(8)))
                newMsg.OMaddData(54211, "cf pos")
                If UBound(arr) >= 9 AndAlso Str_UserType = "SUPER_ADMIN" AndAlso Trim(arr(9)) <> "" Then
                    newMsg.OMaddData(64056, Trim(arr(9)))
                Else
                    newMsg.OMaddData(64056, UserIdBroker) 'UserId Broker
                End If
                newMsg.OMaddData(50100, getDateBOE(Now)) 'Trading Date
                newMsg.OMaddData(54247, Trim(SourceUserId))
                oNestNexusEngine.sendMsg(newMsg)
                newMsg = Nothing

            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Expects arr(0) trader, arr(1) segment, arr(2) symbol, arr(3) instrument type, arr(4) expiry,
    ''' arr(5) strike, arr(6) option type, arr(7) to arr(10) quantities and prices, and arr(11) for
    ''' tag 64030. It matches these against BFOContractTable to find the token.
    ''' </summary>
    Public Function ReqClientPositionBSEFO()
        Dim oRqCb As modCallBack.CRqCb
        Dim oTmp As Object

        Dim s As String
        Dim arr3 As Object
        Dim strikethree As Long
        Dim iLoop, TotalCount As Integer
        Dim arr() As String
        Dim proCount As Double
        Dim theToken As String
        Dim dr() As System.Data.DataRow
        Try
            oRqCb = New modCallBack.CRqCb 'defining request callback to handle request related response and updation
            oTmp = New Object
            TotalCount = theFileUploadForm.lstValidationFine.Items.Count
            proCount = theFileUploadForm.lstValidationFine.Items.Count

            Dim omRqCFPos As OMRequest = New OMRequest("om_publish_cf_positions_fu")

            Dim orq As OMRequest

            For iLoop = 0 To TotalCount - 1

                ' The message is created before the zero check, so a skipped line simply abandons
                ' it.
                Dim newMsg As New om.OMNM(omRqCFPos.OMgetRqMsg())
                s = theFileUploadForm.lstValidationFine.Items(iLoop)
                Progress_Bar(proCount, iLoop + 1)
                arr = Split(s, ",")


                If (Val(arr(7)) = 0) And (Val(arr(9)) = 0) Then
                    Continue For
                End If
                ' IF and SF lines use strike 0, and IO and SO lines use the strike times 100, so
                ' 1500.5 becomes 150050 after conversion to Long.
                If Trim(arr(3)) = "IF" Or Trim(arr(3)) = "SF" Then
                    strikethree = 0
                ElseIf Trim(arr(3)) = "IO" Or Trim(arr(3)) = "SO" Then
                    strikethree = Val(arr(5)) * 100
                End If
                ' A two-digit year in the third dash-separated part is prefixed with the first two
                ' digits of the current year, and the expiry is uppercased. An expiry with fewer
                ' than two dashes raises an exception, which the Catch shows, ending the loop.
                arr3 = Split(Trim(arr(4)), "-")
                If Len(arr3(2)) <> 4 AndAlso Len(arr3(2)) = 2 Then
                    Dim str2 As String
                    str2 = Mid(CStr(Year(Now)), 1, 2)
                    arr3(2) = str2 & arr3(2)
                    arr(4) = UCase(arr3(0) & "-" & arr3(1) & "-" & arr3(2))
                End If

                ' Both values are reset each pass so an earlier line's match cannot carry over.
                ' Only the "bse_fo" segment is looked up; other segments end in the failure list.
                theToken = ""
                dr = New System.Data.DataRow() {}
                If arr(1) = "bse_fo" Then
                    ' The filter matches instrument, symbol, expiry, strike as text and option
                    ' type, with quotes doubled in the file values.
                    dr = BFOContractTable.Select("InstrumentName='" & Replace(Trim(arr(3)), "'", "''") & " '" & " AND Symbol='" & Replace(Trim(arr(2)), "'", "''") & "' AND ExpiryDate='" & Replace(Trim(arr(4)), "'", "''") & "' AND StrikePrice ='" & Trim(strikethree) & "' and OptionType='" & Replace(Trim(arr(6)), "'", "''") & "'")
                End If
                If dr.Length > 0 Then
                    ' The first row whose TradingSymbol does not end in "S" supplies the token. If
                    ' every match ends in "S", the token stays empty and the line fails.
                    For temp = 0 To dr.Length - 1
                        If Mid(dr(temp).Item("TradingSymbol").ToString, Len(dr(temp).Item("TradingSymbol").ToString), 1) <> "S" Then
                            theToken = dr(temp).Item("Token").ToString
                            Exit For
                        End If
                    Next
                End If
                If theToken <> "" Then
                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        newMsg.OMaddData(54001, Trim(UCase(arr(0))) & "-" & BrokerCode) ' Trader ID
                    Else
                        newMsg.OMaddData(54001, Trim(UCase(arr(0))))
                    End If
                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        newMsg.OMaddData(64050, "account-" & Trim(UCase(arr(0))) & "-" & BrokerCode)
                    Else
                        newMsg.OMaddData(64050, "account-" & Trim(UCase(arr(0))))
                    End If
                    newMsg.OMaddData(63001, Trim(arr(1)))
                    newMsg.OMaddData(10100, Trim(theToken))
                    ' The token is only set for "bse_fo" lines, so this check always passes here.
                    If arr(1) = "bse_fo" Then
                        newMsg.OMaddData(54041, CStr(Val(arr(7))))
                        newMsg.OMaddData(54043, CStr(Val(arr(8)) * 100))
                        newMsg.OMaddData(54042, CStr(Val(arr(9))))
                        newMsg.OMaddData(54044, CStr(Val(arr(10)) * 100))
                    End If
                    newMsg.OMaddData(64030, Trim(arr(11)))
                    newMsg.OMaddData(54211, "NP")
                    ' No per-line override exists in this layout, so UserIdBroker is always sent.
                    newMsg.OMaddData(64056, UserIdBroker) 'UserId Broker
                    newMsg.OMaddData(54247, Trim(SourceUserId))
                    newMsg.OMaddData(32760, CStr(iLoop) & "," & CStr(TotalCount))
                    newMsg.OMaddData(50100, getDateBOE(Now)) 'Trading Date
                    newMsg.OMaddData(63059, "1")
                    orq = oNestNexusEngine.addRq(newMsg, oRqCb, oTmp) 'if error add it in error list
                    newMsg = Nothing
                Else
                    newMsg = Nothing
                    ' Unmatched lines are logged as the reason, the raw line and a separator, the
                    ' same as in ReqClientPositionACE.
                    theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the BFO_Contract.csv file file uploaded")
                    theFileUploadForm.lstUpdationFailure.Items.Add(theFileUploadForm.lstValidationFine.Items(iLoop)) 'Failure list
                    theFileUploadForm.lstUpdationFailure.Items.Add("----------------------------------------------")
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function
#End Region
End Module
