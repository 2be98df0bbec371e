' Turns each validated, pipe-delimited row in the upload form's list into one add-user or
' modify-user request and queues it on the engine. Each row gets a fresh message built from the
' one OMRequest, filled with numbered tags through OMaddData, and handed to oNestNexusEngine.addRq
' with a single callback and context object shared by all rows. Column positions decide each
' value's tag: some columns are special-cased, some are skipped, and the rest are looked up in
' ArrMNMDealerInformation by column index. Form check boxes and config values change what is
' added.
#If decDLL = "File" Then
Imports OmneStreamEngine
Imports OmneVerse
#End If
Imports Microsoft.VisualBasic
Imports System
Imports System.Math
Imports System.IO
Imports Microsoft.Office.Interop.Excel
Imports com.prideren.omne
Imports com.prideren.omne.om


Partial Module modRequest

    ''' <summary>
    ''' strAdd picks the mode: "Add" or "Modify" choose the request name and the branch below; any
    ''' other value leaves strReqVal unassigned, and each row then gets only the tags added outside
    ''' both branches.
    ''' </summary>
    Public Function ReqDealerInformation(ByVal strAdd As String)
        ' A single callback object and context object are passed to every addRq call in the loop.
        Dim oRqCb As New CRqCb_client()
        Dim oContext As Object
        oContext = New Object()
        Dim strReqVal As String
        If strAdd = "Add" Then
            strReqVal = "om_add_user_fu"
        ElseIf strAdd = "Modify" Then
            strReqVal = "om_modify_user_fu"
        End If
        Dim segmentsArray(), strAttributes(), dealerArray() As String
        Dim k As Integer
        Dim om_or_row As Integer, om_or_count As Long
        Dim traderCount As Double

        Dim ReqOM As New OMRequest(strReqVal)
        Dim rowData As String

        DeclareArr("DealerInformation")
        ' The row count is kept both as a Long for the loop bound and as a Double for
        ' Progress_Bar, and is also copied to the module-level om_count.
        om_or_count = theFileUploadForm.lstValidationFine.Items.Count
        traderCount = theFileUploadForm.lstValidationFine.Items.Count
        om_count = om_or_count

        For om_or_row = 0 To om_or_count - 1
            rowData = theFileUploadForm.lstValidationFine.Items.Item(om_or_row)
            ' The progress bar advances before the blank-row check, so skipped empty rows still
            ' count toward the total.
            Call Progress_Bar(traderCount, om_or_row + 1)
            If (rowData = "") Then
                Continue For
            End If
            ' A new message is made per row from the same OMRequest, so no tags carry over between
            ' rows.
            Dim Rqm As New om.OMNM(ReqOM.OMgetRqMsg)
            dealerArray = Split(rowData, "|")
            Dim col As Long
            ' col is the last column index present in this row; every loop below runs only up to
            ' it, so a row with fewer fields simply omits the later tags.
            col = UBound(dealerArray)
            Rqm.OMaddData(54247, Trim(SourceUserId))
            ' The first column is sent with the row's position and the total, e.g. "D1,4,10" for
            ' row index 4 of 10.
            Rqm.OMaddData(32760, Trim(dealerArray(0)) + "," + CStr(om_or_row) + "," + CStr(om_or_count))

            If UBound(dealerArray) >= 26 Then
                If dealerArray(26) <> "" Then
                    ' Column 26 is rewritten in place before the column loops run, so the generic
                    ' mapping later sends the converted date rather than the raw text.
                    dealerArray(26) = convert_to_mmddyyyy(dealerArray(26))
                End If
            End If

            If strAdd = "Add" Then
                ' Tag 54376 defaults to "2" when column 33 is absent or blank; otherwise the
                ' column's value is sent untrimmed.
                If (UBound(dealerArray) >= 33 AndAlso Trim(dealerArray(33)) = "") Or UBound(dealerArray) < 33 Then
                    Rqm.OMaddData(54376, "2")
                ElseIf UBound(dealerArray) >= 33 AndAlso Trim(dealerArray(33)) <> "" Then
                    Rqm.OMaddData(54376, dealerArray(33))
                End If

                ' The same tag is added four times, so the message carries a list of values under
                ' one key; "AU" joins them only when ENABLE_AU is "Y" in any case.
                Rqm.OMaddData(10109, "MKT")
                Rqm.OMaddData(10109, "L")
                Rqm.OMaddData(10109, "SL")
                Rqm.OMaddData(10109, "SL-M")
                Dim strVal As String
                ' strVal is preset to empty, so if the lookup leaves it unchanged "AU" is not
                ' added.
                strVal = ""
                fetche_config_value("ENABLE_AU", strVal)
                If UCase(strVal) = "Y" Then
                    Rqm.OMaddData(10109, "AU")
                End If
                If UBound(dealerArray) >= 16 Then
                    ' Column 16 is honoured only for a SUPER_ADMIN user with a non-empty value; in
                    ' every other case, including rows too short to have column 16, UserIdBroker
                    ' is sent.
                    If Str_UserType = "SUPER_ADMIN" And dealerArray(16) <> "" Then
                        Rqm.OMaddData(64056, Trim(dealerArray(16)))
                    Else
                        Rqm.OMaddData(64056, UserIdBroker)
                    End If
                Else
                    Rqm.OMaddData(64056, UserIdBroker)
                End If

                ' Preset to "Y", so if the lookup leaves strVal unchanged the column 3 value and
                ' the 63201 flag are sent. Column 3 reaches the message only here, because the
                ' generic branch excludes it in Add mode.
                strVal = "Y"
                fetche_config_value("GENERATE_PWD", strVal)
                If UCase(strVal) = "Y" Then
                    Rqm.OMaddData(30004, Trim(dealerArray(3)))
                    Rqm.OMaddData(63201, "Y")
                End If

                For k = 0 To col
                    If k = 2 Then
                        If theFileUploadForm.chkPostFixBroker.Checked = True Then
                            ' With the postfix box checked the value is uppercased and suffixed,
                            ' e.g. " dealer1 " becomes "DEALER1-" followed by BrokerCode.
                            Rqm.OMaddData(64053, Trim(UCase(dealerArray(2))) + "-" + BrokerCode)
                        Else
                            Rqm.OMaddData(64053, Trim(UCase(dealerArray(2))))
                        End If

                    ElseIf k = 7 Then
                        If theFileUploadForm.chkPostFixBroker.Checked = True Then
                            ' With the postfix box checked, "ADMIN" is sent unsuffixed and a blank
                            ' value sends nothing; without it the trimmed value is sent even when
                            ' blank.
                            If Trim(dealerArray(7)) <> "ADMIN" And Trim(dealerArray(7)) <> "" Then
                                Rqm.OMaddData(64060, Trim(dealerArray(7)) + "-" + BrokerCode)
                            ElseIf Trim(dealerArray(7)) = "ADMIN" Then
                                Rqm.OMaddData(64060, Trim(dealerArray(7)))
                            End If
                        Else
                            Rqm.OMaddData(64060, Trim(dealerArray(7)))
                        End If

                    ElseIf k = 9 Then
                        ' The comparison is case-insensitive; any text other than the four listed
                        ' labels adds no 63217 tag.
                        If UCase(dealerArray(9)) = "DMA ALGO" Then
                            Rqm.OMaddData(63217, "DMA-Algo")
                        ElseIf UCase(dealerArray(9)) = "DMA NON-ALGO" Then
                            Rqm.OMaddData(63217, "DMA-Non Algo")
                        ElseIf UCase(dealerArray(9)) = "MANUAL" Then
                            Rqm.OMaddData(63217, "manual")
                        ElseIf UCase(dealerArray(9)) = "PROGRAM" Then
                            Rqm.OMaddData(63217, "program")
                        End If

                    ElseIf k = 15 Then
                        ' A comma list becomes one 63212 tag per item, e.g. "A, B" gives "A" and
                        ' "B"; a blank column falls back to "TWS".
                        If Trim(dealerArray(15)) <> "" Then
                            Dim arrStrProduct() As String
                            arrStrProduct = Split(dealerArray(15), ",")

                            If UBound(arrStrProduct) = 0 Then
                                Rqm.OMaddData(63212, Trim(dealerArray(15)))
                            Else
                                For j = 0 To UBound(arrStrProduct)
                                    Rqm.OMaddData(63212, Trim(arrStrProduct(j)))
                                Next
                            End If
                        Else
                            Rqm.OMaddData(63212, "TWS")
                        End If

                    ElseIf k = 23 Then
                        ' In Add mode column 23 is sent even when blank.
                        Rqm.OMaddData(43438, dealerArray(23))

                    ElseIf k = 24 Then
                        ' Column 24 is never sent when adding.
                        Continue For

                    ElseIf k = 11 Then
                        ' Commas become pipes, e.g. "x,y" is sent as "x|y".
                        dealerArray(11) = Replace(Trim(dealerArray(11)), ",", "|")
                        Rqm.OMaddData(63215, Trim(dealerArray(11)))

                    ElseIf k = 31 Then
                        If UBound(dealerArray) >= 31 Then
                            If Trim(dealerArray(31)) <> "" Then
                                If theFileUploadForm.chkPostFixBroker.Checked = True Then
                                    Rqm.OMaddData(13034, Trim(UCase(dealerArray(31))) + "-" + BrokerCode)
                                Else
                                    Rqm.OMaddData(13034, Trim(UCase(dealerArray(31))))
                                End If

                            End If
                        End If
                    ElseIf k = 34 Then
                        ' This branch also reads columns 35 to 37, so a row that reaches column 34
                        ' must carry columns through 37. Paired values join as
                        ' "nse_mf:a|bse_mf:b"; a single value gets only its own prefix, and two
                        ' blanks send nothing.
                        If Trim(dealerArray(34)) <> "" And Trim(dealerArray(35)) <> "" Then
                            Rqm.OMaddData(61350, Trim("nse_mf:" + dealerArray(34) + "|bse_mf:" + dealerArray(35)))
                        ElseIf Trim(dealerArray(34)) <> "" Then
                            Rqm.OMaddData(61350, Trim("nse_mf:" + dealerArray(34)))
                        ElseIf Trim(dealerArray(35)) <> "" Then
                            Rqm.OMaddData(61350, Trim("bse_mf:" + dealerArray(35)))
                        End If
                        If Trim(dealerArray(36)) <> "" And Trim(dealerArray(37)) <> "" Then
                            Rqm.OMaddData(61351, Trim("nse_mf:" + dealerArray(36) + "|bse_mf:" + dealerArray(37)))
                        ElseIf Trim(dealerArray(36)) <> "" Then
                            Rqm.OMaddData(61351, Trim("nse_mf:" + dealerArray(36)))
                        ElseIf Trim(dealerArray(37)) <> "" Then
                            Rqm.OMaddData(61351, Trim("bse_mf:" + dealerArray(37)))
                        End If

                    ElseIf k <> 3 And k <> 16 And k <> 17 And k <> 23 And k <> 31 And k <> 33 And k <> 34 And k <> 35 And k <> 36 And k <> 37 And k <> 38 Then
                        If Trim(dealerArray(k)) <> "" Then
                            Rqm.OMaddData(ArrMNMDealerInformation(k), Trim(dealerArray(k)))
                        End If

                    End If
                Next
                ' A row with exactly 15 columns (indexes 0 to 14) has no column 15, so the product
                ' default "TWS" is added here instead.
                If col = 14 Then
                    Rqm.OMaddData(63212, "TWS")
                End If



            ElseIf strAdd = "Modify" Then
                ' In Modify mode tag 54376 is sent only when column 33 is present and non-blank;
                ' there is no default.
                If UBound(dealerArray) >= 33 Then
                    If Trim(dealerArray(33)) <> "" Then
                        Rqm.OMaddData(54376, dealerArray(33))
                    End If
                End If

                For k = 0 To col
                    If k = 0 Then
                        ' In Modify mode the first column identifies the user and takes the same
                        ' optional broker suffix.
                        If theFileUploadForm.chkPostFixBroker.Checked = True Then
                            Rqm.OMaddData(31003, Trim(UCase(dealerArray(0))) + "-" + BrokerCode)
                        Else
                            Rqm.OMaddData(31003, Trim(UCase(dealerArray(0))))
                        End If

                    ElseIf k = 2 Then
                        ' Column 2 is skipped when modifying; the jump lands on the label just
                        ' before Next.
                        GoTo continueForMOD
                    ElseIf k = 7 Then
                        ' Unlike Add, a blank column 7 sends nothing here.
                        If Trim(dealerArray(7)) <> "" Then
                            If theFileUploadForm.chkPostFixBroker.Checked = True Then
                                If Trim(dealerArray(7)) <> "ADMIN" And Trim(dealerArray(7)) <> "" Then
                                    Rqm.OMaddData(64060, Trim(dealerArray(7)) + "-" + BrokerCode)
                                ElseIf Trim(dealerArray(7)) = "ADMIN" Then
                                    Rqm.OMaddData(64060, Trim(dealerArray(7)))
                                End If
                            Else
                                Rqm.OMaddData(64060, Trim(dealerArray(7)))
                            End If

                        End If
                    ElseIf k = 9 Then
                        If UCase(dealerArray(9)) = "DMA ALGO" Then
                            Rqm.OMaddData(63217, "DMA-Algo")
                        ElseIf UCase(dealerArray(9)) = "DMA NON-ALGO" Then
                            Rqm.OMaddData(63217, "DMA-Non Algo")
                        ElseIf UCase(dealerArray(9)) = "MANUAL" Then
                            Rqm.OMaddData(63217, "manual")
                        ElseIf UCase(dealerArray(9)) = "PROGRAM" Then
                            Rqm.OMaddData(63217, "program")
                        End If
                    ElseIf k = 15 Then
                        If Trim(dealerArray(15)) <> "" Then
                            Dim arrStrProduct() As String
                            ' Only list items are uppercased: a single value is sent from the
                            ' original text, trimmed but with its case unchanged. A blank column
                            ' sends nothing in Modify mode.
                            arrStrProduct = Split(UCase(dealerArray(15)), ",")
                            If UBound(arrStrProduct) = 0 Then
                                Rqm.OMaddData(63212, Trim(dealerArray(15)))
                            Else
                                For j = 0 To UBound(arrStrProduct)
                                    Rqm.OMaddData(63212, Trim(arrStrProduct(j)))
                                Next
                            End If
                        End If

                    ElseIf k = 23 Then
                        If Trim(dealerArray(23)) <> "" Then
                            Rqm.OMaddData(43438, dealerArray(23))
                        End If

                    ElseIf k = 24 AndAlso Trim(dealerArray(24)) = "Y" Then
                        Rqm.OMaddData(43439, Trim(dealerArray(24)))


                    ElseIf k = 11 Then
                        If Trim(dealerArray(11)) <> "" Then
                            dealerArray(11) = Replace(Trim(dealerArray(11)), ",", "|")
                            Rqm.OMaddData(63215, Trim(dealerArray(11)))
                        End If
                    ElseIf k = 31 Then

                        If UBound(dealerArray) >= 31 Then
                            If Trim(dealerArray(31)) <> "" Then
                                If theFileUploadForm.chkPostFixBroker.Checked = True Then
                                    Rqm.OMaddData(13034, Trim(UCase(dealerArray(31))) + "-" + BrokerCode)
                                Else
                                    Rqm.OMaddData(13034, Trim(UCase(dealerArray(31))))
                                End If

                            End If
                        End If

                    ElseIf k = 34 Then
                        If Trim(dealerArray(34)) <> "" And Trim(dealerArray(35)) <> "" Then
                            Rqm.OMaddData(61350, Trim("nse_mf:" + dealerArray(34) + "|bse_mf:" + dealerArray(35)))
                        ElseIf Trim(dealerArray(34)) <> "" Then
                            Rqm.OMaddData(61350, Trim("nse_mf:" + dealerArray(34)))
                        ElseIf Trim(dealerArray(35)) <> "" Then
                            Rqm.OMaddData(61350, Trim("bse_mf:" + dealerArray(35)))
                        End If
                        If Trim(dealerArray(36)) <> "" And Trim(dealerArray(37)) <> "" Then
                            Rqm.OMaddData(61351, Trim("nse_mf:" + dealerArray(36) + "|bse_mf:" + dealerArray(37)))
                        ElseIf Trim(dealerArray(36)) <> "" Then
                            Rqm.OMaddData(61351, Trim("nse_mf:" + dealerArray(36)))
                        ElseIf Trim(dealerArray(37)) <> "" Then
                            Rqm.OMaddData(61351, Trim("bse_mf:" + dealerArray(37)))
                        End If

                    ElseIf k = 38 Then
                        If Trim(dealerArray(38)) <> "" Then
                            ' A non-blank column 38 adds tag 61604 with an empty value, so only
                            ' the tag's presence carries meaning.
                            Rqm.OMaddData(61604, "")
                        End If
                    ElseIf k <> 16 And k <> 17 And k <> 23 And k <> 31 And k <> 33 And k <> 34 And k <> 35 And k <> 36 And k <> 37 And k <> 38 Then
                        If Trim(dealerArray(k)) <> "" Then
                            Rqm.OMaddData(ArrMNMDealerInformation(k), Trim(dealerArray(k)))
                        End If
                    End If

continueForMOD:
                Next

                ' A non-blank column 3, or "Y" in column 20, adds both the 63201 "Y" and 63213 "E"
                ' tags. Rows without column 20 are judged on column 3 alone.
                If UBound(dealerArray) >= 20 Then
                    If Trim(dealerArray(3)) <> "" Or Trim(dealerArray(20)) = "Y" Then
                        Rqm.OMaddData(63201, "Y")
                        Rqm.OMaddData(63213, "E")
                    End If
                Else
                    If UBound(dealerArray) >= 3 Then
                        If Trim(dealerArray(3)) <> "" Then
                            Rqm.OMaddData(63201, "Y")
                            Rqm.OMaddData(63213, "E")
                        End If
                    End If
                End If

                If UBound(dealerArray) >= 21 Then
                    If Trim(dealerArray(4)) <> "" Or Trim(dealerArray(21)) = "Y" Then
                    End If
                Else
                    If UBound(dealerArray) >= 4 Then
                        If Trim(dealerArray(4)) <> "" Then
                        End If
                    End If
                End If

            End If

            ' In both modes column 17 is a comma list; each non-blank item is added as its own
            ' 64030 tag, sent without trimming.
            If UBound(dealerArray) >= 17 Then
                If dealerArray(17) <> "" Then
                    strAttributes = Split(dealerArray(17), ",")
                    If UBound(strAttributes) >= 0 Then
                        For k = 0 To UBound(strAttributes)
                            If Trim(strAttributes(k)) <> "" Then
                                Rqm.OMaddData(64030, strAttributes(k))
                            End If
                        Next
                    End If
                End If
            End If

            If theFileUploadForm.chkAttributesAction.Checked = True Then
                ' The shared list is cleared for every row, so names collected for one row are not
                ' sent again with the next.
                strNestAttributes.Clear()
                If theFileUploadForm.chkLstAttributesAction.CheckedItems.Count > 0 Then
                    For k = 0 To theFileUploadForm.chkLstAttributesAction.CheckedItems.Count - 1
                        ' Checked items are read as "name:value". Every distinct name is collected
                        ' once, and only items that contain a colon are also sent whole as 64815.
                        segmentsArray = Split(theFileUploadForm.chkLstAttributesAction.CheckedItems.Item(k), ":")
                        If Not strNestAttributes.Contains(segmentsArray(0)) Then
                            strNestAttributes.Add(segmentsArray(0))
                        End If
                        If UBound(segmentsArray) > 0 Then
                            Rqm.OMaddData(64815, theFileUploadForm.chkLstAttributesAction.CheckedItems.Item(k))
                        End If
                    Next
                    ' The distinct names go out after all 64815 items. For example, checked "X:1",
                    ' "X:2" and "Y" give 64815 "X:1" and "X:2", then 44201 "X" and "Y".
                    For k = 0 To strNestAttributes.Count - 1
                        Rqm.OMaddData(44201, strNestAttributes.Item(k))
                    Next
                End If
            End If

            ' The source user and the row position are added again at the end, this time without
            ' the dealer id, e.g. "4,10".
            Rqm.OMaddData(54247, Trim(SourceUserId))
            Rqm.OMaddData(32760, CStr(om_or_row) + "," + CStr(om_or_count))

            Dim oRq As OMRequest
            ' The finished message is queued with the shared callback and context. The local is
            ' then released, because the next row builds its own message.
            oRq = oNestNexusEngine.addRq(Rqm, oRqCb, oContext)
            Rqm = Nothing

        Next om_or_row

    End Function

End Module
