' Builds account add or modify requests and user-modify requests from pipe-delimited upload rows,
' and submits each one to oNestNexusEngine. Every function follows the same path. It creates an
' OMRequest by request name and wraps that request's message in an OMNM. It then appends tag and
' value pairs with OMaddData and hands the message, a response object and an empty context Object
' to addRq. Finally it drops its local reference. The values are positional, so a row's field
' index decides its tag. The functions also share module-level values: UserIdBroker, BrokerCode,
' SourceUserId, Str_UserType and theFileUploadForm's chkPostFixBroker checkbox. None of them
' returns a value: each is a Function without a return type and without a Return, so it yields
' Nothing.
Option Strict Off
Option Explicit On

Imports com.prideren.omne.om
Imports com.prideren.omne.ose
Imports nest_file_uploader.nsNest_Net.modCallBack
Imports nest_file_uploader.nsNest_Net.modEventLogger
Imports nest_file_uploader.modGeneral
Imports nest_file_uploader.frmNestFileUploader
Imports nest_file_uploader.nsNest_Net.modOrderBook
Imports system.Runtime.InteropServices
Imports system.IO
Imports system.Collections
Imports system.Diagnostics
Imports system.Data.SqlClient
Imports system.Threading
Imports System.Object


Partial Module modRequest
#Region "ReqAddInvestmentClient"
    ''' <summary>
    ''' Fills every positional field from 0 to 26 unconditionally, so blank values are still sent as
    ''' empty strings. The Auto variant below skips blank and absent columns instead.
    ''' </summary>
    Public Function ReqAddInvestorClient(ByVal strAdd As String)
        Dim Str_Request As String
        Dim FieldToShow As String
        Dim CrqCbOB As New CRqCb
        Dim omnecontext1 As New Object
        Dim arr_mRqMsg() As String
        Dim i As Integer
        Dim intIndex As Integer
        Dim FieldDetail As String

        ' Any strAdd other than "Add" or "Modify" leaves Str_Request unassigned before it reaches
        ' the OMRequest constructor.
        If strAdd = "Add" Then
            Str_Request = "om_add_account_fu"
        ElseIf strAdd = "Modify" Then
            Str_Request = "om_modify_account_fu"
        End If

        Dim oOMRequest As New com.prideren.omne.om.OMRequest(Str_Request)
        ' Each OMaddData call appends one tag and value pair to this message. Nothing is sent
        ' until addRq runs at the end.
        Dim oOMNM As New com.prideren.omne.om.OMNM(oOMRequest.OMgetRqMsg)
        ' Indexes are read without a length check, so the split must yield at least 27 items
        ' (UBound 26), or an index past the end throws.
        arr_mRqMsg = Split(FieldDetail, "|")
        oOMNM.OMaddData(54001, Trim(UCase(arr_mRqMsg(0))))
        oOMNM.OMaddData(54002, arr_mRqMsg(1))
        oOMNM.OMaddData(31003, arr_mRqMsg(2))
        oOMNM.OMaddData(64053, UCase(arr_mRqMsg(3)))
        oOMNM.OMaddData(30004, arr_mRqMsg(4))
        oOMNM.OMaddData(63211, arr_mRqMsg(5))
        oOMNM.OMaddData(50110, arr_mRqMsg(6))
        oOMNM.OMaddData(10046, arr_mRqMsg(7))

        oOMNM.OMaddData(64950, arr_mRqMsg(8))
        oOMNM.OMaddData(64952, arr_mRqMsg(9))
        oOMNM.OMaddData(44516, arr_mRqMsg(10))
        ' Field 11 is still expected on Modify but is ignored there, so the positions of all later
        ' fields stay the same in both modes.
        If strAdd = "Add" Then
            oOMNM.OMaddData(64052, arr_mRqMsg(11))
        End If
        oOMNM.OMaddData(64921, arr_mRqMsg(12))
        oOMNM.OMaddData(64922, arr_mRqMsg(13))
        oOMNM.OMaddData(64966, arr_mRqMsg(14))
        oOMNM.OMaddData(54376, arr_mRqMsg(15))
        oOMNM.OMaddData(64916, arr_mRqMsg(16))
        ' Short codes become full category text for tag 12007. An unrecognised or empty code adds
        ' no 12007 entry at all.
        Select Case arr_mRqMsg(17)
            Case "NRI"
                oOMNM.OMaddData(12007, "NRI")
            Case "NI"
                oOMNM.OMaddData(12007, "Non-Institutional")
            Case "I"
                oOMNM.OMaddData(12007, "Institutionals")
            Case "FN"
                oOMNM.OMaddData(12007, "Foreign Nationals")
        End Select
        oOMNM.OMaddData(64953, arr_mRqMsg(18))
        oOMNM.OMaddData(64955, arr_mRqMsg(19))
        oOMNM.OMaddData(64911, arr_mRqMsg(20))
        oOMNM.OMaddData(64954, arr_mRqMsg(21))
        ' Field 22 is mapped the same way to the status text for tag 54003. Any other code leaves
        ' 54003 out.
        Select Case arr_mRqMsg(22)
            Case "A"
                oOMNM.OMaddData(54003, "Activated")
            Case "D"
                oOMNM.OMaddData(54003, "Deactivated")
            Case "S"
                oOMNM.OMaddData(54003, "Suspended")
            Case "Q"
                oOMNM.OMaddData(54003, "Square-Off")
        End Select
        oOMNM.OMaddData(13034, arr_mRqMsg(23))
        oOMNM.OMaddData(64060, arr_mRqMsg(24))
        oOMNM.OMaddData(12014, arr_mRqMsg(25))
        ' The input is split on "|", so a field-26 value that itself held one "|" arrives as two
        ' items. When UBound is exactly 27, the two are rejoined: items "X" and "Y" become "X|Y"
        ' for tag 63212. With 29 or more items, only item 26 is sent.
        If UBound(arr_mRqMsg) = 27 Then
            oOMNM.OMaddData(63212, arr_mRqMsg(26) & "|" & arr_mRqMsg(27))
        Else
            oOMNM.OMaddData(63212, arr_mRqMsg(26))
        End If
        ' Here tag 64056 always takes UserIdBroker, and the input can't override it.
        oOMNM.OMaddData(64056, UserIdBroker)
        ' The returned request is kept only in this local variable, and the function ends right
        ' after.
        Dim objRq As com.prideren.omne.om.OMRequest = oNestNexusEngine.addRq(oOMNM, CrqCbOB, omnecontext1)
        oOMNM = Nothing
    End Function
#End Region

#Region "ReqAutoAddInvestorClient"
    ''' <summary>
    ''' Per-row variant of the above. A column is sent only when the row reaches it (checked with
    ''' UBound) and its trimmed text is nonblank. A short row or an empty cell therefore leaves that
    ''' tag out instead of sending an empty value. strRowCount is used only in tag 32760.
    ''' </summary>
    Public Function ReqAutoAddInvestorClient(ByVal strAdd As String, ByVal strrow As String, Optional ByVal strRowCount As String = "")
        Dim Str_Request As String
        Dim FieldToShow As String
        Dim CrqCbOB As New CRqCbAuto
        Dim omnecontext1 As New Object
        Dim arr_mRqMsg() As String
        Dim i As Integer
        Dim intIndex As Integer
        Dim FieldDetail As String
        If strAdd = "Add" Then
            Str_Request = "om_add_account_fu"
        ElseIf strAdd = "Modify" Then
            Str_Request = "om_modify_account_fu"
        End If
        Dim oOMRequest As New com.prideren.omne.om.OMRequest(Str_Request)
        FieldDetail = ""
        Dim oOMNM As New com.prideren.omne.om.OMNM(oOMRequest.OMgetRqMsg)
        Dim Arr_Group As String
        Dim strGroup As String
        Dim strExchange As String
        Dim arr_strrow() As String, j As Integer, arr_strMarketSeg() As String
        Dim StrXchg As String
        Dim strMessage As String
        Dim arr_strIsAdvice() As String
        ' Columns 0 to 5 are read without a length check: Add reads all six, and Modify reads 0,
        ' 1, 2, 4 and 5. A row therefore needs at least six fields.
        arr_strrow = Split(strrow, "|")

        If Trim(arr_strrow(1)) <> "" Then
            oOMNM.OMaddData(54002, arr_strrow(1))
        End If
        ' On Add, column 0 is trimmed and uppercased and tag 64053 is uppercased. Neither gets the
        ' broker suffix, even when chkPostFixBroker is checked.
        If strAdd = "Add" Then
            oOMNM.OMaddData(54001, Trim(UCase(arr_strrow(0))))
            If Trim(arr_strrow(2)) <> "" Then
                oOMNM.OMaddData(31003, arr_strrow(2))
            End If
            oOMNM.OMaddData(64053, UCase(arr_strrow(3)))
        End If
        If strAdd = "Add" Then
            ' Add always sends column 4 and sets flag 63201 to "Y", even if column 4 is blank.
            ' Modify, below, sends both only when column 4 has text.
            oOMNM.OMaddData(30004, arr_strrow(4))
            oOMNM.OMaddData(63201, "Y")
            If Trim(arr_strrow(5)) <> "" Then
                oOMNM.OMaddData(63211, arr_strrow(5))
                oOMNM.OMaddData(63202, "Y")
            End If
            ' A "Y" in column 41 sets flag 63202 even without a column-5 value. The blank test on
            ' column 5 keeps 63202 from being added twice when column 5 already set it.
            If UBound(arr_strrow) >= 41 Then
                If Trim(arr_strrow(41)) = "Y" Then
                    If Trim(arr_strrow(5)) = "" Then
                        oOMNM.OMaddData(63202, "Y")
                    End If
                End If
            End If
        ElseIf strAdd = "Modify" Then
            ' With the checkbox checked, Modify appends "-" and BrokerCode to columns 0 and 2. For
            ' example, "ab1" with BrokerCode "B7" gives "AB1-B7" for 54001. Both tags are sent
            ' even when blank, so a blank column 2 becomes just "-B7".
            If theFileUploadForm.chkPostFixBroker.Checked Then
                oOMNM.OMaddData(54001, Trim(UCase(arr_strrow(0))) & "-" & BrokerCode)
                oOMNM.OMaddData(31003, Trim(arr_strrow(2)) & "-" & BrokerCode)
            Else
                oOMNM.OMaddData(54001, Trim(UCase(arr_strrow(0))))
                oOMNM.OMaddData(31003, Trim(arr_strrow(2)))
            End If
            If Trim(arr_strrow(4)) <> "" Then
                oOMNM.OMaddData(30004, arr_strrow(4))
                oOMNM.OMaddData(63201, "Y")
            Else
                ' On Modify, a "Y" in column 40 sets 63201 without sending tag 30004. The length
                ' check is there because many rows stop before column 40.
                If UBound(arr_strrow) >= 40 Then
                    If Trim(arr_strrow(40)) = "Y" Then
                        oOMNM.OMaddData(63201, "Y")
                    End If
                End If
            End If
            If Trim(arr_strrow(5)) <> "" Then
                oOMNM.OMaddData(63211, arr_strrow(5))
                oOMNM.OMaddData(63202, "Y")
            Else
                If UBound(arr_strrow) >= 41 Then
                    If Trim(arr_strrow(41)) = "Y" Then
                        oOMNM.OMaddData(63202, "Y")
                    End If
                End If
            End If
        End If

        ' From here on, each column is tested after trimming but sent untrimmed, exactly as it
        ' appears in the row.
        If UBound(arr_strrow) >= 6 Then
            If Trim(arr_strrow(6)) <> "" Then
                oOMNM.OMaddData(50110, arr_strrow(6))
            End If
        End If

        If UBound(arr_strrow) >= 7 Then
            If Trim(arr_strrow(7)) <> "" Then
                oOMNM.OMaddData(10046, arr_strrow(7))
            End If
        End If

        If UBound(arr_strrow) >= 8 Then
            If Trim(arr_strrow(8)) <> "" Then
                oOMNM.OMaddData(64950, arr_strrow(8))
            End If
        End If

        If UBound(arr_strrow) >= 9 Then
            If Trim(arr_strrow(9)) <> "" Then
                oOMNM.OMaddData(64952, arr_strrow(9))
            End If
        End If

        If UBound(arr_strrow) >= 10 Then
            If Trim(arr_strrow(10)) <> "" Then
                ' Column 10 goes to tag 50111 here, while ReqAddInvestorClient sends its field 10
                ' under 44516.
                oOMNM.OMaddData(50111, arr_strrow(10))
            End If
        End If
        ' As in ReqAddInvestorClient, tag 64052 from column 11 goes out only on Add.
        If UBound(arr_strrow) >= 11 And strAdd = "Add" Then
            If Trim(arr_strrow(11)) <> "" Then
                oOMNM.OMaddData(64052, arr_strrow(11))
            End If
        End If
        If UBound(arr_strrow) >= 12 Then
            If Trim(arr_strrow(12)) <> "" Then
                oOMNM.OMaddData(64921, arr_strrow(12))

            End If
        End If
        If UBound(arr_strrow) >= 13 Then
            If Trim(arr_strrow(13)) <> "" Then
                oOMNM.OMaddData(64922, arr_strrow(13))
            End If
        End If

        If UBound(arr_strrow) >= 14 Then
            If Trim(arr_strrow(14)) <> "" Then
                oOMNM.OMaddData(64966, arr_strrow(14))
            End If
        End If
        If UBound(arr_strrow) >= 15 Then
            If Trim(arr_strrow(15)) <> "" Then
                oOMNM.OMaddData(54376, arr_strrow(15))
            End If
        End If
        If UBound(arr_strrow) >= 16 Then
            If Trim(arr_strrow(16)) <> "" Then
                oOMNM.OMaddData(64916, arr_strrow(16))
            End If
        End If
        If UBound(arr_strrow) >= 17 Then
            If Trim(arr_strrow(17)) <> "" Then
                ' A nonblank code that matches no Case adds no 12007 entry.
                Select Case arr_strrow(17)
                    Case "NRI"
                        oOMNM.OMaddData(12007, "NRI")
                    Case "NI"
                        oOMNM.OMaddData(12007, "Non-Institutional")
                    Case "I"
                        oOMNM.OMaddData(12007, "Institutionals")
                    Case "FN"
                        oOMNM.OMaddData(12007, "Foreign Nationals")
                End Select
            End If
        End If

        If UBound(arr_strrow) >= 18 Then
            If Trim(arr_strrow(18)) <> "" Then
                oOMNM.OMaddData(64953, arr_strrow(18))
            End If
        End If
        If UBound(arr_strrow) >= 19 Then
            If Trim(arr_strrow(19)) <> "" Then
                oOMNM.OMaddData(64955, arr_strrow(19))
            End If
        End If
        If UBound(arr_strrow) >= 20 Then
            If Trim(arr_strrow(20)) <> "" Then
                oOMNM.OMaddData(64911, arr_strrow(20))
            End If
        End If
        If UBound(arr_strrow) >= 21 Then
            If Trim(arr_strrow(21)) <> "" Then
                oOMNM.OMaddData(64954, arr_strrow(21))
            End If
        End If
        If UBound(arr_strrow) >= 22 Then
            If Trim(arr_strrow(22)) <> "" Then
                Select Case arr_strrow(22)
                    Case "A"
                        oOMNM.OMaddData(54003, "Activated")
                    Case "D"
                        oOMNM.OMaddData(54003, "Deactivated")
                    Case "S"
                        oOMNM.OMaddData(54003, "Suspended")
                    Case "Q"
                        oOMNM.OMaddData(54003, "Square-Off")
                End Select
            End If
        End If
        ' In both modes, columns 23 and 24 get "-" plus BrokerCode when the checkbox is checked,
        ' so "G1" becomes "G1-B7". Column 23 is trimmed before the suffix is added, but column 24
        ' is not.
        If UBound(arr_strrow) >= 23 Then
            If theFileUploadForm.chkPostFixBroker.Checked Then
                If Trim(arr_strrow(23)) <> "" Then
                    oOMNM.OMaddData(13034, (Trim(arr_strrow(23))) & "-" & BrokerCode)
                End If
            Else
                If Trim(arr_strrow(23)) <> "" Then
                    oOMNM.OMaddData(13034, arr_strrow(23))
                End If
            End If
        End If

        If UBound(arr_strrow) >= 24 Then
            If theFileUploadForm.chkPostFixBroker.Checked Then
                If Trim(arr_strrow(24)) <> "" Then
                    oOMNM.OMaddData(64060, arr_strrow(24) & "-" & BrokerCode)
                End If
            Else
                If Trim(arr_strrow(24)) <> "" Then
                    oOMNM.OMaddData(64060, arr_strrow(24))
                End If
            End If
        End If

        If UBound(arr_strrow) >= 25 Then
            If Trim(arr_strrow(25)) <> "" Then
                oOMNM.OMaddData(12014, arr_strrow(25))
            End If
        End If

        If UBound(arr_strrow) >= 27 Then
            If Trim(arr_strrow(27)) <> "" Then
                oOMNM.OMaddData(63248, arr_strrow(27))
            End If
        End If
        If UBound(arr_strrow) >= 28 Then
            If Trim(arr_strrow(28)) <> "" Then
                oOMNM.OMaddData(63227, arr_strrow(28))
            End If
        End If


        If UBound(arr_strrow) >= 29 Then
            If Trim(arr_strrow(29)) <> "" Then
                oOMNM.OMaddData(64968, arr_strrow(29))
            End If
        End If
        If UBound(arr_strrow) >= 30 Then
            If Trim(arr_strrow(30)) <> "" Then
                oOMNM.OMaddData(64967, arr_strrow(30))
            End If
        End If
        ' Owner tag 64056 goes out only on Add. A SUPER_ADMIN may name the owner in column 32;
        ' every other case, including a row that stops before column 32, uses UserIdBroker. Modify
        ' sends no 64056.
        If strAdd = "Add" And UBound(arr_strrow) >= 32 Then
            If Str_UserType = "SUPER_ADMIN" And Trim(arr_strrow(32)) <> "" Then
                oOMNM.OMaddData(64056, Trim(arr_strrow(32)))
            Else
                oOMNM.OMaddData(64056, UserIdBroker)
            End If
        ElseIf strAdd = "Add" Then
            oOMNM.OMaddData(64056, UserIdBroker)
        End If


        ' Each comma-separated product type in column 33 becomes its own 64030 entry, and blank
        ' items are skipped. MIS and CNC defaults go out on Add when column 33 is blank or the
        ' row stops before it.
        If UBound(arr_strrow) >= 33 Then
            ' The row itself is split on "|", so several product types share one cell separated by
            ' commas.
            arr_strMarketSeg = Split(arr_strrow(33), ",")
            If Trim(arr_strrow(33)) <> "" Then
                For j = 0 To (UBound(arr_strMarketSeg))
                    If Trim(arr_strMarketSeg(j)) <> "" Then
                        oOMNM.OMaddData(64030, arr_strMarketSeg(j))
                    End If
                Next
            Else
                If strAdd = "Add" Then
                    oOMNM.OMaddData(64030, "MIS")
                    oOMNM.OMaddData(64030, "CNC")
                End If
            End If
        Else
            If strAdd = "Add" Then
                oOMNM.OMaddData(64030, "MIS")
                oOMNM.OMaddData(64030, "CNC")
            End If
        End If


        ' Columns 34 to 39, 42 and 43 are tested without trimming. A cell holding only spaces
        ' passes the test and is then sent as an empty string after Trim.
        If UBound(arr_strrow) >= 34 Then
            If arr_strrow(34) <> "" Then
                oOMNM.OMaddData(64958, Trim(arr_strrow(34)))
            End If
        End If

        If UBound(arr_strrow) >= 35 Then
            If arr_strrow(35) <> "" Then
                oOMNM.OMaddData(64956, Trim(arr_strrow(35)))
            End If
        End If

        If UBound(arr_strrow) >= 36 Then
            If arr_strrow(36) <> "" Then
                oOMNM.OMaddData(64959, Trim(arr_strrow(36)))
            End If
        End If
        If UBound(arr_strrow) >= 37 Then
            If arr_strrow(37) <> "" Then
                oOMNM.OMaddData(64963, Trim(arr_strrow(37)))
            End If
        End If
        If UBound(arr_strrow) >= 38 Then
            If arr_strrow(38) <> "" Then
                oOMNM.OMaddData(64961, Trim(arr_strrow(38)))
            End If
        End If
        If UBound(arr_strrow) >= 39 Then
            If arr_strrow(39) <> "" Then
                oOMNM.OMaddData(64964, Trim(arr_strrow(39)))
            End If
        End If
        If UBound(arr_strrow) >= 42 Then
            If arr_strrow(42) <> "" Then
                oOMNM.OMaddData(64915, Trim(arr_strrow(42)))
            End If
        End If
        If UBound(arr_strrow) >= 43 Then
            If arr_strrow(43) <> "" Then
                oOMNM.OMaddData(64935, Trim(arr_strrow(43)))
            End If
        End If
        Dim strAlertID As String
        Dim strAlertEvent As String
        Dim strAlertType As String
        If UBound(arr_strrow) >= 47 Then
            If Trim(arr_strrow(47)) <> "" Then
                ' Alert IDs are written with commas because "|" already separates columns. Here
                ' they are turned back into "|", so "11,12" is sent as "11|12" under 42001.
                strAlertID = Replace(arr_strrow(47), ",", "|")
                oOMNM.OMaddData(42001, Trim(strAlertID))
            End If
        End If
        If UBound(arr_strrow) >= 48 Then
            If Trim(arr_strrow(48)) <> "" Then
                strAlertEvent = Trim(arr_strrow(48))
                oOMNM.OMaddData(42002, Trim(strAlertEvent))
            End If
        End If
        If UBound(arr_strrow) >= 49 Then
            If Trim(arr_strrow(49)) <> "" Then
                ' Only the exact spellings "sms,mail" and "mail,sms" are rewritten to "mail|sms".
                ' Any other list, or these spellings with spaces, passes through unchanged.
                If arr_strrow(49) = "sms,mail" Or arr_strrow(49) = "mail,sms" Then
                    arr_strrow(49) = "mail|sms"
                End If
                strAlertType = Trim(arr_strrow(49))
                oOMNM.OMaddData(42003, Trim(strAlertType))
            End If
        End If
        If UBound(arr_strrow) >= 50 Then
            If Trim(arr_strrow(50)) <> "" Then
                oOMNM.OMaddData(64807, Trim(arr_strrow(50)))
            End If
        End If
        ' Tags 54247 and 32760 are added to every message from this function in both modes. 32760
        ' carries "InvestorClient," plus the row count: "InvestorClient,12" for "12", or
        ' "InvestorClient," when strRowCount is omitted.
        oOMNM.OMaddData(54247, Trim(SourceUserId))
        oOMNM.OMaddData(32760, "InvestorClient," & strRowCount)
        ' Submits with a CRqCbAuto instance, whereas ReqAddInvestorClient passes a CRqCb.
        Dim objRq As com.prideren.omne.om.OMRequest = oNestNexusEngine.addRq(oOMNM, CrqCbOB, omnecontext1)
        oOMNM = Nothing
    End Function
#End Region

#Region "ReqInvDealerSegment"
    ''' <summary>
    ''' Sends one om_modify_user_fu message for a pipe-delimited row, and an empty row sends
    ''' nothing. Columns 0 and 2 to 6 are read without a length check, so a non-empty row needs at
    ''' least seven fields. Column 1 is not read.
    ''' </summary>
    Public Function ReqInvDealerSegment(ByVal strrow As String, Optional ByVal strRowCount As String = "")
        Dim CrqCbOB As New CRqCbAuto
        Dim omnecontext1 As New Object
        Dim Str_Request As String
        Dim strMarketseg As String, i As Long, intIndex As Integer, Group As String
        Dim Arr_Marketseg() As String
        Dim arr_strrow() As String, j As Integer
        Dim strMessage As String
        Dim strgroup As String
        Dim strExchange As String
        Str_Request = "om_modify_user_fu"
        Dim oOMRequest As New com.prideren.omne.om.OMRequest(Str_Request)
        i = theFileUploadForm.lstValidationFine.Items.Count()
        If strrow <> "" Then
            Dim oOMNM As New com.prideren.omne.om.OMNM(oOMRequest.OMgetRqMsg)
            arr_strrow = Split(strrow, "|")
            oOMNM.OMaddData(54247, Trim(SourceUserId))

            oOMNM.OMaddData(31003, Trim(arr_strrow(0)))
            ' Column 2 is trimmed and passed through Segments, and the result goes to tag 63001.
            ' Columns 3 to 6 are sent as they are, untrimmed.
            strMarketseg = Segments(Trim(arr_strrow(2)))

            oOMNM.OMaddData(63001, strMarketseg) '(SETTING)
            oOMNM.OMaddData(64013, arr_strrow(3))
            oOMNM.OMaddData(64018, arr_strrow(4))
            oOMNM.OMaddData(64027, arr_strrow(5))
            oOMNM.OMaddData(63076, arr_strrow(6))
            ' Tags 64025 and 64019 always get the fixed values "OK" and "0". Tag 32760 is labelled
            ' "InvestorDealer," plus the row count.
            oOMNM.OMaddData(64025, "OK")
            oOMNM.OMaddData(64019, "0")
            oOMNM.OMaddData(32760, "InvestorDealer," & strRowCount)
            Dim objRq As com.prideren.omne.om.OMRequest = oNestNexusEngine.addRq(oOMNM, CrqCbOB, omnecontext1)
            oOMNM = Nothing
        End If
    End Function
#End Region

#Region "ReqSpeedInvDealerSegment1"
    ''' <summary>
    ''' Builds the same message as ReqInvDealerSegment, field for field. The only difference is that
    ''' a CRqCb instance is passed to addRq instead of a CRqCbAuto.
    ''' </summary>
    Public Function ReqSpeedInvDealerSegment1(ByVal strrow As String, Optional ByVal strRowCount As String = "")

        Dim CrqCbOB As New CRqCb
        Dim omnecontext1 As New Object
        Dim Str_Request As String
        Dim strMarketseg As String, i As Long, intIndex As Integer, Group As String
        Dim Arr_Marketseg() As String
        Dim arr_strrow() As String, j As Integer
        Dim strMessage As String
        Dim strgroup As String
        Dim strExchange As String

        Str_Request = "om_modify_user_fu"
        Dim oOMRequest As New com.prideren.omne.om.OMRequest(Str_Request)
        i = theFileUploadForm.lstValidationFine.Items.Count()
        If strrow <> "" Then
            Dim oOMNM As New com.prideren.omne.om.OMNM(oOMRequest.OMgetRqMsg)
            arr_strrow = Split(strrow, "|")
            oOMNM.OMaddData(54247, Trim(SourceUserId))

            oOMNM.OMaddData(31003, Trim(arr_strrow(0)))
            strMarketseg = Segments(Trim(arr_strrow(2)))

            oOMNM.OMaddData(63001, strMarketseg) '(SETTING)
            oOMNM.OMaddData(64013, arr_strrow(3))
            oOMNM.OMaddData(64018, arr_strrow(4))
            oOMNM.OMaddData(64027, arr_strrow(5))
            oOMNM.OMaddData(63076, arr_strrow(6))
            oOMNM.OMaddData(64025, "OK")
            oOMNM.OMaddData(64019, "0")
            oOMNM.OMaddData(32760, "InvestorDealer," & strRowCount)
            Dim objRq As com.prideren.omne.om.OMRequest = oNestNexusEngine.addRq(oOMNM, CrqCbOB, omnecontext1)
            oOMNM = Nothing
        End If


    End Function
#End Region

End Module
