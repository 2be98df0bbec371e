' Builds requests for the engine and handles the replies. The request functions fill an OMNM
' message from the current OMRequest template and pass it to oNestNexusEngine.addRq along with a
' callback object and a context object. Each callback's notify reads the first response. An empty
' first value in field 32766 counts as success; any other values in 32766 are joined into error
' text. The callbacks store what they read in shared module variables such as strLoginStatus,
' UserIdBroker and the DataTables, and set any flag only after the values it goes with, so
' ReqOFSScripBasket depends on CRqCbGetUser having filled UserIdBroker first.
#Region "Imports"

Imports System.Collections.Generic
Imports com.prideren.omne.omx
Imports com.prideren.omne.ose
Imports com.prideren.omne.om
Imports Microsoft.VisualBasic
Imports OmneStreamEngine
Imports nest_file_uploader.nsNest_Net.modFileUploader
Imports nest_file_uploader.nsNest_Net.modCallBack
Imports nest_file_uploader.nsNest_Net.modGeneral
Imports nest_file_uploader.nsNest_Net.modDataset

#End Region

Partial Module modRequest

#Region "Private_Request"

    ''====================================================================================
    '''<summary>here request will be of broker-chq-num-range </summary>
    Public Function ReqOFSBrokerChqNumRange()
        ' Sends one set_broker_chqno_range message per row of File_To_DataTable and skips rows
        ' marked "VALIDATE_ERROR". All the messages share one callback instance and one Context.
        ' No value is ever assigned to the result, so the function returns Nothing.
        Dim CRq_Cb_ofs As modCallBack.CRq_Cb_ofs = Nothing
        Dim Context As Object

        Try

            CRq_Cb_ofs = New modCallBack.CRq_Cb_ofs
            Context = New Object

            Dim intCount As Integer
            ' The row count is read once, so the loop covers only the rows that exist when it
            ' starts.
            intCount = File_To_DataTable.Rows.Count
            Dim NewRowCount As Integer
            NewRowCount = File_To_DataTable.Rows.Count
            Dim dblRowCount As Double
            ' Progress_Bar is given the total and a 1-based position. For 4 rows it is called with
            ' 1, 2, 3 and 4 of 4.
            dblRowCount = intCount

            ' A single OMRequest is created outside the loop, and every row builds a new OMNM from
            ' its request message.
            Dim oRqCod As New com.prideren.omne.om.OMRequest("set_broker_chqno_range")
            Dim i As Integer
            For i = 0 To intCount - 1

                ' Progress moves before the error check, so skipped rows still advance it up to
                ' the total.
                Progress_Bar(dblRowCount, i + 1)

                If File_To_DataTable.Rows(i).Item(0) <> "VALIDATE_ERROR" Then

                    Dim oNM As New com.prideren.omne.om.OMNM(oRqCod.OMgetRqMsg)
                    ' Columns 0 to 4 go to their fields in order. Column 0, the same value checked
                    ' against "VALIDATE_ERROR", is also sent as field 64056.
                    oNM.OMaddData(64056, Trim(File_To_DataTable.Rows(i).Item(0)))
                    oNM.OMaddData(63032, Trim(File_To_DataTable.Rows(i).Item(1)))
                    oNM.OMaddData(55460, Trim(File_To_DataTable.Rows(i).Item(2)))
                    oNM.OMaddData(55461, Trim(File_To_DataTable.Rows(i).Item(3)))
                    oNM.OMaddData(63001, Trim(File_To_DataTable.Rows(i).Item(4)))
                    oNM.OMaddData(54247, Trim(SourceUserId))
                    ' addRq only queues the message. Its outcome reaches CRq_Cb_ofs.notify, and
                    ' the returned request is not kept.
                    Dim oRq As com.prideren.omne.om.OMRequest = oNestNexusEngine.addRq(oNM, CRq_Cb_ofs, Context)
                    oNM = Nothing
                Else
                    ' NewRowCount ends as the number of rows actually sent, so 10 rows with 2
                    ' errors give 8.
                    NewRowCount = NewRowCount - 1

                End If
            Next
        Catch ex As Exception
            ' An exception ends the loop. Rows already submitted stay submitted, and later rows
            ' are not sent.
            MsgBox(ex.Message)
        End Try

    End Function

    ''OFS Scrip Basket Master
    Public Function ReqOFSScripBasket()
        ' Unlike the per-row method above, this puts every validated row into one single message
        ' for the whole basket.
        Dim Context As New Object
        Dim CRq_Cb_ofs As New modCallBack.CRqCb_Response_count_OnlyOne
        Dim arrFields() As String
        Dim inti As Integer
        Dim inttotalrow As Integer
        Dim strRow As String
        ' Rows come from the lstValidationFine list as pipe-separated strings, and the list count
        ' serves as both the loop limit and the progress total.
        inttotalrow = theFileUploadForm.lstValidationFine.Items.Count
        Dim dblRowCount As Double
        dblRowCount = theFileUploadForm.lstValidationFine.Items.Count

        Dim oRqCod As New com.prideren.omne.om.OMRequest("om_add_scrip_basket_fu")
        ' This one OMNM takes the data from every row of the loop below, and only one addRq call
        ' sends it.
        Dim oNM As New com.prideren.omne.om.OMNM(oRqCod.OMgetRqMsg)

        For inti = 0 To inttotalrow - 1
            strRow = theFileUploadForm.lstValidationFine.Items.Item(inti)
            Progress_Bar(dblRowCount, inti + 1)
            ' For "A|B|C", arrFields(0) is "A", arrFields(1) is "B" and arrFields(2) is "C". Each
            ' row must have at least two columns, because arrFields(1) is read. No Try block
            ' surrounds this code, so any exception goes to the caller.
            arrFields = Split(strRow, "|")
            oNM.OMaddData(10100, Trim(arrFields(0)))
            oNM.OMaddData(54103, Trim(arrFields(1)))
        Next

        ' arrFields still holds the last list row here, so only that row's third column sets
        ' field 63001 for the whole basket. When that row has just two columns, "nse_ipo" is sent
        ' instead.
        If UBound(arrFields) >= 2 Then
            oNM.OMaddData(63001, Trim(arrFields(2)))
        Else
            oNM.OMaddData(63001, "nse_ipo")
        End If

        ' Basket name and product code are always sent. The percentage field 41340 is added only
        ' when its box is not blank.
        oNM.OMaddData(64028, Trim(theFileUploadForm.txtBasketName.Text))
        If Trim(theFileUploadForm.txtBasketPer.Text) <> "" Then
            oNM.OMaddData(41340, Trim(theFileUploadForm.txtBasketPer.Text))
        End If
        oNM.OMaddData(64030, Trim(theFileUploadForm.cmbProductCode.Text))
        ' UserIdBroker is filled by CRqCbGetUser.notify, so that response must have been handled
        ' before this runs.
        oNM.OMaddData(64056, UserIdBroker)
        oNM.OMaddData(54247, Trim(SourceUserId))
        ' When a VB For loop ends, its counter is one past the limit, so inti equals inttotalrow
        ' here. With 3 rows the value sent is "3,3".
        oNM.OMaddData(32760, CStr(inti) & "," & CStr(inttotalrow))

        ' resp_count is set before addRq, so it is in place before the response can arrive. With 3
        ' rows it is 2.
        resp_count = inttotalrow - 1
        Dim oRq1 As com.prideren.omne.om.OMRequest = oNestNexusEngine.addRq(oNM, CRq_Cb_ofs, Context)
        oNM = Nothing

    End Function

#End Region

#Region "Send_log_message"

    ''' <summary>
    ''' Sends str_text as a log message. Nothing is sent while SourceUserId is empty. SourceUserId
    ''' is sent twice, under fields 31003 and 54247.
    ''' </summary>
    Public Function ReqSendLog(ByVal str_text As String)
        Try
            If SourceUserId <> "" Then

                Dim cRq_cb As New CRqCbDontStore()
                Dim oContext As New Object()
                Dim oRqCod As New com.prideren.omne.om.OMRequest("om_log_nt_msg_fu")
                Dim oNM As New com.prideren.omne.om.OMNM(oRqCod.OMgetRqMsg)
                oNM.OMaddData(20008, Trim(str_text))
                oNM.OMaddData(31003, Trim(SourceUserId))
                oNM.OMaddData(54247, Trim(SourceUserId))
                Dim oRq As com.prideren.omne.om.OMRequest = oNestNexusEngine.addRq(oNM, cRq_cb, oContext)
                oNM = Nothing
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Function

#End Region

#Region "Req_Make/Checker"

#Region "Req_maker"

    ''' <summary>
    ''' Sends strrow as field 13004 together with the source user id. For an empty strrow nothing is
    ''' sent, although the callback and context objects are still created.
    ''' </summary>
    Public Function Req_maker(ByVal strrow As String)

        Try
            Dim CRq_Cb As New CRqCb_Response_count_dealer
            Dim Context As New Object
            If strrow = "" Then
            Else
                Dim oRqCod As New com.prideren.omne.om.OMRequest("om_route_maker_checker_fu")
                Dim oNM As New com.prideren.omne.om.OMNM(oRqCod.OMgetRqMsg)
                oNM.OMaddData(54247, Trim(SourceUserId))
                oNM.OMaddData(13004, Trim(strrow))
                Dim oRq As com.prideren.omne.om.OMRequest = oNestNexusEngine.addRq(oNM, CRq_Cb, Context)
                oNM = Nothing

            End If
        Catch ex As Exception
            MsgBox("Req_maker" & ex.Message)
        End Try

    End Function

#End Region

#Region "Req_checker"

    ''' <summary>
    ''' Sends the status, user id and key as one request. Only strstaus is checked for emptiness, so
    ''' an empty user id or key is still sent. This and Req_maker share the same callback class.
    ''' </summary>
    Public Function Req_checker(ByVal strstaus As String, ByVal struserid As String, ByVal strhashkey As String)
        Try
            Dim CRq_Cb As New CRqCb_Response_count_dealer
            Dim Context As New Object
            If strstaus = "" Then
            Else
                Dim oRqCod As New com.prideren.omne.om.OMRequest("om_authenticate_fu")
                Dim oNM As New com.prideren.omne.om.OMNM(oRqCod.OMgetRqMsg)
                oNM.OMaddData(54294, Trim(struserid))
                oNM.OMaddData(10303, Trim(strstaus))
                oNM.OMaddData(51803, Trim(strhashkey))
                Dim oRq As com.prideren.omne.om.OMRequest = oNestNexusEngine.addRq(oNM, CRq_Cb, Context)
                oNM = Nothing
            End If

        Catch ex As Exception
            MsgBox("Req_checker" & ex.Message)
        End Try
    End Function

#End Region

#End Region

#Region "Callback"

#Region "Login, Get User ID, Check User-Client ID, Unique FileUpload"

#Region "Login"

    ''' <summary>
    ''' Handles the login response by setting strLoginStatus, and Str_UserType on success, for code
    ''' that reads them after the reply.
    ''' </summary>
    Public Class CRqCbLogin
        Inherits RqCb

        ''' <summary>
        ''' Only the code message of the first response is read. With no responses, or no field
        ''' 32766, strLoginStatus stays unchanged.
        ''' </summary>
        Public Overrides Sub notify(ByVal oRq As com.prideren.omne.om.OMRequest, ByVal oNM As com.prideren.omne.om.OMNM, ByVal oContext As Object)

            Try

                Dim inttotalRows As Integer
                inttotalRows = oRq.OMgetRpCount()
                Dim maxRows As Integer
                maxRows = oRq.OMgetMaxRpCount()
                Console.Out.WriteLine(("Total Responses: " + inttotalRows.ToString().Trim()))

                If inttotalRows > 0 Then
                    Dim oRpNM As com.prideren.omne.om.OMNM
                    oRpNM = oRq.OMgetRp(0).OMgetRpCodeMsg()
                    If oRpNM.OMgetFieldCount(32766) > 0 Then
                        Dim str As String = ""
                        ' An empty first 32766 value is the success path, and only on that path is
                        ' the user type in field 54036 checked.
                        If oRpNM.OMgetDataString(32766, 0) = "" Then

                            If Not oRpNM.OMgetDataString(54036, 0) Is Nothing Then

                                ' Only ADMIN and SUPER_ADMIN may log in. Any other type shows the
                                ' error and sets it as strLoginStatus, so the login is refused. If
                                ' field 54036 is absent, neither the status nor Str_UserType is set.
                                If oRpNM.OMgetDataString(54036, 0) <> "ADMIN" And oRpNM.OMgetDataString(54036, 0) <> "SUPER_ADMIN" Then

                                    strLoginStatus = UCase("-The User Type has to be SUPER_ADMIN or ADMIN-")
                                    MsgBox(UCase("-The User Type has to be SUPER_ADMIN or ADMIN-"), MsgBoxStyle.Critical, "Nest_File_Uploader")
                                    WriteLog(UCase("-The User Type has to be SUPER_ADMIN or ADMIN-"), "")

                                Else
                                    Str_UserType = oRpNM.OMgetDataString(54036, 0)
                                    strLoginStatus = "Login Sucess"
                                    WriteLog("Login Sucess", "")
                                End If

                            End If

                        Else
                            Dim j As Integer

                            ' Every 32766 value is joined with a trailing " - ". Values "E1" and
                            ' "E2" give "E1 - E2 - ".
                            For j = 0 To oRpNM.OMgetFieldCount(32766) - 1
                                str = str & oRpNM.OMgetDataString(32766, j) & " - "
                            Next
                            strLoginStatus = str
                            MsgBox("Error: " & str)
                            WriteLog("Error: " & str, "")
                        End If
                    End If
                End If
            Catch ex As com.prideren.omne.om.OMException
                ' Only OMException is caught here. Other exceptions leave notify.
                MsgBox(ex.Message)
            End Try

        End Sub

    End Class

#End Region

#Region "Heartbeat"

    ''' <summary>
    ''' Handles the heartbeat reply. On success strRemarks is cleared. On error strLoginStatus and
    ''' strRemarks both get the joined text, so a heartbeat error overwrites the login status.
    ''' </summary>
    Public Class CRqCb_om_heartbeat
        Inherits RqCb

        Public Overrides Sub notify(ByVal oRq As com.prideren.omne.om.OMRequest, ByVal oNM As com.prideren.omne.om.OMNM, ByVal oContext As Object)
            Try

                Dim inttotalRows As Integer
                inttotalRows = oRq.OMgetRpCount()
                Dim maxRows As Integer
                maxRows = oRq.OMgetMaxRpCount()
                Console.Out.WriteLine(("Total Responses: " + inttotalRows.ToString().Trim()))

                If inttotalRows > 0 Then
                    Dim oRpNM As com.prideren.omne.om.OMNM
                    oRpNM = oRq.OMgetRp(0).OMgetRpCodeMsg()
                    If oRpNM.OMgetFieldCount(32766) > 0 Then
                        Dim str As String = ""
                        If oRpNM.OMgetDataString(32766, 0) = "" Then
                            strRemarks = ""
                        Else
                            Dim j As Integer

                            For j = 0 To oRpNM.OMgetFieldCount(32766) - 1
                                str = str & oRpNM.OMgetDataString(32766, j) & " - "
                            Next
                            strLoginStatus = str
                            strRemarks = str
                            MsgBox("Error: " & str)
                        End If
                    End If
                End If
            Catch ex As com.prideren.omne.om.OMException
                MsgBox(ex.Message)
            End Try
        End Sub
    End Class


#End Region

#Region "Get User ID"

    ''' <summary>
    ''' Takes the broker details and product list from the first message of the first response. The
    ''' Exit For below stops after one message.
    ''' </summary>
    Public Class CRqCbGetUser
        Inherits RqCb

        Public Overrides Sub notify(ByVal oRq As com.prideren.omne.om.OMRequest, ByVal oNM As com.prideren.omne.om.OMNM, ByVal oContext As Object)

            Try

                Dim inttotalRows As Integer
                inttotalRows = oRq.OMgetRpCount()
                Dim maxRows As Integer
                maxRows = oRq.OMgetMaxRpCount()
                Console.Out.WriteLine(("Total Responses: " + inttotalRows.ToString().Trim()))

                If inttotalRows > 0 Then
                    Dim ilist As IList
                    ilist = oRq.OMgetRp(0).OMgetRpMsgs()
                    Dim inrow As Integer = ilist.Count
                    Dim irow As Integer

                    For irow = 0 To inrow - 1
                        Dim oNM_GetUser As com.prideren.omne.om.OMNM
                        oNM_GetUser = ilist.Item(irow)
                        ' BrokerCode is cleared before being read again, so a blank field leaves
                        ' it empty rather than keeping an older value.
                        BrokerCode = ""
                        UserIdBroker = oNM_GetUser.OMgetDataString(64056, 0)
                        BrokerCode = Trim(oNM_GetUser.OMgetDataString(64057, 0))
                        UploaderRoles = Trim(oNM_GetUser.OMgetDataString(63265, 0))
                        UploaderRolescount = Trim(oNM_GetUser.OMgetDataString(63279, 0))
                        ' ProductList is sized to the number of 64030 values. With zero values,
                        ' ReDim to -1 gives an empty array.
                        ReDim ProductList(oNM_GetUser.OMgetFieldCount(64030) - 1)
                        Dim k As Integer
                        For k = 0 To oNM_GetUser.OMgetFieldCount(64030) - 1
                            ' strProductList is appended to and is not cleared here, so a second
                            ' response adds on to what is already there. Values "A" and "B" build
                            ' "/A/B".
                            strProductList = strProductList & "/" & Trim(oNM_GetUser.OMgetDataString(64030, k))
                            ProductList(k) = Trim(oNM_GetUser.OMgetDataString(64030, k))
                        Next
                        If Len(strProductList) >= 1 Then
                            ' Drops the leading "/" so "/A/B" becomes "A/B". Asking Mid for more
                            ' characters than remain is harmless.
                            strProductList = Mid(strProductList, 2, Len(strProductList))
                        End If
                        Exit For
                    Next
                End If


            Catch ex As com.prideren.omne.om.OMException
                MsgBox(ex.Message)
            End Try

        End Sub

    End Class

#End Region

#Region "Check User-Client ID"

    ''' <summary>
    ''' Stores any 32766 error text in str_userid_clientid and then raises booluserid_clientid.
    ''' </summary>
    Public Class CRqCbCheckUserClient
        Inherits RqCb

        Public Overrides Sub notify(ByVal oRq As com.prideren.omne.om.OMRequest, ByVal oNM As com.prideren.omne.om.OMNM, ByVal oContext As Object)
            Try

                Dim inttotalRows As Integer
                inttotalRows = oRq.OMgetRpCount()
                Dim maxRows As Integer
                maxRows = oRq.OMgetMaxRpCount()
                Console.Out.WriteLine(("Total Responses: " + inttotalRows.ToString().Trim()))

                If inttotalRows > 0 Then
                    Dim ilist As IList
                    ilist = oRq.OMgetRp(0).OMgetRpMsgs()
                    Dim oRpNM As com.prideren.omne.om.OMNM
                    oRpNM = oRq.OMgetRp(0).OMgetRpCodeMsg()
                    If oRpNM.OMgetFieldCount(32766) > 0 Then
                        Dim str As String = ""
                        Dim j As Integer

                        For j = 0 To oRpNM.OMgetFieldCount(32766) - 1
                            str = str & oRpNM.OMgetDataString(32766, j) & " - "
                        Next

                        ' This is set only when 32766 has values. Otherwise str_userid_clientid
                        ' keeps its earlier contents.
                        str_userid_clientid = str
                    End If

                End If

                ' The flag is set even when there are no responses, but not when an OMException is
                ' thrown.
                booluserid_clientid = True
            Catch ex As com.prideren.omne.om.OMException
                MsgBox(ex.Message)
            End Try
        End Sub
    End Class

#End Region

#Region "Unique FileUpload"

    ''' <summary>
    ''' Same pattern as the user-client check: error text goes to str_filename_remarks, and
    ''' boolUniqueUploadResponse is set afterwards, including when there are no responses.
    ''' </summary>
    Public Class CRqCbUniqueFileUpload
        Inherits RqCb

        Public Overrides Sub notify(ByVal oRq As com.prideren.omne.om.OMRequest, ByVal oNM As com.prideren.omne.om.OMNM, ByVal oContext As Object)
            Try

                Dim inttotalRows As Integer
                inttotalRows = oRq.OMgetRpCount()
                Dim maxRows As Integer
                maxRows = oRq.OMgetMaxRpCount()
                Console.Out.WriteLine(("Total Responses: " + inttotalRows.ToString().Trim()))

                If inttotalRows > 0 Then
                    Dim ilist As IList
                    ilist = oRq.OMgetRp(0).OMgetRpMsgs()
                    Dim oRpNM As com.prideren.omne.om.OMNM
                    oRpNM = oRq.OMgetRp(0).OMgetRpCodeMsg()
                    If oRpNM.OMgetFieldCount(32766) > 0 Then
                        Dim str As String = ""
                        Dim j As Integer

                        For j = 0 To oRpNM.OMgetFieldCount(32766) - 1
                            str = str & oRpNM.OMgetDataString(32766, j) & " - "
                        Next
                        str_filename_remarks = str
                    End If
                End If

                boolUniqueUploadResponse = True

            Catch ex As com.prideren.omne.om.OMException
                MsgBox(ex.Message)
            End Try
        End Sub
    End Class

#End Region

#End Region

#Region "Get User Peer Data for UserFirmID"

    ''' <summary>
    ''' Sets UserFirmID from field 28561 of the first message only. No flag goes with it, so a reply
    ''' with no messages leaves UserFirmID unchanged.
    ''' </summary>
    Public Class CRqCbGetUserPeerdata
        Inherits RqCb

        Public Overrides Sub notify(ByVal oRq As com.prideren.omne.om.OMRequest, ByVal oNM As com.prideren.omne.om.OMNM, ByVal oContext As Object)

            Try

                Dim inttotalRows As Integer
                inttotalRows = oRq.OMgetRpCount()
                Dim maxRows As Integer
                maxRows = oRq.OMgetMaxRpCount()
                Console.Out.WriteLine(("Total Responses: " + inttotalRows.ToString().Trim()))

                If inttotalRows > 0 Then
                    Dim ilist As IList
                    ilist = oRq.OMgetRp(0).OMgetRpMsgs()
                    Dim inrow As Integer = ilist.Count
                    Dim irow As Integer
                    For irow = 0 To inrow - 1
                        Dim oNM_GetUserfirmInfo As com.prideren.omne.om.OMNM
                        oNM_GetUserfirmInfo = ilist.Item(irow)
                        UserFirmID = oNM_GetUserfirmInfo.OMgetDataString(28561, 0)
                        Exit For
                    Next
                End If

            Catch ex As com.prideren.omne.om.OMException
                MsgBox(ex.Message)
            End Try
        End Sub
    End Class


#End Region

#Region "Get the UserClient Ids"

    ''' <summary>
    ''' Adds one DPID/ClientId row to DPID_ClientID_Table for each message. The table is not cleared
    ''' here, so repeated replies add more rows.
    ''' </summary>
    Public Class CRqCbGetDPID_ClientID
        Inherits RqCb

        Public Overrides Sub notify(ByVal oRq As com.prideren.omne.om.OMRequest, ByVal oNM As com.prideren.omne.om.OMNM, ByVal oContext As Object)

            Try

                Dim inttotalRows As Integer
                inttotalRows = oRq.OMgetRpCount()
                Dim maxRows As Integer
                maxRows = oRq.OMgetMaxRpCount()
                Console.Out.WriteLine(("Total Responses: " + inttotalRows.ToString().Trim()))

                If inttotalRows > 0 Then

                    Dim ilist As IList
                    ilist = oRq.OMgetRp(0).OMgetRpMsgs()

                    Dim irow As Integer
                    For irow = 0 To ilist.Count - 1

                        Dim oNM_UserClient As com.prideren.omne.om.OMNM
                        oNM_UserClient = ilist.Item(irow)

                        Dim drNewRow As DataRow = DPID_ClientID_Table.NewRow
                        drNewRow.Item("DPID") = oNM_UserClient.OMgetDataString(64966, 0)
                        drNewRow.Item("ClientId") = oNM_UserClient.OMgetDataString(64860, 0)
                        DPID_ClientID_Table.Rows.Add(drNewRow)

                    Next
                    ' The logged count is the number of messages, which matches the number of rows
                    ' added by this call.
                    WriteLog("DPID AccountID mapping fetched " & ilist.Count, "")

                End If
                ' Set after the rows are added, and also when there were no responses.
                boolDPID_ClientID = True

            Catch ex As com.prideren.omne.om.OMException
                MsgBox(ex.Message, , "Nest_File_Uploader")
            End Try
        End Sub
    End Class


#End Region

#Region "Get User Roles for Broker Logins"

    ''' <summary>
    ''' UploaderRoles1 and boolUploaderRoles are set only when at least one message exists.
    ''' Otherwise both keep their earlier values.
    ''' </summary>
    Public Class CRqCbGetUserRoles
        Inherits RqCb

        Public Overrides Sub notify(ByVal oRq As com.prideren.omne.om.OMRequest, ByVal oNM As com.prideren.omne.om.OMNM, ByVal oContext As Object)
            Try

                Dim inttotalRows As Integer
                inttotalRows = oRq.OMgetRpCount()
                Dim maxRows As Integer
                maxRows = oRq.OMgetMaxRpCount()
                Console.Out.WriteLine(("Total Responses: " + inttotalRows.ToString().Trim()))

                If inttotalRows > 0 Then
                    Dim ilist As IList
                    ilist = oRq.OMgetRp(0).OMgetRpMsgs()
                    Dim inrow As Integer = ilist.Count
                    Dim irow As Integer
                    For irow = 0 To inrow - 1
                        Dim oNM_GetUserRole As com.prideren.omne.om.OMNM
                        oNM_GetUserRole = ilist.Item(irow)
                        UploaderRoles1 = Trim(oNM_GetUserRole.OMgetDataString(63265, 0))
                        boolUploaderRoles = True
                        Exit For
                    Next
                End If

            Catch ex As com.prideren.omne.om.OMException
                MsgBox(ex.Message)
            End Try
        End Sub
    End Class


#End Region

#Region "Get the AccIds"

    ''' <summary>
    ''' Fills AcctExchAcctTable with one row per account that has at least one non-blank exchange
    ''' account id in fields 64840 or 64842.
    ''' </summary>
    Public Class CRqCbGetAcctIdExchAcctId
        Inherits RqCb
        Public Overrides Sub notify(ByVal oRq As com.prideren.omne.om.OMRequest, ByVal oNM As com.prideren.omne.om.OMNM, ByVal oContext As Object)

            Try
                Dim inttotalRows As Integer
                inttotalRows = oRq.OMgetRpCount()
                Dim maxRows As Integer
                maxRows = oRq.OMgetMaxRpCount()
                Console.Out.WriteLine(("Total Responses: " + inttotalRows.ToString().Trim()))

                If inttotalRows > 0 Then

                    Dim ilist As IList
                    ilist = oRq.OMgetRp(0).OMgetRpMsgs()

                    Dim irow As Integer
                    For irow = 0 To ilist.Count - 1

                        Dim drNewRow As DataRow = AcctExchAcctTable.NewRow

                        Dim oNM_UserClient As com.prideren.omne.om.OMNM
                        oNM_UserClient = ilist.Item(irow)
                        ' Messages where both ids are blank after trimming are skipped. The row
                        ' created for them is never added.
                        If Trim(oNM_UserClient.OMgetDataString(64840, 0)) <> "" Or _
                                                     Trim(oNM_UserClient.OMgetDataString(64842, 0)) <> "" Then
                            drNewRow.Item("AccountID") = Trim(oNM_UserClient.OMgetDataString(54001, 0))

                            ' Each exchange column is filled only when its id is non-blank, so
                            ' 64840 "X" with a blank 64842 gives a row with just the NSE column
                            ' set. The test uses the trimmed value, but the stored value is
                            ' untrimmed.
                            If Trim(oNM_UserClient.OMgetDataString(64840, 0)) <> "" Then
                                drNewRow.Item("NSEExchAccountID") = oNM_UserClient.OMgetDataString(64840, 0)
                            End If
                            If Trim(oNM_UserClient.OMgetDataString(64842, 0)) <> "" Then
                                drNewRow.Item("NFOExchAccountID") = oNM_UserClient.OMgetDataString(64842, 0)
                            End If
                            AcctExchAcctTable.Rows.Add(drNewRow)
                        End If
                    Next
                    ' AcceptChanges marks the added rows as Unchanged, so they no longer show as
                    ' new rows.
                    AcctExchAcctTable.AcceptChanges()
                End If
            Catch ex As com.prideren.omne.om.OMException
                MsgBox(ex.Message)
            End Try

        End Sub
    End Class

#End Region

#Region "Get Inactive Client"

    ''' <summary>
    ''' Adds the trimmed field 54001 of each message to strActiveClient and skips blanks. No check
    ''' here for values already in the collection.
    ''' </summary>
    Public Class CRqCbGetActiveClients
        Inherits RqCb

        Public Overrides Sub notify(ByVal oRq As com.prideren.omne.om.OMRequest, ByVal oNM As com.prideren.omne.om.OMNM, ByVal oContext As Object)
            Dim inttotalRows As Integer
            Dim maxRows As Integer
            Dim drEachRow As DataRow

            Try
                inttotalRows = oRq.OMgetRpCount()
                maxRows = oRq.OMgetMaxRpCount()
                Console.Out.WriteLine(("Total Responses: " + inttotalRows.ToString().Trim()))

                If inttotalRows > 0 Then

                    Dim ilist As IList
                    ilist = oRq.OMgetRp(0).OMgetRpMsgs()

                    Dim irow As Integer
                    For irow = 0 To ilist.Count - 1

                        Dim oNM_buyActiveClient As com.prideren.omne.om.OMNM
                        oNM_buyActiveClient = ilist.Item(irow)
                        If Trim(oNM_buyActiveClient.OMgetDataString(54001, 0)) <> "" Then
                            strActiveClient.Add(Trim(oNM_buyActiveClient.OMgetDataString(54001, 0)))

                        End If
                    Next
                End If

            Catch ex As com.prideren.omne.om.OMException
                MsgBox(ex.Message)
            End Try

        End Sub

    End Class

#End Region

#Region "REquest to Check Acct"

    Partial Public Class CRqCbChkAcct
        Inherits RqCb

    End Class

#End Region

#End Region

#Region "Everflow Part"

#Region "Everflow FileID and Token Request"

#End Region

#End Region

End Module
