' Builds server messages from the rows of theFileUploadForm.lstValidationFine and queues them. The
' clear routine reads DistributionList instead. Each row is split on "," or "|", and its trimmed
' fields are stored under numeric tags in an OMNM built from the request's message. The finished
' message goes to oNestNexusEngine.addRq with a callback object; the group routine is the
' exception and sends one combined message through sendMsg. Most messages also carry SourceUserId
' and a "row index,total" pair under tag 32760. Each routine wraps its whole loop in one Try, so
' an exception on a row shows a message box and drops that row and all later ones, while rows
' already queued stay queued.
Imports com.prideren.omne.om
Imports com.prideren.omne.ose
Partial Module modRequest

    ''' <summary>
    ''' Sends one delete message per DistributionList entry, and nothing when the list is empty. It
    ''' passes a CRqCbDontStore callback where the other routines pass CRqCb.
    ''' </summary>
    Public Sub ReqClearDistributionData()
        Try
            Dim Rqcback_nodata As New modCallBack.CRqCbDontStore
            Dim oContext As Object = New Object
            Dim confirmData() As String
            Dim Segment As String
            Dim tot As Double
            Dim Loopi As Integer
            Dim Totalcnt As Integer = theFileUploadForm.lstValidationFine.Items.Count
            tot = theFileUploadForm.lstValidationFine.Items.Count
            Dim udRq As OMRequest
            udRq = New OMRequest("om_delete_distribution_data")
            Dim DistributionCount As Integer
            DistributionCount = DistributionList.Count
            If DistributionCount > 0 Then
                Dim DistributionCountLoop As Integer = DistributionList.Count - 1
                For Loopi = 0 To DistributionCountLoop
                    ' Only the first element of each entry is read. It is a comma list: fields 0
                    ' to 2 go to tags 63748, 63100 and 63752, and field 3 is the segment, so an
                    ' entry with fewer than four fields throws and ends the loop.
                    confirmData = Split(DistributionList(Loopi)(0), ",")
                    Dim udNm As OMNM
                    udNm = New OMNM(udRq.OMgetRqMsg())
                    ' "BOTH" is sent as it stands; any other value is translated through Segments
                    ' first.
                    If Trim(confirmData(3)) = "BOTH" Then
                        Segment = "BOTH"
                    Else
                        Segment = Segments(Trim(confirmData(3)))
                    End If
                    udNm.OMaddData(63001, Trim(Segment)) '63001
                    udNm.OMaddData(63748, Trim(confirmData(0)))
                    udNm.OMaddData(63100, Trim(confirmData(1)))
                    udNm.OMaddData(63752, Trim(confirmData(2)))
                    Dim Rq_ As OMRequest = oNestNexusEngine.addRq(udNm, Rqcback_nodata, oContext)
                    udNm = Nothing
                Next
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Publishes one message per validated row of seven comma-separated fields: two values for tags
    ''' 63748 and 63749, segment, scrip key, percentage, start time and square-off time. The
    ''' progress bar is advanced before each row is built.
    ''' </summary>
    Public Sub ReqDistributionData()
        Dim confirmData() As String
        Dim Segment, ScripCode As String
        Dim tot As Double
        Dim TickTime, BasketCommand As Integer
        Try
            Dim Rqcback As New modCallBack.CRqCb
            Dim oContext As Object = New Object
            Dim Loopi As Integer
            Dim Totalcnt As Integer = theFileUploadForm.lstValidationFine.Items.Count
            Dim str_Confirm As String
            tot = theFileUploadForm.lstValidationFine.Items.Count
            Dim mwRq = New OMRequest("om_publish_algo_data")
            For Loopi = 0 To Totalcnt - 1
                str_Confirm = theFileUploadForm.lstValidationFine.Items(Loopi)
                Progress_Bar(tot, Loopi + 1)
                ScripCode = ""
                confirmData = Split(str_Confirm, ",")
                Dim udNm As OMNM
                udNm = New OMNM(mwRq.OMgetRqMsg())
                udNm.OMaddData(63748, Trim(confirmData(0)))
                udNm.OMaddData(63749, Trim(confirmData(1)))
                If Trim(confirmData(2)) = "BOTH" Then
                    Segment = "BOTH"
                Else
                    Segment = Segments(Trim(confirmData(2)))
                End If
                udNm.OMaddData(63001, Segment) '63001
                ' With the ISIN option, field 3 is an ISIN, or DEFAULT, and is resolved to a scrip
                ' code from a different table for each segment. When no table row matches,
                ' ScripCode stays empty and the empty value is still sent.
                If theFileUploadForm.cboOptions.Text = "Distribution Data ISIN" Then
                    If Trim(UCase(confirmData(3))) = "DEFAULT" Then
                        ScripCode = "DEFAULT"
                    ElseIf Trim(confirmData(2)) = "NSE" Then
                        Dim SelectedRows As DataRow()
                        SelectedRows = SecurityTable.Select("ISIN='" & Trim(confirmData(3)) & "' AND ActiveScrip='1'")
                        If SelectedRows.Length > 0 Then
                            ' NSE codes come only from active scrips in SecurityTable and are
                            ' formed as Symbol-Series; if several rows match, the first is used.
                            ScripCode = Trim(SelectedRows(0).Item("Symbol").ToString()) & "-" & Trim(SelectedRows(0).Item("Series").ToString())
                        End If
                    ElseIf Trim(confirmData(2)) = "BSE" Then
                        Dim SelectedRows As DataRow()
                        SelectedRows = ISINmasTable.Select("ISIN='" & Trim(confirmData(3)) & "'")
                        If SelectedRows.Length > 0 Then
                            ScripCode = SelectedRows(0).Item("ScripRefKey").ToString()
                        End If
                    ElseIf Trim(confirmData(2)) = "BOTH" Then
                        Dim SelectedRows As DataRow()
                        SelectedRows = SCRIPmasTable.Select("ISIN='" & Trim(confirmData(3)) & "'")
                        If SelectedRows.Length > 0 Then
                            ScripCode = SelectedRows(0).Item("ScripRefKey").ToString()
                        End If
                    End If
                End If
                ' With "Distribution Data", field 3 is sent unchanged; with any other option text
                ' besides the ISIN one, ScripCode remains the empty string set at the top of the
                ' loop.
                If theFileUploadForm.cboOptions.Text = "Distribution Data" Then
                    ScripCode = Trim(confirmData(3))
                End If
                udNm.OMaddData(63100, Trim(ScripCode)) ' Scrip Code
                udNm.OMaddData(63752, Trim(confirmData(4))) ' percentage

                ' Converts the start time into seconds past 09:00; for example "10:30" is 90
                ' minutes, giving 5400.
                TickTime = DateDiff(DateInterval.Minute, CDate("09:00"), CDate(confirmData(5)), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) * 60
                ' A time before 09:00 yields a negative value, so it is recomputed as seconds past
                ' midnight plus 54000; for example "08:00" gives 480 × 60 + 54000 = 82800.
                If TickTime < 0 Then
                    TickTime = DateDiff(DateInterval.Minute, CDate("00:00"), CDate(confirmData(5)), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) * 60 + 900 * 60
                End If
                udNm.OMaddData(53061, Val(TickTime))
                ' txtBasketPer is taken as minutes and turned into seconds, then added to the
                ' start so tag 63751 carries the end of the period. Text that does not convert to
                ' a number throws on the first row, before anything is queued.
                BasketCommand = Trim(theFileUploadForm.txtBasketPer.Text) * 60
                udNm.OMaddData(63751, Val(TickTime + BasketCommand)) ' Basket Execution Period
                udNm.OMaddData(63750, Trim(confirmData(6))) 'basket sqare off time
                udNm.OMaddData(54211, "algo vd") 'tag reason
                udNm.OMaddData(54247, Trim(SourceUserId)) ' tag SourceUserID
                udNm.OMaddData(64056, UserIdBroker) 'user ID treading ID
                ' Tag 32760 carries the zero-based row index and the total, running from "0,5" to
                ' "4,5" for five rows.
                udNm.OMaddData(32760, CStr(Loopi) & "," & Totalcnt) ' user defined
                Dim Rq_ As OMRequest = oNestNexusEngine.addRq(udNm, Rqcback, oContext)
                udNm = Nothing
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Joins all rows into a single group definition and sends it once through sendMsg, with no
    ''' request object or callback. The exchange is taken from cmbExchange for every row rather than
    ''' from the rows themselves.
    ''' </summary>
    Public Function ReqAddMrvGroups()
        Try
            Dim Rqcback As New modCallBack.CRqCb
            Dim oContext As Object = New Object
            Dim Loopi As Integer
            Dim str As String
            Dim str_Confirm As String
            Dim tot As Double
            Dim Totalcnt As Integer = theFileUploadForm.lstValidationFine.Items.Count
            tot = theFileUploadForm.lstValidationFine.Items.Count
            Dim MCGroup As String = ""
            Dim confirmData() As String
            Dim Exchange As String = Segments(Trim(theFileUploadForm.cmbExchange.Text))
            For Loopi = 0 To Totalcnt - 1
                str_Confirm = theFileUploadForm.lstValidationFine.Items(Loopi)
                confirmData = Split(str_Confirm, "|")
                ' Only the last "|" field of each row is used, paired with the exchange; with
                ' exchange X and rows ending in A and B this builds "X,A|X,B|", and the next line
                ' cuts the trailing bar.
                MCGroup = MCGroup & Exchange & "," & confirmData(UBound(confirmData)) & "|"
            Next
            MCGroup = Mid(MCGroup, 1, Len(MCGroup) - 1)
            Dim MCNm As OMNM
            MCNm = New OMNM()

            MCNm.OMaddData(63253, theFileUploadForm.txtGroupName.Text)
            MCNm.OMaddData(64546, MCGroup)
            MCNm.OMaddData(54211, "mw groups") 'reason
            MCNm.OMaddData(64056, UserIdBroker) 'user ID treading ID
            ' After the loop Loopi equals Totalcnt, so this pair reads, for example, "3,3" for
            ' three rows.
            MCNm.OMaddData(32760, CStr(Loopi) & "," & Totalcnt) ' user defined
            oNestNexusEngine.sendMsg(MCNm)
            MCNm = Nothing
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sends one research-report message per "|" row. Field 0 goes to tag 10616, field 1 is an
    ''' ISIN, and fields 2 to 4 go to tags 59480, 63413 and 20001.
    ''' </summary>
    Public Function ReqResearchFileUpload()
        Try
            Dim Rqcback As New modCallBack.CRqCb
            Dim oContext As Object = New Object
            Dim Loopi As Integer
            Dim tickerarray() As String
            Dim str_Confirm As String
            Dim ScripCode As String
            Dim tot As Double
            Dim Totalcnt As Integer = theFileUploadForm.lstValidationFine.Items.Count
            tot = theFileUploadForm.lstValidationFine.Items.Count
            Dim Exchange As String = Segments(Trim(theFileUploadForm.cmbExchange.Text))
            Dim SelectedRows As DataRow()
            Dim mwRq = New OMRequest("add_research_reports")
            For Loopi = 0 To Totalcnt - 1
                str_Confirm = theFileUploadForm.lstValidationFine.Items(Loopi)
                tickerarray = Split(str_Confirm, "|")
                Dim researchNm As OMNM
                researchNm = New OMNM(mwRq.OMgetRqMsg())
                researchNm.OMaddData(10616, Trim(tickerarray(0))) '10616
                ' The ISIN is looked up in ISINmasTable for a BSE code and among active
                ' SecurityTable rows for an NSE token. When both match, both segment and code
                ' pairs are added, the NSE pair after the BSE pair; when neither matches, the
                ' message carries no segment or code.
                SelectedRows = ISINmasTable.Select("ISIN='" & Trim(tickerarray(1)) & "'")
                If SelectedRows.Length > 0 Then
                    ScripCode = SelectedRows(0).Item("Scripcode").ToString()
                    researchNm.OMaddData(63001, "bse_cm") '63001
                    researchNm.OMaddData(10100, ScripCode) 'Script Code
                End If
                SelectedRows = SecurityTable.Select("ISIN='" & Trim(tickerarray(1)) & "' AND ActiveScrip='1'")
                If SelectedRows.Length > 0 Then
                    ScripCode = SecurityTable.Select("ISIN='" & Trim(tickerarray(1)) & "' AND ActiveScrip='1'")(0).Item("Token").ToString()
                    researchNm.OMaddData(63001, "nse_cm") '63001
                    researchNm.OMaddData(10100, ScripCode) 'Script Code
                End If
                researchNm.OMaddData(59480, Trim(tickerarray(2))) 'ClientCode
                researchNm.OMaddData(63413, Trim(tickerarray(3))) 'Tag66 File Name
                researchNm.OMaddData(20001, Trim(tickerarray(4))) 'Tag66 File Name
                researchNm.OMaddData(31003, SourceUserId) 'Source User ID 
                researchNm.OMaddData(50100, CStr(getDateBOE(Now))) 'Time Stamp 
                researchNm.OMaddData(54247, Trim(SourceUserId)) ' tag SourceUserID
                researchNm.OMaddData(64056, UserIdBroker) 'user ID treading ID
                researchNm.OMaddData(32760, CStr(Loopi) & "," & Totalcnt) ' user defined
                Dim Rq_ As OMRequest = oNestNexusEngine.addRq(researchNm, Rqcback, oContext)
                researchNm = Nothing
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Creates one branch per "|" row: field 0 is the name, field 1 an optional type and field 2 an
    ''' optional user ID.
    ''' </summary>
    Public Sub ReqAddBranch()
        Try
            Dim Rqcback As New modCallBack.CRqCb
            Dim oContext As Object = New Object
            Dim str_Confirm As String
            Dim confirmData() As String
            Dim Totalcnt As Integer = theFileUploadForm.lstValidationFine.Items.Count
            Dim tot As Double
            tot = theFileUploadForm.lstValidationFine.Items.Count
            Dim Loopi As Integer
            Dim mwRq = New OMRequest("om_add_branch")
            For Loopi = 0 To Totalcnt - 1
                Dim mwNm As OMNM
                mwNm = New OMNM(mwRq.OMgetRqMsg())
                str_Confirm = theFileUploadForm.lstValidationFine.Items(Loopi)
                Progress_Bar(tot, Loopi + 1)
                confirmData = Split(str_Confirm, "|")
                ' The name is upper-cased; with chkPostFixBroker checked, "-" and BrokerCode are
                ' appended, so "north" becomes "NORTH-" followed by BrokerCode.
                If theFileUploadForm.chkPostFixBroker.Checked = True Then
                    mwNm.OMaddData(64053, Trim(UCase(confirmData(0))) & "-" & BrokerCode)
                Else
                    mwNm.OMaddData(64053, Trim(UCase(confirmData(0))))
                End If
                ' A blank type is left out rather than sent empty.
                If Trim(confirmData(1)) <> "" Then mwNm.OMaddData(64054, Trim(confirmData(1)))  'BranchType
                ' Field 2 replaces UserIdBroker only when the row has exactly three fields, the
                ' current user type is SUPER_ADMIN and the field is not blank; in every other case
                ' UserIdBroker is sent.
                If UBound(confirmData) = 2 AndAlso Str_UserType = "SUPER_ADMIN" AndAlso Trim(confirmData(2)) <> "" Then
                    mwNm.OMaddData(64056, Trim(confirmData(2)))
                Else
                    mwNm.OMaddData(64056, UserIdBroker)
                End If
                mwNm.OMaddData(54247, Trim(SourceUserId)) ' tag SourceUserID
                mwNm.OMaddData(50100, CStr(getDateBOE(Now)))
                mwNm.OMaddData(32760, CStr(Loopi) & "," & CStr(Totalcnt)) ' user defined
                Dim Rq_ As OMRequest = oNestNexusEngine.addRq(mwNm, Rqcback, oContext)
                mwNm = Nothing
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Publishes one allowed-group entry per "|" row. Field 0 and the segment from field 1 are
    ''' always sent; each later field is added only when the row reaches it and it is not blank.
    ''' </summary>
    Public Sub ReqAddAllowedGroups()
        Try
            Dim Rqcback As New modCallBack.CRqCb
            Dim oContext As Object = New Object
            Dim str_Confirm As String
            Dim confirmData() As String
            Dim Expiry() As String
            Dim ExpiryFormat As String = Nothing
            Dim strSegment As String
            Dim TotalCnt As Integer = theFileUploadForm.lstValidationFine.Items.Count
            Dim tot As Double
            tot = theFileUploadForm.lstValidationFine.Items.Count
            Dim Loopi As Integer
            Dim mwRq = New OMRequest("om_publish_allowed_group")
            For Loopi = 0 To TotalCnt - 1
                Dim mwNm As OMNM
                mwNm = New OMNM(mwRq.OMgetRqMsg())
                str_Confirm = theFileUploadForm.lstValidationFine.Items(Loopi)
                Progress_Bar(tot, Loopi + 1)
                confirmData = Split(str_Confirm, "|")
                mwNm.OMaddData(13034, Trim(confirmData(0)))
                strSegment = Segments(Trim(confirmData(1)))
                mwNm.OMaddData(63001, strSegment) 'Segment
                Dim mwRq_ As OMRequest
                ' For bse_cm only fields 3 and 5 are read, and any values in fields 2, 4 and 6 to
                ' 9 are ignored.
                If strSegment = "bse_cm" Then
                    If UBound(confirmData) >= 3 Then
                        If Trim(confirmData(3)) <> "" Then mwNm.OMaddData(63100, Trim(confirmData(3)))
                    End If
                    If UBound(confirmData) >= 5 Then
                        If Trim(confirmData(5)) <> "" Then mwNm.OMaddData(10610, Trim(confirmData(5)))
                    End If
                Else
                    If UBound(confirmData) >= 2 Then
                        If Trim(confirmData(2)) <> "" Then mwNm.OMaddData(10106, Trim(confirmData(2)))
                    End If
                    If UBound(confirmData) >= 3 Then
                        If Trim(confirmData(3)) <> "" Then mwNm.OMaddData(3, Trim(confirmData(3)))
                    End If
                    If UBound(confirmData) >= 4 Then
                        If Trim(confirmData(4)) <> "" Then mwNm.OMaddData(63006, Trim(confirmData(4)))
                    End If
                    If UBound(confirmData) >= 5 Then
                        If Trim(confirmData(5)) <> "" Then mwNm.OMaddData(10610, Trim(confirmData(5)))
                    End If
                    If UBound(confirmData) >= 6 Then
                        ' Field 6 is scaled by 100, so "12.5" becomes 1250; Val stops at the first
                        ' non-numeric character, so text such as "abc" sends 0.
                        If Trim(confirmData(6)) <> "" Then mwNm.OMaddData(66, Val(confirmData(6)) * 100)
                    End If
                    If UBound(confirmData) >= 7 Then
                        If Trim(confirmData(7)) <> "" Then
                            ' The expiry is read as day/month/year split on "/", with twoDigit
                            ' applied to day and month. A value with fewer than three parts, or a
                            ' day or month out of range, throws inside the inner Try.
                            Expiry = Split(Trim(confirmData(7)), "/")
                            ' On a bad date the message box is shown and the row is not sent.
                            Try
                                Dim dtExpDate As New Date(CInt(Expiry(2)), CInt(twoDigit(Expiry(1))), CInt(twoDigit(Expiry(0))))
                                ' The date is turned into text here and parsed back by CDate
                                ' below, so both steps use the current culture's date format
                                ' before getDateBOE converts it.
                                ExpiryFormat = CStr(dtExpDate)
                            Catch ex As Exception
                                MsgBox(ex.Message)
                                Continue For
                            End Try
                            ' Both branches add a fixed offset to the getDateBOE result, one for
                            ' mcx_fo and a different one for all other segments, so every row with
                            ' an expiry gets tag 46002.
                            If Trim(strSegment) <> "mcx_fo" Then
                                mwNm.OMaddData(46002, getDateBOE(CDate(Trim(ExpiryFormat))) - 315513000 + 52200) 'packet expiryDate
                            ElseIf Trim(strSegment) = "mcx_fo" Then
                                mwNm.OMaddData(46002, getDateBOE(CDate(Trim(ExpiryFormat))) + 106199) 'packet expiryDate
                            End If
                        End If
                    End If
                    If UBound(confirmData) >= 8 Then
                        If Trim(confirmData(8)) <> "" Then mwNm.OMaddData(12003, Trim(confirmData(8)))
                    End If
                    If UBound(confirmData) >= 9 Then
                        If Trim(confirmData(9)) <> "" Then mwNm.OMaddData(64030, Trim(confirmData(9)))
                    End If
                End If
                ' These trailing tags are added whichever segment branch ran.
                mwNm.OMaddData(54247, Trim(SourceUserId)) ' tag SourceUserID
                mwNm.OMaddData(50100, CStr(getDateBOE(Now)))
                mwNm.OMaddData(32760, CStr(Loopi) & "," & CStr(TotalCnt)) ' user defined
                mwRq_ = oNestNexusEngine.addRq(mwNm, Rqcback, oContext)
                mwNm = Nothing
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
End Module
