' Turns each row of the loaded spreadsheet table into one investor client add or modify message
' and submits it to the Nest engine. ReqInvestorClientInformation_MFSS picks the request type once
' from its argument and reads spreadsheet cells by fixed column index. It also reads options from
' theFileUploadForm (broker postfix, remove data, attribute actions) and settings from
' fetche_config_value, then maps each cell to a message tag. Every row gets a fresh message, but
' all submissions share one request object, one callback and one context. Rows marked
' VALIDATE_ERROR in column 0 are skipped, and a failing row is logged and skipped without stopping
' the rest.
Imports System.Data.OleDb
Imports System.Data.SqlClient

Imports com.prideren.omne.om
Imports com.prideren.omne.ose
Imports Microsoft.Office.Interop
Imports System.Security.Cryptography.X509Certificates
Partial Module modRequest
    ''' <summary>
    ''' Builds one add or modify request per spreadsheet row and hands each to the engine. strAdd
    ''' must be "Add" or "Modify"; any other value leaves mode unset. An exception on a row is
    ''' logged and that row is not sent; later rows are still processed.
    ''' </summary>
    Public Function ReqInvestorClientInformation_MFSS(ByVal strAdd As String)
        Try
            ' A single callback instance and context object are shared by every row's submission.
            Dim oRqCb As New modCallBack.CRq_Cb
            Dim oContext As New Object
            ' Starts at the total row count and loses one for each row skipped as VALIDATE_ERROR.
            Dim count1 As Integer
            Dim tot_count As Integer
            Dim ls_count As Double
            Dim i As Integer
            Dim idx As Integer
            ' Holds the comma-separated parts of column 23 for the current row and is replaced on
            ' each row.
            Dim address() As String
            ' Reused for two columns: it first holds the parts of column 26 (CDSL ids), then is
            ' overwritten with the parts of column 33 (market types).
            Dim Demat_Address() As String
            ' Holds one checked attribute item split on ":", where index 0 is the role name.
            Dim attribute_parts() As String
            Dim mode As String
            Dim rp_string As String
            ' Shared by the GENERATE_PWD and ENABLE_AU lookups, so each lookup sets it to its own
            ' default first.
            Dim config_value As String

            ' The loop bound is read once here, so the number of rows visited is fixed when the
            ' loop starts.
            tot_count = modDataset.File_To_DataTable.Rows.Count
            count1 = modDataset.File_To_DataTable.Rows.Count
            ls_count = tot_count
            If strAdd = "Add" Then
                mode = "om_add_investor_client_fu"
            ElseIf strAdd = "Modify" Then
                mode = "om_modify_investor_client_fu"
            End If

            ' One request object serves the whole upload, and each row's message is built from its
            ' OMgetRqMsg, so every row goes out with the same add or modify type.
            Dim rq3 As New OMRequest(mode)

            ' Every row must have at least 103 columns, because cells up to index 102 are read.
            ' Cells are used as text. A short row, or a DBNull cell passed to Trim, raises an
            ' exception that is logged for that row, and the loop goes on with the next row.
            For i = 0 To tot_count - 1
                ' This inner Try is what lets one bad row fail alone while the outer Try still
                ' covers errors raised before the loop.
                Try
                ' The validation step marks rejected rows by writing VALIDATE_ERROR into column 0,
                ' and such rows are counted out and not sent.
                If File_To_DataTable.Rows(i)(0) <> "VALIDATE_ERROR" Then
                    ' A new message is built for every row, so tags from one row never carry into
                    ' the next.
                    Dim m3 As New OMNM(rq3.OMgetRqMsg)
                    ' Column 1 is sent twice, once under tag SL30001 and again as the user group.
                    ' A blank cell sends neither.
                    If Trim(File_To_DataTable.Rows(i)(1)) <> "" Then
                        m3.OMaddData(OMConst.OM_TAGID_SL30001, File_To_DataTable.Rows(i)(1))
                    End If

                    If Trim(File_To_DataTable.Rows(i)(1)) <> "" Then
                        m3.OMaddData(OMConst.OM_TAGID_54002_USER_GROUP, File_To_DataTable.Rows(i)(1))
                    End If
                    ' Add-only identity fields. The customer id is trimmed and uppercased and
                    ' never gets the broker postfix here. The login id is sent exactly as it
                    ' appears in the cell.
                    If strAdd = "Add" Then
                        m3.OMaddData(OMConst.OM_TAGID_54001_INVESTOR_CUST_ID, Trim(UCase(File_To_DataTable.Rows(i)(0))))
                        m3.OMaddData(OMConst.OM_TAGID_SL31003_LOGIN_ID, File_To_DataTable.Rows(i)(2))

                        ' With the postfix option on, user tag 7 becomes the uppercased column 3
                        ' plus "-" plus BrokerCode. For example, "tr1" with BrokerCode "B1" gives
                        ' "TR1-B1".
                        If theFileUploadForm.chkPostFixBroker.Checked = True Then
                            m3.OMaddData(OMConst.OM_TAGID_64053_USER_TAG_7, UCase(File_To_DataTable.Rows(i)(3)) & "-" & BrokerCode)
                        Else
                            m3.OMaddData(OMConst.OM_TAGID_64053_USER_TAG_7, UCase(File_To_DataTable.Rows(i)(3))) 'user_tag_7-trader_id
                        End If
                        ' Preset to "Y" so that password generation stays on unless
                        ' fetche_config_value puts another value into config_value.
                        config_value = "Y"
                        fetche_config_value("GENERATE_PWD", config_value)
                        ' Only when generation is enabled are the column 4 password and the
                        ' generate flag sent. With it disabled, an Add row carries no password
                        ' tags at all.
                        If UCase(config_value) = "Y" Then
                            m3.OMaddData(OMConst.OM_TAGID_30004_PASSWORD, File_To_DataTable.Rows(i)(4))
                            m3.OMaddData(OMConst.OM_TAGID_IR63201_GENERATE_PWD, "Y")
                            ' A non-blank reason in column 5 sends both the reason text and the
                            ' reason flag.
                            If Trim(File_To_DataTable.Rows(i)(5)) <> "" Then
                                m3.OMaddData(OMConst.OM_TAGID_IR63211_PASSWORD_REASON, File_To_DataTable.Rows(i)(5))
                                m3.OMaddData(OMConst.OM_TAGID_IR63202_PWD_REASON_FLAG, "Y")
                            End If

                            ' Column 60 = "Y" sets the reason flag without any reason text, but
                            ' only when column 5 is blank, which keeps the flag from being added
                            ' twice.
                            If Trim(File_To_DataTable.Rows(i)(60)) = "Y" Then
                                If Trim(File_To_DataTable.Rows(i)(5)) = "" Then
                                    m3.OMaddData(OMConst.OM_TAGID_IR63202_PWD_REASON_FLAG, "Y")
                                End If
                            End If
                        End If
                    End If
                    ' In Modify mode the postfix option applies to both the customer id and the
                    ' login id, since these must match the postfixed values stored on Add.
                    If strAdd = "Modify" Then
                        If theFileUploadForm.chkPostFixBroker.Checked = True Then
                            ' For example, customer "c01" and login "u01" with BrokerCode "B1"
                            ' become "C01-B1" and "u01-B1". Only the customer id is uppercased.
                            m3.OMaddData(OMConst.OM_TAGID_54001_INVESTOR_CUST_ID, Trim(UCase(File_To_DataTable.Rows(i)(0))) & "-" & BrokerCode)
                            m3.OMaddData(OMConst.OM_TAGID_SL31003_LOGIN_ID, Trim(File_To_DataTable.Rows(i)(2)) & "-" & BrokerCode)
                        Else
                            m3.OMaddData(OMConst.OM_TAGID_54001_INVESTOR_CUST_ID, Trim(UCase(File_To_DataTable.Rows(i)(0))))
                            m3.OMaddData(OMConst.OM_TAGID_SL31003_LOGIN_ID, Trim(File_To_DataTable.Rows(i)(2)))
                        End If
                        ' A password in column 4 always comes with the generate flag. Without one,
                        ' column 59 = "Y" asks for generation on its own.
                        If Trim(File_To_DataTable.Rows(i)(4)) <> "" Then
                            m3.OMaddData(OMConst.OM_TAGID_30004_PASSWORD, File_To_DataTable.Rows(i)(4))
                            m3.OMaddData(OMConst.OM_TAGID_IR63201_GENERATE_PWD, "Y")
                        Else
                            ' Unlike Add, this path does not consult the GENERATE_PWD setting.
                            If Trim(File_To_DataTable.Rows(i)(59)) = "Y" Then
                                m3.OMaddData(OMConst.OM_TAGID_IR63201_GENERATE_PWD, "Y")
                            End If
                        End If
                        ' Works like the Add reason handling: reason text plus flag, or the flag
                        ' alone when column 60 is "Y".
                        If Trim(File_To_DataTable.Rows(i)(5)) <> "" Then
                            m3.OMaddData(OMConst.OM_TAGID_IR63211_PASSWORD_REASON, File_To_DataTable.Rows(i)(5))
                            m3.OMaddData(OMConst.OM_TAGID_IR63202_PWD_REASON_FLAG, "Y")
                        Else
                            If Trim(File_To_DataTable.Rows(i)(60)) = "Y" Then
                                m3.OMaddData(OMConst.OM_TAGID_IR63202_PWD_REASON_FLAG, "Y")
                            End If
                        End If
                    End If
                    ' From here most columns are optional, and a blank cell means the tag is left
                    ' out of the message entirely.
                    If Trim(File_To_DataTable.Rows(i)(6)) <> "" Then
                        m3.OMaddData(OM_TAGID_50110_TRADER_NAME, File_To_DataTable.Rows(i)(6))
                    End If
                    If Trim(File_To_DataTable.Rows(i)(7)) <> "" Then
                        m3.OMaddData(OMConst.OM_TAGID_10046_DISPLAY_NAME, File_To_DataTable.Rows(i)(7))
                    End If
                    If Trim(File_To_DataTable.Rows(i)(8)) <> "" Then
                        m3.OMaddData(OMConst.OM_TAGID_IR64950_CONTACT_PERSON_NAME, File_To_DataTable.Rows(i)(8))
                    End If
                    If Trim(File_To_DataTable.Rows(i)(9)) <> "" Then
                        m3.OMaddData(OM_TAGID_IR64952_CONTACT_PERSON_MOBILE_NO, File_To_DataTable.Rows(i)(9))
                    End If
                    If Trim(File_To_DataTable.Rows(i)(10)) <> "" Then
                        m3.OMaddData(OM_TAGID_50111_TRADER_MOBILE, File_To_DataTable.Rows(i)(10))
                    End If
                    If Trim(File_To_DataTable.Rows(i)(11)) <> "" Then
                        ' Email, phone and several later fields are sent trimmed. Other fields,
                        ' such as trader name and display name above, are sent exactly as in the
                        ' cell.
                        m3.OMaddData(OM_TAGID_64052_EMAIL_ID, Trim(File_To_DataTable.Rows(i)(11)))
                    End If
                    ' When the Remove Data option is checked, a blank cell sends the tag with an
                    ' empty value instead of leaving it out. The same pattern repeats for many
                    ' columns below.
                    If Trim(File_To_DataTable.Rows(i)(12)) <> "" Then
                        m3.OMaddData(OMConst.OM_TAGID_IR64966_PHONE_NUMBER_1, Trim(File_To_DataTable.Rows(i)(12)))
                    Else
                        If theFileUploadForm.chkRemoveData.Checked = True Then
                            m3.OMaddData(OM_TAGID_IR64966_PHONE_NUMBER_1, "")
                        End If
                    End If
                    If Trim(File_To_DataTable.Rows(i)(13)) <> "" Then
                        m3.OMaddData(OM_TAGID_IR64973_PHONE_NUMBER_2, Trim(File_To_DataTable.Rows(i)(13)))
                    Else
                        If theFileUploadForm.chkRemoveData.Checked = True Then
                            m3.OMaddData(OM_TAGID_IR64973_PHONE_NUMBER_2, "")
                        End If
                    End If
                    If Trim(File_To_DataTable.Rows(i)(14)) <> "" Then
                        m3.OMaddData(OM_TAGID_IR64974_PHONE_NUMBER_3, Trim(File_To_DataTable.Rows(i)(14)))
                    Else
                        If theFileUploadForm.chkRemoveData.Checked = True Then
                            m3.OMaddData(OM_TAGID_IR64974_PHONE_NUMBER_3, "")
                        End If
                    End If
                    If Trim(File_To_DataTable.Rows(i)(15)) <> "" Then
                        m3.OMaddData(OM_TAGID_IR54376_FAX_NUMBER, Trim(File_To_DataTable.Rows(i)(15)))
                    End If
                    If Trim(File_To_DataTable.Rows(i)(16)) <> "" Then
                        m3.OMaddData(OM_TAGID_IR64916_PAN_NO, Trim(File_To_DataTable.Rows(i)(16)))
                    End If
                    ' Column 17 is a short code mapped to a text value. Only the seven listed
                    ' codes send anything, so for example "X" adds no tag.
                    If Trim(File_To_DataTable.Rows(i)(17)) <> "" Then
                        Select Case Trim(File_To_DataTable.Rows(i)(17))
                            Case "NRI"
                                m3.OMaddData(OMConst.OM_TAGID_12007_FIELD_3, "NRI")
                            Case "NI"
                                m3.OMaddData(OMConst.OM_TAGID_12007_FIELD_3, "Non-Institutional")
                            Case "I"
                                m3.OMaddData(OMConst.OM_TAGID_12007_FIELD_3, "Institutionals")
                            Case "FN"
                                m3.OMaddData(OMConst.OM_TAGID_12007_FIELD_3, "Foreign Nationals")
                            Case "NDPMS"
                                m3.OMaddData(OMConst.OM_TAGID_12007_FIELD_3, "NDPMS")
                            Case "PMS"
                                m3.OMaddData(OMConst.OM_TAGID_12007_FIELD_3, "PMS")
                            Case "Non Individual"
                                m3.OMaddData(OMConst.OM_TAGID_12007_FIELD_3, "Non Individual")
                        End Select
                    End If

                    If Trim(File_To_DataTable.Rows(i)(18)) <> "" Then
                        m3.OMaddData(OM_TAGID_IR64953_PF_NO, Trim(File_To_DataTable.Rows(i)(18)))
                    End If
                    ' Any value in column 19 sets the charge mode to ECS and sends the value as
                    ' the ECS id. Column 50 further down can add another mode entry to the same
                    ' message.
                    If Trim(File_To_DataTable.Rows(i)(19)) <> "" Then
                        m3.OMaddData(OM_TAGID_64836_MODE_OF_RECEIPT_OF_CHARGE, "ECS")
                        m3.OMaddData(OM_TAGID_IR64955_ECS_ID, Trim(File_To_DataTable.Rows(i)(19)))
                    End If
                    If Trim(File_To_DataTable.Rows(i)(20)) <> "" Then
                        m3.OMaddData(OM_Tagid_IR64911_Pan2_No, Trim(File_To_DataTable.Rows(i)(20)))
                    End If
                    If Trim(File_To_DataTable.Rows(i)(21)) <> "" Then
                        m3.OMaddData(OM_Tagid_IR64954_Pan3_No, Trim(File_To_DataTable.Rows(i)(21)))
                    End If

                    ' Column 22 is a one-letter status code (A, D, S, Q) mapped to text. Any other
                    ' letter sends no status.
                    If Trim(File_To_DataTable.Rows(i)(22)) <> "" Then
                        Select Case Trim(File_To_DataTable.Rows(i)(22))
                            Case "A"
                                m3.OMaddData(OM_Tagid_54003_Account_Status, "Activated")
                            Case "D"
                                m3.OMaddData(OM_Tagid_54003_Account_Status, "Deactivated")
                            Case "S"
                                m3.OMaddData(OM_Tagid_54003_Account_Status, "Suspended")
                            Case "Q"
                                m3.OMaddData(OM_Tagid_54003_Account_Status, "Square-Off")
                        End Select
                    End If
                    ' Column 23 is split on commas to allow one or two reference ids.
                    If Trim(File_To_DataTable.Rows(i)(23)) <> "" Then
                        address = Split(File_To_DataTable.Rows(i)(23), ",")
                        ' With a single part, the whole trimmed cell is sent, plus "-" and
                        ' BrokerCode when the postfix option is on.
                        If UBound(address) = 0 Then
                            If theFileUploadForm.chkPostFixBroker.Checked = True Then
                                If Trim(File_To_DataTable.Rows(i)(23)) <> "" Then
                                    m3.OMaddData(OM_TAGID_13034_REF_ID, Trim(File_To_DataTable.Rows(i)(23)) & "-" & BrokerCode)
                                End If
                            Else
                                If Trim(File_To_DataTable.Rows(i)(23)) <> "" Then
                                    m3.OMaddData(OM_TAGID_13034_REF_ID, File_To_DataTable.Rows(i)(23))
                                End If
                            End If
                        ElseIf UBound(address) = 1 Then
                            If theFileUploadForm.chkPostFixBroker.Checked = True Then
                                If Trim(address(0)) <> "" Then
                                    m3.OMaddData(OM_TAGID_13034_REF_ID, Trim(address(0)) & "-" & BrokerCode)
                                End If
                                If Trim(address(1)) <> "" Then
                                    m3.OMaddData(OM_TAGID_13034_REF_ID, Trim(address(1)) & "-" & BrokerCode)
                                End If
                            Else
                                If Trim(address(0)) <> "" Then
                                    m3.OMaddData(OM_TAGID_13034_REF_ID, address(0))
                                End If
                                If Trim(address(1)) <> "" Then
                                    m3.OMaddData(OM_TAGID_13034_REF_ID, address(1))
                                End If
                            End If
                        End If
                    End If
                    ' Tag 64710 is sent with "N" on every submitted row, in both modes.
                    m3.OMaddData(64710, "N")
                    ' Column 24 follows the same postfix rule as the customer id. For example,
                    ' "G1" with BrokerCode "B1" sends "G1-B1".
                    If Trim(File_To_DataTable.Rows(i)(24)) <> "" Then
                        If theFileUploadForm.chkPostFixBroker.Checked = True Then
                            m3.OMaddData(64060, Trim(File_To_DataTable.Rows(i)(24)) & "-" & BrokerCode)
                        Else
                            m3.OMaddData(64060, Trim(File_To_DataTable.Rows(i)(24)))
                        End If
                    End If
                    If Trim(File_To_DataTable.Rows(i)(25)) <> "" Then
                        m3.OMaddData(OM_TAGID_12014_SEQ_NO, Trim(File_To_DataTable.Rows(i)(25)))
                    End If

                    ' Each comma part of column 26 is trimmed and sent as a separate CDSL id.
                    ' Blank parts are not filtered, so "A,,B" sends three entries, the middle one
                    ' empty.
                    If Trim(File_To_DataTable.Rows(i)(26)) <> "" Then
                        Demat_Address = Split(File_To_DataTable.Rows(i)(26), ",")
                        If UBound(Demat_Address) = 0 Then
                            m3.OMaddData(OM_TAGID_63212_CDSL_ID, Trim(File_To_DataTable.Rows(i)(26)))
                        Else
                            For idx = 0 To UBound(Demat_Address)
                                m3.OMaddData(OM_TAGID_63212_CDSL_ID, Trim(Demat_Address(idx)))
                            Next
                        End If
                    End If

                    ' Column 27 is sent as in the cell, but only after a trimmed check shows it is
                    ' non-blank.
                    If Trim(File_To_DataTable.Rows(i)(27)) <> "" Then
                        m3.OMaddData(OM_TAGID_IR63248_POA_ID, File_To_DataTable.Rows(i)(27))
                    Else
                        If theFileUploadForm.chkRemoveData.Checked = True Then
                            m3.OMaddData(OM_TAGID_IR63248_POA_ID, "")
                        End If
                    End If

                    If Trim(File_To_DataTable.Rows(i)(28)) <> "" Then
                        m3.OMaddData(OM_TAGID_IR63227_WEALTH_ACCT_FLAG, File_To_DataTable.Rows(i)(28))
                    Else
                        If theFileUploadForm.chkRemoveData.Checked = True Then
                            m3.OMaddData(OM_TAGID_IR63227_WEALTH_ACCT_FLAG, "")
                        End If
                    End If

                    If Trim(File_To_DataTable.Rows(i)(29)) <> "" Then
                        m3.OMaddData(OM_TAGID_IR64968_PASSSPORT_NO, Trim(File_To_DataTable.Rows(i)(29)))
                    End If
                    If Trim(File_To_DataTable.Rows(i)(30)) <> "" Then
                        m3.OMaddData(OM_TAGID_IR64967_DRIVINGLIC_NO, Trim(File_To_DataTable.Rows(i)(30)))
                    End If
                    If Trim(File_To_DataTable.Rows(i)(31)) <> "" Then
                        m3.OMaddData(OM_TAGID_IR63236_CUSTODIAN_CODE, Trim(File_To_DataTable.Rows(i)(31)))
                    End If
                    ' Tag 64056 is set only in Add mode. A SUPER_ADMIN user may supply it through
                    ' column 32, and otherwise UserIdBroker is used. Modify rows do not carry this
                    ' tag.
                    If strAdd = "Add" Then
                        If Str_UserType = "SUPER_ADMIN" And Trim(File_To_DataTable.Rows(i)(32)) <> "" Then
                            m3.OMaddData(64056, Trim(File_To_DataTable.Rows(i)(32)))
                        Else
                            m3.OMaddData(64056, UserIdBroker)
                        End If
                    ElseIf strAdd = "Add" Then
                        m3.OMaddData(64056, UserIdBroker)
                    End If
                    ' This test does not trim, so a cell holding only spaces counts as filled. It
                    ' is then split, every part is blank, and no market type is sent, not even the
                    ' Add defaults.
                    If File_To_DataTable.Rows(i)(33) <> "" Then
                        Demat_Address = Split(File_To_DataTable.Rows(i)(33), ",")
                        If UBound(Demat_Address) >= 0 Then
                            ' Non-blank comma parts are sent one per MARKET_TYPE entry without
                            ' trimming. For example, "MIS, NRML" sends "MIS" and " NRML".
                            For idx = 0 To UBound(Demat_Address)
                                If Trim(Demat_Address(idx)) <> "" Then
                                    m3.OMaddData(OMConst.OM_TAGID_64030_MARKET_TYPE, Demat_Address(idx))
                                End If
                            Next
                        ElseIf strAdd = "Add" Then
                            m3.OMaddData(OMConst.OM_TAGID_64030_MARKET_TYPE, "MIS")
                            m3.OMaddData(OMConst.OM_TAGID_64030_MARKET_TYPE, "CNC")
                        End If
                    ElseIf strAdd = "Add" Then
                        m3.OMaddData(OMConst.OM_TAGID_64030_MARKET_TYPE, "MIS")
                        m3.OMaddData(OMConst.OM_TAGID_64030_MARKET_TYPE, "CNC")
                    End If
                    If Trim(File_To_DataTable.Rows(i)(34)) <> "" Then
                        m3.OMaddData(OMConst.OM_TAGID_IR64958_INTRODUCER1, Trim(File_To_DataTable.Rows(i)(34)))
                    Else
                        If theFileUploadForm.chkRemoveData.Checked = True Then
                            m3.OMaddData(OMConst.OM_TAGID_IR64958_INTRODUCER1, "")
                        End If
                    End If
                    If Trim(File_To_DataTable.Rows(i)(35)) <> "" Then
                        m3.OMaddData(OMConst.OM_TAGID_IR64956_AFFILIATE_CODE_1, Trim(File_To_DataTable.Rows(i)(35)))
                    Else
                        If theFileUploadForm.chkRemoveData.Checked = True Then
                            m3.OMaddData(OMConst.OM_TAGID_IR64956_AFFILIATE_CODE_1, "")
                        End If
                    End If

                    If Trim(File_To_DataTable.Rows(i)(36)) <> "" Then
                        m3.OMaddData(OMConst.OM_TAGID_IR64959_INTRODUCER_STATUS, Trim(File_To_DataTable.Rows(i)(36)))
                    Else
                        If theFileUploadForm.chkRemoveData.Checked = True Then
                            m3.OMaddData(OMConst.OM_TAGID_IR64959_INTRODUCER_STATUS, "")
                        End If
                    End If
                    If Trim(File_To_DataTable.Rows(i)(37)) <> "" Then
                        m3.OMaddData(OMConst.OM_TAGID_IR64963_INTRODUCER_STATUS2, Trim(File_To_DataTable.Rows(i)(37)))
                    Else
                        If theFileUploadForm.chkRemoveData.Checked = True Then
                            m3.OMaddData(OMConst.OM_TAGID_IR64963_INTRODUCER_STATUS2, "")
                        End If
                    End If
                    If Trim(File_To_DataTable.Rows(i)(38)) <> "" Then
                        m3.OMaddData(OMConst.OM_TAGID_IR64961_AFFILIATE_CODE_2, Trim(File_To_DataTable.Rows(i)(38)))
                    Else
                        If theFileUploadForm.chkRemoveData.Checked = True Then
                            m3.OMaddData(OMConst.OM_TAGID_IR64961_AFFILIATE_CODE_2, "")
                        End If
                    End If
                    If Trim(File_To_DataTable.Rows(i)(39)) <> "" Then
                        m3.OMaddData(OMConst.OM_TAGID_IR64964_INTRODUCER2, Trim(File_To_DataTable.Rows(i)(39)))
                    Else
                        If theFileUploadForm.chkRemoveData.Checked = True Then
                            m3.OMaddData(OMConst.OM_TAGID_IR64964_INTRODUCER2, "")
                        End If
                    End If
                    ' Every message is marked with type INVESTOR_CLIENT, whatever the mode.
                    m3.OMaddData(OMConst.OM_TAGID_IR54036_TYPE, "INVESTOR_CLIENT")

                    ' New clients get the order types MKT, L, SL and SL-M, with AU added only when
                    ' ENABLE_AU is "Y". Tag 63225 is set to "Y". Modify rows leave these tags
                    ' alone.
                    If strAdd = "Add" Then
                        m3.OMaddData(10109, "MKT")
                        m3.OMaddData(10109, "L")
                        m3.OMaddData(10109, "SL")
                        m3.OMaddData(10109, "SL-M")
                        ' Reset to blank so that a missing ENABLE_AU setting does not reuse the
                        ' earlier GENERATE_PWD value and turns AU off.
                        config_value = ""
                        fetche_config_value("ENABLE_AU", config_value)

                        If UCase(config_value) = "Y" Then
                            m3.OMaddData(10109, "AU")
                        End If
                        m3.OMaddData(63225, "Y")
                    End If

                    ' Columns 40 to 57 are tested without Trim, so a cell of spaces counts as
                    ' filled and is sent as it stands. Gender is uppercased before sending.
                    If File_To_DataTable.Rows(i)(40) <> "" Then
                        m3.OMaddData(OM_TAGID_64914_GENDER, UCase(File_To_DataTable.Rows(i)(40)))
                    Else
                        If theFileUploadForm.chkRemoveData.Checked = True Then
                            m3.OMaddData(OM_TAGID_64914_GENDER, "")
                        End If
                    End If
                    If File_To_DataTable.Rows(i)(41) <> "" Then
                        m3.OMaddData(OM_TAGID_IR64969_GR_OCC, File_To_DataTable.Rows(i)(41))
                    Else
                        If theFileUploadForm.chkRemoveData.Checked = True Then
                            m3.OMaddData(OM_TAGID_IR64969_GR_OCC, "")
                        End If
                    End If

                    If File_To_DataTable.Rows(i)(42) <> "" Then
                        m3.OMaddData(OM_TAGID_IR64913_EMPLOYEE_FLAG, File_To_DataTable.Rows(i)(42))
                    Else
                        If theFileUploadForm.chkRemoveData.Checked = True Then
                            m3.OMaddData(OM_TAGID_IR64913_EMPLOYEE_FLAG, "")
                        End If
                    End If
                    ' Column 43 accepts only "M" or "F" after trimming and sends "MALE" or
                    ' "FEMALE" on tag 64902. Other values add nothing.
                    If File_To_DataTable.Rows(i)(43) <> "" Then
                        If Trim(File_To_DataTable.Rows(i)(43)) = "M" Then
                            m3.OMaddData(64902, "MALE")
                        ElseIf Trim(File_To_DataTable.Rows(i)(43)) = "F" Then
                            m3.OMaddData(64902, "FEMALE")
                        End If
                    End If
                    If File_To_DataTable.Rows(i)(44) <> "" Then
                        ' Select Case compares the cell to numbers, so text such as "3" matches
                        ' Case 3. A cell that is not numeric fails conversion; the Catch logs it
                        ' and that row is not sent. Codes outside 1 to 8 send no
                        ' occupation.
                        Select Case File_To_DataTable.Rows(i)(44)
                            Case 1
                                m3.OMaddData(OM_TAGID_IR64919_OCCUPATION, "BUSINESS")
                            Case 2
                                m3.OMaddData(OM_TAGID_IR64919_OCCUPATION, "SERVICE")
                            Case 3
                                m3.OMaddData(OM_TAGID_IR64919_OCCUPATION, "PROFESSIONAL")
                            Case 4
                                m3.OMaddData(OM_TAGID_IR64919_OCCUPATION, "AGRICULTURE")
                            Case 5
                                m3.OMaddData(OM_TAGID_IR64919_OCCUPATION, "RETIRED")
                            Case 6
                                m3.OMaddData(OM_TAGID_IR64919_OCCUPATION, "HOUSE WIFE")
                            Case 7
                                m3.OMaddData(OM_TAGID_IR64919_OCCUPATION, "STUDENT")
                            Case 8
                                m3.OMaddData(OM_TAGID_IR64919_OCCUPATION, "OTHERS")
                        End Select
                    End If

                    ' Client category follows the same numeric matching as occupation, with codes
                    ' 1 to 15. For example, "3" sends "HUF", and 16 sends nothing.
                    If File_To_DataTable.Rows(i)(45) <> "" Then
                        Select Case File_To_DataTable.Rows(i)(45)
                            Case 1
                                m3.OMaddData(OM_TAGID_64833_CLIENT_CATAGORY, "INDIVIDUAL")
                            Case 2
                                m3.OMaddData(OM_TAGID_64833_CLIENT_CATAGORY, "ON BEHALF OF MINOR")
                            Case 3
                                m3.OMaddData(OM_TAGID_64833_CLIENT_CATAGORY, "HUF")
                            Case 4
                                m3.OMaddData(OM_TAGID_64833_CLIENT_CATAGORY, "CORPORATE")
                            Case 5
                                m3.OMaddData(OM_TAGID_64833_CLIENT_CATAGORY, "NRE")
                            Case 6
                                m3.OMaddData(OM_TAGID_64833_CLIENT_CATAGORY, "NRO")
                            Case 7
                                m3.OMaddData(OM_TAGID_64833_CLIENT_CATAGORY, "Limited Liability Partnership")
                            Case 8
                                m3.OMaddData(OM_TAGID_64833_CLIENT_CATAGORY, "AOP")
                            Case 9
                                m3.OMaddData(OM_TAGID_64833_CLIENT_CATAGORY, "Public Limited Company")
                            Case 10
                                m3.OMaddData(OM_TAGID_64833_CLIENT_CATAGORY, "Private Limited Company")
                            Case 11
                                m3.OMaddData(OM_TAGID_64833_CLIENT_CATAGORY, "Partnership Firm")
                            Case 12
                                m3.OMaddData(OM_TAGID_64833_CLIENT_CATAGORY, "Body Corporate")
                            Case 13
                                m3.OMaddData(OM_TAGID_64833_CLIENT_CATAGORY, "Person of Indian Origin")
                            Case 14
                                m3.OMaddData(OM_TAGID_64833_CLIENT_CATAGORY, "Trust")
                            Case 15
                                m3.OMaddData(OM_TAGID_64833_CLIENT_CATAGORY, "Society")
                        End Select
                    End If

                    ' Column 46 feeds the broker code tag directly and does not take the
                    ' BrokerCode postfix.
                    If File_To_DataTable.Rows(i)(46) <> "" Then
                        m3.OMaddData(OM_TAGID_64827_BROKER_CODE, File_To_DataTable.Rows(i)(46))
                    Else
                        If theFileUploadForm.chkRemoveData.Checked = True Then
                            m3.OMaddData(OM_TAGID_64827_BROKER_CODE, "")
                        End If
                    End If
                    If File_To_DataTable.Rows(i)(47) <> "" Then
                        m3.OMaddData(OM_TAGID_44513_COPY_FROM, File_To_DataTable.Rows(i)(47))
                    Else
                        If theFileUploadForm.chkRemoveData.Checked = True Then
                            m3.OMaddData(OM_TAGID_44513_COPY_FROM, "")
                        End If
                    End If
                    If File_To_DataTable.Rows(i)(48) <> "" Then
                        ' The copy-from login id is uppercased, unlike the copy-from value in
                        ' column 47.
                        m3.OMaddData(OM_TAGID_44514_COPY_FROM_LOGIN_ID, UCase(File_To_DataTable.Rows(i)(48)))
                    Else
                        If theFileUploadForm.chkRemoveData.Checked = True Then
                            m3.OMaddData(OM_TAGID_44514_COPY_FROM_LOGIN_ID, "")
                        End If
                    End If
                    If File_To_DataTable.Rows(i)(49) <> "" Then
                        m3.OMaddData(OM_TAGID_IR49023_DESIGNATED_TRADER_ID, File_To_DataTable.Rows(i)(49))
                    Else
                        If theFileUploadForm.chkRemoveData.Checked = True Then
                            m3.OMaddData(OM_TAGID_IR49023_DESIGNATED_TRADER_ID, "")
                        End If
                    End If
                    ' Column 50 selects the charge mode by number. Modes 3, 4 and 5 also read
                    ' column 51 into the matching id tag. For example, 4 with column 51 "N123"
                    ' sends mode "NEFT" and NEFT id "N123". Modes 1 and 2 ignore column 51.
                    If File_To_DataTable.Rows(i)(50) <> "" Then
                        Select Case File_To_DataTable.Rows(i)(50)
                            Case 1
                                m3.OMaddData(OM_TAGID_64836_MODE_OF_RECEIPT_OF_CHARGE, "CHEQUE")
                            Case 2
                                m3.OMaddData(OM_TAGID_64836_MODE_OF_RECEIPT_OF_CHARGE, "DIRECT CREDIT")
                            Case 3
                                m3.OMaddData(OM_TAGID_64836_MODE_OF_RECEIPT_OF_CHARGE, "ECS")
                                If File_To_DataTable.Rows(i)(51) <> "" Then
                                    m3.OMaddData(OM_TAGID_64955_ECS_ID, File_To_DataTable.Rows(i)(51))
                                End If
                            Case 4
                                m3.OMaddData(OM_TAGID_64836_MODE_OF_RECEIPT_OF_CHARGE, "NEFT")
                                If File_To_DataTable.Rows(i)(51) <> "" Then
                                    m3.OMaddData(OM_TAGID_64832_NEFT_ID, File_To_DataTable.Rows(i)(51))
                                End If
                            Case 5
                                m3.OMaddData(OM_TAGID_64836_MODE_OF_RECEIPT_OF_CHARGE, "RTGS")
                                If File_To_DataTable.Rows(i)(51) <> "" Then
                                    m3.OMaddData(OM_TAGID_64839_RTGS_ID, File_To_DataTable.Rows(i)(51))
                                End If
                        End Select
                    End If

                    If File_To_DataTable.Rows(i)(52) <> "" Then
                        m3.OMaddData(OM_TAGID_IR64903_CLIENT_PRIMARY_PAN_HOLDER, File_To_DataTable.Rows(i)(52))
                    End If
                    If File_To_DataTable.Rows(i)(53) <> "" Then
                        m3.OMaddData(OM_TAGID_IR64923_MF_HOLD_NATURE, File_To_DataTable.Rows(i)(53))
                    Else
                        If theFileUploadForm.chkRemoveData.Checked = True Then
                            m3.OMaddData(OM_TAGID_IR64923_MF_HOLD_NATURE, "")
                        End If
                    End If
                    If File_To_DataTable.Rows(i)(54) <> "" Then
                        m3.OMaddData(OM_TAGID_IR64949_MF_REG_BH_FLAG, File_To_DataTable.Rows(i)(54))
                    Else
                        If theFileUploadForm.chkRemoveData.Checked = True Then
                            m3.OMaddData(OM_TAGID_IR64949_MF_REG_BH_FLAG, "")
                        End If
                    End If
                    If File_To_DataTable.Rows(i)(55) <> "" Then
                        m3.OMaddData(OM_TAGID_64835_BANK_NAME, File_To_DataTable.Rows(i)(55))
                    End If

                    ' Column 56 writes the same trader mobile tag as column 10, so a row with both
                    ' filled carries two entries.
                    If File_To_DataTable.Rows(i)(56) <> "" Then
                        m3.OMaddData(OM_TAGID_50111_TRADER_MOBILE, Trim(File_To_DataTable.Rows(i)(56)))
                    Else
                        If theFileUploadForm.chkRemoveData.Checked = True Then
                            m3.OMaddData(OM_TAGID_50111_TRADER_MOBILE, "")
                        End If
                    End If
                    If File_To_DataTable.Rows(i)(57) <> "" Then
                        m3.OMaddData(OM_TAGID_64765_UPI_ID, Trim(File_To_DataTable.Rows(i)(57)))
                    End If
                    If Trim(File_To_DataTable.Rows(i)(58)) <> "" Then
                        m3.OMaddData(OM_TAGID_64915_LOCATION, Trim(File_To_DataTable.Rows(i)(58)))
                    End If

                    ' With attribute actions enabled, every row gets the same roles and attributes
                    ' from the form's checked list, since the list does not depend on the row.
                    If theFileUploadForm.chkAttributesAction.Checked = True Then
                        ' The role list is cleared per row so roles gathered for one row are not
                        ' added to the next.
                        strNestAttributes.Clear()
                        If theFileUploadForm.chkLstAttributesAction.CheckedItems.Count > 0 Then
                            For attr_index As Integer = 0 To theFileUploadForm.chkLstAttributesAction.CheckedItems.Count - 1
                                ' Each checked item is split on ":". For example, items "R1:A",
                                ' "R1:B" and "R2" send attributes "R1:A" and "R1:B" and the roles
                                ' "R1" and "R2".
                                attribute_parts = Split(theFileUploadForm.chkLstAttributesAction.CheckedItems(attr_index), ":")
                                ' Checking first keeps each role name once, even when several
                                ' attributes share it.
                                If Not strNestAttributes.Contains(attribute_parts(0)) Then
                                    strNestAttributes.Add(attribute_parts(0))
                                End If
                                ' Only items that contain a colon are sent whole as attributes. An
                                ' item with no colon contributes just its role.
                                If UBound(attribute_parts) > 0 Then
                                    m3.OMaddData(OMConst.OM_TAGID_64815_NEST_ATTRIBUTES, theFileUploadForm.chkLstAttributesAction.CheckedItems(attr_index))
                                End If
                            Next
                            ' Roles are sent after all attribute entries, in the order they were
                            ' first seen in the checked list.
                            For idx = 0 To strNestAttributes.Count - 1
                                m3.OMaddData(OMConst.OM_TAGID_44201_TRADER_ROLE, strNestAttributes(idx))
                            Next
                        End If
                    End If
                    ' The cell is passed through convert_to_mmddyyyy and written back into the
                    ' table before it is sent, so the table keeps the converted value afterwards.
                    If Trim(File_To_DataTable.Rows(i)(61)) <> "" Then
                        File_To_DataTable.Rows(i)(61) = convert_to_mmddyyyy(File_To_DataTable.Rows(i)(61))
                        m3.OMaddData(OMConst.OM_TAGID_IR64935_NSE_MEMBER_CODE, Trim(File_To_DataTable.Rows(i)(61)))
                    End If
                    ' Columns 62 to 79 follow the same trim, send, or blank-on-Remove-Data
                    ' pattern.
                    If Trim(File_To_DataTable.Rows(i)(62)) <> "" Then
                        m3.OMaddData(OMConst.OM_TAGID_IR64951_BSE_MEMBER_CODE, Trim(File_To_DataTable.Rows(i)(62)))
                    Else
                        If theFileUploadForm.chkRemoveData.Checked = True Then
                            m3.OMaddData(OMConst.OM_TAGID_IR64951_BSE_MEMBER_CODE, "")
                        End If
                    End If
                    If Trim(File_To_DataTable.Rows(i)(63)) <> "" Then
                        m3.OMaddData(OMConst.OM_TAGID_IR64976_NFO_MEMBER_CODE, Trim(File_To_DataTable.Rows(i)(63)))
                    Else
                        If theFileUploadForm.chkRemoveData.Checked = True Then
                            m3.OMaddData(OMConst.OM_TAGID_IR64976_NFO_MEMBER_CODE, "")
                        End If
                    End If
                    If Trim(File_To_DataTable.Rows(i)(64)) <> "" Then
                        m3.OMaddData(OMConst.OM_TAGID_IR64977_BOID, Trim(File_To_DataTable.Rows(i)(64)))
                    Else
                        If theFileUploadForm.chkRemoveData.Checked = True Then
                            m3.OMaddData(OMConst.OM_TAGID_IR64977_BOID, "")
                        End If
                    End If
                    If Trim(File_To_DataTable.Rows(i)(65)) <> "" Then
                        m3.OMaddData(OMConst.OM_TAGID_IR64978_UCC_CODE, Trim(File_To_DataTable.Rows(i)(65)))
                    Else
                        If theFileUploadForm.chkRemoveData.Checked = True Then
                            m3.OMaddData(OMConst.OM_TAGID_IR64978_UCC_CODE, "")
                        End If
                    End If
                    If Trim(File_To_DataTable.Rows(i)(66)) <> "" Then
                        m3.OMaddData(OMConst.OM_TAGID_IR64957_STATUSLEVEL_3, Trim(File_To_DataTable.Rows(i)(66)))
                    Else
                        If theFileUploadForm.chkRemoveData.Checked = True Then
                            m3.OMaddData(OMConst.OM_TAGID_IR64957_STATUSLEVEL_3, "")
                        End If
                    End If
                    If Trim(File_To_DataTable.Rows(i)(67)) <> "" Then
                        m3.OMaddData(OMConst.OM_TAGID_IR64962_AFFILIATE_CODE_3, Trim(File_To_DataTable.Rows(i)(67)))
                    Else
                        If theFileUploadForm.chkRemoveData.Checked = True Then
                            m3.OMaddData(OMConst.OM_TAGID_IR64962_AFFILIATE_CODE_3, "")
                        End If
                    End If
                    If Trim(File_To_DataTable.Rows(i)(68)) <> "" Then
                        m3.OMaddData(OMConst.OM_TAGID_IR64979_SUBBROKER_CODE, Trim(File_To_DataTable.Rows(i)(68)))
                    Else
                        If theFileUploadForm.chkRemoveData.Checked = True Then
                            m3.OMaddData(OMConst.OM_TAGID_IR64979_SUBBROKER_CODE, "")
                        End If
                    End If
                    If Trim(File_To_DataTable.Rows(i)(69)) <> "" Then
                        m3.OMaddData(OMConst.OM_TAGID_IR64980_EMPLOYEE_CODE, Trim(File_To_DataTable.Rows(i)(69)))
                    Else
                        If theFileUploadForm.chkRemoveData.Checked = True Then
                            m3.OMaddData(OMConst.OM_TAGID_IR64980_EMPLOYEE_CODE, "")
                        End If
                    End If
                    If Trim(File_To_DataTable.Rows(i)(70)) <> "" Then
                        m3.OMaddData(OMConst.OM_TAGID_IR64981_STAFF_FLAG, Trim(File_To_DataTable.Rows(i)(70)))
                    Else
                        If theFileUploadForm.chkRemoveData.Checked = True Then
                            m3.OMaddData(OMConst.OM_TAGID_IR64981_STAFF_FLAG, "")
                        End If
                    End If
                    If Trim(File_To_DataTable.Rows(i)(71)) <> "" Then
                        m3.OMaddData(OMConst.OM_TAGID_IR64982_NRI_FLAG, Trim(File_To_DataTable.Rows(i)(71)))
                    Else
                        If theFileUploadForm.chkRemoveData.Checked = True Then
                            m3.OMaddData(OMConst.OM_TAGID_IR64982_NRI_FLAG, "")
                        End If
                    End If
                    ' Columns 72 to 79 fill extra data 1 to 4 and then 6 to 9. No column in this
                    ' file feeds extra data 5.
                    If Trim(File_To_DataTable.Rows(i)(72)) <> "" Then
                        m3.OMaddData(OMConst.OM_TAGID_IR64990_EXTRA_DATA_1, Trim(File_To_DataTable.Rows(i)(72)))
                    Else
                        If theFileUploadForm.chkRemoveData.Checked = True Then
                            m3.OMaddData(OMConst.OM_TAGID_IR64990_EXTRA_DATA_1, "")
                        End If
                    End If
                    If Trim(File_To_DataTable.Rows(i)(73)) <> "" Then
                        m3.OMaddData(OMConst.OM_TAGID_IR64991_EXTRA_DATA_2, Trim(File_To_DataTable.Rows(i)(73)))
                    Else
                        If theFileUploadForm.chkRemoveData.Checked = True Then
                            m3.OMaddData(OMConst.OM_TAGID_IR64991_EXTRA_DATA_2, "")
                        End If
                    End If

                    If Trim(File_To_DataTable.Rows(i)(74)) <> "" Then
                        m3.OMaddData(OMConst.OM_TAGID_IR64992_EXTRA_DATA_3, Trim(File_To_DataTable.Rows(i)(74)))
                    Else
                        If theFileUploadForm.chkRemoveData.Checked = True Then
                            m3.OMaddData(OMConst.OM_TAGID_IR64992_EXTRA_DATA_3, "")
                        End If
                    End If
                    If Trim(File_To_DataTable.Rows(i)(75)) <> "" Then
                        m3.OMaddData(OMConst.OM_TAGID_IR64993_EXTRA_DATA_4, Trim(File_To_DataTable.Rows(i)(75)))
                    Else
                        If theFileUploadForm.chkRemoveData.Checked = True Then
                            m3.OMaddData(OMConst.OM_TAGID_IR64993_EXTRA_DATA_4, "")
                        End If
                    End If
                    If Trim(File_To_DataTable.Rows(i)(76)) <> "" Then
                        m3.OMaddData(OMConst.OM_TAGID_IR64995_EXTRA_DATA_6, Trim(File_To_DataTable.Rows(i)(76)))
                    Else
                        If theFileUploadForm.chkRemoveData.Checked = True Then
                            m3.OMaddData(OMConst.OM_TAGID_IR64995_EXTRA_DATA_6, "")
                        End If
                    End If
                    If Trim(File_To_DataTable.Rows(i)(77)) <> "" Then
                        m3.OMaddData(OMConst.OM_TAGID_IR64996_EXTRA_DATA_7, Trim(File_To_DataTable.Rows(i)(77)))
                    Else
                        If theFileUploadForm.chkRemoveData.Checked = True Then
                            m3.OMaddData(OMConst.OM_TAGID_IR64996_EXTRA_DATA_7, "")
                        End If
                    End If
                    If Trim(File_To_DataTable.Rows(i)(78)) <> "" Then
                        m3.OMaddData(OMConst.OM_TAGID_IR64997_EXTRA_DATA_8, Trim(File_To_DataTable.Rows(i)(78)))
                    Else
                        If theFileUploadForm.chkRemoveData.Checked = True Then
                            m3.OMaddData(OMConst.OM_TAGID_IR64997_EXTRA_DATA_8, "")
                        End If
                    End If
                    If Trim(File_To_DataTable.Rows(i)(79)) <> "" Then
                        m3.OMaddData(OMConst.OM_TAGID_IR64998_EXTRA_DATA_9, Trim(File_To_DataTable.Rows(i)(79)))
                    Else
                        If theFileUploadForm.chkRemoveData.Checked = True Then
                            m3.OMaddData(OMConst.OM_TAGID_IR64998_EXTRA_DATA_9, "")
                        End If
                    End If
                    ' Remarks are sent without trimming once a trimmed check finds text.
                    If Trim(File_To_DataTable.Rows(i)(80)) <> "" Then
                        m3.OMaddData(OM_TAGID_43438_REMARKS, File_To_DataTable.Rows(i)(80))
                    End If
                    ' Modify remarks are sent only when column 81 is exactly "Y", and then the
                    ' value sent is "Y".
                    If strAdd = "Modify" Then
                        If Trim(File_To_DataTable.Rows(i)(81)) = "Y" Then
                            m3.OMaddData(OMConst.OM_TAGID_43439_MODIFY_REMARKS, Trim(File_To_DataTable.Rows(i)(81)))
                        End If
                    End If
                    If Trim(File_To_DataTable.Rows(i)(82)) <> "" Then
                        ' Commas in the report type list become pipes. For example, "daily,weekly"
                        ' becomes "daily|weekly".
                        rp_string = Replace(File_To_DataTable.Rows(i)(82), ",", "|")
                        m3.OMaddData(OMConst.OM_TAGID_42001_REPORT_TYPE, Trim(rp_string))
                    End If
                    If Trim(File_To_DataTable.Rows(i)(83)) <> "" Then
                        m3.OMaddData(OMConst.OM_TAGID_42002_REPORT_MEDIA, Trim(File_To_DataTable.Rows(i)(83)))
                    End If
                    If Trim(File_To_DataTable.Rows(i)(84)) <> "" Then
                        ' The comparison is exact and untrimmed, so only "sms,mail" or "mail,sms"
                        ' is rewritten to "mail|sms". The rewrite is stored back into the table.
                        ' Other values, such as "sms, mail", pass through trimmed but unchanged.
                        If File_To_DataTable.Rows(i)(84) = "sms,mail" Or File_To_DataTable.Rows(i)(84) = "mail,sms" Then
                            File_To_DataTable.Rows(i)(84) = "mail|sms"
                        End If
                        m3.OMaddData(OMConst.OM_TAGID_42003_REPORT_DISPATCH_MODE, Trim(File_To_DataTable.Rows(i)(84)))
                    End If
                    ' Column 85 is sent trimmed as the SHA2 hash tag. This code does not compute
                    ' or check the value.
                    If Trim(File_To_DataTable.Rows(i)(85)) <> "" Then
                        m3.OMaddData(OMConst.OM_TAGID_64807_SHA2_HASH, Trim(File_To_DataTable.Rows(i)(85)))
                    End If
                    If Trim(File_To_DataTable.Rows(i)(86)) <> "" Then
                        m3.OMaddData(OMConst.OM_TAGID_43447_DISCLOSED_VOLUME_QUANTITY, Trim(File_To_DataTable.Rows(i)(86)))
                    End If
                    If Trim(File_To_DataTable.Rows(i)(87)) <> "" Then
                        m3.OMaddData(OMConst.OM_TAGID_63213_HOLDING_STATUS, Trim(File_To_DataTable.Rows(i)(87)))
                    End If
                    If Trim(File_To_DataTable.Rows(i)(88)) <> "" Then
                        m3.OMaddData(OMConst.OM_TAGID_64033_IS_HEDCE, Trim(File_To_DataTable.Rows(i)(88)))
                    End If
                    If Trim(File_To_DataTable.Rows(i)(89)) <> "" Then
                        m3.OMaddData(OMConst.OM_TAGID_64035_BUSINESS_LINE_NAME, Trim(File_To_DataTable.Rows(i)(89)))
                    End If

                    If Trim(File_To_DataTable.Rows(i)(90)) <> "" Then
                        m3.OMaddData(OMConst.OM_TAGID_64326_IEI, Trim(File_To_DataTable.Rows(i)(90)))
                    End If
                    ' Risk limit columns 91 to 96 are sent as trimmed text. No numeric check is
                    ' made here.
                    If Trim(File_To_DataTable.Rows(i)(91)) <> "" Then
                        m3.OMaddData(OMConst.OM_TAGID_63283_CASH_MARGIN_RISK_LIMIT, Trim(File_To_DataTable.Rows(i)(91)))
                    End If
                    If Trim(File_To_DataTable.Rows(i)(92)) <> "" Then
                        m3.OMaddData(OMConst.OM_TAGID_63284_SPAN_MUL1_RISK_LIMIT, Trim(File_To_DataTable.Rows(i)(92)))
                    End If
                    If Trim(File_To_DataTable.Rows(i)(93)) <> "" Then
                        m3.OMaddData(OMConst.OM_TAGID_63285_SPAN_MUL2_RISK_LIMIT, Trim(File_To_DataTable.Rows(i)(93)))
                    End If
                    If Trim(File_To_DataTable.Rows(i)(94)) <> "" Then
                        m3.OMaddData(OMConst.OM_TAGID_63286_VAR_MARGIN_RISK_LIMIT, Trim(File_To_DataTable.Rows(i)(94)))
                    End If
                    If Trim(File_To_DataTable.Rows(i)(95)) <> "" Then
                        m3.OMaddData(OMConst.OM_TAGID_63287_TOTAL_MARGIN_RISK_LIMIT, Trim(File_To_DataTable.Rows(i)(95)))
                    End If
                    If Trim(File_To_DataTable.Rows(i)(96)) <> "" Then
                        m3.OMaddData(OMConst.OM_TAGID_63288_MTM_LIMIT, Trim(File_To_DataTable.Rows(i)(96)))
                    End If
                    ' Columns 97 and 98 combine into one tag 61350 value. For example, "N1" and
                    ' "B1" give "nse_mf:N1|bse_mf:B1", while only 97 = "N1" gives "nse_mf:N1".
                    ' Both blank sends nothing. Trim affects only the ends of the joined string.
                    If Trim(File_To_DataTable.Rows(i)(97)) <> "" And Trim(File_To_DataTable.Rows(i)(98)) <> "" Then
                        m3.OMaddData(61350, Trim("nse_mf:" & File_To_DataTable.Rows(i)(97) & "|bse_mf:" & File_To_DataTable.Rows(i)(98)))
                    ElseIf Trim(File_To_DataTable.Rows(i)(97)) <> "" Then
                        m3.OMaddData(61350, Trim("nse_mf:" & File_To_DataTable.Rows(i)(97)))
                    ElseIf Trim(File_To_DataTable.Rows(i)(98)) <> "" Then
                        m3.OMaddData(61350, Trim("bse_mf:" & File_To_DataTable.Rows(i)(98)))
                    End If
                    ' Columns 99 and 100 build tag 61351 the same way as 97 and 98.
                    If Trim(File_To_DataTable.Rows(i)(99)) <> "" And Trim(File_To_DataTable.Rows(i)(100)) <> "" Then
                        m3.OMaddData(61351, Trim("nse_mf:" & File_To_DataTable.Rows(i)(99) & "|bse_mf:" & File_To_DataTable.Rows(i)(100)))
                    ElseIf Trim(File_To_DataTable.Rows(i)(99)) <> "" Then
                        m3.OMaddData(61351, Trim("nse_mf:" & File_To_DataTable.Rows(i)(99)))
                    ElseIf Trim(File_To_DataTable.Rows(i)(100)) <> "" Then
                        m3.OMaddData(61351, Trim("bse_mf:" & File_To_DataTable.Rows(i)(100)))
                    End If
                    If Trim(File_To_DataTable.Rows(i)(101)) <> "" Then
                        m3.OMaddData(OM_TAGID_61648_HEDGE_NAME, Trim(File_To_DataTable.Rows(i)(101)))
                    End If
                    If Trim(File_To_DataTable.Rows(i)(102)) <> "" Then
                        m3.OMaddData(OM_TAGID_61108_SHORT_NAME, Trim(File_To_DataTable.Rows(i)(102)))
                    End If
                    ' Every submitted row carries the source user id, trimmed.
                    m3.OMaddData(OM_TAGID_IR54247_SOURCE_USER_ID, Trim(SourceUserId))

                    ' The message goes to oNestNexusEngine.addRq together with the callback and
                    ' context created once before the loop. Rows are therefore submitted one after
                    ' another inside this loop.
                    Dim rq_added As OMRequest = oNestNexusEngine.addRq(m3, oRqCb, oContext)
                    ' The reference is cleared after submission. The next row builds its own
                    ' message at the top of the loop.
                    m3 = Nothing
                Else
                    ' Skipped rows only lower count1 and never reach addRq.
                    count1 = count1 - 1
                End If
                Catch rowEx As Exception
                    ' Logged row numbers are one-based, so the first table row (i = 0) appears as
                    ' "Row 1".
                    WriteLog("Row " & (i + 1) & ": " & rowEx.Message, "")
                End Try
            Next
        Catch ex As Exception
            ' Only the exception message is logged. Errors raised outside the per-row handling
            ' end the call here.
            WriteLog(ex.Message, "")
        End Try
    End Function
End Module
