' Sends one request message per row of modDataset.File_To_DataTable to add or delete a block entry
' for a client, dealer, client group or category. ReqStrategyRMSblockingClient picks a request
' name from strType. It then walks the table, skipping rows whose first column is
' "VALIDATE_ERROR", and builds each message from columns 0 to 10 plus the source user id and a row
' index/total tag. Each message goes to oNestNexusEngine.addRq with one shared response-count
' callback, and the progress bar is updated per row. The table must be filled and validated before
' the call. Any exception other than a bad expiry date ends the loop with a message box.
Option Strict Off
Option Explicit On

Imports Microsoft.Office.Interop
Imports System.Data.OleDb
Imports Microsoft.VisualBasic
Imports com.prideren.omne
Imports com.prideren.omne.om
Imports com.prideren.omne.ose
Imports com.prideren.omne.omct
Imports com.prideren.omne.test

Partial Module modRequest

    Public Function ReqStrategyRMSblockingClient(ByVal strType As String)
        Try
            Dim count, value As Integer
            Dim strReqType As String
            Dim total_count As String
            Dim callBackObj As New modCallBack.CRqCb_Response_count
            Dim cookieObj As New Object
            Dim strCopyFileByte As String
            ' total_count is a String holding the row count through implicit conversion. It is
            ' lowered for skipped rows and sent in tag 32760.
            total_count = CInt(modDataset.File_To_DataTable.Rows.Count)

            count = CInt(modDataset.File_To_DataTable.Rows.Count)
            ' Progress_Bar gets count + 1 as its total, while the loop reports value + 1, which
            ' reaches at most count.
            Dim total As Double = count + 1
            ' The eight accepted strType values each map to one request name, and the unblock_
            ' forms map to the matching delete requests.
            If strType = "client" Then
                strReqType = "om_srms_block_client_fu"
            ElseIf strType = "dealer" Then
                strReqType = "om_srms_block_dealer_fu"
            ElseIf strType = "clientgroup" Then
                strReqType = "om_srms_block_client_group_fu"
            ElseIf strType = "category" Then
                strReqType = "om_srms_add_block_category_fu"

            ElseIf strType = "unblock_client" Then
                strReqType = "om_srms_delete_block_client_fu"
            ElseIf strType = "unblock_dealer" Then
                strReqType = "om_srms_delete_block_user_fu"
            ElseIf strType = "unblock_clientgroup" Then
                strReqType = "om_srms_delete_block_client_group_fu"
            ElseIf strType = "unblock_category" Then
                strReqType = "om_srms_delete_block_category_fu"

            End If

            ' One OMRequest serves the whole upload, and each row gets a fresh message from
            ' request.OMgetRqMsg.
            Dim request As New OMRequest(strReqType)
            For value = 0 To count - 1
                Progress_Bar(total, value + 1)
                ' A skipped row lowers total_count only from that point on, so rows already sent
                ' keep the larger total. Example: with 5 rows and row 2 flagged, the tags are
                ' "0,5", "1,5", "3,4", "4,4".
                If modDataset.File_To_DataTable.Rows(value)(0) <> "VALIDATE_ERROR" Then
                    Dim message As New OMNM(request.OMgetRqMsg)
                    ' Column 0 is the entity id, and strType decides which tag it goes into.
                    ' Client, dealer and category ids are upper-cased.
                    If strType = "client" Or strType = "unblock_client" Then

                        ' When chkPostFixBroker is checked, "-" plus BrokerCode is appended, so "
                        ' abc" becomes "ABC-" followed by the broker code.
                        If modGeneral.theFileUploadForm.chkPostFixBroker.Checked = True Then
                            message.OMaddData(54001, Trim(UCase(modDataset.File_To_DataTable.Rows(value)(0))) + "-" + modGeneral.BrokerCode)
                        Else
                            message.OMaddData(54001, Trim(UCase(modDataset.File_To_DataTable.Rows(value)(0))))
                        End If

                    ElseIf strType = "dealer" Or strType = "unblock_dealer" Then
                        If modGeneral.theFileUploadForm.chkPostFixBroker.Checked = True Then
                            message.OMaddData(31003, Trim(UCase(modDataset.File_To_DataTable.Rows(value)(0))) + "-" + modGeneral.BrokerCode)
                        Else
                            message.OMaddData(31003, Trim(UCase(modDataset.File_To_DataTable.Rows(value)(0))))
                        End If


                    ElseIf strType = "clientgroup" Or strType = "unblock_clientgroup" Then
                        If modGeneral.theFileUploadForm.chkPostFixBroker.Checked = True Then
                            ' Client group ids are trimmed but, unlike the other three kinds, not
                            ' upper-cased.
                            message.OMaddData(64052, Trim(modDataset.File_To_DataTable.Rows(value)(0)) + "-" + modGeneral.BrokerCode)
                        Else
                            message.OMaddData(64052, Trim(modDataset.File_To_DataTable.Rows(value)(0)))
                        End If

                    ElseIf strType = "category" Or strType = "unblock_category" Then
                        If modGeneral.theFileUploadForm.chkPostFixBroker.Checked = True Then
                            message.OMaddData(13034, Trim(UCase(modDataset.File_To_DataTable.Rows(value)(0))) + "-" + modGeneral.BrokerCode)
                        Else
                            message.OMaddData(13034, Trim(UCase(modDataset.File_To_DataTable.Rows(value)(0))))

                        End If

                    End If
                    If Trim(modDataset.File_To_DataTable.Rows(value)(1)) <> "" Then
                        message.OMaddData(12003, Trim(modDataset.File_To_DataTable.Rows(value)(1)))
                    End If
                    ' An empty column 2 is sent as "ALL", so tag 64253 is present in every sent
                    ' message.
                    If Trim(modDataset.File_To_DataTable.Rows(value)(2)) <> "" Then
                        message.OMaddData(64253, Trim(modDataset.File_To_DataTable.Rows(value)(2)))
                    ElseIf Trim(modDataset.File_To_DataTable.Rows(value)(2)) = "" Then
                        message.OMaddData(64253, "ALL")
                    End If
                    If Trim(modDataset.File_To_DataTable.Rows(value)(3)) <> "" Then
                        ' Column 3 is passed through Segments for the tag, while the segment
                        ' checks below compare the raw trimmed column 3.
                        message.OMaddData(63001, Segments(modDataset.File_To_DataTable.Rows(value)(3)))
                    End If
                    If Trim(modDataset.File_To_DataTable.Rows(value)(4)) <> "" Then
                        ' Column 4 goes to tag 63100 for segment BSE and to tag 3 for any other
                        ' segment.
                        If Trim(modDataset.File_To_DataTable.Rows(value)(3)) = "BSE" Then
                            message.OMaddData(63100, Trim(modDataset.File_To_DataTable.Rows(value)(4)))
                        Else
                            message.OMaddData(3, Trim(modDataset.File_To_DataTable.Rows(value)(4)))
                        End If

                    End If
                    If Trim(modDataset.File_To_DataTable.Rows(value)(5)) <> "" Then
                        message.OMaddData(10610, Trim(modDataset.File_To_DataTable.Rows(value)(5)))
                    End If
                    If Trim(modDataset.File_To_DataTable.Rows(value)(6)) <> "" Then
                        message.OMaddData(10106, Trim(modDataset.File_To_DataTable.Rows(value)(6)))
                    End If

                    If Trim(modDataset.File_To_DataTable.Rows(value)(7)) <> "" Then
                        message.OMaddData(63006, Trim(modDataset.File_To_DataTable.Rows(value)(7)))
                    End If

                    If Trim(modDataset.File_To_DataTable.Rows(value)(8)) <> "" Then
                        ' Price is scaled by segment: CDS times 10^7, MCXSX times 10000, all
                        ' others times 100. Assigning to a Long rounds half to even, so "12.345"
                        ' on a default segment gives 1234.5, which becomes 1234.
                        Dim strPrice As Long
                        If Trim(modDataset.File_To_DataTable.Rows(value)(3)) = "CDS" Then
                            strPrice = CDbl(Trim(modDataset.File_To_DataTable.Rows(value)(8))) * 10 ^ 7
                        ElseIf Trim(modDataset.File_To_DataTable.Rows(value)(3)) = "MCXSX" Then
                            strPrice = CDbl(Trim(modDataset.File_To_DataTable.Rows(value)(8))) * 10000
                        Else
                            strPrice = CDbl(Trim(modDataset.File_To_DataTable.Rows(value)(8))) * 100
                        End If
                        message.OMaddData(66, CStr(strPrice))
                    End If
                    'expiry date
                    If Trim(modDataset.File_To_DataTable.Rows(value)(9)) <> "" Then
                        Dim strExpiryDate() As String
                        Dim date_time As Date
                        Dim convert_date As String
                        ' Column 9 is split on "/" as day/month/year, with twoDigit applied to the
                        ' day and month parts.
                        strExpiryDate = Split(Trim(modDataset.File_To_DataTable.Rows(value)(9)), "/")
                        ' A bad date shows a message here and the row is skipped and taken off
                        ' om_count. Later rows are still sent.
                        Try
                            date_time = New Date(CInt(strExpiryDate(2)), CInt(twoDigit(strExpiryDate(1))), CInt(twoDigit(strExpiryDate(0))))
                            ' convert_date holds the date as a culture-formatted string, and CDate
                            ' below reads it back.
                            convert_date = date_time
                        Catch ex As Exception
                            MsgBox(ex.Message)
                            om_count = om_count - 1
                            Continue For
                        End Try

                        ' Tag 46002 starts from getDateBOE. BFO uses it as is, MCX and MCXSX add
                        ' 106199, and every other segment subtracts 315513000 and adds 52200. The
                        ' last branch is reached for every segment not matched above.
                        If Trim(modDataset.File_To_DataTable.Rows(value)(3)) = "BFO" Then
                            message.OMaddData(46002, CStr(getDateBOE(CDate(Trim(convert_date)))))
                        ElseIf Trim(modDataset.File_To_DataTable.Rows(value)(3)) = "MCX" Or Trim(modDataset.File_To_DataTable.Rows(value)(3)) = "MCXSX" Then
                            message.OMaddData(46002, CStr(getDateBOE(CDate(Trim(convert_date))) + 106199))
                        ElseIf Trim(modDataset.File_To_DataTable.Rows(value)(3)) <> "MCX" Then
                            message.OMaddData(46002, CStr(getDateBOE(CDate(Trim(convert_date))) - 315513000 + 52200))
                        End If
                    End If
                    ' Column 10 goes to tag 12008 only when it is not blank.
                    If Trim(modDataset.File_To_DataTable.Rows(value)(10)) <> "" Then
                        message.OMaddData(12008, Trim(modDataset.File_To_DataTable.Rows(value)(10)))
                    End If

                    ' Every sent message carries the source user id and an "index,total" tag such
                    ' as "3,10". The index is the table row, not a count of sent rows.
                    message.OMaddData(54247, Trim(modGeneral.SourceUserId))
                    message.OMaddData(32760, CStr(value) + "," + total_count)
                    ' The return value of addRq is not used, and responses reach callBackObj.
                    Dim rt = oNestNexusEngine.addRq(message, callBackObj, cookieObj)
                    message = Nothing
                Else
                    ' total_count is a String, so this subtraction converts it implicitly and
                    ' stores the result back as text.
                    total_count = total_count - 1
                End If
            Next
        Catch ex As Exception
            ' Any error other than a date parse failure stops the whole loop, so rows after the
            ' failing one are not sent.
            MsgBox(ex.Message)
        End Try
    End Function


End Module
