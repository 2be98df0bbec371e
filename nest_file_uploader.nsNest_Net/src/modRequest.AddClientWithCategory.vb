' Turns pipe-delimited client rows into account requests and queues them on the Nest engine. The
' rows come from the upload form's validated list or from the FilesTable data table. Each function
' builds one OMRequest template for its request name. For every row it uses, it creates an OMNM
' message from that template, adds tagged fields with OMaddData and passes the message to
' oNestNexusEngine.addRq, with one callback object and one context object shared by the whole
' batch. A value's column position decides its tag, and a few coded columns are expanded to text
' first; every message also carries tag 32760 with the row index and total, prefixed by the client
' id except in the RMS limits request. None of the functions sets a return value, so callers
' always get Nothing, and three of them report progress through Progress_Bar as each row is
' reached.
Imports com.prideren.omne.om
Imports nest_file_uploader.nsNest_Net.modGeneral
Imports com.prideren.omne.ose
Partial Module modRequest

#Region "Client Information API's"
    'This method is used to Get Client Information on Login.
    Function ReqClientPOAInformation() As Object

        ' Sends one om_modify_account_fu message per row of lstValidationFine, mapping columns 1
        ' to 10 to their tags and always setting 61607 to Y. Any exception leaves the loop and is
        ' only shown in a message box, so rows after the failing one are never queued.
        Try
            Dim strTraderid As String

            Dim oCRq_Cb As modCallBack.CRq_Cb

            Dim oContext As Object


            Dim arrtarget() As String

            Dim oRq As com.prideren.omne.om.OMRequest

            Dim OMNM As OMNM

            Dim initmsgseq As Integer

            Dim lstrmsgseq As Integer

            Dim lvrequest As com.prideren.omne.om.OMRequest

            Dim dblMax_Progress_Bar As Double


            oCRq_Cb = New modCallBack.CRq_Cb

            oContext = New Object

            ' One request template serves the whole batch; each row gets a fresh OMNM built from
            ' the template's message.
            oRq = New com.prideren.omne.om.OMRequest("om_modify_account_fu")

            initmsgseq = theFileUploadForm.lstValidationFine.Items.Count

            dblMax_Progress_Bar = theFileUploadForm.lstValidationFine.Items.Count

            ' om_count is set to the batch size before any request is queued.
            om_count = initmsgseq

            For lstrmsgseq = 0 To initmsgseq - 1

                ' Progress is reported 1-based before the row is built: with 3 rows the calls are
                ' (3,1), (3,2) and (3,3), so the last call reaches the maximum.
                Call Progress_Bar(dblMax_Progress_Bar, lstrmsgseq + 1)

                OMNM = New com.prideren.omne.om.OMNM(oRq.OMgetRqMsg)

                strTraderid = CStr(theFileUploadForm.lstValidationFine.Items(lstrmsgseq))

                ' Column 0 is the client id and must exist, while every later column is guarded by
                ' UBound, so a short row simply sends fewer tags instead of failing.
                arrtarget = Split(strTraderid, "|")

                ' With the postfix box checked the broker code is appended to the upper-cased id,
                ' e.g. " ab12 " with broker code X becomes AB12-X.
                If theFileUploadForm.chkPostFixBroker.Checked Then

                    OMNM.OMaddData(54001, Trim(UCase(arrtarget(0))) & "-" & BrokerCode)

                Else

                    OMNM.OMaddData(54001, Trim(UCase(arrtarget(0))))

                End If

                OMNM.OMaddData(61607, "Y")

                ' Column-to-tag mapping does not follow tag order: column 1 goes to 61608 but
                ' column 10 goes to 61609.
                If UBound(arrtarget) >= 1 Then

                    If Trim(arrtarget(1)) <> "" Then

                        OMNM.OMaddData(61608, Trim(arrtarget(1)))

                    End If

                End If

                If UBound(arrtarget) >= 2 Then

                    If Trim(arrtarget(2)) <> "" Then

                        OMNM.OMaddData(61610, Trim(arrtarget(2)))

                    End If

                End If

                If UBound(arrtarget) >= 3 Then

                    ' Date columns 3 and 9 are tested for emptiness before trimming, then passed
                    ' through convert_to_mmddyyyy, so a value made only of spaces still reaches
                    ' the converter.
                    If arrtarget(3) <> "" Then
                        'when passing converts to string to date() format
                        arrtarget(3) = convert_to_mmddyyyy(arrtarget(3))
                        OMNM.OMaddData(61611, Trim(arrtarget(3)))

                    End If

                End If

                If UBound(arrtarget) >= 4 Then

                    If Trim(arrtarget(4)) <> "" Then

                        OMNM.OMaddData(61614, Trim(arrtarget(4)))

                    End If

                End If

                If UBound(arrtarget) >= 5 Then

                    If Trim(arrtarget(5)) <> "" Then

                        OMNM.OMaddData(61612, Trim(arrtarget(5)))

                    End If

                End If

                If UBound(arrtarget) >= 6 Then

                    If Trim(arrtarget(6)) <> "" Then

                        OMNM.OMaddData(61617, Trim(arrtarget(6)))

                    End If

                End If

                If UBound(arrtarget) >= 7 Then

                    If Trim(arrtarget(7)) <> "" Then

                        OMNM.OMaddData(61613, Trim(arrtarget(7)))

                    End If

                End If

                If UBound(arrtarget) >= 8 Then

                    If Trim(arrtarget(8)) <> "" Then

                        OMNM.OMaddData(61615, Trim(arrtarget(8)))

                    End If

                End If

                If UBound(arrtarget) >= 9 Then

                    If arrtarget(9) <> "" Then
                        'when passing converts to string to date() format 
                        arrtarget(9) = convert_to_mmddyyyy(arrtarget(9))
                        OMNM.OMaddData(61616, Trim(arrtarget(9)))

                    End If

                End If

                If UBound(arrtarget) >= 10 Then

                    If Trim(arrtarget(10)) <> "" Then

                        OMNM.OMaddData(61609, Trim(arrtarget(10)))

                    End If

                End If

                OMNM.OMaddData(54247, Trim(SourceUserId))

                ' The batch key uses the upper-cased id without the broker postfix, then the
                ' 0-based index and the row count, e.g. AB12,0,3 for the first of three rows.
                OMNM.OMaddData(32760, Trim(UCase(arrtarget(0))) & "," & lstrmsgseq & "," & initmsgseq)

                ' All rows share one callback object and one context object.
                lvrequest = oNestNexusEngine.addRq(OMNM, oCRq_Cb, oContext)

                OMNM = Nothing

            Next

        Catch ex As Exception

            ' Only the message text is shown, and the loop is not resumed after it.
            MsgBox("ClientPOAInformation " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Builds add or modify account requests, chosen by strAdd being Add or Modify, from FilesTable
    ''' when strAutoLoad is True or from the validated list otherwise. With no Try block, an
    ''' exception from a row with too few columns goes to the caller and stops the batch.
    ''' </summary>
    Function AddClientInformationWithCategory(ByVal strAdd As String) As Object
        Dim strTraderid As String 'variable defined for storing values
        Dim oCRqCb As New modCallBack.CRqCb 'call back method is invoked using this variable
        Dim oContext As New Object
        Dim arrtarget(), arrtargetBranchList() As String 'array defined
        Dim strModify As String 'variable defined
        Dim dblMaxProgress_Bar As Double
        Dim initmsgseq, lstrmsgseq As Integer
        Dim dtatbl As DataRow() 'using this variable we fetch load file information to nest
        Dim strMainCat As String 'variable defined for storing values

        If strAdd = "Add" Then
            strModify = "om_add_account_fu"
        ElseIf strAdd = "Modify" Then
            strModify = "om_modify_account_fu"
        End If

        Dim lvrequest As com.prideren.omne.om.OMRequest

        Dim OMNM As OMNM
        Dim lintGenCount As Integer
        Dim lintgencounter As Integer
        Dim lintgentotal As Integer
        Dim strclientInfo As String

        Dim ArrMNM As Integer

        Dim oRq As New com.prideren.omne.om.OMRequest(strModify)

        ' DeclareArr is called with ClientInformation before the loops below read tags from
        ' ArrMNMClientInformation by column number.
        DeclareArr("ClientInformation")

        If strAutoLoad = True Then

            dtatbl = FilesTable.Select()

            initmsgseq = dtatbl.Length

        ElseIf strAutoLoad = False Then

            initmsgseq = theFileUploadForm.lstValidationFine.Items.Count

        End If
        ' The progress maximum is taken from the list count in both source modes.
        dblMaxProgress_Bar = theFileUploadForm.lstValidationFine.Items.Count


        For lstrmsgseq = 0 To initmsgseq - 1 Step 1

            Call Progress_Bar(dblMaxProgress_Bar, lstrmsgseq + 1)

            If strAutoLoad = True Then

                strclientInfo = dtatbl(lstrmsgseq)("FileRows").ToString

            ElseIf strAutoLoad = False Then

                strclientInfo = theFileUploadForm.lstValidationFine.Items(lstrmsgseq)

            End If

            ' Blank rows are skipped but still use up an index, so the indices in 32760 follow
            ' source positions rather than the count of sent messages.
            If strclientInfo <> "" Then

                Dim OMNM2 As OMNM
                OMNM2 = New OMNM(oRq.OMgetRqMsg)

                arrtarget = Split(strclientInfo, "|") 'splitting the values based on '|' symbol
                ' Columns 1 through 36 are walked, since column 0 is the id handled just below.
                Dim lngentotalcount As Long = 36

                If strAdd = "Add" Then
                    OMNM2.OMaddData(54001, Trim(UCase(arrtarget(0)))) 'adding clientid

                ElseIf strAdd = "Modify" Then 'checking for modify process

                    If theFileUploadForm.chkPostFixBroker.Checked = True Then 'postfix the client id
                        OMNM2.OMaddData(54001, Trim(UCase(arrtarget(0))) & "-" & BrokerCode)


                    Else

                        OMNM2.OMaddData(54001, Trim(UCase(arrtarget(0)))) 'adding clientid

                    End If

                End If

                If strAdd = "Add" Then 'checking for Add process

                    ' In Add mode every column from 1 to 36 goes out, blanks included, unless a
                    ' case below filters it. The generic branch reads arrtarget(ArrMNM) directly,
                    ' so Add rows need at least 37 fields; this includes columns 34 and 35 when
                    ' they are missing.
                    For ArrMNM = 1 To lngentotalcount

                        If ArrMNM = 16 Then

                            Select Case Trim(arrtarget(16))

                                Case "NRI"

                                    OMNM2.OMaddData(12007, "NRI")

                                Case "NI"

                                    OMNM2.OMaddData(12007, "Non-Institutional")

                                Case "I"

                                    OMNM2.OMaddData(12007, "Institutionals")

                                Case "FN"

                                    OMNM2.OMaddData(12007, "Foreign Nationals")

                            End Select


                        ElseIf ArrMNM = 21 Then

                            ' Status codes A, D, S and Q become text under 54003; other values add
                            ' nothing.
                            Select Case Trim(arrtarget(21))

                                Case "A"

                                    OMNM2.OMaddData(54003, "Activated")

                                Case "D"

                                    OMNM2.OMaddData(54003, "Deactivated")

                                Case "S"

                                    OMNM2.OMaddData(54003, "Suspended")

                                Case "Q"

                                    OMNM2.OMaddData(54003, "Square-Off")


                            End Select

                        ElseIf ArrMNM = 33 Then

                            ' Only a SUPER_ADMIN with a non-blank column 33 picks the 64056 value;
                            ' in every other case UserIdBroker is sent.
                            If UBound(arrtarget) >= 33 AndAlso Str_UserType = "SUPER_ADMIN" AndAlso Trim(arrtarget(33)) <> "" Then

                                OMNM2.OMaddData(64056, Trim(arrtarget(33)))

                            Else

                                OMNM2.OMaddData(64056, UserIdBroker)

                            End If

                        ElseIf ArrMNM = 34 AndAlso UBound(arrtarget) >= 34 Then ' validation of the branch list field

                            ' Column 34 is a comma list, and each non-blank entry becomes its own
                            ' 64030 field, sent untrimmed, so " B1, B2" sends " B1" and " B2".
                            arrtargetBranchList = Split(arrtarget(34), ",")

                            If UBound(arrtargetBranchList) >= 0 Then

                                For listObject As Integer = 0 To UBound(arrtargetBranchList)


                                    If Trim(arrtargetBranchList(listObject)) <> "" Then

                                        OMNM2.OMaddData(64030, arrtargetBranchList(listObject))

                                    End If

                                Next listObject

                            End If

                        ElseIf ArrMNM = 35 AndAlso UBound(arrtarget) >= 35 Then 'validation of the segment field

                            Dim arrsegment() As String = Split(arrtarget(35), ",")

                            If UBound(arrsegment) >= 0 Then

                                For Iteration As Integer = 0 To UBound(arrsegment)

                                    If Trim(arrsegment(Iteration)) <> "" Then

                                        ' Each non-blank segment code is mapped through Segments
                                        ' and sent as a repeated 64021 field.
                                        OMNM2.OMaddData(64021, Segments(Trim(arrsegment(Iteration))))

                                    End If

                                Next Iteration

                            End If

                        Else

                            ' Remaining columns go under the tag held at the same index of
                            ' ArrMNMClientInformation.
                            OMNM2.OMaddData(ArrMNMClientInformation(ArrMNM), Trim(arrtarget(ArrMNM)))

                        End If
                    Next ArrMNM

                Else

                    ' In Modify mode a blank category or status column skips its case and falls to
                    ' the generic branch, which also skips blanks, so nothing is sent for it.
                    For ArrMNM = 1 To lngentotalcount

                        If ArrMNM = 16 And strAdd = "Modify" And Trim(arrtarget(ArrMNM)) <> "" Then

                            Select Case Trim(arrtarget(16))

                                Case "NRI"

                                    OMNM2.OMaddData(12007, "NRI")

                                Case "NI"

                                    OMNM2.OMaddData(12007, "Non-Institutional")

                                Case "I"

                                    OMNM2.OMaddData(12007, "Institutionals")

                                Case "FN"

                                    OMNM2.OMaddData(12007, "Foreign Nationals")

                            End Select

                        ElseIf ArrMNM = 21 And strAdd = "Modify" And Trim(arrtarget(ArrMNM)) <> "" Then

                            Select Case Trim(arrtarget(21))

                                Case "A"

                                    OMNM2.OMaddData(54003, "Activated")

                                Case "D"

                                    OMNM2.OMaddData(54003, "Deactivated")

                                Case "S"

                                    OMNM2.OMaddData(54003, "Suspended")

                                Case "Q"

                                    OMNM2.OMaddData(54003, "Square-Off")

                            End Select

                        ElseIf ArrMNM = 22 AndAlso UBound(arrtarget) >= 22 Then ' checking for equality of the arrtarget to postfix the broker code for sub broker code field

                            ' Sub-broker column 22 and referral column 23 take the same optional
                            ' broker postfix as the client id and are sent even when blank; with
                            ' the postfix on, a blank becomes a bare -code value.
                            If theFileUploadForm.chkPostFixBroker.Checked = True Then

                                OMNM2.OMaddData(13034, Trim(UCase(arrtarget(22))) & "-" & BrokerCode)

                            Else

                                OMNM2.OMaddData(13034, Trim(UCase(arrtarget(22))))

                            End If

                        ElseIf ArrMNM = 23 AndAlso UBound(arrtarget) >= 23 Then 'checking for equality of the arrtarget to postfix the broker code for referral broker code field

                            If theFileUploadForm.chkPostFixBroker.Checked = True Then

                                OMNM2.OMaddData(31003, Trim(UCase(arrtarget(23))) & "-" & BrokerCode)

                            Else

                                OMNM2.OMaddData(31003, Trim(UCase(arrtarget(23))))

                            End If

                        ElseIf ArrMNM = 34 AndAlso UBound(arrtarget) >= 34 Then ' validation of the branch list field

                            arrtargetBranchList = Split(arrtarget(34), ",")

                            If UBound(arrtargetBranchList) >= 0 Then

                                For listObject As Integer = 0 To UBound(arrtargetBranchList)

                                    If Trim(arrtargetBranchList(listObject)) <> "" Then

                                        OMNM2.OMaddData(64030, arrtargetBranchList(listObject))

                                    End If

                                Next listObject

                            End If

                        ElseIf ArrMNM = 35 AndAlso UBound(arrtarget) >= 35 Then 'validation of the segment field

                            Dim arrsegment() As String = Split(arrtarget(35), ",")

                            If UBound(arrsegment) >= 0 Then

                                For Iteration As Integer = 0 To UBound(arrsegment)

                                    If Trim(arrsegment(Iteration)) <> "" Then

                                        OMNM2.OMaddData(64021, Segments(Trim(arrsegment(Iteration))))

                                    End If

                                Next Iteration

                            End If

                        ElseIf strAdd = "Modify" And Trim(arrtarget(ArrMNM)) <> "" And ArrMNM <> 10 Then

                            ' Column 10 is never sent on Modify, and here the tag is read as text
                            ' and converted with CInt. Column 33 also lands here on Modify when it
                            ' is non-blank.
                            OMNM2.OMaddData(CInt(Trim(ArrMNMClientInformation(ArrMNM))), Trim(arrtarget(ArrMNM)))

                        End If

                    Next ArrMNM

                End If

                ' With a column 33 override nothing is added here; otherwise, outside Add mode
                ' (whose loop already added it), UserIdBroker is added as 64056.
                If UBound(arrtarget) >= 33 AndAlso Str_UserType = "SUPER_ADMIN" AndAlso Trim(arrtarget(33)) <> "" Then

                ElseIf strAdd <> "Add" Then

                    OMNM2.OMaddData(64056, UserIdBroker)

                End If

                ' Tag 54247 carries SourceUserId on every message of this batch.
                OMNM2.OMaddData(54247, Trim(SourceUserId))

                ' The key keeps the id's letter case, with no broker postfix, and only the whole
                ' string is trimmed, e.g. ab12,4,10.
                OMNM2.OMaddData(32760, Trim(arrtarget(0) & "," & lstrmsgseq & "," & initmsgseq))

                lvrequest = oNestNexusEngine.addRq(OMNM2, oCRqCb, oContext)


                OMNM2 = Nothing

            End If

        Next

    End Function

    ''' <summary>
    ''' Queues om_rms_limits_fu messages that carry only the RMS columns 37 to 39 of each validated
    ''' row, and any exception ends the batch in a message box.
    ''' </summary>
    Function ReqRMSCategoryClients() As Object

        Try

            Dim strTraderid As String


            Dim oCRqCb As New modCallBack.CRqCb

            Dim oContext As New Object

            Dim arrtarget() As String

            Dim dblMaxProgress_Bar As Double


            Dim lvrequest As com.prideren.omne.om.OMRequest

            Dim OMNM As OMNM

            Dim initmsgseq As Integer
            Dim lstrmsgseq As Integer

            Dim oRq As com.prideren.omne.om.OMRequest


            initmsgseq = theFileUploadForm.lstValidationFine.Items.Count

            dblMaxProgress_Bar = theFileUploadForm.lstValidationFine.Items.Count

            oRq = New com.prideren.omne.om.OMRequest("om_rms_limits_fu")

            For lstrmsgseq = 0 To initmsgseq - 1

                OMNM = New com.prideren.omne.om.OMNM(oRq.OMgetRqMsg)

                strTraderid = CStr(theFileUploadForm.lstValidationFine.Items(lstrmsgseq))

                Call Progress_Bar(dblMaxProgress_Bar, lstrmsgseq + 1)

                arrtarget = Split(strTraderid, "|")

                If theFileUploadForm.chkPostFixBroker.Checked = True Then

                    OMNM.OMaddData(54001, Trim(UCase(arrtarget(0))) & "-" & BrokerCode)

                Else

                    OMNM.OMaddData(54001, Trim(UCase(arrtarget(0))))

                End If

                ' Each RMS column is guarded by UBound, so rows shorter than 40 fields just leave
                ' out the missing limits; 13034 here comes from column 39, not from column 22 as
                ' in the account requests.
                If UBound(arrtarget) >= 37 Then

                    If Trim(arrtarget(37)) <> "" Then

                        OMNM.OMaddData(10101, Trim(arrtarget(37)))

                    End If

                End If

                If UBound(arrtarget) >= 38 Then

                    If Trim(arrtarget(38)) <> "" Then

                        OMNM.OMaddData(63002, Trim(arrtarget(38)))

                    End If

                End If
                If UBound(arrtarget) >= 39 Then

                    If Trim(arrtarget(39)) <> "" Then

                        OMNM.OMaddData(13034, Trim(arrtarget(39)))

                    End If

                End If

                OMNM.OMaddData(54247, Trim(SourceUserId))

                ' This key has no client id, only the index and count, e.g. 0,3 for the first of
                ' three rows.
                OMNM.OMaddData(32760, CStr(lstrmsgseq & "," & initmsgseq))

                lvrequest = oNestNexusEngine.addRq(OMNM, oCRqCb, oContext)

                OMNM = Nothing
            Next

        Catch ex As Exception

            MsgBox(ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Reads every FilesTable row and sends an account message built from fixed positions with no
    ''' column guards, so each non-blank row needs at least 25 fields or an exception reaches the
    ''' caller.
    ''' </summary>
    Function AddAutoClientInformation(ByVal strAdd As String) As Object


        Dim lngindex As Long 'variable defined for storing values
        Dim arrClientInfo() As String 'array defined
        Dim oCRqCb As New modCallBack.CRqCb 'call back method is invoked using this variable
        Dim oContext As New Object
        Dim strModify As String 'variable defined
        Dim dtatbl As DataRow() 'using this variable we fetch load file information to nest
        Dim strclientInfo As String


        dtatbl = FilesTable.Select()

        If strAdd = "Add" Then

            strModify = "om_add_account_fu"

        ElseIf strAdd = "Modify" Then

            strModify = "om_modify_account_fu"

        End If

        Dim oRq As New com.prideren.omne.om.OMRequest(strModify)

        ' ltotloopcount holds the table length, blank rows included.
        ltotloopcount = dtatbl.Length

        ' lngindex starts at the Long default of 0, and the loop runs while it is still inside the
        ' table.
        While Not (lngindex > dtatbl.Length - 1)

            strclientInfo = dtatbl(lngindex)("FileRows").ToString

            If strclientInfo <> "" Then

                Dim OMNM2 As OMNM

                OMNM2 = New OMNM(oRq.OMgetRqMsg)

                arrClientInfo = Split(strclientInfo, "|")

                ' 32760 carries "id,index,total" with the id trimmed as typed (54001 gets it
                ' upper-cased): CRqCb does sums on the part after the first comma, or on the whole
                ' key when there is none, so the key carries a numeric index and total.
                OMNM2.OMaddData(32760, Trim(arrClientInfo(0)) & "," & lngindex & "," & dtatbl.Length)

                ' Fields 1 to 24 follow at fixed positions, each trimmed except where noted, with
                ' no UBound checks.
                OMNM2.OMaddData(54001, Trim(UCase(arrClientInfo(0))))

                OMNM2.OMaddData(54002, Trim(arrClientInfo(1)))

                OMNM2.OMaddData(64053, Trim(UCase(arrClientInfo(2))))

                OMNM2.OMaddData(30004, Trim(arrClientInfo(3)))

                OMNM2.OMaddData(63211, Trim(arrClientInfo(4)))

                OMNM2.OMaddData(50110, Trim(arrClientInfo(5)))

                OMNM2.OMaddData(10046, Trim(arrClientInfo(6)))

                OMNM2.OMaddData(64950, Trim(arrClientInfo(7)))

                OMNM2.OMaddData(64952, Trim(arrClientInfo(8)))

                OMNM2.OMaddData(44516, Trim(arrClientInfo(9)))

                ' Column 10 is sent only when adding, matching the Modify rule in
                ' AddClientInformationWithCategory that never sends it.
                If strAdd = "Add" Then

                    OMNM2.OMaddData(64052, Trim(arrClientInfo(10)))

                End If

                OMNM2.OMaddData(64921, Trim(arrClientInfo(11)))

                OMNM2.OMaddData(64922, Trim(arrClientInfo(12)))

                OMNM2.OMaddData(64966, Trim(arrClientInfo(13)))

                OMNM2.OMaddData(54376, Trim(arrClientInfo(14)))

                ' Column 15 is the only field sent untrimmed.
                OMNM2.OMaddData(64916, arrClientInfo(15))


                ' Unknown category codes add no 12007 field, and the row is still sent.
                Select Case Trim(arrClientInfo(16))

                    Case "NRI"

                        OMNM2.OMaddData(12007, "NRI")

                    Case "NI"

                        OMNM2.OMaddData(12007, "Non-Institutional")

                    Case "I"

                        OMNM2.OMaddData(12007, "Institutionals")

                    Case "FN"

                        OMNM2.OMaddData(12007, "Foreign Nationals")

                End Select

                OMNM2.OMaddData(64953, Trim(arrClientInfo(17)))

                OMNM2.OMaddData(64955, Trim(arrClientInfo(18)))

                OMNM2.OMaddData(64911, Trim(arrClientInfo(19)))

                OMNM2.OMaddData(64954, Trim(arrClientInfo(20)))

                Select Case Trim(arrClientInfo(21))

                    Case "A"

                        OMNM2.OMaddData(54003, "Activated")

                    Case "D"

                        OMNM2.OMaddData(54003, "Deactivated")

                    Case "S"

                        OMNM2.OMaddData(54003, "Suspended")

                    Case "Q"

                        OMNM2.OMaddData(54003, "Square-Off")

                End Select

                ' Sub-broker and referral codes go out as written, with no broker postfix option.
                OMNM2.OMaddData(13034, Trim(arrClientInfo(22)))

                OMNM2.OMaddData(31003, Trim(arrClientInfo(23)))

                OMNM2.OMaddData(12014, Trim(arrClientInfo(24)))

                ' 64056 always carries UserIdBroker here: there is no SUPER_ADMIN override, and no
                ' 54247 tag is added.
                OMNM2.OMaddData(64056, UserIdBroker)

                Dim lvrequest As com.prideren.omne.om.OMRequest

                lvrequest = oNestNexusEngine.addRq(OMNM2, oCRqCb, oContext)

                OMNM2 = Nothing

            End If

            ' The increment sits outside the blank check so blank rows cannot stall the loop. For
            ' example, four rows with the second blank send keys id,0,4, id,2,4 and id,3,4.
            lngindex = lngindex + 1

        End While
    End Function
#End Region

End Module
