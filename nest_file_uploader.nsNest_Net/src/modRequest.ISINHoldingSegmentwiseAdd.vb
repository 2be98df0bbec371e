' Sends one add-holdings request per row of File_To_DataTable. Rows marked VALIDATE_ERROR in
' column 0 are skipped. Every other row becomes an OMNM message filled from its columns and, when
' loaded, from HaircutTable. Each message goes to oNestNexusEngine.addRqDontStore, and all of them
' share one callback object and one context. Before anything is sent, the module-level counters
' resp_count_hold and lstUpdationFailure_hold are zeroed and om_count_hold is set to the row
' count, so each batch starts from fresh values.
Imports com.prideren.omne.om

Partial Module modRequest

#Region "Holding Segmentwise for Add Button of File Upload"
    Public Sub ReqISINHoldingSegmentwise_add()
        Try
            ' One callback instance and one context object serve every request in this batch.
            Dim ImRqCb As New CRqCbDontStore_Hold
            Dim oContext As Object = New Object
            resp_count_hold = 0
            lstUpdationFailure_hold = 0
            Dim array_len As Integer
            Dim intCount As Integer
            array_len = File_To_DataTable.Rows.Count
            Dim int_array_len As Integer
            int_array_len = File_To_DataTable.Rows.Count
            Dim array_val As Double
            array_val = array_len
            ' om_count_hold holds the full row count, which includes rows later skipped as
            ' VALIDATE_ERROR.
            om_count_hold = array_len
            resp_count_hold = 0
            Dim ab_Str_OM As String = "om_add_holdings_fu"
            Dim objMessageHold As OMRequest
            Dim objulomsgHold As OMNM

            ' The OMRequest is built once, and each row's OMNM starts from its OMgetRqMsg.
            objMessageHold = New OMRequest(ab_Str_OM)

            For int_array_pos As Integer = 0 To (array_len - 1)
                ' DoEvents lets the form repaint between rows. Progress is reported one-based, so
                ' row 0 of 5 shows as 1 of 5.
                Application.DoEvents()
                Call Progress_Bar(array_val, int_array_pos + 1)
                Dim Quantity As Double = 0
                ' Skipped rows still advance the progress bar and stay in the total sent with each
                ' request.
                If (File_To_DataTable.Rows(int_array_pos).Item(0) <> "VALIDATE_ERROR") Then
                    objulomsgHold = New OMNM(objMessageHold.OMgetRqMsg)

                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        ' With the checkbox ticked, the code is trimmed, upper-cased and suffixed,
                        ' so " ab12 " with BrokerCode "XY" becomes "AB12-XY".
                        objulomsgHold.OMaddData(54001, Trim(UCase(File_To_DataTable.Rows(int_array_pos).Item(0))) & "-" & BrokerCode)
                    Else
                        objulomsgHold.OMaddData(54001, Trim(UCase(File_To_DataTable.Rows(int_array_pos).Item(0))))
                    End If

                    ' Columns 11, 12 and 13 each add a 63001/10100 pair when non-empty, so a row
                    ' can carry up to three pairs, in that order.
                    If (File_To_DataTable.Rows(int_array_pos).Item(11) <> "") Then
                        objulomsgHold.OMaddData(63001, "bse_cm")
                        objulomsgHold.OMaddData(10100, File_To_DataTable.Rows(int_array_pos).Item(11))
                    End If
                    If (File_To_DataTable.Rows(int_array_pos).Item(12) <> "") Then
                        objulomsgHold.OMaddData(63001, "nse_cm")
                        objulomsgHold.OMaddData(10100, File_To_DataTable.Rows(int_array_pos).Item(12))
                    End If

                    If (File_To_DataTable.Rows(int_array_pos).Item(13) <> "") Then
                        objulomsgHold.OMaddData(63001, "mcx_cm")
                        objulomsgHold.OMaddData(10100, File_To_DataTable.Rows(int_array_pos).Item(13))
                    End If

                    ' The quantity is Val of column 3 floored, so "12.9" gives 12 and non-numeric
                    ' text gives 0. Tag 64297 repeats it unless column 6 is exactly "0", which
                    ' means an empty column 6 also adds it.
                    If File_To_DataTable.Rows(int_array_pos).Item(4) = "CASH" Or File_To_DataTable.Rows(int_array_pos).Item(4) = "MTF" Then
                        objulomsgHold.OMaddData(64044, Math.Floor(Val(File_To_DataTable.Rows(int_array_pos).Item(3))))
                        If File_To_DataTable.Rows(int_array_pos).Item(6) <> "0" Then
                            objulomsgHold.OMaddData(64297, Math.Floor(Val(File_To_DataTable.Rows(int_array_pos).Item(3))))
                        End If
                    End If

                    ' This follows the same pattern as the CASH/MTF block, using column 9 and tags
                    ' 64300/64301.
                    If File_To_DataTable.Rows(int_array_pos).Item(10) = "FO" Then
                        objulomsgHold.OMaddData(64300, Math.Floor(Val(File_To_DataTable.Rows(int_array_pos).Item(9))))
                        If File_To_DataTable.Rows(int_array_pos).Item(6) <> "0" Then
                            objulomsgHold.OMaddData(64301, Math.Floor(Val(File_To_DataTable.Rows(int_array_pos).Item(9))))
                        End If
                    End If

                    ' This follows the same pattern again, using column 7 and tags 64461/64462.
                    If File_To_DataTable.Rows(int_array_pos).Item(8) = "CUR" Then
                        objulomsgHold.OMaddData(64461, Math.Floor(Val(File_To_DataTable.Rows(int_array_pos).Item(7))))
                        If File_To_DataTable.Rows(int_array_pos).Item(6) <> "0" Then
                            objulomsgHold.OMaddData(64462, Math.Floor(Val(File_To_DataTable.Rows(int_array_pos).Item(7))))
                        End If
                    End If

                    ' An empty ISIN in column 2 adds no haircut tags at all. When HaircutDS is
                    ' Nothing, fixed "1" defaults are used instead of a lookup.
                    If Not HaircutDS Is Nothing Then
                        If File_To_DataTable.Rows(int_array_pos).Item(4) = "MTF" Then
                            If File_To_DataTable.Rows(int_array_pos).Item(2) <> "" Then
                                Dim foundHairCuts() As DataRow
                                ' Single quotes in the ISIN are doubled so the Select filter
                                ' expression still parses. Each matching MTF row adds its own
                                ' 64172 entry.
                                foundHairCuts = HaircutTable.Select("ISIN='" & Trim(File_To_DataTable.Rows(int_array_pos).Item(2)).Replace("'", "''") & "' AND Segment = 'MTF'")
                                If foundHairCuts.Length > 0 Then
                                    For i As Integer = 0 To foundHairCuts.Length - 1
                                        objulomsgHold.OMaddData(64172, foundHairCuts(i).Item("Haircut").ToString())
                                    Next
                                Else
                                    objulomsgHold.OMaddData(64172, "1")
                                End If
                            End If

                        Else
                            If File_To_DataTable.Rows(int_array_pos).Item(2) <> "" Then
                                Dim foundHairCuts() As DataRow
                                foundHairCuts = HaircutTable.Select("ISIN='" & Trim(File_To_DataTable.Rows(int_array_pos).Item(2)).Replace("'", "''") & "'")
                                ' Each segment's haircut starts at 1.0 and is overwritten by a
                                ' matching row, and the last match for a segment wins. For
                                ' example, an ISIN with CASH 0.8 and FO 0.9 but no CUR row sends
                                ' "0.8", "0.9" and "1".
                                Dim CASHcount As Double = 1.0
                                Dim FOcount As Double = 1.0
                                Dim CDScount As Double = 1.0
                                If foundHairCuts.Length > 0 Then
                                    For i As Integer = 0 To foundHairCuts.Length - 1
                                        If (foundHairCuts(i).Item("Segment").ToString() = "CASH") Then
                                            CASHcount = foundHairCuts(i).Item("Haircut").ToString
                                        ElseIf (foundHairCuts(i).Item("Segment").ToString() = "FO") Then
                                            FOcount = foundHairCuts(i).Item("Haircut").ToString
                                        ElseIf (foundHairCuts(i).Item("Segment").ToString() = "CUR") Then
                                            CDScount = foundHairCuts(i).Item("Haircut").ToString
                                        End If
                                    Next
                                    objulomsgHold.OMaddData(64172, CStr(CASHcount))
                                    objulomsgHold.OMaddData(41375, CStr(FOcount))
                                    objulomsgHold.OMaddData(41483, CStr(CDScount))
                                Else
                                    objulomsgHold.OMaddData(64172, "1")
                                    objulomsgHold.OMaddData(41375, "1")
                                    objulomsgHold.OMaddData(41483, "1")
                                End If
                            End If
                        End If
                    Else
                        ' With no haircut data, MTF rows get only 64172, while other rows get all
                        ' three haircut tags at "1".
                        If File_To_DataTable.Rows(int_array_pos).Item(4) = "MTF" Then
                            objulomsgHold.OMaddData(64172, "1")
                        Else
                            objulomsgHold.OMaddData(64172, "1")
                            objulomsgHold.OMaddData(41375, "1")
                            objulomsgHold.OMaddData(41483, "1")
                        End If
                    End If

                    ' The CASH/FO/CUR test runs first, so a row with MTF in column 4 but FO in
                    ' column 10 is sent as CNC. A row matching none of these gets neither tag.
                    If File_To_DataTable.Rows(int_array_pos).Item(4) = "CASH" Or File_To_DataTable.Rows(int_array_pos).Item(10) = "FO" Or File_To_DataTable.Rows(int_array_pos).Item(8) = "CUR" Then
                        objulomsgHold.OMaddData(64030, "CNC")
                        objulomsgHold.OMaddData(64182, "CNC")
                    ElseIf File_To_DataTable.Rows(int_array_pos).Item(4) = "MTF" Then
                        objulomsgHold.OMaddData(64030, "MTF")
                        objulomsgHold.OMaddData(64182, "MTF")
                    End If

                    ' An empty column 5 defaults to "1".
                    If (File_To_DataTable.Rows(int_array_pos).Item(5) <> "") Then
                        objulomsgHold.OMaddData(64170, File_To_DataTable.Rows(int_array_pos).Item(5))
                    Else
                        objulomsgHold.OMaddData(64170, "1")
                    End If

                    ' An empty column 6 defaults to "2".
                    If File_To_DataTable.Rows(int_array_pos).Item(6) <> "" Then
                        objulomsgHold.OMaddData(64171, File_To_DataTable.Rows(int_array_pos).Item(6))
                    Else
                        objulomsgHold.OMaddData(64171, "2")
                    End If

                    objulomsgHold.OMaddData(54247, Trim(SourceUserId))
                    objulomsgHold.OMaddData(64056, UserIdBroker)

                    ' This sends the zero-based position and the total, so the third of 10 rows
                    ' sends "2,10".
                    objulomsgHold.OMaddData(32760, CStr(int_array_pos) & "," & CStr(array_len))

                    Dim objulmsg_hold As OMRequest
                    ' The message is handed over with the shared callback and context, and the
                    ' local reference is dropped right after.
                    objulmsg_hold = oNestNexusEngine.addRqDontStore(objulomsgHold, ImRqCb, oContext)
                    objulomsgHold = Nothing
                Else

                End If
            Next
        Catch Mexp As Exception
            ' Any exception shows its message and ends the loop, and requests already submitted
            ' for earlier rows are not withdrawn.
            MsgBox(Mexp.Message)
        End Try
    End Sub
#End Region

End Module
