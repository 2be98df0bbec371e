' Reads each parsed upload row from the shared File_To_DataTable and turns it into one limits
' message for the request named om_rms_limits_fu, which it submits through oNestNexusEngine.addRq.
' ReqRMSLimits_Mult picks the identifier tag from its strType argument, then copies up to 76 more
' columns into tagged fields. In most pairs of columns, the odd column is multiplied by the column
' after it, and that following column is also sent on its own. Column 77 of each row limits how
' many columns are read, and rows whose first cell is VALIDATE_ERROR are skipped, while the form's
' broker-postfix checkbox and the shared BrokerCode and SourceUserId values shape the fields that
' are sent.
Partial Module modRequest


    ''' <summary>
    ''' Sends one message per valid row and reports progress as it goes. Only the strType values
    ''' AccountId, UserId, ClientGroup, BranchLevel and Broker add an identifier field; with any
    ''' other value, each row is still sent but without one. Any exception stops the loop at the
    ''' failing row, and rows already submitted stay submitted.
    ''' </summary>
    Public Function ReqRMSLimits_Mult(ByVal strType As String)
        Try
            ' Cb and oContext are created once and passed with every row's submission, so all rows
            ' share the same callback and context objects.
            Dim Cb As New CRqCb
            Dim oContext As New Object
            Dim RecCount As Integer
            Dim RecPosition As Double
            Dim i As Integer
            ' RecCount sets the loop bounds. count is kept apart as a string because it is joined
            ' into tag 32760 and lowered for each rejected row, while RecCount stays fixed.
            RecCount = File_To_DataTable.Rows.Count
            Dim count As String = File_To_DataTable.Rows.Count
            ' RecPosition is one more than the row count and is passed to Progress_Bar with the
            ' 1-based row number; for 10 rows the calls run from (11, 1) to (11, 10).
            RecPosition = RecCount + 1
            ' strRemarks is module-level state that is cleared at the start; nothing else in this
            ' method writes to it.
            strRemarks = ""
            ' A single request object is created before the loop, and each row builds its message
            ' from it through OMgetRqMsg.
            Dim rqRMSLimits1 As New com.prideren.omne.om.OMRequest("om_rms_limits_fu")
            ' With zero rows the loop body never runs, and the completion log entry is still
            ' written.
            For i = 0 To RecCount - 1
                ' Progress is reported before the error check, so rejected rows also move the
                ' progress bar forward.
                Call Progress_Bar(RecPosition, i + 1)
                ' Column 0 doubles as an error marker. A row whose first cell equals
                ' VALIDATE_ERROR is not sent, and it only lowers count.
                If File_To_DataTable.Rows(i).Item(0) <> "VALIDATE_ERROR" Then
                    ' Every field below is added to msg in a fixed order, and msg is passed to
                    ' addRq at the end of this branch.
                    Dim msg As New com.prideren.omne.om.OMNM(rqRMSLimits1.OMgetRqMsg())
                    Dim rqResult As com.prideren.omne.om.OMRequest

                    ' Column 0 is sent under a tag chosen by strType: 54001 for AccountId, 31003
                    ' for UserId, 64052 for ClientGroup, 64053 for BranchLevel and 64056 for
                    ' Broker. AccountId, BranchLevel and Broker values are upper-cased before
                    ' trimming, while UserId and ClientGroup keep their case.
                    If strType = "AccountId" Then
                        ' When the broker-postfix box is ticked, a hyphen and BrokerCode follow
                        ' the trimmed value. For example, the cell " abc " with BrokerCode XY
                        ' becomes ABC-XY here.
                        If theFileUploadForm.chkPostFixBroker.Checked = True Then
                            msg.OMaddData(54001, Trim(UCase(File_To_DataTable.Rows(i).Item(0))) & "-" & BrokerCode)
                        Else
                            msg.OMaddData(54001, Trim(UCase(File_To_DataTable.Rows(i).Item(0))))
                        End If

                    ElseIf strType = "UserId" Then
                        ' There is no upper-casing for UserId, so the cell "ab1" with BrokerCode
                        ' XY is sent as ab1-XY.
                        If theFileUploadForm.chkPostFixBroker.Checked = True Then
                            msg.OMaddData(31003, Trim(File_To_DataTable.Rows(i).Item(0)) & "-" & BrokerCode)
                        Else
                            msg.OMaddData(31003, Trim(File_To_DataTable.Rows(i).Item(0)))
                        End If
                    ElseIf strType = "ClientGroup" Then
                        ' ClientGroup values also keep their original case, and only the
                        ' surrounding spaces are removed.
                        If theFileUploadForm.chkPostFixBroker.Checked = True Then
                            msg.OMaddData(64052, Trim(File_To_DataTable.Rows(i).Item(0)) & "-" & BrokerCode)
                        Else
                            msg.OMaddData(64052, Trim(File_To_DataTable.Rows(i).Item(0)))
                        End If
                    ElseIf strType = "BranchLevel" Then
                        If theFileUploadForm.chkPostFixBroker.Checked = True Then
                            msg.OMaddData(64053, Trim(UCase(File_To_DataTable.Rows(i).Item(0))) & "-" & BrokerCode)
                        Else
                            msg.OMaddData(64053, Trim(UCase(File_To_DataTable.Rows(i).Item(0))))
                        End If
                    ElseIf strType = "Broker" Then
                        If theFileUploadForm.chkPostFixBroker.Checked = True Then
                            msg.OMaddData(64056, Trim(UCase(File_To_DataTable.Rows(i).Item(0))) & "-" & BrokerCode)
                        Else
                            msg.OMaddData(64056, Trim(UCase(File_To_DataTable.Rows(i).Item(0))))
                        End If
                    End If
                    ' Columns 1 to 3 are read whatever count column 77 holds. Each is sent only
                    ' when it is not blank after trimming.
                    If Trim(File_To_DataTable.Rows(i).Item(1)) <> "" Then
                        msg.OMaddData(10101, Trim(File_To_DataTable.Rows(i).Item(1)))
                    End If
                    If Trim(File_To_DataTable.Rows(i).Item(2)) <> "" Then
                        msg.OMaddData(63002, Trim(File_To_DataTable.Rows(i).Item(2)))
                    End If
                    If Trim(File_To_DataTable.Rows(i).Item(3)) <> "" Then
                        msg.OMaddData(64030, Trim(File_To_DataTable.Rows(i).Item(3)))
                    End If

                    ' Column 77 holds the number of columns the row carries, and column n is only
                    ' read when that count is at least n. Short rows therefore leave later fields
                    ' out. The comparison relies on column 77 converting to a number.
                    If File_To_DataTable.Rows(i).Item(77) >= 4 Then

                        ' A column within the count that is blank after trimming sends nothing,
                        ' which is the case for columns 4 to 6.
                        If Trim(File_To_DataTable.Rows(i).Item(4)) <> "" Then
                            msg.OMaddData(41234, Trim(File_To_DataTable.Rows(i).Item(4)))
                        End If
                    End If

                    If File_To_DataTable.Rows(i).Item(77) >= 5 Then
                        If Trim(File_To_DataTable.Rows(i).Item(5)) <> "" Then
                            msg.OMaddData(41235, Trim(File_To_DataTable.Rows(i).Item(5)))
                        End If
                    End If

                    If File_To_DataTable.Rows(i).Item(77) >= 6 Then
                        If Trim(File_To_DataTable.Rows(i).Item(6)) <> "" Then
                            msg.OMaddData(41236, Trim(File_To_DataTable.Rows(i).Item(6)))
                        End If
                    End If

                    ' From column 7 on, columns come in pairs: the odd column is multiplied by the
                    ' even column after it and the product is sent under one tag, while the even
                    ' column is sent as text under a second tag. This check tests only the odd
                    ' column against the count, so column 8 is read even when the count is exactly
                    ' 7.
                    If File_To_DataTable.Rows(i).Item(77) >= 7 Then
                        If Trim(File_To_DataTable.Rows(i).Item(7)) <> "" Then
                            ' Val turns both cells into numbers, reading leading digits and giving
                            ' 0 for blank or non-numeric text. Column 7 = "100" and column 8 = "5"
                            ' give 500, while a blank column 8 gives 0.
                            msg.OMaddData(64031, Val(File_To_DataTable.Rows(i).Item(7)) * Val(File_To_DataTable.Rows(i).Item(8)))
                        End If
                    End If

                    ' For the even columns 8 through 36, "1" is sent whenever the column is beyond
                    ' the count or blank, so these tags appear in every sent message. With a count
                    ' of 7, this branch still sends 41237 as "1".
                    If File_To_DataTable.Rows(i).Item(77) >= 8 AndAlso Trim(File_To_DataTable.Rows(i).Item(8)) <> "" Then
                        msg.OMaddData(41237, Trim(File_To_DataTable.Rows(i).Item(8)))
                    Else
                        msg.OMaddData(41237, "1")
                    End If

                    ' Columns 9 and 10 repeat the pattern, with the product under 64302 and column
                    ' 10 under 41238, defaulting to "1".
                    If File_To_DataTable.Rows(i).Item(77) >= 9 Then
                        If Trim(File_To_DataTable.Rows(i).Item(9)) <> "" Then
                            msg.OMaddData(64302, Val(File_To_DataTable.Rows(i).Item(9)) * Val(File_To_DataTable.Rows(i).Item(10)))
                        End If
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 10 AndAlso Trim(File_To_DataTable.Rows(i).Item(10)) <> "" Then
                        msg.OMaddData(41238, Trim(File_To_DataTable.Rows(i).Item(10)))
                    Else
                        msg.OMaddData(41238, "1")
                    End If
                    ' Columns 11 and 12 follow the same pattern with tags 64158 and 41239. Later
                    ' pairs up to 35 and 36 differ only in their tag numbers.
                    If File_To_DataTable.Rows(i).Item(77) >= 11 Then
                        If Trim(File_To_DataTable.Rows(i).Item(11)) <> "" Then
                            msg.OMaddData(64158, Val(File_To_DataTable.Rows(i).Item(11)) * Val(File_To_DataTable.Rows(i).Item(12)))
                        End If
                    End If

                    If File_To_DataTable.Rows(i).Item(77) >= 12 AndAlso Trim(File_To_DataTable.Rows(i).Item(12)) <> "" Then
                        msg.OMaddData(41239, Trim(File_To_DataTable.Rows(i).Item(12)))
                    Else
                        msg.OMaddData(41239, "1")
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 13 Then
                        If Trim(File_To_DataTable.Rows(i).Item(13)) <> "" Then
                            msg.OMaddData(64286, Val(File_To_DataTable.Rows(i).Item(13)) * Val(File_To_DataTable.Rows(i).Item(14)))
                        End If
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 14 AndAlso Trim(File_To_DataTable.Rows(i).Item(14)) <> "" Then
                        msg.OMaddData(41240, Trim(File_To_DataTable.Rows(i).Item(14)))
                    Else
                        msg.OMaddData(41240, "1")
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 15 Then
                        If Trim(File_To_DataTable.Rows(i).Item(15)) <> "" Then
                            msg.OMaddData(64033, Val(File_To_DataTable.Rows(i).Item(15)) * Val(File_To_DataTable.Rows(i).Item(16)))
                        End If
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 16 AndAlso Trim(File_To_DataTable.Rows(i).Item(16)) <> "" Then
                        msg.OMaddData(41241, Trim(File_To_DataTable.Rows(i).Item(16)))
                    Else
                        msg.OMaddData(41241, "1")
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 17 Then
                        If Trim(File_To_DataTable.Rows(i).Item(17)) <> "" Then
                            msg.OMaddData(64326, Val(File_To_DataTable.Rows(i).Item(17)) * Val(File_To_DataTable.Rows(i).Item(18)))
                        End If
                    End If

                    If File_To_DataTable.Rows(i).Item(77) >= 18 AndAlso Trim(File_To_DataTable.Rows(i).Item(18)) <> "" Then
                        msg.OMaddData(41242, Trim(File_To_DataTable.Rows(i).Item(18)))
                    Else
                        msg.OMaddData(41242, "1")
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 19 Then
                        If Trim(File_To_DataTable.Rows(i).Item(19)) <> "" Then
                            msg.OMaddData(64177, Val(File_To_DataTable.Rows(i).Item(19)) * Val(File_To_DataTable.Rows(i).Item(20)))
                        End If
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 20 AndAlso Trim(File_To_DataTable.Rows(i).Item(20)) <> "" Then
                        msg.OMaddData(41243, Trim(File_To_DataTable.Rows(i).Item(20)))
                    Else
                        msg.OMaddData(41243, "1")
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 21 Then
                        If Trim(File_To_DataTable.Rows(i).Item(21)) <> "" Then
                            msg.OMaddData(64178, Val(File_To_DataTable.Rows(i).Item(21)) * Val(File_To_DataTable.Rows(i).Item(22)))
                        End If
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 22 AndAlso Trim(File_To_DataTable.Rows(i).Item(22)) <> "" Then
                        msg.OMaddData(41244, Trim(File_To_DataTable.Rows(i).Item(22)))
                    Else
                        msg.OMaddData(41244, "1")
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 23 Then
                        If Trim(File_To_DataTable.Rows(i).Item(23)) <> "" Then
                            msg.OMaddData(64422, Val(File_To_DataTable.Rows(i).Item(23)) * Val(File_To_DataTable.Rows(i).Item(24)))
                        End If
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 24 AndAlso Trim(File_To_DataTable.Rows(i).Item(24)) <> "" Then
                        msg.OMaddData(41245, Trim(File_To_DataTable.Rows(i).Item(24)))
                    Else
                        msg.OMaddData(41245, "1")
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 25 Then
                        If Trim(File_To_DataTable.Rows(i).Item(25)) <> "" Then
                            msg.OMaddData(64423, Val(File_To_DataTable.Rows(i).Item(25)) * Val(File_To_DataTable.Rows(i).Item(26)))
                        End If
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 26 AndAlso Trim(File_To_DataTable.Rows(i).Item(26)) <> "" Then
                        msg.OMaddData(41246, Trim(File_To_DataTable.Rows(i).Item(26)))
                    Else
                        msg.OMaddData(41246, "1")
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 27 Then
                        If Trim(File_To_DataTable.Rows(i).Item(27)) <> "" Then
                            msg.OMaddData(64424, Val(File_To_DataTable.Rows(i).Item(27)) * Val(File_To_DataTable.Rows(i).Item(28)))
                        End If
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 28 AndAlso Trim(File_To_DataTable.Rows(i).Item(28)) <> "" Then
                        msg.OMaddData(41247, Trim(File_To_DataTable.Rows(i).Item(28)))
                    Else
                        msg.OMaddData(41247, "1")
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 29 Then
                        If Trim(File_To_DataTable.Rows(i).Item(29)) <> "" Then
                            msg.OMaddData(64425, Val(File_To_DataTable.Rows(i).Item(29)) * Val(File_To_DataTable.Rows(i).Item(30)))
                        End If
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 30 AndAlso Trim(File_To_DataTable.Rows(i).Item(30)) <> "" Then
                        msg.OMaddData(41248, Trim(File_To_DataTable.Rows(i).Item(30)))
                    Else
                        msg.OMaddData(41248, "1")
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 31 Then
                        If Trim(File_To_DataTable.Rows(i).Item(31)) <> "" Then
                            msg.OMaddData(64035, Val(File_To_DataTable.Rows(i).Item(31)) * Val(File_To_DataTable.Rows(i).Item(32)))
                        End If
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 32 AndAlso Trim(File_To_DataTable.Rows(i).Item(32)) <> "" Then
                        msg.OMaddData(41249, Trim(File_To_DataTable.Rows(i).Item(32)))
                    Else
                        msg.OMaddData(41249, "1")
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 33 Then
                        If Trim(File_To_DataTable.Rows(i).Item(33)) <> "" Then
                            msg.OMaddData(64036, Val(File_To_DataTable.Rows(i).Item(33)) * Val(File_To_DataTable.Rows(i).Item(34)))
                        End If
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 34 AndAlso Trim(File_To_DataTable.Rows(i).Item(34)) <> "" Then
                        msg.OMaddData(41250, Trim(File_To_DataTable.Rows(i).Item(34)))
                    Else
                        msg.OMaddData(41250, "1")
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 35 Then
                        If Trim(File_To_DataTable.Rows(i).Item(35)) <> "" Then
                            msg.OMaddData(64464, Val(File_To_DataTable.Rows(i).Item(35)) * Val(File_To_DataTable.Rows(i).Item(36)))
                        End If
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 36 AndAlso Trim(File_To_DataTable.Rows(i).Item(36)) <> "" Then
                        msg.OMaddData(41251, Trim(File_To_DataTable.Rows(i).Item(36)))
                    Else
                        msg.OMaddData(41251, "1")
                    End If
                    ' If column 38 is blank while column 37 is filled, Val gives 0 for it and the
                    ' product sent here is 0.
                    If File_To_DataTable.Rows(i).Item(77) >= 37 Then
                        If Trim(File_To_DataTable.Rows(i).Item(37)) <> "" Then
                            msg.OMaddData(64465, Val(File_To_DataTable.Rows(i).Item(37)) * Val(File_To_DataTable.Rows(i).Item(38)))
                        End If
                    End If
                    ' From the pair 37/38 onward the even column has no default. When it is blank
                    ' or beyond the count, its tag is left out, unlike columns 8 through 36.
                    If File_To_DataTable.Rows(i).Item(77) >= 38 Then
                        If Trim(File_To_DataTable.Rows(i).Item(38)) <> "" Then
                            msg.OMaddData(41252, Trim(File_To_DataTable.Rows(i).Item(38)))
                        End If
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 39 Then
                        If Trim(File_To_DataTable.Rows(i).Item(39)) <> "" Then
                            msg.OMaddData(64466, Val(File_To_DataTable.Rows(i).Item(39)) * Val(File_To_DataTable.Rows(i).Item(40)))
                        End If
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 40 Then
                        If Trim(File_To_DataTable.Rows(i).Item(40)) <> "" Then
                            msg.OMaddData(41253, Trim(File_To_DataTable.Rows(i).Item(40)))
                        End If
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 41 Then
                        If Trim(File_To_DataTable.Rows(i).Item(41)) <> "" Then
                            msg.OMaddData(64467, Val(File_To_DataTable.Rows(i).Item(41)) * Val(File_To_DataTable.Rows(i).Item(42)))
                        End If
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 42 Then
                        If Trim(File_To_DataTable.Rows(i).Item(42)) <> "" Then
                            msg.OMaddData(41254, Trim(File_To_DataTable.Rows(i).Item(42)))
                        End If
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 43 Then
                        If Trim(File_To_DataTable.Rows(i).Item(43)) <> "" Then
                            msg.OMaddData(64468, Val(File_To_DataTable.Rows(i).Item(43)) * Val(File_To_DataTable.Rows(i).Item(44)))
                        End If
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 44 Then
                        If Trim(File_To_DataTable.Rows(i).Item(44)) <> "" Then
                            msg.OMaddData(41255, Trim(File_To_DataTable.Rows(i).Item(44)))
                        End If
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 45 Then
                        If Trim(File_To_DataTable.Rows(i).Item(45)) <> "" Then
                            msg.OMaddData(64469, Val(File_To_DataTable.Rows(i).Item(45)) * Val(File_To_DataTable.Rows(i).Item(46)))
                        End If
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 46 Then
                        If Trim(File_To_DataTable.Rows(i).Item(46)) <> "" Then
                            msg.OMaddData(41256, Trim(File_To_DataTable.Rows(i).Item(46)))
                        End If
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 47 Then
                        If Trim(File_To_DataTable.Rows(i).Item(47)) <> "" Then
                            msg.OMaddData(64470, Val(File_To_DataTable.Rows(i).Item(47)) * Val(File_To_DataTable.Rows(i).Item(48)))
                        End If
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 48 Then
                        If Trim(File_To_DataTable.Rows(i).Item(48)) <> "" Then
                            msg.OMaddData(41257, Trim(File_To_DataTable.Rows(i).Item(48)))
                        End If
                    End If
                    ' The pairs from 49/50 through 73/74 keep this no-default pattern, and each
                    ' pair has its own product tag and text tag.
                    If File_To_DataTable.Rows(i).Item(77) >= 49 Then
                        If Trim(File_To_DataTable.Rows(i).Item(49)) <> "" Then
                            msg.OMaddData(41046, Val(File_To_DataTable.Rows(i).Item(49)) * Val(File_To_DataTable.Rows(i).Item(50)))
                        End If
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 50 Then
                        If Trim(File_To_DataTable.Rows(i).Item(50)) <> "" Then
                            msg.OMaddData(41258, Trim(File_To_DataTable.Rows(i).Item(50)))
                        End If
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 51 Then
                        If Trim(File_To_DataTable.Rows(i).Item(51)) <> "" Then
                            msg.OMaddData(41047, Val(File_To_DataTable.Rows(i).Item(51)) * Val(File_To_DataTable.Rows(i).Item(52)))
                        End If
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 52 Then
                        If Trim(File_To_DataTable.Rows(i).Item(52)) <> "" Then
                            msg.OMaddData(41259, Trim(File_To_DataTable.Rows(i).Item(52)))
                        End If
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 53 Then
                        If Trim(File_To_DataTable.Rows(i).Item(53)) <> "" Then
                            msg.OMaddData(41139, Val(File_To_DataTable.Rows(i).Item(53)) * Val(File_To_DataTable.Rows(i).Item(54)))
                        End If
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 54 Then
                        If Trim(File_To_DataTable.Rows(i).Item(54)) <> "" Then
                            msg.OMaddData(41260, Trim(File_To_DataTable.Rows(i).Item(54)))
                        End If
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 55 Then
                        If Trim(File_To_DataTable.Rows(i).Item(55)) <> "" Then
                            msg.OMaddData(41140, Val(File_To_DataTable.Rows(i).Item(55)) * Val(File_To_DataTable.Rows(i).Item(56)))
                        End If
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 56 Then
                        If Trim(File_To_DataTable.Rows(i).Item(56)) <> "" Then
                            msg.OMaddData(41261, Trim(File_To_DataTable.Rows(i).Item(56)))
                        End If
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 57 Then
                        If Trim(File_To_DataTable.Rows(i).Item(57)) <> "" Then
                            msg.OMaddData(41141, Val(File_To_DataTable.Rows(i).Item(57)) * Val(File_To_DataTable.Rows(i).Item(58)))
                        End If
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 58 Then
                        If Trim(File_To_DataTable.Rows(i).Item(58)) <> "" Then
                            msg.OMaddData(41262, Trim(File_To_DataTable.Rows(i).Item(58)))
                        End If
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 59 Then
                        If Trim(File_To_DataTable.Rows(i).Item(59)) <> "" Then
                            msg.OMaddData(41142, Val(File_To_DataTable.Rows(i).Item(59)) * Val(File_To_DataTable.Rows(i).Item(60)))
                        End If
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 60 Then
                        If Trim(File_To_DataTable.Rows(i).Item(60)) <> "" Then
                            msg.OMaddData(41263, Trim(File_To_DataTable.Rows(i).Item(60)))
                        End If
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 61 Then
                        If Trim(File_To_DataTable.Rows(i).Item(61)) <> "" Then
                            msg.OMaddData(41143, Val(File_To_DataTable.Rows(i).Item(61)) * Val(File_To_DataTable.Rows(i).Item(62)))
                        End If
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 62 Then
                        If Trim(File_To_DataTable.Rows(i).Item(62)) <> "" Then
                            msg.OMaddData(41264, Trim(File_To_DataTable.Rows(i).Item(62)))
                        End If
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 63 Then
                        If Trim(File_To_DataTable.Rows(i).Item(63)) <> "" Then
                            msg.OMaddData(41144, Val(File_To_DataTable.Rows(i).Item(63)) * Val(File_To_DataTable.Rows(i).Item(64)))
                        End If
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 64 Then
                        If Trim(File_To_DataTable.Rows(i).Item(64)) <> "" Then
                            msg.OMaddData(41265, Trim(File_To_DataTable.Rows(i).Item(64)))
                        End If
                    End If
                    ' Columns 65 and 66 send their product under 54019 and column 66 under 41266.
                    ' The last four pairs use tags 41268 to 41271 for products and 41272 to 41275
                    ' for the even columns.
                    If File_To_DataTable.Rows(i).Item(77) >= 65 Then
                        If Trim(File_To_DataTable.Rows(i).Item(65)) <> "" Then
                            msg.OMaddData(54019, Val(File_To_DataTable.Rows(i).Item(65)) * Val(File_To_DataTable.Rows(i).Item(66)))
                        End If
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 66 Then
                        If Trim(File_To_DataTable.Rows(i).Item(66)) <> "" Then
                            msg.OMaddData(41266, Trim(File_To_DataTable.Rows(i).Item(66)))
                        End If
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 67 Then
                        If Trim(File_To_DataTable.Rows(i).Item(67)) <> "" Then
                            msg.OMaddData(41268, Val(File_To_DataTable.Rows(i).Item(67)) * Val(File_To_DataTable.Rows(i).Item(68)))
                        End If
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 68 Then
                        If Trim(File_To_DataTable.Rows(i).Item(68)) <> "" Then
                            msg.OMaddData(41272, Trim(File_To_DataTable.Rows(i).Item(68)))
                        End If
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 69 Then
                        If Trim(File_To_DataTable.Rows(i).Item(69)) <> "" Then
                            msg.OMaddData(41269, Val(File_To_DataTable.Rows(i).Item(69)) * Val(File_To_DataTable.Rows(i).Item(70)))
                        End If
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 70 Then
                        If Trim(File_To_DataTable.Rows(i).Item(70)) <> "" Then
                            msg.OMaddData(41273, Trim(File_To_DataTable.Rows(i).Item(70)))
                        End If
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 71 Then
                        If Trim(File_To_DataTable.Rows(i).Item(71)) <> "" Then
                            msg.OMaddData(41270, Val(File_To_DataTable.Rows(i).Item(71)) * Val(File_To_DataTable.Rows(i).Item(72)))
                        End If
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 72 Then
                        If Trim(File_To_DataTable.Rows(i).Item(72)) <> "" Then
                            msg.OMaddData(41274, Trim(File_To_DataTable.Rows(i).Item(72)))
                        End If
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 73 Then
                        If Trim(File_To_DataTable.Rows(i).Item(73)) <> "" Then
                            msg.OMaddData(41271, Val(File_To_DataTable.Rows(i).Item(73)) * Val(File_To_DataTable.Rows(i).Item(74)))
                        End If
                    End If
                    If File_To_DataTable.Rows(i).Item(77) >= 74 Then
                        If Trim(File_To_DataTable.Rows(i).Item(74)) <> "" Then
                            msg.OMaddData(41275, Trim(File_To_DataTable.Rows(i).Item(74)))
                        End If
                    End If
                    ' Column 75 is sent as text, not as a product. It gets the same broker postfix
                    ' as the identifier in column 0 when the checkbox is ticked.
                    If File_To_DataTable.Rows(i).Item(77) >= 75 Then
                        If Trim(File_To_DataTable.Rows(i).Item(75)) <> "" Then
                            If theFileUploadForm.chkPostFixBroker.Checked = True Then
                                msg.OMaddData(13034, Trim(File_To_DataTable.Rows(i).Item(75)) & "-" & BrokerCode)
                            Else
                                msg.OMaddData(13034, Trim(File_To_DataTable.Rows(i).Item(75)))
                            End If
                        End If
                    End If
                    ' Column 76 is lower-cased and trimmed, and "no" is sent when it is blank or
                    ' beyond the count, so tag 64037 is in every sent message.
                    If File_To_DataTable.Rows(i).Item(77) >= 76 AndAlso Trim(File_To_DataTable.Rows(i).Item(76)) <> "" Then
                        msg.OMaddData(64037, Trim(LCase(File_To_DataTable.Rows(i).Item(76))))
                    Else
                        msg.OMaddData(64037, "no")
                    End If
                    ' SourceUserId, trimmed, is added to every row's message after the spreadsheet
                    ' columns.
                    msg.OMaddData(54247, Trim(SourceUserId))

                    ' Tag 32760 carries the 0-based row index and the current count, joined by a
                    ' comma. Because count drops only when an error row is reached, earlier rows
                    ' carry the full total: with 10 rows and row 2 rejected, rows 0 and 1 send
                    ' 0,10 and 1,10, and row 3 sends 3,9.
                    msg.OMaddData(32760, i & "," & count)
                    ' Each message is submitted at once, one call per row, with the shared
                    ' callback and context, and the returned request is held in rqResult.
                    rqResult = oNestNexusEngine.addRq(msg, Cb, oContext)
                    ' The local reference is cleared after submission, and the next row wraps a
                    ' fresh message taken from the request.
                    msg = Nothing
                Else
                    ' count is a string, so this subtraction converts it to a number and back. A
                    ' rejected row lowers the total that later rows send in tag 32760.
                    count = count - 1
                End If
            Next

            ' This is reached only when every row has been processed without an exception.
            Call WriteLog("RMS Limits_Mult - File Uploaded.", "")
        Catch ex As Exception
            ' Any failure shows the exception text and ends the method. Rows after the failing one
            ' are not sent, and the completion log entry is skipped.
            MsgBox(ex.Message)
        End Try

    End Function

#Region " RMS Database "


#End Region 'RMS Database
End Module
