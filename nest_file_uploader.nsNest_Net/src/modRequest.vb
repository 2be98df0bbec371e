' Builds and queues requests to the Nest server: most functions create an OMRequest for a named
' operation, wrap its message in an OMNM, attach values under numeric tags with OMaddData, and
' hand the message with a fresh callback object to oNestNexusEngine.addRq. No reply is read here;
' each reply goes to the callback instance passed with its request, so two functions that send the
' same operation differ only in which callback handles the answer. The one multi-step path is the
' client upload: AddModifyClntInformation sends an account check for each non-empty row of
' lstValidationFine, waits on the shared boolClnt flag and sorts ArrClntList.
' AddModifyClientInformation then sends an add or modify request per row, depending on whether the
' row's account id is in that list.
Partial Module modRequest

    ''' <summary>
    ''' Sends the user id, password, fixed client identifiers and this machine's first resolved
    ''' address; like every request function here it has no Return, so its value is Nothing and the
    ''' outcome reaches only CRqCbLogin.
    ''' </summary>
    Public Function omlogin(ByVal strUserId As String, ByVal strpwd As String)

        Dim objCRqCbLogin As New CRqCbLogin
        Dim obj As New Object
        Dim objRq As New com.prideren.omne.om.OMRequest("om_login_uploader")
        Dim objOMNM As New com.prideren.omne.om.OMNM(objRq.OMgetRqMsg)
        Dim Ipadd As System.Net.IPHostEntry
        Dim ServerIP As String
        ' HostName is module-level, so it keeps this machine's name after login.
        HostName = System.Net.Dns.GetHostName()
        Ipadd = System.Net.Dns.GetHostEntry(HostName)
        ' GetValue(0) takes the first entry of the address list; if resolution yields no addresses
        ' this throws before any request is queued.
        ServerIP = System.Net.Dns.GetHostByName(HostName).AddressList.GetValue(0).ToString()
        objOMNM.OMaddData(31003, strUserId)
        objOMNM.OMaddData(30004, strpwd)
        objOMNM.OMaddData(31803, "2.5.10.2")
        objOMNM.OMaddData(54255, "nest_file_uploader")
        objOMNM.OMaddData(63212, "FU")
        objOMNM.OMaddData(63215, ServerIP)

        ' The OMRequest that addRq returns is kept only in a local and not used again, the same in
        ' every function here.
        Dim AcOMR As com.prideren.omne.om.OMRequest = _
              oNestNexusEngine.addRq(objOMNM, objCRqCbLogin, obj)

    End Function

    ''' <summary>
    ''' An empty string leaves its tag out, so with both arguments empty the request goes with no
    ''' data fields.
    ''' </summary>
    Public Function omCheckUserClient(ByVal strUserId As String, ByVal strAccountId As String)

        Dim objCRqcbCheckUserClient As New CRqCbCheckUserClient
        Dim obj As New Object
        Dim objRq As New com.prideren.omne.om.OMRequest("om_check_user_client_exist")
        Dim objOMNM As New com.prideren.omne.om.OMNM(objRq.OMgetRqMsg)
        If strUserId <> "" Then
            objOMNM.OMaddData(31003, strUserId)
        End If
        If strAccountId <> "" Then
            objOMNM.OMaddData(54001, strAccountId)
        End If
        Dim AcOMR As com.prideren.omne.om.OMRequest = _
              oNestNexusEngine.addRq(objOMNM, objCRqcbCheckUserClient, obj)

    End Function


    ''' <summary>
    ''' The file name under tag 30000 is the only field; CRqCbUniqueFileUpload handles the reply.
    ''' </summary>
    Public Function omUniqueFileUpload(ByVal strfilename As String)

        Dim objCRqCbUniqueFileUpload As New CRqCbUniqueFileUpload
        Dim obj As New Object
        Dim objRq As New com.prideren.omne.om.OMRequest("om_validate_filename_fu")
        Dim objOMNM As New com.prideren.omne.om.OMNM(objRq.OMgetRqMsg)
        objOMNM.OMaddData(30000, strfilename)
        Dim AcOMR As com.prideren.omne.om.OMRequest = _
              oNestNexusEngine.addRq(objOMNM, objCRqCbUniqueFileUpload, obj)

    End Function
    ''' <summary>
    ''' Sends the same om_get_user_info_fu request as omGetUserRoledetail; only the callback
    ''' differs, so the reply goes to CRqCbGetUser instead of CRqCbGetUserRoles.
    ''' </summary>
    Public Function omGetUserdetail(ByVal strUserId As String)
        Dim objCRqCbGetUser As New CRqCbGetUser
        Dim obj As New Object
        Dim objRq As New com.prideren.omne.om.OMRequest("om_get_user_info_fu")
        Dim objOMNM As New com.prideren.omne.om.OMNM(objRq.OMgetRqMsg)
        objOMNM.OMaddData(31003, strUserId)
        Dim AcOMR As com.prideren.omne.om.OMRequest = _
           oNestNexusEngine.addRq(objOMNM, objCRqCbGetUser, obj)
    End Function
    ''' <summary>
    ''' Takes no input; the request has no data fields and CRqCbGetISINDetails handles the whole
    ''' reply.
    ''' </summary>
    Public Function omGetISINDetails()
        Dim objCRqCbGetISINDetails As New CRqCbGetISINDetails
        Dim obj As New Object
        Dim objRq As New com.prideren.omne.om.OMRequest("mrv_isin_uploader_show_tree_all")
        Dim objOMNM As New com.prideren.omne.om.OMNM(objRq.OMgetRqMsg)
        Dim AcOMR As com.prideren.omne.om.OMRequest = _
           oNestNexusEngine.addRq(objOMNM, objCRqCbGetISINDetails, obj)
    End Function
    Public Function omGetUserPeerdata(ByVal strUserId As String)

        Dim objCRqcbGetUserPeerdata As New CRqCbGetUserPeerdata
        Dim obj As New Object
        Dim objRq As New com.prideren.omne.om.OMRequest("om_get_user_peer_data")
        Dim objOMNM As New com.prideren.omne.om.OMNM(objRq.OMgetRqMsg)
        objOMNM.OMaddData(31003, strUserId)
        Dim AcOMR As com.prideren.omne.om.OMRequest = _
              oNestNexusEngine.addRq(objOMNM, objCRqcbGetUserPeerdata, obj)

    End Function

    ''' <summary>
    ''' The broker goes under tag 64056, the same tag AddModifyClientInformation fills from
    ''' UserIdBroker.
    ''' </summary>
    Public Function omGetDPID_ClientID_Mapping(ByVal strBroker As String)

        Dim objCRqcbGetDPID_ClientID As New CRqCbGetDPID_ClientID
        Dim obj As New Object
        Dim objRq As New com.prideren.omne.om.OMRequest("om_get_dp_id_acct_id_fu")
        Dim objOMNM As New com.prideren.omne.om.OMNM(objRq.OMgetRqMsg)
        objOMNM.OMaddData(64056, strBroker)
        Dim AcOMR As com.prideren.omne.om.OMRequest = _
              oNestNexusEngine.addRq(objOMNM, objCRqcbGetDPID_ClientID, obj)

    End Function
    Public Function omGetUserRoledetail(ByVal strUserId As String)
        Dim objCRqCbGetUserRoles As New CRqCbGetUserRoles
        Dim obj As New Object
        Dim objRq As New com.prideren.omne.om.OMRequest("om_get_user_info_fu")
        Dim objOMNM As New com.prideren.omne.om.OMNM(objRq.OMgetRqMsg)
        objOMNM.OMaddData(31003, strUserId)
        Dim AcOMR As com.prideren.omne.om.OMRequest = _
           oNestNexusEngine.addRq(objOMNM, objCRqCbGetUserRoles, obj)
    End Function
    ''' <summary>
    ''' strlstAcct is sent under tag 32760 as given; AddModifyClntInformation passes either "LAST"
    ''' or an empty string.
    ''' </summary>
    Public Function omChkAccount(ByVal strAcctId As String, ByVal strlstAcct As String)

        Dim objCRqcbChkAcct As New CRqCbChkAcct
        Dim obj As New Object
        Dim objRq As New com.prideren.omne.om.OMRequest("om_get_acct_info")
        Dim objOMNM As New com.prideren.omne.om.OMNM(objRq.OMgetRqMsg)
        objOMNM.OMaddData(54001, strAcctId)
        objOMNM.OMaddData(32760, strlstAcct)
        Dim AcOMR As com.prideren.omne.om.OMRequest = _
              oNestNexusEngine.addRq(objOMNM, objCRqcbChkAcct, obj)

    End Function
    Public Function omGetCategoryName(ByVal strUserId As String)
        Dim objCRqCbGetCategoryName As New CRqCbGetCategoryName
        Dim obj As New Object
        Dim objRq As New com.prideren.omne.om.OMRequest("om_get_category")
        Dim objOMNM As New com.prideren.omne.om.OMNM(objRq.OMgetRqMsg)
        objOMNM.OMaddData(31003, strUserId)
        Dim AcOMR As com.prideren.omne.om.OMRequest = _
           oNestNexusEngine.addRq(objOMNM, objCRqCbGetCategoryName, obj)
    End Function
    ''' <summary>
    ''' The request carries the trimmed module-level SourceUserId under tag 54247;
    ''' omGetAllUsersReportFU sends the identical request and differs only in its callback.
    ''' </summary>
    Public Function omGetAllUsersFU(ByVal strUserId As String)

        Dim objCRqCbGetAllUsersFU As New CRqCbGetAllUsers
        Dim obj As New Object

        Dim objRq As New com.prideren.omne.om.OMRequest("om_get_all_fu_userids_fu")
        Dim objOMNM As New com.prideren.omne.om.OMNM(objRq.OMgetRqMsg)
        objOMNM.OMaddData(54247, Trim(SourceUserId))
        Dim AcOMR As com.prideren.omne.om.OMRequest = _
              oNestNexusEngine.addRq(objOMNM, objCRqCbGetAllUsersFU, obj)
    End Function
    Public Function omGetAllUsersReportFU(ByVal strUserId As String)

        Dim objCRqCbGetAllUsersReportFU As New CRqCbGetAllUsersReport
        Dim obj As New Object

        Dim objRq As New com.prideren.omne.om.OMRequest("om_get_all_fu_userids_fu")
        Dim objOMNM As New com.prideren.omne.om.OMNM(objRq.OMgetRqMsg)
        objOMNM.OMaddData(54247, Trim(SourceUserId))
        Dim AcOMR As com.prideren.omne.om.OMRequest = _
              oNestNexusEngine.addRq(objOMNM, objCRqCbGetAllUsersReportFU, obj)
    End Function
    Public Function omGetBSEDetail(ByVal strUserId As String)
        Dim objCRqCbGetBSEdetail As New CRqCbGetBSEdetail
        Dim obj As New Object
        Dim objRq As New com.prideren.omne.om.OMRequest("om_get_scrips")
        Dim objOMNM As New com.prideren.omne.om.OMNM(objRq.OMgetRqMsg)
        ' Both fields are fixed values, so every call sends the same request.
        objOMNM.OMaddData(63001, "bse_cm")
        objOMNM.OMaddData(63055, "0")
        Dim AcOMR As com.prideren.omne.om.OMRequest = _
           oNestNexusEngine.addRq(objOMNM, objCRqCbGetBSEdetail, obj)
    End Function

    ''' <summary>
    ''' Sends om_get_all_exch_acct_ids with no data fields.
    ''' </summary>
    Public Function omGetAcctIdExchAcctId(ByVal strUserId As String)
        Dim objCRqCbGetAcctIdExchAcctId As New CRqCbGetAcctIdExchAcctId
        Dim obj As New Object
        Dim objRq As New com.prideren.omne.om.OMRequest("om_get_all_exch_acct_ids")
        Dim objOMNM As New com.prideren.omne.om.OMNM(objRq.OMgetRqMsg)
        Dim AcOMR As com.prideren.omne.om.OMRequest = _
           oNestNexusEngine.addRq(objOMNM, objCRqCbGetAcctIdExchAcctId, obj)
    End Function
    Public Function omGetActiveclients(ByVal strUserId As String)
        Dim objCRqCbGetActiveclients As New CRqCbGetActiveClients
        Dim obj As New Object
        Dim objRq As New com.prideren.omne.om.OMRequest("om_get_all_clients_mec")
        Dim objOMNM As New com.prideren.omne.om.OMNM(objRq.OMgetRqMsg)
        objOMNM.OMaddData(31003, strUserId)
        Dim AcOMR As com.prideren.omne.om.OMRequest = _
           oNestNexusEngine.addRq(objOMNM, objCRqCbGetActiveclients, obj)
    End Function
    ''' <summary>
    ''' Queues an empty om_heartbeat message with a new callback instance on each call.
    ''' </summary>
    Public Function om_heartbeat()
        Dim objCRqCbom_heartbeat As New CRqCb_om_heartbeat
        Dim obj As New Object
        Dim objRq As New com.prideren.omne.om.OMRequest("om_heartbeat")
        Dim objOMNM As New com.prideren.omne.om.OMNM(objRq.OMgetRqMsg)
        Dim AcOMR As com.prideren.omne.om.OMRequest = _
           oNestNexusEngine.addRq(objOMNM, objCRqCbom_heartbeat, obj)
    End Function
    ''' <summary>
    ''' Runs the two-phase upload; ArrClntList and boolClnt are module-level and reset here, so each
    ''' run starts with an empty list and a cleared flag.
    ''' </summary>
    Public Function AddModifyClntInformation(ByVal strAdd As String)

        Dim intCount As Integer = theFileUploadForm.lstValidationFine.Items.Count
        ArrClntList.Clear()
        boolClnt = False
        Dim tstr As String
        Dim Arr() As String
        ' intLast ends as the index of the last non-empty row, or -1 when all rows are empty; rows
        ' "A|..", "", "B|..", "" give intLast = 2.
        Dim intLast As Integer = -1
        For i As Integer = 0 To intCount - 1
            tstr = theFileUploadForm.lstValidationFine.Items(i)
            If tstr <> "" Then intLast = i
        Next
        ' No check request is sent in that case, so the flag is set here and the wait below falls
        ' through at once.
        If intLast < 0 Then boolClnt = True
        For i As Integer = 0 To intCount - 1
            tstr = theFileUploadForm.lstValidationFine.Items(i)
            If tstr <> "" Then
                ' Only field 0, the account id, is used; it is trimmed and upper-cased before
                ' sending.
                Arr = Split(tstr, "|")
                If i = intLast Then
                    ' The final row carries the LAST marker so the reply side can tell that the
                    ' batch is complete. Empty rows send no request, so the last non-empty row
                    ' carries LAST.
                    omChkAccount(Trim(UCase(Trim(Arr(0)))), "LAST")
                Else
                    omChkAccount(Trim(UCase(Trim(Arr(0)))), "")
                End If
            End If
        Next
        ' Spins until boolClnt is True; the loop body is empty, so the flag can only change from
        ' outside this thread.
        While boolClnt = False
        End While
        ' Sorting readies ArrClntList for the BinarySearch lookups in AddModifyClientInformation,
        ' which sorts it again before use.
        ArrClntList.Sort()
        AddModifyClientInformation("Add")

    End Function
    ''' <summary>
    ''' Each non-empty row is a "|"-separated record; when strAdd is "Add", fields 0 to 17 must
    ''' exist or indexing throws IndexOutOfRangeException, while fields 18 and 19 are read only when
    ''' present.
    ''' </summary>
    Public Function AddModifyClientInformation(ByVal strAdd As String)
        Dim objCRqCbAddModClnt As New CRqCbAddModClnt
        Dim obj As New Object
        Dim strAddModfx As String
        Dim arrGrp() As String
        Dim arrSeg() As String
        Dim T As Double
        Dim intCount As Integer = theFileUploadForm.lstValidationFine.Items.Count
        ' T is the total row count, empty rows included, used as the Progress_Bar maximum.
        T = theFileUploadForm.lstValidationFine.Items.Count
        ArrClntList.Sort()
        For j As Integer = 0 To intCount - 1
            ' The bar advances on every row, empty or not, with a 1-based position, so the last
            ' row reports T of T.
            Progress_Bar(T, j + 1)
            Dim str As String = theFileUploadForm.lstValidationFine.Items(j)
            If str <> "" Then
                Dim strArry() As String = Split(str, "|")
                If strArry(0) <> "" Then
                    Dim datarow() As DataRow
                End If
                ' A negative BinarySearch result means the trimmed id is absent and selects the
                ' add operation; the lookup relies on the sort above. With list {"A01","B07"}, id
                ' "B07" gives 1 and a modify request. The id is not upper-cased here, unlike when
                ' it is sent.
                If ArrClntList.BinarySearch(Trim(strArry(0))) < 0 Then
                    strAddModfx = "om_add_account_all_user_fu"
                ElseIf ArrClntList.BinarySearch(Trim(strArry(0))) >= 0 Then
                    strAddModfx = "om_modify_account_fu"
                End If
                ChkAcctId = ""

                Dim objRq As New com.prideren.omne.om.OMRequest(strAddModfx)
                Dim objOMNM As New com.prideren.omne.om.OMNM(objRq.OMgetRqMsg)
                ' Fields are added only in Add mode; for any other strAdd the request is queued
                ' with no data fields.
                If strAdd = "Add" Then

                    objOMNM.OMaddData(54001, Trim(UCase(strArry(0))))
                    If strArry(3) <> "" Then
                        objOMNM.OMaddData(64080, Trim(strArry(3)))
                    End If
                    ' Field 4 is sent every time, even when empty, while the optional fields
                    ' around it are skipped when empty.
                    objOMNM.OMaddData(54002, Trim(strArry(4)))
                    If strArry(5) <> "" Then
                        ' A non-empty field 5 goes under both 64840 and 64841 and adds the NSE and
                        ' BSE segment values as further 64021 entries; fields 6 and 18 add NSEFO
                        ' and CDS the same way, so one message can hold several 64021 values.
                        objOMNM.OMaddData(64840, Trim(strArry(5)))
                        objOMNM.OMaddData(64841, Trim(strArry(5)))
                        objOMNM.OMaddData(64021, Segments("NSE"))
                        objOMNM.OMaddData(64021, Segments("BSE"))
                    End If
                    If strArry(6) <> "" Then
                        objOMNM.OMaddData(64842, Trim(strArry(6)))
                        objOMNM.OMaddData(64021, Segments("NSEFO"))
                    End If
                    If strArry(7) <> "" Then
                        objOMNM.OMaddData(64700, Trim(strArry(7)))
                    End If

                    If strArry(8) <> "" Then
                        objOMNM.OMaddData(64701, Trim(strArry(8)))
                    End If

                    If strArry(9) <> "" Then
                        ' Field 9 is sent without trimming, unlike the other fields.
                        objOMNM.OMaddData(64703, strArry(9))
                    End If
                    ' Field 10 goes only into add requests, so a modify never sends it.
                    If strAddModfx = "om_add_account_all_user_fu" Then
                        objOMNM.OMaddData(64052, Trim(strArry(10)))
                    End If

                    ' Short codes are expanded to the text sent under tag 12007; any other code
                    ' matches no Case and the tag is left out.
                    If strArry(11) <> "" Then
                        Select Case Trim(strArry(11))
                            Case "NRI"
                                objOMNM.OMaddData(12007, "NRI")
                            Case "NI"
                                objOMNM.OMaddData(12007, "Non-Institutional")
                            Case "I"
                                objOMNM.OMaddData(12007, "Institutionals")
                            Case "FN"
                                objOMNM.OMaddData(12007, "Foreign Nationals")
                        End Select
                    End If

                    ' Same expansion for tag 54003 with codes A, D, S and Q; an unknown code sends
                    ' nothing.
                    If strArry(12) <> "" Then
                        Select Case Trim(strArry(12))
                            Case "A"
                                objOMNM.OMaddData(54003, "Activated")
                            Case "D"
                                objOMNM.OMaddData(54003, "Deactivated")
                            Case "S"
                                objOMNM.OMaddData(54003, "Suspended")
                            Case "Q"
                                objOMNM.OMaddData(54003, "Square-Off")

                        End Select
                    End If
                    If strArry(13) <> "" Then
                        objOMNM.OMaddData(13034, Trim(strArry(13)))
                    End If
                    If strArry(14) <> "" Then
                        objOMNM.OMaddData(12014, Trim(strArry(14)))
                    End If
                    ' Each non-blank entry of the comma list becomes its own 64030 entry, so "G1,
                    ' ,G2" sends G1 and G2.
                    If strArry(15) <> "" Then
                        Dim strGroup() As String
                        strGroup = Split(Trim(strArry(15)), ",")
                        If UBound(strGroup) >= 0 Then
                            For k As Integer = 0 To UBound(strGroup)
                                If Trim(strGroup(k)) <> "" Then
                                    objOMNM.OMaddData(64030, Trim(strGroup(k)))
                                End If
                            Next
                        End If
                    End If
                    If strArry(16) <> "" Then
                        objOMNM.OMaddData(50110, Trim(strArry(16)))
                    End If
                    If strArry(17) <> "" Then

                        objOMNM.OMaddData(10046, Trim(strArry(17)))

                    End If
                    ' UBound(strArry, 1) >= 18 means at least 19 fields; shorter rows go through
                    ' without fields 18 and 19.
                    If UBound(strArry, 1) >= 18 Then
                        If strArry(18) <> "" Then

                            objOMNM.OMaddData(64846, Trim(strArry(18)))
                            objOMNM.OMaddData(64021, Segments("CDS"))

                        End If
                    End If
                    If UBound(strArry, 1) >= 19 Then
                        If strArry(19) <> "" Then
                            objOMNM.OMaddData(64706, Trim(strArry(19)))
                        End If
                    End If

                    ' Every Add-mode request ends with a fixed "2", the uploading user's id twice
                    ' (untrimmed under 31003, trimmed under 54247) and the broker.
                    objOMNM.OMaddData(54376, "2")
                    objOMNM.OMaddData(31003, SourceUserId)
                    objOMNM.OMaddData(54247, Trim(SourceUserId))
                    objOMNM.OMaddData(64056, UserIdBroker)
                    ' Tag 32760 carries id, 0-based row index and total row count; row 4 of 10
                    ' with id "A01" sends "A01,4,10".
                    objOMNM.OMaddData(32760, Trim(Trim(strArry(0)) & "," & j & "," & intCount))
                End If

                Dim AcOMR As com.prideren.omne.om.OMRequest = _
                      oNestNexusEngine.addRq(objOMNM, objCRqCbAddModClnt, obj)
                ' A fresh OMRequest and OMNM are built for the next row, so no fields carry over
                ' between rows.
                objOMNM = Nothing
            End If
        Next

    End Function

End Module
