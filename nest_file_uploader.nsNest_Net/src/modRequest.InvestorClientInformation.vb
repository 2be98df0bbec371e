' Builds one add-or-modify request for each row in the upload form's validated list and submits
' it. Each list item is a pipe-delimited record whose fixed positions map to numbered tags,
' written through OMNM into the request message. Tags are written only for fields that the row
' contains and that are not blank. strAdd selects the request name and the tags used only on add
' or only on modify; form checkboxes and the GENERATE_PWD and ENABLE_AU config values also shape
' each message. Every message goes to oNestNexusEngine.addRq with one shared callback and context,
' plus its row position and the total row count.
Imports com.prideren.omne.om

Partial Module modRequest

    ''' <summary>
    ''' Branches only on the exact strings "Add" and "Modify". For every row, the request name is
    ''' picked first, then tags are written in a fixed order: identity and passwords, fields 6 to 91
    ''' by position, form attributes, add-only constants, and the row counter last.
    ''' </summary>
    Public Function ReqInvestorClientInformation(ByVal strAdd As String)
        Dim strRqName As String
        Dim oCRqCB As modCallBack.CRq_Cb
        Dim oContext As Object
        Dim k As Integer
        Dim attri() As String
        Try
            ' A single callback and context object is created once, before the loop, and passed
            ' with every row's request. The row position sent under tag 32760 is what separates
            ' one row's request from another's.
            oCRqCB = New modCallBack.CRq_Cb
            oContext = New Object

            Dim lngCount As Long
            ' The count is read once, before the loop. The loop runs from 0 to count minus 1, so
            ' an empty list submits nothing.
            lngCount = theFileUploadForm.lstValidationFine.Items.Count
            Dim r As Integer
            For r = 0 To lngCount - 1

                Dim stItem = theFileUploadForm.lstValidationFine.Items(r).ToString()
                ' Split returns a zero-based array, so UBound is the highest index, and UBound >=
                ' n means field n exists. For example, "A|B|C" gives UBound 2. Indexes 0 to 5 are
                ' read below without this check in both modes, so a row needs at least six fields.
                ' A shorter row throws, and the Catch handles it.
                Dim strEachItemList() As String = Split(stItem, "|")

                If strAdd = "Add" Then
                    If UBound(strEachItemList) >= 29 Then
                        If Trim(strEachItemList(29)) = "" Then
                            ' These defaults apply only on add. They are written into the array
                            ' before the request-name test below, so blank fields 29 and 30 still
                            ' count as filled there. They are also sent later as tags 64968 and
                            ' 64967.
                            strEachItemList(29) = "NSDL BENEFICIARY"
                        End If
                    End If
                    If UBound(strEachItemList) >= 30 Then
                        If Trim(strEachItemList(30)) = "" Then
                            strEachItemList(30) = "NSDL"
                        End If
                    End If

                    If UBound(strEachItemList) >= 51 Then
                        If Trim(strEachItemList(51)) = "" Then
                            ' Field 51 defaults to the trimmed client id from field 1. For
                            ' example, " C100 " becomes "C100".
                            strEachItemList(51) = Trim(strEachItemList(1))
                        End If
                    End If
                    If UBound(strEachItemList) >= 52 Then
                        If Trim(strEachItemList(52)) = "" Then
                            strEachItemList(52) = "SINGLE"
                        End If
                    End If

                    ' The DP-details request name is used only when the row reaches index 52 and
                    ' fields 12, 16, 29, 30, 51 and 52 are all non-blank. Because of the defaults
                    ' above, an add row only has to supply 12 and 16 itself. Every index tested
                    ' here is at most 52, so the UBound guard covers them all even though And
                    ' evaluates every term.
                    If UBound(strEachItemList) >= 52 Then
                        If Trim(strEachItemList(12)) <> "" And Trim(strEachItemList(16)) <> "" And Trim(strEachItemList(29)) <> "" And Trim(strEachItemList(30)) <> "" _
                            And Trim(strEachItemList(51)) <> "" And Trim(strEachItemList(52)) <> "" Then
                            strRqName = "om_add_investor_clnt_dp_details_fu"
                        Else
                            strRqName = "om_add_investor_client_fu"
                        End If
                    Else
                        strRqName = "om_add_investor_client_fu"
                    End If
                ElseIf strAdd = "Modify" Then

                    ' Modify fills in no defaults, so all six fields must be non-blank in the row
                    ' itself to get the DP-details request name.
                    If UBound(strEachItemList) >= 52 Then
                        If Trim(strEachItemList(12)) <> "" And Trim(strEachItemList(16)) <> "" And Trim(strEachItemList(29)) <> "" And Trim(strEachItemList(30)) <> "" _
                            And Trim(strEachItemList(51)) <> "" And Trim(strEachItemList(52)) <> "" Then
                            strRqName = "om_modify_investor_clnt_dp_details_fu"
                        Else
                            strRqName = "om_modify_investor_client_fu"
                        End If
                    Else
                        strRqName = "om_modify_investor_client_fu"
                    End If
                End If

                ' Each row gets its own request, created by name. nm wraps that request's message,
                ' and every OMaddData call below writes a tag/value pair into it.
                Dim oReq As OMRequest = New OMRequest(strRqName)
                Dim nm As OMNM = New OMNM(oReq.OMgetRqMsg())

                ' The trimmed SourceUserId is written first, on every request, in both modes.
                nm.OMaddData(54247, Trim(SourceUserId))
                ' A non-blank client id from field 1 is sent twice, under tag 30001 and tag 54002.
                If Trim(strEachItemList(1)) <> "" Then
                    nm.OMaddData(30001, Trim(strEachItemList(1)))
                End If
                    If Trim(strEachItemList(1)) <> "" Then
                        nm.OMaddData(54002, Trim(strEachItemList(1)))   'investor Client Id
                    End If
                    If strAdd = "Add" Then
                        ' On add, the id from field 0 is uppercased but never broker-postfixed. On
                        ' modify, the postfix is applied when the checkbox is set.
                        nm.OMaddData(54001, Trim(UCase(strEachItemList(0))))
                        nm.OMaddData(31003, Trim(strEachItemList(2)))       '[66] User Name

                        If theFileUploadForm.chkPostFixBroker.Checked = True Then
                            ' With the postfix option, the broker id is uppercased, trimmed and
                            ' suffixed with "-" and BrokerCode. For example, "br1" with BrokerCode
                            ' "X" becomes "BR1-X".
                            nm.OMaddData(64053, UCase(Trim(strEachItemList(3))) + "-" + BrokerCode)   '[Broker_id]
                        Else
                            nm.OMaddData(64053, UCase(Trim(strEachItemList(3))))   '[Broker_id]
                        End If
                        ' The flag starts as "Y" before the config lookup. The result is
                        ' uppercased, so "y" also enables the password tags.
                        Dim strNestPwd1 As String = "Y"
                        fetche_config_value("GENERATE_PWD", strNestPwd1)
                        If UCase(strNestPwd1) = "Y" Then
                            ' When enabled, field 4 is sent untrimmed with flag 63201 "Y", even if
                            ' it is blank. Flag 63202 is added when field 5 is non-blank, or when
                            ' field 5 is blank and field 41 is "Y". So 63202 appears at most once.
                            nm.OMaddData(30004, (strEachItemList(4))) 'temporary password
                            nm.OMaddData(63201, "Y") 'temp_pwd_flag
                            If Trim(strEachItemList(5)) <> "" Then
                                nm.OMaddData(63211, (strEachItemList(5))) 'temporary password
                                nm.OMaddData(63202, "Y") 'retain_pwd_flag

                            End If
                            If UBound(strEachItemList) >= 41 Then
                                If Trim(strEachItemList(41)) = "Y" Then     'generate PAssword() flag
                                    If Trim(strEachItemList(5)) = "" Then
                                        nm.OMaddData(63202, "Y") 'retain_pwd_flag
                                    End If
                                End If
                            End If
                        End If
                        ' Tag 10109 is written once per allowed order type, so repeating the tag
                        ' carries a list. "AU" is appended only when ENABLE_AU reads "Y". That
                        ' value starts empty, so it is left out unless the config supplies it.
                        nm.OMaddData(10109, "MKT")
                        nm.OMaddData(10109, "L")
                        nm.OMaddData(10109, "SL")
                        nm.OMaddData(10109, "SL-M")
                        Dim strStopFlag1 As String = ""
                        fetche_config_value("ENABLE_AU", strStopFlag1)
                        If UCase(strStopFlag1) = "Y" Then
                            nm.OMaddData(10109, "AU")
                        End If
                        ' On add, 63225 is always "Y". Field 56 further down can write a second
                        ' 63225 value.
                        nm.OMaddData(63225, "Y")

                    End If

                If strAdd = "Modify" Then
                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        ' On modify, the postfix option suffixes both the id under 54001 and the
                        ' name under 31003, unlike add, which suffixes only the broker id.
                        nm.OMaddData(54001, Trim(UCase(strEachItemList(0))) + "-" + BrokerCode)
                        nm.OMaddData(31003, Trim(strEachItemList(2)) + "-" + BrokerCode)       '[66] User Name
                    Else
                        nm.OMaddData(54001, Trim(UCase(strEachItemList(0))))
                        nm.OMaddData(31003, Trim(strEachItemList(2)))       '[66] User Name
                    End If

                    ' On modify, a non-blank field 4 sends the password with flag 63201.
                    ' Otherwise, field 40 equal to "Y" sends only the flag.
                    If Trim(strEachItemList(4)) <> "" Then
                        nm.OMaddData(30004, (strEachItemList(4))) 'temporary password
                        nm.OMaddData(63201, "Y") 'temp_pwd_flag
                    Else
                        If UBound(strEachItemList) >= 40 Then
                            If Trim(strEachItemList(40)) = "Y" Then     'reset password flag
                                nm.OMaddData(63201, "Y") 'temp_pwd_flag
                            End If
                        End If
                    End If

                    ' Field 5 mirrors the rule for field 4. A value sends 63211 plus 63202. A
                    ' blank value with field 41 equal to "Y" sends only 63202.
                    If Trim(strEachItemList(5)) <> "" Then
                        nm.OMaddData(63211, (strEachItemList(5))) 'temporary password
                        nm.OMaddData(63202, "Y") 'retain_pwd_flag
                    Else
                        If UBound(strEachItemList) >= 41 Then
                            If Trim(strEachItemList(41)) = "Y" Then
                                nm.OMaddData(63202, "Y") 'retain_pwd_flag
                            End If
                        End If
                    End If

                End If

                ' From here on, each position follows one pattern: it is sent only if it exists
                ' and is non-blank after Trim. For positions 6 to 30, the value itself is sent
                ' untrimmed.
                If UBound(strEachItemList) >= 6 Then
                    If Trim(strEachItemList(6)) <> "" Then
                        nm.OMaddData(50110, strEachItemList(6))           '[120] Exchange Broker Id Nest Order Nexus allows only 1 Exchange Broker ID per User
                    End If
                End If
                If UBound(strEachItemList) >= 7 Then
                    If Trim(strEachItemList(7)) <> "" Then
                        nm.OMaddData(10046, strEachItemList(7))           '[110] Nest Order Nexus allows only 1 Branch Id per user
                    End If
                End If
                If UBound(strEachItemList) >= 8 Then
                    If Trim(strEachItemList(8)) <> "" Then
                        nm.OMaddData(64950, strEachItemList(8))           '[02]
                    End If
                End If
                If UBound(strEachItemList) >= 9 Then
                    If Trim(strEachItemList(9)) <> "" Then
                        nm.OMaddData(64952, strEachItemList(9))           '[03]
                    End If
                End If
                If UBound(strEachItemList) >= 10 Then
                    If Trim(strEachItemList(10)) <> "" Then
                        nm.OMaddData(50111, strEachItemList(10))        '[04]
                    End If
                End If
                ' Field 11 is sent only on add.
                If UBound(strEachItemList) >= 11 And strAdd = "Add" Then
                    If Trim(strEachItemList(11)) <> "" Then
                        nm.OMaddData(64052, strEachItemList(11))        '[129]
                    End If
                End If
                If UBound(strEachItemList) >= 12 Then
                    If Trim(strEachItemList(12)) <> "" Then
                        nm.OMaddData(64966, strEachItemList(12))       '[05]
                    End If
                End If
                If UBound(strEachItemList) >= 13 Then
                    If Trim(strEachItemList(13)) <> "" Then
                        nm.OMaddData(64973, strEachItemList(13))       '[06]
                    End If
                End If
                If UBound(strEachItemList) >= 14 Then
                    If Trim(strEachItemList(14)) <> "" Then
                        nm.OMaddData(64974, strEachItemList(14))       '[07]
                    End If
                End If
                If UBound(strEachItemList) >= 15 Then
                    If Trim(strEachItemList(15)) <> "" Then
                        nm.OMaddData(54376, strEachItemList(15))       '[08]
                    End If
                End If
                If UBound(strEachItemList) >= 16 Then
                    If Trim(strEachItemList(16)) <> "" Then
                        nm.OMaddData(64916, strEachItemList(16))     '[09]
                    End If
                End If
                If UBound(strEachItemList) >= 17 Then
                    If Trim(strEachItemList(17)) <> "" Then
                        ' Only the seven listed codes produce a 12007 value. Any other code sends
                        ' nothing for this field.
                        Select Case strEachItemList(17)
                            Case "NRI"
                                nm.OMaddData(12007, "NRI")      '[10]
                            Case "NI"
                                nm.OMaddData(12007, "Non-Institutional")      '[10]
                            Case "I"
                                nm.OMaddData(12007, "Institutionals")      '[10]
                            Case "FN"
                                nm.OMaddData(12007, "Foreign Nationals")      '[10]
                            Case "NDPMS"
                                nm.OMaddData(12007, "NDPMS")      '[10]
                            Case "PMS"
                                nm.OMaddData(12007, "PMS")      '[10]
                            Case "Non Individual"
                                nm.OMaddData(12007, "Non Individual")      '[10]
                        End Select
                    End If
                End If
                If UBound(strEachItemList) >= 18 Then
                    If Trim(strEachItemList(18)) <> "" Then
                        nm.OMaddData(64953, strEachItemList(18))     '[11]
                    End If
                End If
                If UBound(strEachItemList) >= 19 Then
                    If Trim(strEachItemList(19)) <> "" Then         '[12]
                        ' A non-blank field 19 sends two tags: the fixed "ECS" under 64836 and the
                        ' field value under 64955.
                        nm.OMaddData(64836, "ECS")
                        nm.OMaddData(64955, strEachItemList(19))
                    End If
                End If
                If UBound(strEachItemList) >= 20 Then
                    If Trim(strEachItemList(20)) <> "" Then
                        nm.OMaddData(64911, strEachItemList(20))   '[13]
                    End If
                End If
                If UBound(strEachItemList) >= 21 Then
                    If Trim(strEachItemList(21)) <> "" Then
                        nm.OMaddData(64954, strEachItemList(21))   '[14]
                    End If
                End If
                If UBound(strEachItemList) >= 22 Then
                    If Trim(strEachItemList(22)) <> "" Then
                        ' Status letters A, D, S and Q become words under 54003. Other letters
                        ' send nothing.
                        Select Case strEachItemList(22)
                            Case "A"
                                nm.OMaddData(54003, "Activated")      '[15]
                            Case "D"
                                nm.OMaddData(54003, "Deactivated")      '[15]
                            Case "S"
                                nm.OMaddData(54003, "Suspended")      '[15]
                            Case "Q"
                                nm.OMaddData(54003, "Square-Off")      '[15]
                        End Select
                    End If
                End If
                If UBound(strEachItemList) >= 23 Then
                    ' Field 23 is split on commas. One item is sent whole, and only when postfixed
                    ' is it trimmed. Two items are each sent if non-blank. Three or more items,
                    ' such as "G1,G2,G3" with UBound 2, match neither branch, and nothing is sent.
                    Dim stra() As String = Split(strEachItemList(23), ",")
                    If UBound(stra) = 0 Then
                        If theFileUploadForm.chkPostFixBroker.Checked = True Then
                            If Trim(strEachItemList(23)) <> "" Then
                                nm.OMaddData(13034, Trim(strEachItemList(23)) + "-" + BrokerCode)       '[17]"
                            End If
                        Else
                            If Trim(strEachItemList(23)) <> "" Then
                                nm.OMaddData(13034, strEachItemList(23))       '[17]"
                            End If
                        End If
                    ElseIf UBound(stra) = 1 Then
                        If theFileUploadForm.chkPostFixBroker.Checked = True Then
                            If Trim(stra(0)) <> "" Then
                                nm.OMaddData(13034, Trim(stra(0)) + "-" + BrokerCode)       '[17]"
                            End If
                            If Trim(stra(1)) <> "" Then
                                nm.OMaddData(13034, Trim(stra(1)) + "-" + BrokerCode)       '[17]"
                            End If
                        Else
                            If Trim(stra(0)) <> "" Then
                                nm.OMaddData(13034, stra(0))       '[17]"
                            End If
                            If Trim(stra(1)) <> "" Then
                                nm.OMaddData(13034, stra(1))       '[17]"
                            End If
                        End If
                    End If
                End If
                If UBound(strEachItemList) >= 24 Then
                    If Trim(strEachItemList(24)) <> "" Then
                        If theFileUploadForm.chkPostFixBroker.Checked = True Then
                            ' Field 24 is trimmed and, with the postfix option, suffixed with "-"
                            ' and BrokerCode, the same way as the broker id.
                            nm.OMaddData(64060, Trim(strEachItemList(24)) + "-" + BrokerCode)       '[18]
                        Else
                            nm.OMaddData(64060, Trim(strEachItemList(24)))       '[18]
                        End If
                    End If
                End If
                If UBound(strEachItemList) >= 25 Then
                    If Trim(strEachItemList(25)) <> "" Then
                        nm.OMaddData(12014, strEachItemList(25))   '[19]
                    End If
                End If
                If UBound(strEachItemList) >= 26 Then
                    If Trim(strEachItemList(26)) <> "" Then         '[20]
                        ' Every comma-separated part is sent trimmed under 63212, including empty
                        ' parts. For example, "A,,B" sends "A", "" and "B".
                        Dim strb() As String = Split(strEachItemList(26), ",")
                        If UBound(strb) = 0 Then
                            nm.OMaddData(63212, Trim(strEachItemList(26)))
                        Else
                            For k = 0 To UBound(strb)
                                nm.OMaddData(63212, Trim(strb(k)))
                            Next
                        End If
                    End If
                End If
                If UBound(strEachItemList) >= 27 Then
                    If Trim(strEachItemList(27)) <> "" Then
                        nm.OMaddData(63248, strEachItemList(27))       '[21]
                    End If
                End If
                If UBound(strEachItemList) >= 28 Then
                    If Trim(strEachItemList(28)) <> "" Then
                        nm.OMaddData(63227, strEachItemList(28))   '[22]
                    End If
                End If
                If UBound(strEachItemList) >= 29 Then
                    If Trim(strEachItemList(29)) <> "" Then
                        nm.OMaddData(64968, strEachItemList(29))       '[23]
                    End If
                End If

                If UBound(strEachItemList) >= 30 Then
                    If Trim(strEachItemList(30)) <> "" Then
                        nm.OMaddData(64967, strEachItemList(30))   '[24]
                    End If
                End If
                If UBound(strEachItemList) >= 31 Then
                    If Trim(strEachItemList(31)) <> "" Then
                        nm.OMaddData(63236, Trim(strEachItemList(31)))   '[25]

                    End If
                End If
                ' Tag 64056 is written only on add. Field 32 is used only when Str_UserType is
                ' "SUPER_ADMIN" and the field is non-blank. Every other add case, including rows
                ' too short to have field 32, sends UserIdBroker.
                If strAdd = "Add" And UBound(strEachItemList) >= 32 Then
                    If Str_UserType = "SUPER_ADMIN" And Trim(strEachItemList(32)) <> "" Then
                        nm.OMaddData(64056, Trim(strEachItemList(32)))     '[130]
                    Else
                        nm.OMaddData(64056, UserIdBroker)     '[130]
                    End If
                ElseIf strAdd = "Add" Then
                    nm.OMaddData(64056, UserIdBroker)     '[130]
                End If
                If UBound(strEachItemList) >= 33 Then   '[32] IPV_SCRIP_TYPE_ALLOWED
                    ' Each non-blank comma part of field 33 is sent untrimmed under 64030. When an
                    ' add row has this field blank or missing, the two defaults "MIS" and "CNC"
                    ' are sent instead. A modify row sends nothing in that case.
                    Dim strarray As String() = Split(strEachItemList(33), ",")
                    If Trim(strEachItemList(33)) <> "" Then
                        For k = 0 To UBound(strarray)
                            If Trim(strarray(k)) <> "" Then
                                nm.OMaddData(64030, strarray(k))       '[32]"
                            End If
                        Next
                    Else
                        If strAdd = "Add" Then
                            nm.OMaddData(64030, "MIS")       '[32]"
                            nm.OMaddData(64030, "CNC")       '[32]"
                        End If
                    End If
                ElseIf strAdd = "Add" Then
                    nm.OMaddData(64030, "MIS")       '[32]"
                    nm.OMaddData(64030, "CNC")       '[32]"
                End If
                If UBound(strEachItemList) >= 34 Then
                    ' Fields 34 to 39 are tested without Trim, so a value made only of spaces
                    ' passes the test and is sent as an empty trimmed string.
                    If strEachItemList(34) <> "" Then
                        nm.OMaddData(64958, Trim(strEachItemList(34)))       '[26]
                    End If
                End If
                If UBound(strEachItemList) >= 35 Then
                    If strEachItemList(35) <> "" Then
                        nm.OMaddData(64956, Trim(strEachItemList(35)))   '[27]
                    End If
                End If
                If UBound(strEachItemList) >= 36 Then
                    If strEachItemList(36) <> "" Then
                        nm.OMaddData(64959, Trim(strEachItemList(36)))       '[28]
                    End If
                End If
                If UBound(strEachItemList) >= 37 Then
                    If strEachItemList(37) <> "" Then
                        nm.OMaddData(64963, Trim(strEachItemList(37)))   '[29]
                    End If
                End If
                If UBound(strEachItemList) >= 38 Then
                    If strEachItemList(38) <> "" Then
                        nm.OMaddData(64961, Trim(strEachItemList(38)))       '[30]
                    End If
                End If
                If UBound(strEachItemList) >= 39 Then
                    If strEachItemList(39) <> "" Then
                        nm.OMaddData(64964, Trim(strEachItemList(39)))   '[31]
                    End If
                End If
                If UBound(strEachItemList) >= 42 Then           'mobile number
                    If strEachItemList(42) <> "" Then
                        nm.OMaddData(64915, Trim(strEachItemList(42)))   '[34]]
                    End If
                End If
                If UBound(strEachItemList) >= 43 Then           'Opening date
                    If strEachItemList(43) <> "" Then
                        ' The opening date is converted by convert_to_mmddyyyy and stored back
                        ' into the array before being sent under 64935.
                        strEachItemList(43) = convert_to_mmddyyyy(strEachItemList(43))
                        nm.OMaddData(64935, Trim(strEachItemList(43)))   '[35]]
                    End If
                End If
                If UBound(strEachItemList) >= 44 Then
                    If Trim(strEachItemList(44)) <> "" Then
                        nm.OMaddData(43438, (strEachItemList(44)))
                    End If
                End If
                If strAdd = "Modify" Then
                    If UBound(strEachItemList) >= 45 Then
                        If Trim(strEachItemList(45)) = "Y" Then
                            ' Tag 43439 is sent only on modify, and only when field 45 is exactly
                            ' "Y". Any other value leaves the tag out.
                            nm.OMaddData(43439, Trim(strEachItemList(45)))  'Account lock
                        End If
                    End If
                End If
                If UBound(strEachItemList) >= 46 Then
                    If Trim(strEachItemList(46)) <> "" Then
                        nm.OMaddData(63213, (strEachItemList(46)))
                    End If
                End If

                'FR_DP_DPM->TRD ,FR_DP_ID -> DP ID ,FR_DP_CLNT_ID -> DP Client Id
                If UBound(strEachItemList) >= 47 Then
                    If Trim(strEachItemList(47)) <> "" Then ' Dp Information
                        ' Commas in the DP information are turned into pipes before sending. For
                        ' example, "a,b,c" becomes "a|b|c".
                        Dim strDpInfo As String = Replace(strEachItemList(47), ",", "|")
                        nm.OMaddData(42001, Trim(strDpInfo))
                    End If
                End If
                If UBound(strEachItemList) >= 48 Then
                    If Trim(strEachItemList(48)) <> "" Then
                        nm.OMaddData(42002, Trim(strEachItemList(48)))  '[13] Trade Submission Mode
                    End If
                End If
                If UBound(strEachItemList) >= 49 Then
                    ' Only the exact values "sms,mail" and "mail,sms" are rewritten to "mail|sms".
                    ' Other comma lists are sent unchanged.
                    If Trim(strEachItemList(49)) <> "" Then
                        '********* CHANGES OF COMMNICATION PREF ******'
                        If strEachItemList(49) = "sms,mail" Or strEachItemList(49) = "mail,sms" Then
                            strEachItemList(49) = "mail|sms"
                        End If

                        nm.OMaddData(42003, Trim(strEachItemList(49)))  '[14] Email_Sms notification
                    End If
                End If
                If UBound(strEachItemList) >= 50 Then    'Username
                    If Trim(strEachItemList(50)) <> "" Then
                        nm.OMaddData(64807, Trim(strEachItemList(50)))  '[09] Username
                    End If
                End If
                If UBound(strEachItemList) >= 51 Then    'GCI Id
                    If Trim(strEachItemList(51)) <> "" Then
                        nm.OMaddData(64922, Trim(strEachItemList(51)))  '[33] GCI_NUMBER
                    End If
                End If
                If UBound(strEachItemList) >= 52 Then    'Client Type
                    If Trim(strEachItemList(52)) <> "" Then
                        nm.OMaddData(64834, Trim(strEachItemList(52)))  '[34]  Client Type
                    End If
                End If
                If UBound(strEachItemList) >= 53 Then    'End Due Date
                    If Trim(strEachItemList(53)) <> "" Then
                        nm.OMaddData(43447, Trim(strEachItemList(53)))  '[35]  End Due Date
                    End If
                End If

                ' Tag 64827 "Y" is written on every row, in both modes.
                nm.OMaddData(64827, "Y") '[36] Update required
                If UBound(strEachItemList) >= 54 Then    'Updated Request by
                    If Trim(strEachItemList(54)) <> "" Then
                        nm.OMaddData(63240, Trim(strEachItemList(54)))  '[37]  Updated Request by
                    End If
                End If
                If UBound(strEachItemList) >= 55 Then    'Updated Request time
                    If Trim(strEachItemList(55)) <> "" Then
                        nm.OMaddData(63241, Trim(strEachItemList(55)))  '[38]  Updated Request time
                    End If
                End If
                If UBound(strEachItemList) >= 56 Then    '[39] STOP_FLAG
                    If Trim(strEachItemList(56)) <> "" Then
                        ' On add, this value follows the fixed 63225 "Y" written earlier, so the
                        ' tag can appear twice in the message.
                        nm.OMaddData(63225, Trim(strEachItemList(56)))
                    End If
                End If
                If UBound(strEachItemList) >= 57 Then    'Session_id
                    If Trim(strEachItemList(57)) <> "" Then
                        nm.OMaddData(64636, Trim(strEachItemList(57)))  '[40]  Session_id
                    End If
                End If

                If UBound(strEachItemList) >= 58 Then 'ICCL allowed(0/1)
                    If Trim(strEachItemList(58)) <> "" Then
                        nm.OMaddData(64033, Trim(strEachItemList(58)))  '[41]  ICCL allowed(0/1)
                    End If
                End If

                If UBound(strEachItemList) >= 59 Then   'ICCL loadlimit
                    If Trim(strEachItemList(59)) <> "" Then
                        nm.OMaddData(64035, Trim(strEachItemList(59)))  '[42]  ICCL loadlimit
                    End If
                End If

                If UBound(strEachItemList) >= 60 Then 'Cover Order allowed
                    If Trim(strEachItemList(60)) <> "" Then
                        nm.OMaddData(64326, Trim(strEachItemList(60)))  '[43]  Cover Order allowed
                    End If
                End If

                If UBound(strEachItemList) >= 61 Then 'Bracket Order allowed
                    If Trim(strEachItemList(61)) <> "" Then
                        nm.OMaddData(64951, Trim(strEachItemList(61)))  '[44]  Bracket Order allowed
                    End If
                End If

                If UBound(strEachItemList) >= 62 Then 'quick_pay
                    If Trim(strEachItemList(62)) <> "" Then
                        If strAdd = "Modify" Then
                            ' On modify, "-1" sends a single space under 61622 instead of a value.
                            ' Any other value, and every add value including "-1", has its commas
                            ' turned into pipes.
                            If Trim(strEachItemList(62)) = "-1" Then
                                nm.OMaddData(61622, " ")  '[45]  quick_pay
                            Else
                                Dim strQuickPay As String = Replace(strEachItemList(62), ",", "|")
                                nm.OMaddData(61622, Trim(strQuickPay))  '[45]  quick_pay
                            End If
                        ElseIf strAdd = "Add" Then
                            Dim strQuickPay As String = Replace(strEachItemList(62), ",", "|")
                            nm.OMaddData(61622, Trim(strQuickPay))  '[45]  quick_pay
                        End If
                    End If
                End If
                If UBound(strEachItemList) >= 63 Then     'Institutional_structure_lvl
                    If Trim(strEachItemList(63)) <> "" Then
                        nm.OMaddData(64969, Trim(strEachItemList(63)))
                    End If
                End If

                If UBound(strEachItemList) >= 64 Then       'wealth manager user ID
                    If Trim(strEachItemList(64)) <> "" Then
                        nm.OMaddData(64957, Trim(strEachItemList(64)))
                    End If
                End If

                If UBound(strEachItemList) >= 65 Then   'om_client_inst_type_lvl2
                    If Trim(strEachItemList(65)) <> "" Then
                        nm.OMaddData(64962, Trim(strEachItemList(65)))
                    End If
                End If
                If UBound(strEachItemList) >= 66 Then   'First_Name
                    If Trim(strEachItemList(66)) <> "" Then
                        nm.OMaddData(64979, Trim(strEachItemList(66)))
                    End If
                End If
                If UBound(strEachItemList) >= 67 Then   'Middle_Name
                    If Trim(strEachItemList(67)) <> "" Then
                        nm.OMaddData(64980, Trim(strEachItemList(67)))
                    End If
                End If

                If UBound(strEachItemList) >= 68 Then   'Last_Name
                    If Trim(strEachItemList(68)) <> "" Then
                        nm.OMaddData(64981, Trim(strEachItemList(68)))
                    End If
                End If
                If UBound(strEachItemList) >= 69 Then   'Title
                    If Trim(strEachItemList(69)) <> "" Then
                        nm.OMaddData(64982, Trim(strEachItemList(69)))
                    End If
                End If
                If UBound(strEachItemList) >= 70 Then   'Company_Code
                    If Trim(strEachItemList(70)) <> "" Then
                        nm.OMaddData(64990, Trim(strEachItemList(70)))
                    End If
                End If
                If UBound(strEachItemList) >= 71 Then   'Certificate_number
                    If Trim(strEachItemList(71)) <> "" Then
                        nm.OMaddData(64991, Trim(strEachItemList(71)))
                    End If
                End If
                If UBound(strEachItemList) >= 72 Then       'PAN_no
                    If Trim(strEachItemList(72)) <> "" Then
                        nm.OMaddData(64992, Trim(strEachItemList(72)))
                    End If
                End If
                If UBound(strEachItemList) >= 73 Then       'pan_attach
                    If Trim(strEachItemList(73)) <> "" Then
                        nm.OMaddData(64993, Trim(strEachItemList(73)))
                    End If
                End If
                If UBound(strEachItemList) >= 74 Then       'cin_no
                    If Trim(strEachItemList(74)) <> "" Then
                        nm.OMaddData(64995, Trim(strEachItemList(74)))
                    End If
                End If
                If UBound(strEachItemList) >= 75 Then       'cin_attach
                    If Trim(strEachItemList(75)) <> "" Then
                        nm.OMaddData(64996, Trim(strEachItemList(75)))
                    End If
                End If
                If UBound(strEachItemList) >= 76 Then       'GSTN_no
                    If Trim(strEachItemList(76)) <> "" Then
                        nm.OMaddData(64997, Trim(strEachItemList(76)))
                    End If
                End If
                If UBound(strEachItemList) >= 77 Then       'gstn_attach
                    If Trim(strEachItemList(77)) <> "" Then
                        nm.OMaddData(64998, Trim(strEachItemList(77)))
                    End If
                End If
                If UBound(strEachItemList) >= 78 Then       'EOS_ELOCLASS_ACTION
                    If Trim(strEachItemList(78)) <> "" Then
                        nm.OMaddData(63283, Trim(strEachItemList(78)))
                    End If
                End If
                If UBound(strEachItemList) >= 79 Then       'EOS_ELOCLASS_LOANLIMIT
                    If Trim(strEachItemList(79)) <> "" Then
                        nm.OMaddData(63284, Trim(strEachItemList(79)))
                    End If
                End If
                If UBound(strEachItemList) >= 80 Then       'EOS_ELOCLASS_LOANTERM
                    If Trim(strEachItemList(80)) <> "" Then
                        nm.OMaddData(63285, Trim(strEachItemList(80)))
                    End If
                End If
                If UBound(strEachItemList) >= 81 Then       'EOS_ELOCLASS_LOANINT
                    If Trim(strEachItemList(81)) <> "" Then
                        nm.OMaddData(63286, Trim(strEachItemList(81)))
                    End If
                End If
                If UBound(strEachItemList) >= 82 Then       'EOS_PLEDGEM_ACTION
                    If Trim(strEachItemList(82)) <> "" Then
                        nm.OMaddData(63287, Trim(strEachItemList(82)))
                    End If
                End If
                If UBound(strEachItemList) >= 83 Then       'EOS_PLEDGEM_MINVAL
                    If Trim(strEachItemList(83)) <> "" Then
                        nm.OMaddData(63288, Trim(strEachItemList(83)))
                    End If
                End If
                ' Each index is guarded inside its own group with AndAlso, so a short row is never
                ' indexed past its end. When both 84 and 85 are filled, one value joins the two
                ' prefixed parts with "|". For example, X and Y give the first prefix plus X, then
                ' "|", then the second prefix plus Y. When only one is filled, only its prefix is
                ' used.
                If (UBound(strEachItemList) >= 84 AndAlso Trim(strEachItemList(84)) <> "") And (UBound(strEachItemList) >= 85 AndAlso Trim(strEachItemList(85)) <> "") Then
                    nm.OMaddData(61350, Trim("nse_mf:" + strEachItemList(84) + "|bse_mf:" + strEachItemList(85)))
                ElseIf UBound(strEachItemList) >= 84 AndAlso Trim(strEachItemList(84)) <> "" Then
                    nm.OMaddData(61350, Trim("nse_mf:" + strEachItemList(84)))
                ElseIf UBound(strEachItemList) >= 85 AndAlso Trim(strEachItemList(85)) <> "" Then
                    nm.OMaddData(61350, Trim("bse_mf:" + strEachItemList(85)))
                End If
                If (UBound(strEachItemList) >= 86 AndAlso Trim(strEachItemList(86)) <> "") And (UBound(strEachItemList) >= 87 AndAlso Trim(strEachItemList(87)) <> "") Then
                    ' Fields 86 and 87 follow the same combining rule as 84 and 85, but are
                    ' written under tag 61351.
                    nm.OMaddData(61351, Trim("nse_mf:" + strEachItemList(86) + "|bse_mf:" + strEachItemList(87)))
                ElseIf UBound(strEachItemList) >= 86 AndAlso Trim(strEachItemList(86)) <> "" Then
                    nm.OMaddData(61351, Trim("nse_mf:" + strEachItemList(86)))
                ElseIf UBound(strEachItemList) >= 87 AndAlso Trim(strEachItemList(87)) <> "" Then
                    nm.OMaddData(61351, Trim("bse_mf:" + strEachItemList(87)))
                End If
                If UBound(strEachItemList) >= 88 Then       '61648	Excluded Exchange Segments
                    If Trim(strEachItemList(88)) <> "" Then
                        ' Excluded segments have their commas turned into pipes, the same as the
                        ' DP information and quick_pay.
                        Dim strExcluded_Exchange As String = Replace(strEachItemList(88), ",", "|")
                        nm.OMaddData(61648, Trim(strExcluded_Exchange))
                    End If
                End If
                If UBound(strEachItemList) >= 89 Then           '61108	Status_Active_Email
                    If Trim(strEachItemList(89)) <> "" Then
                        nm.OMaddData(61108, Trim(strEachItemList(89)))
                    End If
                End If

                If UBound(strEachItemList) >= 90 Then           'Check pan with uid
                    If Trim(strEachItemList(90)) <> "" Then
                        ' Field 90 is uppercased but not trimmed.
                        nm.OMaddData(61649, UCase(strEachItemList(90)))
                    End If
                End If
                If UBound(strEachItemList) >= 91 Then           '64833 Category
                    If Trim(strEachItemList(91)) <> "" Then
                        ' The string is compared with the integer Case values by numeric
                        ' conversion, so "01" matches 1. Values outside 1 to 15 send nothing. A
                        ' non-numeric value cannot be converted and raises an exception, which
                        ' ends the loop through the Catch.
                        Select Case strEachItemList(91)
                            Case 1
                                nm.OMaddData(64833, "INDIVIDUAL")
                            Case 2
                                nm.OMaddData(64833, "ON BEHALF OF MINOR")
                            Case 3
                                nm.OMaddData(64833, "HUF")
                            Case 4
                                nm.OMaddData(64833, "CORPORATE")
                            Case 5
                                nm.OMaddData(64833, "NRE")
                            Case 6
                                nm.OMaddData(64833, "NRO")
                            Case 7
                                nm.OMaddData(64833, "Limited Liability Partnership")
                            Case 8
                                nm.OMaddData(64833, "AOP")
                            Case 9
                                nm.OMaddData(64833, "Public Limited Company")
                            Case 10
                                nm.OMaddData(64833, "Private Limited Company")
                            Case 11
                                nm.OMaddData(64833, "Partnership Firm")
                            Case 12
                                nm.OMaddData(64833, "Body Corporate")
                            Case 13
                                nm.OMaddData(64833, "Person of Indian Origin")
                            Case 14
                                nm.OMaddData(64833, "Trust")
                            Case 15
                                nm.OMaddData(64833, "Society")
                            Case Else
                        End Select
                    End If
                End If

                '-- Add: nest attributes for CFD --------------------'
                If theFileUploadForm.chkAttributesAction.Checked Then
                    ' strNestAttributes is cleared and rebuilt for each row. Each checked item is
                    ' split on ":". Its distinct names are collected in first-seen order, and
                    ' items that contain a colon are also sent whole under 64815. For example,
                    ' checked "A:1", "A:2" and "B" send 64815 "A:1" and "A:2", then 44201 "A" and
                    ' "B".
                    strNestAttributes.Clear()
                    If theFileUploadForm.chkLstAttributesAction.CheckedItems.Count > 0 Then
                        For j As Integer = 0 To theFileUploadForm.chkLstAttributesAction.CheckedItems.Count() - 1
                            attri = Split(theFileUploadForm.chkLstAttributesAction.CheckedItems(j), ":")

                            If strNestAttributes.Contains(attri(0)) = False Then
                                strNestAttributes.Add(attri(0))
                            End If

                            If UBound(attri) > 0 Then
                                nm.OMaddData(64815, theFileUploadForm.chkLstAttributesAction.CheckedItems(j))
                            End If
                        Next
                        ' k is shared with the earlier loops over fields 26 and 33. Each loop
                        ' resets it, so its value does not carry between them.
                        For k = 0 To strNestAttributes.Count - 1
                            nm.OMaddData(44201, strNestAttributes.Item(k))
                        Next
                    End If
                End If

                '----------------------------------------------------'
                If strAdd = "Add" Then
                    ' These two tags are written only on add, after all field tags.
                    nm.OMaddData(64710, "N")                'is_broker_managed value is 'N'
                    nm.OMaddData(54036, "INVESTOR_CLIENT")
                End If

                ' Tag 32760 carries the zero-based row position and the total row count. For
                ' example, the third of five rows sends "2,5".
                nm.OMaddData(32760, r & "," & lngCount)
                Dim oRq As OMRequest

                ' Each row is submitted as soon as it is built, so rows already handed to addRq
                ' stay submitted even if a later row fails.
                oRq = oNestNexusEngine.addRq(nm, oCRqCB, oContext)
                nm = Nothing

            Next
        Catch ex As Exception
            ' Any exception, whether from a short row, a failed conversion or the engine, shows
            ' its message and leaves the loop. Rows after the failing one are not submitted.
            MsgBox(ex.Message)

        End Try

    End Function

End Module
