' Turns each validated pipe-delimited line in the upload form's lstValidationFine list into an
' outgoing message, with one public routine per upload type. Every routine walks the list from
' first to last, updates the progress bar with a 1-based count, splits the line on "|", fills
' fields by numeric key and hands the message to oNestNexusEngine. Three routines use addRq with a
' callback object shared across the loop; the RSS limits routine uses sendMsg. Derivative lines
' are resolved to a token by filtering in-memory contract tables on instrument, symbol, expiry,
' strike and option type, with the strike scaled from the file value. The routines read
' module-level state (the form, BrokerCode, SourceUserId, the contract tables and the engine), so
' that state must be set before any upload runs; an exception on any record shows its message and
' stops the rest of that upload, while records already handed over stay sent.
Imports com.prideren.ose
Imports com.prideren.omne.om
Imports System.IO
Partial Module modRequest

    ''' <summary>
    ''' Sends one limits request per validated line of the NSE F&amp;O upload, with columns client,
    ''' group code, instrument, symbol, expiry, strike, option type, then an optional start date and
    ''' end date. Unlike ReqPositionLimits, the request is sent even when no contract token is
    ''' found, and then simply lacks field 10100. It is declared without a return type and never
    ''' assigns a result, so callers get Nothing.
    ''' </summary>
    Public Function ReqSecurityLimitsNSEFO()       ' This function sends the Security + Exposure  limit  request
        Try
            ' One callback object and one client state object are shared by every request queued
            ' in this loop.
            Dim theCallBack As New CRqCb()
            Dim nestRequest As OMRequest
            Dim ClientState As New Object()
            Dim lineString() As String
            Dim ContractToken As String
            Dim QtyFreeze As Long
            Dim intTotalRecords As Integer
            Dim intRecordCount As Integer
            Dim strMsg As String
            Dim DblTotalRecords As Double
            intTotalRecords = theFileUploadForm.lstValidationFine.Items.Count
            DblTotalRecords = theFileUploadForm.lstValidationFine.Items.Count
            ' Serves as a template: each record gets a fresh message built from this request's
            ' message.
            nestRequest = New OMRequest("om_rms_limits_fu")


            For intRecordCount = 0 To intTotalRecords - 1

                strMsg = theFileUploadForm.lstValidationFine.Items(intRecordCount)
                ' Progress is reported 1-based, so the last record passes the same value as the
                ' total.
                Call Progress_Bar(DblTotalRecords, (intRecordCount + 1))
                lineString = Split(strMsg, "|")



                Dim nestMessage As OMNM = New OMNM(nestRequest.OMgetRqMsg())


                ' Only the first three characters of column 2 decide between futures and options.
                ' A futures contract is matched with a strike of -1.
                If (Mid(lineString(2), 1, 3) = "FUT") Then

                    QtyFreeze = -1

                ElseIf (Mid(lineString(2), 1, 3) = "OPT") Then

                    ' The strike is scaled by 100 before the lookup, e.g. a file strike of 250.5
                    ' gives 25050; Val turns non-numeric text into 0.
                    QtyFreeze = Val(lineString(5)) * 100

                End If

                ' When checked, a hyphen and BrokerCode are appended after the upper-cased client
                ' id, so client abc is sent as ABC- followed by the broker code.
                If (theFileUploadForm.chkPostFixBroker.Checked) Then

                    nestMessage.OMaddData(54001, Trim(UCase(lineString(0))) & "-" & BrokerCode)       'Client Id        
                Else
                    nestMessage.OMaddData(54001, Trim(UCase(lineString(0))))       'Client Id       

                End If

                nestMessage.OMaddData(64165, Trim(lineString(1)))                  'Group Code
                ' Trim on the Long strike turns it into text, so StrikePrice is compared with
                ' values such as '25050' for options or '-1' for futures.
                Dim arr1() As DataRow = ContractTable.Select("InstrumentName='" & Trim(lineString(2)) & " ' AND Symbol='" & Trim(lineString(3)) & "' AND ExpiryDate='" & Trim(lineString(4)) & "' AND StrikePrice ='" & Trim(QtyFreeze) & "' and OptionType='" & Trim(lineString(6)) & "'")
                If arr1.Length > 0 Then
                    ' The Token of the first matching row is used; any further matches are
                    ' ignored.
                    ContractToken = ContractTable.Select("InstrumentName='" & Trim(lineString(2)) & " ' AND Symbol='" & Trim(lineString(3)) & "' AND ExpiryDate='" & Trim(lineString(4)) & "' AND StrikePrice ='" & Trim(QtyFreeze) & "' and OptionType='" & Trim(lineString(6)) & "'")(0).Item("Token").ToString
                    nestMessage.OMaddData(10100, Trim(ContractToken))                 'Symbol
                End If
                ' The start date is optional and is added only when the line has at least eight
                ' fields and column 7 is not blank.
                If UBound(lineString) >= 7 Then
                    If (Trim(lineString(7)) <> "") Then
                        nestMessage.OMaddData(13034, Trim(lineString(7)))                  'Start Date
                    End If
                End If
                ' The end date is read only when the line has exactly nine fields; a line with
                ' more fields does not send it.
                If (UBound(lineString) = 8) Then
                    If (Trim(lineString(8)) <> "") Then
                        nestMessage.OMaddData(64030, Trim(lineString(8)))                  'End Date
                    End If
                End If
                nestMessage.OMaddData(10101, "NSE")                                     'Exchange
                nestMessage.OMaddData(63002, "FO")                                    'Market Segment
                ' The timestamp is taken from the current time as each message is built, not once
                ' for the whole file.
                nestMessage.OMaddData(50100, getDateBOE(Now))                         'Begin Origination Date Time

                nestMessage.OMaddData(54247, Trim(SourceUserId))                  'Source User Id
                ' Field 32760 carries the zero-based record index and the total, e.g. the third of
                ' ten records sends 2,10.
                nestMessage.OMaddData(32760, CStr(intRecordCount) + "," + CStr(intTotalRecords))

                Dim nestResponse As OMRequest = oNestNexusEngine.addRq(nestMessage, theCallBack, ClientState)
                nestMessage = Nothing

            Next

        Catch ex As Exception
            ' Any failure, including an index error on a line with too few columns, ends the whole
            ' upload here after one message box.
            MsgBox(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sends one scrip margin request per validated line, with the column layout chosen by strExch:
    ''' NSE uses symbol and series, BSE takes the token directly from column 0, and NFO, NCDEX, MCX
    ''' and CDS use instrument, symbol, expiry, strike and option type. The three MTM values follow
    ''' the identifying columns and are each optional. Only lines that yield a non-empty token are
    ''' sent; the rest are copied to lstUpdationFailure, which is where every line goes for an
    ''' exchange value not listed here.
    ''' </summary>
    Public Function ReqPositionLimits(ByVal strExch As String)
        Try
            Dim theCallBack As New CRqCb()

            Dim nestRequest As OMRequest
            Dim ClientState As New Object()
            Dim lineString() As String
            Dim stResult() As String
            Dim strMsg As String
            Dim intTotalRecords As Integer
            Dim intRecordCount As Integer
            Dim QtyFreeze As Long
            Dim DblTotalRecords As Double

            nestRequest = New OMRequest("om_set_scrip_margin_fu")

            intTotalRecords = theFileUploadForm.lstValidationFine.Items.Count
            DblTotalRecords = theFileUploadForm.lstValidationFine.Items.Count

            For intRecordCount = 0 To intTotalRecords - 1

                ' Reset for each record so a token from the previous line cannot carry over into
                ' the send check below.
                Dim stToken As String = ""
                Dim nestMessage As OMNM = New OMNM(nestRequest.OMgetRqMsg())
                strMsg = theFileUploadForm.lstValidationFine.Items(intRecordCount)

                Call Progress_Bar(DblTotalRecords, (intRecordCount + 1))

                lineString = Split(strMsg, "|")

                If (strExch = "NSE") Then       'Look up the correct symbol and token for manually entered NSE data
                    ' Matches on trimmed symbol and series; the Token of the first matching row is
                    ' used.
                    Dim arr1() As DataRow = SecurityTable.Select("Symbol='" & Trim(lineString(0)) & "' AND Series='" & Trim(lineString(1)) & "'")
                    If arr1.Length > 0 Then
                        stToken = SecurityTable.Select("Symbol='" & Trim(lineString(0)) & "' AND Series='" & Trim(lineString(1)) & "'")(0).Item("Token").ToString
                        nestMessage.OMaddData(10100, Trim(stToken))                  'Symbol
                    End If
                    ' For NSE the MTM values start at column 2, giving the layout
                    ' symbol|series|open|close|total.
                    If UBound(lineString) >= 2 Then
                        nestMessage.OMaddData(64213, Trim(lineString(2)))                 'Open Position MTM
                    End If
                    If UBound(lineString) >= 3 Then
                        nestMessage.OMaddData(64212, Trim(lineString(3)))                  ' Close Position MTM
                    End If
                    If UBound(lineString) >= 4 Then
                        nestMessage.OMaddData(64295, Trim(lineString(4)))                  'Total Position MTM 
                    End If

                    nestMessage.OMaddData(63001, "nse_cm")                             'exchange segment
                ElseIf (strExch = "BSE") Then
                    ' BSE lines carry the token itself, so any non-blank column 0 is sent without
                    ' a table check.
                    stToken = Trim(lineString(0))
                    nestMessage.OMaddData(10100, Trim(lineString(0)))                  'Symbol
                    If UBound(lineString) >= 1 Then
                        nestMessage.OMaddData(64213, Trim(lineString(1)))                 'Open Position MTM
                    End If
                    If UBound(lineString) >= 2 Then
                        nestMessage.OMaddData(64212, Trim(lineString(2)))                  ' Close Position MTM
                    End If
                    If UBound(lineString) >= 3 Then
                        nestMessage.OMaddData(64295, Trim(lineString(3)))                  'Total Position MTM 
                    End If
                    nestMessage.OMaddData(63001, "bse_cm")                             'exchange segment

                ElseIf (strExch = "NFO" Or strExch = "NCDEX" Or strExch = "MCX" Or strExch = "CDS") Then
                    ' CDS option strikes are scaled by 10,000,000 instead of 100, e.g. 82.25
                    ' becomes 822500000.
                    If (strExch = "CDS") Then
                        If (Mid(lineString(0), 1, 3) = "FUT") Then

                            QtyFreeze = -1

                        ElseIf (Mid(lineString(0), 1, 3) = "OPT") Then
                            If UBound(lineString) >= 3 Then
                                QtyFreeze = Val(lineString(3)) * (1000 * 10000)
                            End If
                        End If
                    Else
                        If (Mid(lineString(0), 1, 3) = "FUT") Then

                            QtyFreeze = -1

                        ElseIf (Mid(lineString(0), 1, 3) = "OPT") Then

                            ' For NFO, NCDEX and MCX options a strike of 250.5 becomes 25050.
                            QtyFreeze = Val(lineString(3)) * 100

                        End If
                    End If


                    If (strExch = "NFO") Then
                        nestMessage.OMaddData(63001, "nse_fo")                              'exchange segment
                        Dim arr1() As DataRow = ContractTable.Select("InstrumentName='" & Trim(lineString(0)) & " ' AND Symbol='" & Trim(lineString(1)) & "' AND ExpiryDate='" & Trim(lineString(2)) & "' AND StrikePrice ='" & Trim(QtyFreeze) & "' and OptionType='" & Trim(lineString(4)) & "'")
                        If arr1.Length > 0 Then
                            stToken = ContractTable.Select("InstrumentName='" & Trim(lineString(0)) & " ' AND Symbol='" & Trim(lineString(1)) & "' AND ExpiryDate='" & Trim(lineString(2)) & "' AND StrikePrice ='" & Trim(QtyFreeze) & "' and OptionType='" & Trim(lineString(4)) & "'")(0).Item("Token").ToString
                            nestMessage.OMaddData(10100, Trim(stToken))               'Symbol
                        End If
                    ElseIf (strExch = "NCDEX") Then
                        ' The expiry is expected as three hyphen-separated parts; with fewer parts
                        ' stResult(2) raises an exception that ends the upload.
                        stResult = Split(Trim(lineString(2)), "-")

                        ' A two-character year gets the first two digits of the current year
                        ' prepended, turning it into a four-digit year; other lengths are left as
                        ' they are. The rebuilt expiry is upper-cased before the lookup.
                        If (Len(stResult(2)) <> 4) Then
                            If (Len(stResult(2)) = 2) Then
                                Dim stYear As String
                                stYear = Mid(Year(Now), 1, 2)
                                stResult(2) = stYear & stResult(2)
                                lineString(2) = UCase(stResult(0) & "-" & stResult(1) & "-" & stResult(2))

                            End If

                        End If

                        nestMessage.OMaddData(63001, "ncx_fo")
                        Dim arr1() As DataRow = ncdexContractTable.Select("InstrumentName='" & Trim(lineString(0)) & " ' AND Symbol='" & Trim(lineString(1)) & "' AND ExpiryDate='" & Trim(lineString(2)) & "' AND StrikePrice ='" & Trim(QtyFreeze) & "' and OptionType='" & Trim(lineString(4)) & "'")
                        If arr1.Length > 0 Then
                            stToken = ncdexContractTable.Select("InstrumentName='" & Trim(lineString(0)) & " ' AND Symbol='" & Trim(lineString(1)) & "' AND ExpiryDate='" & Trim(lineString(2)) & "' AND StrikePrice ='" & Trim(QtyFreeze) & "' and OptionType='" & Trim(lineString(4)) & "'")(0).Item("Token").ToString
                            nestMessage.OMaddData(10100, Trim(stToken))                  'Symbol
                        End If
                    ElseIf (strExch = "MCX") Then
                        nestMessage.OMaddData(63001, "mcx_fo")
                        Dim arr1() As DataRow = mcxContractTable.Select("InstrumentName='" & Trim(lineString(0)) & " ' AND Symbol='" & Trim(lineString(1)) & "' AND ExpiryDate='" & Trim(lineString(2)) & "' AND StrikePrice ='" & Trim(QtyFreeze) & "' and OptionType='" & Trim(lineString(4)) & "'")
                        If arr1.Length > 0 Then
                            stToken = mcxContractTable.Select("InstrumentName='" & Trim(lineString(0)) & " ' AND Symbol='" & Trim(lineString(1)) & "' AND ExpiryDate='" & Trim(lineString(2)) & "' AND StrikePrice ='" & Trim(QtyFreeze) & "' and OptionType='" & Trim(lineString(4)) & "'")(0).Item("Token").ToString
                            nestMessage.OMaddData(10100, Trim(stToken))               'Symbol
                        End If
                    ElseIf (strExch = "CDS") Then
                        nestMessage.OMaddData(63001, "cde_fo")
                        ' CDS uses GetToken instead of a table filter; its result may hold several
                        ' comma-separated values, and only the first is used as the token.
                        stToken = GetToken("CDS", Trim(lineString(1)), "", Trim(lineString(0)), Trim(lineString(2)), QtyFreeze, Trim(lineString(4)), "", "", "", "", "")
                        If strExch = "CDS" Then
                            If stToken <> "" Then
                                Dim stResults() As String
                                stResults = Split(stToken, ",")

                                stToken = stResults(0)
                                nestMessage.OMaddData(10100, Trim(stToken))
                            End If
                        End If
                    End If

                    ' For all four derivative exchanges the MTM values sit in columns 5 to 7.
                    If UBound(lineString) >= 5 Then
                        nestMessage.OMaddData(64213, Trim(lineString(5)))                 'Open Position MTM
                    End If
                    If UBound(lineString) >= 6 Then
                        nestMessage.OMaddData(64212, Trim(lineString(6)))                  ' Close Position MTM
                    End If
                    If UBound(lineString) >= 7 Then
                        nestMessage.OMaddData(64295, Trim(lineString(7)))                  'Total Position MTM 
                    End If

                End If

                If stToken <> "" Then

                    ' The broker user, source user, timestamp and record position are added only
                    ' after the token check, so rejected lines never get them.
                    nestMessage.OMaddData(64056, UserIdBroker)
                    nestMessage.OMaddData(54247, Trim(SourceUserId))                  'Source User Id
                    nestMessage.OMaddData(50100, getDateBOE(Now))                         'Begin Origination Date Time
                    nestMessage.OMaddData(32760, CStr(intRecordCount) + "," + CStr(intTotalRecords))

                    Dim nestResponse As OMRequest = oNestNexusEngine.addRq(nestMessage, theCallBack, ClientState)
                    nestMessage = Nothing
                Else

                    nestMessage = Nothing
                    ' The original unsplit line is recorded with the reason so the user can see
                    ' which rows were skipped; processing continues with the next line.
                    theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the Contract file uploaded " & theFileUploadForm.lstValidationFine.Items(intRecordCount))
                End If

            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sends one remarks request per validated line, using the same request name as the NSE F&amp;O
    ''' limits upload. Columns 0 to 3 (client, exchange, segment, end date) must exist, and blank
    ''' values among columns 1 to 3 are left out rather than sent empty. Remarks 1 is optional, and
    ''' remarks 2 is read only when the line has exactly six fields.
    ''' </summary>
    Public Function ReqRMSRemarks()

        Try

            Dim theCallBack As New CRqCb()
            Dim nestRequest As OMRequest
            Dim ClientState As New Object()
            Dim lineString() As String
            Dim strMsg As String
            Dim intTotalRecords As Integer
            Dim intRecordCount As Integer
            Dim DblTotalRecords As Double
            intTotalRecords = theFileUploadForm.lstValidationFine.Items.Count
            DblTotalRecords = theFileUploadForm.lstValidationFine.Items.Count
            nestRequest = New OMRequest("om_rms_limits_fu")


            For intRecordCount = 0 To intTotalRecords - 1

                Dim nestMessage As OMNM = New OMNM(nestRequest.OMgetRqMsg())
                strMsg = theFileUploadForm.lstValidationFine.Items(intRecordCount)
                Call Progress_Bar(DblTotalRecords, (intRecordCount + 1))
                lineString = Split(strMsg, "|")

                If (theFileUploadForm.chkPostFixBroker.Checked) Then
                    ' Same broker-code postfix rule as the security limits upload.
                    nestMessage.OMaddData(54001, Trim(UCase(lineString(0))) & "-" & BrokerCode)       'Client Id        
                Else
                    nestMessage.OMaddData(54001, Trim(UCase(lineString(0))))       'Client Id       
                End If
                If Trim(lineString(1)) <> "" Then
                    nestMessage.OMaddData(10101, Trim(lineString(1)))                  'Exchange
                End If
                If Trim(lineString(2)) <> "" Then
                    nestMessage.OMaddData(63002, Trim(lineString(2)))                  'Market Segment
                End If
                If Trim(lineString(3)) <> "" Then
                    nestMessage.OMaddData(64030, Trim(lineString(3)))                  'End Date
                End If
                If UBound(lineString) >= 4 Then
                    If (Trim(lineString(4)) <> "") Then
                        nestMessage.OMaddData(64312, Trim(lineString(4)))                  'Remarks1
                    End If
                End If

                If UBound(lineString) = 5 Then
                    If (Trim(lineString(5)) <> "") Then
                        nestMessage.OMaddData(64313, Trim(lineString(5)))                  'Remarks2

                    End If
                End If
                'Status OK for the RMS Remarks confirm request
                nestMessage.OMaddData(64174, "OK")
                ' Unlike the other addRq uploads, no timestamp field 50100 is added here.
                nestMessage.OMaddData(54247, Trim(SourceUserId))                  'Source User Id
                nestMessage.OMaddData(32760, CStr(intRecordCount) + "," + CStr(intTotalRecords))

                Dim nestResponse As OMRequest = oNestNexusEngine.addRq(nestMessage, theCallBack, ClientState)
                nestMessage = Nothing

            Next

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sends RSS limits directly with sendMsg, without a request template, callback or
    ''' record-position field. Each line produces a set limits message keyed by column 0 under field
    ''' 31003 with seven numeric values, plus a set rules message when column 8 is not blank.
    ''' </summary>
    Public Function ReqRSSLimits()
        Try

            Dim intTotalRecords As Integer
            Dim intRecordCount As Integer
            Dim DblTotalRecords As Double
            Dim strMsg As String
            Dim lineString() As String


            intTotalRecords = theFileUploadForm.lstValidationFine.Items.Count
            DblTotalRecords = theFileUploadForm.lstValidationFine.Items.Count

            For intRecordCount = 0 To (intTotalRecords - 1)

                Dim nestMessage As OMNM = New OMNM()
                strMsg = theFileUploadForm.lstValidationFine.Items(intRecordCount)
                Call Progress_Bar(DblTotalRecords, (intRecordCount + 1))
                lineString = Split(strMsg, "|")

                nestMessage.OMaddData(31003, Trim(lineString(0)))
                ' Column 1 is read without a length check, so a line with no pipe raises an
                ' exception and ends the upload. Columns 1 to 7 are each added under field 63525
                ' in column order, and a missing or blank column is sent as 0; e.g. a line with
                ' only columns 0 to 3 sends its three values followed by four zeros.
                If Trim(lineString(1)) <> "" Then
                    ' Val keeps only the leading numeric part, so 12abc is sent as 12 and abc as
                    ' 0.
                    nestMessage.OMaddData(63525, Val(lineString(1)))
                Else
                    nestMessage.OMaddData(63525, 0)
                End If
                ' AndAlso skips reading the column when the line is too short, so the zero branch
                ' also covers missing columns.
                If UBound(lineString) >= 2 AndAlso Trim(lineString(2)) <> "" Then
                    nestMessage.OMaddData(63525, Val(lineString(2)))
                Else
                    nestMessage.OMaddData(63525, 0)
                End If
                If UBound(lineString) >= 3 AndAlso Trim(lineString(3)) <> "" Then
                    nestMessage.OMaddData(63525, Val(lineString(3)))
                Else
                    nestMessage.OMaddData(63525, 0)
                End If
                If UBound(lineString) >= 4 AndAlso Trim(lineString(4)) <> "" Then
                    nestMessage.OMaddData(63525, Val(lineString(4)))
                Else
                    nestMessage.OMaddData(63525, 0)
                End If
                If UBound(lineString) >= 5 AndAlso Trim(lineString(5)) <> "" Then
                    nestMessage.OMaddData(63525, Val(lineString(5)))
                Else
                    nestMessage.OMaddData(63525, 0)
                End If
                If UBound(lineString) >= 6 AndAlso Trim(lineString(6)) <> "" Then
                    nestMessage.OMaddData(63525, Val(lineString(6)))
                Else
                    nestMessage.OMaddData(63525, 0)
                End If
                If UBound(lineString) >= 7 AndAlso Trim(lineString(7)) <> "" Then
                    nestMessage.OMaddData(63525, Val(lineString(7)))
                Else
                    nestMessage.OMaddData(63525, 0)
                End If
                nestMessage.OMaddData(54211, "set limits")
                ' For each line the limits message is sent before its rules message.
                oNestNexusEngine.sendMsg(nestMessage)
                nestMessage = Nothing
                If UBound(lineString) >= 8 Then
                    If Trim(lineString(8)) <> "" Then
                        nestMessage = New OMNM()
                        nestMessage.OMaddData(31003, Trim(lineString(0)))
                        ' Rules come in comma-separated because a pipe would split the line; they
                        ' are converted back to pipes, e.g. r1,r2,r3 becomes r1|r2|r3, and sent as
                        ' one value.
                        lineString(8) = Replace(Trim(lineString(8)), ",", "|")
                        nestMessage.OMaddData(63525, Trim(lineString(8)))
                        nestMessage.OMaddData(54211, "set rules")
                        oNestNexusEngine.sendMsg(nestMessage)
                        nestMessage = Nothing

                    End If
                End If
            Next


        Catch ex As Exception
            ' A failure on any line ends the upload here; messages already passed to sendMsg for
            ' earlier lines stay sent.
            MsgBox(ex.Message)
        End Try
    End Function

End Module
