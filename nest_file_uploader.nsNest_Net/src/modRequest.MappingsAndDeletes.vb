' Builds batches of request messages for account, dealer and user maintenance from uploaded rows,
' and queues them on oNestNexusEngine. Each method creates one OMRequest for a route name. For
' every usable source row it derives a fresh OMNM from that request, fills numbered fields from
' pipe- and comma-separated text, and passes the message to addRq with a callback object and a
' context. Most methods read validated lines from theFileUploadForm.lstValidationFine; one reads
' File_To_DataTable, one takes a single row string and one may read FilesTable. Shared settings
' (the chkPostFixBroker checkbox, BrokerCode, SourceUserId and UserIdBroker) shape identifiers and
' common fields, and several methods store the row total in the module-level om_count before
' queuing.
Imports com.prideren.omne.om

Partial Module modRequest

    ''' <summary>
    ''' Queues one om_modify_account_fu message per row of File_To_DataTable, not of the validation
    ''' list, and skips rows whose first column is marked VALIDATE_ERROR. An error anywhere in the
    ''' loop is shown in a message box and ends the batch, while rows already passed to addRq stay
    ''' queued.
    ''' </summary>
    Public Function ClientidTargetSubId()
        Try

            Dim Callback As New CRqCb
            Dim oContext As New Object
            Dim i As Integer
            Dim countrow As Integer = 0
            Dim prog As Double

            countrow = File_To_DataTable.Rows.Count
            Dim rows As Integer = File_To_DataTable.Rows.Count
            ' prog holds the row total as a Double for Progress_Bar. Each call passes that total
            ' and the 1-based position of the current row, so the third of ten rows gives (10, 3).
            prog = countrow

            Dim rq As New OMRequest("om_modify_account_fu")

            'add message fields
            For i = 0 To countrow - 1

                Progress_Bar(prog, i + 1)

                ' The test runs on the raw cell before any trimming or uppercasing, so only an
                ' exact VALIDATE_ERROR marker skips the row.
                If (File_To_DataTable.Rows(i)(0) <> "VALIDATE_ERROR") Then
                    Dim NestMessage As New OMNM(rq.OMgetRqMsg)

                    ' When the broker checkbox is ticked, the trimmed, uppercased identifier gets
                    ' a hyphen and BrokerCode appended: " abc " with BrokerCode XY becomes ABC-XY.
                    ' The same rule is repeated wherever this module reads the checkbox.
                    If theFileUploadForm.chkPostFixBroker.Checked Then
                        NestMessage.OMaddData(54001, Trim(UCase(File_To_DataTable.Rows(i)(0))) & "-" & BrokerCode)
                    Else
                        NestMessage.OMaddData(54001, Trim(UCase(File_To_DataTable.Rows(i)(0))))
                    End If

                    ' Field 64017 is left out entirely, rather than sent empty, when the second
                    ' column is blank after trimming.
                    If Trim(CStr(File_To_DataTable.Rows(i)(1))) <> "" Then
                        NestMessage.OMaddData(64017, Trim(CStr(File_To_DataTable.Rows(i)(1))))
                    End If
                    NestMessage.OMaddData(54247, Trim(SourceUserId))
                    ' Field 32760 carries the zero-based row index and the total as text, so the
                    ' first of five rows sends 0,5. Skipped rows still count in that total.
                    NestMessage.OMaddData(32760, i & "," & countrow)

                    'append message to request
                    oNestNexusEngine.addRq(NestMessage, Callback, oContext)

                    NestMessage = Nothing

                End If

            Next

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function


    '************
    '* ClearAssignAccountUser() : Clear the User Assignment
    '************
    Public Sub ClearAssignAccountUser()

        ' Each validated line has the form account|names|users. For example, acc1|d1,d2|u1 yields
        ' 54001 ACC1, two 31003 entries D1 and D2, and one 50207 entry U1. A line with no pipe
        ' throws at NameofArr(1); the Catch shows the error and stops the loop.
        Try
            Dim Callback As New CRqCb
            Dim oContext As New Object
            Dim i As Integer
            Dim MyMessage As String
            Dim MessageRoute As String

            Dim NameofArr() As String
            Dim NameofArray() As String
            Dim UserArr() As String

            MessageRoute = "om_allot_account_to_users_fu"

            Dim ArrayCount As Long

            ArrayCount = theFileUploadForm.lstValidationFine.Items.Count

            Dim prog As Double
            prog = theFileUploadForm.lstValidationFine.Items.Count

            Dim rq As New OMRequest(MessageRoute)

            For i = 0 To ArrayCount - 1
                MyMessage = theFileUploadForm.lstValidationFine.Items(i)

                Progress_Bar(prog, i + 1)

                ' Blank entries are skipped but still advance i, so the 32760 index keeps the list
                ' position rather than a count of messages sent.
                If MyMessage = "" Then Continue For

                Dim NestMessage As New OMNM(rq.OMgetRqMsg)

                NameofArr = Split(MyMessage, "|")

                ' Every message in this batch sets field 49066 to the literal text append.
                NestMessage.OMaddData(49066, "append")
                If theFileUploadForm.chkPostFixBroker.Checked Then
                    NestMessage.OMaddData(54001, Trim(UCase(NameofArr(0))) & "-" & BrokerCode)
                Else
                    NestMessage.OMaddData(54001, Trim(UCase(NameofArr(0))))
                End If

                ' Each comma-separated name in the second field becomes its own 31003 entry, so
                ' one message can repeat that field.
                If Trim(NameofArr(1)) <> "" Then

                    NameofArray = Split(NameofArr(1), ",")

                    For j = 0 To UBound(NameofArray)
                        If theFileUploadForm.chkPostFixBroker.Checked Then
                            NestMessage.OMaddData(31003, Trim(UCase(NameofArray(j))) & "-" & BrokerCode)
                        Else
                            NestMessage.OMaddData(31003, Trim(UCase(NameofArray(j))))
                        End If

                    Next
                End If

                ' The third field is optional and is read only when the split produced at least
                ' three parts.
                If UBound(NameofArr) >= 2 Then

                    If Trim(NameofArr(2)) <> "" Then
                        UserArr = Split(NameofArr(2), ",")
                        For j = 0 To UBound(UserArr)

                            If theFileUploadForm.chkPostFixBroker.Checked Then
                                NestMessage.OMaddData(50207, Trim(UCase(UserArr(j))) & "-" & BrokerCode)
                            Else
                                NestMessage.OMaddData(50207, Trim(UCase(UserArr(j))))
                            End If
                        Next
                    End If

                End If
                ' ArrayCount is the full list length, including the blank entries skipped above.
                NestMessage.OMaddData(32760, i & "," & ArrayCount)

                'append message to request
                oNestNexusEngine.addRq(NestMessage, Callback, oContext)

                NestMessage = Nothing

            Next

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    'ReqDealerFirmIdMapping() : Execute To Map  
    Public Function ReqDealerFirmIdMapping()
        ' Each line needs at least four pipe-separated parts. Unlike most methods here, part 0
        ' goes to 31003, then parts 1, 2 and 3 go to 28561, 54001 and 64009, each suffixed with
        ' BrokerCode when the checkbox is ticked. A shorter line throws at the first missing
        ' index, and the Catch reports it prefixed with the method name and stops the batch.
        Try
            Dim Callback As New CRqCb
            Dim oContext As New Object

            Dim arrcount As Long
            Dim prog As Double

            arrcount = theFileUploadForm.lstValidationFine.Items.Count
            prog = theFileUploadForm.lstValidationFine.Items.Count

            Dim MyMessage As String
            Dim NameofArr() As String
            Dim i As Integer

            Dim rq As New OMRequest("om_map_dealer_firmid_fu")

            For i = 0 To arrcount - 1

                Progress_Bar(prog, i + 1)
                MyMessage = theFileUploadForm.lstValidationFine.Items(i)

                If MyMessage = "" Then Continue For

                Dim NestMessage As New OMNM(rq.OMgetRqMsg)

                NameofArr = Split(MyMessage, "|")

                If theFileUploadForm.chkPostFixBroker.Checked Then
                    NestMessage.OMaddData(31003, Trim(UCase(NameofArr(0))) & "-" & BrokerCode)
                Else
                    NestMessage.OMaddData(31003, Trim(UCase(NameofArr(0))))
                End If

                If theFileUploadForm.chkPostFixBroker.Checked Then
                    NestMessage.OMaddData(28561, Trim(UCase(NameofArr(1))) & "-" & BrokerCode)
                Else
                    NestMessage.OMaddData(28561, Trim(UCase(NameofArr(1))))
                End If
                If theFileUploadForm.chkPostFixBroker.Checked Then
                    NestMessage.OMaddData(54001, Trim(UCase(NameofArr(2))) & "-" & BrokerCode)
                Else
                    NestMessage.OMaddData(54001, Trim(UCase(NameofArr(2))))
                End If
                If theFileUploadForm.chkPostFixBroker.Checked Then
                    NestMessage.OMaddData(64009, Trim(UCase(NameofArr(3))) & "-" & BrokerCode)
                Else
                    NestMessage.OMaddData(64009, Trim(UCase(NameofArr(3))))
                End If

                ' SourceUserId is trimmed but never given the broker suffix.
                NestMessage.OMaddData(54247, Trim(SourceUserId))
                NestMessage.OMaddData(32760, i & "," & arrcount)

                oNestNexusEngine.addRq(NestMessage, Callback, oContext)
                NestMessage = Nothing

            Next

        Catch ex As Exception
            MsgBox("ReqDealerFirmIdMapping: " & ex.Message)
        End Try
    End Function

    'Family Id Modification Request
    Public Function ReqFamilyIdModification()
        ' There is no Try block here, so an error such as a line without a pipe propagates to the
        ' caller after earlier rows were queued. The callback is a CRq_Cb, not the CRqCb used by
        ' most methods in this module.
        Dim Callback As New CRq_Cb
        Dim oContext As New Object

        Dim arrcount As Long
        Dim prog As Double

        arrcount = theFileUploadForm.lstValidationFine.Items.Count
        prog = theFileUploadForm.lstValidationFine.Items.Count

        Dim MyMessage As String
        Dim NameofArr() As String
        Dim i As Integer

        Dim rq As New OMRequest("om_change_account_group_id_fu")

        ' om_count receives the full list length, blank entries included, before any message is
        ' queued.
        om_count = arrcount

        For i = 0 To arrcount - 1

            Progress_Bar(prog, i + 1)

            MyMessage = theFileUploadForm.lstValidationFine.Items(i)

            If MyMessage = "" Then Continue For
            Dim NestMessage As New OMNM(rq.OMgetRqMsg)
            NameofArr = Split(MyMessage, "|")

            NestMessage.OMaddData(54001, Trim(UCase(NameofArr(0))))
            ' Neither field gets the broker suffix, and the second part is also sent untrimmed and
            ' in its original case.
            NestMessage.OMaddData(64052, NameofArr(1))

            NestMessage.OMaddData(54247, Trim(SourceUserId))
            NestMessage.OMaddData(32760, i & "," & arrcount)

            oNestNexusEngine.addRq(NestMessage, Callback, oContext)
            NestMessage = Nothing

        Next
    End Function
    'ReqClientExchClientMapping() : To Map Client And Exch Client Mapping
    Public Function ReqClientExchClientMapping()
        Dim Callback As New CRqCb
        Dim oContext As New Object

        Dim arrcount As Long
        Dim prog As Double

        arrcount = theFileUploadForm.lstValidationFine.Items.Count
        prog = theFileUploadForm.lstValidationFine.Items.Count

        Dim MyMessage As String
        Dim NameofArr() As String
        Dim i As Integer

        ' Uses the same om_modify_account_fu route as ClientidTargetSubId but reads the validation
        ' list. The second part goes raw under 64009, no broker suffix is applied, and errors are
        ' not caught here.
        Dim rq As New OMRequest("om_modify_account_fu")

        For i = 0 To arrcount - 1

            Progress_Bar(prog, i + 1)
            MyMessage = theFileUploadForm.lstValidationFine.Items(i)

            If MyMessage = "" Then Continue For
            Dim NestMessage As New OMNM(rq.OMgetRqMsg)
            NameofArr = Split(MyMessage, "|")

            NestMessage.OMaddData(54001, Trim(UCase(NameofArr(0))))
            NestMessage.OMaddData(64009, NameofArr(1))
            NestMessage.OMaddData(54247, Trim(SourceUserId))
            NestMessage.OMaddData(32760, i & "," & arrcount)

            oNestNexusEngine.addRq(NestMessage, Callback, oContext)
            NestMessage = Nothing

        Next
    End Function

    ''' <summary>
    ''' Each non-blank list entry is treated as one identifier and sent whole, without splitting,
    ''' under 54001 to om_delete_account, with UserIdBroker in 64056.
    ''' </summary>
    Public Function ReqClientDelete()
        Dim Callback As New CRqCb
        Dim oContext As New Object

        Dim arrcount As Long
        Dim prog As Double

        arrcount = theFileUploadForm.lstValidationFine.Items.Count
        prog = theFileUploadForm.lstValidationFine.Items.Count

        Dim MyMessage As String
        Dim NameofArr() As String
        Dim i As Integer

        Dim rq As New OMRequest("om_delete_account")

        For i = 0 To arrcount - 1

            Progress_Bar(prog, i + 1)

            MyMessage = theFileUploadForm.lstValidationFine.Items(i)

            If MyMessage = "" Then Continue For
            Dim NestMessage As New OMNM(rq.OMgetRqMsg)

            If theFileUploadForm.chkPostFixBroker.Checked Then
                NestMessage.OMaddData(54001, Trim(UCase(MyMessage)) & "-" & BrokerCode)
            Else
                NestMessage.OMaddData(54001, Trim(UCase(MyMessage)))
            End If

            NestMessage.OMaddData(64056, UserIdBroker)

            NestMessage.OMaddData(54247, Trim(SourceUserId))
            NestMessage.OMaddData(32760, i & "," & arrcount)

            oNestNexusEngine.addRq(NestMessage, Callback, oContext)
            NestMessage = Nothing

        Next

    End Function

    ''' <summary>
    ''' Has the same message layout as ReqClientDelete but goes to the add_to_active route with a
    ''' CRq_Cb_Active callback, and it also sets om_count to the list length.
    ''' </summary>
    Public Function ReqClientsInActiveEntityList()
        Dim Callback As New CRq_Cb_Active
        Dim oContext As New Object

        Dim arrcount As Long
        Dim prog As Double

        arrcount = theFileUploadForm.lstValidationFine.Items.Count
        prog = theFileUploadForm.lstValidationFine.Items.Count

        Dim MyMessage As String
        Dim NameofArr() As String
        Dim i As Integer

        Dim rq As New OMRequest("add_to_active")

        om_count = arrcount

        For i = 0 To arrcount - 1

            Progress_Bar(prog, i + 1)

            MyMessage = theFileUploadForm.lstValidationFine.Items(i)

            If MyMessage = "" Then Continue For
            Dim NestMessage As New OMNM(rq.OMgetRqMsg)

            If theFileUploadForm.chkPostFixBroker.Checked Then
                NestMessage.OMaddData(54001, Trim(UCase(MyMessage)) & "-" & BrokerCode)
            Else
                NestMessage.OMaddData(54001, Trim(UCase(MyMessage)))
            End If

            NestMessage.OMaddData(64056, UserIdBroker)

            NestMessage.OMaddData(54247, Trim(SourceUserId))

            ' Unlike the other methods, 32760 also carries the original list text after the index
            ' and total, untrimmed and without the suffix. Entry abc at index 2 of 5 gives
            ' 2,5,abc.
            NestMessage.OMaddData(32760, i & "," & arrcount & "," & MyMessage)

            oNestNexusEngine.addRq(NestMessage, Callback, oContext)
            NestMessage = Nothing

        Next


    End Function

    ''' <summary>
    ''' Deletes users. The single-identifier entry goes under 31003 instead of 54001, on the
    ''' om_delete_user route, with a CRqCb_client callback and UserIdBroker in 64056.
    ''' </summary>
    Public Function ReqDealerDelete()
        Dim Callback As New CRqCb_client
        Dim oContext As New Object

        Dim arrcount As Long
        Dim prog As Double

        arrcount = theFileUploadForm.lstValidationFine.Items.Count
        prog = theFileUploadForm.lstValidationFine.Items.Count

        Dim MyMessage As String
        Dim NameofArr() As String
        Dim i As Integer

        Dim rq As New OMRequest("om_delete_user")

        ' The total stored in om_count counts blank entries that the loop skips.
        om_count = arrcount

        For i = 0 To arrcount - 1

            Progress_Bar(prog, i + 1)
            MyMessage = theFileUploadForm.lstValidationFine.Items(i)

            If MyMessage = "" Then Continue For
            Dim NestMessage As New OMNM(rq.OMgetRqMsg)

            If theFileUploadForm.chkPostFixBroker.Checked Then
                NestMessage.OMaddData(31003, Trim(UCase(MyMessage)) & "-" & BrokerCode)
            Else
                NestMessage.OMaddData(31003, Trim(UCase(MyMessage)))
            End If

            NestMessage.OMaddData(64056, UserIdBroker)

            NestMessage.OMaddData(54247, Trim(SourceUserId))
            NestMessage.OMaddData(32760, i & "," & arrcount)

            oNestNexusEngine.addRq(NestMessage, Callback, oContext)
            NestMessage = Nothing

        Next


    End Function

    Public Sub ReqDealerInvestorClientDelete()


        Try
            Dim Callback As New CRqCb_client
            Dim oContext As New Object

            Dim arrcount As Long
            Dim prog As Double

            arrcount = theFileUploadForm.lstValidationFine.Items.Count
            prog = theFileUploadForm.lstValidationFine.Items.Count

            Dim MyMessage As String
            Dim NameofArr() As String
            Dim i As Integer

            Dim rq As New OMRequest("om_delete_investor_client_fu")

            om_count = arrcount

            For i = 0 To arrcount - 1

                Progress_Bar(prog, i + 1)
                MyMessage = theFileUploadForm.lstValidationFine.Items(i)

                NameofArr = Split(MyMessage, "|")

                ' Only entries that contain no pipe are sent. A line that splits into two or more
                ' parts is dropped without a message but still counts in om_count and in the 32760
                ' total.
                If UBound(NameofArr) = 0 Then
                    Dim NestMessage As New OMNM(rq.OMgetRqMsg)
                    If theFileUploadForm.chkPostFixBroker.Checked Then
                        NestMessage.OMaddData(31003, Trim(UCase(NameofArr(0))) & "-" & BrokerCode)
                    Else
                        NestMessage.OMaddData(31003, Trim(UCase(NameofArr(0))))
                    End If

                    NestMessage.OMaddData(64056, UserIdBroker)

                    NestMessage.OMaddData(54247, Trim(SourceUserId))
                    NestMessage.OMaddData(32760, i & "," & arrcount)

                    oNestNexusEngine.addRq(NestMessage, Callback, oContext)
                    NestMessage = Nothing
                End If
            Next

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    '************
    '* ReqAutoAssignInvestorAccountUser() : Auto Request Function Call.
    '************
    Public Function ReqAutoAssignInvestorAccountUser(ByVal strrow As String)

        ' Builds and queues exactly one message from a row string supplied by the caller, with no
        ' progress update and no 32760 field. The row needs at least three pipe-separated parts:
        ' part 0 goes trimmed and uppercased to 54001, part 2 goes raw to 31003, and part 1 is
        ' ignored.
        Dim Callback As New CRqCbAuto
        Dim oContext As New Object

        Dim rq As New OMRequest("om_assign_accounts_to_user")
        Dim NestMessage As New OMNM(rq.OMgetRqMsg)

        Dim NameofArr() As String

        NameofArr = Split(strrow, "|")

        NestMessage.OMaddData(54001, Trim(UCase(NameofArr(0))))
        NestMessage.OMaddData(31003, NameofArr(2))

        oNestNexusEngine.addRq(NestMessage, Callback, oContext)
        NestMessage = Nothing

    End Function

    '************
    '* ReqAssignInvestorAccountUser() : User Assignment
    '************
    Public Function ReqAssignInvestorAccountUser()

        Dim Callback As New CRqCb
        Dim oContext As New Object
        Dim ArrayCount As Long
        Dim FilesDR() As DataRow
        Dim i As Integer
        Dim MyMessage As String
        Dim rq As New OMRequest("om_assign_accounts_to_user")
        Dim NestMessage As OMNM
        Dim NameofArr() As String

        ' strAutoLoad picks the source, either every row of FilesTable (Select with no filter
        ' returns all rows) or the validation list. ArrayCount holds the last index, not the
        ' count, so the loop bound is inclusive: four rows give ArrayCount 3 and i from 0 to 3,
        ' and an empty source gives -1 and no iterations.
        If strAutoLoad = True Then
            FilesDR = FilesTable.Select
            ArrayCount = FilesDR.Length - 1
        ElseIf strAutoLoad = False Then
            ArrayCount = theFileUploadForm.lstValidationFine.Items.Count - 1
        End If


        For i = 0 To ArrayCount
            If strAutoLoad = True Then
                ' In auto-load mode the line text comes from the FileRows column of each row.
                MyMessage = FilesDR(i)("FileRows").ToString
            ElseIf strAutoLoad = False Then
                MyMessage = theFileUploadForm.lstValidationFine.Items(i)
            End If

            If MyMessage = "" Then Continue For
            NestMessage = New OMNM(rq.OMgetRqMsg)
            NameofArr = Split(MyMessage, "|")

            ' Uses the same layout as ReqAutoAssignInvestorAccountUser: part 0 to 54001, part 2
            ' raw to 31003. There is no broker suffix, progress update or 32760 field, and an
            ' error propagates to the caller.
            NestMessage.OMaddData(54001, Trim(UCase(NameofArr(0))))
            NestMessage.OMaddData(31003, NameofArr(2))

            oNestNexusEngine.addRq(NestMessage, Callback, oContext)
            NestMessage = Nothing
        Next
    End Function

End Module
