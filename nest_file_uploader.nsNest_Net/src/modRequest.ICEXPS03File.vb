' These routines turn each validated comma-separated line in the upload form's lstValidationFine
' list into one position message and queue it on oNestNexusEngine with a callback object.
' ReqICEXPS03File and ReqICEXPS03File_cf match field 6 against ICEXContractTable by Symbol and
' derive one net position from fields 9, 11, 13 and 15. ReqDealerClientPositionDGCX and its _cf
' twin instead match field 2 against DGCXContractTable to get token, lot size and precision. Each
' routine builds one OMRequest template before its loop and a fresh OMNM per row. All of them read
' shared module state (BrokerCode, SourceUserId, UserIdBroker, the contract tables, the form's
' controls), so those must be filled before any call.
Imports com.prideren.omne.ose
Imports com.prideren.omne.om
Imports nest_file_uploader.nsNest_Net.modDataset
Imports nest_file_uploader.nsNest_Net.modGeneral
Imports System.IO
Partial Module modRequest

    ''' <summary>
    ''' Reads every line in lstValidationFine, rejects rows with no position, and queues one message
    ''' per row whose symbol exists in ICEXContractTable. No Try surrounds the loop, so a line too
    ''' short for the fields read below raises out of the function and stops the remaining rows.
    ''' </summary>
    Public Function ReqICEXPS03File()
        Dim CRqCb = New modCallBack.CRqCb()
        Dim oNresCntxt = New Object
        Dim Value() As String
        Dim TotalRecords As Integer
        TotalRecords = theFileUploadForm.lstValidationFine.Items.Count
        Dim iProgress As Double
        ' iProgress holds the total row count and is handed to Progress_Bar as the denominator,
        ' with the 1-based row number as the current step.
        iProgress = theFileUploadForm.lstValidationFine.Items.Count
        strRemarks = ""
        Dim iRow As Integer
        Dim iMsg As String
        Dim Product As String
        Dim TradeUploaded As Integer
        Dim TradeFailure As Integer
        Dim Filter As String
        Dim TradeRow() As DataRow
        Dim ProdType As String
        Dim LotSize As Double
        Dim BuyQty As Double
        Dim SellQty As Double
        Dim NetPosition As Double

        Dim TradeNewPosition As Long
        Dim MulFactor As Integer

        ' The template is built once; each row then creates its own OMNM from the template's
        ' message, so fields added for one row never carry into the next.
        Dim oOMRq = New OMRequest("om_publish_cf_positions_fu")

        TradeUploaded = 0
        TradeFailure = 0
        For iRow = 0 To TotalRecords - 1
            BuyQty = 0
            SellQty = 0
            NetPosition = 0
            ' TradeNewPosition is a Long, so the Double difference assigned to it later is rounded
            ' to a whole number before it is added to the net position.
            TradeNewPosition = 0

            Progress_Bar(iProgress, iRow + 1)

            Dim oOMNM = New OMNM(oOMRq.OMgetRqMsg())
            iMsg = theFileUploadForm.lstValidationFine.Items(iRow)
            Value = Split(iMsg, ",")
            ' A row is rejected when fields 9 and 11 are both zero and fields 13 and 15 cancel
            ' out, for example 0,0,5,5. Val turns blank or non-numeric text into 0, so empty
            ' fields count as zero here.
            If Val(Value(9)) = 0 And Val(Value(11)) = 0 And Val(Value(13)) - Val(Value(15)) = 0 Then
                TradeFailure = TradeFailure + 1
                theFileUploadForm.lstValidationError.Items.Add("Buy and Sell Qty are ZERO")
                theFileUploadForm.lstValidationError.Items.Add(theFileUploadForm.lstValidationFine.Items(iRow))
                theFileUploadForm.lstValidationError.Items.Add("----------------------------------------------")
                ' Only a rejected last row writes the log here. Rows that are sent carry the row
                ' index and total in tag 32760 instead.
                If (iRow + 1) = TotalRecords Then
                    UpdateLog(iRow & "," & TotalRecords)
                    WritetoFullLog("Upload")
                End If
            Else
                Product = Trim(Value(6))

                ' The account is BrokerCode for "OWN" rows. Otherwise it is field 3, suffixed with
                ' "-" and BrokerCode when chkPostFixBroker is ticked; for example C01 with broker
                ' B9 gives C01-B9 and account-C01-B9.
                If Trim(Value(3)) = "OWN" Then
                    oOMNM.OMaddData(54001, Trim(BrokerCode))
                    oOMNM.OMaddData(64050, "account-" & BrokerCode)
                Else
                    If (theFileUploadForm.chkPostFixBroker.Checked = True) Then
                        oOMNM.OMaddData(54001, Trim(Value(3)) & "-" & BrokerCode)
                        oOMNM.OMaddData(64050, "account-" & Trim(Value(3)) & "-" & BrokerCode)
                    Else
                        oOMNM.OMaddData(54001, Trim(Value(3)))
                        oOMNM.OMaddData(64050, "account-" & Trim(Value(3)))
                    End If
                End If
                oOMNM.OMaddData(63001, "icx_fo")

                oOMNM.OMaddData(10100, Trim(Product))
                ' Single quotes are doubled so a symbol containing one stays a single literal
                ' inside the DataTable.Select expression.
                Filter = "Symbol='" & Replace(Trim(Product), "'", "''") & "'"
                TradeRow = ICEXContractTable.Select(Filter)
                ProdType = ""
                ' Only the existence of a matching contract row matters; none of its columns are
                ' read. ProdType and MulFactor are both set to 1, so they leave the products below
                ' unchanged.
                If TradeRow.Length > 0 Then
                    ProdType = 1
                    MulFactor = 1D
                    If Val(Value(13)) - Val(Value(15)) <> 0 Then
                        TradeNewPosition = Val(Value(13)) - Val(Value(15))
                    End If
                    ' Field 9 wins over field 11 when both are non-zero, and the final ElseIf
                    ' covers the remaining case. Example: fields 9=0, 11=-4, 13=10, 15=3 give
                    ' TradeNewPosition 7 and NetPosition 3.
                    If Val(Value(9)) <> 0 Then
                        NetPosition = Val(Value(9)) + TradeNewPosition
                    ElseIf Val(Value(11)) <> 0 Then
                        NetPosition = Val(Value(11)) + TradeNewPosition
                    ElseIf Val(Value(9)) = 0 And Val(Value(11)) = 0 Then
                        NetPosition = TradeNewPosition
                    End If


                    ' The sign of the net position picks the side. A net of zero, such as 9=5 with
                    ' 13=0 and 15=5, leaves both quantities at zero, so both sides are sent as
                    ' "0".
                    If (NetPosition < 0) Then SellQty = Math.Abs(NetPosition)
                    If (NetPosition > 0) Then BuyQty = Math.Abs(NetPosition)


                    If Val(BuyQty) <> 0 Then
                        oOMNM.OMaddData(54041, BuyQty * ProdType)
                        ' Value = quantity × field 17 × 100. Example: BuyQty 3 with field 17 of
                        ' 12.5 gives 3750.
                        oOMNM.OMaddData(54043, BuyQty * ProdType * Val(Value(17)) * 100 * MulFactor)
                    Else
                        oOMNM.OMaddData(54041, "0")
                        oOMNM.OMaddData(54043, "0")
                    End If

                    If Val(SellQty) <> 0 Then
                        oOMNM.OMaddData(54042, SellQty * ProdType)
                        oOMNM.OMaddData(54044, SellQty * ProdType * Val(Value(17)) * 100 * MulFactor)
                    Else
                        oOMNM.OMaddData(54042, "0")
                        oOMNM.OMaddData(54044, "0")
                    End If
                    ' The product code comes from the form's combo box and is applied to every row
                    ' of the file alike.
                    oOMNM.OMaddData(64030, Trim(theFileUploadForm.cmbProductCode.Text))
                    oOMNM.OMaddData(54211, "NP")
                    ' getDateBOE is called with the current time for each row, so rows sent across
                    ' midnight may carry different dates.
                    oOMNM.OMaddData(50100, getDateBOE(Now))
                    oOMNM.OMaddData(63059, "1")
                    oOMNM.OMaddData(54247, Trim(SourceUserId))
                    oOMNM.OMaddData(64056, UserIdBroker)
                    ' Field 0, the row index and the total travel together in tag 32760.
                    oOMNM.OMaddData(32760, Trim(Value(0)) & "," & iRow & "," & TotalRecords)
                    ' A row counts as uploaded once it is queued; the outcome arrives later
                    ' through the CRqCb callback.
                    TradeUploaded = TradeUploaded + 1
                    Dim RqMID As OMRequest = oNestNexusEngine.addRq(oOMNM, CRqCb, oNresCntxt)
                Else
                    ' Unmatched symbols go to lstUpdationFailure and are counted in neither
                    ' TradeUploaded nor TradeFailure. Continue For skips the cleanup line below.
                    theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the Contract file uploaded")
                    theFileUploadForm.lstUpdationFailure.Items.Add(theFileUploadForm.lstValidationFine.Items(iRow))
                    theFileUploadForm.lstUpdationFailure.Items.Add("----------------------------------------------")
                    If (iRow + 1) = TotalRecords Then
                        UpdateLog(iRow & "," & TotalRecords)
                        WritetoFullLog("Upload")
                    End If
                    Continue For
                End If
                oOMNM = Nothing
            End If
        Next
        ' The uploaded summary is logged only when nothing was queued. TradeFailure counts only
        ' the zero-quantity rows, not contract mismatches.
        If TradeUploaded = 0 Then
            WriteLog("PS03 File Upload - ICEX : " & TradeUploaded & " Records Uploaded", "")
        End If
        If TradeFailure > 0 Then
            WriteLog("PS03 File Upload - ICEX : Both Buy Qty and Sell Qty are ZERO: " & TradeFailure & " Rows", "")
        End If
    End Function
    ''' <summary>
    ''' Same parsing and position arithmetic as ReqICEXPS03File, but rejected and unmatched rows are
    ''' dropped without any list entry or log, tag 32760 is not added, and the remark reads "cf
    ''' pos".
    ''' </summary>
    Public Function ReqICEXPS03File_cf()
        ' This callback type is used instead of CRqCb for the queued messages.
        Dim CRqCb = New modCallBack.CRqCbNoResponseNeeded()
        Dim oNresCntxt = New Object
        Dim Value() As String
        Dim TotalRecords As Integer
        TotalRecords = theFileUploadForm.lstValidationFine.Items.Count
        Dim iProgress As Double
        iProgress = theFileUploadForm.lstValidationFine.Items.Count
        strRemarks = ""
        Dim iRow As Integer
        Dim iMsg As String
        Dim Product As String
        Dim TradeUploaded As Integer
        Dim TradeFailure As Integer
        Dim Filter As String
        Dim TradeRow() As DataRow
        Dim ProdType As String
        Dim LotSize As Double
        Dim BuyQty As Double
        Dim SellQty As Double
        Dim NetPosition As Double

        Dim TradeNewPosition As Long
        Dim MulFactor As Integer

        Dim oOMRq = New OMRequest("om_publish_cf_positions_fu")

        TradeUploaded = 0
        TradeFailure = 0
        For iRow = 0 To TotalRecords - 1
            BuyQty = 0
            SellQty = 0
            NetPosition = 0
            TradeNewPosition = 0

            Progress_Bar(iProgress, iRow + 1)

            Dim oOMNM = New OMNM(oOMRq.OMgetRqMsg())
            iMsg = theFileUploadForm.lstValidationFine.Items(iRow)
            Value = Split(iMsg, ",")
            If Val(Value(9)) = 0 And Val(Value(11)) = 0 And Val(Value(13)) - Val(Value(15)) = 0 Then
                ' The count is kept but never written out after the loop.
                TradeFailure = TradeFailure + 1
            Else
                Product = Trim(Value(6))

                If Trim(Value(3)) = "OWN" Then
                    oOMNM.OMaddData(54001, Trim(BrokerCode))
                    oOMNM.OMaddData(64050, "account-" & BrokerCode)
                Else
                    If (theFileUploadForm.chkPostFixBroker.Checked = True) Then
                        oOMNM.OMaddData(54001, Trim(Value(3)) & "-" & BrokerCode)
                        oOMNM.OMaddData(64050, "account-" & Trim(Value(3)) & "-" & BrokerCode)
                    Else
                        oOMNM.OMaddData(54001, Trim(Value(3)))
                        oOMNM.OMaddData(64050, "account-" & Trim(Value(3)))
                    End If
                End If
                oOMNM.OMaddData(63001, "icx_fo")

                oOMNM.OMaddData(10100, Trim(Product))
                Filter = "Symbol='" & Replace(Trim(Product), "'", "''") & "'"
                TradeRow = ICEXContractTable.Select(Filter)
                ProdType = ""
                If TradeRow.Length > 0 Then
                    ProdType = 1
                    MulFactor = 1D
                    If Val(Value(13)) - Val(Value(15)) <> 0 Then
                        TradeNewPosition = Val(Value(13)) - Val(Value(15))
                    End If
                    If Val(Value(9)) <> 0 Then
                        NetPosition = Val(Value(9)) + TradeNewPosition
                    ElseIf Val(Value(11)) <> 0 Then
                        NetPosition = Val(Value(11)) + TradeNewPosition
                    ElseIf Val(Value(9)) = 0 And Val(Value(11)) = 0 Then
                        NetPosition = TradeNewPosition
                    End If


                    If (NetPosition < 0) Then SellQty = Math.Abs(NetPosition)
                    If (NetPosition > 0) Then BuyQty = Math.Abs(NetPosition)


                    If Val(BuyQty) <> 0 Then
                        oOMNM.OMaddData(54041, BuyQty * ProdType)
                        oOMNM.OMaddData(54043, BuyQty * ProdType * Val(Value(17)) * 100 * MulFactor)
                    Else
                        oOMNM.OMaddData(54041, "0")
                        oOMNM.OMaddData(54043, "0")
                    End If

                    If Val(SellQty) <> 0 Then
                        oOMNM.OMaddData(54042, SellQty * ProdType)
                        oOMNM.OMaddData(54044, SellQty * ProdType * Val(Value(17)) * 100 * MulFactor)
                    Else
                        oOMNM.OMaddData(54042, "0")
                        oOMNM.OMaddData(54044, "0")
                    End If
                    oOMNM.OMaddData(64030, Trim(theFileUploadForm.cmbProductCode.Text))
                    ' This remark is the main field that distinguishes these messages from the
                    ' "NP" ones sent by ReqICEXPS03File.
                    oOMNM.OMaddData(54211, "cf pos")
                    oOMNM.OMaddData(50100, getDateBOE(Now))
                    oOMNM.OMaddData(63059, "1")
                    oOMNM.OMaddData(54247, Trim(SourceUserId))
                    oOMNM.OMaddData(64056, UserIdBroker)
                    TradeUploaded = TradeUploaded + 1
                    Dim RqMID As OMRequest = oNestNexusEngine.addRq(oOMNM, CRqCb, oNresCntxt)
                Else
                End If
                oOMNM = Nothing
            End If
        Next

        ' Returns Nothing explicitly; callers get no counts back.
        Return Nothing
    End Function
    ''' <summary>
    ''' Sends one message per DGCX line. It uses field 0 (31003 id), field 1 (account), field 2
    ''' (contract key), fields 3/4 (buy quantity and price), fields 5/6 (sell quantity and price)
    ''' and field 7 (product code). Any exception in the loop ends all remaining rows via the Catch;
    ''' rows already queued stay queued.
    ''' </summary>
    Public Function ReqDealerClientPositionDGCX()
        Try

            Dim oOMRq As OMRequest

            Dim oCRqCb As New modCallBack.CRqCb()

            Dim oNresCntxt = New Object()
            Dim iProgress As Double
            Dim Value() As String
            Dim NoOfRows As Integer
            NoOfRows = theFileUploadForm.lstValidationFine.Items.Count
            iProgress = theFileUploadForm.lstValidationFine.Items.Count
            Dim iRow As Integer
            Dim iMsg As String
            Dim Accountinfo() As String
            Dim ProductToken As String
            Dim OrderType As String
            Dim Filter As String
            Dim ProdRows() As DataRow
            Dim LotSize As Long
            Dim BuyPrice, SellPrice As Double
            Dim Precision As Integer
            Dim dblCalcBuyAmt, dblCalcSellAmt, dblCalcBuyPrc, dblCalcSellPrc As Double


            oOMRq = New OMRequest("om_publish_cf_positions_fu")
            For iRow = 0 To NoOfRows - 1

                Dim oOMNM = New OMNM(oOMRq.OMgetRqMsg())

                iMsg = theFileUploadForm.lstValidationFine.Items(iRow)

                Progress_Bar(iProgress, iRow + 1)

                Value = Split(iMsg, ",")
                ' Rows with neither a buy nor a sell quantity jump to the end of the loop. The
                ' OMNM made for that row is simply left unused.
                If Val(Value(3)) = 0 And Val(Value(5)) = 0 Then
                    GoTo NextRow
                End If

                Filter = "UniqueIdentifier='" & Replace(Trim(Value(2)), "'", "''") & "'"
                ProdRows = DGCXContractTable.Select(Filter)
                If ProdRows.Length > 0 Then
                    ' Values come from the first matching contract row. LotSize and Precision are
                    ' converted from text into Long and Integer, so a non-numeric entry throws and
                    ' ends the loop.
                    ProductToken = ProdRows(0).Item("Token").ToString
                    LotSize = ProdRows(0).Item("LotSize").ToString
                    Precision = ProdRows(0).Item("Precision").ToString

                    ' The broker suffix option applies to all three identifiers, and fields 0 and
                    ' 1 are uppercased before use.
                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        oOMNM.OMaddData(31003, Trim(UCase(Value(0))) & "-" & BrokerCode)
                    Else
                        oOMNM.OMaddData(31003, Trim(UCase(Value(0))))
                    End If
                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        oOMNM.OMaddData(54001, Trim(UCase(Value(1))) & "-" & BrokerCode)
                    Else
                        oOMNM.OMaddData(54001, Trim(UCase(Value(1))))
                    End If
                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        oOMNM.OMaddData(64050, "account-" & Trim(UCase(Value(1))) & "-" & BrokerCode)
                    Else
                        oOMNM.OMaddData(64050, "account-" & Trim(UCase(Value(1))))
                    End If
                    oOMNM.OMaddData(63001, "dgx_fo")

                    oOMNM.OMaddData(10100, Trim(ProductToken))
                    ' Buy takes precedence, so a row with both quantities set sends only the buy
                    ' side. Example: quantity 2, price 1.25, Precision 2, LotSize 10 gives
                    ' quantity 20 and amount 1.25 × 100 × 10 = 1250.
                    If Val(Value(3)) <> 0 Then
                        oOMNM.OMaddData(12003, "B")
                        oOMNM.OMaddData(54041, Val(Value(3)) * LotSize)
                        oOMNM.OMaddData(54043, Val(Value(4)) * 10 ^ Precision * LotSize)
                    ElseIf Val(Value(5)) <> 0 Then
                        oOMNM.OMaddData(12003, "S")
                        oOMNM.OMaddData(54042, Val(Value(5)) * LotSize)
                        oOMNM.OMaddData(54044, Val(Value(6)) * 10 ^ Precision * LotSize)
                    End If
                    ' Unlike the ICEX routines, the product code is read from field 7 of each line
                    ' rather than from the combo box.
                    oOMNM.OMaddData(64030, Trim(Value(7)))
                    oOMNM.OMaddData(54211, "NP")
                    oOMNM.OMaddData(64056, UserIdBroker)
                    oOMNM.OMaddData(54247, Trim(SourceUserId))
                    oOMNM.OMaddData(50100, getDateBOE(Now))
                    oOMNM.OMaddData(63059, "1")
                    ' Only the row index and total are carried here, without field 0.
                    oOMNM.OMaddData(32760, iRow & "," & NoOfRows)
                    Dim oRqMId As OMRequest = oNestNexusEngine.addRq(oOMNM, oCRqCb, oNresCntxt)
                    oOMNM = Nothing

                Else
                    oOMNM = Nothing
                    ' The unmatched line is appended to the same failure entry instead of on a
                    ' separate list row.
                    theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the DGCX Contract file uploaded :" & theFileUploadForm.lstValidationFine.Items(iRow))
                End If


' Both the zero-quantity skip and the normal path arrive here before the next row.
NextRow:
            Next
        Catch ex As Exception
            ' The error is only shown to the user; the routine then returns without a value.
            MsgBox(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Mirrors ReqDealerClientPositionDGCX, except that quantities and amounts go into tags
    ''' 64770–64773, the remark is "user cf pos", and unmatched contracts are dropped without any
    ''' failure entry.
    ''' </summary>
    Public Function ReqDealerClientPositionDGCX_cf()
        Try

            Dim oOMRq As OMRequest

            Dim oCRqCb As New modCallBack.CRqCb()

            Dim oNresCntxt = New Object()
            Dim iProgress As Double
            Dim Value() As String
            Dim NoOfRows As Integer
            NoOfRows = theFileUploadForm.lstValidationFine.Items.Count
            iProgress = theFileUploadForm.lstValidationFine.Items.Count
            Dim iRow As Integer
            Dim iMsg As String
            Dim Accountinfo() As String
            Dim ProductToken As String
            Dim OrderType As String
            Dim Filter As String
            Dim ProdRows() As DataRow
            Dim LotSize As Long
            Dim BuyPrice, SellPrice As Double
            Dim Precision As Integer
            Dim dblCalcBuyAmt, dblCalcSellAmt, dblCalcBuyPrc, dblCalcSellPrc As Double


            oOMRq = New OMRequest("om_publish_cf_positions_fu")
            For iRow = 0 To NoOfRows - 1

                Dim oOMNM = New OMNM(oOMRq.OMgetRqMsg())

                iMsg = theFileUploadForm.lstValidationFine.Items(iRow)

                Progress_Bar(iProgress, iRow + 1)

                Value = Split(iMsg, ",")
                If Val(Value(3)) = 0 And Val(Value(5)) = 0 Then
                    GoTo NextRow
                End If

                Filter = "UniqueIdentifier='" & Replace(Trim(Value(2)), "'", "''") & "'"
                ProdRows = DGCXContractTable.Select(Filter)
                If ProdRows.Length > 0 Then
                    ProductToken = ProdRows(0).Item("Token").ToString
                    LotSize = ProdRows(0).Item("LotSize").ToString
                    Precision = ProdRows(0).Item("Precision").ToString

                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        oOMNM.OMaddData(31003, Trim(UCase(Value(0))) & "-" & BrokerCode)
                    Else
                        oOMNM.OMaddData(31003, Trim(UCase(Value(0))))
                    End If
                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        oOMNM.OMaddData(54001, Trim(UCase(Value(1))) & "-" & BrokerCode)
                    Else
                        oOMNM.OMaddData(54001, Trim(UCase(Value(1))))
                    End If
                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        oOMNM.OMaddData(64050, "account-" & Trim(UCase(Value(1))) & "-" & BrokerCode)
                    Else
                        oOMNM.OMaddData(64050, "account-" & Trim(UCase(Value(1))))
                    End If
                    oOMNM.OMaddData(63001, "dgx_fo")

                    oOMNM.OMaddData(10100, Trim(ProductToken))
                    If Val(Value(3)) <> 0 Then
                        oOMNM.OMaddData(12003, "B")
                        ' Same lot-size and 10^Precision scaling as the NP routine, only under
                        ' different tags.
                        oOMNM.OMaddData(64770, Val(Value(3)) * LotSize)
                        oOMNM.OMaddData(64772, Val(Value(4)) * 10 ^ Precision * LotSize)
                    ElseIf Val(Value(5)) <> 0 Then
                        oOMNM.OMaddData(12003, "S")
                        oOMNM.OMaddData(64771, Val(Value(5)) * LotSize)
                        oOMNM.OMaddData(64773, Val(Value(6)) * 10 ^ Precision * LotSize)
                    End If
                    oOMNM.OMaddData(64030, Trim(Value(7)))
                    ' This remark separates these messages from the "NP" ones that share the same
                    ' request name.
                    oOMNM.OMaddData(54211, "user cf pos")
                    oOMNM.OMaddData(64056, UserIdBroker)
                    oOMNM.OMaddData(54247, Trim(SourceUserId))
                    oOMNM.OMaddData(50100, getDateBOE(Now))
                    oOMNM.OMaddData(63059, "1")
                    oOMNM.OMaddData(32760, iRow & "," & NoOfRows)
                    Dim oRqMId As OMRequest = oNestNexusEngine.addRq(oOMNM, oCRqCb, oNresCntxt)
                    oOMNM = Nothing

                Else

                End If


NextRow:
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

End Module
