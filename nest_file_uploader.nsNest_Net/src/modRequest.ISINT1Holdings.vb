' Turns uploaded holdings records into "om_add_btst_holdings_fu" requests and queues one per
' record through oNestNexusEngine.addRq. ReqISINT1Holdings reads pipe-delimited lines from the
' form's validated list and resolves each ISIN to exchange codes itself, using ISINmasTable for
' BSE and GetToken for NSE and MCX. ReqISINT1Holdings_dataset reads File_To_DataTable, where the
' exchange codes already sit in columns 10 to 12. Both fill the same numeric tags, fall back to
' HaircutTable and then "1" for the haircut, and advance Progress_Bar once per record.
Imports com.prideren.omne.om
Imports com.prideren.omne.ose
Imports nest_file_uploader.nsNest_Net.modCallBack
Imports nest_file_uploader.nsNest_Net.modGeneral

Partial Module modRequest

#Region " ISEC T1 Holdings "
    ''' <summary>
    ''' Sends one request per entry in lstValidationFine and routes ISINs that match no exchange to
    ''' lstUpdationFailure instead.
    ''' </summary>
    Public Sub ReqISINT1Holdings()
        Dim objRq As CRqCb = New CRqCb()
        Dim objUserToken As Object = New Object()
        Dim lngReqId As Integer
        Dim arrdRefdata As String()
        ' Held as a Double only because it is passed to Progress_Bar as the total; str11 bounds
        ' the loop.
        Dim str1 As Double = theFileUploadForm.lstValidationFine.Items.Count
        Dim str11 As Integer = theFileUploadForm.lstValidationFine.Items.Count
        ' Built once; each record gets a fresh OMNM created from this template's message, so tags
        ' never carry over between records.
        Dim objrqom As OMRequest = New OMRequest("om_add_btst_holdings_fu")
        ' The loop index is also the request sequence number sent in tag 32760.
        For lngReqId = 0 To (str11 - 1)
            Dim strfields As String
            Dim strcode As String
            Dim strScripCode As String
            Dim mcxScripCode As String
            ' Expected layout: field 0 account, field 1 ISIN, field 2 the tag 64204 value, then
            ' optional fields 3 to 7.
            strfields = CType(theFileUploadForm.lstValidationFine.Items(lngReqId), String)

            ' Progress is one-based, so the last record reports str1 of str1.
            Progress_Bar(str1, lngReqId + 1)

            strcode = ""
            Dim isbse As Boolean = False
            Dim isnse As Boolean = False
            Dim ismcx As Boolean = False
            arrdRefdata = Split(strfields, "|")
            Dim objrssom As OMNM = New OMNM(objrqom.OMgetRqMsg)
            ' With the box checked, an account " ab12 " becomes "AB12-" followed by BrokerCode.
            If (theFileUploadForm.chkPostFixBroker.Checked = True) Then
                objrssom.OMaddData(54001, Trim(UCase(arrdRefdata(0))) & "-" & BrokerCode)
            Else
                objrssom.OMaddData(54001, Trim(UCase(arrdRefdata(0))))
            End If

            strScripCode = ""
            Dim drarr As DataRow()
            ' Only the first matching ISIN row is used for the BSE scrip code.
            drarr = ISINmasTable.Select("ISIN='" & Trim(arrdRefdata(1)) & "'")
            If drarr.Length > 0 Then
                strScripCode = (drarr(0)("Scripcode")).ToString
                ' A message can carry several 63001/10100 pairs, added in BSE, NSE, MCX order, one
                ' for each exchange that matched.
                objrssom.OMaddData(63001, "bse_cm")
                objrssom.OMaddData(10100, strScripCode)
                isbse = True
            End If

            strcode = ""
            ' The ISIN goes in the last argument; an empty result is treated as no NSE match.
            strcode = GetToken("NSE", "", "", "", "", 0, "", "", "", "", "", Trim(arrdRefdata(1)))
            If strcode <> "" Then
                objrssom.OMaddData(63001, "nse_cm")
                objrssom.OMaddData(10100, strcode)
                isnse = True
            End If

            mcxScripCode = ""
            mcxScripCode = GetToken("MCXSX-EQ", "", "", "", "", 0, "", "", "", "", "", Trim(arrdRefdata(1)))
            If mcxScripCode <> "" Then
                objrssom.OMaddData(63001, "mcx_cm")
                objrssom.OMaddData(10100, mcxScripCode)
                ismcx = True
            End If
            ' A record with no match on any exchange sends nothing, yet the total still counts it
            ' in later 32760 values.
            If isbse = False And isnse = False And ismcx = False Then
                theFileUploadForm.lstUpdationFailure.Items.Add("ISIN code Mismatch with the Scripmaster files uploaded " + arrdRefdata(1))
                ' Jumps to the label just before Next, so the loop moves on to the next record.
                GoTo continueoutterloop
            End If
            ' Val reads leading digits and gives 0 for non-numeric text, e.g. "12abc" gives 12 and
            ' "abc" gives 0.
            objrssom.OMaddData(64204, Val(arrdRefdata(2)))

            'HairCut
            If UBound(arrdRefdata) >= 3 Then
                If arrdRefdata(3) <> "" Then
                    ' A haircut tag is only considered when field 3 is exactly 1.
                    If Val(arrdRefdata(3)) = 1 Then
                        ' AndAlso keeps field 6 from being indexed when the line has fewer than
                        ' seven fields; a positive value overrides the table.
                        If UBound(arrdRefdata) >= 6 AndAlso Val(arrdRefdata(6)) > 0 Then
                            objrssom.OMaddData(64436, Val(arrdRefdata(6)))
                        Else
                            ' If HaircutDS is Nothing, this path adds no tag 64436 at all, unlike
                            ' the dataset path, which then adds "1".
                            If Not HaircutDS Is Nothing Then
                                ' The lookup key follows the first exchange matched (BSE, then
                                ' NSE, then MCX), and Val drops leading zeros, so "022" is looked
                                ' up as '22'.
                                If isbse Then
                                    drarr = HaircutTable.Select("Scripcode='" & Val(strScripCode) & "'")
                                ElseIf isnse Then
                                    drarr = HaircutTable.Select("Token='" & Val(strcode) & "'")
                                ElseIf ismcx Then
                                    drarr = HaircutTable.Select("MCXToken='" & Val(mcxScripCode) & "'")
                                End If
                                If drarr.Length > 0 Then
                                    ' Takes the second column of the first matching haircut row.
                                    Dim dbhaircut As Double = Val(drarr(0)(1))
                                    objrssom.OMaddData(64436, dbhaircut)
                                Else
                                    objrssom.OMaddData(64436, "1")
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' Field 3 is also sent on its own whenever it is non-blank, whether or not it is 1.
            If UBound(arrdRefdata) >= 3 Then
                If Trim(arrdRefdata(3)) <> "" Then
                    objrssom.OMaddData(64437, Val(arrdRefdata(3)))
                End If
            End If

            If UBound(arrdRefdata) >= 4 Then
                If Trim(arrdRefdata(4)) <> "" Then
                    objrssom.OMaddData(64438, Val(arrdRefdata(4)))
                End If
            End If

            If UBound(arrdRefdata) >= 5 Then
                If Trim(arrdRefdata(5)) <> "" Then
                    objrssom.OMaddData(64435, Val(arrdRefdata(5)))
                End If
            End If

            '                      GHP
            If UBound(arrdRefdata) >= 7 Then
                If Trim(arrdRefdata(7)) <> "" Then
                    ' Scaled by 100 before sending, e.g. "0.25" is sent as 25.
                    objrssom.OMaddData(64439, Val(arrdRefdata(7)) * 100)
                End If
            End If

            ' The list path always sends "CNC"; the dataset path takes this value from column 8.
            objrssom.OMaddData(64030, "CNC")
            objrssom.OMaddData(64056, UserIdBroker)
            objrssom.OMaddData(54247, Trim(SourceUserId))
            ' Sent as "index,total", e.g. the third of five lines sends "2,5".
            objrssom.OMaddData(32760, (lngReqId & "," & (str11)))
            ' The returned request is not used further.
            Dim objRqst As OMRequest = oNestNexusEngine.addRq(objrssom, objRq, objUserToken)
            objrssom = Nothing
continueoutterloop:
        Next
    End Sub

    ''' <summary>
    ''' Same request as the list path, but built from File_To_DataTable rows with columns 0 to 12; a
    ''' row whose column 0 is "VALIDATE_ERROR" is skipped.
    ''' </summary>
    Public Sub ReqISINT1Holdings_dataset()
        Try
            Dim objRq As CRq_Cb = New CRq_Cb()
            Dim objUserToken As Object = New Object()
            Dim lngReqId As Integer
            Dim strTotalRecordsCount As Integer
            strTotalRecordsCount = File_To_DataTable.Rows.Count
            ' Decremented once per skipped row, so rows after a skip report a smaller total in tag
            ' 32760.
            Dim TempstrTotalRecordsCount As Integer = File_To_DataTable.Rows.Count
            Dim str1 As Double = strTotalRecordsCount
            Dim objrqom As OMRequest = New OMRequest("om_add_btst_holdings_fu")
            For lngReqId = 0 To (strTotalRecordsCount - 1)
                Progress_Bar(str1, lngReqId + 1)
                ' Skipped rows still advance the progress bar, since Progress_Bar runs before this
                ' check.
                If File_To_DataTable.Rows(lngReqId)(0) <> "VALIDATE_ERROR" Then
                    Dim objrssom As OMNM = New OMNM(objrqom.OMgetRqMsg)
                    If (theFileUploadForm.chkPostFixBroker.Checked = True) Then
                        objrssom.OMaddData(54001, Trim(UCase(File_To_DataTable.Rows(lngReqId)(0))) & "-" & BrokerCode)
                    Else
                        objrssom.OMaddData(54001, Trim(UCase(File_To_DataTable.Rows(lngReqId)(0))))
                    End If

                    Dim drarr As DataRow()
                    ' Columns 10, 11 and 12 hold the BSE, NSE and MCX codes; DBNull or blank cells
                    ' add no pair, and a row with none of them is still sent.
                    If File_To_DataTable.Rows(lngReqId)(10) IsNot DBNull.Value Then
                        If Trim(File_To_DataTable.Rows(lngReqId)(10)) <> "" Then
                            objrssom.OMaddData(63001, "bse_cm")
                            objrssom.OMaddData(10100, File_To_DataTable.Rows(lngReqId)(10))
                        End If
                    End If

                    If File_To_DataTable.Rows(lngReqId)(11) IsNot DBNull.Value Then
                        If Trim(File_To_DataTable.Rows(lngReqId)(11)) <> "" Then
                            objrssom.OMaddData(63001, "nse_cm")
                            objrssom.OMaddData(10100, File_To_DataTable.Rows(lngReqId)(11))
                        End If
                    End If

                    If File_To_DataTable.Rows(lngReqId)(12) IsNot DBNull.Value Then
                        If Trim(File_To_DataTable.Rows(lngReqId)(12)) <> "" Then
                            objrssom.OMaddData(63001, "mcx_cm")
                            objrssom.OMaddData(10100, File_To_DataTable.Rows(lngReqId)(12))
                        End If
                    End If
                    objrssom.OMaddData(64204, Val(File_To_DataTable.Rows(lngReqId)(2)))

                    'HairCut
                    If Val(File_To_DataTable.Rows(lngReqId)(3)) = 1 Then
                        Dim Haircut As Double = 0.0
                        Dim isHFound As Boolean = False
                        ' A positive haircut in field 6 overrides the table, as on the list
                        ' path. An empty, zero or negative value falls back to the table.
                        If (Val(File_To_DataTable.Rows(lngReqId)(6)) > 0) Then
                            objrssom.OMaddData(64436, Val(File_To_DataTable.Rows(lngReqId)(6)))
                            isHFound = True
                        Else
                            ' The table is searched by column 10 against Scripcode first, then by
                            ' column 11 against Token; the MCX code is never used for lookup here.
                            If Not HaircutDS Is Nothing Then
                                If File_To_DataTable.Rows(lngReqId)(10) IsNot DBNull.Value Then
                                    If Trim(File_To_DataTable.Rows(lngReqId)(10)) <> "" Then
                                        drarr = HaircutTable.Select("Scripcode='" & File_To_DataTable.Rows(lngReqId)(10) & "'")
                                        If drarr.Length > 0 Then
                                            ' The "Haircut" cell is read as text and converted to
                                            ' Double on assignment.
                                            Haircut = HaircutTable.Select("Scripcode='" & File_To_DataTable.Rows(lngReqId)(10) & "'")(0)("Haircut").ToString
                                            objrssom.OMaddData(64436, Haircut)
                                            isHFound = True
                                        End If
                                    End If
                                End If
                                If isHFound = False Then
                                    If File_To_DataTable.Rows(lngReqId)(11) IsNot DBNull.Value Then
                                        If Trim(File_To_DataTable.Rows(lngReqId)(11)) <> "" Then
                                            drarr = HaircutTable.Select("Token='" & File_To_DataTable.Rows(lngReqId)(11) & "'")
                                            If drarr.Length > 0 Then
                                                Haircut = HaircutTable.Select("Token='" & File_To_DataTable.Rows(lngReqId)(11) & "'")(0)("Haircut").ToString
                                                objrssom.OMaddData(64436, Haircut)
                                                isHFound = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        ' Covers both a failed lookup and a missing HaircutDS.
                        If isHFound = False Then
                            objrssom.OMaddData(64436, "1")
                        End If
                    End If

                    ' Unlike the list path, tags 64437 and 64438 are sent for every row, not only
                    ' when the cell is non-blank.
                    objrssom.OMaddData(64437, Val(File_To_DataTable.Rows(lngReqId)(3)))
                    objrssom.OMaddData(64438, Val(File_To_DataTable.Rows(lngReqId)(4)))

                    If File_To_DataTable.Rows(lngReqId)(5) IsNot DBNull.Value Then
                        If Trim(File_To_DataTable.Rows(lngReqId)(5)) <> "" Then
                            objrssom.OMaddData(64435, Val(File_To_DataTable.Rows(lngReqId)(5)))
                        End If
                    End If
                    '                      GHP
                    If File_To_DataTable.Rows(lngReqId)(7) IsNot DBNull.Value Then
                        If Trim(File_To_DataTable.Rows(lngReqId)(7)) <> "" Then
                            objrssom.OMaddData(64439, Val(File_To_DataTable.Rows(lngReqId)(7)) * 100)
                        End If
                    End If
                    If File_To_DataTable.Rows(lngReqId)(8) IsNot DBNull.Value AndAlso Trim(File_To_DataTable.Rows(lngReqId)(8)) <> "" Then
                        objrssom.OMaddData(64030, File_To_DataTable.Rows(lngReqId)(8))
                    Else
                        objrssom.OMaddData(64030, "CNC")
                    End If

                    If File_To_DataTable.Rows(lngReqId)(9) IsNot DBNull.Value AndAlso Trim(File_To_DataTable.Rows(lngReqId)(9)) <> "" Then
                        ' Tag 64182 exists only on this path and defaults to "MIS".
                        objrssom.OMaddData(64182, File_To_DataTable.Rows(lngReqId)(9))
                    Else
                        objrssom.OMaddData(64182, "MIS")
                    End If

                    objrssom.OMaddData(64056, UserIdBroker)
                    objrssom.OMaddData(54247, Trim(SourceUserId))
                    ' Sends "account,index,total+1"; e.g. with five rows and row 1 invalid, row 0
                    ' sends ",0,6" after the account and row 2 sends ",2,5".
                    objrssom.OMaddData(32760, (Trim(File_To_DataTable.Rows(lngReqId)(0)) & "," & lngReqId & "," & (TempstrTotalRecordsCount + 1)))
                    Dim objRqst As OMRequest = oNestNexusEngine.addRq(objrssom, objRq, objUserToken)
                    objrssom = Nothing
                Else
                    TempstrTotalRecordsCount = TempstrTotalRecordsCount - 1
                End If
            Next
        Catch ex As Exception
            ' Any exception ends the loop, so rows after the failing one are not sent.
            MsgBox(ex.Message, , "Nest_File_Uploader")
        End Try
    End Sub
#End Region
End Module
