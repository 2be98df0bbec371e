' Turns each uploaded row into an OM request message and queues it on oNestNexusEngine, building
' om_rms_limits_fu, lien or unlien, or om_validate_update_payin_payout requests. Rows come from
' one of two sources: pipe-delimited strings in theFileUploadForm.lstValidationFine, or the shared
' File_To_DataTable, whose rows marked VALIDATE_ERROR in column 0 are skipped and whose column 5
' gives the highest populated column index. Each routine fills the same pattern of fields: an
' identifier optionally suffixed with BrokerCode, a value, up to three optional columns,
' SourceUserId and an "index,total" position. It then hands the message to the engine with a
' callback object and a closure object shared across the call. Any exception ends the loop and is
' shown in a message box, so rows after the failing one are not sent.
Imports com.prideren.omne.om
Imports com.prideren.omne.ose
Imports System.Data.OleDb

Partial Module modRequest


#Region " Request "
    ''' <summary>
    ''' Reads each lstValidationFine entry as "id|value|opt2|opt3|opt4" and builds one message per
    ''' entry, each a fresh OMNM from the single om_rms_limits_fu request. Each message is queued
    ''' with addRq and a CRqCb callback. An entry with no second part throws at strArray(1), and the
    ''' catch stops the run there.
    ''' </summary>
    Public Function ReqAvailableMargin(ByVal strType As String)
        Try
            Dim Cb_Get_AvailableMargin As New CRqCb()
            ' One closure object is shared by every request queued in this call.
            Dim oClosureAvailableMargin As New Object
            Dim strArray() As String
            Dim i As Integer
            Dim strData As String
            Dim Intcount As Integer = theFileUploadForm.lstValidationFine.Items.Count
            ' The same count held as a Double, the form Progress_Bar is given.
            Dim doubleCount As Double = theFileUploadForm.lstValidationFine.Items.Count
            Dim oRq As New OMRequest("om_rms_limits_fu")
            For i = 0 To Intcount - 1
                strData = theFileUploadForm.lstValidationFine.Items(i)
                ' Called before the row is built, with the one-based position, so with 4 entries
                ' it receives (4,1) through (4,4).
                Progress_Bar(doubleCount, i + 1)
                strArray = Split(strData, "|")
                Dim NM As New OMNM(oRq.OMgetRqMsg())

                ' An account id is trimmed and uppercased, while a user id is only trimmed. Any
                ' other strType adds no identifier field, yet the message is still queued.
                If strType = "AccountId" Then
                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        ' With the box checked, " abc " becomes "ABC-" followed by BrokerCode; the
                        ' suffix is appended after UCase, so it keeps its own case.
                        NM.OMaddData(54001, Trim(UCase(strArray(0))) & "-" & BrokerCode)
                    Else
                        NM.OMaddData(54001, Trim(UCase(strArray(0))))
                    End If
                ElseIf strType = "UserId" Then
                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        NM.OMaddData(31003, Trim(strArray(0)) & "-" & BrokerCode)
                    Else
                        NM.OMaddData(31003, Trim(strArray(0)))
                    End If
                End If

                NM.OMaddData(64031, Trim(strArray(1)))
                ' The UBound guards let short entries through: "A1|500" has UBound 1, so none of
                ' 10101, 63002 or 64030 is added. A part that is present but blank is skipped too.
                If UBound(strArray) >= 2 Then
                    If Trim(strArray(2)) <> "" Then NM.OMaddData(10101, Trim(strArray(2)))
                End If
                If UBound(strArray) >= 3 Then
                    If Trim(strArray(3)) <> "" Then NM.OMaddData(63002, Trim(strArray(3)))
                End If
                If UBound(strArray) >= 4 Then
                    If Trim(strArray(4)) <> "" Then NM.OMaddData(64030, Trim(strArray(4)))
                End If
                NM.OMaddData(54247, Trim(SourceUserId))
                ' Sends the zero-based position and the total, so the third of five entries sends
                ' "2,5".
                NM.OMaddData(32760, i & "," & Intcount)
                Dim rq = oNestNexusEngine.addRq(NM, Cb_Get_AvailableMargin, oClosureAvailableMargin)
                NM = Nothing
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same field layout as ReqAvailableMargin, but reads File_To_DataTable, skips VALIDATE_ERROR
    ''' rows, and queues with addRqDontStore and a CRqCb_Response_count callback.
    ''' </summary>
    Public Function ReqAvailableMargin_Dataset(ByVal strType As String)
        Try
            Dim Cb_Get_AvailableMargin As New CRqCb_Response_count()
            Dim oClosureAvailableMargin As New Object
            Dim strArray() As String
            Dim i As Integer
            Dim strData As String

            Dim Intcount As Integer = File_To_DataTable.Rows.Count
            Dim doubleCount As Double = File_To_DataTable.Rows.Count
            Dim oRq As New OMRequest("om_rms_limits_fu")
            Dim Send_Unsend As Integer = File_To_DataTable.Rows.Count

            Dim i1 As Integer = 0

            For i = 0 To Intcount - 1
                Progress_Bar(doubleCount, i + 1)
                ' Rows flagged VALIDATE_ERROR in column 0 are not sent, but they still advance the
                ' progress call above.
                If File_To_DataTable.Rows(i).Item(0) <> "VALIDATE_ERROR" Then

                    Dim NM As New OMNM(oRq.OMgetRqMsg())

                    If strType = "AccountId" Then
                        If theFileUploadForm.chkPostFixBroker.Checked = True Then
                            NM.OMaddData(54001, Trim(UCase(File_To_DataTable.Rows(i).Item(0))) & "-" & BrokerCode)
                        Else
                            NM.OMaddData(54001, Trim(UCase(File_To_DataTable.Rows(i).Item(0))))
                        End If
                    ElseIf strType = "UserId" Then
                        If theFileUploadForm.chkPostFixBroker.Checked = True Then
                            NM.OMaddData(31003, Trim(File_To_DataTable.Rows(i).Item(0)) & "-" & BrokerCode)
                        Else
                            NM.OMaddData(31003, Trim(File_To_DataTable.Rows(i).Item(0)))
                        End If
                    End If

                    NM.OMaddData(64031, Trim(File_To_DataTable.Rows(i).Item(1)))
                    ' Column 5 plays the part UBound plays for a split line: a row whose column 5
                    ' is 3 sends columns 2 and 3 but not column 4.
                    If File_To_DataTable.Rows(i).Item(5) >= 2 Then
                        If Trim(File_To_DataTable.Rows(i).Item(2)) <> "" Then NM.OMaddData(10101, Trim(File_To_DataTable.Rows(i).Item(2)))
                    End If
                    If File_To_DataTable.Rows(i).Item(5) >= 3 Then
                        If Trim(File_To_DataTable.Rows(i).Item(3)) <> "" Then NM.OMaddData(63002, Trim(File_To_DataTable.Rows(i).Item(3)))
                    End If
                    If File_To_DataTable.Rows(i).Item(5) >= 4 Then
                        If Trim(File_To_DataTable.Rows(i).Item(4)) <> "" Then NM.OMaddData(64030, Trim(File_To_DataTable.Rows(i).Item(4)))
                    End If
                    NM.OMaddData(54247, Trim(SourceUserId))
                    ' i and Intcount include skipped rows. With five rows and row 2 flagged, the
                    ' positions sent are "0,5", "1,5", "3,5" and "4,5".
                    NM.OMaddData(32760, i & "," & Intcount)
                    Dim rq = oNestNexusEngine.addRqDontStore(NM, Cb_Get_AvailableMargin, oClosureAvailableMargin)
                    NM = Nothing
                End If

            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds one OMNM before the loop and refills it for each row instead of creating a new one.
    ''' Each row is queued with addRqDontStore and a CRqCbNoResponseNeeded callback.
    ''' </summary>
    Public Function ReqAvailableMargin_Dataset1(ByVal strType As String)
        Try
            Dim Cb_Get_AvailableMargin As New CRqCbNoResponseNeeded()
            Dim oClosureAvailableMargin As New Object
            Dim strArray() As String
            Dim i As Integer
            Dim strData As String

            Dim Intcount As Integer = File_To_DataTable.Rows.Count
            Dim doubleCount As Double = File_To_DataTable.Rows.Count
            Dim oRq As New OMRequest("om_rms_limits_fu")
            Dim Send_Unsend As Integer = File_To_DataTable.Rows.Count
            Dim NM As New OMNM(oRq.OMgetRqMsg())
            Dim i1 As Integer = 0

            For i = 0 To Intcount - 1
                Progress_Bar(doubleCount, i + 1)
                If File_To_DataTable.Rows(i).Item(0) <> "VALIDATE_ERROR" Then
                    ' From the second row on, every field this loop can set is removed first, so
                    ' an optional field such as 10101 left by an earlier row does not remain when
                    ' the current row omits it. Each delete runs only if the field is present,
                    ' which also handles a first row that was skipped.
                    If i <> 0 Then
                        If NM.OMgetFieldCount(54001) > 0 Then NM.OMdeleteField(54001)
                        If NM.OMgetFieldCount(31003) > 0 Then NM.OMdeleteField(31003)
                        If NM.OMgetFieldCount(64031) > 0 Then NM.OMdeleteField(64031)
                        If NM.OMgetFieldCount(10101) > 0 Then NM.OMdeleteField(10101)
                        If NM.OMgetFieldCount(64030) > 0 Then NM.OMdeleteField(64030)
                        If NM.OMgetFieldCount(63002) > 0 Then NM.OMdeleteField(63002)
                        If NM.OMgetFieldCount(54247) > 0 Then NM.OMdeleteField(54247)
                        If NM.OMgetFieldCount(32760) > 0 Then NM.OMdeleteField(32760)
                    End If

                    If strType = "AccountId" Then
                        If theFileUploadForm.chkPostFixBroker.Checked = True Then
                            NM.OMaddData(54001, Trim(UCase(File_To_DataTable.Rows(i).Item(0))) & "-" & BrokerCode)
                        Else
                            NM.OMaddData(54001, Trim(UCase(File_To_DataTable.Rows(i).Item(0))))
                        End If
                    ElseIf strType = "UserId" Then
                        If theFileUploadForm.chkPostFixBroker.Checked = True Then
                            NM.OMaddData(31003, Trim(File_To_DataTable.Rows(i).Item(0)) & "-" & BrokerCode)
                        Else
                            NM.OMaddData(31003, Trim(File_To_DataTable.Rows(i).Item(0)))
                        End If
                    End If

                    NM.OMaddData(64031, Trim(File_To_DataTable.Rows(i).Item(1)))
                    If File_To_DataTable.Rows(i).Item(5) >= 2 Then
                        If Trim(File_To_DataTable.Rows(i).Item(2)) <> "" Then NM.OMaddData(10101, Trim(File_To_DataTable.Rows(i).Item(2)))
                    End If
                    If File_To_DataTable.Rows(i).Item(5) >= 3 Then
                        If Trim(File_To_DataTable.Rows(i).Item(3)) <> "" Then NM.OMaddData(63002, Trim(File_To_DataTable.Rows(i).Item(3)))
                    End If
                    If File_To_DataTable.Rows(i).Item(5) >= 4 Then
                        If Trim(File_To_DataTable.Rows(i).Item(4)) <> "" Then NM.OMaddData(64030, Trim(File_To_DataTable.Rows(i).Item(4)))
                    End If
                    NM.OMaddData(54247, Trim(SourceUserId))
                    NM.OMaddData(32760, i & "," & Intcount)
                    Dim rq = oNestNexusEngine.addRqDontStore(NM, Cb_Get_AvailableMargin, oClosureAvailableMargin)
                End If
            Next
            ' Released only after the loop, since the same message object served every row.
            NM = Nothing
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sends one lien or unlien request per unflagged row of File_To_DataTable, keyed by account id
    ''' in 54001 with column 1 in 41363. Each request is queued with addRq and a
    ''' CRqCb_Response_count callback. It takes no strType and never sets 31003.
    ''' </summary>
    Public Function ReqPay_in()
        Try
            Dim Cb_Get_Validate_Updatepayin As New CRqCb_Response_count()
            Dim oClosureUpdatepayin As New Object
            Dim strArray() As String
            Dim i As Integer
            Dim strData As String

            Dim Intcount As Integer = File_To_DataTable.Rows.Count
            Dim doubleCount As Double = File_To_DataTable.Rows.Count
            Dim Send_Unsend As Integer = File_To_DataTable.Rows.Count
            Dim oRq As OMRequest
            For i = 0 To Intcount - 1
                Progress_Bar(doubleCount, i + 1)
                If File_To_DataTable.Rows(i).Item(0) <> "VALIDATE_ERROR" Then
                    ' Val reads the leading number of column 1. "250" or "abc" (Val gives 0)
                    ' selects rs_validate_update_lien, while "-250" selects
                    ' rs_validate_update_unlien. A new request object is made per row because the
                    ' request name depends on the sign.
                    If Val(File_To_DataTable.Rows(i).Item(1)) >= 0 Then
                        oRq = New OMRequest("rs_validate_update_lien")
                    Else
                        oRq = New OMRequest("rs_validate_update_unlien")
                    End If
                    Dim NM As New OMNM(oRq.OMgetRqMsg())
                    ' Negative amounts also carry 64282 = "N". The amount in 41363 is sent as
                    ' written, minus sign included.
                    If Val(File_To_DataTable.Rows(i).Item(1)) < 0 Then
                        NM.OMaddData(64282, "N")
                    End If
                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        ' The account id is always uppercased here, with the broker suffix added
                        ' afterwards when the box is checked.
                        NM.OMaddData(54001, UCase(Trim(File_To_DataTable.Rows(i).Item(0))) & "-" & BrokerCode)
                    Else
                        NM.OMaddData(54001, Trim(UCase(Trim(File_To_DataTable.Rows(i).Item(0)))))
                    End If

                    NM.OMaddData(41363, Trim(Trim(File_To_DataTable.Rows(i).Item(1))))
                    If File_To_DataTable.Rows(i).Item(5) >= 2 Then
                        If Trim(File_To_DataTable.Rows(i).Item(2)) <> "" Then NM.OMaddData(10101, Trim(File_To_DataTable.Rows(i).Item(2)))
                    End If
                    If File_To_DataTable.Rows(i).Item(5) >= 3 Then
                        If Trim(File_To_DataTable.Rows(i).Item(3)) <> "" Then NM.OMaddData(63002, Trim(File_To_DataTable.Rows(i).Item(3)))
                    End If
                    If File_To_DataTable.Rows(i).Item(5) >= 4 Then
                        If Trim(File_To_DataTable.Rows(i).Item(4)) <> "" Then NM.OMaddData(64030, Trim(File_To_DataTable.Rows(i).Item(4)))
                    End If
                    NM.OMaddData(54247, Trim(SourceUserId))
                    NM.OMaddData(32760, i & "," & Intcount)
                    Dim rq = oNestNexusEngine.addRq(NM, Cb_Get_Validate_Updatepayin, oClosureUpdatepayin)
                    NM = Nothing
                End If
            Next

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same shape as ReqAvailableMargin, reading lstValidationFine, but it builds
    ''' om_validate_update_payin_payout requests and puts column 1 in field 64191 instead of 64031.
    ''' </summary>
    Public Function ReqIncrementalAvailableMargin(ByVal strType As String)
        Try
            Dim Cb_Get_IncrementalAvailableMargin As New CRqCb()
            Dim oClosureIncrementalAvailableMargin As New Object
            Dim strArray() As String
            Dim i As Integer
            Dim strData As String
            Dim Intcount As Integer = theFileUploadForm.lstValidationFine.Items.Count
            Dim doubleCount As Double = theFileUploadForm.lstValidationFine.Items.Count
            Dim oRq As New OMRequest("om_validate_update_payin_payout")
            For i = 0 To Intcount - 1
                Progress_Bar(doubleCount, i + 1)
                strData = theFileUploadForm.lstValidationFine.Items(i)
                strArray = Split(strData, "|")

                Dim NM As New OMNM(oRq.OMgetRqMsg())
                If strType = "AccountId" Then
                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        NM.OMaddData(54001, Trim(UCase(strArray(0))) & "-" & BrokerCode)
                    Else
                        NM.OMaddData(54001, Trim(UCase(strArray(0))))
                    End If
                ElseIf strType = "UserId" Then
                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        NM.OMaddData(31003, Trim(strArray(0)) & "-" & BrokerCode)
                    Else
                        NM.OMaddData(31003, Trim(strArray(0)))
                    End If
                End If


                ' A missing second part throws here, which ends the whole run through the catch
                ' below.
                NM.OMaddData(64191, Trim(strArray(1)))
                If UBound(strArray) >= 2 Then
                    If Trim(strArray(2)) <> "" Then NM.OMaddData(10101, Trim(strArray(2)))
                End If
                If UBound(strArray) >= 3 Then
                    If Trim(strArray(3)) <> "" Then NM.OMaddData(63002, Trim(strArray(3)))
                End If
                If UBound(strArray) >= 4 Then
                    If Trim(strArray(4)) <> "" Then NM.OMaddData(64030, Trim(strArray(4)))
                End If
                NM.OMaddData(54247, Trim(SourceUserId))
                ' Same "index,total" position as the other routines; no entry in this list is
                ' skipped, so the indexes run without gaps.
                NM.OMaddData(32760, i & "," & Intcount)
                Dim rq = oNestNexusEngine.addRq(NM, Cb_Get_IncrementalAvailableMargin, oClosureIncrementalAvailableMargin)
                NM = Nothing
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

#End Region

End Module
