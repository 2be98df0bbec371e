' Reads each row of File_To_DataTable, builds one limits request body per row and hands it to
' oNestNexusEngine.addRq, passing the same Response_count and oState objects on every call. The
' caller's strType picks which numbered field receives column 0. Non-blank columns are copied into
' fixed field numbers. When column 19 is blank, a token is looked up from columns 45 to 49 through
' GetToken or an in-memory contract table. File_To_DataTable, theFileUploadForm, BrokerCode,
' SourceUserId and the contract tables must be loaded before the call, since the routine only
' reads them. Rows marked "VALIDATE_ERROR", and rows whose complete contract details match
' nothing, are not sent.
#Region "Import namespaces"
Imports System.Net.NetworkInformation
Imports com.prideren.omne
Imports com.prideren.omne.om
Imports com.prideren.ose
Imports com.prideren.all.service
Imports com.prideren.rcm.service
Imports System.Net.Mail
Imports System.IO
Imports System.Data.OleDb
Imports Microsoft.Office.Interop
#End Region

Partial Module modRequest

#Region "Request To Override Risk Breach Positions Limits for RMS Admin UI "
    ''' <summary>
    ''' strType chooses the field for column 0. It must be exactly one of "AccountId", "UserId",
    ''' "ClientGroup", "BranchLevel" or "Broker" (case-sensitive). Any other value still sends every
    ''' row, but with no identity field in it.
    ''' </summary>
    Function ReqRMSLimits_Dataset(ByVal strType As String)
        ' Any exception, for example a non-numeric column 55 or a row with fewer than 56 columns,
        ' jumps to the Catch. That shows the message and stops the loop, so the rows after the
        ' failing one are not sent, while the requests already handed to the engine stay
        ' submitted.
        Try
            Dim Response_count As New CRqCb_Response_count
            Dim oState As New Object
            Dim iProgress_Value As Double
            Dim nTotalRows As Integer
            Dim iCount As Integer
            Dim nTotalRowsString As String
            Dim notificationemailstr As String
            Dim strTokendetails As String
            Dim strtokenarray() As String
            ' Reused across rows without being reset. A row in an FO-style branch whose column 46
            ' starts with neither "FUT" nor "OPT" keeps the strike value from an earlier row.
            Dim SegmentType As Long
            Dim ExpiryDate, ExpiryYear As String
            Dim drContracts As DataRow()
            ' nTotalRows drives the loop bound and the "index,total" field. nTotalRowsString
            ' starts at the same count and is lowered once for every row that is not sent.
            nTotalRows = File_To_DataTable.Rows.Count
            nTotalRowsString = File_To_DataTable.Rows.Count
            ' The progress call gets the row count plus one as its first argument and a 1-based
            ' position as its second. With 10 rows it receives 11 with positions 1 through 10, so
            ' the position never reaches the first value.
            iProgress_Value = nTotalRows + 1
            strRemarks = ""

            ' One OMRequest is created for the whole upload. Every row builds its own OMNM body
            ' from Request.OMgetRqMsg, so field values from one row do not carry into the next
            ' row's body.
            Dim Request As New OMRequest("om_rms_limits_fu")
            For iCount = 0 To nTotalRows - 1
                Progress_Bar(iProgress_Value, iCount + 1)
                ' Rows whose column 0 holds the "VALIDATE_ERROR" marker skip all request building,
                ' and only the remaining-row counter is lowered.
                If File_To_DataTable.Rows(iCount).Item(0) <> "VALIDATE_ERROR" Then

                    'mandatoy input parameter
                    Dim RqBd As New OMNM(Request.OMgetRqMsg)
                    ' In every identity branch, checking chkPostFixBroker appends "-" and
                    ' BrokerCode to the trimmed value. Account, branch and broker values are
                    ' upper-cased first, while user and client-group values keep their case; for
                    ' example, " ab12 " as an account becomes "AB12-" followed by the broker code.
                    If strType = "AccountId" Then

                        If (theFileUploadForm.chkPostFixBroker.Checked = True) Then
                            RqBd.OMaddData(54001, Trim(UCase(File_To_DataTable.Rows(iCount).Item(0))) & "-" & BrokerCode)

                        Else
                            RqBd.OMaddData(54001, Trim(UCase(File_To_DataTable.Rows(iCount).Item(0))))
                        End If

                    ElseIf strType = "UserId" Then

                        If (theFileUploadForm.chkPostFixBroker.Checked = True) Then
                            RqBd.OMaddData(31003, Trim(File_To_DataTable.Rows(iCount).Item(0)) & "-" & BrokerCode)

                        Else
                            RqBd.OMaddData(31003, Trim(File_To_DataTable.Rows(iCount).Item(0)))

                        End If

                    ElseIf strType = "ClientGroup" Then

                        If (theFileUploadForm.chkPostFixBroker.Checked = True) Then
                            RqBd.OMaddData(64052, Trim(File_To_DataTable.Rows(iCount).Item(0)) & "-" & BrokerCode)

                        Else
                            RqBd.OMaddData(64052, Trim(File_To_DataTable.Rows(iCount).Item(0)))

                        End If

                    ElseIf strType = "BranchLevel" Then

                        If (theFileUploadForm.chkPostFixBroker.Checked = True) Then
                            RqBd.OMaddData(64053, Trim(UCase(File_To_DataTable.Rows(iCount).Item(0))) & "-" & BrokerCode)

                        Else
                            RqBd.OMaddData(64053, Trim(UCase(File_To_DataTable.Rows(iCount).Item(0))))

                        End If
                    ElseIf strType = "Broker" Then

                        If (theFileUploadForm.chkPostFixBroker.Checked = True) Then
                            RqBd.OMaddData(64056, Trim(UCase(File_To_DataTable.Rows(iCount).Item(0))) & "-" & BrokerCode)

                        Else
                            RqBd.OMaddData(64056, Trim(UCase(File_To_DataTable.Rows(iCount).Item(0))))

                        End If
                    End If

                    'optional input parameter
                    If (Trim(File_To_DataTable.Rows(iCount).Item(1)) <> "") Then RqBd.OMaddData(10101, Trim(File_To_DataTable.Rows(iCount).Item(1)))
                    ' Columns 1 to 15 map one-to-one to fixed field numbers and are added only
                    ' when non-blank after Trim. A blank cell leaves the field out entirely rather
                    ' than sending an empty value.
                    If (Trim(File_To_DataTable.Rows(iCount).Item(2)) <> "") Then RqBd.OMaddData(63002, Trim(File_To_DataTable.Rows(iCount).Item(2)))
                    If (Trim(File_To_DataTable.Rows(iCount).Item(3)) <> "") Then RqBd.OMaddData(64030, Trim(File_To_DataTable.Rows(iCount).Item(3)))
                    If (Trim(File_To_DataTable.Rows(iCount).Item(4)) <> "") Then RqBd.OMaddData(64031, Trim(File_To_DataTable.Rows(iCount).Item(4)))
                    If (Trim(File_To_DataTable.Rows(iCount).Item(5)) <> "") Then RqBd.OMaddData(64033, Trim(File_To_DataTable.Rows(iCount).Item(5)))
                    If (Trim(File_To_DataTable.Rows(iCount).Item(6)) <> "") Then RqBd.OMaddData(64178, Trim(File_To_DataTable.Rows(iCount).Item(6)))
                    If (Trim(File_To_DataTable.Rows(iCount).Item(7)) <> "") Then RqBd.OMaddData(64177, Trim(File_To_DataTable.Rows(iCount).Item(7)))
                    If (Trim(File_To_DataTable.Rows(iCount).Item(8)) <> "") Then RqBd.OMaddData(64035, Trim(File_To_DataTable.Rows(iCount).Item(8)))
                    If (Trim(File_To_DataTable.Rows(iCount).Item(9)) <> "") Then RqBd.OMaddData(54019, Trim(File_To_DataTable.Rows(iCount).Item(9)))
                    If (Trim(File_To_DataTable.Rows(iCount).Item(10)) <> "") Then RqBd.OMaddData(64036, Trim(File_To_DataTable.Rows(iCount).Item(10)))
                    If (Trim(File_To_DataTable.Rows(iCount).Item(11)) <> "") Then RqBd.OMaddData(64164, Trim(File_To_DataTable.Rows(iCount).Item(11)))
                    If (Trim(File_To_DataTable.Rows(iCount).Item(12)) <> "") Then RqBd.OMaddData(64211, Trim(File_To_DataTable.Rows(iCount).Item(12)))
                    If (Trim(File_To_DataTable.Rows(iCount).Item(13)) <> "") Then RqBd.OMaddData(64210, Trim(File_To_DataTable.Rows(iCount).Item(13)))
                    If (Trim(File_To_DataTable.Rows(iCount).Item(14)) <> "") Then RqBd.OMaddData(64158, Trim(File_To_DataTable.Rows(iCount).Item(14)))
                    If (Trim(File_To_DataTable.Rows(iCount).Item(15)) <> "") Then RqBd.OMaddData(64041, Trim(File_To_DataTable.Rows(iCount).Item(15)))
                    ' Column 16 follows the same broker-suffix rule as the identity column but
                    ' keeps its case.
                    If (Trim(File_To_DataTable.Rows(iCount).Item(16)) <> "") Then

                        If (theFileUploadForm.chkPostFixBroker.Checked = True) Then
                            RqBd.OMaddData(13034, Trim(File_To_DataTable.Rows(iCount).Item(16)) & "-" & BrokerCode)

                        Else
                            RqBd.OMaddData(13034, Trim(File_To_DataTable.Rows(iCount).Item(16)))

                        End If
                    End If

                    ' Column 17 is always sent. A non-blank value is lower-cased, so "YES" becomes
                    ' "yes", and a blank cell defaults to "no".
                    If (Trim(File_To_DataTable.Rows(iCount).Item(17)) <> "") Then
                        RqBd.OMaddData(64037, Trim(LCase(File_To_DataTable.Rows(iCount).Item(17))))
                    Else
                        RqBd.OMaddData(64037, "no")

                    End If

                    If (Trim(File_To_DataTable.Rows(iCount).Item(18)) <> "") Then RqBd.OMaddData(64326, Trim(File_To_DataTable.Rows(iCount).Item(18)))
                    ' Column 19 and the token lookup below both write field 10100. The lookup runs
                    ' only when column 19 is blank, so the field is added at most once per row.
                    If (Trim(File_To_DataTable.Rows(iCount).Item(19)) <> "") Then RqBd.OMaddData(10100, Trim(File_To_DataTable.Rows(iCount).Item(19)))
                    If (Trim(File_To_DataTable.Rows(iCount).Item(20)) <> "") Then RqBd.OMaddData(64286, Trim(File_To_DataTable.Rows(iCount).Item(20)))
                    If (Trim(File_To_DataTable.Rows(iCount).Item(21)) <> "") Then RqBd.OMaddData(64422, Trim(File_To_DataTable.Rows(iCount).Item(21)))
                    If (Trim(File_To_DataTable.Rows(iCount).Item(22)) <> "") Then RqBd.OMaddData(64424, Trim(File_To_DataTable.Rows(iCount).Item(22)))
                    If (Trim(File_To_DataTable.Rows(iCount).Item(23)) <> "") Then RqBd.OMaddData(64423, Trim(File_To_DataTable.Rows(iCount).Item(23)))
                    If (Trim(File_To_DataTable.Rows(iCount).Item(24)) <> "") Then RqBd.OMaddData(64425, Trim(File_To_DataTable.Rows(iCount).Item(24)))
                    If (Trim(File_To_DataTable.Rows(iCount).Item(25)) <> "") Then RqBd.OMaddData(64302, Trim(File_To_DataTable.Rows(iCount).Item(25)))
                    If (Trim(File_To_DataTable.Rows(iCount).Item(26)) <> "") Then RqBd.OMaddData(64065, Trim(File_To_DataTable.Rows(iCount).Item(26)))
                    If (Trim(File_To_DataTable.Rows(iCount).Item(27)) <> "") Then RqBd.OMaddData(64464, Trim(File_To_DataTable.Rows(iCount).Item(27)))
                    If (Trim(File_To_DataTable.Rows(iCount).Item(28)) <> "") Then RqBd.OMaddData(64465, Trim(File_To_DataTable.Rows(iCount).Item(28)))
                    If (Trim(File_To_DataTable.Rows(iCount).Item(29)) <> "") Then RqBd.OMaddData(64466, Trim(File_To_DataTable.Rows(iCount).Item(29)))
                    If (Trim(File_To_DataTable.Rows(iCount).Item(30)) <> "") Then RqBd.OMaddData(64467, Trim(File_To_DataTable.Rows(iCount).Item(30)))
                    If (Trim(File_To_DataTable.Rows(iCount).Item(31)) <> "") Then RqBd.OMaddData(64468, Trim(File_To_DataTable.Rows(iCount).Item(31)))
                    If (Trim(File_To_DataTable.Rows(iCount).Item(32)) <> "") Then RqBd.OMaddData(64469, Trim(File_To_DataTable.Rows(iCount).Item(32)))
                    If (Trim(File_To_DataTable.Rows(iCount).Item(33)) <> "") Then RqBd.OMaddData(64470, Trim(File_To_DataTable.Rows(iCount).Item(33)))
                    If (Trim(File_To_DataTable.Rows(iCount).Item(34)) <> "") Then RqBd.OMaddData(41046, Trim(File_To_DataTable.Rows(iCount).Item(34)))
                    If (Trim(File_To_DataTable.Rows(iCount).Item(35)) <> "") Then RqBd.OMaddData(41047, Trim(File_To_DataTable.Rows(iCount).Item(35)))
                    If (Trim(File_To_DataTable.Rows(iCount).Item(36)) <> "") Then RqBd.OMaddData(41000, Trim(File_To_DataTable.Rows(iCount).Item(36)))
                    If (Trim(File_To_DataTable.Rows(iCount).Item(37)) <> "") Then RqBd.OMaddData(41282, Trim(File_To_DataTable.Rows(iCount).Item(37)))
                    If (Trim(File_To_DataTable.Rows(iCount).Item(38)) <> "") Then RqBd.OMaddData(41234, Trim(File_To_DataTable.Rows(iCount).Item(38)))
                    If (Trim(File_To_DataTable.Rows(iCount).Item(39)) <> "") Then RqBd.OMaddData(41268, Trim(File_To_DataTable.Rows(iCount).Item(39)))
                    If (Trim(File_To_DataTable.Rows(iCount).Item(40)) <> "") Then RqBd.OMaddData(41269, Trim(File_To_DataTable.Rows(iCount).Item(40)))
                    If (Trim(File_To_DataTable.Rows(iCount).Item(41)) <> "") Then RqBd.OMaddData(41270, Trim(File_To_DataTable.Rows(iCount).Item(41)))
                    If (Trim(File_To_DataTable.Rows(iCount).Item(42)) <> "") Then RqBd.OMaddData(41271, Trim(File_To_DataTable.Rows(iCount).Item(42)))
                    If (Trim(File_To_DataTable.Rows(iCount).Item(43)) <> "") Then RqBd.OMaddData(41143, Trim(File_To_DataTable.Rows(iCount).Item(43)))
                    If (Trim(File_To_DataTable.Rows(iCount).Item(44)) <> "") Then RqBd.OMaddData(41144, Trim(File_To_DataTable.Rows(iCount).Item(44)))

                    ' Token resolution runs only when column 55 parses to 45 or more, column 19 is
                    ' empty and column 1 is non-empty. CDbl throws on a non-numeric column 55,
                    ' which ends the whole upload through the Catch.
                    If CDbl(Trim(File_To_DataTable.Rows(iCount).Item(55))) >= 45 Then
                        If Trim(File_To_DataTable.Rows(iCount).Item(19)) = "" AndAlso File_To_DataTable.Rows(iCount).Item(1) <> "" Then
                            ' Cleared per row, so a token found for an earlier row is never reused
                            ' when this row's branch finds nothing.
                            strTokendetails = ""
                            If File_To_DataTable.Rows(iCount).Item(1) = "NSE" And File_To_DataTable.Rows(iCount).Item(2) = "CASH" Then
                                If Trim(File_To_DataTable.Rows(iCount).Item(45)) <> "" AndAlso Trim(File_To_DataTable.Rows(iCount).Item(46)) <> "" Then
                                    ' The cash branch needs only columns 45 and 46, and passes
                                    ' empty or zero values for every other GetToken argument.
                                    strTokendetails = GetToken("NSE", Trim(File_To_DataTable.Rows(iCount).Item(45)), Trim(File_To_DataTable.Rows(iCount).Item(46)), "", "", 0, "", "", "", "", "", "")
                                End If
                            ElseIf File_To_DataTable.Rows(iCount).Item(1) = "NSE" And File_To_DataTable.Rows(iCount).Item(2) = "FO" Then
                                ' For futures the strike argument is -1. For options, column 48 is
                                ' scaled by 100, so a strike of 250.5 becomes 25050, which the
                                ' Long holds as a whole number.
                                If Mid(Trim(File_To_DataTable.Rows(iCount).Item(46)), 1, 3) = "FUT" Then
                                    SegmentType = -1
                                ElseIf Mid(Trim(File_To_DataTable.Rows(iCount).Item(46)), 1, 3) = "OPT" Then
                                    SegmentType = Val(Trim(File_To_DataTable.Rows(iCount).Item(48))) * 100
                                End If
                                If Trim(File_To_DataTable.Rows(iCount).Item(45)) <> "" AndAlso Trim(File_To_DataTable.Rows(iCount).Item(46)) <> "" AndAlso Trim(File_To_DataTable.Rows(iCount).Item(47)) <> "" AndAlso Trim(File_To_DataTable.Rows(iCount).Item(48)) <> "" AndAlso Trim(File_To_DataTable.Rows(iCount).Item(49)) <> "" Then
                                    ' The exchange code handed to GetToken differs from the column
                                    ' 1 value that selected this branch. Columns 46, 49, the
                                    ' scaled strike and 47 fill the instrument, expiry, strike and
                                    ' option-type slots.
                                    strTokendetails = GetToken("NFO", Trim(File_To_DataTable.Rows(iCount).Item(45)), "", Trim(File_To_DataTable.Rows(iCount).Item(46)), Trim(File_To_DataTable.Rows(iCount).Item(49)), SegmentType, Trim(File_To_DataTable.Rows(iCount).Item(47)), "", "", "", "", "")
                                End If
                            ElseIf File_To_DataTable.Rows(iCount).Item(1) = "NCX" Then
                                If Trim(File_To_DataTable.Rows(iCount).Item(45)) <> "" AndAlso Trim(File_To_DataTable.Rows(iCount).Item(46)) <> "" AndAlso Trim(File_To_DataTable.Rows(iCount).Item(47)) <> "" AndAlso Trim(File_To_DataTable.Rows(iCount).Item(48)) <> "" AndAlso Trim(File_To_DataTable.Rows(iCount).Item(49)) <> "" Then
                                    ' Column 48 goes through unscaled here. A comma-separated
                                    ' result is cut to its first element, so "123,ABC" yields
                                    ' "123".
                                    strTokendetails = GetToken("NCDEX", Trim(File_To_DataTable.Rows(iCount).Item(45)), "", Trim(File_To_DataTable.Rows(iCount).Item(46)), Trim(File_To_DataTable.Rows(iCount).Item(49)), Trim(File_To_DataTable.Rows(iCount).Item(48)), Trim(File_To_DataTable.Rows(iCount).Item(47)), "", "", "", "", "")
                                    If strTokendetails <> "" Then
                                        strtokenarray = Split(strTokendetails, ",")
                                        strTokendetails = strtokenarray(0)
                                    End If
                                End If
                            ElseIf File_To_DataTable.Rows(iCount).Item(1) = "MCX" Then
                                If Trim(File_To_DataTable.Rows(iCount).Item(45)) <> "" AndAlso Trim(File_To_DataTable.Rows(iCount).Item(46)) <> "" AndAlso Trim(File_To_DataTable.Rows(iCount).Item(47)) <> "" AndAlso Trim(File_To_DataTable.Rows(iCount).Item(48)) <> "" AndAlso Trim(File_To_DataTable.Rows(iCount).Item(49)) <> "" Then
                                    ' Column 49 is parsed as a date. Its month becomes an
                                    ' upper-case abbreviated name, and Mid from position 3 keeps
                                    ' the last two digits of a four-digit year. Both go to
                                    ' GetToken as separate arguments, and the expiry slot itself
                                    ' stays empty.
                                    ExpiryDate = UCase(MonthName(Month(CDate(Trim(File_To_DataTable.Rows(iCount).Item(49)))), True))
                                    ExpiryYear = Mid(Year(CDate(Trim(File_To_DataTable.Rows(iCount).Item(49)))), 3, 4)
                                    strTokendetails = GetToken("MCX", Trim(File_To_DataTable.Rows(iCount).Item(45)), "", Trim(File_To_DataTable.Rows(iCount).Item(46)), "", Trim(File_To_DataTable.Rows(iCount).Item(48)), Trim(File_To_DataTable.Rows(iCount).Item(47)), ExpiryDate, ExpiryYear, "", "", "")
                                    If strTokendetails <> "" Then
                                        strtokenarray = Split(strTokendetails, ",")
                                        strTokendetails = strtokenarray(0)
                                    End If
                                End If
                            ElseIf File_To_DataTable.Rows(iCount).Item(1) = "CDS" Then
                                If Trim(File_To_DataTable.Rows(iCount).Item(45)) <> "" AndAlso Trim(File_To_DataTable.Rows(iCount).Item(46)) <> "" AndAlso Trim(File_To_DataTable.Rows(iCount).Item(47)) <> "" AndAlso Trim(File_To_DataTable.Rows(iCount).Item(48)) <> "" AndAlso Trim(File_To_DataTable.Rows(iCount).Item(49)) <> "" Then
                                    If Mid(Trim(File_To_DataTable.Rows(iCount).Item(46)), 1, 3) = "FUT" Then
                                        SegmentType = -1
                                    ElseIf Mid(Trim(File_To_DataTable.Rows(iCount).Item(46)), 1, 3) = "OPT" Then
                                        ' This branch scales the option strike by 10,000,000, so
                                        ' 250 becomes 2,500,000,000. That value fits in the Long
                                        ' but would overflow an Integer. The same text form is
                                        ' then matched against the table's StrikePrice column.
                                        SegmentType = Val(File_To_DataTable.Rows(iCount).Item(48)) * 10000000
                                    End If

                                    ' The filter combines instrument, symbol, expiry, strike and
                                    ' option type. Only the Token of the first matching DataRow is
                                    ' used, and an empty result leaves strTokendetails blank.
                                    drContracts = CDContractTable.Select("InstrumentName='" & Trim(File_To_DataTable.Rows(iCount).Item(46)) & " ' AND Symbol='" & Trim(File_To_DataTable.Rows(iCount).Item(45)) & "' AND ExpiryDate='" & Trim(File_To_DataTable.Rows(iCount).Item(49)) & "' AND StrikePrice ='" & Val(SegmentType) & "' and OptionType='" & Trim(File_To_DataTable.Rows(iCount).Item(47)) & "'")
                                    If drContracts.Length > 0 Then
                                        strTokendetails = drContracts(0)("Token").ToString
                                    End If
                                End If
                            ElseIf File_To_DataTable.Rows(iCount).Item(1) = "MCXSX" And File_To_DataTable.Rows(iCount).Item(2) = "FO" Then
                                ' Unlike the other contract-table branches, this one does not
                                ' first check that columns 45 to 49 are filled. Any column 48
                                ' value that is neither blank nor numeric makes the multiplication
                                ' throw, and the Catch then ends the upload.
                                If Mid(Trim(File_To_DataTable.Rows(iCount).Item(46)), 1, 3) = "FUT" Then
                                    SegmentType = -1
                                Else
                                    ' Implicit string-to-number conversion: a column 48 value of
                                    ' "12.5" gives 1250.
                                    SegmentType = Trim(File_To_DataTable.Rows(iCount).Item(48)) * 100
                                End If
                                drContracts = ContractTableMCXFO.Select("InstrumentName='" & Trim(File_To_DataTable.Rows(iCount).Item(46)) & " ' AND Symbol='" & Trim(File_To_DataTable.Rows(iCount).Item(45)) & "' AND ExpiryDate='" & Trim(File_To_DataTable.Rows(iCount).Item(49)) & "' AND StrikePrice ='" & Val(SegmentType) & "' and OptionType='" & Trim(File_To_DataTable.Rows(iCount).Item(47)) & "'")
                                If drContracts.Length > 0 Then
                                    strTokendetails = drContracts(0)("Token").ToString
                                End If

                            ElseIf File_To_DataTable.Rows(iCount).Item(1) = "MCXSX" Then
                                If Trim(File_To_DataTable.Rows(iCount).Item(45)) <> "" AndAlso Trim(File_To_DataTable.Rows(iCount).Item(46)) <> "" AndAlso Trim(File_To_DataTable.Rows(iCount).Item(47)) <> "" AndAlso Trim(File_To_DataTable.Rows(iCount).Item(48)) <> "" AndAlso Trim(File_To_DataTable.Rows(iCount).Item(49)) <> "" Then
                                    If Mid(Trim(File_To_DataTable.Rows(iCount).Item(46)), 1, 3) = "FUT" Then
                                        SegmentType = -1
                                    ElseIf Mid(Trim(File_To_DataTable.Rows(iCount).Item(46)), 1, 3) = "OPT" Then
                                        SegmentType = Trim(File_To_DataTable.Rows(iCount).Item(48)) * 10000
                                    End If
                                    drContracts = mcxsxContractTable.Select("InstrumentName='" & Trim(File_To_DataTable.Rows(iCount).Item(46)) & " ' AND Symbol='" & Trim(File_To_DataTable.Rows(iCount).Item(45)) & "' AND ExpiryDate='" & Trim(File_To_DataTable.Rows(iCount).Item(49)) & "' AND StrikePrice ='" & Val(SegmentType) & "' and OptionType='" & Trim(File_To_DataTable.Rows(iCount).Item(47)) & "'")
                                    If drContracts.Length > 0 Then
                                        strTokendetails = drContracts(0)("Token").ToString
                                    End If
                                End If
                            ElseIf File_To_DataTable.Rows(iCount).Item(1) = "BSE" Then
                                ' Here column 45 itself is taken as the token, with no lookup.
                                strTokendetails = Trim(File_To_DataTable.Rows(iCount).Item(45))
                            End If
                            ' A resolved token fills field 10100, the slot column 19 would
                            ' otherwise have filled.
                            If strTokendetails <> "" Then
                                RqBd.OMaddData(10100, Trim(strTokendetails))
                            Else

                                ' When no token is found but all of columns 45 to 49 were filled,
                                ' the row is listed on the form with its column 55 value and is
                                ' not sent. If any of those columns is blank, the row is still
                                ' sent, just without a token.
                                If Trim(File_To_DataTable.Rows(iCount).Item(45)) <> "" AndAlso Trim(File_To_DataTable.Rows(iCount).Item(46)) <> "" AndAlso Trim(File_To_DataTable.Rows(iCount).Item(47)) <> "" AndAlso Trim(File_To_DataTable.Rows(iCount).Item(48)) <> "" AndAlso Trim(File_To_DataTable.Rows(iCount).Item(49)) <> "" Then
                                    theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the Contract file uploaded " & File_To_DataTable.Rows(iCount).Item(55))
                                    nTotalRowsString = CDbl(nTotalRowsString) - 1
                                    Continue For
                                End If

                            End If


                        End If
                    End If
                    ' Columns 50 to 53 are optional again and are added after token handling.
                    ' Columns 45 to 49 and 54 are never copied directly into fields, and column 55
                    ' serves only as the gate and the label in the mismatch message.
                    If (Trim(File_To_DataTable.Rows(iCount).Item(50)) <> "") Then RqBd.OMaddData(41235, Trim(File_To_DataTable.Rows(iCount).Item(50)))
                    If (Trim(File_To_DataTable.Rows(iCount).Item(51)) <> "") Then RqBd.OMaddData(41236, Trim(File_To_DataTable.Rows(iCount).Item(51)))
                    If (Trim(File_To_DataTable.Rows(iCount).Item(52)) <> "") Then RqBd.OMaddData(64312, Trim(File_To_DataTable.Rows(iCount).Item(52)))
                    If (Trim(File_To_DataTable.Rows(iCount).Item(53)) <> "") Then RqBd.OMaddData(64313, Trim(File_To_DataTable.Rows(iCount).Item(53)))

                    'mandatory input parameter
                    RqBd.OMaddData(54247, Trim(SourceUserId))
                    'To know the record line info and number of process 
                    RqBd.OMaddData(32760, (CStr(iCount)) & "," & (CStr(nTotalRows)))
                    'Hand over the request to the engine
                    Dim Rq As OMRequest = oNestNexusEngine.addRq(RqBd, Response_count, oState)
                    ' Drops this row's reference to the body. The next row declares and creates a
                    ' new OMNM in any case.
                    RqBd = Nothing
                Else
                    ' Skipped validation-error rows lower only nTotalRowsString. The loop bound
                    ' and the total sent in the "index,total" field are unchanged.
                    nTotalRowsString = CDbl(nTotalRowsString) - 1
                End If
            Next iCount


        Catch ex As Exception
            ' Shows only the exception text, with no row number. The user sees no indication of
            ' which rows were sent before the failure.
            MsgBox(ex.Message)
        End Try
    End Function
#End Region


End Module
