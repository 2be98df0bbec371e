' Turns uploaded records into server requests: group deletions from the lines of the validated
' list box, SLBM trades from comma-separated rows, and OFS company, issue and broker application
' number range records from File_To_DataTable. Each method creates one OMRequest template by name.
' For every record it builds a fresh OMNM message from that template, adds tagged fields with
' OMaddData and the user ID, and queues the message with oNestNexusEngine.addRq. All messages in
' one batch share a single callback object and a single unique object. The DataTable methods skip
' rows whose first column is "VALIDATE_ERROR", and every method except the SLBM one updates
' Progress_Bar row by row.
Imports com.prideren

Partial Module modRequest

    ''' <summary>
    ''' Sends one rs_delete_allowed_group message for each pipe-separated line in lstValidationFine.
    ''' Fields 0 and 1 are required; a line without a pipe throws at arrRecord(1), and the outer
    ''' Catch then ends the whole loop, so later lines are not sent. Every later field is optional:
    ''' the UBound checks allow short lines, and blank fields are left out.
    ''' </summary>
    Public Sub ReqDeleteAllowedGroups()
        Try
            Dim objRqCb As New modCallBack.CRqCb
            ' The same unique object and callback object go to addRq for every line of this batch.
            Dim unique As New Object
            Dim arrRecord() As String
            Dim strGroupName As String
            Dim strDate As String
            Dim strText As String
            Dim dblTotrecords As Double
            dblTotrecords = theFileUploadForm.lstValidationFine.Items.Count
            Dim i As Integer = theFileUploadForm.lstValidationFine.Items.Count
            Dim j As Integer
            Dim OMReq = New omne.om.OMRequest("rs_delete_allowed_group")
            For j = 0 To i - 1
                ' Each line gets a new message built from the one template request created above
                ' the loop.
                Dim nm As New omne.om.OMNM(OMReq.OMgetRqMsg())
                strText = theFileUploadForm.lstValidationFine.Items.Item(j)
                ' Position is 1-based, so a list of 10 lines reports 1 through 10.
                Progress_Bar(dblTotrecords, j + 1)

                arrRecord = Split(strText, "|")
                nm.OMaddData(13034, Trim(arrRecord(0)))

                ' The branch below tests the value returned by Segments, not the raw text in field
                ' 1.
                strGroupName = Segments(Trim(arrRecord(1)))
                nm.OMaddData(63001, strGroupName)

                ' bse_cm lines use a shorter layout: only fields 3 and 5 are sent, and fields 2, 4
                ' and 6–9 are ignored even when present.
                If strGroupName = "bse_cm" Then

                    If UBound(arrRecord) >= 3 Then
                        If Trim(arrRecord(3)) <> "" Then
                            nm.OMaddData(63100, Trim(arrRecord(3)))
                        End If
                    End If
                    If UBound(arrRecord) >= 5 Then
                        If Trim(arrRecord(5)) <> "" Then
                            nm.OMaddData(10610, Trim(arrRecord(5)))
                        End If
                    End If

                Else
                    If UBound(arrRecord) >= 2 Then
                        If Trim(arrRecord(2)) <> "" Then
                            nm.OMaddData(10106, Trim(arrRecord(2)))
                        End If
                    End If

                    If UBound(arrRecord) >= 3 Then
                        If Trim(arrRecord(3)) <> "" Then
                            nm.OMaddData(3, Trim(arrRecord(3)))
                        End If
                    End If

                    If UBound(arrRecord) >= 4 Then
                        If Trim(arrRecord(4)) <> "" Then
                            nm.OMaddData(63006, Trim(arrRecord(4)))
                        End If
                    End If

                    If UBound(arrRecord) >= 5 Then
                        If Trim(arrRecord(5)) <> "" Then
                            nm.OMaddData(10610, Trim(arrRecord(5)))
                        End If
                    End If

                    If UBound(arrRecord) >= 6 Then
                        If Trim(arrRecord(6)) <> "" Then
                            ' Val reads the leading numeric part and gives 0 for non-numeric text,
                            ' so "12.5" sends "1250" and "abc" sends "0".
                            nm.OMaddData(66, CStr(Val(arrRecord(6)) * 100))
                        End If
                    End If

                    If UBound(arrRecord) >= 7 Then
                        If Trim(arrRecord(7)) <> "" Then
                            Dim newDate As Date
                            Dim arrtemp() As String
                            arrtemp = Split(Trim(arrRecord(7)), "/")
                            Try
                                ' The date field is read as day/month/year: part 0 is the day,
                                ' part 1 the month, part 2 the year. If it cannot be parsed, a
                                ' message box appears and the row is not sent.
                                newDate = New Date(CInt(arrtemp(2)), CInt(twoDigit(arrtemp(1))), CInt(twoDigit(arrtemp(0))))
                                ' The Date is converted to a culture-formatted string here, and
                                ' CDate parses it back below, so both conversions rely on the same
                                ' regional settings.
                                strDate = newDate
                            Catch ex As Exception
                                MsgBox(ex.Message)
                                ' Continue For drops the whole line, including fields already
                                ' added to nm, and moves to the next line; the progress bar has
                                ' already counted it.
                                Continue For
                            End Try
                            ' Both branches send tag 46002 from getDateBOE but apply different
                            ' fixed offsets. The ElseIf is the exact complement of the If, so
                            ' exactly one of them runs.
                            If Trim(strGroupName) <> "mcx_fo" Then
                                nm.OMaddData(46002, CStr(getDateBOE(CDate(Trim(strDate))) - 315513000L + 52200L))
                            ElseIf Trim(strGroupName) = "mcx_fo" Then
                                nm.OMaddData(46002, CStr(getDateBOE(CDate(Trim(strDate))) + 106199))
                            End If
                        End If

                    End If

                    If UBound(arrRecord) >= 8 Then
                        If Trim(arrRecord(8)) <> "" Then
                            nm.OMaddData(12003, Trim(arrRecord(8)))
                        End If
                    End If

                    If UBound(arrRecord) >= 9 Then
                        If Trim(arrRecord(9)) <> "" Then
                            nm.OMaddData(64030, Trim(arrRecord(9)))
                        End If
                    End If

                End If
                ' These trailer fields are added in both branches. Tag 32760 holds the zero-based
                ' index and the total, so the third of 10 lines sends "2,10".
                nm.OMaddData(54247, Trim(SourceUserId))
                nm.OMaddData(50100, CStr(getDateBOE(Now)))
                nm.OMaddData(32760, j & "," & i)

                Dim Rq As omne.om.OMRequest
                ' The returned request is not used further; the message reference is released once
                ' it is queued.
                Rq = oNestNexusEngine.addRq(nm, objRqCb, unique)
                nm = Nothing

            Next

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Each arrRow item is a comma-separated trade line. Columns 5 and 6 are looked up in
    ''' SLBMContractTable, and only lines with a match are sent, carrying the contract's Token.
    ''' Lines with no match are dropped without a message or a log entry. There is no Try here, so a
    ''' conversion error or a short line propagates to the caller and stops the rest of the batch.
    ''' </summary>
    Public Function ReqSLBMTrades(ByVal arrRow As ArrayList, ByVal strProductcode As String) As Object
        Dim objRqCb As New modCallBack.CRqCbSLBMTrades
        Dim unique As New Object
        Dim arrRecord() As String
        Dim totRecords As Double
        Dim totrecord As Integer
        Dim strtext As String
        totrecord = arrRow.Count
        totRecords = arrRow.Count
        Dim SerialNo As Long
        Dim i As Integer
        Dim token As String
        Dim dr() As DataRow
        Dim RecordsUploaded As Integer
        Dim RecordSkipped As Integer

        ' strRemarks is module-level state and is cleared at the start of each batch.
        strRemarks = ""
        Dim OMReq = New omne.om.OMRequest("om_publish_cf_positions_fu")
        RecordsUploaded = 0
        RecordSkipped = 0
        For i = 0 To totrecord - 1
            Dim nm As New omne.om.OMNM(OMReq.OMgetRqMsg())
            strtext = CType(arrRow.Item(i), String)
            arrRecord = Split(strtext, ",")
            ' Single quotes are doubled so a symbol such as A'B becomes 'A''B' and keeps the
            ' Select filter expression valid.
            dr = SLBMContractTable.Select("Symbol='" & Replace(Trim(arrRecord(5)), "'", "''") & "' AND Series='" & Replace(Trim(arrRecord(6)), "'", "''") & "'")
            If dr.Length > 0 Then
                ' If several contracts match, the first row's Token is used.
                token = dr(0).Item("Token").ToString()
                nm.OMaddData(54001, Trim(arrRecord(3)))
                nm.OMaddData(63001, "nse_slb")
                nm.OMaddData(10100, Trim(token))
                ' CType to Double throws on non-numeric text, unlike Val on the next line;
                ' "101.25" is sent as "10125".
                nm.OMaddData(10307, CType(CType(Trim(arrRecord(11)), Double) * 100, String))
                nm.OMaddData(63474, CStr(Val(arrRecord(9)) * 100))
                ' The string is converted to a number and Int rounds it down, so "7.9" sends 7.
                nm.OMaddData(10308, Int(Trim(arrRecord(8))))
                nm.OMaddData(10311, Trim(arrRecord(0)))
                nm.OMaddData(12003, Trim(arrRecord(10)))
                nm.OMaddData(31003, Trim(UCase(arrRecord(2))))
                nm.OMaddData(54211, "cf trades")
                nm.OMaddData(64030, Trim(strProductcode))
                nm.OMaddData(31003, Trim(UCase(arrRecord(2))))
                nm.OMaddData(50100, CStr(getDateBOE(Now)))
                nm.OMaddData(54247, Trim(SourceUserId))
                nm.OMaddData(64056, Trim(UserIdBroker))
                ' Unlike the group-delete batch, tag 32760 here has three parts: column 0, the
                ' zero-based index and the total, for example "X,0,5".
                nm.OMaddData(32760, Trim(arrRecord(0)) & "," & i & "," & totrecord)
                ' Counts only matched lines, so the logged total can be lower than arrRow.Count.
                RecordsUploaded += 1
                Dim Rq As omne.om.OMRequest
                Rq = oNestNexusEngine.addRq(nm, objRqCb, unique)
                nm = Nothing
            Else
                nm = Nothing
            End If
        Next
        ' The same upload count goes to both the short log and the full log.
        WriteLog("SLBM Trade File Upload with  " & RecordsUploaded & " Records", "")
        WritetoFullLog("SLBM Trade File Upload with  " & RecordsUploaded & " Records")
    End Function

    ''' <summary>
    ''' Queues an add_company or edit_company message for each valid row of File_To_DataTable;
    ''' strType is expected to be "Add" or "Modify". Columns 0 to 13 are sent in order as separate
    ''' tags, followed by the user ID.
    ''' </summary>
    Public Function ReqOFSAddModifyCompany(ByVal strType As String)
        Try

            Dim objRqCB As New modCallBack.CRq_Cb_ofs
            Dim unique As New Object
            Dim totrecord As Double
            Dim intTotRecord As Integer
            Dim i As Integer
            Dim strtext As String
            Dim intTotRecordValidationFine As Integer
            Dim omsString As String

            ' The total is read once before the loop and is used for both the loop bound and the
            ' progress bar.
            intTotRecord = File_To_DataTable.Rows.Count
            intTotRecordValidationFine = File_To_DataTable.Rows.Count
            totrecord = intTotRecord

            If strType = "Add" Then
                omsString = "add_company"
            ElseIf strType = "Modify" Then
                omsString = "edit_company"
            End If

            Dim OMReq = New omne.om.OMRequest(omsString)

            For i = 0 To intTotRecord - 1

                ' Progress is updated before the validation check, so skipped rows still move the
                ' bar.
                Progress_Bar(totrecord, i + 1)

                ' Validation results are marked in column 0 of each row, so this one comparison
                ' decides whether the row is sent.
                If File_To_DataTable.Rows(i).Item(0) <> "VALIDATE_ERROR" Then
                    Dim nm As New omne.om.OMNM(OMReq.OMgetRqMsg())

                    nm.OMaddData(64926, Trim(File_To_DataTable.Rows(i).Item(0)))
                    nm.OMaddData(64927, Trim(File_To_DataTable.Rows(i).Item(1)))

                    nm.OMaddData(54226, Trim(File_To_DataTable.Rows(i).Item(2)))
                    nm.OMaddData(30013, Trim(File_To_DataTable.Rows(i).Item(3)))

                    nm.OMaddData(44511, Trim(File_To_DataTable.Rows(i).Item(4)))
                    nm.OMaddData(44512, Trim(File_To_DataTable.Rows(i).Item(5)))
                    nm.OMaddData(44513, Trim(File_To_DataTable.Rows(i).Item(6)))
                    nm.OMaddData(44519, Trim(File_To_DataTable.Rows(i).Item(7)))
                    nm.OMaddData(44514, Trim(File_To_DataTable.Rows(i).Item(8)))
                    nm.OMaddData(44515, Trim(File_To_DataTable.Rows(i).Item(9)))

                    nm.OMaddData(44516, Trim(File_To_DataTable.Rows(i).Item(10)))
                    nm.OMaddData(50111, Trim(File_To_DataTable.Rows(i).Item(11)))
                    nm.OMaddData(50110, Trim(File_To_DataTable.Rows(i).Item(12)))

                    nm.OMaddData(10046, Trim(File_To_DataTable.Rows(i).Item(13)))
                    nm.OMaddData(54247, Trim(SourceUserId))

                    Dim Rq As omne.om.OMRequest
                    Rq = oNestNexusEngine.addRq(nm, objRqCB, unique)
                    nm = Nothing
                Else
                    ' Tracks the number of rows that passed validation: the starting total minus
                    ' each skipped row.
                    intTotRecordValidationFine = intTotRecordValidationFine - 1
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as the company upload but for OFS issue records, using add_company_ofs_issues
    ''' or edit_company_ofs_issues. Columns 0 and 1 are only used for the VALIDATE_ERROR check and
    ''' are not sent; columns 2 through 35 are. Some tags come from more than one consecutive column
    ''' (30021 from 7–8, 107 from 9–11, 55 from 12–13), so the number of tags differs from the
    ''' number of columns.
    ''' </summary>
    Public Function ReqOFSAddModifyCompanyIssue(ByVal strType As String)
        Try

            Dim objRqCB As New modCallBack.CRq_Cb_ofs
            Dim unique As New Object
            Dim totrecord As Double
            Dim intTotRecord As Integer
            Dim i As Integer
            Dim strtext As String
            Dim intTotRecordValidationFine As Integer
            Dim omsString As String

            intTotRecord = File_To_DataTable.Rows.Count
            intTotRecordValidationFine = File_To_DataTable.Rows.Count
            totrecord = intTotRecord

            If strType = "Add" Then
                omsString = "add_company_ofs_issues"
            ElseIf strType = "Modify" Then
                omsString = "edit_company_ofs_issues"
            End If

            Dim OMReq = New omne.om.OMRequest(omsString)

            For i = 0 To intTotRecord - 1

                Progress_Bar(totrecord, i + 1)

                If File_To_DataTable.Rows(i).Item(0) <> "VALIDATE_ERROR" Then
                    Dim nm As New omne.om.OMNM(OMReq.OMgetRqMsg())

                    nm.OMaddData(10610, Trim(File_To_DataTable.Rows(i).Item(2)))
                    nm.OMaddData(3, Trim(File_To_DataTable.Rows(i).Item(3)))

                    nm.OMaddData(63017, Trim(File_To_DataTable.Rows(i).Item(4)))
                    nm.OMaddData(10116, Trim(File_To_DataTable.Rows(i).Item(5)))
                    nm.OMaddData(13041, Trim(File_To_DataTable.Rows(i).Item(6)))
                    nm.OMaddData(30021, Trim(File_To_DataTable.Rows(i).Item(7)))

                    nm.OMaddData(30021, Trim(File_To_DataTable.Rows(i).Item(8)))
                    nm.OMaddData(107, Trim(File_To_DataTable.Rows(i).Item(9)))

                    nm.OMaddData(107, Trim(File_To_DataTable.Rows(i).Item(10)))
                    nm.OMaddData(107, Trim(File_To_DataTable.Rows(i).Item(11)))

                    nm.OMaddData(55, Trim(File_To_DataTable.Rows(i).Item(12)))
                    nm.OMaddData(55, Trim(File_To_DataTable.Rows(i).Item(13)))
                    nm.OMaddData(30024, Trim(File_To_DataTable.Rows(i).Item(14)))
                    nm.OMaddData(10027, Trim(File_To_DataTable.Rows(i).Item(15)))
                    nm.OMaddData(10303, Trim(File_To_DataTable.Rows(i).Item(16)))
                    nm.OMaddData(13004, Trim(File_To_DataTable.Rows(i).Item(17)))

                    nm.OMaddData(10046, Trim(File_To_DataTable.Rows(i).Item(18)))
                    nm.OMaddData(40001, Trim(File_To_DataTable.Rows(i).Item(19)))
                    nm.OMaddData(40002, Trim(File_To_DataTable.Rows(i).Item(20)))
                    nm.OMaddData(67, Trim(File_To_DataTable.Rows(i).Item(21)))

                    nm.OMaddData(64836, Trim(File_To_DataTable.Rows(i).Item(22)))
                    nm.OMaddData(64929, Trim(File_To_DataTable.Rows(i).Item(23)))
                    nm.OMaddData(64928, Trim(File_To_DataTable.Rows(i).Item(24)))
                    nm.OMaddData(54009, Trim(File_To_DataTable.Rows(i).Item(25)))
                    nm.OMaddData(64211, Trim(File_To_DataTable.Rows(i).Item(26)))
                    nm.OMaddData(66, Trim(File_To_DataTable.Rows(i).Item(27)))
                    nm.OMaddData(12019, Trim(File_To_DataTable.Rows(i).Item(28)))
                    nm.OMaddData(63005, Trim(File_To_DataTable.Rows(i).Item(29)))
                    nm.OMaddData(55460, Trim(File_To_DataTable.Rows(i).Item(30)))
                    nm.OMaddData(55461, Trim(File_To_DataTable.Rows(i).Item(31)))
                    nm.OMaddData(12020, Trim(File_To_DataTable.Rows(i).Item(32)))
                    ' Column 33 is the only optional column and is sent only when it is not blank;
                    ' all other columns are sent even when empty.
                    If Trim(File_To_DataTable.Rows(i).Item(33)) <> "" Then
                        nm.OMaddData(10100, Trim(File_To_DataTable.Rows(i).Item(33)))
                    End If
                    nm.OMaddData(63059, Trim(File_To_DataTable.Rows(i).Item(34)))
                    ' Column 35 supplies tag 63001 per row, whereas the group-delete and SLBM
                    ' batches derive or fix this value in code.
                    nm.OMaddData(63001, Trim(File_To_DataTable.Rows(i).Item(35)))
                    nm.OMaddData(54247, Trim(SourceUserId))

                    Dim Rq As omne.om.OMRequest
                    Rq = oNestNexusEngine.addRq(nm, objRqCB, unique)
                    nm = Nothing
                Else
                    intTotRecordValidationFine = intTotRecordValidationFine - 1
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Queues one set_broker_appno_range message for each valid row, sending columns 0 to 4 and
    ''' then the user ID. There is no add/modify choice here, so the request name is fixed.
    ''' </summary>
    Public Function ReqOFSBrokerAppNumRange()
        Try

            Dim objRqCB As New modCallBack.CRq_Cb_ofs
            Dim unique As New Object
            Dim totrecord As Double
            Dim intTotRecord As Integer
            Dim i As Integer
            Dim strtext As String
            Dim intTotRecordValidationFine As Integer

            intTotRecord = File_To_DataTable.Rows.Count
            intTotRecordValidationFine = File_To_DataTable.Rows.Count
            totrecord = intTotRecord

            Dim OMReq = New omne.om.OMRequest("set_broker_appno_range")

            For i = 0 To intTotRecord - 1

                Progress_Bar(totrecord, i + 1)

                ' A row flagged VALIDATE_ERROR in column 0 is skipped here, the same as in the
                ' company uploads, and its column 0 value is never sent.
                If File_To_DataTable.Rows(i).Item(0) <> "VALIDATE_ERROR" Then
                    Dim nm As New omne.om.OMNM(OMReq.OMgetRqMsg())
                    nm.OMaddData(64056, Trim(File_To_DataTable.Rows(i).Item(0)))
                    nm.OMaddData(63032, Trim(File_To_DataTable.Rows(i).Item(1)))
                    nm.OMaddData(40001, Trim(File_To_DataTable.Rows(i).Item(2)))
                    nm.OMaddData(40002, Trim(File_To_DataTable.Rows(i).Item(3)))
                    nm.OMaddData(63001, Trim(File_To_DataTable.Rows(i).Item(4)))

                    nm.OMaddData(54247, Trim(SourceUserId))

                    Dim Rq As omne.om.OMRequest
                    Rq = oNestNexusEngine.addRq(nm, objRqCB, unique)
                    nm = Nothing
                Else
                    intTotRecordValidationFine = intTotRecordValidationFine - 1
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function


End Module
