' Builds investor client account requests from pipe-delimited rows and queues them on the engine.
' Each method creates an OMRequest by name, derives a fresh OMNM message from its OMgetRqMsg,
' fills numbered fields from the split columns and passes it to oNestNexusEngine.addRq with a
' callback object and tag. The bulk methods walk theFileUploadForm.lstValidationFine in list order
' and call Progress_Bar before each row. They also put the row position and total into field
' 32760. The other methods send one request for the row string they are given. Shared module state
' read here includes SourceUserId, BrokerCode, UserIdBroker, Str_UserType and the form's
' checkboxes; the code writes om_count and strNestAttributes.
Partial Module modRequest
#Region "User Defined Function"
#Region ""
    ''' <summary>
    ''' Queues one segment-modify request per validated row. The request name comes from config key
    ''' INVESTOTCLIENTSEGMENTENABLING, and an empty value falls back to om_modify_user_fu. Each row
    ''' needs columns 0 to 6, and column 7 is optional. All rows share one CRqCb_Response_count_inv
    ''' callback and one tag object.
    ''' </summary>
    Public Function ReqSpeedInvDealerSegment()
        Dim objRqCb_Res_count As New modCallBack.CRqCb_Response_count_inv
        Dim objTag As New Object
        Dim reqOm As com.prideren.omne.om.OMRequest
        Dim arrssData() As String, arrssSege()
        Dim strSegch As String
        Dim i As Long
        Dim NoOfRows As Integer
        Dim strToValue As String
        Dim strExpiryDate As String
        Dim strOmvalue As String
        Dim reqName As String
        Dim val As String

        Fetche_Config_Value("INVESTOTCLIENTSEGMENTENABLING", val)
        If val <> "" Then
            reqName = val
        Else
            reqName = "om_modify_user_fu"
        End If

        reqOm = New com.prideren.omne.om.OMRequest(reqName)
        i = theFileUploadForm.lstValidationFine.Items.Count

        Dim Rows As Double
        Rows = theFileUploadForm.lstValidationFine.Items.Count
        ' om_count is set to the full row count before any row is queued.
        om_count = i


        For NoOfRows = 0 To i - 1
            Progress_Bar(Rows, NoOfRows + 1)
            ' A new message is derived from the same request template for every row, so fields
            ' from one row never carry into the next.
            Dim reqOmNestCmdLine As New com.prideren.omne.om.OMNM(reqOm.OMgetRqMsg)
            strOmvalue = theFileUploadForm.lstValidationFine.Items.Item(NoOfRows)
            arrssData = Split(strOmvalue, "|")

            reqOmNestCmdLine.OMaddData(54247, Trim(SourceUserId))
            ' With the postfix box checked, the account gets "-" and BrokerCode appended; for
            ' example "C100" with BrokerCode "BR" is sent as "C100-BR".
            If theFileUploadForm.chkPostFixBroker.Checked = True Then
                reqOmNestCmdLine.OMaddData(31003, Trim(arrssData(0)) + "-" + BrokerCode)
            Else
                reqOmNestCmdLine.OMaddData(31003, Trim(arrssData(0)))
            End If
            strSegch = Segments(Trim(arrssData(2)))
            reqOmNestCmdLine.OMaddData(63001, strSegch)

            ' The comparison ignores case, so "default" or "DEFAULT" sends -1; any other value is
            ' sent raw and untrimmed.
            If Trim(UCase(arrssData(3))) = UCase("Default") Then

                reqOmNestCmdLine.OMaddData(64013, "-1")
            Else

                reqOmNestCmdLine.OMaddData(64013, arrssData(3))
            End If
            ' An empty expiry column takes the SEGMENT_EXPIRYDATE config value, but only when that
            ' value is non-blank.
            If arrssData(4) = "" Then
                val = ""
                Fetche_Config_Value("SEGMENT_EXPIRYDATE", val)
                If Trim(val) <> "" Then
                    arrssData(4) = val
                End If
            End If
            Dim DateSplit()
            ' The expiry must have three slash-separated parts. The first two go through twoDigit
            ' and the third is kept as given.
            DateSplit = Split(arrssData(4), "/")
            strExpiryDate = twoDigit(DateSplit(0)) & "/" & twoDigit(DateSplit(1)) & "/" & DateSplit(2)
            reqOmNestCmdLine.OMaddData(64018, strExpiryDate)
            reqOmNestCmdLine.OMaddData(64027, arrssData(5))
            reqOmNestCmdLine.OMaddData(63076, UCase(arrssData(6)))

            ' Column 7 is optional. It is read only when the row has eight or more columns and is
            ' added only when non-empty.
            If UBound(arrssData) >= 7 Then
                If arrssData(7) <> "" Then
                    reqOmNestCmdLine.OMaddData(63261, arrssData(7))
                End If
            End If

            reqOmNestCmdLine.OMaddData(64025, "OK")
            reqOmNestCmdLine.OMaddData(64019, "0")
            ' The tag is the trimmed upper-case account without the broker suffix, then the
            ' zero-based row index, then the row total. For example, the first of three rows for
            ' "c100" gives "C100,0,3".
            reqOmNestCmdLine.OMaddData(32760, Trim(UCase(arrssData(0))) & "," & NoOfRows & "," & i)
            Dim oRq As com.prideren.omne.om.OMRequest = oNestNexusEngine.addRq(reqOmNestCmdLine, objRqCb_Res_count, objTag)

            reqOmNestCmdLine = Nothing
        Next
    End Function

#End Region
#Region "Incremental Investor Client Segment"
    ''' <summary>
    ''' Queues an append-account-data request per validated row, with no broker postfix, default
    ''' mapping or expiry reformatting. Any exception, for example from a row with fewer than seven
    ''' columns, ends the loop and shows its message. Rows queued before the failing row stay
    ''' queued.
    ''' </summary>
    Public Sub ReqIncrementalInvestorClientSegment()
        Try

            Dim objRqCb As New modCallBack.CRqCb
            Dim objTag As New Object
            Dim Rows As Integer, NoOfRows As Integer
            Dim strLine, arrInvestor() As String
            Dim NoOfRecord As Double

            Rows = theFileUploadForm.lstValidationFine.Items.Count
            NoOfRecord = theFileUploadForm.lstValidationFine.Items.Count
            Dim reqOm As New com.prideren.omne.om.OMRequest("om_append_user_acct_data_fu")
            For NoOfRows = 0 To Rows - 1
                strLine = theFileUploadForm.lstValidationFine.Items.Item(NoOfRows)
                Dim strValue, strSegmentCode As String
                Progress_Bar(NoOfRecord, NoOfRows + 1)
                arrInvestor = Split(strLine, "|")
                Dim reqOmNestCmdLine As New com.prideren.omne.om.OMNM(reqOm.OMgetRqMsg)
                reqOmNestCmdLine.OMaddData(54247, Trim(SourceUserId))
                reqOmNestCmdLine.OMaddData(31003, Trim(arrInvestor(0)))
                ' Column 1 is sent trimmed and upper-cased as field 54001; column 0 goes to 31003
                ' trimmed but with its case kept.
                reqOmNestCmdLine.OMaddData(54001, Trim(UCase(arrInvestor(1))))
                strSegmentCode = Segments(Trim(arrInvestor(2)))
                reqOmNestCmdLine.OMaddData(63001, strSegmentCode)
                ' The same mapped segment code is written to both 63001 and 64021.
                reqOmNestCmdLine.OMaddData(64021, strSegmentCode)
                reqOmNestCmdLine.OMaddData(64013, arrInvestor(3))
                reqOmNestCmdLine.OMaddData(64018, arrInvestor(4))
                reqOmNestCmdLine.OMaddData(64027, arrInvestor(5))
                reqOmNestCmdLine.OMaddData(63076, arrInvestor(6))
                reqOmNestCmdLine.OMaddData(64025, "OK")
                reqOmNestCmdLine.OMaddData(64019, "0")
                ' This tag holds only the position and total, for example "2,5" for the third of
                ' five rows, with no account prefix.
                reqOmNestCmdLine.OMaddData(32760, NoOfRows & "," & Rows)
                Dim oRq As com.prideren.omne.om.OMRequest = oNestNexusEngine.addRq(reqOmNestCmdLine, objRqCb, objTag)
                reqOmNestCmdLine = Nothing
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
#End Region
#End Region
#Region "Common Function"
    ''' <summary>
    ''' Single-row version of the segment request, sent as om_modify_user with the CRqCbAuto
    ''' callback. An empty row sends nothing. There is no exception handling, so a row with fewer
    ''' than seven columns raises to the caller. Column 0 is used both as the tag and as the
    ''' account, and column 1 is not read.
    ''' </summary>
    Public Function ReqAutoInvDealerSegment(ByVal strrow As String)
        Dim objRqCb As New modCallBack.CRqCbAuto
        Dim objTag As New Object
        Dim strLine, arrInvestor() As String
        Dim strSegmentCode As String
        Dim NoOfcolumns As Integer
        Dim reqOm As New com.prideren.omne.om.OMRequest("om_modify_user")
        If strrow <> "" Then
            Dim reqOmNestCmdLine As New com.prideren.omne.om.OMNM(reqOm.OMgetRqMsg)
            arrInvestor = Split(strrow, "|")
            reqOmNestCmdLine.OMaddData(54247, Trim(SourceUserId))
            reqOmNestCmdLine.OMaddData(32760, Trim(arrInvestor(0)))
            reqOmNestCmdLine.OMaddData(31003, Trim(arrInvestor(0)))
            strSegmentCode = Segments(Trim(arrInvestor(2)))
            reqOmNestCmdLine.OMaddData(63001, strSegmentCode)
            reqOmNestCmdLine.OMaddData(64013, arrInvestor(3))
            reqOmNestCmdLine.OMaddData(64018, arrInvestor(4))
            reqOmNestCmdLine.OMaddData(64027, arrInvestor(5))
            reqOmNestCmdLine.OMaddData(63076, arrInvestor(6))
            reqOmNestCmdLine.OMaddData(64025, "OK")
            reqOmNestCmdLine.OMaddData(64019, "0")
            Dim oRq As com.prideren.omne.om.OMRequest = oNestNexusEngine.addRq(reqOmNestCmdLine, objRqCb, objTag)
            reqOmNestCmdLine = Nothing
        End If
    End Function
    ''' <summary>
    ''' Queues an om_check_user_client_exist request. This row layout differs from the segment
    ''' methods: column 1 is the user, upper-cased, and column 2 is the account.
    ''' </summary>
    Public Function ReqChkUserClient(ByVal strAdd As String, ByVal strRow As String, Optional ByVal strRowCount As String = "")
        Dim objRqCb As New modCallBack.CRqCbChkUserClient
        Dim objTag As New Object
        Dim arrInvestor() As String
        Dim reqOm As New com.prideren.omne.om.OMRequest("om_check_user_client_exist")
        Dim reqOmNestCmdLine As New com.prideren.omne.om.OMNM(reqOm.OMgetRqMsg)
        arrInvestor = Split(strRow, "|")
        reqOmNestCmdLine.OMaddData(54001, Trim(UCase(arrInvestor(1))))
        reqOmNestCmdLine.OMaddData(31003, Trim(arrInvestor(2)))

        Dim oRq As com.prideren.omne.om.OMRequest = oNestNexusEngine.addRq(reqOmNestCmdLine, objRqCb, objTag)
        reqOmNestCmdLine = Nothing
    End Function
    ''' <summary>
    ''' Builds an add or modify request for one investor row, answered through CRqCbAuto. strAdd
    ''' must match "Add" or "Modify" exactly, including case. Columns 1 to 5 are read on every path.
    ''' Columns 6 and above are read only when UBound shows the row is long enough, so short rows
    ''' just leave those fields out.
    ''' </summary>
    Public Function ReqAutoInvestorDealerInformation(ByVal strAdd As String, ByVal strRow As String, Optional ByVal strRowCount As String = "")
        Dim objRqCb As New modCallBack.CRqCbAuto
        Dim objTag As New Object
        Dim strRequest As String
        If strAdd = "Add" Then
            strRequest = "om_add_user_fu"
        ElseIf strAdd = "Modify" Then
            strRequest = "om_modify_user_fu"
        End If
        Dim strLine, arrInvestor(), arrAtr() As String
        Dim strSegmentCode As String
        Dim NoOfcolumns As Integer
        Dim reqOm As New com.prideren.omne.om.OMRequest(strRequest)
        Dim reqOmNestCmdLine As New com.prideren.omne.om.OMNM(reqOm.OMgetRqMsg)
        arrInvestor = Split(strRow, "|")
        reqOmNestCmdLine.OMaddData(54247, Trim(SourceUserId))
        ' Field 30001 is added only when column 1 is not blank.
        If Trim(arrInvestor(1)) <> "" Then
            reqOmNestCmdLine.OMaddData(30001, arrInvestor(1))
        End If

        ' On Add, the account comes from column 2 untrimmed. Column 3 is upper-cased into 64053,
        ' with the broker suffix when the box is checked. 63201 is always "Y".
        If strAdd = "Add" Then
            reqOmNestCmdLine.OMaddData(31003, arrInvestor(2))
            If theFileUploadForm.chkPostFixBroker.Checked = True Then
                reqOmNestCmdLine.OMaddData(64053, UCase(arrInvestor(3)) + "-" + BrokerCode)
            Else
                reqOmNestCmdLine.OMaddData(64053, UCase(arrInvestor(3)))
            End If
            reqOmNestCmdLine.OMaddData(30004, arrInvestor(4))
            reqOmNestCmdLine.OMaddData(63201, "Y")
            If Trim(arrInvestor(5)) <> "" Then
                reqOmNestCmdLine.OMaddData(63211, arrInvestor(5))
                reqOmNestCmdLine.OMaddData(63202, "Y")
            End If
            ' Column 41 set to "Y" adds 63202 only when column 5 is blank, so 63202 is added once
            ' at most.
            If UBound(arrInvestor) >= 41 Then
                If Trim(arrInvestor(41)) = "Y" Then
                    If Trim(arrInvestor(5)) = "" Then
                        reqOmNestCmdLine.OMaddData(63202, "Y")
                    End If
                End If
            End If
        End If

        ' On Modify, 63201 is "Y" when column 4 has a value or column 40 is "Y". 63202 follows the
        ' same rule with columns 5 and 41.
        If strAdd = "Modify" Then
            If theFileUploadForm.chkPostFixBroker.Checked = True Then
                reqOmNestCmdLine.OMaddData(31003, Trim(arrInvestor(2)) + "-" + BrokerCode)
            Else
                reqOmNestCmdLine.OMaddData(31003, Trim(arrInvestor(2)))
            End If
            If Trim(arrInvestor(4)) <> "" Then
                reqOmNestCmdLine.OMaddData(30004, arrInvestor(4))
                reqOmNestCmdLine.OMaddData(63201, "Y")
            Else
                If UBound(arrInvestor) >= 40 Then
                    If Trim(arrInvestor(40)) = "Y" Then
                        reqOmNestCmdLine.OMaddData(63201, "Y")
                    End If
                End If
            End If

            If Trim(arrInvestor(5)) <> "" Then
                reqOmNestCmdLine.OMaddData(63211, arrInvestor(5))
                reqOmNestCmdLine.OMaddData(63202, "Y")
            Else
                If UBound(arrInvestor) >= 41 Then
                    If Trim(arrInvestor(41)) = "Y" Then
                        reqOmNestCmdLine.OMaddData(63202, "Y")
                    End If
                End If
            End If
        End If

        If UBound(arrInvestor) >= 6 Then
            If Trim(arrInvestor(6)) <> "" Then
                reqOmNestCmdLine.OMaddData(50110, arrInvestor(6))
            End If
        End If
        If UBound(arrInvestor) >= 10 Then
            If Trim(arrInvestor(10)) <> "" Then
                reqOmNestCmdLine.OMaddData(50111, arrInvestor(10))
            End If
        End If
        ' 64710 is always sent as "N", on both add and modify.
        reqOmNestCmdLine.OMaddData(64710, "N")
        If UBound(arrInvestor) >= 24 Then
            If Trim(arrInvestor(24)) <> "" Then
                If theFileUploadForm.chkPostFixBroker.Checked = True Then
                    reqOmNestCmdLine.OMaddData(64060, Trim(arrInvestor(24)) + "-" + BrokerCode)
                Else
                    reqOmNestCmdLine.OMaddData(64060, Trim(arrInvestor(24)))
                End If
            End If
        End If
        ' 64056 is set only on Add. A SUPER_ADMIN user may supply it in column 32; otherwise, or
        ' when column 32 is blank or absent, UserIdBroker is used.
        If strAdd = "Add" And UBound(arrInvestor) >= 32 Then
            If Str_UserType = "SUPER_ADMIN" And Trim(arrInvestor(32)) <> "" Then
                reqOmNestCmdLine.OMaddData(64056, Trim(arrInvestor(32)))
            Else
                reqOmNestCmdLine.OMaddData(64056, UserIdBroker)
            End If
        ElseIf strAdd = "Add" Then
            reqOmNestCmdLine.OMaddData(64056, UserIdBroker)
        End If
        Dim i As Integer
        Dim arrSegments() As String

        Dim strSegchQ As String
        Dim arrSeg()
        ' Column 33 is a comma list, and each non-blank entry becomes a separate 64030 value, sent
        ' untrimmed. For example "MIS,,NRML" adds MIS and NRML. On Add, a row without column 33
        ' gets MIS and CNC instead.
        If UBound(arrInvestor) >= 33 Then
            arrSegments = Split(arrInvestor(33), ",")
            If UBound(arrSegments) >= 0 Then
                For i = 0 To UBound(arrSegments)
                    If Trim(arrSegments(i)) <> "" Then
                        reqOmNestCmdLine.OMaddData(64030, arrSegments(i))
                    End If
                Next i
            ElseIf strAdd = "Add" Then
                reqOmNestCmdLine.OMaddData(64030, "MIS")
                reqOmNestCmdLine.OMaddData(64030, "CNC")
            End If
        ElseIf strAdd = "Add" Then
            reqOmNestCmdLine.OMaddData(64030, "MIS")
            reqOmNestCmdLine.OMaddData(64030, "CNC")
        End If
        ' The user type is always INVESTOR_CLIENT, whatever the row holds.
        reqOmNestCmdLine.OMaddData(54036, "INVESTOR_CLIENT")
        If UBound(arrInvestor) >= 27 Then
            If Trim(arrInvestor(27)) <> "" Then
                reqOmNestCmdLine.OMaddData(63248, arrInvestor(27))
            End If
        End If
        If UBound(arrInvestor) >= 28 Then
            If Trim(arrInvestor(28)) <> "" Then
                reqOmNestCmdLine.OMaddData(63227, arrInvestor(28))
            End If
        End If

        ' Column 26 is split on commas and each part is sent trimmed as 63212. For example "A, B"
        ' sends "A" and "B". Empty parts between commas are still sent, as empty strings.
        If UBound(arrInvestor) >= 26 Then
            If Trim(arrInvestor(26)) <> "" Then
                arrSegments = Split(arrInvestor(26), ",")
                If UBound(arrSegments) = 0 Then
                    reqOmNestCmdLine.OMaddData(63212, Trim(arrInvestor(26)))
                Else
                    For i = 0 To UBound(arrSegments)
                        reqOmNestCmdLine.OMaddData(63212, Trim(arrSegments(i)))
                    Next i
                End If
            End If
        End If
        If UBound(arrInvestor) >= 31 Then
            If Trim(arrInvestor(31)) <> "" Then
                reqOmNestCmdLine.OMaddData(63236, Trim(arrInvestor(31)))
            End If
        End If
        If UBound(arrInvestor) >= 44 Then
            If Trim(arrInvestor(44)) <> "" Then
                reqOmNestCmdLine.OMaddData(43438, arrInvestor(44))
            End If
        End If

        ' 43439 is sent only on Modify, and only when column 45 is exactly "Y".
        If strAdd = "Modify" Then
            If UBound(arrInvestor) >= 45 Then
                If Trim(arrInvestor(45)) = "Y" Then
                    reqOmNestCmdLine.OMaddData(43439, Trim(arrInvestor(45)))
                End If
            End If
        End If
        If UBound(arrInvestor) >= 46 Then
            If Trim(arrInvestor(46)) <> "" Then
                reqOmNestCmdLine.OMaddData(63213, arrInvestor(46))
            End If
        End If
        ' strNestAttributes is shared module state and is cleared here for each row. Each checked
        ' item is split on ":". The full item is sent as 64815 only when it contains a colon, and
        ' each distinct name before the colon is sent once as 44201. For example, checked "X:1",
        ' "X:2" and "Y" send 64815 "X:1" and "X:2", then 44201 "X" and "Y".
        If (theFileUploadForm.chkAttributesAction.Checked = True) Then
            strNestAttributes.Clear()
            Dim AttributeCnt As Integer
            Dim chkLstAttributes() As String
            AttributeCnt = theFileUploadForm.chkLstAttributesAction.CheckedItems.Count
            If AttributeCnt > 0 Then
                Dim l As Integer
                For l = 0 To AttributeCnt - 1
                    chkLstAttributes = Split(theFileUploadForm.chkLstAttributesAction.CheckedItems.Item(l), ":")
                    If strNestAttributes.Contains(chkLstAttributes(0)) = False Then
                        strNestAttributes.Add(chkLstAttributes(0))
                    End If
                    If UBound(chkLstAttributes) > 0 Then
                        reqOmNestCmdLine.OMaddData(64815, theFileUploadForm.chkLstAttributesAction.CheckedItems.Item(l))
                    End If
                Next
                Dim Index As Integer
                For Index = 0 To strNestAttributes.Count - 1
                    reqOmNestCmdLine.OMaddData(44201, strNestAttributes.Item(Index))
                Next
            End If
        End If
        ' On Add, field 10109 is repeated for each allowed value. AU is added only when config
        ' ENABLE_AU is "Y", in any case.
        If strAdd = "Add" Then
            reqOmNestCmdLine.OMaddData(10109, "MKT")
            reqOmNestCmdLine.OMaddData(10109, "L")
            reqOmNestCmdLine.OMaddData(10109, "SL")
            reqOmNestCmdLine.OMaddData(10109, "SL-M")
            Dim strCont As String = ""
            Fetche_Config_Value("ENABLE_AU", strCont)
            If UCase(strCont) = "Y" Then
                reqOmNestCmdLine.OMaddData(10109, "AU")
            End If
            reqOmNestCmdLine.OMaddData(63225, "Y")
        End If
        ' The tag is "InvestorDealer," followed by strRowCount, so the default empty argument
        ' gives "InvestorDealer,".
        reqOmNestCmdLine.OMaddData(32760, "InvestorDealer" + "," + strRowCount)
        Dim oRq As com.prideren.omne.om.OMRequest = oNestNexusEngine.addRq(reqOmNestCmdLine, objRqCb, objTag)
        reqOmNestCmdLine = Nothing
    End Function
#End Region
End Module
