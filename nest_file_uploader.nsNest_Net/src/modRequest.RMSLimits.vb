' Turns each pipe-delimited line in the upload form's lstValidationFine list into one
' om_rms_limits_fu request and queues it on oNestNexusEngine, all inside ReqRMSLimits. The strType
' argument picks the tag that carries a line's first field. The broker checkbox decides whether
' identifiers get a "-" plus BrokerCode suffix, and later fields map by position to fixed tags,
' with blank ones left out. When the instrument fields at the end are present and field 19 is
' blank, GetToken supplies the value for tag 10100. Every request shares one callback object and
' one closure object, and the log entry is written only after the whole list is queued without an
' exception.
Imports System.IO
Imports com.prideren.omne.om
Imports com.prideren.omne.ose


Partial Module modRequest

    ''' <summary>
    ''' Reads the list count once, then for each line builds a fresh message from the oRqMsg
    ''' template, fills it and hands it to addRq before moving to the next, so requests are queued
    ''' in list order. Any exception ends the loop at that line and shows the message text in a box.
    ''' Two examples are a line with fewer than four fields and a non-numeric field 48 in a lookup.
    ''' Earlier lines have already been passed to addRq, and later lines are not sent.
    ''' </summary>
    Public Function ReqRMSLimits(ByVal strType As String)
        Try
            ' One callback and one closure are created before the loop and passed with every
            ' request, so all lines share the same CRqCb instance and the same closure object.
            Dim oRqCb As modCallBack.CRqCb
            oRqCb = New modCallBack.CRqCb()
            Dim oRqCClosure As Object
            oRqCClosure = New Object

            Dim strRMSLimit() As String
            ' i is read once, before the loop, so items added to or removed from the list while
            ' the loop runs do not change how many lines are sent. With an empty list the loop
            ' body never runs and the log entry is still written.
            Dim i As Integer = theFileUploadForm.lstValidationFine.Items.Count
            Dim j As Integer
            Dim strData As String
            Dim oRqMsg As OMRequest
            ' This request is not passed to addRq here. It serves only as the template whose
            ' OMgetRqMsg result seeds each per-line message.
            oRqMsg = New OMRequest("om_rms_limits_fu")

            ' Holds the same count as i, as a Double for Progress_Bar.
            Dim u As Double = theFileUploadForm.lstValidationFine.Items.Count

            For j = 0 To i - 1
                strData = theFileUploadForm.lstValidationFine.Items(j)
                ' Progress is reported before the line is processed, as j + 1 out of u. On a
                ' 10-line list the first pass reports 1 of 10 and the last reports 10 of 10.
                Progress_Bar(u, j + 1)
                ' Fields are positional: index 0 is the identifier and each later index maps to
                ' one fixed tag below. Split keeps empty fields, so "A||X" gives three fields with
                ' a blank middle one, which keeps later positions aligned.
                strRMSLimit = Split(strData, "|")
                Dim oCtRQMsg As OMNM
                ' A new OMNM is built for each line, so tags from one line never carry into the
                ' next.
                oCtRQMsg = New OMNM(oRqMsg.OMgetRqMsg)

                ' strType must match one of these five strings exactly, case included, and any
                ' other value sends the request with no identifier tag at all. All five trim the
                ' identifier. AccountId, BranchLevel and Broker also upper-case it, while UserId
                ' and ClientGroup keep its case.
                If strType = "AccountId" Then
                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        ' With the checkbox ticked, field " ab1 " under AccountId becomes "AB1-"
                        ' followed by BrokerCode. The suffix is added after trimming and
                        ' upper-casing, so BrokerCode keeps its own case.
                        oCtRQMsg.OMaddData(54001, Trim(UCase(strRMSLimit(0))) & "-" & BrokerCode)
                    Else
                        oCtRQMsg.OMaddData(54001, Trim(UCase(strRMSLimit(0))))
                    End If
                ElseIf strType = "UserId" Then
                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        oCtRQMsg.OMaddData(31003, Trim(strRMSLimit(0)) & "-" & BrokerCode)
                    Else
                        oCtRQMsg.OMaddData(31003, Trim(strRMSLimit(0)))
                    End If
                ElseIf strType = "ClientGroup" Then
                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        oCtRQMsg.OMaddData(64052, Trim(strRMSLimit(0)) & "-" & BrokerCode)
                    Else
                        oCtRQMsg.OMaddData(64052, Trim(strRMSLimit(0)))
                    End If
                ElseIf strType = "BranchLevel" Then
                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        oCtRQMsg.OMaddData(64053, Trim(UCase(strRMSLimit(0))) & "-" & BrokerCode)
                    Else
                        oCtRQMsg.OMaddData(64053, Trim(UCase(strRMSLimit(0))))
                    End If
                ElseIf strType = "Broker" Then
                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        oCtRQMsg.OMaddData(64056, Trim(UCase(strRMSLimit(0))) & "-" & BrokerCode)
                    Else
                        oCtRQMsg.OMaddData(64056, Trim(UCase(strRMSLimit(0))))
                    End If
                End If

                ' Fields 1 to 3 are read without a length check, so each line needs at least four
                ' fields or the index error ends the whole upload. Here and in each check below, a
                ' blank or all-space field is left out rather than sent as an empty value.
                If Trim(strRMSLimit(1)) <> "" Then
                    oCtRQMsg.OMaddData(10101, Trim(strRMSLimit(1)))
                End If
                If Trim(strRMSLimit(2)) <> "" Then
                    oCtRQMsg.OMaddData(63002, Trim(strRMSLimit(2)))
                End If

                If Trim(strRMSLimit(3)) <> "" Then
                    oCtRQMsg.OMaddData(64030, Trim(strRMSLimit(3)))
                End If
                ' From index 4 on, each field is optional, and a line that stops early simply
                ' leaves the remaining tags out.
                If UBound(strRMSLimit) >= 4 Then
                    If Trim(strRMSLimit(4)) <> "" Then
                        oCtRQMsg.OMaddData(64031, Trim(strRMSLimit(4)))
                    End If
                End If
                If UBound(strRMSLimit) >= 5 Then
                    If Trim(strRMSLimit(5)) <> "" Then
                        oCtRQMsg.OMaddData(64033, Trim(strRMSLimit(5)))
                    End If
                End If
                If UBound(strRMSLimit) >= 6 Then
                    If Trim(strRMSLimit(6)) <> "" Then
                        oCtRQMsg.OMaddData(64178, Trim(strRMSLimit(6)))
                    End If
                End If
                If UBound(strRMSLimit) >= 7 Then
                    If Trim(strRMSLimit(7)) <> "" Then
                        oCtRQMsg.OMaddData(64177, Trim(strRMSLimit(7)))
                    End If
                End If
                If UBound(strRMSLimit) >= 8 Then
                    If Trim(strRMSLimit(8)) <> "" Then
                        oCtRQMsg.OMaddData(64035, Trim(strRMSLimit(8)))
                    End If
                End If
                If UBound(strRMSLimit) >= 9 Then
                    If Trim(strRMSLimit(9)) <> "" Then
                        oCtRQMsg.OMaddData(54019, Trim(strRMSLimit(9)))
                    End If
                End If
                If UBound(strRMSLimit) >= 10 Then
                    If Trim(strRMSLimit(10)) <> "" Then
                        oCtRQMsg.OMaddData(64036, Trim(strRMSLimit(10)))
                    End If
                End If
                If UBound(strRMSLimit) >= 11 Then
                    If Trim(strRMSLimit(11)) <> "" Then
                        oCtRQMsg.OMaddData(64164, Trim(strRMSLimit(11)))
                    End If
                End If
                If UBound(strRMSLimit) >= 12 Then
                    If Trim(strRMSLimit(12)) <> "" Then
                        oCtRQMsg.OMaddData(64211, Trim(strRMSLimit(12)))
                    End If
                End If
                If UBound(strRMSLimit) >= 13 Then
                    If Trim(strRMSLimit(13)) <> "" Then
                        oCtRQMsg.OMaddData(64210, Trim(strRMSLimit(13)))
                    End If
                End If
                If UBound(strRMSLimit) >= 14 Then
                    If Trim(strRMSLimit(14)) <> "" Then
                        oCtRQMsg.OMaddData(64158, Trim(strRMSLimit(14)))
                    End If
                End If
                If UBound(strRMSLimit) >= 15 Then
                    If Trim(strRMSLimit(15)) <> "" Then
                        oCtRQMsg.OMaddData(64041, Trim(strRMSLimit(15)))
                    End If
                End If
                If UBound(strRMSLimit) >= 16 Then
                    If Trim(strRMSLimit(16)) <> "" Then
                        ' Field 16 is the only optional field that gets the same broker suffix as
                        ' the identifier when the checkbox is ticked.
                        If theFileUploadForm.chkPostFixBroker.Checked = True Then
                            oCtRQMsg.OMaddData(13034, Trim(strRMSLimit(16)) & "-" & BrokerCode)
                        Else
                            oCtRQMsg.OMaddData(13034, Trim(strRMSLimit(16)))
                        End If
                    End If
                End If
                ' Tag 64037 is always present. A missing or blank field 17 sends "no", and a
                ' supplied value is sent trimmed and lower-cased, so "YES" goes out as "yes".
                ' AndAlso keeps index 17 from being read on a line shorter than 18 fields.
                If UBound(strRMSLimit) >= 17 AndAlso Trim(strRMSLimit(17)) <> "" Then
                    oCtRQMsg.OMaddData(64037, Trim(LCase(strRMSLimit(17))))
                Else
                    oCtRQMsg.OMaddData(64037, "no")
                End If
                If UBound(strRMSLimit) >= 18 Then
                    If Trim(strRMSLimit(18)) <> "" Then
                        oCtRQMsg.OMaddData(64326, Trim(strRMSLimit(18)))
                    End If
                End If
                If UBound(strRMSLimit) >= 19 Then
                    If Trim(strRMSLimit(19)) <> "" Then
                        ' Field 19 fills tag 10100 directly. When field 19 is blank, the lookup
                        ' further down may fill the same tag from the instrument fields instead.
                        oCtRQMsg.OMaddData(10100, Trim(strRMSLimit(19)))
                    End If
                End If
                If UBound(strRMSLimit) >= 20 Then
                    If Trim(strRMSLimit(20)) <> "" Then
                        oCtRQMsg.OMaddData(64286, Trim(strRMSLimit(20)))
                    End If
                End If
                If UBound(strRMSLimit) >= 21 Then
                    If Trim(strRMSLimit(21)) <> "" Then
                        oCtRQMsg.OMaddData(64422, Trim(strRMSLimit(21)))
                    End If
                End If
                If UBound(strRMSLimit) >= 22 Then
                    If Trim(strRMSLimit(22)) <> "" Then
                        oCtRQMsg.OMaddData(64424, Trim(strRMSLimit(22)))
                    End If
                End If
                If UBound(strRMSLimit) >= 23 Then
                    If Trim(strRMSLimit(23)) <> "" Then
                        oCtRQMsg.OMaddData(64423, Trim(strRMSLimit(23)))
                    End If
                End If
                If UBound(strRMSLimit) >= 24 Then
                    If Trim(strRMSLimit(24)) <> "" Then
                        oCtRQMsg.OMaddData(64425, Trim(strRMSLimit(24)))
                    End If
                End If
                If UBound(strRMSLimit) >= 25 Then
                    If Trim(strRMSLimit(25)) <> "" Then
                        oCtRQMsg.OMaddData(64302, Trim(strRMSLimit(25)))
                    End If
                End If
                If UBound(strRMSLimit) >= 26 Then
                    If Trim(strRMSLimit(26)) <> "" Then
                        oCtRQMsg.OMaddData(64065, Trim(strRMSLimit(26)))
                    End If
                End If
                If UBound(strRMSLimit) >= 27 Then
                    If Trim(strRMSLimit(27)) <> "" Then
                        oCtRQMsg.OMaddData(64464, Trim(strRMSLimit(27)))
                    End If
                End If
                If UBound(strRMSLimit) >= 28 Then
                    If Trim(strRMSLimit(28)) <> "" Then
                        oCtRQMsg.OMaddData(64465, Trim(strRMSLimit(28)))
                    End If
                End If
                If UBound(strRMSLimit) >= 29 Then
                    If Trim(strRMSLimit(29)) <> "" Then
                        oCtRQMsg.OMaddData(64466, Trim(strRMSLimit(29)))
                    End If
                End If
                If UBound(strRMSLimit) >= 30 Then
                    If Trim(strRMSLimit(30)) <> "" Then
                        oCtRQMsg.OMaddData(64467, Trim(strRMSLimit(30)))
                    End If
                End If
                If UBound(strRMSLimit) >= 31 Then
                    If Trim(strRMSLimit(31)) <> "" Then
                        oCtRQMsg.OMaddData(64468, Trim(strRMSLimit(31)))
                    End If
                End If
                If UBound(strRMSLimit) >= 32 Then
                    If Trim(strRMSLimit(32)) <> "" Then
                        oCtRQMsg.OMaddData(64469, Trim(strRMSLimit(32)))
                    End If
                End If
                If UBound(strRMSLimit) >= 33 Then
                    If Trim(strRMSLimit(33)) <> "" Then
                        oCtRQMsg.OMaddData(64470, Trim(strRMSLimit(33)))
                    End If
                End If
                If UBound(strRMSLimit) >= 34 Then
                    If Trim(strRMSLimit(34)) <> "" Then
                        oCtRQMsg.OMaddData(41046, Trim(strRMSLimit(34)))
                    End If
                End If
                If UBound(strRMSLimit) >= 35 Then
                    If Trim(strRMSLimit(35)) <> "" Then
                        oCtRQMsg.OMaddData(41047, Trim(strRMSLimit(35)))
                    End If
                End If

                If UBound(strRMSLimit) >= 36 Then
                    If Trim(strRMSLimit(36)) <> "" Then
                        oCtRQMsg.OMaddData(41000, Trim(strRMSLimit(36)))
                    End If
                End If

                If UBound(strRMSLimit) >= 37 Then
                    If Trim(strRMSLimit(37)) <> "" Then
                        oCtRQMsg.OMaddData(41282, Trim(strRMSLimit(37)))
                    End If
                End If

                If UBound(strRMSLimit) >= 38 Then
                    If Trim(strRMSLimit(38)) <> "" Then
                        oCtRQMsg.OMaddData(41234, Trim(strRMSLimit(38)))
                    End If
                End If

                If UBound(strRMSLimit) >= 39 Then
                    If Trim(strRMSLimit(39)) <> "" Then
                        oCtRQMsg.OMaddData(41268, Trim(strRMSLimit(39)))
                    End If
                End If

                If UBound(strRMSLimit) >= 40 Then
                    If Trim(strRMSLimit(40)) <> "" Then
                        oCtRQMsg.OMaddData(41269, Trim(strRMSLimit(40)))
                    End If
                End If

                If UBound(strRMSLimit) >= 41 Then
                    If Trim(strRMSLimit(41)) <> "" Then
                        oCtRQMsg.OMaddData(41270, Trim(strRMSLimit(41)))
                    End If
                End If

                If UBound(strRMSLimit) >= 42 Then
                    If Trim(strRMSLimit(42)) <> "" Then
                        oCtRQMsg.OMaddData(41271, Trim(strRMSLimit(42)))
                    End If
                End If

                If UBound(strRMSLimit) >= 43 Then
                    If Trim(strRMSLimit(43)) <> "" Then
                        oCtRQMsg.OMaddData(41143, Trim(strRMSLimit(43)))
                    End If
                End If

                If UBound(strRMSLimit) >= 44 Then
                    If Trim(strRMSLimit(44)) <> "" Then
                        oCtRQMsg.OMaddData(41144, Trim(strRMSLimit(44)))
                    End If
                End If
                'ADDING TOKEN USING INSTRUMENT DETAIL
                If UBound(strRMSLimit) >= 46 Then
                    ' The lookups below read indexes 45 to 49. NSE CASH needs at least 47 fields
                    ' and the other exchanges at least 50. A shorter line skips the lookup. The
                    ' lookup runs only when field 19 is blank.
                    If Trim(strRMSLimit(19)) = "" Then
                        Dim strToken As String = ""

                        ' The exchange and segment checks compare fields 1 and 2 exactly, without
                        ' trimming or case folding, so " NSE" or "nse" skips every lookup and no
                        ' token is added. The CASH lookup passes fields 45 and 46 as the second
                        ' and third arguments and leaves the rest empty or zero.
                        If strRMSLimit(1) = "NSE" And strRMSLimit(2) = "CASH" Then
                            If Trim(strRMSLimit(45)) <> "" Then
                                If Trim(strRMSLimit(46)) <> "" Then
                                    strToken = GetToken("NSE", Trim(strRMSLimit(45)), Trim(strRMSLimit(46)), "", "", 0, "", "", "", "", "", "")
                                End If
                            End If
                        ElseIf strRMSLimit(1) = "NSE" And strRMSLimit(2) = "FO" And UBound(strRMSLimit) >= 49 Then

                            ' The derivative lookups need all five of fields 45 to 49 non-blank.
                            ' Field 46 goes to the fourth argument, field 49 to the fifth, field
                            ' 48 to the sixth as a Long, and field 47 to the seventh.
                            If Trim(strRMSLimit(45)) <> "" Then
                                If Trim(strRMSLimit(46)) <> "" Then
                                    If Trim(strRMSLimit(47)) <> "" Then
                                        If Trim(strRMSLimit(48)) <> "" Then
                                            If Trim(strRMSLimit(49)) <> "" Then
                                                ' CLng throws on a non-numeric field 48, here and in
                                                ' the NCX and MCX branches, and that ends the whole
                                                ' upload through the Catch block.
                                                strToken = GetToken("NFO", Trim(strRMSLimit(45)), "", Trim(strRMSLimit(46)), Trim(strRMSLimit(49)), CLng(Trim(strRMSLimit(48))), Trim(strRMSLimit(47)), "", "", "", "", "")
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        ElseIf strRMSLimit(1) = "NCX" And UBound(strRMSLimit) >= 49 Then
                            If Trim(strRMSLimit(45)) <> "" Then
                                If Trim(strRMSLimit(46)) <> "" Then
                                    If Trim(strRMSLimit(47)) <> "" Then
                                        If Trim(strRMSLimit(48)) <> "" Then
                                            If Trim(strRMSLimit(49)) <> "" Then
                                                ' NCX lines are looked up under the exchange name
                                                ' "NCDEX", while MCX lines use "MCX" as written in
                                                ' the file.
                                                strToken = GetToken("NCDEX", Trim(strRMSLimit(45)), "", Trim(strRMSLimit(46)), Trim(strRMSLimit(49)), CLng(Trim(strRMSLimit(48))), Trim(strRMSLimit(47)), "", "", "", "", "")
                                                ' For NCX and MCX only the text before the first
                                                ' comma of GetToken's result is kept, so "A,B"
                                                ' becomes "A". The NSE results are used whole.
                                                If strToken <> "" Then
                                                    Dim strToken1() As String
                                                    strToken1 = Split(strToken, ",")
                                                    strToken = strToken1(0)
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        ElseIf strRMSLimit(1) = "MCX" And UBound(strRMSLimit) >= 49 Then
                            If Trim(strRMSLimit(45)) <> "" Then
                                If Trim(strRMSLimit(46)) <> "" Then
                                    If Trim(strRMSLimit(47)) <> "" Then
                                        If Trim(strRMSLimit(48)) <> "" Then
                                            If Trim(strRMSLimit(49)) <> "" Then
                                                strToken = GetToken("MCX", Trim(strRMSLimit(45)), "", Trim(strRMSLimit(46)), Trim(strRMSLimit(49)), CLng(Trim(strRMSLimit(48))), Trim(strRMSLimit(47)), "", "", "", "", "")
                                                If strToken <> "" Then
                                                    Dim strToken1() As String
                                                    strToken1 = Split(strToken, ",")
                                                    strToken = strToken1(0)
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        ' A found token is added under 10100 only when field 19 was blank, so a
                        ' request carries at most one 10100 entry.
                        If strToken <> "" Then
                            oCtRQMsg.OMaddData(10100, Trim(strToken))
                        End If
                    End If
                End If
                ' Every request carries SourceUserId under tag 54247, whatever strType is.
                oCtRQMsg.OMaddData(54247, Trim(SourceUserId))

                ' Tag 32760 gets the zero-based line index and the total count joined by a comma,
                ' so the third line of ten sends "2,10".
                oCtRQMsg.OMaddData(32760, (j & "," & i))
                ' Each line goes to addRq with the shared callback and closure as soon as all of
                ' its tags are added.
                oNestNexusEngine.addRq(oCtRQMsg, oRqCb, oRqCClosure)
                ' Releases only the local reference; the next pass declares and creates a new
                ' message anyway.
                oCtRQMsg = Nothing
            Next
            ' Reached only when every line was handed to addRq without an exception. It records
            ' the upload, not any server response.
            WriteLog("RMS Limits - File Uploaded.", "")
        Catch ex As Exception
            ' Errors are shown to the user and not rethrown, so the caller cannot tell from this
            ' method whether every line was sent.
            MsgBox(ex.Message)
        End Try
    End Function

End Module
