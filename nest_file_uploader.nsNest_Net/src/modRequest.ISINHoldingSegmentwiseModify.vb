' Builds and submits one holdings-modify request for each uploaded row not marked as a validation
' error. Each row of File_To_DataTable becomes a message built on a single shared request
' template. The message carries the client code, exchange security codes, a floored quantity, a
' haircut, product and segment tags, and the source user. It is handed to oNestNexusEngine.addRq
' along with one callback object shared by all rows. om_count_hold and resp_count_hold are set
' before any request is sent.
Partial Module modRequest

    Public Sub ReqISINHoldingSegmentwise_modify()
        Dim l_cb_RqCb_Hold As CRqCb_Hold
        Dim l_locdata As Object
        Dim i_row_count As Double
        Dim row_index As Integer
        Dim total_row_count As Integer
        Dim total_result_count As Integer
        Dim str_msg_rsp_buf As String
        Dim temp_seg_count As Integer

        Dim i_TotalQty As Integer

        Dim Segment_Account_Index As String
        Dim temp_str As String
        Dim rowArr() As Data.DataRow

        Dim bFoundSource As Boolean
        Dim bFoundAllocation As Boolean
        Dim bFound As Boolean

        Dim lRetval As Long

        Dim i_internalSrcUserIdCount As Integer

        Try
            l_cb_RqCb_Hold = New CRqCb_Hold
            l_locdata = New Object

            total_row_count = File_To_DataTable.Rows.Count
            temp_seg_count = File_To_DataTable.Rows.Count

            i_row_count = total_row_count
            ' om_count_hold is the number of rows that will actually be sent; for example, 10 rows
            ' with 3 validation errors gives 7.
            om_count_hold = total_row_count - lValidateErrorCount
            resp_count_hold = 0

            Dim query_string As String = "om_modify_holdings_fu"
            ' The template is created once, and each row builds a fresh OMNM from its request
            ' message.
            Dim oRequest As New com.prideren.omne.om.OMRequest(query_string)

            'executing requests in form of blocks----------
            For row_index = 0 To total_row_count - 1
                ' DoEvents lets the form repaint and handle input between rows during a long
                ' upload.
                System.Windows.Forms.Application.DoEvents()

                ' Progress is reported 1-based, so the last row reports the full count.
                Progress_Bar(i_row_count, row_index + 1)

                Dim idx_req As Double
                idx_req = 0
                ' Rows whose column 0 equals "VALIDATE_ERROR" are skipped and produce no request,
                ' although they still count towards the progress bar and the total in field 32760.
                If File_To_DataTable.Rows(row_index).Item(0) <> "VALIDATE_ERROR" Then

                    Dim omne As New com.prideren.omne.om.OMNM(oRequest.OMgetRqMsg())

                    If theFileUploadForm.chkPostFixBroker.Checked Then
                        ' With the checkbox ticked, the code is trimmed, uppercased and suffixed
                        ' with "-" and BrokerCode, so " ab12 " becomes "AB12-" followed by the
                        ' broker code.
                        omne.OMaddData(54001, Trim(UCase(File_To_DataTable.Rows(row_index).Item(0))) + "-" + BrokerCode)
                    Else
                        omne.OMaddData(54001, Trim(UCase(File_To_DataTable.Rows(row_index).Item(0))))
                    End If

                    ' Columns 7, 8 and 9 each add a 63001/10100 pair only when non-empty, so one
                    ' message can carry zero to three such pairs.
                    If File_To_DataTable.Rows(row_index).Item(7) <> "" Then
                        omne.OMaddData(63001, "bse_cm")
                        omne.OMaddData(10100, File_To_DataTable.Rows(row_index).Item(7))

                    End If

                    If File_To_DataTable.Rows(row_index).Item(8) <> "" Then
                        omne.OMaddData(63001, "nse_cm")
                        omne.OMaddData(10100, File_To_DataTable.Rows(row_index).Item(8))

                    End If

                    If File_To_DataTable.Rows(row_index).Item(9) <> "" Then
                        omne.OMaddData(63001, "mcx_cm")
                        omne.OMaddData(10100, File_To_DataTable.Rows(row_index).Item(9))

                    End If
                    ' Column 4 is the segment. Column 3 is floored through Val, so "12.9" sends
                    ' "12" and a non-numeric value sends "0". The second quantity field is skipped
                    ' only when column 6 is exactly "0", so an empty column 6 still adds it.
                    If File_To_DataTable.Rows(row_index).Item(4) = "CASH" Or File_To_DataTable.Rows(row_index).Item(4) = "MTF" Then
                        omne.OMaddData(64044, CStr(Math.Floor(Val(File_To_DataTable.Rows(row_index).Item(3)))))
                        If File_To_DataTable.Rows(row_index).Item(6) <> "0" Then
                            omne.OMaddData(64297, CStr(Math.Floor(Val(File_To_DataTable.Rows(row_index).Item(3)))))
                        End If
                    ElseIf File_To_DataTable.Rows(row_index).Item(4) = "FO" Then
                        omne.OMaddData(64300, CStr(Math.Floor(Val(File_To_DataTable.Rows(row_index).Item(3)))))
                        If File_To_DataTable.Rows(row_index).Item(6) <> "0" Then
                            omne.OMaddData(64301, CStr(Math.Floor(Val(File_To_DataTable.Rows(row_index).Item(3)))))
                        End If
                    ElseIf File_To_DataTable.Rows(row_index).Item(4) = "CUR" Then
                        omne.OMaddData(64461, CStr(Math.Floor(Val(File_To_DataTable.Rows(row_index).Item(3)))))
                        If File_To_DataTable.Rows(row_index).Item(6) <> "0" Then
                            omne.OMaddData(64462, CStr(Math.Floor(Val(File_To_DataTable.Rows(row_index).Item(3)))))
                        End If
                    End If

                    ' The string returned for the segment is converted with CInt and used as the
                    ' field id that carries the haircut.
                    Segment_Account_Index = Get_segmentAccount(File_To_DataTable.Rows(row_index).Item(4))
                    If Not (HaircutDS Is Nothing) Then
                        ' The lookup matches the trimmed ISIN from column 2 and the segment, and
                        ' only the first match is used. With no match, or with HaircutDS unset,
                        ' "1" is sent instead.
                        rowArr = HaircutTable.Select("ISIN='" & Trim(File_To_DataTable.Rows(row_index).Item(2)) & "' AND Segment = '" & File_To_DataTable.Rows(row_index).Item(4) & "'")
                        If (rowArr.Length > 0) Then
                            omne.OMaddData(CInt(Segment_Account_Index), rowArr(0)("Haircut").ToString())
                        Else
                            omne.OMaddData(CInt(Segment_Account_Index), "1")
                        End If
                    Else
                        omne.OMaddData(CInt(Segment_Account_Index), "1")
                    End If
                    ' CASH, FO and CUR send "CNC" in both fields and MTF sends "MTF"; any other
                    ' segment adds neither field.
                    If (File_To_DataTable.Rows(row_index).Item(4) = "CASH" Or File_To_DataTable.Rows(row_index).Item(4) = "FO" Or File_To_DataTable.Rows(row_index).Item(4) = "CUR") Then
                        omne.OMaddData(64030, "CNC")
                        omne.OMaddData(64182, "CNC")
                    Else
                        If File_To_DataTable.Rows(row_index).Item(4) = "MTF" Then
                            omne.OMaddData(64030, "MTF")
                            omne.OMaddData(64182, "MTF")
                        End If
                    End If
                    ' An empty column 5 defaults to "1", and an empty column 6 defaults to "2"
                    ' further down.
                    If File_To_DataTable.Rows(row_index).Item(5) <> "" Then
                        omne.OMaddData(64170, File_To_DataTable.Rows(row_index).Item(5))
                    Else
                        omne.OMaddData(64170, "1")
                    End If

                    If (File_To_DataTable.Rows(row_index).Item(6) <> "") Then
                        omne.OMaddData(64171, File_To_DataTable.Rows(row_index).Item(6))
                    Else
                        omne.OMaddData(64171, "2")
                    End If


                    ' MTF shares the CASH tags here, while FO and CUR each get their own; any
                    ' other segment adds none of these fields.
                    If File_To_DataTable.Rows(row_index).Item(4) = "CASH" Or File_To_DataTable.Rows(row_index).Item(4) = "MTF" Then
                        omne.OMaddData(10121, "HHOLD")
                        omne.OMaddData(63002, "CASH")
                    ElseIf File_To_DataTable.Rows(row_index).Item(4) = "FO" Then
                        omne.OMaddData(10121, "UPHOLD")
                        omne.OMaddData(63002, "FO")

                    ElseIf File_To_DataTable.Rows(row_index).Item(4) = "CUR" Then
                        omne.OMaddData(10121, "WITHOLD")
                        omne.OMaddData(63002, "CUR")
                    End If

                    omne.OMaddData(54247, Trim(SourceUserId))
                    omne.OMaddData(64056, UserIdBroker)

                    ' Sends "index,total" with a 0-based index, so the third of ten rows sends
                    ' "2,10".
                    omne.OMaddData(32760, row_index & "," & total_row_count)

                    Dim result As com.prideren.omne.om.OMRequest

                    ' Every row's request shares l_cb_RqCb_Hold and l_locdata, and the returned
                    ' result is not read.
                    result = oNestNexusEngine.addRq(omne, l_cb_RqCb_Hold, l_locdata)

                    omne = Nothing

                Else
                End If
            Next
        Catch ex As Exception
            ' An exception ends the loop at the current row, so the rows after it are never sent.
            MsgBox(ex.Message)
        End Try

    End Sub
End Module
