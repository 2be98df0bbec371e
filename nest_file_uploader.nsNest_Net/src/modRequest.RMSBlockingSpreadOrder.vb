' Turns each validated pipe-delimited upload row into one blocking or unblocking request and hands
' it to oNestNexusEngine, updating the progress bar as it goes. Field 15 picks the add or delete
' transaction code, and one identity field is chosen by priority. Field 8, the exchange segment,
' decides how the instrument fields are resolved. Cash segments are checked against the loaded
' security or scrip tables, while the listed derivative segments look up a trading symbol for both
' expiries (fields 13 and 14) in the matching contract table. Any other segment passes its raw
' fields through as instrument, leg and expiry tags. Rows that fail a lookup or date parse go to
' the form's failure list and are skipped, while a missing table or any other unexpected exception
' shows a message box and ends the whole upload.
Imports omnesys.scoket.cltsock2
Imports Microsoft.Office.Interop

Imports com.prideren.omne.ose
Imports com.prideren.omne.om.val
Imports com.prideren.omne.om

Partial Module modRequest

    ''' <summary>
    ''' Reads its input only from theFileUploadForm.lstValidationFine and reports through
    ''' lstUpdationFailure and message boxes. No return value is assigned, so callers get Nothing.
    ''' </summary>
    Function ReqRMSBlockingUnBlocking_SpreadOrder()
        Dim SymbolExpArr(), ExpArr() As String
        Dim scripcode As Long
        Dim ExpSymbol, ExpContract, TradingCode, tSymbol, ts_algoID As String
        Dim intCount, intLoop As Integer
        Dim strMsg As String
        Dim counter As Double
        Dim dr() As DataRow
        Dim token As String
        Dim tranCodePost As String

        Try
            ' One callback block and one context object are created here and passed with every
            ' request in the loop, so all rows share them.
            Dim oRqCrCbkLst As New modCallBack.CRqCbBlock
            Dim oContext As New Object

            ' The row count is taken once before the loop. counter carries the same total as a
            ' Double for Progress_Bar.
            intCount = theFileUploadForm.lstValidationFine.Items.Count
            counter = theFileUploadForm.lstValidationFine.Items.Count

            For intLoop = 0 To intCount - 1
                strMsg = theFileUploadForm.lstValidationFine.Items(intLoop)
                ' Called before the row is processed, with the total and the 1-based row position,
                ' e.g. (4, 1) for the first of four rows.
                Call Progress_Bar(counter, intLoop + 1)

                ' Fields are zero-based and fixed by the upload layout. Fields 0 to 15 are read
                ' unconditionally and field 16 when fields 0 to 4 are blank, so a row with fewer
                ' fields raises an index error that reaches the outer handler and stops the
                ' upload.
                SymbolExpArr = Split(strMsg, "|")
                'Date Formate conversion is required if Uploaded file date format is like this dd/mm/yyyy
                If Trim(SymbolExpArr(15)) = "Y" Then
                    tranCodePost = "om_add_block_fu"
                ElseIf Trim(SymbolExpArr(15)) = "N" Then
                    tranCodePost = "om_delete_block_fu"
                End If


                ' A fresh request is built for every row. Every tag below is added through omNM,
                ' which is constructed from this request's message.
                Dim omReq As New com.prideren.omne.om.OMRequest(tranCodePost)
                Dim omNM As New com.prideren.omne.om.OMNM(omReq.OMgetRqMsg)

                ' Only the first non-blank of fields 0, 1, 2, 3, 4 and 16 is sent, in that order.
                ' For example, a row with both a client id (field 1) and a trading account (field
                ' 2) sends only the client id. If all of them are blank, no identity tag is added.
                If Trim(SymbolExpArr(0)) <> "" Then
                    ' "ALL" in field 0 adds no user tag, and because this branch of the ElseIf
                    ' chain is already taken, fields 1 to 4 and 16 are not consulted either.
                    If Trim(SymbolExpArr(0)) = "ALL" Then
                    Else
                        omNM.OMaddData(SPAM_TAGS.User_Id_64056, Trim(SymbolExpArr(0)))
                    End If

                ElseIf Trim(SymbolExpArr(1)) <> "" Then
                    ' With the broker checkbox ticked, "-" and BrokerCode are appended after
                    ' upper-casing, e.g. " ab12 " becomes "AB12-" followed by BrokerCode. Field 0
                    ' never gets this suffix.
                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        omNM.OMaddData(SPAM_TAGS.Client_Id_64053, Trim(UCase(SymbolExpArr(1))) + "-" + BrokerCode)
                    Else
                        omNM.OMaddData(SPAM_TAGS.Client_Id_64053, Trim(UCase(SymbolExpArr(1))))
                    End If
                ElseIf Trim(SymbolExpArr(2)) <> "" Then
                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        omNM.OMaddData(SPAM_TAGS.Trading_Acnt_31003, Trim(UCase(SymbolExpArr(2))) + "-" + BrokerCode)
                    Else
                        omNM.OMaddData(SPAM_TAGS.Trading_Acnt_31003, Trim(UCase(SymbolExpArr(2))))
                    End If
                ElseIf Trim(SymbolExpArr(3)) <> "" Then
                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        ' Unlike fields 1, 2, 4 and 16, field 3 is trimmed but not upper-cased.
                        omNM.OMaddData(SPAM_TAGS.Alt_User_Id_64052, Trim(SymbolExpArr(3)) + "-" + BrokerCode)
                    Else
                        omNM.OMaddData(SPAM_TAGS.Alt_User_Id_64052, Trim(SymbolExpArr(3)))
                    End If
                ElseIf Trim(SymbolExpArr(4)) <> "" Then
                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        omNM.OMaddData(SPAM_TAGS.Source_Id_54001, Trim(UCase(SymbolExpArr(4))) + "-" + BrokerCode)
                    Else
                        omNM.OMaddData(SPAM_TAGS.Source_Id_54001, Trim(UCase(SymbolExpArr(4))))
                    End If
                ElseIf Trim(SymbolExpArr(16)) <> "" Then
                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        omNM.OMaddData(SPAM_TAGS.Cover_Order_13034, Trim(UCase(SymbolExpArr(16))) + "-" + BrokerCode)
                    Else
                        omNM.OMaddData(SPAM_TAGS.Cover_Order_13034, Trim(UCase(SymbolExpArr(16))))
                    End If
                End If

                If Trim(SymbolExpArr(5)) <> "" Then
                    omNM.OMaddData(SPAM_TAGS.Remarks_12003, Trim(SymbolExpArr(5)))
                End If

                If Trim(SymbolExpArr(6)) <> "" Then
                    omNM.OMaddData(SPAM_TAGS.Remote_Order_Id_64030, Trim(SymbolExpArr(6)))
                End If

                If Trim(SymbolExpArr(7)) <> "" Then
                    omNM.OMaddData(SPAM_TAGS.Product_Code_64253, Trim(SymbolExpArr(7)))
                End If

                ' The exchange tag is left out when field 8 is blank or "ALL". Such rows fall
                ' through to the generic branch below, since they match none of the named
                ' segments.
                If Trim(SymbolExpArr(8)) <> "" And Trim(SymbolExpArr(8)) <> "ALL" Then
                    omNM.OMaddData(SPAM_TAGS.AccExchange_63001, Trim(SymbolExpArr(8)))
                End If

                If Trim(SymbolExpArr(8)) = "nse_cm" Then
                    If Trim(SymbolExpArr(9)) <> "" And Trim(SymbolExpArr(10)) <> "" Then
                        ' Only rows marked ActiveScrip='1' count. Symbol and series must both
                        ' match one of them for the row to go on.
                        dr = SecurityTable.Select("Symbol='" & Trim(SymbolExpArr(9)) & "' AND Series='" & Trim(SymbolExpArr(10)) & "' AND ActiveScrip='1'")
                        If dr.Length > 0 Then
                            ' The token is built from the input rather than read from the table,
                            ' e.g. symbol "ABC" and series "EQ" give "ABC-EQ".
                            omNM.OMaddData(SPAM_TAGS.Token_63100, Trim(SymbolExpArr(9)) & "-" & Trim(SymbolExpArr(10)))
                        Else
                            theFileUploadForm.lstUpdationFailure.Items.Add("Invalid SYMBOL SERIES : " & SymbolExpArr(9) & ", " & SymbolExpArr(10) & ", Row no. " & intLoop + 1 & ", " & strMsg)
                            GoTo nextr
                        End If
                    ElseIf Trim(SymbolExpArr(9)) <> "" And Trim(SymbolExpArr(10)) = "" Then
                        ' With only one of symbol or series given, no table check is made: the
                        ' symbol goes as a security code, or the series field goes as an ISIN.
                        ' With both blank, no instrument tag is sent.
                        omNM.OMaddData(SPAM_TAGS.Security_Code_3, Trim(SymbolExpArr(9)))
                    ElseIf Trim(SymbolExpArr(9)) = "" And Trim(SymbolExpArr(10)) <> "" Then
                        omNM.OMaddData(SPAM_TAGS.ISIN_10610, Trim(SymbolExpArr(10)))
                    End If
                ElseIf Trim(SymbolExpArr(8)) = "bse_cm" Then
                    If Trim(SymbolExpArr(9)) <> "" Then
                        Try
                            ' The Try covers only the lookup. If it throws, for instance because
                            ' the scrip master was never loaded, the message is shown and Exit
                            ' Function abandons every remaining row, while rows already submitted
                            ' stay submitted.
                            dr = SCRIPmasTable.Select("Scripcode='" & Trim(SymbolExpArr(9)) & "'")
                        Catch ex As Exception
                            MsgBox("Upload the Scrip mas file. This file is not uploaded")
                            Exit Function
                        End Try
                        If dr.Length > 0 Then
                            ' The trading symbol of the first matching row becomes the token, and
                            ' the scripcode from the file is sent alongside it.
                            tSymbol = SCRIPmasTable.Select("Scripcode='" & Trim(SymbolExpArr(9)) & "'")(0).Item("TradingSymbol").ToString
                            omNM.OMaddData(SPAM_TAGS.Token_63100, Trim(tSymbol))
                            omNM.OMaddData(SPAM_TAGS.ScripCode_10100, Trim(SymbolExpArr(9)))
                        Else
                            theFileUploadForm.lstUpdationFailure.Items.Add("Invalid Scripcode : " & SymbolExpArr(9) & ", Row no. " & intLoop + 1 & ", " & strMsg)
                            GoTo nextr
                        End If
                    ElseIf Trim(SymbolExpArr(10)) <> "" Then
                        omNM.OMaddData(SPAM_TAGS.ISIN_10610, Trim(SymbolExpArr(10)))
                    End If
                ElseIf Trim(SymbolExpArr(8)) = "nsel_sm" Then
                    If Trim(SymbolExpArr(9)) <> "" Then
                        omNM.OMaddData(SPAM_TAGS.Security_Code_3, Trim(SymbolExpArr(9)))
                    End If
                    If Trim(SymbolExpArr(10)) <> "" Then
                        omNM.OMaddData(SPAM_TAGS.ISINCode_10106, Trim(SymbolExpArr(10)))
                    End If

                ElseIf Trim(SymbolExpArr(8)) = "nse_fo" Or Trim(SymbolExpArr(8)) = "ncx_fo" Or Trim(SymbolExpArr(8)) = "mcx_fo" Or Trim(SymbolExpArr(8)) = "cde_fo" Or Trim(SymbolExpArr(8)) = "mcx_sx" Or Trim(SymbolExpArr(8)) = "bse_fo" Then
                    ' All of symbol, instrument, option type, strike and first expiry (fields 9 to
                    ' 13) must be present. If any is blank, no instrument tags are added for this
                    ' segment and the row is still submitted.
                    If Trim(SymbolExpArr(9)) <> "" And Trim(SymbolExpArr(10)) <> "" And Trim(SymbolExpArr(11)) <> "" And Trim(SymbolExpArr(12)) <> "" And Trim(SymbolExpArr(13)) <> "" Then
                        ' The strike in scripcode is encoded to match the contract tables'
                        ' StrikePrice. Futures use -1. Options scale field 12 by 100, or by
                        ' 10000000 for cde_fo. Because scripcode is a Long, the product is
                        ' rounded, e.g. 1500.5 gives 150050 and cde_fo 82.25 gives 822500000.
                        If Mid(SymbolExpArr(10), 1, 3) = "FUT" Then
                            scripcode = -1
                        ElseIf Mid(SymbolExpArr(10), 1, 3) = "OPT" Then
                            If Trim(SymbolExpArr(8)) = "cde_fo" Then
                                scripcode = Val(SymbolExpArr(12)) * 10000000
                            Else
                                scripcode = Val(SymbolExpArr(12)) * 100
                            End If
                        End If


                        ' Example: "25/01/2024" splits into {"25","01","2024"}, and the month
                        ' digits "01" come from characters 4 and 5 of the untrimmed field.
                        ' ExpSymbol becomes "25-" & GetMonth("01") & "-2024". The day must
                        ' therefore be two digits with no leading space.
                        ExpArr = Split(Trim(SymbolExpArr(13)), "/")
                        ExpSymbol = ExpArr(0) + "-" + GetMonth(Mid(SymbolExpArr(13), 4, 2)) + "-" + ExpArr(2)

                        ' The second expiry (field 14) is converted the same way into ExpContract.
                        ' It is not part of the non-blank check above.
                        ExpArr = Split(Trim(SymbolExpArr(14)), "/")
                        ExpContract = ExpArr(0) + "-" + GetMonth(Mid(SymbolExpArr(14), 4, 2)) + "-" + ExpArr(2)

                        ' Any exception raised by the lookups below, including from a contract
                        ' table that is not loaded, shows the contract-file message and ends the
                        ' whole function.
                        Try

                            If Trim(SymbolExpArr(8)) = "nse_fo" Then
                                ' Each segment runs two lookups on instrument (field 10), symbol
                                ' (9), expiry, strike and option type (11). The field 13 expiry
                                ' yields the token and the field 14 expiry yields the contract
                                ' tag. If either finds nothing, the row is listed as a failure and
                                ' skipped.
                                dr = ContractTable.Select("InstrumentName='" & Trim(SymbolExpArr(10)) & " ' AND Symbol='" & Trim(SymbolExpArr(9)) & "' AND ExpiryDate='" & Trim(ExpSymbol) & "' AND StrikePrice ='" & Trim(scripcode) & "' and OptionType='" & Trim(SymbolExpArr(11)) & "'")
                                If dr.Length > 0 Then
                                    ' The nse_fo and ncx_fo branches run the same Select a second
                                    ' time to read TradingSymbol, whereas the other segments read
                                    ' it from dr(0).
                                    tSymbol = ContractTable.Select("InstrumentName='" & Trim(SymbolExpArr(10)) & " ' AND Symbol='" & Trim(SymbolExpArr(9)) & "' AND ExpiryDate='" & Trim(ExpSymbol) & "' AND StrikePrice ='" & Trim(scripcode) & "' and OptionType='" & Trim(SymbolExpArr(11)) & "'")(0).Item("TradingSymbol").ToString
                                    omNM.OMaddData(SPAM_TAGS.Token_63100, Trim(tSymbol))
                                Else
                                    theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the Contract file : Row no. " & intLoop + 1 & ", " & strMsg)
                                    GoTo nextr
                                End If
                                dr = ContractTable.Select("InstrumentName='" & Trim(SymbolExpArr(10)) & " ' AND Symbol='" & Trim(SymbolExpArr(9)) & "' AND ExpiryDate='" & Trim(ExpContract) & "' AND StrikePrice ='" & Trim(scripcode) & "' and OptionType='" & Trim(SymbolExpArr(11)) & "'")
                                If dr.Length > 0 Then
                                    tSymbol = ContractTable.Select("InstrumentName='" & Trim(SymbolExpArr(10)) & " ' AND Symbol='" & Trim(SymbolExpArr(9)) & "' AND ExpiryDate='" & Trim(ExpContract) & "' AND StrikePrice ='" & Trim(scripcode) & "' and OptionType='" & Trim(SymbolExpArr(11)) & "'")(0).Item("TradingSymbol").ToString
                                    omNM.OMaddData(SPAM_TAGS.Contract_64503, Trim(tSymbol))
                                Else
                                    theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the Contract file : Row no. " & intLoop + 1 & ", " & strMsg)
                                    GoTo nextr
                                End If
                            ElseIf Trim(SymbolExpArr(8)) = "ncx_fo" Then
                                dr = ncdexContractTable.Select("InstrumentName='" & Trim(SymbolExpArr(10)) & " ' AND Symbol='" & Trim(SymbolExpArr(9)) & "' AND ExpiryDate='" & Trim(ExpSymbol) & "' AND StrikePrice ='" & Trim(scripcode) & "' and OptionType='" & Trim(SymbolExpArr(11)) & "'")
                                If dr.Length > 0 Then
                                    tSymbol = ncdexContractTable.Select("InstrumentName='" & Trim(SymbolExpArr(10)) & " ' AND Symbol='" & Trim(SymbolExpArr(9)) & "' AND ExpiryDate='" & Trim(ExpSymbol) & "' AND StrikePrice ='" & Trim(scripcode) & "' and OptionType='" & Trim(SymbolExpArr(11)) & "'")(0).Item("TradingSymbol").ToString
                                    omNM.OMaddData(SPAM_TAGS.Token_63100, Trim(tSymbol))
                                Else
                                    theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the ncdex_contract file : Row no. " & intLoop + 1 & ", " & strMsg)
                                    GoTo nextr
                                End If
                                dr = ncdexContractTable.Select("InstrumentName='" & Trim(SymbolExpArr(10)) & " ' AND Symbol='" & Trim(SymbolExpArr(9)) & "' AND ExpiryDate='" & Trim(ExpContract) & "' AND StrikePrice ='" & Trim(scripcode) & "' and OptionType='" & Trim(SymbolExpArr(11)) & "'")
                                If dr.Length > 0 Then
                                    tSymbol = ncdexContractTable.Select("InstrumentName='" & Trim(SymbolExpArr(10)) & " ' AND Symbol='" & Trim(SymbolExpArr(9)) & "' AND ExpiryDate='" & Trim(ExpContract) & "' AND StrikePrice ='" & Trim(scripcode) & "' and OptionType='" & Trim(SymbolExpArr(11)) & "'")(0).Item("TradingSymbol").ToString
                                    omNM.OMaddData(SPAM_TAGS.Contract_64503, Trim(tSymbol))
                                Else
                                    theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the ncdex_contract file : Row no. " & intLoop + 1 & ", " & strMsg)
                                    GoTo nextr
                                End If
                            ElseIf Trim(SymbolExpArr(8)) = "mcx_fo" Then
                                dr = mcxContractTable.Select("InstrumentName='" & Trim(SymbolExpArr(10)) & " ' AND Symbol='" & Trim(SymbolExpArr(9)) & "' AND ExpiryDate='" & Trim(ExpSymbol) & "' AND StrikePrice ='" & Trim(scripcode) & "' and OptionType='" & Trim(SymbolExpArr(11)) & "'")
                                If dr.Length > 0 Then
                                    ' The TradingSymbol cell comes back as Object and is converted
                                    ' implicitly to String.
                                    tSymbol = dr(0)("TradingSymbol")
                                    omNM.OMaddData(SPAM_TAGS.Token_63100, Trim(tSymbol))
                                Else
                                    theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the MCXScrips.bcp file : Row no. " & intLoop + 1 & ", " & strMsg)
                                    GoTo nextr
                                End If
                                dr = mcxContractTable.Select("InstrumentName='" & Trim(SymbolExpArr(10)) & " ' AND Symbol='" & Trim(SymbolExpArr(9)) & "' AND ExpiryDate='" & Trim(ExpContract) & "' AND StrikePrice ='" & Trim(scripcode) & "' and OptionType='" & Trim(SymbolExpArr(11)) & "'")
                                If dr.Length > 0 Then
                                    tSymbol = dr(0)("TradingSymbol")
                                    omNM.OMaddData(SPAM_TAGS.Contract_64503, Trim(tSymbol))
                                Else
                                    theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the MCXScrips.bcp file : Row no. " & intLoop + 1 & ", " & strMsg)
                                    GoTo nextr
                                End If
                            ElseIf Trim(SymbolExpArr(8)) = "cde_fo" Then
                                dr = CDContractTable.Select("InstrumentName='" & Trim(SymbolExpArr(10)) & " ' AND Symbol='" & Trim(SymbolExpArr(9)) & "' AND ExpiryDate='" & Trim(ExpSymbol) & "' AND StrikePrice ='" & Trim(scripcode) & "' and OptionType='" & Trim(SymbolExpArr(11)) & "'")
                                If dr.Length > 0 Then
                                    tSymbol = dr(0)("TradingSymbol")
                                    omNM.OMaddData(SPAM_TAGS.Token_63100, Trim(tSymbol))
                                Else
                                    theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the cd_contract file : Row no. " & intLoop + 1 & ", " & strMsg)
                                    GoTo nextr
                                End If
                                dr = CDContractTable.Select("InstrumentName='" & Trim(SymbolExpArr(10)) & " ' AND Symbol='" & Trim(SymbolExpArr(9)) & "' AND ExpiryDate='" & Trim(ExpContract) & "' AND StrikePrice ='" & Trim(scripcode) & "' and OptionType='" & Trim(SymbolExpArr(11)) & "'")
                                If dr.Length > 0 Then
                                    tSymbol = dr(0)("TradingSymbol")
                                    omNM.OMaddData(SPAM_TAGS.Contract_64503, Trim(tSymbol))
                                Else
                                    theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the cd_contract file : Row no. " & intLoop + 1 & ", " & strMsg)
                                    GoTo nextr
                                End If
                            ElseIf Trim(SymbolExpArr(8)) = "mcx_sx" Then
                                ' mcx_sx and bse_fo format the strike with Val(scripcode) while
                                ' the others use Trim(scripcode). For whole values both give the
                                ' same digits, e.g. 150050 becomes "150050".
                                dr = mcxsxContractTable.Select("InstrumentName='" & Trim(SymbolExpArr(10)) & " ' AND Symbol='" & Trim(SymbolExpArr(9)) & "' AND ExpiryDate='" & Trim(ExpSymbol) & "' AND StrikePrice ='" & Val(scripcode) & "' and OptionType='" & Trim(SymbolExpArr(11)) & "'")
                                If dr.Length > 0 Then
                                    tSymbol = dr(0)("TradingSymbol")
                                    omNM.OMaddData(SPAM_TAGS.Token_63100, Trim(tSymbol))
                                Else
                                    theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the cd_contract file : Row no. " & intLoop + 1 & ", " & strMsg)
                                    GoTo nextr
                                End If
                                dr = mcxsxContractTable.Select("InstrumentName='" & Trim(SymbolExpArr(10)) & " ' AND Symbol='" & Trim(SymbolExpArr(9)) & "' AND ExpiryDate='" & Trim(ExpContract) & "' AND StrikePrice ='" & Val(scripcode) & "' and OptionType='" & Trim(SymbolExpArr(11)) & "'")
                                If dr.Length > 0 Then
                                    tSymbol = dr(0)("TradingSymbol")
                                    omNM.OMaddData(SPAM_TAGS.Contract_64503, Trim(tSymbol))
                                Else
                                    theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the cd_contract file : Row no. " & intLoop + 1 & ", " & strMsg)
                                    GoTo nextr
                                End If
                            ElseIf Trim(SymbolExpArr(8)) = "bse_fo" Then
                                dr = BFOContractTable.Select("InstrumentName='" & Trim(SymbolExpArr(10)) & " ' AND Symbol='" & Trim(SymbolExpArr(9)) & "' AND ExpiryDate='" & Trim(ExpSymbol) & "' AND StrikePrice ='" & Val(scripcode) & "' and OptionType='" & Trim(SymbolExpArr(11)) & "'")
                                If dr.Length > 0 Then
                                    tSymbol = dr(0)("TradingSymbol")
                                    omNM.OMaddData(SPAM_TAGS.Token_63100, Trim(tSymbol))
                                Else
                                    theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the BFO_Contract.csv file : Row no. " & intLoop + 1 & ", " & strMsg)
                                    GoTo nextr
                                End If
                                dr = BFOContractTable.Select("InstrumentName='" & Trim(SymbolExpArr(10)) & " ' AND Symbol='" & Trim(SymbolExpArr(9)) & "' AND ExpiryDate='" & Trim(ExpContract) & "' AND StrikePrice ='" & Val(scripcode) & "' and OptionType='" & Trim(SymbolExpArr(11)) & "'")
                                If dr.Length > 0 Then
                                    tSymbol = dr(0)("TradingSymbol")
                                    omNM.OMaddData(SPAM_TAGS.Contract_64503, Trim(tSymbol))
                                Else
                                    theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the BFO_Contract.csv file : Row no. " & intLoop + 1 & ", " & strMsg)
                                    GoTo nextr
                                End If
                            End If
                        Catch ex As Exception
                            MsgBox("Upload the Contract file. This file is not uploaded")
                            Exit Function
                        End Try

                    End If
                Else
                    ' Any segment not named above, including a blank or "ALL" field 8, comes here.
                    ' Fields are passed through without any table check, and fields 9 to 12 are
                    ' sent twice: once as the main instrument tags here, and again as the Leg_1
                    ' tags further down.
                    If Trim(SymbolExpArr(9)) <> "" Then
                        omNM.OMaddData(SPAM_TAGS.Security_Code_3, Trim(SymbolExpArr(9)))
                    End If

                    If Trim(SymbolExpArr(10)) <> "" Then
                        omNM.OMaddData(SPAM_TAGS.ISINCode_10106, Trim(SymbolExpArr(10)))
                    End If

                    If Trim(SymbolExpArr(11)) <> "" Then
                        omNM.OMaddData(SPAM_TAGS.Scrip_Code__63006, Trim(SymbolExpArr(11)))
                    End If

                    ' The strike scaling depends on the first three characters of field 10, and
                    ' series starting with neither FUT nor OPT send no strike. For example, bcs_fo
                    ' with "12.5" sends "125000". A non-numeric strike raises a conversion error
                    ' that reaches the outer handler and stops all remaining rows.
                    If Trim(SymbolExpArr(12)) <> "" Then
                        If Mid(SymbolExpArr(10), 1, 3) = "FUT" Then
                            omNM.OMaddData(MNM_STRIKE_PRICE, "-1")
                        ElseIf Mid(SymbolExpArr(10), 1, 3) = "OPT" Then
                            If Trim(SymbolExpArr(8)) = "cde_fo" Then
                                omNM.OMaddData(MNM_STRIKE_PRICE, CStr(Trim(SymbolExpArr(12)) * 10000000))
                            ElseIf Trim(SymbolExpArr(8)) = "mcx_sx" Or Trim(SymbolExpArr(8)) = "bcs_fo" Then
                                omNM.OMaddData(MNM_STRIKE_PRICE, CStr(Trim(SymbolExpArr(12)) * 10000))
                            Else
                                omNM.OMaddData(MNM_STRIKE_PRICE, CStr(Trim(SymbolExpArr(12)) * 100))
                            End If
                        End If
                    End If

                    If Trim(SymbolExpArr(13)) <> "" Then
                        ' The date is split as day/month/year, with ExpArr(2) as the year,
                        ' ExpArr(1) as the month and ExpArr(0) as the day. If it fails, a
                        ' message is shown and the row is listed as a failure and not sent.
                        ExpArr = Split(Trim(SymbolExpArr(13)), "/")
                        Try
                            ' The year comes from ExpArr(2), and twoDigit is applied to the month
                            ' and day. An impossible date such as 31/02/2024, or a field without
                            ' three parts, throws inside this Try and is reported as an invalid
                            ' expiry.
                            Dim tmp = New DateTime(ExpArr(2), twoDigit(ExpArr(1)), twoDigit(ExpArr(0)))
                            ' ExpSymbol is a String, so the DateTime is turned into text using the
                            ' current culture. That text is what getDateBOE receives below.
                            ExpSymbol = tmp
                        Catch ex As Exception
                            MsgBox(ex.Message)
                            theFileUploadForm.lstUpdationFailure.Items.Add("Invalid expiry date : " & SymbolExpArr(13) & ", Row no. " & intLoop + 1 & ", " & strMsg)
                            GoTo nextr
                        End Try

                        ' The offset added to getDateBOE's result depends on field 8. mcx_cmfo and
                        ' the other mcx segments add 106199, and bse_fo adds 86399, one second
                        ' short of 24 hours. Every other segment subtracts 315513000 and then adds
                        ' (14*60+30)*60 = 52200 seconds, i.e. 14 hours 30 minutes.
                        If Trim(SymbolExpArr(8)) = "mcx_fo" Or Trim(SymbolExpArr(8)) = "mcx_sx" Or Trim(SymbolExpArr(8)) = "mcx_cmfo" Then
                            omNM.OMaddData(SPAM_TAGS.Expiration_46002, getDateBOE(Trim(ExpSymbol)) + 106199)
                        ElseIf Trim(SymbolExpArr(8)) = "bse_fo" Then
                            omNM.OMaddData(SPAM_TAGS.Expiration_46002, getDateBOE(Trim(ExpSymbol)) + 86399)
                        ElseIf Trim(SymbolExpArr(8)) <> "mcx_fo" Then
                            omNM.OMaddData(SPAM_TAGS.Expiration_46002, getDateBOE(Trim(ExpSymbol)) - 315513000 + (14 * 60 + 30) * 60)
                        End If
                    End If

                    ' The Leg_1 symbol, series and scrip code repeat fields 9 to 11 unchanged.
                    If Trim(SymbolExpArr(9)) <> "" Then
                        omNM.OMaddData(SPAM_TAGS.Leg_1_Symbol_64508, Trim(SymbolExpArr(9)))
                    End If

                    If Trim(SymbolExpArr(10)) <> "" Then
                        omNM.OMaddData(SPAM_TAGS.Leg_1_Series_64506, Trim(SymbolExpArr(10)))
                    End If

                    If Trim(SymbolExpArr(11)) <> "" Then
                        omNM.OMaddData(SPAM_TAGS.Leg_1_Scrip_Code__64510, Trim(SymbolExpArr(11)))
                    End If

                    If Trim(SymbolExpArr(12)) <> "" Then
                        ' The Leg_1 strike follows the same FUT/OPT rules and scale factors as the
                        ' main strike above.
                        If Mid(SymbolExpArr(10), 1, 3) = "FUT" Then
                            omNM.OMaddData(SPAM_TAGS.Leg_1_Strike_Price_64509, "-1")
                        ElseIf Mid(SymbolExpArr(10), 1, 3) = "OPT" Then
                            If Trim(SymbolExpArr(8)) = "cde_fo" Then
                                omNM.OMaddData(SPAM_TAGS.Leg_1_Strike_Price_64509, CStr(Trim(SymbolExpArr(12)) * 10000000))
                            ElseIf Trim(SymbolExpArr(8)) = "mcx_sx" Or Trim(SymbolExpArr(8)) = "bcs_fo" Then
                                omNM.OMaddData(SPAM_TAGS.Leg_1_Strike_Price_64509, CStr(Trim(SymbolExpArr(12)) * 10000))
                            Else
                                omNM.OMaddData(SPAM_TAGS.Leg_1_Strike_Price_64509, CStr(Trim(SymbolExpArr(12)) * 100))
                            End If
                        End If
                    End If

                    If Trim(SymbolExpArr(14)) <> "" Then

                        ' The second expiry is parsed the same way and becomes the Leg_1
                        ' expiration with the same per-segment offsets. A parse failure is
                        ' reported with field 14's text.
                        ExpArr = Split(Trim(SymbolExpArr(14)), "/")
                        Try
                            Dim tmp = New DateTime(ExpArr(2), twoDigit(ExpArr(1)), twoDigit(ExpArr(0)))
                            ExpSymbol = tmp
                        Catch ex As Exception
                            MsgBox(ex.Message)
                            theFileUploadForm.lstUpdationFailure.Items.Add("Invalid expiry date : " & SymbolExpArr(14) & ", Row no. " & intLoop + 1 & ", " & strMsg)
                            GoTo nextr
                        End Try

                        If Trim(SymbolExpArr(8)) = "mcx_fo" Or Trim(SymbolExpArr(8)) = "mcx_sx" Or Trim(SymbolExpArr(8)) = "mcx_cmfo" Then
                            omNM.OMaddData(SPAM_TAGS.Leg_1_Expiration_64507, getDateBOE(Trim(ExpSymbol)) + 106199)
                        ElseIf Trim(SymbolExpArr(8)) = "bse_fo" Then
                            omNM.OMaddData(SPAM_TAGS.Leg_1_Expiration_64507, getDateBOE(Trim(ExpSymbol)) + 86399)
                        ElseIf Trim(SymbolExpArr(8)) <> "mcx_fo" Then
                            omNM.OMaddData(SPAM_TAGS.Leg_1_Expiration_64507, getDateBOE(Trim(ExpSymbol)) - 315513000 + (14 * 60 + 30) * 60)
                        End If

                    End If
                End If

                ' Fields 17 and 18 are optional, so rows that end at field 16 are accepted. The
                ' reason code is upper-cased, and the order price is sent as given.
                If UBound(SymbolExpArr) >= 17 Then
                    If Trim(SymbolExpArr(17)) <> "" Then
                        omNM.OMaddData(SPAM_TAGS.Reason_Code_64174, Trim(UCase(SymbolExpArr(17))))
                    End If
                End If
                If UBound(SymbolExpArr) >= 18 Then
                    If Trim(SymbolExpArr(18)) <> "" Then
                        omNM.OMaddData(SPAM_TAGS.OrderPrice_20008, Trim(SymbolExpArr(18)))
                    End If
                End If

                ' These tags go on every submitted row, whatever branch it took.
                omNM.OMaddData(SPAM_TAGS.TradeExecMethod_12008, "SP")
                omNM.OMaddData(SPAM_TAGS.Source_User_Id_54247, Trim(SourceUserId))

                omNM.OMaddData(SPAM_TAGS.Entry_Date_Time_50100, getDateBOE(Date.Now))
                ' Carries the zero-based row index and the total, e.g. the third of ten rows sends
                ' "2,10".
                omNM.OMaddData(SPAM_TAGS.User_Comment_32760, CStr(intLoop) & "," & CStr(intCount))

                Dim rc As OMRequest
                ' Each row is submitted on its own. A failure in one row does not hold back the
                ' others already sent.
                rc = oNestNexusEngine.addRq(omNM, oRqCrCbkLst, oContext)

                ' Dropped here so that the next iteration builds a new message for its own
                ' request.
                omNM = Nothing


' Every GoTo nextr lands here, so a failed row skips submission and the loop moves to the next
' row.
nextr:
            Next intLoop
        Catch ex As Exception
            ' Reached by any exception not handled inside the loop. The message is shown and the
            ' remaining rows are not processed, while earlier submissions are not undone.
            MsgBox(ex.Message)
        End Try
    End Function

End Module
