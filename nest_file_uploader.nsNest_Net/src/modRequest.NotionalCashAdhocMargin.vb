' Turns validated upload rows into OM request messages, one message per row except for the scrip
' basket, which puts every row into a single message. Each function reads its rows either from the
' pipe-delimited lines in theFileUploadForm.lstValidationFine or from the module-level
' File_To_DataTable. For each row it builds a message from the template returned by OMgetRqMsg and
' fills it with tagged fields. Every message is then queued on oNestNexusEngine with a single
' callback object that is shared by all rows of that call. Progress_Bar is advanced once per row
' before that row is processed. The form's broker-postfix checkbox and the module values
' BrokerCode and SourceUserId are read afresh for every message.
Imports com.prideren.omne.om

Partial Module modRequest
    ''' <summary>
    ''' Sends one message per list line. Column 0 goes under tag 54001, columns 1 to 3 are sent only
    ''' when non-blank, and column 4 is always sent. The function has no return type and no Return,
    ''' so callers always get Nothing.
    ''' </summary>
    Public Function ReqSingleCollateralValue()

        Try
            ' One callback and one state object serve every row of this call, so all responses
            ' come back to the same instance.
            Dim theCallBack As CRqCb = New CRqCb
            Dim theObject As Object = New Object
            Dim fine() As String
            Dim row_count As Integer = theFileUploadForm.lstValidationFine.Items.Count
            ' The count is also held as a Double because Progress_Bar takes the total as its first
            ' argument.
            Dim row_count_double As Double = theFileUploadForm.lstValidationFine.Items.Count
            Dim I As Integer
            Dim str As String

            ' This request is used only as a template; each row gets a fresh message from
            ' OMgetRqMsg inside the loop.
            Dim theRequest As OMRequest = New OMRequest("om_rms_limits_fu")

            For I = 0 To row_count - 1
                Dim theMessage As OMNM = New OMNM(theRequest.OMgetRqMsg)

                str = theFileUploadForm.lstValidationFine.Items(I)
                ' Progress is reported one-based, so after the last of 10 rows the bar shows 10 of
                ' 10.
                Call Progress_Bar(row_count_double, I + 1)
                ' The code indexes up to fine(4), so a line with fewer than five fields throws.
                ' Rows queued before that line stay queued, the Catch shows the error, and later
                ' rows are not sent.
                fine = Split(str, "|")

                ' With the box checked, an entry of " ab12 " is sent as "AB12-" followed by
                ' BrokerCode. Otherwise it is sent as just "AB12".
                If theFileUploadForm.chkPostFixBroker.Checked = True Then
                    theMessage.OMaddData(54001, Trim(UCase(fine(0))) & "-" & BrokerCode)
                Else
                    theMessage.OMaddData(54001, Trim(UCase(fine(0))))
                End If

                ' Blank optional columns are left out of the message entirely rather than sent as
                ' empty strings.
                If Trim(fine(1)) <> "" Then
                    theMessage.OMaddData(10101, Trim(fine(1)))
                End If

                If Trim(fine(2)) <> "" Then
                    theMessage.OMaddData(63002, Trim(fine(2)))
                End If

                If Trim(fine(3)) <> "" Then
                    theMessage.OMaddData(64030, Trim(fine(3)))
                End If

                ' Unlike columns 1 to 3, column 4 is added even when it is blank.
                theMessage.OMaddData(64286, Trim(fine(4)))

                theMessage.OMaddData(54247, Trim(SourceUserId))
                ' Tag 32760 carries the zero-based row index and the total. The third row of 10
                ' sends "2,10".
                theMessage.OMaddData(32760, I & "," & row_count)
                ' The returned request is not used afterwards. Responses are handled through
                ' theCallBack.
                Dim theNestReq As OMRequest = oNestNexusEngine.addRq(theMessage, theCallBack, theObject)
                theMessage = Nothing
            Next I

        Catch ex As Exception
            ' Any error stops the loop and is only shown to the user, so rows after the failing
            ' one are never queued.
            MsgBox(ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Works on the same list as ReqSingleCollateralValue, but column 1 is mandatory under tag
    ''' 64302. Columns 2 to 4 are optional and may even be missing from the line.
    ''' </summary>
    Public Function ReqNotionalCash()
        Try

            Dim theCallBack As CRqCb = New CRqCb
            Dim theObject As Object = New Object
            Dim fine() As String
            Dim row_count As Integer = theFileUploadForm.lstValidationFine.Items.Count
            Dim row_count_double As Double = theFileUploadForm.lstValidationFine.Items.Count
            Dim I As Integer
            Dim str As String

            Dim theRequest As OMRequest = New OMRequest("om_rms_limits_fu")

            For I = 0 To row_count - 1
                str = theFileUploadForm.lstValidationFine.Items(I)
                Call Progress_Bar(row_count_double, I + 1)
                fine = Split(str, "|")
                Dim theMessage As OMNM = New OMNM(theRequest.OMgetRqMsg)


                If theFileUploadForm.chkPostFixBroker.Checked = True Then
                    theMessage.OMaddData(54001, Trim(UCase(fine(0))) & "-" & BrokerCode)
                Else
                    theMessage.OMaddData(54001, Trim(UCase(fine(0))))
                End If


                ' This is the only column, besides column 0, that must be present. A line with no
                ' pipe at all throws here.
                theMessage.OMaddData(64302, Trim(fine(1)))

                ' UBound guards let short lines through. "ACC|100" has UBound 1, so only tags
                ' 54001 and 64302 are sent.
                If UBound(fine) >= 2 Then
                    If Trim(fine(2)) <> "" Then
                        theMessage.OMaddData(10101, Trim(fine(2)))
                    End If
                End If

                If UBound(fine) >= 3 Then
                    If Trim(fine(3)) <> "" Then
                        theMessage.OMaddData(63002, Trim(fine(3)))
                    End If
                End If

                If UBound(fine) >= 4 Then
                    If Trim(fine(4)) <> "" Then
                        theMessage.OMaddData(64030, Trim(fine(4)))
                    End If
                End If

                theMessage.OMaddData(54247, Trim(SourceUserId))
                theMessage.OMaddData(32760, I & "," & row_count)
                Dim theNestReq As OMRequest = oNestNexusEngine.addRq(theMessage, theCallBack, theObject)
                theMessage = Nothing
            Next I


        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' A DataTable version of ReqNotionalCash. Rows marked VALIDATE_ERROR in column 0 are skipped,
    ''' and the request name depends on the option chosen on the form.
    ''' </summary>
    Public Function ReqNotionalCash_dataset()

        Dim request_name As String = Nothing

        Try

            ' CRqCb_Response_count is used here and in the other DataTable functions, instead of
            ' the CRqCb used by the list-based functions.
            Dim theCallBack As CRqCb_Response_count = New CRqCb_Response_count

            Dim theObject As Object = New Object

            Dim row_count As Integer = File_To_DataTable.Rows.Count
            Dim table_row_count As Integer = File_To_DataTable.Rows.Count
            Dim row_count_double As Double = row_count


            Dim I As Integer

            ' The combo text is trimmed and upper-cased before comparing, so " notional cash"
            ' selects om_rms_limits_fu. "Incremental Notional Cash" selects the incremental
            ' validation request instead.
            If Trim(UCase(theFileUploadForm.cboOptions.Text)) = UCase("Notional Cash") Then
                request_name = "om_rms_limits_fu"
            ElseIf Trim(UCase(theFileUploadForm.cboOptions.Text)) = UCase("Incremental Notional Cash") Then
                request_name = "om_validate_incremental_notional_cash_fu"
            End If

            Dim theRequest As OMRequest = New OMRequest(request_name)


            For I = 0 To row_count - 1
                Call Progress_Bar(row_count_double, I + 1)
                ' Rows whose column 0 is exactly "VALIDATE_ERROR" are passed over, but they still
                ' count toward the progress bar and toward the total in tag 32760.
                If File_To_DataTable.Rows(I).Item(0) <> "VALIDATE_ERROR" Then
                    Dim theMessage As OMNM = New OMNM(theRequest.OMgetRqMsg)

                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        theMessage.OMaddData(54001, Trim(UCase(File_To_DataTable.Rows(I).Item(0))) & "-" & BrokerCode)
                    Else
                        theMessage.OMaddData(54001, Trim(UCase(File_To_DataTable.Rows(I).Item(0))))
                    End If

                    theMessage.OMaddData(64302, Trim(File_To_DataTable.Rows(I).Item(1)))

                    ' Column 5 is compared against the same thresholds as UBound(fine) in
                    ' ReqNotionalCash. A value of 3 lets columns 2 and 3 through but not column 4.
                    If File_To_DataTable.Rows(I).Item(5) >= 2 Then
                        If Trim(File_To_DataTable.Rows(I).Item(2)) <> "" Then
                            theMessage.OMaddData(10101, Trim(File_To_DataTable.Rows(I).Item(2)))
                        End If
                    End If

                    If File_To_DataTable.Rows(I).Item(5) >= 3 Then
                        If Trim(File_To_DataTable.Rows(I).Item(3)) <> "" Then
                            theMessage.OMaddData(63002, Trim(File_To_DataTable.Rows(I).Item(3)))
                        End If
                    End If

                    If File_To_DataTable.Rows(I).Item(5) >= 4 Then
                        If Trim(File_To_DataTable.Rows(I).Item(4)) <> "" Then
                            theMessage.OMaddData(64030, Trim(File_To_DataTable.Rows(I).Item(4)))
                        End If
                    End If

                    theMessage.OMaddData(54247, Trim(SourceUserId))
                    theMessage.OMaddData(32760, I & "," & row_count)
                    ' Messages from this function are queued with addRqDontStore, not addRq.
                    Dim theNestReq As OMRequest = oNestNexusEngine.addRqDontStore(theMessage, theCallBack, theObject)
                    theMessage = Nothing
                End If
            Next I

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Has the same shape as ReqNotionalCash_dataset, but uses a fixed incremental adhoc request
    ''' and carries one more optional column. The threshold count sits in column 6 because columns 1
    ''' to 5 hold data.
    ''' </summary>
    Public Function ReqIncrementalAdhocMargin()

        Try

            Dim theCallBack As CRqCb_Response_count = New CRqCb_Response_count



            Dim theObject As Object = New Object

            Dim row_count As Integer = File_To_DataTable.Rows.Count
            Dim table_row_count As Integer = File_To_DataTable.Rows.Count
            Dim row_count_double As Double = row_count


            Dim I As Integer

            Dim theRequest As OMRequest = New OMRequest("om_validate_incremental_adhoc_fu")

            For I = 0 To row_count - 1
                Call Progress_Bar(row_count_double, I + 1)
                If File_To_DataTable.Rows(I).Item(0) <> "VALIDATE_ERROR" Then
                    Dim theMessage As OMNM = New OMNM(theRequest.OMgetRqMsg)

                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        theMessage.OMaddData(54001, Trim(UCase(File_To_DataTable.Rows(I).Item(0))) & "-" & BrokerCode)
                    Else
                        theMessage.OMaddData(54001, Trim(UCase(File_To_DataTable.Rows(I).Item(0))))
                    End If

                    ' Column 1 goes under tag 64158 here, where the notional cash functions use
                    ' tag 64302.
                    theMessage.OMaddData(64158, Trim(File_To_DataTable.Rows(I).Item(1)))


                    ' Column 6 gates columns 2 to 5. For example, a value of 4 sends columns 2, 3
                    ' and 4 when they are non-blank, and skips column 5.
                    If File_To_DataTable.Rows(I).Item(6) >= 2 Then
                        If Trim(File_To_DataTable.Rows(I).Item(2)) <> "" Then
                            theMessage.OMaddData(10101, Trim(File_To_DataTable.Rows(I).Item(2)))
                        End If
                    End If

                    If File_To_DataTable.Rows(I).Item(6) >= 3 Then
                        If Trim(File_To_DataTable.Rows(I).Item(3)) <> "" Then
                            theMessage.OMaddData(63002, Trim(File_To_DataTable.Rows(I).Item(3)))
                        End If
                    End If

                    If File_To_DataTable.Rows(I).Item(6) >= 4 Then
                        If Trim(File_To_DataTable.Rows(I).Item(4)) <> "" Then
                            theMessage.OMaddData(64030, Trim(File_To_DataTable.Rows(I).Item(4)))
                        End If
                    End If

                    ' This fifth optional column, sent under tag 64282, exists only in the
                    ' incremental adhoc upload.
                    If File_To_DataTable.Rows(I).Item(6) >= 5 Then
                        If Trim(File_To_DataTable.Rows(I).Item(5)) <> "" Then
                            theMessage.OMaddData(64282, Trim(File_To_DataTable.Rows(I).Item(5)))
                        End If
                    End If


                    theMessage.OMaddData(54247, Trim(SourceUserId))
                    theMessage.OMaddData(32760, I & "," & row_count)
                    Dim theNestReq As OMRequest = oNestNexusEngine.addRqDontStore(theMessage, theCallBack, theObject)
                    theMessage = Nothing
                End If
            Next I

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Identical to ReqNotionalCash_dataset except for two things: column 1 is sent under tag
    ''' 64158, and the request name is always om_rms_limits_fu regardless of the combo selection.
    ''' </summary>
    Public Function ReqAdhocMargin()

        Try

            Dim theCallBack As CRqCb_Response_count = New CRqCb_Response_count

            Dim theObject As Object = New Object

            Dim row_count As Integer = File_To_DataTable.Rows.Count
            Dim table_row_count As Integer = File_To_DataTable.Rows.Count
            Dim row_count_double As Double = row_count


            Dim I As Integer

            Dim theRequest As OMRequest = New OMRequest("om_rms_limits_fu")

            For I = 0 To row_count - 1
                Call Progress_Bar(row_count_double, I + 1)
                If File_To_DataTable.Rows(I).Item(0) <> "VALIDATE_ERROR" Then
                    Dim theMessage As OMNM = New OMNM(theRequest.OMgetRqMsg)

                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        theMessage.OMaddData(54001, Trim(UCase(File_To_DataTable.Rows(I).Item(0))) & "-" & BrokerCode)
                    Else
                        theMessage.OMaddData(54001, Trim(UCase(File_To_DataTable.Rows(I).Item(0))))
                    End If

                    ' Column 5 is the threshold count, so only columns 2 to 4 are optional data
                    ' here.
                    theMessage.OMaddData(64158, Trim(File_To_DataTable.Rows(I).Item(1)))

                    If File_To_DataTable.Rows(I).Item(5) >= 2 Then
                        If Trim(File_To_DataTable.Rows(I).Item(2)) <> "" Then
                            theMessage.OMaddData(10101, Trim(File_To_DataTable.Rows(I).Item(2)))
                        End If
                    End If

                    If File_To_DataTable.Rows(I).Item(5) >= 3 Then
                        If Trim(File_To_DataTable.Rows(I).Item(3)) <> "" Then
                            theMessage.OMaddData(63002, Trim(File_To_DataTable.Rows(I).Item(3)))
                        End If
                    End If

                    If File_To_DataTable.Rows(I).Item(5) >= 4 Then
                        If Trim(File_To_DataTable.Rows(I).Item(4)) <> "" Then
                            theMessage.OMaddData(64030, Trim(File_To_DataTable.Rows(I).Item(4)))
                        End If
                    End If


                    theMessage.OMaddData(54247, Trim(SourceUserId))
                    theMessage.OMaddData(32760, I & "," & row_count)
                    Dim theNestReq As OMRequest = oNestNexusEngine.addRqDontStore(theMessage, theCallBack, theObject)
                    theMessage = Nothing
                End If
            Next I

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Builds one basket message out of every list line, adds basket-level fields taken from the
    ''' form, and queues it once. There is no Try block, so errors reach the caller.
    ''' </summary>
    Public Function ReqBSEScripBasket()


        ' This function uses the CRqCb_Response_count_OnlyOne callback type, since only a single
        ' message is sent.
        Dim theCallBack As CRqCb_Response_count_OnlyOne = New CRqCb_Response_count_OnlyOne
        Dim theObject As Object = New Object
        Dim fine() As String
        Dim row_count As Integer = theFileUploadForm.lstValidationFine.Items.Count
        Dim row_count_double As Double = theFileUploadForm.lstValidationFine.Items.Count
        Dim I As Integer
        Dim str As String

        Dim theRequest As OMRequest = New OMRequest("om_add_scrip_basket_fu")

        ' The message is created once, outside the loop, so every line's fields accumulate in the
        ' same message.
        Dim theMessage As OMNM = New OMNM(theRequest.OMgetRqMsg)

        For I = 0 To row_count - 1
            str = theFileUploadForm.lstValidationFine.Items(I)
            Call Progress_Bar(row_count_double, I + 1)
            fine = Split(str, "|")
            ' Each line adds one pair of tags 10100 and 54103. Five lines produce five repeated
            ' pairs, in list order.
            theMessage.OMaddData(10100, Trim(fine(0)))
            theMessage.OMaddData(54103, Trim(fine(1)))
        Next
        ' The segment value is fixed to "bse_cm" and does not depend on any row.
        theMessage.OMaddData(63001, "bse_cm")
        theMessage.OMaddData(64028, Trim(theFileUploadForm.txtBasketName.Text))

        ' The basket percentage is optional and is omitted when the text box is blank.
        If Trim(theFileUploadForm.txtBasketPer.Text) <> "" Then
            theMessage.OMaddData(41340, Trim(theFileUploadForm.txtBasketPer.Text))
        End If

        theMessage.OMaddData(64030, Trim(theFileUploadForm.cmbProductCode.Text))

        theMessage.OMaddData(64056, UserIdBroker)
        theMessage.OMaddData(54247, Trim(SourceUserId))
        theMessage.OMaddData(32760, I & "," & row_count)

        ' resp_count is a module-level value; it is set to one less than the line count, e.g. 4
        ' for five lines, before the request is queued.
        resp_count = row_count - 1

        ' Exactly one request is queued for the whole basket, and it goes through addRq rather
        ' than addRqDontStore.
        Dim theNestReq As OMRequest = oNestNexusEngine.addRq(theMessage, theCallBack, theObject)
        theMessage = Nothing

    End Function

End Module
