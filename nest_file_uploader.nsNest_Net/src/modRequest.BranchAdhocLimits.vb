' Four upload routines each read the validated rows in theFileUploadForm.lstValidationFine. Each
' splits a row on "|" into fields, builds one message per row from a single OMRequest template,
' and hands it to oNestNexusEngine.addRq. One callback and context object are created per call and
' shared by every row. Every message carries the row index and total in om_text. Fields are read
' by position, so a row with too few fields raises an exception. The Catch then shows a message
' box, and any rows after it are never sent.
Imports com.prideren.omne.om
Imports com.prideren.rwx


Partial Module modRequest
    ''' <summary>
    ''' Sends dealer-wise or broker-wise scrip/group limits. Field 0 is the id, field 1 is NSE or
    ''' BSE, fields 2 and 3 pick the scrip or group, and fields 4 and 5 are numeric. Only the NSE
    ''' branch can reject a row.
    ''' </summary>
    Public Function ReqDealerBrokerWiseScripWiseGroupWise()
        Try
            Dim oCallBack As New CRqCb
            Dim oContext As New Object
            ' IntRowCnt1 is a Double copy of the row count, used only for Progress_Bar.
            Dim IntRowUpls As Integer, IntRowCnt1 As Double
            Dim i As Integer
            ' Counts only the rows actually submitted, so NSE rows skipped for a missing token are
            ' excluded from the logged total.
            Dim IntRowsSent As Integer = 0
            Dim strValues As String
            Dim strSplitVal() As String
            Dim strToken As String
            IntRowUpls = theFileUploadForm.lstValidationFine.Items.Count
            IntRowCnt1 = theFileUploadForm.lstValidationFine.Items.Count
            Dim oRequest As New OMRequest("om_publish_cf_positions_fu")
            For i = 0 To IntRowUpls - 1

                Dim oNetPosition As New OMNM(oRequest.OMgetRqMsg)
                strValues = theFileUploadForm.lstValidationFine.Items(i)
                ' Passes i + 1, so the first row reports 1 of N and the last reports N of N.
                Progress_Bar(IntRowCnt1, i + 1)

                strSplitVal = Split(strValues, "|")
                strToken = ""
                oNetPosition.OMaddData(Data.Fields.om_exchange, Segments(strSplitVal(1)))

                ' VB And does not short-circuit, so all three comparisons run and the row needs at
                ' least four fields. An NSE row with field 2 set but field 3 blank gets no lookup,
                ' no symbol and no om_xon.
                If strSplitVal(1) = "NSE" And strSplitVal(2) <> "" And strSplitVal(3) <> "" Then
                    strToken = modGeneral.GetToken("NSE", Trim(strSplitVal(2)), Trim(strSplitVal(3)), "", "", 0L, "", "", "", "", "", "")
                    ' An empty token means the pair was not found. The row is logged to the error
                    ' list and the GoTo skips submission and the IntRowsSent increment.
                    If strToken = "" Then
                        theFileUploadForm.lstValidationError.Items.Add("Mismatch with the nnf_security file uploaded " & Trim(strSplitVal(2)) & ", " & Trim(strSplitVal(3)))
                        GoTo DoneNext
                    Else
                        oNetPosition.OMaddData(Data.Fields.om_symbol, strToken)
                    End If
                Else
                    ' BSE rows use field 2 itself as the symbol, with no lookup.
                    If strSplitVal(1) = "BSE" And strSplitVal(2) <> "" Then
                        oNetPosition.OMaddData(Data.Fields.om_symbol, Trim(strSplitVal(2)))
                    End If
                End If

                ' Chooses the limit mode. A resolved NSE token gives tokenwise, and so does a
                ' non-blank BSE field 2. A blank field 2 with a non-blank field 3 gives groupwise.
                ' For example, "D1|NSE||GRP|10|0" is sent groupwise with no symbol. If fields 2
                ' and 3 are both blank, om_xon is not added.
                If strSplitVal(1) = "NSE" Then
                    If strToken <> "" Then
                        oNetPosition.OMaddData(Data.Fields.om_xon, "broker tokenwise")
                    End If
                    If Trim(strSplitVal(2)) = "" And Trim(strSplitVal(3)) <> "" Then
                        oNetPosition.OMaddData(Data.Fields.om_xon, "broker groupwise")
                    End If

                ElseIf strSplitVal(1) = "BSE" Then
                    If Trim(strSplitVal(2)) <> "" Then
                        oNetPosition.OMaddData(Data.Fields.om_xon, "broker tokenwise")
                    End If
                    If Trim(strSplitVal(2)) = "" And Trim(strSplitVal(3)) <> "" Then
                        oNetPosition.OMaddData(Data.Fields.om_xon, "broker groupwise")
                    End If
                End If

                ' The owner prefix depends on the exact combo text. Any other text sends the row
                ' with no om_status.
                If theFileUploadForm.cboOptions.Text = "DealerWise-ScripWise/GroupWise Limit" Then
                    oNetPosition.OMaddData(Data.Fields.om_status, "dealer-" & Trim(strSplitVal(0)))
                ElseIf theFileUploadForm.cboOptions.Text = "BrokerWise-ScripWise/GroupWise Limit" Then
                    oNetPosition.OMaddData(Data.Fields.om_status, "broker-" & Trim(strSplitVal(0)))
                End If

                oNetPosition.OMaddData(Data.Fields.om_security_description, Trim(strSplitVal(3)))
                ' Val reads the leading number only, so a non-numeric field becomes 0 rather than
                ' failing.
                oNetPosition.OMaddData(Data.Fields.om_online_indicator, Val(strSplitVal(4)))
                oNetPosition.OMaddData(Data.Fields.om_security_expiration_date, Val(strSplitVal(5)))
                oNetPosition.OMaddData(Data.Fields.om_printerindicator, 1) 'for downloaded apms
                oNetPosition.OMaddData(Data.Fields.om_user_status, UserIdBroker)
                oNetPosition.OMaddData(Data.Fields.om_pnumber, Trim(SourceUserId))
                ' Holds the zero-based index and the total. For example, the third of ten rows
                ' sends "2,10".
                oNetPosition.OMaddData(Data.Fields.om_text, i & "," & IntRowUpls)
                ' The returned request is not used; results arrive through oCallBack.
                Dim oResponse As OMRequest = oNestNexusEngine.addRq(oNetPosition, oCallBack, oContext)
                oNetPosition = Nothing
                IntRowsSent += 1
DoneNext:
            Next
            ' Logged after the loop, so it is not reached when an exception ends the upload early.
            WriteLog(theFileUploadForm.cboOptions.Text & " : " & IntRowsSent & " Rows Uploaded", "")
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sends adhoc limits keyed by field 0, uppercased and trimmed. With chkPostFixBroker checked,
    ''' " abc" becomes "ABC-" &amp; BrokerCode.
    ''' </summary>
    Public Function ReqBranchAdhocLimit()
        Try
            Dim oCallBack As New CRqCb
            Dim oContext As New Object
            Dim IntRowUpls As Integer, IntRowCnt1 As Double
            Dim strSplitVal() As String
            Dim strValues As String
            IntRowUpls = theFileUploadForm.lstValidationFine.Items.Count
            IntRowCnt1 = theFileUploadForm.lstValidationFine.Items.Count
            Dim i As Integer

            Dim oRequest As New OMRequest("om_adhoc_limit")
            For i = 0 To IntRowUpls - 1
                Dim oBumpUp As New OMNM(oRequest.OMgetRqMsg)
                strValues = theFileUploadForm.lstValidationFine.Items(i)
                Progress_Bar(IntRowCnt1, i + 1)
                ' Fields 1 to 3 are indexed directly, so each row needs at least four fields.
                ' Fields 4 and 5 are optional.
                strSplitVal = Split(strValues, "|")

                If theFileUploadForm.chkPostFixBroker.Checked = True Then
                    oBumpUp.OMaddData(Data.Fields.om_product, Trim(UCase(strSplitVal(0))) & "-" & BrokerCode)
                Else
                    oBumpUp.OMaddData(Data.Fields.om_product, Trim(UCase(strSplitVal(0))))
                End If

                ' Blank optional fields are left out of the message rather than sent as empty
                ' values.
                If Trim(strSplitVal(1)) <> "" Then 'Seg
                    oBumpUp.OMaddData(Data.Fields.om_marketlit, Trim(strSplitVal(1)))
                End If
                If Trim(strSplitVal(2)) <> "" Then 'Amc
                    oBumpUp.OMaddData(Data.Fields.om_company, Trim(strSplitVal(2))) 'Amc
                End If
                If Trim(strSplitVal(3)) <> "" Then 'Limit LTQ
                    oBumpUp.OMaddData(Data.Fields.om_security_interest_rate, Trim(strSplitVal(3))) 'Limit LTQ
                End If
                ' Field 4 is sent whenever it exists, even if blank.
                If UBound(strSplitVal) >= 4 Then 'Limit Value
                    oBumpUp.OMaddData(Data.Fields.om_tick_value, Trim(strSplitVal(4))) 'Limit Value
                End If
                ' Field 5 is sent only when the row has exactly six fields. A row with seven or
                ' more fields drops it.
                If UBound(strSplitVal) = 5 Then 'Exchange
                    oBumpUp.OMaddData(Data.Fields.om_opt_number, Trim(strSplitVal(5))) 'Exchange (NSE/BSE)
                End If
                oBumpUp.OMaddData(Data.Fields.om_user_status, UserIdBroker)
                oBumpUp.OMaddData(Data.Fields.om_pnumber, Trim(SourceUserId))
                ' Stamps the message with the time of sending via getDateBOE, so rows in one
                ' upload can carry different values.
                oBumpUp.OMaddData(Data.Fields.om_pctf, getDateBOE(Now()))
                oBumpUp.OMaddData(Data.Fields.om_text, i & "," & IntRowUpls)
                Dim oResponse As OMRequest = oNestNexusEngine.addRq(oBumpUp, oCallBack, oContext)
                oBumpUp = Nothing
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Sends client-level adhoc limits. Fields 0 and 1 both follow the same chkPostFixBroker suffix
    ''' rule, and each row needs at least six fields.
    ''' </summary>
    Public Function ReqBranchAdhocClient()
        Try
            Dim oCallBack As New CRqCb
            Dim oContext As New Object
            Dim IntRowUpls As Integer, IntRowCnt1 As Double
            Dim strSplitVal() As String
            Dim strValues As String
            IntRowUpls = theFileUploadForm.lstValidationFine.Items.Count
            IntRowCnt1 = theFileUploadForm.lstValidationFine.Items.Count
            Dim i As Integer
            ' strRemarks is module-level state. It is cleared at the start of each client upload
            ' and not otherwise touched here.
            strRemarks = ""
            Dim oRequest As New OMRequest("om_adhoc_client")
            For i = 0 To IntRowUpls - 1
                Progress_Bar(IntRowCnt1, i + 1)
                strValues = theFileUploadForm.lstValidationFine.Items(i)
                strSplitVal = Split(strValues, "|")
                Dim oLimit As New OMNM(oRequest.OMgetRqMsg)
                ' The checkbox is read separately for each field and for each row, so toggling it
                ' during an upload changes later rows.
                If theFileUploadForm.chkPostFixBroker.Checked = True Then
                    oLimit.OMaddData(Data.Fields.om_product, Trim(UCase(strSplitVal(0))) & "-" & BrokerCode)
                Else
                    oLimit.OMaddData(Data.Fields.om_product, Trim(UCase(strSplitVal(0))))
                End If
                If theFileUploadForm.chkPostFixBroker.Checked = True Then
                    oLimit.OMaddData(Data.Fields.om_user_idd, Trim(UCase(strSplitVal(1))) & "-" & BrokerCode)
                Else
                    oLimit.OMaddData(Data.Fields.om_user_idd, Trim(UCase(strSplitVal(1))))
                End If

                If Trim(strSplitVal(2)) <> "" Then 'Seg
                    oLimit.OMaddData(Data.Fields.om_marketlit, Trim(strSplitVal(2)))
                End If
                If Trim(strSplitVal(3)) <> "" Then 'Amc
                    oLimit.OMaddData(Data.Fields.om_company, Trim(strSplitVal(3))) 'Amc
                End If
                If Trim(strSplitVal(4)) <> "" Then 'Limit LTQ
                    oLimit.OMaddData(Data.Fields.om_security_interest_rate, Trim(strSplitVal(4))) 'Limit LTQ
                End If
                ' Unlike fields 2 to 4, field 5 is always added, even when blank.
                oLimit.OMaddData(Data.Fields.om_printer_destination, Trim(strSplitVal(5))) 'Limit Value
                ' SourceUserId is sent twice, as om_username and as om_pnumber.
                oLimit.OMaddData(Data.Fields.om_username, Trim(SourceUserId))
                oLimit.OMaddData(Data.Fields.om_user_status, UserIdBroker)

                oLimit.OMaddData(Data.Fields.om_pnumber, Trim(SourceUserId))
                oLimit.OMaddData(Data.Fields.om_pctf, getDateBOE(Now()))
                oLimit.OMaddData(Data.Fields.om_text, i & "," & IntRowUpls)
                Dim oResponse As OMRequest = oNestNexusEngine.addRq(oLimit, oCallBack, oContext)
                oLimit = Nothing
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Adds or updates NRI basket scrips. A positive number in field 0 is sent as a bse_cm symbol.
    ''' A non-blank pair in fields 1 and 2 is looked up in SecurityTable and sent as an nse_cm
    ''' token. Fields 3 and 4 are always sent.
    ''' </summary>
    Public Function ReqNRIBasketScrip()
        Try
            Dim oCallBack As New CRqCb
            Dim oContext As New Object
            Dim IntRowUpls As Integer, IntRowCnt1 As Double
            Dim strSplitVal() As String
            Dim strValues As String
            Dim Rows() As DataRow
            Dim strToken As String
            IntRowUpls = theFileUploadForm.lstValidationFine.Items.Count
            IntRowCnt1 = theFileUploadForm.lstValidationFine.Items.Count
            Dim i As Integer
            Dim oRequest As New OMRequest("om_add_update_NRIBasket")
            For i = 0 To IntRowUpls - 1
                Dim oNRIBasket As New OMNM(oRequest.OMgetRqMsg)
                strValues = theFileUploadForm.lstValidationFine.Items(i)
                Progress_Bar(IntRowCnt1, i + 1)
                strSplitVal = Split(strValues, "|")

                ' Val returns 0 for text, so a non-numeric or blank field 0 adds nothing here.
                If Val(strSplitVal(0)) > 0 Then
                    oNRIBasket.OMaddData(Data.Fields.om_symbol, Trim(strSplitVal(0)))
                    oNRIBasket.OMaddData(Data.Fields.om_exchange, "bse_cm")
                End If
                ' When both field 0 and the NSE pair are present, both sets of symbol and exchange
                ' data are added to the same message.
                If Trim(strSplitVal(1)) <> "" And Trim(strSplitVal(2)) <> "" Then 'Symbol
                    ' Single quotes are doubled so that names containing an apostrophe do not
                    ' break the DataTable.Select filter string.
                    Rows = SecurityTable.Select("Symbol='" & Replace(Trim(strSplitVal(1)), "'", "''") & "' AND Series='" & Replace(Trim(strSplitVal(2)), "'", "''") & "'")
                    ' If no row matches, the message goes out with no NSE symbol or exchange.
                    ' Unlike the dealer routine, nothing is added to the error list and the row is
                    ' not skipped.
                    If Rows.Length > 0 Then
                        ' Repeats the same query and takes the Token of the first matching row.
                        strToken = SecurityTable.Select("Symbol='" & Replace(Trim(strSplitVal(1)), "'", "''") & "' AND Series='" & Replace(Trim(strSplitVal(2)), "'", "''") & "'")(0)("Token").ToString
                        oNRIBasket.OMaddData(Data.Fields.om_symbol, Trim(strToken))
                        oNRIBasket.OMaddData(Data.Fields.om_exchange, "nse_cm")
                    End If
                End If
                oNRIBasket.OMaddData(Data.Fields.om_security_sub_type, Trim(strSplitVal(3))) 'Nri_flag
                oNRIBasket.OMaddData(Data.Fields.om_security_owner_name, Trim(strSplitVal(4))) 'Basket
                oNRIBasket.OMaddData(Data.Fields.om_pnumber, Trim(SourceUserId))
                ' As in the other routines, the message carries the zero-based index and the
                ' total.
                oNRIBasket.OMaddData(Data.Fields.om_text, i & "," & IntRowUpls)
                Dim oResponse As OMRequest = oNestNexusEngine.addRq(oNRIBasket, oCallBack, oContext)
                oNRIBasket = Nothing
            Next

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function


End Module
