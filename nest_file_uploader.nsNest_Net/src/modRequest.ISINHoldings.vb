' Turns uploaded holdings rows into OM requests and queues them on oNestNexusEngine, at most one
' request per row. The mutual-fund and dataset routines read modDataset.File_To_DataTable and skip
' rows marked VALIDATE_ERROR in column 0, while ReqISINHoldings splits pipe-delimited lines from
' the form's lstValidationFine list. Equity rows are resolved to exchange codes (BSE scrip code,
' NSE token, MCX token). When their flag field equals 1, they also get a Haircut value from
' HaircutTable. The per-row routines advance Progress_Bar for every row and list unresolved rows
' in lstUpdationFailure. Option Strict Off is what lets DataRow items be compared with strings and
' Haircut text be assigned to a Double.
Option Strict Off
Option Explicit On

Imports System.IO
Imports Microsoft.Office.Interop
Imports com.prideren.omne
Imports com.prideren.omne.om
Imports com.prideren.omne.ose

Partial Module modRequest
	
	''' <summary>
	''' Queues one om_add_holdings_mf_fu request per usable row, always tagged with exchange nse_mf
	''' and product CNC. Columns 3, 4 and 5 map to tags 64170, 64297 and 64172 only when non-empty,
	''' so a blank cell omits the tag rather than sending 0. Val keeps only a leading number, so
	''' "12.5 units" is sent as "12.5" and plain text as "0".
	''' </summary>
	Public Function ReqHoldingsMutualFund_dataset() As Object

        ' One callback and context object are shared by every request queued in the loop.
        Dim objRqCb As New modCallBack.CRqCb
        Dim oContext As New Object
        Dim i As Integer
        Dim strTemp() As String
        Dim totalRows As Int32
        Dim RowCount As Double

        Dim Quantity As Double
        Dim Margin_status() As System.Data.DataRow
        Dim runningCount As Integer

        totalRows = modDataset.File_To_DataTable.Rows.Count
        runningCount = modDataset.File_To_DataTable.Rows.Count
        RowCount = totalRows

        strRemarks = ""

        Dim oOMReq As OMRequest
        oOMReq = New OMRequest("om_add_holdings_mf_fu")
        ' The loop covers all rows, so the progress bar also advances on skipped rows.
        For i = 0 To totalRows - 1
            Call Progress_Bar(RowCount, i + 1)
            If modDataset.File_To_DataTable.Rows(i).Item(0) <> "VALIDATE_ERROR" Then
                Dim oNM As OMNM
                oNM = New OMNM(oOMReq.OMgetRqMsg)
                If (theFileUploadForm.chkPostFixBroker.Checked = True) Then
                    ' UCase then Trim, with BrokerCode appended afterwards, so client " ab12 "
                    ' with BrokerCode B1 and the box ticked is sent as "AB12-B1".
                    oNM.OMaddData(54001, Trim(UCase(modDataset.File_To_DataTable.Rows(i).Item(0))) & "-" & BrokerCode)
                Else
                    oNM.OMaddData(54001, Trim(UCase(modDataset.File_To_DataTable.Rows(i).Item(0))))
                End If
                oNM.OMaddData(63001, "nse_mf")
                oNM.OMaddData(10100, modDataset.File_To_DataTable.Rows(i).Item(1))
                oNM.OMaddData(64044, CStr(Val(modDataset.File_To_DataTable.Rows(i).Item(2))))

                If modDataset.File_To_DataTable.Rows(i).Item(3) <> "" Then
                    oNM.OMaddData(64170, CStr(Val(modDataset.File_To_DataTable.Rows(i).Item(3))))
                End If
                If modDataset.File_To_DataTable.Rows(i).Item(4) <> "" Then
                    oNM.OMaddData(64297, CStr(Val(modDataset.File_To_DataTable.Rows(i).Item(4))))
                End If
                If modDataset.File_To_DataTable.Rows(i).Item(5) <> "" Then
                    oNM.OMaddData(64172, CStr(Val(modDataset.File_To_DataTable.Rows(i).Item(5))))

                End If

                oNM.OMaddData(64030, "CNC")
                oNM.OMaddData(64056, UserIdBroker)
                oNM.OMaddData(54247, Trim(SourceUserId))
                ' Tag 32760 carries the trimmed client id without postfix, the zero-based row
                ' index and the total row count, e.g. "C1,0,25" for the first of 25 rows. Skipped
                ' rows still count in the total.
                oNM.OMaddData(32760, (Trim(modDataset.File_To_DataTable.Rows(i).Item(0))) & "," & (i) & "," & (totalRows))
                Dim req As OMRequest = oNestNexusEngine.addRq(oNM, objRqCb, oContext)
                oNM = Nothing
            Else
                runningCount = runningCount - 1
            End If
        Next i
    End Function

    ''' <summary>
    ''' Queues a single om_clear_holdings_mf request that carries only the broker user id, using the
    ''' CRqCbNoResponseNeeded callback instead of CRqCb.
    ''' </summary>
    Public Function ReqClearHoldingsMutualFund() As Object

        Dim objRqCb As New modCallBack.CRqCbNoResponseNeeded
        Dim oContext As New Object
        Dim i As Double
        Dim strTemp() As String
        Dim totalRows As Double

        totalRows = theFileUploadForm.lstValidationFine.Items.Count

        strRemarks = ""

        'add om_clear_holdings_mf
        Dim oOMReq As OMRequest
        oOMReq = New OMRequest("om_clear_holdings_mf")
        Dim oNM As OMNM
        oNM = New OMNM(oOMReq.OMgetRqMsg)
        oNM.OMaddData(64056, UserIdBroker)

        Dim req As OMRequest = oNestNexusEngine.addRq(oNM, objRqCb, oContext)
        oNM = Nothing
    End Function

    ''' <summary>
    ''' Builds om_add_holdings_fu requests from pipe-delimited lines: field 0 client, 1 ISIN, 2
    ''' quantity, 3 haircut flag, 4 and an optional sixth field. Exchange codes are found by ISIN
    ''' lookup rather than taken from the line.
    ''' </summary>
    Public Sub ReqISINHoldings()

        Dim objRqCb As New modCallBack.CRqCb
        Dim oContext As New Object
        Dim i As Integer

        Dim strTemp() As String
        Dim strLine As String
        Dim totalRows As Int32
        Dim RowCount As Double

        Dim ISINCode As String
        Dim HaircutColumn As String
        Dim Value As Double

        Dim Margin_status() As System.Data.DataRow

        totalRows = theFileUploadForm.lstValidationFine.Items.Count

        RowCount = theFileUploadForm.lstValidationFine.Items.Count

        Dim oOMReq As OMRequest
        oOMReq = New OMRequest("om_add_holdings_fu")
        For i = 0 To totalRows - 1
            strLine = theFileUploadForm.lstValidationFine.Items.Item(i)
            Call Progress_Bar(RowCount, i + 1)

            ' Split keeps empty fields, so "C1|X|10.7|1|2" yields five entries (UBound 4), and
            ' adding a sixth field gives UBound 5.
            strTemp = Microsoft.VisualBasic.Strings.Split(strLine, "|")

            Dim oNM As OMNM
            oNM = New OMNM(oOMReq.OMgetRqMsg)
            If (theFileUploadForm.chkPostFixBroker.Checked = True) Then
                oNM.OMaddData(54001, Trim(UCase(strTemp(0))) & "-" & BrokerCode)
            Else
                oNM.OMaddData(54001, Trim(UCase(strTemp(0))))
            End If

            ISINCode = ""

            ' The ISIN is first looked up in ISINmasTable for a BSE scrip code. The lookup that
            ' follows, in SecurityTable, covers only active NSE scrips.
            Margin_status = ISINmasTable.Select("ISIN='" & Trim(strTemp(1)) & "'")
            If Margin_status.Length > 0 Then
                ISINCode = Margin_status(0)("Scripcode").ToString
                HaircutColumn = "Scripcode"
                oNM.OMaddData(63001, "bse_cm")
                oNM.OMaddData(10100, ISINCode)
            End If

            ' When both tables match, both exchange/code pairs are added to the message. The NSE
            ' token then overwrites ISINCode and HaircutColumn, so the haircut lookup uses the
            ' Token column.
            Margin_status = SecurityTable.Select("ISIN='" & Trim(strTemp(1)) & "' AND ActiveScrip='1'")
            If Margin_status.Length > 0 Then
                ISINCode = SecurityTable.Select("ISIN='" & Trim(strTemp(1)) & "' AND ActiveScrip='1'")(0)("Token").ToString
                HaircutColumn = "Token"
                oNM.OMaddData(63001, "nse_cm")
                oNM.OMaddData(10100, ISINCode)
            End If

            ' ISINCode is still empty only when neither table matched; the line is reported and no
            ' request is queued for it.
            If ISINCode = "" Then
                theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the nnf_Security\BSE Scrip file uploaded " & strTemp(1))
            Else

                ' Quantity is floored, so "10.7" is sent as "10" and "-2.5" as "-3".
                oNM.OMaddData(64044, CStr(Math.Floor(Val(strTemp(2)))))
                If Val(strTemp(3)) = 1 Then
                    ' Without a collateral multiplier dataset the line is reported but processing
                    ' continues, so its request is still queued, just without tag 64172.
                    If HaircutDS Is Nothing Then
                        theFileUploadForm.lstUpdationFailure.Items.Add("Collateral Multiplier file is not uploaded " & Trim(strTemp(2)) & "," & Trim(strTemp(3)))
                    Else
                        ' The lookup uses the Scripcode column when ISINCode came from the BSE
                        ' table, and the Token column when it came from the NSE table.
                        Margin_status = HaircutTable.Select(HaircutColumn & "='" & ISINCode & "'")
                        ' A matched Haircut text is converted to Double and back by CStr, so
                        ' "0.50" is sent as "0.5". A code with no match gets the value 1.
                        If Margin_status.Length > 0 Then
                            Value = HaircutTable.Select(HaircutColumn & "='" & ISINCode & "'")(0)("Haircut").ToString
                            oNM.OMaddData(64172, CStr(Value))
                        Else
                            oNM.OMaddData(64172, "1")
                        End If
                    End If
                End If

                oNM.OMaddData(64170, CStr(Val(strTemp(3))))
                oNM.OMaddData(64171, CStr(Val(strTemp(4))))

                ' Tag 64300 is sent only when the line has exactly six fields; a line with seven
                ' fields (UBound 6) omits it too.
                If UBound(strTemp) = 5 Then
                    oNM.OMaddData(64300, CStr(Math.Floor(Val(strTemp(5)))))
                End If


                oNM.OMaddData(64182, "MIS")
                oNM.OMaddData(64030, "CNC")

                oNM.OMaddData(64056, UserIdBroker)
                oNM.OMaddData(54247, Trim(SourceUserId))
                ' Unlike the dataset routines, tag 32760 here holds only the index and the total,
                ' e.g. "3,25".
                oNM.OMaddData(32760, i & "," & totalRows)
                Dim req As OMRequest = oNestNexusEngine.addRq(oNM, objRqCb, oContext)
                oNM = Nothing
            End If
        Next i
        ' Logged once after the loop, whether or not any line was reported as failed.
        Call WriteLog("ISIN Holdings - File Uploaded.", "")

    End Sub

    ''' <summary>
    ''' Dataset variant of the ISIN upload. Exchange codes come straight from columns 10 (BSE), 11
    ''' (NSE) and 12 (MCX), and columns 6 and 7 supply tags 64030 and 64182 with CNC and MIS
    ''' defaults. Requests go through addRqDontStore with a CRqCbDontStoreRMS callback. Any
    ''' exception ends the whole loop, so rows after the failing one are not queued.
    ''' </summary>
    Public Sub ReqISINHoldings_Dataset()

        Dim objRqCb As modCallBack.CRqCbDontStoreRMS
        Dim oContext As Object
        Dim totalRows As Integer
        Dim RowCount As Double
        Dim Haircut_status() As System.Data.DataRow
        Dim i As Integer
        Dim SC_Count As Integer
        Dim Value As Double
        Dim bNotFound As Boolean
        Dim ISINCode As String
        Dim bFlagSend As Boolean

        Try

            objRqCb = New modCallBack.CRqCbDontStoreRMS()
            oContext = New Object()

            totalRows = modDataset.File_To_DataTable.Rows.Count
            SC_Count = modDataset.File_To_DataTable.Rows.Count
            RowCount = totalRows

            strRemarks = ""

            Dim oOMReq As OMRequest
            oOMReq = New OMRequest("om_add_holdings_fu")

            For i = 0 To totalRows - 1
                Call Progress_Bar(RowCount, i + 1)
                If modDataset.File_To_DataTable.Rows(i).Item(0) <> "VALIDATE_ERROR" Then

                    Dim oNM As OMNM
                    oNM = New OMNM(oOMReq.OMgetRqMsg)
                    ' bFlagSend records whether any exchange column held a code; a row with all
                    ' three blank is built but never queued.
                    bFlagSend = False
                    If (theFileUploadForm.chkPostFixBroker.Checked = True) Then
                        oNM.OMaddData(54001, Trim(UCase(modDataset.File_To_DataTable.Rows(i).Item(0))) & "-" & BrokerCode)
                    Else
                        oNM.OMaddData(54001, Trim(UCase(modDataset.File_To_DataTable.Rows(i).Item(0))))
                    End If

                    'NSE
                    If Not modDataset.File_To_DataTable.Rows(i).Item(11) Is DBNull.Value AndAlso Trim(modDataset.File_To_DataTable.Rows(i).Item(11)) <> "" Then
                        ' Pairs are added in NSE, BSE, MCX order, and a row may carry more than
                        ' one pair.
                        oNM.OMaddData(63001, "nse_cm")
                        oNM.OMaddData(10100, modDataset.File_To_DataTable.Rows(i).Item(11))
                        bFlagSend = True
                    Else
                        ' A blank or null exchange cell is overwritten with 0 in File_To_DataTable
                        ' itself, so code reading the table later sees 0 there.
                        modDataset.File_To_DataTable.Rows(i).Item(11) = 0
                    End If

                    'BSE
                    If Not modDataset.File_To_DataTable.Rows(i).Item(10) Is DBNull.Value AndAlso Trim(modDataset.File_To_DataTable.Rows(i).Item(10)) <> "" Then
                        oNM.OMaddData(63001, "bse_cm")
                        oNM.OMaddData(10100, modDataset.File_To_DataTable.Rows(i).Item(10))
                        bFlagSend = True
                    Else
                        modDataset.File_To_DataTable.Rows(i).Item(10) = 0
                    End If

                    'MCX
                    If Not modDataset.File_To_DataTable.Rows(i).Item(12) Is DBNull.Value AndAlso Trim(modDataset.File_To_DataTable.Rows(i).Item(12)) <> "" Then
                        oNM.OMaddData(63001, "mcx_cm")
                        oNM.OMaddData(10100, Trim(modDataset.File_To_DataTable.Rows(i).Item(12)))
                        bFlagSend = True
                    Else
                        modDataset.File_To_DataTable.Rows(i).Item(12) = 0
                    End If

                    oNM.OMaddData(64044, CStr(Val(modDataset.File_To_DataTable.Rows(i).Item(2))))

                    ' The lookup tries Scripcode with column 10, then Token with column 11, then
                    ' MCXToken with column 12, stopping at the first hit. bNotFound becomes True
                    ' once a value is added, and when no table row matches the value 1 is sent.
                    If Val(modDataset.File_To_DataTable.Rows(i).Item(3)) = 1 Then
                        Value = 0
                        bNotFound = False
                        If Not HaircutDS Is Nothing Then
                            Haircut_status = HaircutTable.Select("Scripcode='" & modDataset.File_To_DataTable.Rows(i).Item(10) & "'")
                            If Haircut_status.Length > 0 Then
                                Value = HaircutTable.Select("Scripcode='" & modDataset.File_To_DataTable.Rows(i).Item(10) & "'")(0)("Haircut").ToString
                                oNM.OMaddData(64172, CStr(Value))
                                bNotFound = True
                            Else
                                If modDataset.File_To_DataTable.Rows(i).Item(11) <> "" Then
                                    Haircut_status = HaircutTable.Select("Token='" & modDataset.File_To_DataTable.Rows(i).Item(11) & "'")
                                    If Haircut_status.Length > 0 Then
                                        Value = HaircutTable.Select("Token='" & modDataset.File_To_DataTable.Rows(i).Item(11) & "'")(0)("Haircut").ToString
                                        oNM.OMaddData(64172, CStr(Value))
                                        bNotFound = True
                                    Else
                                        If modDataset.File_To_DataTable.Rows(i).Item(12) <> "" Then
                                            Haircut_status = HaircutTable.Select("MCXToken='" & modDataset.File_To_DataTable.Rows(i).Item(12) & "'")
                                            If Haircut_status.Length > 0 Then
                                                Value = HaircutTable.Select("MCXToken='" & modDataset.File_To_DataTable.Rows(i).Item(12) & "'")(0)("Haircut").ToString
                                                oNM.OMaddData(64172, CStr(Value))
                                                bNotFound = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            If bNotFound = False Then
                                oNM.OMaddData(64172, "1")
                            End If
                        Else
                            ' The row is reported by its column 14 row number. SC_Count grows by
                            ' one and modGeneral.om_count shrinks by one, then Continue For skips
                            ' both the send and the DoEvents call for this row.
                            theFileUploadForm.lstUpdationFailure.Items.Add("Collateral Multiplier file is not uploaded . Row NO." & modDataset.File_To_DataTable.Rows(i).Item(14))
                            SC_Count = SC_Count + 1
                            modGeneral.om_count = modGeneral.om_count - 1
                            Continue For
                        End If

                    End If

                    oNM.OMaddData(64170, CStr(Val(modDataset.File_To_DataTable.Rows(i).Item(3))))

                    oNM.OMaddData(64171, CStr(Val(modDataset.File_To_DataTable.Rows(i).Item(4))))

                    ' Tag 64300 is added only when column 5 is neither null nor blank.
                    If Not modDataset.File_To_DataTable.Rows(i).Item(5) Is DBNull.Value AndAlso Trim(modDataset.File_To_DataTable.Rows(i).Item(5)) <> "" Then
                        oNM.OMaddData(64300, CStr(Val(modDataset.File_To_DataTable.Rows(i).Item(5))))
                    End If

                    ' Column 6 overrides the default product CNC when it holds text.
                    If Not modDataset.File_To_DataTable.Rows(i).Item(6) Is DBNull.Value AndAlso Trim(modDataset.File_To_DataTable.Rows(i).Item(6)) <> "" Then
                        oNM.OMaddData(64030, Trim(modDataset.File_To_DataTable.Rows(i).Item(6)))
                    Else
                        oNM.OMaddData(64030, "CNC")
                    End If

                    If Not modDataset.File_To_DataTable.Rows(i).Item(7) Is DBNull.Value AndAlso Trim(modDataset.File_To_DataTable.Rows(i).Item(7)) <> "" Then
                        oNM.OMaddData(64182, Trim(modDataset.File_To_DataTable.Rows(i).Item(7)))
                    Else
                        oNM.OMaddData(64182, "MIS")
                    End If
                    oNM.OMaddData(64056, UserIdBroker)
                    oNM.OMaddData(54247, Trim(SourceUserId))
                    ' Tag 32760 is "client,index,SC_Count+1": with 5 rows and no skips it reads
                    ' "C1,0,6", and after one row is skipped for a missing haircut file, later
                    ' rows carry 7.
                    oNM.OMaddData(32760, (Trim(modDataset.File_To_DataTable.Rows(i).Item(0))) & "," & (i) & "," & (SC_Count + 1))
                    If bFlagSend = True Then
                        Dim req As OMRequest = oNestNexusEngine.addRqDontStore(oNM, objRqCb, oContext)
                        oNM = Nothing
                    End If
                End If
                ' DoEvents lets the form repaint and handle input between rows, so the progress
                ' bar and failure list update during long uploads.
                System.Windows.Forms.Application.DoEvents()
            Next i

        Catch ex As Exception
            ' The exception message is shown with Nest_File_Uploader as the title, and the routine
            ' then returns.
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Nest_File_Uploader")
        End Try

    End Sub
End Module
