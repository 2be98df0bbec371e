' Turns uploaded holdings data into engine requests. Rows come from three sources:
' File_To_DataTable, the pipe-separated lines of lstValidationFine, or the ListView rows on
' thefrmNSDLCDSL. For each row, a fresh OMNM message is built from one OMRequest template, filled
' with numbered fields and queued through oNestNexusEngine.addRq with a callback object. The clear
' routines build a single message carrying only the broker and source user, except one that goes
' out directly through sendMsg. All routines read module-level state (UserIdBroker, SourceUserId,
' BrokerCode), and some also write om_count or strRemarks.
Option Strict Off
Option Explicit On

Imports System
Imports System.IO
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports Microsoft.Office
Imports excel = Microsoft.Office.Interop.Excel
Imports com.prideren.omne.om
Imports com.prideren.omne.ose
Imports com.prideren.omne
Imports System.IO.Stream
Imports System.Data.SqlClient
Imports Expander

Partial Module modRequest
    ''' <summary>
    ''' Queues one om_add_holdings_fu message per table row, skipping rows whose first column is
    ''' "VALIDATE_ERROR". icntr starts at the row count and drops by one per skipped row, so later
    ''' rows carry a smaller total in field 32760. For example, with 5 rows where row 1 is skipped,
    ''' row 0 is tagged "key,0,6" and row 2 is tagged "key,2,5".
    ''' </summary>
    Public Sub ReqDPIDISINHoldingUpdateQty()
        Try


            Dim CRqCbObject As New CRqCb_Response_count
            Dim oState As Object = New Object
            Dim responceCounts As Double

            Dim arrFields As String()

            Dim strRow As String

            Dim UPLOADCOUNTER As Integer, request_counter As Integer
            Dim BrokerIDS As String, tempSymbol As String
            Dim ColString As String
            Dim strBrokerIds As String
            Dim icntr As Integer
            Dim tempClntCode As String
            Dim DayResult As Double
            Dim DayFlag As Boolean
            Dim I As Integer
            Dim foundRows() As DataRow
            Dim foundRows1() As DataRow
            Dim tokens() As String


            Dim strHairouts As String
            ' UPLOADCOUNTER and responceCounts stay fixed at the row count to drive the progress
            ' bar, while icntr is the adjusted count.
            UPLOADCOUNTER = File_To_DataTable.Rows.Count
            icntr = File_To_DataTable.Rows.Count
            responceCounts = UPLOADCOUNTER
            ' The template is created once; each message is a new OMNM built from its OMgetRqMsg
            ' output.
            Dim request As OMRequest = New OMRequest("om_add_holdings_fu")
            For request_counter = 0 To UPLOADCOUNTER - 1
                Progress_Bar(responceCounts, request_counter + 1)

                If File_To_DataTable.Rows.Item(request_counter).Item(0) <> "VALIDATE_ERROR" Then

                    Dim oMsg As OMNM = New OMNM(request.OMgetRqMsg())
                    ' With the post-fix box checked, column 4 gets "-" and BrokerCode appended,
                    ' e.g. "A1" with BrokerCode "B" becomes "A1-B".
                    If theFileUploadForm.chkPostFixBroker.Checked Then
                        oMsg.OMaddData(54001, Trim(CStr(File_To_DataTable.Rows.Item(request_counter).Item(4))) & "-" & BrokerCode)
                    Else

                        oMsg.OMaddData(54001, Trim(CStr(File_To_DataTable.Rows.Item(request_counter).Item(4))))

                    End If

                    ' Columns 5, 6 and 7 each add a 63001/10100 pair (bse_cm, nse_cm, mcx_cm) only
                    ' when the cell is non-null and not blank after trimming. A message may
                    ' therefore carry zero to three pairs, always added in that order.
                    If Not (File_To_DataTable.Rows.Item(request_counter).Item(5) Is DBNull.Value) Then
                        If Not (Trim(CStr(File_To_DataTable.Rows.Item(request_counter).Item(5))) = "") Then
                            oMsg.OMaddData(63001, "bse_cm")
                            oMsg.OMaddData(10100, File_To_DataTable.Rows.Item(request_counter).Item(5))
                        End If

                    End If

                    If Not (File_To_DataTable.Rows.Item(request_counter).Item(6) Is DBNull.Value) Then
                        If Not (Trim(CStr(File_To_DataTable.Rows.Item(request_counter).Item(6))) = "") Then
                            oMsg.OMaddData(63001, "nse_cm")
                            oMsg.OMaddData(10100, File_To_DataTable.Rows.Item(request_counter).Item(6))
                        End If

                    End If
                    If Not (File_To_DataTable.Rows.Item(request_counter).Item(7) Is DBNull.Value) Then
                        If Not (Trim(CStr(File_To_DataTable.Rows.Item(request_counter).Item(7))) = "") Then
                            oMsg.OMaddData(63001, "mcx_cm")
                            oMsg.OMaddData(10100, File_To_DataTable.Rows.Item(request_counter).Item(7))
                        End If

                    End If

                    strHairouts = ""
                    ' The config value is read again for every row. When it is "Y" in any case, a
                    ' blank column 11 drops the row: om_count goes down, a failure naming column 1
                    ' is listed, and no message is queued. icntr is not reduced on this path.
                    fetche_config_value("DPIDHOLDINGHAIRCUT", strHairouts)
                    If UCase(strHairouts) = "Y" Then
                        If File_To_DataTable.Rows.Item(request_counter).Item(11) <> "" Then
                            oMsg.OMaddData(64172, File_To_DataTable.Rows.Item(request_counter).Item(11))
                        Else
                            om_count = om_count - 1
                            theFileUploadForm.lstUpdationFailure.Items.Add("Failed to fetch Haircut from Collateral Multiplier file " & File_To_DataTable.Rows.Item(request_counter).Item(1))
                            Continue For
                        End If
                    End If

                    ' Val turns non-numeric text into 0, and a blank column 3 is sent as an
                    ' explicit 0.
                    oMsg.OMaddData(64300, Val(File_To_DataTable.Rows.Item(request_counter).Item(2)))
                    If Not (Trim(CStr(File_To_DataTable.Rows.Item(request_counter).Item(3))) = "") Then
                        oMsg.OMaddData(64301, Val(File_To_DataTable.Rows.Item(request_counter).Item(3)))
                    Else
                        oMsg.OMaddData(64301, 0)
                    End If
                    oMsg.OMaddData(64170, 1)
                    oMsg.OMaddData(64171, 1)
                    ' Every message carries the same trimmed text box value, and fixed CNC/MIS
                    ' values follow.
                    oMsg.OMaddData(64922, Trim(theFileUploadForm.txtdptype.Text))
                    oMsg.OMaddData(64030, "CNC")
                    oMsg.OMaddData(64182, "MIS")
                    oMsg.OMaddData(64056, UserIdBroker)
                    oMsg.OMaddData(54247, Trim(SourceUserId))
                    ' Field 32760 holds the row's column 0 key, its zero-based index and the
                    ' current icntr plus one, joined by commas.
                    oMsg.OMaddData(32760, Trim(File_To_DataTable.Rows.Item(request_counter).Item(0)) & "," & request_counter & "," & icntr + 1)

                    ' The callback object and state are shared by every message this loop queues.
                    Dim omrequestResult As OMRequest = oNestNexusEngine.addRq(oMsg, CRqCbObject, oState)
                    oMsg = Nothing
                Else
                    icntr = icntr - 1

                End If
            Next request_counter

        Catch ex As Exception
            ' An exception ends the whole loop. Messages already queued stay queued, later rows
            ' are not sent, and only the message text is shown.
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Nest_File_Uploader")

        End Try
    End Sub

#Region "Clear Hold Update Qty"
    ''' <summary>
    ''' Sends one message whose field 0 is the text "clear_holdings_update_qty". It goes directly
    ''' through sendMsg instead of addRq, so no callback is registered for it.
    ''' </summary>
    Public Sub ReqClearHoldingsUpdateQty()


        Dim CRqCbObject As New CRqCb
        Dim oState As Object = New Object
        Dim om_msg As OMNM = New OMNM
        om_msg.OMaddData(0, Trim("clear_holdings_update_qty"))
        oNestNexusEngine.sendMsg(om_msg)
        om_msg = Nothing

    End Sub
#End Region

#Region "Clear Hold"
    ''' <summary>
    ''' Queues a single om_clear_holdings_fu message with only the broker user and source user,
    ''' using a callback type for requests needing no response.
    ''' </summary>
    Public Sub ReqClearHoldings()
        Dim CRqCbObject As New CRqCbNoResponseNeeded
        Dim oState As Object = New Object
        Dim responceCounts As Double = theFileUploadForm.lstValidationFine.Items.Count


        ' strRemarks is emptied before the clear request is queued.
        strRemarks = "" 'Refreshing the response message string.
        Dim arrFields As String()
        Dim strRow As String
        Dim UPLOADCOUNTER As Integer, request_counter As Integer
        Dim BrokerIDS As String

        Dim request As OMRequest = New OMRequest("om_clear_holdings_fu")

        Dim oMsg As OMNM = New OMNM(request.OMgetRqMsg)
        oMsg.OMaddData(64056, UserIdBroker)

        oMsg.OMaddData(54247, Trim(SourceUserId))
        Dim omrequestResult As OMRequest = oNestNexusEngine.addRq(oMsg, CRqCbObject, oState)
        oMsg = Nothing
    End Sub
#End Region
#Region "Clear Btst Hold"
    ''' <summary>
    ''' Queues one om_add_btst_holdings_fu message per ListView1 row on thefrmNSDLCDSL, using
    ''' CRqCb_Response_count_NSDLCDSL as the callback. No row is skipped, and no progress bar is
    ''' updated.
    ''' </summary>
    Public Function ReqBTST_NSDL_CDSL()
        Dim CRqCbObject As New CRqCb_Response_count_NSDLCDSL
        Dim oState As Object = New Object
        Dim arrFields As String()
        Dim strRow As String
        Dim cntr, request_counter As Integer
        Dim BrokerIDS As String
        Dim tempSymbol As String
        Dim ColString As String
        Dim strBrokerIds As String
        Dim responceCounts As Double
        Dim icntr As Integer
        Dim strscripcode As String
        Dim token As String
        Dim tempClntCode As String

        Dim DayResult As Double
        Dim DayFlag As Boolean
        Dim I As Integer
        Dim foundRows() As DataRow
        Dim foundRows1() As DataRow
        Dim tokens() As String
        Dim strHairouts As String
        cntr = thefrmNSDLCDSL.ListView1.Items.Count
        ' om_count is set to the full row count before any request is queued.
        om_count = cntr
        responceCounts = cntr
        Dim request As OMRequest = New OMRequest("om_add_btst_holdings_fu")
        For request_counter = 0 To cntr - 1
            Dim oMsg As OMNM = New OMNM(request.OMgetRqMsg)

            If thefrmNSDLCDSL.chkPostFixBroker.Checked Then
                ' Subitem 2 is upper-cased and trimmed; the broker suffix is added as in the other
                ' upload routines.
                oMsg.OMaddData(54001, Trim(UCase(thefrmNSDLCDSL.ListView1.Items.Item(request_counter).SubItems(2).Text)) & "-" & BrokerCode)
            Else
                oMsg.OMaddData(54001, Trim(UCase(thefrmNSDLCDSL.ListView1.Items.Item(request_counter).SubItems(2).Text)))
            End If
            ' Subitems 5 and 6 add bse_cm and nse_cm pairs only when not blank; there is no mcx_cm
            ' column here.
            If Not (Trim(thefrmNSDLCDSL.ListView1.Items.Item(request_counter).SubItems(5).Text) = "") Then
                oMsg.OMaddData(63001, "bse_cm")
                oMsg.OMaddData(10100, Trim(thefrmNSDLCDSL.ListView1.Items.Item(request_counter).SubItems(5).Text))
            End If
            If Not (Trim(thefrmNSDLCDSL.ListView1.Items.Item(request_counter).SubItems(6).Text) = "") Then
                oMsg.OMaddData(63001, "nse_cm")
                oMsg.OMaddData(10100, Trim(thefrmNSDLCDSL.ListView1.Items.Item(request_counter).SubItems(6).Text))
            End If

            ' Subitem 4 is sent as trimmed text, whereas ReqBTST passes its quantity through Val.
            oMsg.OMaddData(64204, Trim(thefrmNSDLCDSL.ListView1.Items.Item(request_counter).SubItems(4).Text))
            oMsg.OMaddData(64030, "CNC")
            oMsg.OMaddData(64056, UserIdBroker)
            oMsg.OMaddData(54247, Trim(SourceUserId))

            ' The tag holds only "index,count", with no row key, e.g. "0,3" for the first of three
            ' rows.
            oMsg.OMaddData(32760, request_counter & "," & cntr)

            Dim omrequestResult As OMRequest = oNestNexusEngine.addRq(oMsg, CRqCbObject, oState)
            oMsg = Nothing
        Next request_counter
    End Function
#End Region


#Region "Btst File"

    ''' <summary>
    ''' Reads each lstValidationFine line split on "|". Field 0 is the client value, field 1 the BSE
    ''' code, fields 2–3 and 10–11 are GetToken lookup pairs, field 4 is sent as 64204, fields 5–9
    ''' are optional numbers, and fields 12–13 override the CNC/MIS defaults. Optional fields are
    ''' guarded by UBound checks, but fields 0–4 must exist or indexing throws.
    ''' </summary>
    Public Function ReqBTST()
        Dim CRqCbObject As New CRqCb
        Dim oState As Object = New Object
        Dim arrFields As String()
        Dim strRow As String
        Dim UPLOADCOUNTER, request_counter As Integer
        Dim BrokerIDS As String
        Dim tempSymbol As String
        Dim ColString As String
        Dim strBrokerIds As String
        Dim responceCounts As Double
        Dim icntr As Integer
        Dim strscripcode As String
        Dim token As String
        Dim tempClntCode As String

        Dim DayResult As Double
        Dim DayFlag As Boolean
        Dim I As Integer
        Dim foundRows() As DataRow
        Dim foundRows1() As DataRow
        Dim tokens() As String
        Dim strHairouts As String
        UPLOADCOUNTER = theFileUploadForm.lstValidationFine.Items.Count
        responceCounts = theFileUploadForm.lstValidationFine.Items.Count
        Dim request As OMRequest = New OMRequest("om_add_btst_holdings_fu")
        For request_counter = 0 To UPLOADCOUNTER - 1
            strRow = theFileUploadForm.lstValidationFine.Items(request_counter)
            Progress_Bar(responceCounts, request_counter + 1)
            arrFields = Split(strRow, "|")

            ' A zero or non-numeric field 4 skips the line before any message is built. The
            ' progress bar still advances, and the total in field 32760 still counts the skipped
            ' line.
            If Val(arrFields(4)) = 0 Then Continue For
            Dim oMsg As OMNM = New OMNM(request.OMgetRqMsg)
            If theFileUploadForm.chkPostFixBroker.Checked Then
                oMsg.OMaddData(54001, Trim(UCase(arrFields(0))) & "-" & BrokerCode)
            Else
                oMsg.OMaddData(54001, Trim(UCase(arrFields(0))))
            End If
            ' The BSE pair is added only for a positive numeric field 1.
            If Val(arrFields(1)) > 0 Then
                oMsg.OMaddData(63001, "bse_cm")
                oMsg.OMaddData(10100, Val(arrFields(1)))
            End If
            strscripcode = ""
            token = ""
            If Not (Trim(arrFields(2)) = "") And Not (Trim(arrFields(3)) = "") Then
                ' A failed NSE lookup logs a mismatch but still sends the message without an
                ' nse_cm pair.
                strscripcode = GetToken("NSE", Trim(arrFields(2)), Trim(arrFields(3)), "", "", 0, "", "", "", "", "", "")
                If Not (strscripcode = "") Then
                    oMsg.OMaddData(63001, "nse_cm")
                    oMsg.OMaddData(10100, strscripcode)
                Else
                    theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the nnfsecurity file uploaded " & arrFields(2) & "," & arrFields(3))
                End If

            End If
            ' The MCX lookup runs only when the line has at least 12 fields (UBound of 11 or
            ' more).
            If Not UBound(arrFields) < 11 Then
                If Not (Trim(arrFields(10)) = "") And Not (Trim(arrFields(11)) = "") Then
                    token = ""
                    token = GetToken("MCXSX-EQ", Trim(arrFields(10)), Trim(arrFields(11)), "", "", 0, "", "", "", "", "", "")
                    If Not (token = "") Then
                        oMsg.OMaddData(63001, "mcx_cm")
                        oMsg.OMaddData(10100, token)
                    Else
                        theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the MCX-SX-EQ_SCRIP file uploaded " & arrFields(10) & "," & arrFields(11))
                    End If
                End If
            End If

            oMsg.OMaddData(64204, Val(arrFields(4)))
            If UBound(arrFields) >= 5 Then
                If Not (arrFields(5) = "") Then

                    ' When field 5 is 1, a positive field 8 is sent as 64436. Otherwise, if
                    ' HaircutDS is set, HaircutTable is searched by NSE token, then by MCX token,
                    ' and by the BSE code from field 1 only when both tokens are empty. The three
                    ' branches cover every case, so foundRows is always assigned.
                    If Val(arrFields(5)) = 1 Then
                        If UBound(arrFields) >= 8 AndAlso Val(arrFields(8)) > 0 Then
                            oMsg.OMaddData(64436, Val(arrFields(8)))
                        ElseIf Not HaircutDS Is Nothing Then
                            If (strscripcode Is Nothing Or strscripcode = "") And (token = "") Then
                                foundRows = HaircutTable.Select("Scripcode='" & Val(arrFields(1)) & "'")

                            ElseIf Not (strscripcode = "") Then
                                foundRows = HaircutTable.Select("Token='" & strscripcode & "'")

                            ElseIf Not (token = "") Then
                                foundRows = HaircutTable.Select("MCXToken='" & token & "'")

                            End If
                            ' The first match's column 1 is sent through Val, e.g. a match holding
                            ' "0.5" sends 0.5. With no match, the string "1" is sent.
                            If foundRows.Length > 0 Then

                                DayResult = Val(foundRows(0).Item(1))
                                oMsg.OMaddData(64436, DayResult)
                            Else

                                oMsg.OMaddData(64436, "1")

                            End If
                        End If
                    End If
                End If
            End If

            ' Field 5 is also sent as 64437 whenever it is not blank, whatever its value.
            If UBound(arrFields) >= 5 Then
                If Not (Trim(arrFields(5)) = "") Then
                    oMsg.OMaddData(64437, Val(arrFields(5)))
                End If
            End If
            If UBound(arrFields) >= 6 Then
                If Not (Trim(arrFields(6)) = "") Then
                    oMsg.OMaddData(64438, Val(arrFields(6)))
                End If
            End If
            If UBound(arrFields) >= 7 Then
                If Not (Trim(arrFields(7)) = "") Then
                    oMsg.OMaddData(64435, Val(arrFields(7)))
                End If
            End If


            If UBound(arrFields) >= 9 Then
                If Not (Trim(arrFields(9)) = "") Then
                    ' Field 9 is scaled by 100 before sending, e.g. "2.5" becomes 250.
                    oMsg.OMaddData(64439, Val(arrFields(9)) * 100)
                End If
            End If

            ' Fields 12 and 13 override product codes only when present and not blank; otherwise
            ' CNC and MIS are used.
            If UBound(arrFields) >= 12 AndAlso Not (Trim(arrFields(12)) = "") Then
                oMsg.OMaddData(64030, Trim(arrFields(12)))
            Else
                oMsg.OMaddData(64030, "CNC")
            End If
            If UBound(arrFields) >= 13 AndAlso Not (Trim(arrFields(13)) = "") Then
                oMsg.OMaddData(64182, Trim(arrFields(13)))
            Else
                oMsg.OMaddData(64182, "MIS")
            End If
            oMsg.OMaddData(64056, UserIdBroker)
            oMsg.OMaddData(54247, Trim(SourceUserId))

            ' UPLOADCOUNTER is the full line count, including lines skipped for zero quantity.
            oMsg.OMaddData(32760, request_counter & "," & UPLOADCOUNTER)

            Dim omrequestResult As OMRequest = oNestNexusEngine.addRq(oMsg, CRqCbObject, oState)
            oMsg = Nothing

        Next request_counter

        ' The log entry is written after the loop, however many lines were skipped or failed
        ' lookup.
        WriteLog("T1 Holdings - File Uploaded.", "")
    End Function

    ''' <summary>
    ''' Mirrors ReqClearHoldings but queues om_clear_btst_holdings_fu, again resetting strRemarks
    ''' and using the no-response callback.
    ''' </summary>
    Public Function ReqClearT1Holdings()
        Dim CRqCbObject As New CRqCbNoResponseNeeded
        Dim oState As Object = New Object
        Dim responceCounts As Double = theFileUploadForm.lstValidationFine.Items.Count
        strRemarks = "" 'Refreshing the response message string.
        Dim arrFields As String()
        Dim strRow As String
        Dim UPLOADCOUNTER As Integer, request_counter As Integer
        Dim BrokerIDS As String

        Dim request As OMRequest = New OMRequest("om_clear_btst_holdings_fu")

        Dim oMsg As OMNM = New OMNM(request.OMgetRqMsg)
        oMsg.OMaddData(64056, UserIdBroker)
        oMsg.OMaddData(54247, Trim(SourceUserId))
        Dim omrequestResult As OMRequest = oNestNexusEngine.addRq(oMsg, CRqCbObject, oState)
        oMsg = Nothing

    End Function
#End Region

End Module
