' Turns validated bulk-upload rows into request messages, one per row or per client, and queues
' each with oNestNexusEngine.addRq. Most functions walk theFileUploadForm.lstValidationFine, split
' each row on "|", and add the parts under numeric tags to an OMNM built from an OMRequest's
' template message. ReqSpeedInvestorClientSegment reads ClientSegmentList instead, and three
' single-row functions take the row as a parameter. They share SourceUserId, BrokerCode, the
' Segments lookup, Progress_Bar, and the chkPostFixBroker box, which when checked makes some
' identifiers end in "-" + BrokerCode. Tag 32760 carries position text such as "index,total" so
' each queued message can be matched to its row; each function picks its own callback class.
Option Strict Off
Option Explicit On

Imports com.prideren.omne
Imports com.prideren.omne.om
Imports com.prideren.omne.ose
Partial Module modRequest

    ''' <summary>
    ''' Sends the one row passed in strrow, and an empty string sends nothing. The row needs at
    ''' least seven "|" fields, because field 6 is read, so a shorter row throws. There is no
    ''' Return, so the caller gets Nothing.
    ''' </summary>
    Public Function ReqInvestorClientSegment(ByVal strrow As String, Optional ByVal strRowCount As String = "")

        Dim RqCbParam As New CRqCbAuto
        Dim RqCbUserData As Object
        'create callback data
        RqCbUserData = New Object
        Dim strSegments() As String
        Dim lngTotalRecords As Long, lngSegments As Long, strSendSeg As String, strSegment As String

        Dim omRqInvestorForAccounts As OMRequest

        ' One OMRequest per call; its OMgetRqMsg template seeds the message that is filled below.
        omRqInvestorForAccounts = New OMRequest("om_enable_disable_acct_exch_fu")

        lngTotalRecords = theFileUploadForm.lstValidationFine.Items.Count

        If strrow <> "" Then
            Dim omntInvestorForAccounts As OMNM = New OMNM(omRqInvestorForAccounts.OMgetRqMsg)

            Dim arrFields() As String
            ' For "X|ab12 |EQ|a|b|c|Y", arrFields(1) is "ab12 ", which goes out under 54001 as
            ' "AB12". Field 0 is never read here.
            arrFields = Split(strrow, "|")
            omntInvestorForAccounts.OMaddData(54247, Trim(SourceUserId))
            omntInvestorForAccounts.OMaddData(54001, Trim(UCase(arrFields(1))))

            ' Field 2 is trimmed and passed through Segments, and its result, not the raw text,
            ' goes under 63001.
            strSegment = Segments(Trim(arrFields(2)))

            omntInvestorForAccounts.OMaddData(63001, strSegment)
            omntInvestorForAccounts.OMaddData(63076, arrFields(6))
            ' With the default strRowCount of "" the tag value is just "InvestorClient,".
            omntInvestorForAccounts.OMaddData(32760, "InvestorClient," + strRowCount)
            Dim omrqSent As OMRequest = oNestNexusEngine.addRq(omntInvestorForAccounts, RqCbParam, RqCbUserData)
            ' Only the local reference is cleared, after the message has been handed to addRq.
            omntInvestorForAccounts = Nothing
        End If

    End Function
    ''' <summary>
    ''' Builds exactly the same message as ReqInvestorClientSegment. The only difference is that it
    ''' registers a CRqCb callback instead of CRqCbAuto, so replies go through different handling.
    ''' </summary>
    Public Function ReqSpeedInvestorClientSegment1(ByVal strrow As String, Optional ByVal strRowCount As String = "")

        Dim RqCbParam As New CRqCb
        Dim RqCbUserData As Object
        'create callback data
        RqCbUserData = New Object
        Dim strSegments() As String
        Dim lngTotalRecords As Long, lngSegments As Long, strSendSeg As String, strSegment As String

        Dim omRqInvestorForAccounts As OMRequest

        omRqInvestorForAccounts = New OMRequest("om_enable_disable_acct_exch_fu")

        lngTotalRecords = theFileUploadForm.lstValidationFine.Items.Count

        If strrow <> "" Then
            Dim omntInvestorForAccounts As OMNM = New OMNM(omRqInvestorForAccounts.OMgetRqMsg)

            Dim arrFields() As String
            arrFields = Split(strrow, "|")
            omntInvestorForAccounts.OMaddData(54247, Trim(SourceUserId))
            omntInvestorForAccounts.OMaddData(54001, Trim(UCase(arrFields(1))))

            strSegment = Segments(Trim(arrFields(2)))

            omntInvestorForAccounts.OMaddData(63001, strSegment)
            omntInvestorForAccounts.OMaddData(63076, arrFields(6))
            omntInvestorForAccounts.OMaddData(32760, "InvestorClient," + strRowCount)
            Dim omrqSent As OMRequest = oNestNexusEngine.addRq(omntInvestorForAccounts, RqCbParam, RqCbUserData)
            omntInvestorForAccounts = Nothing
        End If

    End Function
    ''' <summary>
    ''' Sends one message per entry of ClientSegmentList. Each entry has the form
    ''' "CLIENT|SEG,val|SEG,val...". For "c1|EQ,1|FO,0" the message gets 54001 "C1", then 64021
    ''' Segments("EQ") with 63076 "1", then 64021 Segments("FO") with 63076 "0". The callback is
    ''' CRqCbNoResponseNeeded.
    ''' </summary>
    Public Function ReqSpeedInvestorClientSegment()

        Dim RqCbParam As New CRqCbNoResponseNeeded
        Dim RqCbUserData As Object
        'create callback data
        RqCbUserData = New Object
        Dim strSegments() As String
        Dim lngTotalRecords As Long, lngSegments As Long, strSendSeg As String, strSegment As String
        Dim intCount As Integer, intRecords As Integer, strData As String, strnewData() As String
        Dim omRqInvestorForAccounts As OMRequest

        omRqInvestorForAccounts = New OMRequest("om_append_user_acct_data_fu")

        ' An empty ClientSegmentList sends nothing, whatever lstValidationFine holds.
        lngTotalRecords = ClientSegmentList.Count

        For intCount = 0 To lngTotalRecords - 1
            Dim omntInvestorForAccounts As OMNM = New OMNM(omRqInvestorForAccounts.OMgetRqMsg)
            strData = ClientSegmentList(intCount).ToString()
            Dim strClientSegment() As String
            strClientSegment = Split(strData, "|")

            omntInvestorForAccounts.OMaddData(54247, Trim(SourceUserId))
            ' The checkbox is read again for each entry, so only the client id gets the broker
            ' suffix, never the segment values.
            If theFileUploadForm.chkPostFixBroker.Checked = True Then
                omntInvestorForAccounts.OMaddData(54001, Trim(UCase(strClientSegment(0))) + "-" + BrokerCode)
            Else
                omntInvestorForAccounts.OMaddData(54001, Trim(UCase(strClientSegment(0))))
            End If

            ' Starts at 1 because index 0 is the client id; an entry with no "|" adds no segment
            ' tags. Each segment part must contain a comma, or strnewData(1) throws.
            For intRecords = 1 To UBound(strClientSegment)
                strnewData = Split(strClientSegment(intRecords), ",")

                strSegment = Segments(Trim(strnewData(0)))

                omntInvestorForAccounts.OMaddData(64021, strSegment)
                omntInvestorForAccounts.OMaddData(63076, strnewData(1))

            Next
            ' The third number is the lstValidationFine count, not the ClientSegmentList count
            ' that bounds the loop. For the first of three clients with 5 list rows the value is
            ' "C1,0,5".
            omntInvestorForAccounts.OMaddData(32760, Trim(UCase(strClientSegment(0))) + "," + CStr(intCount) + "," + CStr(theFileUploadForm.lstValidationFine.Items.Count))

            Dim omrqSent As OMRequest = oNestNexusEngine.addRq(omntInvestorForAccounts, RqCbParam, RqCbUserData)
            omntInvestorForAccounts = Nothing

        Next

    End Function
    ''' <summary>
    ''' Sends one row under "om_append_exch_enable" with a CRqCbAuto callback. Fields 0 to 2 must
    ''' exist. No broker suffix is applied here whatever the checkbox says.
    ''' </summary>
    Public Function ReqAutoInvestorClientSegment(ByVal strrow As String)

        Dim RqCbParam As New CRqCbAuto
        Dim RqCbUserData As Object
        'create callback data
        RqCbUserData = New Object
        Dim strSegments() As String
        Dim lngTotalRecords As Long, lngSegments As Long, strSendSeg As String, strSegment As String
        Dim intCount As Integer
        Dim omRqInvestorForAccounts As OMRequest

        omRqInvestorForAccounts = New OMRequest("om_append_exch_enable")

        If strrow <> "" Then
            Dim omntInvestorForAccounts As OMNM = New OMNM(omRqInvestorForAccounts.OMgetRqMsg)
            Dim arrFields() As String
            arrFields = Split(strrow, "|")

            ' Unlike the other functions, tag 32760 holds the trimmed field 1 itself, with its
            ' original case, rather than an index and total.
            omntInvestorForAccounts.OMaddData(32760, Trim(arrFields(1)))
            omntInvestorForAccounts.OMaddData(31003, Trim(arrFields(0)))
            omntInvestorForAccounts.OMaddData(54001, Trim(UCase(arrFields(1))))

            strSegment = Segments(Trim(arrFields(2)))

            omntInvestorForAccounts.OMaddData(63001, strSegment)
            omntInvestorForAccounts.OMaddData(54247, Trim(SourceUserId))
            Dim omrqSent As OMRequest = oNestNexusEngine.addRq(omntInvestorForAccounts, RqCbParam, RqCbUserData)
            omntInvestorForAccounts = Nothing

        End If

    End Function
    ''' <summary>
    ''' Sends one "om_change_user_branch_fu" message for every lstValidationFine row, and each row
    ''' needs four fields. There is no Try, so a short row throws out of this function with earlier
    ''' rows already queued.
    ''' </summary>
    Public Function ReqInvestorClientBranchChange()
        Dim RqCbParam As New CRqCb
        Dim RqCbUserData As Object
        RqCbUserData = New Object
        Dim strData As String, lngRecords As Long, lngCount As Integer, strDetails() As String
        Dim omRqJsRecordInfo() As DataRow
        Dim omRqData As OMRequest
        Dim intProgress As Double

        omRqData = New OMRequest("om_change_user_branch_fu")

        lngRecords = theFileUploadForm.lstValidationFine.Items.Count
        intProgress = theFileUploadForm.lstValidationFine.Items.Count

        For lngCount = 0 To lngRecords - 1
            ' Progress runs from 1 to the total before each row is built, so the bar shows 10 of
            ' 10 while the last row is still being sent.
            Progress_Bar(intProgress, lngCount + 1)

            Dim omntData As OMNM = New OMNM(omRqData.OMgetRqMsg)
            strData = theFileUploadForm.lstValidationFine.Items(lngCount)
            strDetails = Split(strData, "|")

            omntData.OMaddData(54247, Trim(SourceUserId))
            ' Each of the four fields checks the box on its own, so all four are suffixed or none.
            If theFileUploadForm.chkPostFixBroker.Checked = True Then
                omntData.OMaddData(31003, Trim(UCase(strDetails(0))) + "-" + BrokerCode)
            Else
                omntData.OMaddData(31003, Trim(UCase(strDetails(0))))
            End If
            If theFileUploadForm.chkPostFixBroker.Checked = True Then
                omntData.OMaddData(54001, Trim(UCase(strDetails(1))) + "-" + BrokerCode)
            Else
                omntData.OMaddData(54001, Trim(UCase(strDetails(1))))
            End If
            If theFileUploadForm.chkPostFixBroker.Checked = True Then
                ' Field 2 is trimmed but, unlike fields 0, 1 and 3, keeps its case.
                omntData.OMaddData(64067, Trim(strDetails(2)) + "-" + BrokerCode)
            Else
                omntData.OMaddData(64067, Trim(strDetails(2)))
            End If
            If theFileUploadForm.chkPostFixBroker.Checked = True Then
                omntData.OMaddData(64053, Trim(UCase(strDetails(3))) + "-" + BrokerCode)
            Else
                omntData.OMaddData(64053, Trim(UCase(strDetails(3))))
            End If
            ' The third of ten rows carries "2,10", a zero-based index over the row total.
            omntData.OMaddData(32760, CStr(lngCount) + "," + CStr(lngRecords))
            Dim omrqSent As OMRequest = oNestNexusEngine.addRq(omntData, RqCbParam, RqCbUserData)
            omntData = Nothing


        Next

    End Function
    ''' <summary>
    ''' Only field 0 must exist; fields 1 and 2 are sent only when present and not blank. Any
    ''' exception shows its message and ends the loop, with rows already queued left in place.
    ''' </summary>
    Public Function ReqDealerBranchBrokerChange()
        Try
            Dim RqCbParam As New CRqCb
            Dim RqCbUserData As Object
            RqCbUserData = New Object
            Dim strData As String, lngRecords As Long, lngCount As Integer, strDetails() As String
            Dim omRqJsRecordInfo() As DataRow
            Dim omRqData As OMRequest
            Dim intProgress As Double

            omRqData = New OMRequest("om_change_user_branch_broker_fu")

            lngRecords = theFileUploadForm.lstValidationFine.Items.Count
            intProgress = theFileUploadForm.lstValidationFine.Items.Count

            For lngCount = 0 To lngRecords - 1
                Progress_Bar(intProgress, lngCount + 1)

                Dim omntData As OMNM = New OMNM(omRqData.OMgetRqMsg)
                strData = theFileUploadForm.lstValidationFine.Items(lngCount)
                strDetails = Split(strData, "|")

                omntData.OMaddData(54247, Trim(SourceUserId))
                If theFileUploadForm.chkPostFixBroker.Checked = True Then

                    omntData.OMaddData(31003, Trim(UCase(strDetails(0))) + "-" + BrokerCode)
                Else
                    omntData.OMaddData(31003, Trim(UCase(strDetails(0))))

                End If

                ' Field 1 must both exist and be non-blank. For "d1|BR1|" the UBound is 2 but
                ' field 2 is blank, so only 64053 is sent. A row of just "d1" sends neither tag.
                If UBound(strDetails) >= 1 Then
                    If Trim(strDetails(1)) <> "" Then
                        If theFileUploadForm.chkPostFixBroker.Checked = True Then
                            omntData.OMaddData(64053, Trim(UCase(strDetails(1))) + "-" + BrokerCode)
                        Else
                            omntData.OMaddData(64053, Trim(UCase(strDetails(1))))

                        End If
                    End If
                End If
                ' The second optional field is sent only when present and not blank, as with
                ' field 1.
                If UBound(strDetails) >= 2 Then
                    If Trim(strDetails(2)) <> "" Then
                        If theFileUploadForm.chkPostFixBroker.Checked = True Then
                            omntData.OMaddData(64056, Trim(UCase(strDetails(2))) + "-" + BrokerCode)
                        Else
                            omntData.OMaddData(64056, Trim(UCase(strDetails(2))))

                        End If
                    End If
                End If
                omntData.OMaddData(32760, CStr(lngCount) + "," + CStr(lngRecords))
                Dim omrqSent As OMRequest = oNestNexusEngine.addRq(omntData, RqCbParam, RqCbUserData)
                omntData = Nothing


            Next
        Catch ex As Exception
            ' The rest of the rows are not sent once an error is reported.
            MsgBox(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Assigns accounts under "om_assign_accounts_to_user_fu" with a CRqCbAuto callback. No broker
    ''' suffix is ever applied here.
    ''' </summary>
    Public Function ReqInvestorClientBranchChange_AssignAccountsToUser()
        Dim RqCbParam As New CRqCbAuto
        Dim RqCbUserData As Object
        RqCbUserData = New Object
        Dim strData As String, lngRecords As Long, lngCount As Integer, strDetails() As String
        Dim omRqJsRecordInfo() As DataRow
        Dim omRqData As OMRequest
        Dim intProgress As Double

        omRqData = New OMRequest("om_assign_accounts_to_user_fu")

        lngRecords = theFileUploadForm.lstValidationFine.Items.Count
        intProgress = theFileUploadForm.lstValidationFine.Items.Count

        For lngCount = 0 To lngRecords - 1
            Progress_Bar(intProgress, lngCount + 1)

            Dim omntData As OMNM = New OMNM(omRqData.OMgetRqMsg)
            strData = theFileUploadForm.lstValidationFine.Items(lngCount)
            strDetails = Split(strData, "|")

            ' Field 0 goes out exactly as split, with no Trim or UCase, unlike field 1 on the next
            ' line.
            omntData.OMaddData(31003, strDetails(0))
            omntData.OMaddData(54001, Trim(UCase(strDetails(1))))
            omntData.OMaddData(54247, Trim(SourceUserId))
            omntData.OMaddData(32760, CStr(lngCount) + "," + CStr(lngRecords))
            Dim omrqSent As OMRequest = oNestNexusEngine.addRq(omntData, RqCbParam, RqCbUserData)
            omntData = Nothing

        Next

    End Function
    ''' <summary>
    ''' Uses the same request name as ReqInvestorClientBranchChange but fills only 31003 and 64053,
    ''' with no 54001 and no broker suffix.
    ''' </summary>
    Public Sub ReqInvestorClinetOldBranchDelete()
        Dim RqCbParam As New CRqCb
        Dim RqCbUserData As Object
        RqCbUserData = New Object
        Dim strData As String, lngRecords As Long, lngCount As Integer, strDetails() As String
        Dim omRqJsRecordInfo() As DataRow
        Dim omRqData As OMRequest
        Dim intProgress As Double

        omRqData = New OMRequest("om_change_user_branch_fu")

        lngRecords = theFileUploadForm.lstValidationFine.Items.Count
        intProgress = theFileUploadForm.lstValidationFine.Items.Count
        For lngCount = 0 To lngRecords - 1
            Progress_Bar(intProgress, lngCount + 1)
            Dim omntData As OMNM = New OMNM(omRqData.OMgetRqMsg)
            strData = theFileUploadForm.lstValidationFine.Items(lngCount)
            strDetails = Split(strData, "|")

            ' Field 1 is skipped; the row still needs at least three fields because field 2 is
            ' read for 64053.
            omntData.OMaddData(31003, strDetails(0))
            omntData.OMaddData(64053, Trim(UCase(strDetails(2))))

            omntData.OMaddData(54247, Trim(SourceUserId))
            omntData.OMaddData(32760, CStr(lngCount) + "," + CStr(lngRecords))
            Dim omrqSent As OMRequest = oNestNexusEngine.addRq(omntData, RqCbParam, RqCbUserData)
            omntData = Nothing


        Next

    End Sub
    ''' <summary>
    ''' The strrow argument is overwritten by each list row before it is used, so only
    ''' lstValidationFine supplies the data. The explicit Return Nothing ends the call once every
    ''' row is queued.
    ''' </summary>
    Public Function ReqInvDealerProductsEnabled(ByVal strrow As String, Optional ByVal strRowCount As String = "")

        Dim RqCbParam As New CRqCb_Response_count_inv
        Dim RqCbUserData As Object
        'create callback data
        RqCbUserData = New Object

        Dim strDetails() As String
        Dim lngCount As Long, intCount As Integer, strRowDescription As String
        Dim intProgress As Double

        Dim omRqUserSegment As OMRequest
        omRqUserSegment = New OMRequest("om_modify_user_fu")

        lngCount = theFileUploadForm.lstValidationFine.Items.Count


        intProgress = theFileUploadForm.lstValidationFine.Items.Count

        ' The total goes into the shared om_count before any request is queued, so code that reads
        ' it during callbacks sees the full count from the first reply.
        om_count = lngCount

        For intCount = 0 To lngCount - 1

            strrow = theFileUploadForm.lstValidationFine.Items(intCount)
            strDetails = Split(strrow, "|")

            Dim omntUserSegment As OMNM = New OMNM(omRqUserSegment.OMgetRqMsg)

            omntUserSegment.OMaddData(54247, Trim(SourceUserId))
            If theFileUploadForm.chkPostFixBroker.Checked = True Then
                ' The suffixed account id keeps its case here, but the position tag below uses the
                ' uppercased id without the suffix.
                omntUserSegment.OMaddData(31003, Trim(strDetails(0)) + "-" + BrokerCode)
            Else
                omntUserSegment.OMaddData(31003, Trim(strDetails(0)))

            End If


            ' Field 1 is never read; every non-blank field from index 2 on becomes its own 64030.
            ' For "ab|x|P1||P2" the message gets "P1" and "P2", and 32760 gets "AB,0," followed by
            ' the row count.
            For i As Integer = 2 To UBound(strDetails)

                If Trim(strDetails(i)) <> "" Then
                    omntUserSegment.OMaddData(64030, Trim(strDetails(i)))

                End If
            Next
            omntUserSegment.OMaddData(32760, Trim(UCase(strDetails(0))) + "," + CStr(intCount) + "," + CStr(lngCount))


            Dim omrqSent As OMRequest = oNestNexusEngine.addRq(omntUserSegment, RqCbParam, RqCbUserData)
            omntUserSegment = Nothing
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Same row layout as ReqInvDealerProductsEnabled, but it also sends field 1 under 54001, calls
    ''' Progress_Bar, and uses "om_append_user_acct_data_fu" with a CRqCb callback. Errors show a
    ''' message box and stop the loop.
    ''' </summary>
    Public Sub ReqIncrementalInvestorClientProductsEnabled()
        Try
            Dim RqCbParam As New CRqCb
            Dim RqCbUserData As Object
            'create callback data
            RqCbUserData = New Object

            Dim strDetails() As String
            Dim lngCount As Integer, intCount As Integer, strRowDescription As String
            Dim intProgress As Double

            lngCount = theFileUploadForm.lstValidationFine.Items.Count

            intProgress = theFileUploadForm.lstValidationFine.Items.Count

            Dim omRqSegments As OMRequest
            omRqSegments = New OMRequest("om_append_user_acct_data_fu")

            For intCount = 0 To lngCount - 1
                Dim strData As String = theFileUploadForm.lstValidationFine.Items(intCount)
                Progress_Bar(intProgress, intCount + 1)
                strDetails = Split(strData, "|")
                Dim strArray() As DataRow

                Dim omNotRqSegment As OMNM = New OMNM(omRqSegments.OMgetRqMsg)
                omNotRqSegment.OMaddData(54247, Trim(SourceUserId))
                If theFileUploadForm.chkPostFixBroker.Checked = True Then
                    omNotRqSegment.OMaddData(31003, (Trim(UCase(strDetails(0))) + "-" + BrokerCode))
                Else
                    omNotRqSegment.OMaddData(31003, (Trim(UCase(strDetails(0)))))

                End If
                If theFileUploadForm.chkPostFixBroker.Checked = True Then
                    omNotRqSegment.OMaddData(54001, Trim(UCase(strDetails(1))) + "-" + BrokerCode)
                Else
                    omNotRqSegment.OMaddData(54001, Trim(UCase(strDetails(1))))

                End If
                ' There is no blank check here, so "a|b|P1||" sends 64030 three times: "P1", ""
                ' and "".
                For i As Integer = 2 To UBound(strDetails)
                    omNotRqSegment.OMaddData(64030, Trim(strDetails(i)))
                Next
                ' The id in this tag is raw field 0, untrimmed and without the suffix, so its text
                ' can differ from the 31003 value.
                omNotRqSegment.OMaddData(32760, strDetails(0) + "," + CStr(intCount) + "," + CStr(lngCount))
                Dim omrqSent As OMRequest = oNestNexusEngine.addRq(omNotRqSegment, RqCbParam, RqCbUserData)
                omNotRqSegment = Nothing

            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Sends "om_modify_account_fu" messages with a CRqCbNoResponseNeeded callback and no progress
    ''' updates. The strrow argument is overwritten by each list row before it is used.
    ''' </summary>
    Public Function ReqInvestorClientProducts(ByVal strrow As String, Optional ByVal strRowCount As String = "")

        Dim RqCbParam As New CRqCbNoResponseNeeded
        Dim RqCbUserData As Object
        'create callback data
        RqCbUserData = New Object

        Dim strDetails() As String

        Dim omRqData As OMRequest
        omRqData = New OMRequest("om_modify_account_fu")
        Dim lngCount As Integer, intCount As Integer, strRowDescription As String
        Dim intProgress As Double

        lngCount = theFileUploadForm.lstValidationFine.Items.Count

        intProgress = theFileUploadForm.lstValidationFine.Items.Count

        For intCount = 0 To lngCount - 1

            strrow = theFileUploadForm.lstValidationFine.Items(intCount)
            strDetails = Split(strrow, "|")

            Dim omntData As OMNM = New OMNM(omRqData.OMgetRqMsg)
            If theFileUploadForm.chkPostFixBroker.Checked = True Then
                omntData.OMaddData(31003, Trim(strDetails(0)) + "-" + BrokerCode)
            Else
                omntData.OMaddData(31003, Trim(strDetails(0)))
            End If
            If theFileUploadForm.chkPostFixBroker.Checked = True Then
                omntData.OMaddData(54001, Trim(UCase(strDetails(1))) + "-" + BrokerCode)
            Else
                omntData.OMaddData(54001, Trim(UCase(strDetails(1))))

            End If

            ' Blank fields from index 2 on are dropped before they become 64030 values, as in
            ' ReqInvDealerProductsEnabled.
            For i As Integer = 2 To UBound(strDetails)
                If Trim(strDetails(i)) <> "" Then
                    omntData.OMaddData(64030, Trim(strDetails(i)))
                End If
            Next

            omntData.OMaddData(54247, Trim(SourceUserId))
            omntData.OMaddData(32760, Trim(UCase(strDetails(0))) + "," + CStr(intCount) + "," + CStr(lngCount))
            Dim omrqSent As OMRequest = oNestNexusEngine.addRq(omntData, RqCbParam, RqCbUserData)
            omntData = Nothing

        Next
        Return Nothing

    End Function
    ''' <summary>
    ''' Each row's field 2 is a comma list, and each access type in it becomes its own 63212 value.
    ''' Field 1 is never read. Errors show a message box and stop the loop.
    ''' </summary>
    Public Function ReqIncrementalInvestorClientUserAccessType()
        Try
            Dim RqCbParam As New CRqCb
            Dim RqCbUserData As Object
            'create callback data
            RqCbUserData = New Object

            Dim strDetails1() As String, intCount As Integer, intRowinnr As Integer

            Dim omRqUserAcct As OMRequest
            omRqUserAcct = New OMRequest("om_append_user_acct_data_fu")

            Dim lngCount As Long, strRowDescription As String
            lngCount = theFileUploadForm.lstValidationFine.Items.Count
            Dim intProgress As Double
            intProgress = theFileUploadForm.lstValidationFine.Items.Count
            For intRowinnr = 0 To lngCount - 1
                Dim strRow As String = theFileUploadForm.lstValidationFine.Items(intRowinnr)
                Progress_Bar(intProgress, intRowinnr + 1)
                ' An empty row sends no message, but the progress bar still advances and the index
                ' in later position tags still counts it.
                If strRow <> "" Then
                    Dim omntUserAcct As OMNM = New OMNM(omRqUserAcct.OMgetRqMsg)
                    strDetails1 = Split(strRow, "|")

                    omntUserAcct.OMaddData(54247, Trim(SourceUserId))
                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        omntUserAcct.OMaddData(31003, Trim(strDetails1(0)) + "-" + BrokerCode)
                    Else
                        omntUserAcct.OMaddData(31003, Trim(strDetails1(0)))

                    End If

                    ' If field 2 is missing or blank, the message goes out with only the user and
                    ' account tags.
                    If UBound(strDetails1) >= 2 Then
                        If Trim(strDetails1(2)) <> "" Then
                            Dim arrAccessTypes() As String
                            arrAccessTypes = Split(strDetails1(2), ",")
                            ' Both branches give the same result for a single entry, one trimmed
                            ' value; with "A, B" the loop sends "A" and "B".
                            If UBound(arrAccessTypes) = 0 Then
                                omntUserAcct.OMaddData(63212, Trim(strDetails1(2)))
                            Else
                                For i As Integer = 0 To UBound(arrAccessTypes)
                                    omntUserAcct.OMaddData(63212, Trim(arrAccessTypes(i)))
                                Next
                            End If
                        End If
                    End If

                    ' For the first row of 4 with id "u1", the value is "u1,0,4"; the id is raw
                    ' field 0, with no Trim or suffix.
                    omntUserAcct.OMaddData(32760, strDetails1(0) + "," + CStr(intRowinnr) + "," + CStr(lngCount))
                    Dim omrqSent As OMRequest = oNestNexusEngine.addRq(omntUserAcct, RqCbParam, RqCbUserData)
                    omntUserAcct = Nothing

                End If
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Return Nothing
    End Function

End Module
