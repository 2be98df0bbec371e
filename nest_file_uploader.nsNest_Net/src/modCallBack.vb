' Handles the replies to upload and lookup requests. Each nested class derives from RqCb and
' overrides notify, which receives the OMRequest with its replies. Most upload handlers read one
' reply's code message, join the entries of field 32766 into a remark and rewrite a few known
' remark strings into other text. They send failures to ErrorTable when boolAuto is set and to the
' upload form's failure list otherwise. Progress and completion run through shared module state:
' resp_count is compared with om_count, or a list of distinct row keys such as ArrOMResponseCount
' is compared with a total carried in field 32760, and on a match UpdateLog runs and a flag such
' as boolDone is set. Lookup handlers fill shared lists or tables (ArrCategory, ArrFUUser,
' SCRIPmasTable, ISINmrvMasterTable) and set their own flags, and the outer Try in every notify
' catches only OMException.
Option Strict Off
Option Explicit On
Imports System.IO
Imports System.Threading
Module modCallBack
    ''' <summary>
    ''' Appends one line to a per-day error file under ErrorFilePath. The name is Clnt_Add_Error
    ''' followed by the day and the month, each passed through twoDigit, and the year from its third
    ''' character onward, so a four-digit year contributes only its last two digits.
    ''' </summary>
    Private Sub writetoLog(ByVal strMsg As String)
        Dim sFilename As String
        Dim iFileNo As Integer
        sFilename = ErrorFilePath & "\" & "Clnt_Add_Error" & twoDigit(DateAndTime.Day(Now)) & twoDigit(DateAndTime.Month(Now)) & Mid(DateAndTime.Year(Now), 3) & ".txt"
        ' FreeFile returns a file number that is not currently open through the VB file functions,
        ' so this write does not collide with other handles. Append mode creates the file when it
        ' is missing and keeps any earlier lines.
        iFileNo = FreeFile()
        FileOpen(iFileNo, sFilename, OpenMode.Append)
        PrintLine(iFileNo, strMsg)
        ' Closing right after the single write releases the number so a later call can reuse it.
        ' There is no handler in this sub, so an exception from FileOpen or PrintLine reaches the
        ' caller.
        FileClose(iFileNo)
    End Sub

    ''' <summary>
    ''' Callback that turns the first reply's code message into a remark and rewrites five known
    ''' remark strings. It records the outcome in ErrorTable or the failure list and moves the row
    ''' progress shown on the main form forward. It finishes when resp_count reaches om_count.
    ''' </summary>
    Class CRqCb_client
        Inherits com.prideren.omne.ose.RqCb

        Public Overrides Sub notify(ByVal oRq As com.prideren.omne.om.OMRequest, ByVal oNM As com.prideren.omne.om.OMNM, ByVal oContext As Object)

            Try
                Dim iRpCount, iMaxRpCount As Integer
                Dim strRemarks As String = "", strRowNo As String = "", arrSplit() As String
                Dim theRow As DataRow

                ' The reply count gates all of the work. When there are no replies, only the
                ' clean-up steps and removeRq run.
                iRpCount = oRq.OMgetRpCount()
                iMaxRpCount = oRq.OMgetMaxRpCount()

                If iRpCount > 0 Then
                    Dim orespMsg As com.prideren.omne.om.OMNM
                    ' Only reply 0 is inspected here, while CRq_Cb and several others read the
                    ' last reply (iRpCount - 1). The two choices differ only when a request
                    ' carries more than one reply.
                    orespMsg = oRq.OMgetRp(0).OMgetRpCodeMsg
                    ' resp_count is raised before any parsing, so every response with at least one
                    ' reply counts toward om_count, whether it succeeded or failed.
                    resp_count += 1
                    ' Field 32766 must have at least one entry. Without it, none of the remark,
                    ' row or completion logic runs, and only lloopcount and removeRq are reached.
                    If orespMsg.OMgetFieldCount(32766) > 0 Then

                        Dim strError As String = ""
                        Dim irem = 0
                        ' Each entry is followed by ' | '. A single empty entry therefore produces
                        ' exactly ' | ', the string treated below as no error. Two entries '1304'
                        ' and 'User database rejected request' give '1304 | User database rejected
                        ' request | '.
                        For irem = 0 To orespMsg.OMgetFieldCount(32766) - 1
                            strError = strError & orespMsg.OMgetDataString(32766, irem) & " | "
                        Next irem

                        ' When field 20008 has a value, its first value is appended after the
                        ' joined entries. The exact-match comparisons that follow see the string
                        ' with this text already appended.
                        If orespMsg.OMgetFieldCount(20008) > 0 Then strError = strError & orespMsg.OMgetDataString(20008, 0)
                        ' Exact, case-sensitive string comparisons choose a rewrite. A remark that
                        ' matches none of them is kept as built and handled as a failure below.
                        If strError = "1304 | User database rejected request | " Then
                            strError = "1304 | User ID or Broker ID is invalid | "
                            ' For the 1304 remark, the first value of field 32760 is appended
                            ' exactly as received, without splitting it on commas.
                            If orespMsg.OMgetFieldCount(32760) > 0 Then strError = strError & orespMsg.OMgetDataString(32760, 0)
                        ElseIf strError = "1410 | User Does Not Exist | " Then
                            strError = "1410 | User Does Not Exist | "
                            ' Field 31003 takes precedence over field 32760 here. The 32760 path
                            ' rewrites only when the value splits into exactly three
                            ' comma-separated parts, and it uses the first part. For example,
                            ' 'ABC,4,10' gives "User ABC doesn't exists.".
                            If orespMsg.OMgetFieldCount(31003) > 0 Then
                                strError = "User Does Not Exist " & orespMsg.OMgetDataString(31003, 0)
                            ElseIf orespMsg.OMgetFieldCount(32760) > 0 Then
                                arrSplit = Split(orespMsg.OMgetDataString(32760, 0), ",")
                                If UBound(arrSplit) = 2 Then
                                    strError = "User " & arrSplit(0) & " doesn't exists."
                                End If
                            End If
                        ElseIf strError = "8 | already exists | " Then
                            ' Field 54001 is checked before 31003, so a response that carries both
                            ' is reported with the account wording. With neither field present,
                            ' the remark stays '8 | already exists | '.
                            If orespMsg.OMgetFieldCount(54001) > 0 Then
                                strError = "Account Id already exists " & orespMsg.OMgetDataString(54001, 0)
                            ElseIf orespMsg.OMgetFieldCount(31003) > 0 Then
                                strError = "User Id already exists " & orespMsg.OMgetDataString(31003, 0)
                            End If
                        ElseIf strError = "1617 | Account Id Does Not Exist | " Then
                            strError = "Account Id Does Not Exist | " & orespMsg.OMgetDataString(54001, 0)
                        ElseIf strError = "16 | hash error | " Then
                            If orespMsg.OMgetFieldCount(32760) > 0 Then
                                arrSplit = Split(orespMsg.OMgetDataString(32760, 0), ",")
                                ' Because Option Strict is off, arrSplit(1) + 1 converts the text
                                ' to a number before adding. Addition binds tighter than &, so
                                ' 'X,4,10' reports 'Row 5'.
                                If UBound(arrSplit) = 2 Then
                                    strError = "Broker does Not Exists. Row " & arrSplit(1) + 1
                                End If
                            End If
                        End If

                        ' ' | ' is the no-error value that comes from a single empty entry, and
                        ' anything else is a failure. In auto mode the failure becomes a new
                        ' ErrorTable row and iinvestorFlow is set to 1. Otherwise the failure is
                        ' shown in the upload form's failure list.
                        If strError <> " | " Then
                            If boolAuto Then
                                iinvestorFlow = 1
                                theRow = ErrorTable.NewRow()
                                theRow("ErrorRows") = strError
                                ErrorTable.Rows.Add(theRow)
                            Else
                                theFileUploadForm.lstUpdationFailure.Items.Add(strError)
                            End If
                        Else
                            ' A success is recorded only in auto mode. If neither 54001 nor 31003
                            ' is present, strError keeps ' | ', and that text is what the new
                            ' ErrorTable row holds.
                            If boolAuto Then
                                theRow = ErrorTable.NewRow()
                                If orespMsg.OMgetFieldCount(54001) > 0 Then
                                    strError = "0 | Client Successfully Uploaded | " & orespMsg.OMgetDataString(54001, 0)
                                ElseIf orespMsg.OMgetFieldCount(31003) > 0 Then
                                    strError = "0 |  User Successfully Uploaded | " & orespMsg.OMgetDataString(31003, 0)
                                End If
                                theRow("ErrorRows") = strError
                                ErrorTable.Rows.Add(theRow)
                            End If
                        End If

                        ' For row progress, the first value of field 32760 is split on commas.
                        ' With three parts, the second and third form strRowNo. For example,
                        ' 'ABC,4,10' gives '4,10' and displays 'ABC, Row no. : 5' and 'Upload
                        ' Count = 5'.
                        If orespMsg.OMgetFieldCount(32760) > 0 Then
                            arrSplit = Split(orespMsg.OMgetDataString(32760, 0), ",")
                            If UBound(arrSplit) = 2 Then
                                strRowNo = arrSplit(1) & "," & arrSplit(2)
                                ' The display is refreshed only when this 1-based row is at least
                                ' iPrevRow, so a late response for an earlier row does not
                                ' overwrite a later one. iPrevRow is set to this row afterwards
                                ' whether or not the display changed.
                                If (arrSplit(1) + 1) >= iPrevRow Then
                                    theMDIform.lst_om_response.Items.Clear()
                                    theMDIform.lst_om_response.Items.Add(arrSplit(0) & ", Row no. : " & (arrSplit(1) + 1))
                                    theMDIform.txt_om_response.Text = "Upload Count = " & (arrSplit(1) + 1)
                                End If
                                iPrevRow = arrSplit(1) + 1
                            Else
                                strRowNo = orespMsg.OMgetDataString(32760, 0)
                                If (arrSplit(0) + 1) >= iPrevRow Then
                                    theMDIform.lst_om_response.Items.Clear()
                                    theMDIform.lst_om_response.Items.Add("Row no. : " & (arrSplit(0) + 1))
                                    theMDIform.txt_om_response.Text = "Upload Count = " & (arrSplit(0) + 1)
                                End If
                                iPrevRow = arrSplit(0) + 1
                            End If

                            ' ArrOMResponseCount collects each distinct strRowNo. When the list is
                            ' empty, the first add is followed at once by the IndexOf check, which
                            ' then finds the key, so no duplicate is stored.
                            If ArrOMResponseCount.Count = 0 Then
                                ArrOMResponseCount.Add(strRowNo)
                            End If
                            If ArrOMResponseCount.IndexOf(strRowNo) < 0 Then
                                ArrOMResponseCount.Add(strRowNo)
                            End If

                            Dim strarrRowNo_count() As String = Split(strRowNo, ",")

                            ' Completion here uses the shared counters rather than the key list:
                            ' once resp_count equals om_count, UpdateLog receives the count and
                            ' boolDone is set. This check sits inside the 32760 branch, so a final
                            ' response without that field does not trigger it.
                            If om_count = resp_count Then
                                UpdateLog(resp_count)
                                boolDone = True
                            End If
                        End If
                    End If
                    ' In auto mode lloopcount goes up once per response that has a reply,
                    ' including responses without field 32766.
                    If boolAuto Then
                        lloopcount = lloopcount + 1
                    End If
                    orespMsg = Nothing
                End If
                ' removeRq is reached on every path that does not throw. An OMException raised
                ' earlier skips it, because the catch block is empty.
                oNestNexusEngine.removeRq(oRq)
                ' Setting the ByVal parameters and the locals to Nothing clears only this method's
                ' references. The caller's references to the same objects are left as they were.
                oRq = Nothing
                oNM = Nothing
                oContext = Nothing
                theRow = Nothing
            Catch em As com.prideren.omne.om.OMException
            End Try

        End Sub
    End Class

    ''' <summary>
    ''' Follows the same flow as CRqCb_client, with three differences. resp_count is never changed,
    ''' only the 1304 and 1410 rewrites exist, and every failure gets the first value of 54001, or
    ''' failing that of 31003, appended. Completion is judged by the list of distinct row keys.
    ''' </summary>
    Class CRqCb
        Inherits com.prideren.omne.ose.RqCb

        Public Overrides Sub notify(ByVal oRq As com.prideren.omne.om.OMRequest, ByVal oNM As com.prideren.omne.om.OMNM, ByVal oContext As Object)
            Try
                Dim iRpCount, iMaxRpCount As Integer
                Dim strRemarks As String = "", strRowNo As String = "", arrSplit() As String
                Dim theRow As DataRow

                iRpCount = oRq.OMgetRpCount()
                iMaxRpCount = oRq.OMgetMaxRpCount()

                If iRpCount > 0 Then
                    Dim orespMsg As com.prideren.omne.om.OMNM
                    orespMsg = oRq.OMgetRp(0).OMgetRpCodeMsg
                    If orespMsg.OMgetFieldCount(32766) > 0 Then

                        Dim strError As String = ""
                        Dim irem = 0
                        For irem = 0 To orespMsg.OMgetFieldCount(32766) - 1
                            strError = strError & orespMsg.OMgetDataString(32766, irem) & " | "
                        Next irem

                        If orespMsg.OMgetFieldCount(20008) > 0 Then strError = strError & orespMsg.OMgetDataString(20008, 0)
                        If strError = "1304 | User database rejected request | " Then
                            strError = "1304 | User ID or Broker ID is invalid | "
                            If orespMsg.OMgetFieldCount(32760) > 0 Then strError = strError & orespMsg.OMgetDataString(32760, 0)
                        ElseIf strError = "1410 | User Does Not Exist | " Then
                            ' For the 1410 remark with a three-part 32760 value, the first part is
                            ' appended, so 'ABC,4,10' yields '1410 | User Does Not Exist | ABC'.
                            ' The identifier appended in the next step comes after it.
                            strError = "1410 | User Does Not Exist | "
                            If orespMsg.OMgetFieldCount(32760) > 0 Then
                                arrSplit = Split(orespMsg.OMgetDataString(32760, 0), ",")
                                If UBound(arrSplit) = 2 Then
                                    strError = strError & arrSplit(0)
                                End If
                            End If
                        End If

                        If strError <> " | " Then
                            ' At most one identifier is appended to a failure, and 54001 wins over
                            ' 31003 when both are present.
                            If orespMsg.OMgetFieldCount(54001) > 0 Then
                                strError = strError & orespMsg.OMgetDataString(54001, 0)
                            ElseIf orespMsg.OMgetFieldCount(31003) > 0 Then
                                strError = strError & orespMsg.OMgetDataString(31003, 0)
                            End If
                            If boolAuto Then
                                iinvestorFlow = 1
                                theRow = ErrorTable.NewRow()
                                theRow("ErrorRows") = strError
                                ErrorTable.Rows.Add(theRow)
                            Else
                                theFileUploadForm.lstUpdationFailure.Items.Add(strError)
                            End If
                        Else
                            If boolAuto Then
                                ' Success rows follow the same rule as in CRqCb_client: without
                                ' 54001 or 31003, the row holds the bare ' | ' text.
                                theRow = ErrorTable.NewRow()
                                If orespMsg.OMgetFieldCount(54001) > 0 Then
                                    strError = "0 | Client Successfully Uploaded | " & orespMsg.OMgetDataString(54001, 0)
                                ElseIf orespMsg.OMgetFieldCount(31003) > 0 Then
                                    strError = "0 |  User Successfully Uploaded | " & orespMsg.OMgetDataString(31003, 0)
                                End If
                                theRow("ErrorRows") = strError
                                ErrorTable.Rows.Add(theRow)
                            End If
                        End If

                        If orespMsg.OMgetFieldCount(32760) > 0 Then
                            arrSplit = Split(orespMsg.OMgetDataString(32760, 0), ",")
                            If UBound(arrSplit) = 2 Then
                                strRowNo = arrSplit(1) & "," & arrSplit(2)
                                ' The row display only moves forward, as in CRqCb_client. iPrevRow
                                ' is shared with the other handlers that read and write it.
                                If (arrSplit(1) + 1) >= iPrevRow Then
                                    theMDIform.lst_om_response.Items.Clear()
                                    theMDIform.lst_om_response.Items.Add(arrSplit(0) & ", Row no. : " & (arrSplit(1) + 1))
                                    theMDIform.txt_om_response.Text = "Upload Count = " & (arrSplit(1) + 1)
                                End If
                                iPrevRow = arrSplit(1) + 1
                            Else
                                strRowNo = orespMsg.OMgetDataString(32760, 0)
                                If (arrSplit(0) + 1) >= iPrevRow Then
                                    theMDIform.lst_om_response.Items.Clear()
                                    theMDIform.lst_om_response.Items.Add("Row no. : " & (arrSplit(0) + 1))
                                    theMDIform.txt_om_response.Text = "Upload Count = " & (arrSplit(0) + 1)
                                End If
                                iPrevRow = arrSplit(0) + 1
                            End If

                            If ArrOMResponseCount.Count = 0 Then
                                ArrOMResponseCount.Add(strRowNo)
                            End If
                            If ArrOMResponseCount.IndexOf(strRowNo) < 0 Then
                                ArrOMResponseCount.Add(strRowNo)
                            End If

                            ' The number of distinct keys is compared with the text after the
                            ' first comma of strRowNo, which is converted for the comparison
                            ' because Option Strict is off. For '4,10', completion comes with the
                            ' tenth distinct key. For a key with no comma, InStr returns 0 and the
                            ' whole key is used, so '7' completes at seven keys. UpdateLog then
                            ' receives the key string itself, and boolDone is not set here.
                            If ArrOMResponseCount.Count = Mid(strRowNo, InStr(strRowNo, ",") + 1, Len(strRowNo)) Then
                                UpdateLog(strRowNo)
                            End If
                        End If
                    End If
                    If boolAuto Then
                        lloopcount = lloopcount + 1
                    End If
                    orespMsg = Nothing
                End If
                ' The request is removed on every path that does not throw. An OMException raised
                ' earlier skips this call.
                oNestNexusEngine.removeRq(oRq)
                oRq = Nothing
                oNM = Nothing
                oContext = Nothing
                theRow = Nothing
            Catch em As com.prideren.omne.om.OMException
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Upload callback that reads the last reply and joins the field 32766 entries with ' - '. It
    ''' maps several known remarks to 'label : identifier' text, lists only failures, and finishes
    ''' when resp_count reaches om_count.
    ''' </summary>
    Class CRq_Cb
        Inherits com.prideren.omne.ose.RqCb
        Public Overrides Sub notify(ByVal oRq As com.prideren.omne.om.OMRequest, ByVal oNM As com.prideren.omne.om.OMNM, ByVal oContext As Object)
            Try
                Dim iRpCount, iMaxRpCount As Integer
                Dim strRemarks As String = "", strRowNo As String = ""
                Dim arrSplit() As String

                iRpCount = oRq.OMgetRpCount()
                iMaxRpCount = oRq.OMgetMaxRpCount()

                If iRpCount > 0 Then
                    Dim orespMsg As com.prideren.omne.om.OMNM
                    ' The last reply (index iRpCount - 1) is used. With a single reply this is the
                    ' same as reply 0.
                    orespMsg = oRq.OMgetRp(iRpCount - 1).OMgetRpCodeMsg
                    resp_count = resp_count + 1
                    If orespMsg.OMgetFieldCount(32766) > 0 Then
                        Dim irem As Integer = 0
                        For irem = 0 To orespMsg.OMgetFieldCount(32766) - 1
                            strRemarks = strRemarks & orespMsg.OMgetDataString(32766, irem) & " - "
                        Next irem
                        ' The raw joined remark, before any rewriting, is also stored in
                        ' modGeneral.strRemarks, where shared code sees the latest response's
                        ' text. A response without field 32766 leaves the previous value in place.
                        modGeneral.strRemarks = strRemarks
                        ' ' - ' comes from one empty entry and means success, so nothing is
                        ' listed. A response with no 32766 entries never reaches the list either.
                        If strRemarks <> " - " Then
                            ' The four known remarks are matched first, whichever identifier
                            ' fields exist. For example, '1609 - accountid already exists - ' with
                            ' 54001 value 'A1' becomes 'AccountId already exists : A1'.
                            If strRemarks = "1607 - userid already exists - " Then
                                strRemarks = "UserId already exists : " & orespMsg.OMgetDataString(31003, 0)
                            ElseIf strRemarks = "1609 - accountid already exists - " Then
                                strRemarks = "AccountId already exists : " & orespMsg.OMgetDataString(54001, 0)
                            ElseIf strRemarks = "1410 - User Does Not Exist - " Then
                                strRemarks = "UserId does not exists : " & orespMsg.OMgetDataString(31003, 0)
                            ElseIf strRemarks = "1617 - Account Id Does Not Exist - " Then
                                strRemarks = "Account Id Does Not Exist : " & orespMsg.OMgetDataString(54001, 0)
                            Else

                                ' For any other remark, the identifier field is chosen by presence
                                ' in the order 54001, 31003, 64921. Within that field, specific
                                ' remarks are rewritten and all others get the identifier appended
                                ' to the raw text. With none of the three fields present, the raw
                                ' remark is listed unchanged.
                                If orespMsg.OMgetFieldCount(54001) > 0 Then
                                    If strRemarks = "8 - already exists - " Then
                                        strRemarks = "AccountId already exists : " & orespMsg.OMgetDataString(54001, 0)
                                    ElseIf strRemarks = "1617 - Account Id Does Not Exist - " Then
                                        strRemarks = "Account Id Does Not Exist : " & orespMsg.OMgetDataString(54001, 0)
                                    Else
                                        strRemarks = strRemarks & orespMsg.OMgetDataString(54001, 0)
                                    End If
                                ElseIf orespMsg.OMgetFieldCount(31003) > 0 Then
                                    If strRemarks = "8 - already exists - " Then
                                        strRemarks = "UserId already exists : " & orespMsg.OMgetDataString(31003, 0)
                                    ElseIf strRemarks = "1410 - User Does Not Exist - " Then
                                        strRemarks = "User Does Not Exist : " & orespMsg.OMgetDataString(31003, 0)
                                    Else
                                        strRemarks = strRemarks & orespMsg.OMgetDataString(31003, 0)
                                    End If
                                ElseIf orespMsg.OMgetFieldCount(64921) > 0 Then
                                    ' For 64921, the two remarks written out here are rewritten in
                                    ' full. Any other remark has the first 64921 value appended
                                    ' directly after the trailing ' - '.
                                    If strRemarks = "1648 - dp account number already exist - " Then
                                        strRemarks = "DP Account Number already exists : " & orespMsg.OMgetDataString(64921, 0)
                                    ElseIf strRemarks = "1647 - dp account number does not exist - " Then
                                        strRemarks = "DP Account Number Does Not Exist : " & orespMsg.OMgetDataString(64921, 0)
                                    Else
                                        strRemarks = strRemarks & orespMsg.OMgetDataString(64921, 0)
                                    End If
                                End If
                            End If
                            theFileUploadForm.lstUpdationFailure.Items.Add(strRemarks)
                        End If
                    End If

                    ' Field 32760 only needs to be present for progress to be reported. The count
                    ' shown is resp_count itself, not a row number taken from the field.
                    If orespMsg.OMgetFieldCount(32760) > 0 Then
                        arrSplit = Split(orespMsg.OMgetDataString(32760, 0), ",")
                        theMDIform.txt_om_response.Text = "Upload Count = " & resp_count
                        ' When resp_count equals om_count, UpdateLog receives the count and
                        ' boolDone is set. A final response without field 32760 does not trigger
                        ' this.
                        If om_count = resp_count Then
                            UpdateLog(resp_count)
                            boolDone = True
                        End If
                    End If
                End If
                oNestNexusEngine.removeRq(oRq)
            Catch em As com.prideren.omne.om.OMException
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Counts replies on separate counters (resp_count_hold, om_count_hold, boolDone_hold), so this
    ''' flow never moves resp_count. Failures are listed with the raw joined remark.
    ''' </summary>
    Class CRqCb_Hold
        Inherits com.prideren.omne.ose.RqCb
        Public Overrides Sub notify(ByVal oRq As com.prideren.omne.om.OMRequest, ByVal oNM As com.prideren.omne.om.OMNM, ByVal oContext As Object)
            ' These locals are declared before the Try, unlike in several handlers above. The
            ' behaviour inside the Try is unaffected.
            Dim iRpCount As Integer, iMaxRpCount As Integer
            Dim strRemarks As String = "", strRowNo As String = ""
            Dim arrSplit() As String
            Try

                iRpCount = oRq.OMgetRpCount()
                iMaxRpCount = oRq.OMgetMaxRpCount()

                If iRpCount > 0 Then
                    Dim orespMsg As com.prideren.omne.om.OMNM
                    orespMsg = oRq.OMgetRp(iRpCount - 1).OMgetRpCodeMsg
                    ' resp_count_hold goes up once for each response that has at least one reply,
                    ' before the remark is examined.
                    resp_count_hold = resp_count_hold + 1
                    If orespMsg.OMgetFieldCount(32766) > 0 Then
                        Dim irem As Integer = 0
                        For irem = 0 To orespMsg.OMgetFieldCount(32766) - 1
                            strRemarks = strRemarks & orespMsg.OMgetDataString(32766, irem) & " - "
                        Next irem
                        modGeneral.strRemarks = strRemarks
                        If strRemarks <> " - " Then
                            ' lstUpdationFailure_hold goes up once for each failure added to the
                            ' form list, so it matches the number of entries this handler adds
                            ' there.
                            lstUpdationFailure_hold += 1
                            theFileUploadForm.lstUpdationFailure.Items.Add(strRemarks)
                        End If
                    End If
                    ' Progress and completion both require field 32760. UpdateLog_hold receives
                    ' the final hold count and boolDone_hold is set.
                    If orespMsg.OMgetFieldCount(32760) > 0 Then
                        theMDIform.txt_om_response.Text = "Upload Count = " & resp_count_hold

                        If om_count_hold = resp_count_hold Then
                            UpdateLog_hold(resp_count_hold)
                            boolDone_hold = True
                        End If
                    End If
                End If
                oNestNexusEngine.removeRq(oRq)
            Catch em As com.prideren.omne.om.OMException

            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Hold counter that ignores the message contents. It raises resp_count_hold for each response
    ''' with a reply and reports progress through Invoke.
    ''' </summary>
    Class CRqCbDontStore_Hold
        Inherits com.prideren.omne.ose.RqCb
        Public Overrides Sub notify(ByVal oRq As com.prideren.omne.om.OMRequest, ByVal oNM As com.prideren.omne.om.OMNM, ByVal oContext As Object)
            ' The reply counts are read before the Try, so an OMException thrown by these calls is
            ' not caught by this handler's empty catch block.
            Dim iRpCount As Integer = oRq.OMgetRpCount()
            Dim iMaxRpCount As Integer = oRq.OMgetMaxRpCount()
            Dim strRemarks As String
            Try
                If iRpCount > 0 Then
                    Dim orespMsg As com.prideren.omne.om.OMNM
                    orespMsg = oRq.OMgetRp(iRpCount - 1).OMgetRpCodeMsg
                    resp_count_hold = resp_count_hold + 1
                    ' Invoke runs ResponseCount on the thread that owns theMDIform and waits for
                    ' it to return. It passes text built here, such as 'Upload Count = 12'.
                    theMDIform.Invoke(New MDIForm.ResponsecountDelegate(AddressOf theMDIform.ResponseCount), "Upload Count = " + resp_count_hold.ToString())

                    ' Completion does not depend on any field, so the response that brings
                    ' resp_count_hold up to om_count_hold ends the run. No removeRq call is made
                    ' in this handler.
                    If om_count_hold = resp_count_hold Then
                        UpdateLog_hold(resp_count_hold)
                        boolDone_hold = True
                    End If

                End If

            Catch em As com.prideren.omne.om.OMException

            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Works like CRq_Cb without the remark rewrites: raw joined remarks are listed. Progress text
    ''' is passed through Invoke instead of being assigned directly.
    ''' </summary>
    Class CRq_Cb_RMS
        Inherits com.prideren.omne.ose.RqCb

        Public Overrides Sub notify(ByVal oRq As com.prideren.omne.om.OMRequest, ByVal oNM As com.prideren.omne.om.OMNM, ByVal oContext As Object)
            Try
                Dim iRpCount, iMaxRpCount As Integer
                Dim strRemarks As String = "", strRowNo As String = ""
                Dim arrSplit() As String

                iRpCount = oRq.OMgetRpCount()
                iMaxRpCount = oRq.OMgetMaxRpCount()

                If iRpCount > 0 Then
                    Dim orespMsg As com.prideren.omne.om.OMNM
                    orespMsg = oRq.OMgetRp(iRpCount - 1).OMgetRpCodeMsg
                    resp_count = resp_count + 1
                    If orespMsg.OMgetFieldCount(32766) > 0 Then
                        Dim irem As Integer = 0
                        For irem = 0 To orespMsg.OMgetFieldCount(32766) - 1
                            strRemarks = strRemarks & orespMsg.OMgetDataString(32766, irem) & " - "
                        Next irem
                        ' The raw remark is published to modGeneral.strRemarks for each response
                        ' that has field 32766, overwriting the previous response's text.
                        modGeneral.strRemarks = strRemarks
                        If strRemarks <> " - " Then
                            theFileUploadForm.lstUpdationFailure.Items.Add(strRemarks)
                        End If
                    End If

                    If orespMsg.OMgetFieldCount(32760) > 0 Then

                        arrSplit = Split(orespMsg.OMgetDataString(32760, 0), ",")
                        ' Invoke marshals the progress text to the main form's thread and blocks
                        ' until ResponseCount returns, so the count shown matches this response.
                        theMDIform.Invoke(New MDIForm.ResponsecountDelegate(AddressOf theMDIform.ResponseCount), "Upload Count = " + resp_count.ToString())
                        ' When resp_count equals om_count, UpdateLog receives the count and
                        ' boolDone is set, but only inside the 32760 branch. removeRq follows
                        ' whenever nothing threw.
                        If om_count = resp_count Then
                            UpdateLog(resp_count)
                            boolDone = True
                        End If
                    End If
                End If
                oNestNexusEngine.removeRq(oRq)
            Catch em As com.prideren.omne.om.OMException

            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Upload callback in which a trailing status value can turn a remark into a success. Failures
    ''' carry an account number taken from field 32760, and completion follows resp_count against
    ''' om_count.
    ''' </summary>
    Class CRq_Cb_Active
        Inherits com.prideren.omne.ose.RqCb

        Public Overrides Sub notify(ByVal oRq As com.prideren.omne.om.OMRequest, ByVal oNM As com.prideren.omne.om.OMNM, ByVal oContext As Object)
            Try
                Dim iRpCount, iMaxRpCount As Integer
                Dim strRemarks As String = "", strRowNo As String = ""
                Dim arrSplit() As String

                iRpCount = oRq.OMgetRpCount()
                iMaxRpCount = oRq.OMgetMaxRpCount()

                If iRpCount > 0 Then
                    Dim orespMsg As com.prideren.omne.om.OMNM
                    orespMsg = oRq.OMgetRp(iRpCount - 1).OMgetRpCodeMsg
                    resp_count = resp_count + 1
                    If orespMsg.OMgetFieldCount(32766) > 0 Then
                        Dim irem As Integer = 0
                        For irem = 0 To orespMsg.OMgetFieldCount(32766) - 1
                            strRemarks = strRemarks & orespMsg.OMgetDataString(32766, irem) & " - "
                        Next irem
                        modGeneral.strRemarks = strRemarks
                        ' The first 20008 value is appended after the joined remark. When the only
                        ' 32766 entry is empty and that value is exactly 'Succesfully added', the
                        ' text ' - Succesfully added' is reset to ' - ' and the response counts as
                        ' a success. Any other 20008 value makes the remark a listed failure.
                        If orespMsg.OMgetFieldCount(20008) > 0 Then
                            strRemarks = strRemarks & orespMsg.OMgetDataString(20008, 0)
                            If strRemarks = " - Succesfully added" Then strRemarks = " - "
                        End If

                        If strRemarks <> " - " Then
                            ' For a failure with a three-part 32760 value, the third part is
                            ' appended as the account number. For example, 'X,4,A9' adds '.
                            ' Account No.A9'.
                            If orespMsg.OMgetFieldCount(32760) > 0 Then
                                arrSplit = Split(orespMsg.OMgetDataString(32760, 0), ",")
                                If UBound(arrSplit) = 2 Then
                                    strRemarks = strRemarks & ". Account No." & arrSplit(2)
                                End If
                            End If
                            theFileUploadForm.lstUpdationFailure.Items.Add(strRemarks)
                        End If
                    End If

                    ' Progress reports resp_count and requires field 32760. The split result is
                    ' not used further.
                    If orespMsg.OMgetFieldCount(32760) > 0 Then
                        arrSplit = Split(orespMsg.OMgetDataString(32760, 0), ",")
                        theMDIform.txt_om_response.Text = "Upload Count = " & resp_count

                        ' When resp_count equals om_count, UpdateLog runs and boolDone is set.
                        ' This handler does not call removeRq.
                        If om_count = resp_count Then
                            UpdateLog(resp_count)
                            boolDone = True
                        End If
                    End If
                End If
            Catch em As com.prideren.omne.om.OMException

            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Upload callback that can fall back to a status value inside the reply message when the
    ''' remark is empty. It lists everything except the exact text 'SUCCESS' and finishes at
    ''' om_count without needing field 32760.
    ''' </summary>
    Class CRq_Cb_ofs
        Inherits com.prideren.omne.ose.RqCb

        Public Overrides Sub notify(ByVal oRq As com.prideren.omne.om.OMRequest, ByVal oNM As com.prideren.omne.om.OMNM, ByVal oContext As Object)
            Dim iRpCount As Integer, iMaxRpCount As Integer
            Dim strRemarks As String = "", strRowNo As String = ""
            Dim arrSplit() As String
            Try

                iRpCount = oRq.OMgetRpCount()
                iMaxRpCount = oRq.OMgetMaxRpCount()

                If iRpCount > 0 Then
                    ' resp_count is raised before the code message is read, so a response counts
                    ' toward completion even if reading it throws.
                    resp_count = resp_count + 1
                    Dim orespMsg As com.prideren.omne.om.OMNM
                    orespMsg = oRq.OMgetRp(iRpCount - 1).OMgetRpCodeMsg
                    If orespMsg.OMgetFieldCount(32766) > 0 Then
                        Dim irem As Integer = 0
                        For irem = 0 To orespMsg.OMgetFieldCount(32766) - 1
                            strRemarks = strRemarks & orespMsg.OMgetDataString(32766, irem) & " - "
                        Next irem
                        modGeneral.strRemarks = strRemarks
                    End If
                    ' Trim(' - ') is '-', so an empty single entry triggers the fallback. The
                    ' first message of the last reply is read, and when it has field 49166, that
                    ' field's first value replaces the remark.
                    If Trim(strRemarks) = "-" Then
                        Dim omnmMsg As com.prideren.omne.om.OMNM
                        omnmMsg = oRq.OMgetRp(iRpCount - 1).OMgetRpMsgs(0)
                        If omnmMsg.OMgetFieldCount(49166) > 0 Then
                            strRemarks = omnmMsg.OMgetDataString(49166, 0)
                        End If
                    End If
                    ' Only the exact text 'SUCCESS' counts as success. A response without field
                    ' 32766 keeps an empty remark, which is not 'SUCCESS', so an empty line is
                    ' listed.
                    If strRemarks <> "SUCCESS" Then
                        theFileUploadForm.lstUpdationFailure.Items.Add(strRemarks)
                    End If
                    ' Once resp_count equals om_count, UpdateLog runs, WritetoFullLog is called
                    ' with 'Upload', and boolDone is set. Because no field is required, any
                    ' response can complete the run.
                    If om_count = resp_count Then
                        UpdateLog(resp_count)
                        WritetoFullLog("Upload")
                        boolDone = True
                    End If
                End If

            Catch em As com.prideren.omne.om.OMException

            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Ignores the reply contents entirely and only raises boolclearhold.
    ''' </summary>
    Class CRqCbNoResponseNeeded
        Inherits com.prideren.omne.ose.RqCb
        Public Overrides Sub notify(ByVal oRq As com.prideren.omne.om.OMRequest, ByVal oNM As com.prideren.omne.om.OMNM, ByVal oContext As Object)
            Dim iRpCount As Integer, iMaxRpCount As Integer
            Dim strRemarks As String = "", strRowNo As String = ""
            Dim arrSplit() As String
            Try

                iRpCount = oRq.OMgetRpCount()
                iMaxRpCount = oRq.OMgetMaxRpCount()

                If iRpCount > 0 Then
                    Dim orespMsg As com.prideren.omne.om.OMNM
                    orespMsg = oRq.OMgetRp(iRpCount - 1).OMgetRpCodeMsg
                End If
                ' boolclearhold is set whether or not there were replies. Only an OMException from
                ' the count calls or from reading the code message stops it from being set.
                boolclearhold = True

            Catch em As com.prideren.omne.om.OMException

            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Pure counter. Each response with a reply adds one to resp_count, updates the progress text,
    ''' and the run finishes at om_count.
    ''' </summary>
    Class CRqCb_Response_count
        Inherits com.prideren.omne.ose.RqCb
        Public Overrides Sub notify(ByVal oRq As com.prideren.omne.om.OMRequest, ByVal oNM As com.prideren.omne.om.OMNM, ByVal oContext As Object)
            Dim iRpCount As Integer, iMaxRpCount As Integer
            Dim strRemarks As String = "", strRowNo As String = ""
            Dim arrSplit() As String
            Try


                iRpCount = oRq.OMgetRpCount()
                iMaxRpCount = oRq.OMgetMaxRpCount()

                If iRpCount > 0 Then
                    Dim orespMsg As com.prideren.omne.om.OMNM
                    orespMsg = oRq.OMgetRp(iRpCount - 1).OMgetRpCodeMsg
                    resp_count = resp_count + 1
                    ' The progress text is written directly to the form's text box on whatever
                    ' thread calls notify. The Invoke-based handlers marshal this update instead.
                    theMDIform.txt_om_response.Text = "Upload Count = " & resp_count

                    If om_count = resp_count Then
                        UpdateLog(resp_count)
                        boolDone = True
                    End If

                End If

            Catch em As com.prideren.omne.om.OMException

            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Handles delete-lien replies with their own counters. Successes and failures are told apart
    ''' through the first reply's code message and its first message, and the run ends with two
    ''' summary log lines.
    ''' </summary>
    Class CRqCb_Response_count_DeleteLien
        Inherits com.prideren.omne.ose.RqCb
        Public Overrides Sub notify(ByVal oRq As com.prideren.omne.om.OMRequest, ByVal oNM As com.prideren.omne.om.OMNM, ByVal oContext As Object)
            Dim iRpCount As Integer, iMaxRpCount As Integer
            Dim strRemarks As String = "", strRowNo As String = ""
            Dim arrSplit() As String
            Try


                iRpCount = oRq.OMgetRpCount()
                iMaxRpCount = oRq.OMgetMaxRpCount()

                If iRpCount > 0 Then
                    ' resp_count_delete counts these responses and is compared with
                    ' delete_lien_count, not om_count.
                    resp_count_delete += 1
                    Dim orespMsg As com.prideren.omne.om.OMNM
                    Dim omnmMsg As com.prideren.omne.om.OMNM
                    orespMsg = oRq.OMgetRp(0).OMgetRpCodeMsg

                    If orespMsg.OMgetFieldCount(32766) > 0 Then

                        ' An empty first 32766 entry sends control to the reply's first message.
                        ' If that message carries field 32760, field 20008 decides the outcome.
                        ' 'NOT_OK' lists the 13004 and 32760 values joined by a space and counts
                        ' one failure, while 'OK' changes nothing.
                        If orespMsg.OMgetDataString(32766, 0) = "" Then
                            Dim omnmList As IList = oRq.OMgetRp(0).OMgetRpMsgs()
                            omnmMsg = CType(omnmList(0), com.prideren.omne.om.OMNM)
                            If omnmMsg.OMgetFieldCount(32760) > 0 Then
                                If omnmMsg.OMgetDataString(20008, 0) = "NOT_OK" Then
                                    strRemarks = omnmMsg.OMgetDataString(13004, 0) & " " & omnmMsg.OMgetDataString(32760, 0)
                                    theFileUploadForm.lstUpdationFailure.Items.Add(strRemarks)
                                    delete_lien_failure_count += 1
                                ElseIf omnmMsg.OMgetDataString(20008, 0) = "OK" Then
                                End If
                            End If
                        Else
                            ' A non-empty first entry joins all entries with ' | ' and always
                            ' lists the result. Only the exact text '12345 | nest fund transaction
                            ' is down | ' is also logged and added to delete_lien_failure_count,
                            ' so other listed errors are not counted as failures.
                            arrSplit = Split(orespMsg.OMgetDataString(32760, 0), ",")
                            Dim irem As Integer = 0
                            For irem = 0 To orespMsg.OMgetFieldCount(32766) - 1
                                strRemarks = strRemarks & orespMsg.OMgetDataString(32766, irem) & " | "
                            Next irem
                            If strRemarks = "12345 | nest fund transaction is down | " Then
                                WriteLog("Delete Lien: nest fund transaction is down", "")
                                delete_lien_failure_count += 1
                            End If
                            theFileUploadForm.lstUpdationFailure.Items.Add(strRemarks)
                        End If
                    End If

                    ' With delete_lien_count 50 and 3 counted failures, the log gets 'failed to
                    ' Delete 3' and 'Deleted 47'. Subtraction binds tighter than &, so the
                    ' difference is computed before concatenation. Responses without field 32766
                    ' count as processed but not as failed.
                    If delete_lien_count = resp_count_delete Then
                        WriteLog("Delete Lien: Total Number of rows failed to Delete " & delete_lien_failure_count, "")
                        WriteLog("Delete Lien: Total Number of rows Deleted " & delete_lien_count - delete_lien_failure_count, "")
                        boolDone = True
                    End If
                End If

            Catch em As com.prideren.omne.om.OMException

            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Counter identical in behaviour to CRqCb_Response_count. It raises resp_count, shows it, and
    ''' at om_count calls UpdateLog and sets boolDone.
    ''' </summary>
    Class CRqCb_Response_count_FundLienUploadBank
        Inherits com.prideren.omne.ose.RqCb
        Public Overrides Sub notify(ByVal oRq As com.prideren.omne.om.OMRequest, ByVal oNM As com.prideren.omne.om.OMNM, ByVal oContext As Object)
            Dim iRpCount As Integer, iMaxRpCount As Integer
            Dim strRemarks As String = "", strRowNo As String = ""
            Dim arrSplit() As String
            Try


                iRpCount = oRq.OMgetRpCount()
                iMaxRpCount = oRq.OMgetMaxRpCount()

                If iRpCount > 0 Then
                    Dim orespMsg As com.prideren.omne.om.OMNM
                    orespMsg = oRq.OMgetRp(iRpCount - 1).OMgetRpCodeMsg
                    ' The count goes up before the progress text is set, so the displayed number
                    ' includes this response.
                    resp_count = resp_count + 1
                    theMDIform.txt_om_response.Text = "Upload Count = " & resp_count

                    If om_count = resp_count Then
                        UpdateLog(resp_count)
                        boolDone = True
                    End If

                End If

            Catch em As com.prideren.omne.om.OMException

            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Follows the delete-lien pattern, but field 54290 decides the outcome and the remark is built
    ''' from the 20008 and 32760 values. Failures are added to delete_lien_failure_count, and
    ''' completion uses resp_count against om_count.
    ''' </summary>
    Class CRqCb_Response_count_FundLienUploadBank1
        Inherits com.prideren.omne.ose.RqCb
        Public Overrides Sub notify(ByVal oRq As com.prideren.omne.om.OMRequest, ByVal oNM As com.prideren.omne.om.OMNM, ByVal oContext As Object)
            Try
                Dim iRpCount As Integer, iMaxRpCount As Integer
                Dim strRemarks As String = "", strRowNo As String = ""
                Dim arrSplit() As String

                iRpCount = oRq.OMgetRpCount()
                iMaxRpCount = oRq.OMgetMaxRpCount()

                If iRpCount > 0 Then
                    resp_count += 1
                    Dim orespMsg As com.prideren.omne.om.OMNM
                    Dim omnmMsg As com.prideren.omne.om.OMNM
                    orespMsg = oRq.OMgetRp(0).OMgetRpCodeMsg

                    If orespMsg.OMgetFieldCount(32766) > 0 Then

                        If orespMsg.OMgetDataString(32766, 0) = "" Then
                            Dim omnmList As IList = oRq.OMgetRp(0).OMgetRpMsgs()
                            omnmMsg = CType(omnmList(0), com.prideren.omne.om.OMNM)
                            If omnmMsg.OMgetFieldCount(32760) > 0 Then
                                ' 'NOT_OK' in field 54290 lists the first 20008 value and the
                                ' 32760 text joined by a space. 'OK' and any other value leave the
                                ' list and counters alone.
                                If omnmMsg.OMgetDataString(54290, 0) = "NOT_OK" Then
                                    strRemarks = omnmMsg.OMgetDataString(20008, 0) & " " & omnmMsg.OMgetDataString(32760, 0)
                                    theFileUploadForm.lstUpdationFailure.Items.Add(strRemarks)
                                    delete_lien_failure_count += 1
                                ElseIf omnmMsg.OMgetDataString(54290, 0) = "OK" Then
                                End If
                            End If
                        Else
                            arrSplit = Split(orespMsg.OMgetDataString(32760, 0), ",")
                            Dim irem As Integer = 0
                            For irem = 0 To orespMsg.OMgetFieldCount(32766) - 1
                                strRemarks = strRemarks & orespMsg.OMgetDataString(32766, irem) & " | "
                            Next irem
                            ' Only the exact remark '12345 | nest fund transaction is down | ' is
                            ' logged and counted as a failure. Every non-empty remark is still
                            ' listed.
                            If strRemarks = "12345 | nest fund transaction is down | " Then
                                WriteLog("nest fund transaction is down", "")
                                delete_lien_failure_count += 1
                            End If
                            theFileUploadForm.lstUpdationFailure.Items.Add(strRemarks)
                        End If
                    End If


                    ' Completion calls UpdateLog and sets boolDone. delete_lien_failure_count is
                    ' not summarised here.
                    If om_count = resp_count Then
                        UpdateLog(resp_count)
                        boolDone = True
                    End If
                End If

            Catch em As com.prideren.omne.om.OMException

            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Lists failures with the user identifier appended. Progress is shown for every response, and
    ''' completion also calls WritetoFullLog.
    ''' </summary>
    Class CRqCb_Response_count_dealer
        Inherits com.prideren.omne.ose.RqCb
        Public Overrides Sub notify(ByVal oRq As com.prideren.omne.om.OMRequest, ByVal oNM As com.prideren.omne.om.OMNM, ByVal oContext As Object)
            Try
                Dim iRpCount, iMaxRpCount As Integer
                Dim strRemarks As String = "", strRowNo As String = ""
                Dim arrSplit() As String

                iRpCount = oRq.OMgetRpCount()
                iMaxRpCount = oRq.OMgetMaxRpCount()

                If iRpCount > 0 Then
                    Dim orespMsg As com.prideren.omne.om.OMNM
                    orespMsg = oRq.OMgetRp(iRpCount - 1).OMgetRpCodeMsg
                    resp_count = resp_count + 1
                    ' The progress text is updated before parsing, for every response that has a
                    ' reply.
                    theMDIform.txt_om_response.Text = "Upload Count = " & resp_count
                    If orespMsg.OMgetFieldCount(32766) > 0 Then
                        strRemarks = ""
                        Dim irem = 0
                        For irem = 0 To orespMsg.OMgetFieldCount(32766) - 1
                            strRemarks = strRemarks & orespMsg.OMgetDataString(32766, irem) & " | "
                        Next irem
                        ' A 1410 remark gets the first part of a three-part 32760 value appended.
                        ' For example, 'U1,4,10' gives '1410 | User Does Not Exist | U1'.
                        If strRemarks = "1410 | User Does Not Exist | " Then
                            strRemarks = "1410 | User Does Not Exist | "
                            If orespMsg.OMgetFieldCount(32760) > 0 Then
                                arrSplit = Split(orespMsg.OMgetDataString(32760, 0), ",")
                                If UBound(arrSplit) = 2 Then
                                    strRemarks = strRemarks & arrSplit(0)
                                End If
                            End If
                        End If
                        ' Trim(' | ') is '|', which is the no-error case. Failures get the first
                        ' 31003 value appended directly after the remark, with no separator.
                        If Trim(strRemarks) <> "|" Then
                            If orespMsg.OMgetFieldCount(31003) > 0 Then
                                strRemarks = strRemarks & orespMsg.OMgetDataString(31003, 0)
                            End If
                            theFileUploadForm.lstUpdationFailure.Items.Add(strRemarks)
                        End If
                    End If

                    ' When resp_count equals om_count, UpdateLog runs, WritetoFullLog receives
                    ' 'Upload', and boolDone is set.
                    If om_count = resp_count Then
                        UpdateLog(resp_count)
                        WritetoFullLog("Upload")
                        boolDone = True
                    End If
                End If
            Catch em As com.prideren.omne.om.OMException
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Same as the dealer handler, except that the 31003 and 54001 values are both appended when
    ''' both exist, in that order.
    ''' </summary>
    Class CRqCb_Response_count_positon
        Inherits com.prideren.omne.ose.RqCb
        Public Overrides Sub notify(ByVal oRq As com.prideren.omne.om.OMRequest, ByVal oNM As com.prideren.omne.om.OMNM, ByVal oContext As Object)
            Try
                Dim iRpCount, iMaxRpCount As Integer
                Dim strRemarks As String = "", strRowNo As String = ""
                Dim arrSplit() As String

                iRpCount = oRq.OMgetRpCount()
                iMaxRpCount = oRq.OMgetMaxRpCount()

                If iRpCount > 0 Then
                    Dim orespMsg As com.prideren.omne.om.OMNM
                    orespMsg = oRq.OMgetRp(iRpCount - 1).OMgetRpCodeMsg
                    resp_count = resp_count + 1
                    theMDIform.txt_om_response.Text = "Upload Count = " & resp_count
                    If orespMsg.OMgetFieldCount(32766) > 0 Then
                        strRemarks = ""
                        Dim irem = 0
                        For irem = 0 To orespMsg.OMgetFieldCount(32766) - 1
                            strRemarks = strRemarks & orespMsg.OMgetDataString(32766, irem) & " | "
                        Next irem
                        If strRemarks = "1410 | User Does Not Exist | " Then
                            strRemarks = "1410 | User Does Not Exist | "
                            If orespMsg.OMgetFieldCount(32760) > 0 Then
                                arrSplit = Split(orespMsg.OMgetDataString(32760, 0), ",")
                                If UBound(arrSplit) = 2 Then
                                    strRemarks = strRemarks & arrSplit(0)
                                End If
                            End If
                        End If
                        If Trim(strRemarks) <> "|" Then
                            If orespMsg.OMgetFieldCount(31003) > 0 Then
                                strRemarks = strRemarks & orespMsg.OMgetDataString(31003, 0)
                            End If
                            ' This check does not depend on the 31003 check above, so a remark can
                            ' end with both identifiers run together with no separator.
                            If orespMsg.OMgetFieldCount(54001) > 0 Then
                                strRemarks = strRemarks & orespMsg.OMgetDataString(54001, 0)
                            End If
                            theFileUploadForm.lstUpdationFailure.Items.Add(strRemarks)
                        End If
                    End If

                    If om_count = resp_count Then
                        UpdateLog(resp_count)
                        WritetoFullLog("Upload")
                        boolDone = True
                    End If
                End If
            Catch em As com.prideren.omne.om.OMException

            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Same as the dealer handler, except that the 31003 value is appended after ' , '.
    ''' </summary>
    Class CRqCb_Response_count_inv
        Inherits com.prideren.omne.ose.RqCb
        Public Overrides Sub notify(ByVal oRq As com.prideren.omne.om.OMRequest, ByVal oNM As com.prideren.omne.om.OMNM, ByVal oContext As Object)
            Try
                Dim iRpCount, iMaxRpCount As Integer
                Dim strRemarks As String = "", strRowNo As String = ""
                Dim arrSplit() As String

                iRpCount = oRq.OMgetRpCount()
                iMaxRpCount = oRq.OMgetMaxRpCount()

                If iRpCount > 0 Then
                    Dim orespMsg As com.prideren.omne.om.OMNM
                    orespMsg = oRq.OMgetRp(iRpCount - 1).OMgetRpCodeMsg
                    resp_count = resp_count + 1
                    theMDIform.txt_om_response.Text = "Upload Count = " & resp_count
                    If orespMsg.OMgetFieldCount(32766) > 0 Then
                        strRemarks = ""
                        Dim irem = 0
                        For irem = 0 To orespMsg.OMgetFieldCount(32766) - 1
                            strRemarks = strRemarks & orespMsg.OMgetDataString(32766, irem) & " | "
                        Next irem
                        If strRemarks = "1410 | User Does Not Exist | " Then
                            strRemarks = "1410 | User Does Not Exist | "
                            If orespMsg.OMgetFieldCount(32760) > 0 Then
                                arrSplit = Split(orespMsg.OMgetDataString(32760, 0), ",")
                                If UBound(arrSplit) = 2 Then
                                    strRemarks = strRemarks & arrSplit(0)
                                End If
                            End If
                        End If
                        If Trim(strRemarks) <> "|" Then
                            If orespMsg.OMgetFieldCount(31003) > 0 Then
                                ' For example, '5 | Rejected | ' with user 'U1' becomes '5 |
                                ' Rejected |  , U1'.
                                strRemarks = strRemarks & " , " & orespMsg.OMgetDataString(31003, 0)
                            End If
                            theFileUploadForm.lstUpdationFailure.Items.Add(strRemarks)
                        End If
                    End If

                    If om_count = resp_count Then
                        UpdateLog(resp_count)
                        WritetoFullLog("Upload")
                        boolDone = True
                    End If
                End If
            Catch em As com.prideren.omne.om.OMException
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Finishes on the first response that has a reply, without comparing against om_count.
    ''' </summary>
    Class CRqCb_Response_count_OnlyOne
        Inherits com.prideren.omne.ose.RqCb
        Public Overrides Sub notify(ByVal oRq As com.prideren.omne.om.OMRequest, ByVal oNM As com.prideren.omne.om.OMNM, ByVal oContext As Object)
            Dim iRpCount As Integer, iMaxRpCount As Integer
            Dim strRemarks As String = "", strRowNo As String = ""
            Dim arrSplit() As String
            Try

                iRpCount = oRq.OMgetRpCount()
                iMaxRpCount = oRq.OMgetMaxRpCount()

                If iRpCount > 0 Then
                    Dim orespMsg As com.prideren.omne.om.OMNM
                    orespMsg = oRq.OMgetRp(iRpCount - 1).OMgetRpCodeMsg

                    ' resp_count is raised and passed to UpdateLog straight away, so any later
                    ' response to a request using this handler repeats the completion steps.
                    resp_count = resp_count + 1
                    UpdateLog(resp_count)
                    WritetoFullLog("Upload")
                    boolDone = True
                End If

            Catch em As com.prideren.omne.om.OMException

            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Counts replies and writes its own summary at completion instead of calling UpdateLog.
    ''' </summary>
    Class CRqCb_Response_count_NSDLCDSL
        Inherits com.prideren.omne.ose.RqCb
        Public Overrides Sub notify(ByVal oRq As com.prideren.omne.om.OMRequest, ByVal oNM As com.prideren.omne.om.OMNM, ByVal oContext As Object)
            Dim iRpCount As Integer, iMaxRpCount As Integer
            Dim strRemarks As String = "", strRowNo As String = ""
            Dim arrSplit() As String


            Try


                iRpCount = oRq.OMgetRpCount()
                iMaxRpCount = oRq.OMgetMaxRpCount()

                If iRpCount > 0 Then
                    Dim orespMsg As com.prideren.omne.om.OMNM
                    orespMsg = oRq.OMgetRp(iRpCount - 1).OMgetRpCodeMsg
                    resp_count = resp_count + 1

                    ' At om_count the same message, for example 'File Uploaded. : 120 Records
                    ' Uploaded.', goes to WriteLog with the status 'Sucess' and to WritetoFullLog,
                    ' and boolDone is set.
                    If om_count = resp_count Then
                        WriteLog("File Uploaded. : " & resp_count & " Records Uploaded.", "Sucess")
                        WritetoFullLog("File Uploaded. : " & resp_count & " Records Uploaded.")
                        boolDone = True
                    End If

                End If

            Catch em As com.prideren.omne.om.OMException

            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Loads the category list from the first message of the first reply into ArrCategory and
    ''' signals boolCategoryName when done.
    ''' </summary>
    Class CRqCbGetCategoryName
        Inherits com.prideren.omne.ose.RqCb
        Public Overrides Sub notify(ByVal oRq As com.prideren.omne.om.OMRequest, ByVal oNM As com.prideren.omne.om.OMNM, ByVal oContext As Object)

            Try

                Dim iRpCount, iMaxRpCount As Integer
                iRpCount = oRq.OMgetRpCount()
                iMaxRpCount = oRq.OMgetMaxRpCount()
                Console.Out.WriteLine("Total Responses: " + iRpCount.ToString().Trim())

                If iRpCount > 0 Then
                    Dim omnmList As IList = oRq.OMgetRp(0).OMgetRpMsgs()
                    ' An empty message list is logged and boolCategoryName is still set before the
                    ' sub returns, so any reader of the flag is released. ArrCategory is left
                    ' unchanged in that case.
                    If omnmList.Count = 0 Then
                        WriteLog("Failed to fetch Category. Check if RMS is DOWN", "")
                        boolCategoryName = True
                        Exit Sub
                    End If
                    Dim omnmMsg As com.prideren.omne.om.OMNM
                    omnmMsg = CType(omnmList(0), com.prideren.omne.om.OMNM)
                    Dim irow As Integer
                    ' Every value of field 13034 in the first message is appended and the list is
                    ' then sorted. ArrCategory is not cleared here, so a second call adds to the
                    ' earlier contents.
                    For irow = 0 To omnmMsg.OMgetFieldCount(13034) - 1
                        ArrCategory.Add(omnmMsg.OMgetDataString(13034, irow))
                    Next irow
                    WriteLog("NO. of CategoryName retrieved : " & omnmMsg.OMgetFieldCount(13034), "")
                    ArrCategory.Sort()
                End If
                boolCategoryName = True
            Catch em As com.prideren.omne.om.OMException
                ' An OMException is shown in a message box. On that path boolCategoryName is not
                ' set.
                MsgBox(em.Message, MsgBoxStyle.OkOnly, "Nest_File_Uploader")
            End Try

        End Sub
    End Class

    ''' <summary>
    ''' Loads user identifiers from field 31003 of the first message into ArrFUUser, sorts them, and
    ''' sets boolAllUsers.
    ''' </summary>
    Class CRqCbGetAllUsers
        Inherits com.prideren.omne.ose.RqCb

        Public Overrides Sub notify(ByVal oRq As com.prideren.omne.om.OMRequest, ByVal oNM As com.prideren.omne.om.OMNM, ByVal oContext As Object)
            Try
                Dim iRpCount, iMaxRpCount As Integer
                Dim strRemarks As String = "", strRowNo As String = ""
                iRpCount = oRq.OMgetRpCount()
                iMaxRpCount = oRq.OMgetMaxRpCount()
                Console.Out.WriteLine("Total Responses: " + iRpCount.ToString().Trim())

                If iRpCount > 0 Then
                    Dim omnmList As IList = oRq.OMgetRp(0).OMgetRpMsgs()
                    ' An empty message list is logged, and the flag is still set, as for the
                    ' categories.
                    If omnmList.Count = 0 Then
                        WriteLog("Failed to fetch FU users. Check if RMS is DOWN", "")
                        boolAllUsers = True
                        Exit Sub
                    End If
                    Dim omnmMsg As com.prideren.omne.om.OMNM
                    omnmMsg = CType(omnmList(0), com.prideren.omne.om.OMNM)
                    Dim irow As Integer
                    ' Values are appended in field order and sorted afterwards. Earlier contents
                    ' of ArrFUUser stay because the list is not cleared first.
                    For irow = 0 To omnmMsg.OMgetFieldCount(31003) - 1
                        ArrFUUser.Add(omnmMsg.OMgetDataString(31003, irow))
                    Next irow
                    WriteLog("NO. of FU users retrieved : " & omnmMsg.OMgetFieldCount(31003), "")
                    ArrFUUser.Sort()
                End If
                boolAllUsers = True
            Catch em As com.prideren.omne.om.OMException
                ' An OMException shows a message box and leaves boolAllUsers unset, unlike the
                ' empty-list path above.
                MsgBox(em.Message, MsgBoxStyle.OkOnly, "Nest_File_Uploader")
            End Try
        End Sub


    End Class

    ''' <summary>
    ''' Writes a per-day CSV report that pairs each user with every upload option enabled in that
    ''' user's role flags, then sets boolAllUsersDetail.
    ''' </summary>
    Class CRqCbGetAllUsersReport
        Inherits com.prideren.omne.ose.RqCb

        Public Overrides Sub notify(ByVal oRq As com.prideren.omne.om.OMRequest, ByVal oNM As com.prideren.omne.om.OMNM, ByVal oContext As Object)
            Dim iRpCount, iMaxRpCount As Integer
            Dim strUserId As String = "", strRoleId As String = ""
            Dim strparentPath As String

            Try
                iRpCount = oRq.OMgetRpCount()
                iMaxRpCount = oRq.OMgetMaxRpCount()
                Console.Out.WriteLine("Total Responses: " + iRpCount.ToString().Trim())
                ' LOG_ERRORS_PATH from the application settings chooses the parent folder. When
                ' the setting is missing or empty, it compares equal to "" and sAppPath is used as
                ' is. Otherwise a backslash is added after the setting.
                If System.Configuration.ConfigurationSettings.AppSettings("LOG_ERRORS_PATH") = "" Then
                    strparentPath = sAppPath
                Else
                    strparentPath = System.Configuration.ConfigurationSettings.AppSettings("LOG_ERRORS_PATH") & "\"
                End If
                Dim strFileName As String
                ' The report name carries the day, the month and a two-digit year, so each day has
                ' one file. An existing file for the same day is deleted first, and the report is
                ' rebuilt from scratch.
                strFileName = strparentPath & "Log\uploader_users_role_" & twoDigit(Date.Now.Day) & "-" & twoDigit(Date.Now.Month) & "-" & Mid(Date.Now.Year, 3) & ".csv"

                If File.Exists(strFileName) Then
                    File.Delete(strFileName)
                End If

                ' The Log folder is created if it is missing, before write_userreports receives
                ' the header row 'UserId,Upload Option'.
                If Not Directory.Exists(strparentPath & "Log") Then
                    Directory.CreateDirectory(strparentPath & "Log")
                End If
                write_userreports("UserId,Upload Option")
                If iRpCount > 0 Then
                    Dim omnmList As IList = oRq.OMgetRp(0).OMgetRpMsgs()
                    ' The header has already been written at this point, so an empty message list
                    ' leaves a report containing only the header and sets the flag.
                    If omnmList.Count = 0 Then
                        WriteLog("Failed to fetch FU users. Check if RMS is DOWN", "")
                        boolAllUsersDetail = True
                        Exit Sub
                    End If
                    Dim omnmMsg As com.prideren.omne.om.OMNM
                    omnmMsg = CType(omnmList(0), com.prideren.omne.om.OMNM)
                    Dim irow As Integer
                    For irow = 0 To omnmMsg.OMgetFieldCount(31003) - 1
                        strUserId = omnmMsg.OMgetDataString(31003, irow)
                        ' Field 63265 at the same index as the user supplies the role text. When
                        ' it contains '|', the part after the first '|' is used; otherwise the
                        ' whole text is used.
                        strRoleId = omnmMsg.OMgetDataString(63265, irow)
                        Dim strarrSplit() As String
                        strarrSplit = Split(strRoleId, "|")
                        If UBound(strarrSplit) > 0 Then
                            strRoleId = strarrSplit(1)
                        Else
                            strRoleId = strarrSplit(0)
                        End If
                        If Len(strRoleId) > 0 Then
                            Dim icount As Integer
                            ' Each character position is one flag. A '1' at position n writes a
                            ' row with UploaderOptionList(n - 1). For example, role 'A|0110' keeps
                            ' '0110' and writes rows for list entries 1 and 2.
                            For icount = 1 To Len(strRoleId)
                                If Mid(strRoleId, icount, 1) = 1 Then
                                    write_userreports(strUserId & "," & UploaderOptionList(icount - 1))
                                End If
                            Next
                        End If

                    Next irow
                    ' The saved path is logged only when the message list was non-empty.
                    WriteLog("The file is saved in following path " & strFileName, "")
                End If
                boolAllUsersDetail = True
            Catch em As com.prideren.omne.om.OMException
                MsgBox(em.Message, MsgBoxStyle.OkOnly, "Nest_File_Uploader")
            End Try
        End Sub


    End Class

    ''' <summary>
    ''' Uses the same remark, table and row-key logic as CRqCb. It updates only lst_om_response, not
    ''' txt_om_response, calls WritetoFullLog on completion, and does not call removeRq.
    ''' </summary>
    Class CRqCbAddModClnt
        Inherits com.prideren.omne.ose.RqCb

        Public Overrides Sub notify(ByVal oRq As com.prideren.omne.om.OMRequest, ByVal oNM As com.prideren.omne.om.OMNM, ByVal oContext As Object)
            Try
                Dim iRpCount, iMaxRpCount As Integer
                Dim strRemarks As String = "", strRowNo As String = ""
                Dim arrSplit() As String
                Dim theRow As DataRow

                iRpCount = oRq.OMgetRpCount()
                iMaxRpCount = oRq.OMgetMaxRpCount()

                If iRpCount > 0 Then
                    Dim orespMsg As com.prideren.omne.om.OMNM
                    orespMsg = oRq.OMgetRp(0).OMgetRpCodeMsg

                    If orespMsg.OMgetFieldCount(32766) > 0 Then

                        Dim strError As String = ""
                        Dim irem = 0
                        For irem = 0 To orespMsg.OMgetFieldCount(32766) - 1
                            strError = strError & orespMsg.OMgetDataString(32766, irem) & " | "
                        Next irem

                        If orespMsg.OMgetFieldCount(20008) > 0 Then strError = strError & orespMsg.OMgetDataString(20008, 0)
                        If strError = "1304 | User database rejected request | " Then
                            strError = "1304 | User ID or Broker ID is invalid | "
                            If orespMsg.OMgetFieldCount(32760) > 0 Then strError = strError & orespMsg.OMgetDataString(32760, 0)
                        ElseIf strError = "1410 | User Does Not Exist | " Then
                            strError = "1410 | User Does Not Exist | "
                            If orespMsg.OMgetFieldCount(32760) > 0 Then
                                arrSplit = Split(orespMsg.OMgetDataString(32760, 0), ",")
                                If UBound(arrSplit) = 2 Then
                                    strError = strError & arrSplit(0)
                                End If
                            End If
                        End If

                        ' Failures get the first 54001 value, or failing that the first 31003
                        ' value, appended. They then go to ErrorTable in auto mode or to the form
                        ' list otherwise.
                        If strError <> " | " Then
                            If orespMsg.OMgetFieldCount(54001) > 0 Then
                                strError = strError & orespMsg.OMgetDataString(54001, 0)
                            ElseIf orespMsg.OMgetFieldCount(31003) > 0 Then
                                strError = strError & orespMsg.OMgetDataString(31003, 0)
                            End If
                            If boolAuto Then
                                iinvestorFlow = 1
                                theRow = ErrorTable.NewRow()
                                theRow("ErrorRows") = strError
                                ErrorTable.Rows.Add(theRow)
                            Else
                                theFileUploadForm.lstUpdationFailure.Items.Add(strError)
                            End If
                        Else
                            If boolAuto Then
                                theRow = ErrorTable.NewRow()
                                If orespMsg.OMgetFieldCount(54001) > 0 Then
                                    strError = "0 | Client Successfully Uploaded | " & orespMsg.OMgetDataString(54001, 0)
                                ElseIf orespMsg.OMgetFieldCount(31003) > 0 Then
                                    strError = "0 |  User Successfully Uploaded | " & orespMsg.OMgetDataString(31003, 0)
                                End If
                                theRow("ErrorRows") = strError
                                ErrorTable.Rows.Add(theRow)
                            End If
                        End If

                        If orespMsg.OMgetFieldCount(32760) > 0 Then
                            arrSplit = Split(orespMsg.OMgetDataString(32760, 0), ",")
                            If UBound(arrSplit) = 2 Then
                                strRowNo = arrSplit(1) & "," & arrSplit(2)
                                ' The response list on the form shows only the newest row seen.
                                ' iPrevRow is shared with the other row-tracking handlers.
                                If (arrSplit(1) + 1) >= iPrevRow Then
                                    theMDIform.lst_om_response.Items.Clear()
                                    theMDIform.lst_om_response.Items.Add(arrSplit(0) & ", Row no. : " & (arrSplit(1) + 1))
                                End If
                                iPrevRow = arrSplit(1) + 1
                            Else
                                strRowNo = orespMsg.OMgetDataString(32760, 0)
                                If (arrSplit(0) + 1) >= iPrevRow Then
                                    theMDIform.lst_om_response.Items.Clear()
                                    theMDIform.lst_om_response.Items.Add("Row no. : " & (arrSplit(0) + 1))
                                End If
                                iPrevRow = arrSplit(0) + 1
                            End If

                            If ArrOMResponseCount.Count = 0 Then
                                ArrOMResponseCount.Add(strRowNo)
                            End If
                            If ArrOMResponseCount.IndexOf(strRowNo) < 0 Then
                                ArrOMResponseCount.Add(strRowNo)
                            End If

                            ' Completion is reached when the number of distinct keys equals the
                            ' text after the key's first comma, so '4,10' needs ten distinct keys.
                            ' UpdateLog receives the key, and boolDone is not set.
                            If ArrOMResponseCount.Count = Mid(strRowNo, InStr(strRowNo, ",") + 1, Len(strRowNo)) Then
                                UpdateLog(strRowNo)
                                WritetoFullLog("Upload")
                            End If
                        End If
                    End If
                    ' lloopcount goes up in auto mode for every response that has a reply.
                    If boolAuto Then
                        lloopcount = lloopcount + 1
                    End If
                    orespMsg = Nothing
                End If
                oRq = Nothing
                oNM = Nothing
                oContext = Nothing
                theRow = Nothing
            Catch em As com.prideren.omne.om.OMException
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Uses the same remark and row-key logic as CRqCbAddModClnt, but completion is decided by the
    ''' key's own numbers rather than by how many keys have arrived.
    ''' </summary>
    Class CRqCbBlock
        Inherits com.prideren.omne.ose.RqCb
        Public Overrides Sub notify(ByVal oRq As com.prideren.omne.om.OMRequest, ByVal oNM As com.prideren.omne.om.OMNM, ByVal oContext As Object)
            Try
                Dim iRpCount, iMaxRpCount As Integer
                Dim strRemarks As String = "", strRowNo As String = ""
                Dim arrSplit() As String
                Dim theRow As DataRow

                iRpCount = oRq.OMgetRpCount()
                iMaxRpCount = oRq.OMgetMaxRpCount()

                If iRpCount > 0 Then
                    Dim orespMsg As com.prideren.omne.om.OMNM
                    orespMsg = oRq.OMgetRp(0).OMgetRpCodeMsg

                    If orespMsg.OMgetFieldCount(32766) > 0 Then

                        Dim strError As String = ""
                        Dim irem = 0
                        For irem = 0 To orespMsg.OMgetFieldCount(32766) - 1
                            strError = strError & orespMsg.OMgetDataString(32766, irem) & " | "
                        Next irem

                        If orespMsg.OMgetFieldCount(20008) > 0 Then strError = strError & orespMsg.OMgetDataString(20008, 0)
                        If strError = "1304 | User database rejected request | " Then
                            strError = "1304 | User ID or Broker ID is invalid | "
                            If orespMsg.OMgetFieldCount(32760) > 0 Then strError = strError & orespMsg.OMgetDataString(32760, 0)
                        ElseIf strError = "1410 | User Does Not Exist | " Then
                            strError = "1410 | User Does Not Exist | "
                            If orespMsg.OMgetFieldCount(32760) > 0 Then
                                arrSplit = Split(orespMsg.OMgetDataString(32760, 0), ",")
                                If UBound(arrSplit) = 2 Then
                                    strError = strError & arrSplit(0)
                                End If
                            End If
                        End If

                        If strError <> " | " Then
                            If orespMsg.OMgetFieldCount(54001) > 0 Then
                                strError = strError & orespMsg.OMgetDataString(54001, 0)
                            ElseIf orespMsg.OMgetFieldCount(31003) > 0 Then
                                strError = strError & orespMsg.OMgetDataString(31003, 0)
                            End If
                            If boolAuto Then
                                iinvestorFlow = 1
                                theRow = ErrorTable.NewRow()
                                theRow("ErrorRows") = strError
                                ErrorTable.Rows.Add(theRow)
                            Else
                                theFileUploadForm.lstUpdationFailure.Items.Add(strError)
                            End If
                        Else
                            If boolAuto Then
                                theRow = ErrorTable.NewRow()
                                If orespMsg.OMgetFieldCount(54001) > 0 Then
                                    strError = "0 | Client Successfully Uploaded | " & orespMsg.OMgetDataString(54001, 0)
                                ElseIf orespMsg.OMgetFieldCount(31003) > 0 Then
                                    strError = "0 |  User Successfully Uploaded | " & orespMsg.OMgetDataString(31003, 0)
                                End If
                                theRow("ErrorRows") = strError
                                ErrorTable.Rows.Add(theRow)
                            End If
                        End If

                        If orespMsg.OMgetFieldCount(32760) > 0 Then
                            arrSplit = Split(orespMsg.OMgetDataString(32760, 0), ",")
                            If UBound(arrSplit) = 2 Then
                                strRowNo = arrSplit(1) & "," & arrSplit(2)
                                If (arrSplit(1) + 1) >= iPrevRow Then
                                    theMDIform.lst_om_response.Items.Clear()
                                    theMDIform.lst_om_response.Items.Add(arrSplit(0) & ", Row no. : " & (arrSplit(1) + 1))
                                End If
                                iPrevRow = arrSplit(1) + 1
                            Else
                                strRowNo = orespMsg.OMgetDataString(32760, 0)
                                If (arrSplit(0) + 1) >= iPrevRow Then
                                    theMDIform.lst_om_response.Items.Clear()
                                    theMDIform.lst_om_response.Items.Add("Row no. : " & (arrSplit(0) + 1))
                                End If
                                iPrevRow = arrSplit(0) + 1
                            End If


                            If ArrOMResponseCount.Count = 0 Then
                                ArrOMResponseCount.Add(strRowNo)
                            End If
                            If ArrOMResponseCount.IndexOf(strRowNo) < 0 Then
                                ArrOMResponseCount.Add(strRowNo)
                            End If

                            ' The text before the comma, plus one, must equal the text after it.
                            ' So '9,10' finishes and '8,10' does not, however many keys
                            ' ArrOMResponseCount holds. UpdateLog then receives the key, and
                            ' WritetoFullLog receives 'Upload'.
                            If Mid(strRowNo, 1, InStr(strRowNo, ",") - 1) + 1 = Mid(strRowNo, InStr(strRowNo, ",") + 1, Len(strRowNo)) Then
                                UpdateLog(strRowNo)
                                WritetoFullLog("Upload")
                            End If
                        End If
                    End If
                    If boolAuto Then
                        lloopcount = lloopcount + 1
                    End If
                    orespMsg = Nothing
                End If
                oRq = Nothing
                oNM = Nothing
                oContext = Nothing
                theRow = Nothing
            Catch em As com.prideren.omne.om.OMException
            End Try
        End Sub
    End Class


    ''' <summary>
    ''' Reads the reply counts and returns without changing any shared state.
    ''' </summary>
    Class CRqCbDontStore
        Inherits com.prideren.omne.ose.RqCb
        Public Overrides Sub notify(ByVal oRq As com.prideren.omne.om.OMRequest, ByVal oNM As com.prideren.omne.om.OMNM, ByVal oContext As Object)
            Dim iRpCount As Integer = oRq.OMgetRpCount()
            Dim iMaxRpCount As Integer = oRq.OMgetMaxRpCount()
            Try
                If iRpCount > 0 Then

                End If

            Catch em As com.prideren.omne.om.OMException

            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Counter for the resp_count and om_count pair that ignores message contents and marshals its
    ''' progress text through Invoke.
    ''' </summary>
    Class CRqCbDontStoreRMS
        Inherits com.prideren.omne.ose.RqCb
        Public Overrides Sub notify(ByVal oRq As com.prideren.omne.om.OMRequest, ByVal oNM As com.prideren.omne.om.OMNM, ByVal oContext As Object)
            Dim iRpCount As Integer = oRq.OMgetRpCount()
            Dim iMaxRpCount As Integer = oRq.OMgetMaxRpCount()
            Try
                If iRpCount > 0 Then
                    resp_count += 1
                    ' Invoke blocks until ResponseCount has run on the form's thread with text
                    ' such as 'Upload Count = 7'.
                    theMDIform.Invoke(New MDIForm.ResponsecountDelegate(AddressOf theMDIform.ResponseCount), "Upload Count = " + resp_count.ToString())

                    ' Any response can complete the run, because no field is required. removeRq is
                    ' not called here.
                    If om_count = resp_count Then
                        UpdateLog(resp_count)
                        boolDone = True
                    End If

                End If

            Catch em As com.prideren.omne.om.OMException

            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Upload callback for investor rows. It records the outcome of this response in iFlag and
    ''' iinvestorFlow and tracks distinct keys in InvestorClientTable. It finishes according to the
    ''' type prefix carried in field 32760.
    ''' </summary>
    Class CRqCbAuto
        Inherits com.prideren.omne.ose.RqCb
        Public Overrides Sub notify(ByVal oRq As com.prideren.omne.om.OMRequest, ByVal oNM As com.prideren.omne.om.OMNM, ByVal oContext As Object)
            Try

                Dim iRpCount, iMaxRpCount As Integer
                Dim theRows() As DataRow
                Dim theRow As DataRow
                Dim strRowNo As String = "", strInvestorClientType As String = ""
                iRpCount = oRq.OMgetRpCount()
                iMaxRpCount = oRq.OMgetMaxRpCount()
                Console.Out.WriteLine("Total Responses: " + iRpCount.ToString().Trim())
                ' iFlag holds this response's outcome: 2 for a failure, 1 for a success, and 0
                ' when field 32766 is absent. It gates the InvestorDealer completion below.
                Dim iFlag As Integer = 0

                If iRpCount > 0 Then
                    Dim orespMsg As com.prideren.omne.om.OMNM
                    orespMsg = oRq.OMgetRp(0).OMgetRpCodeMsg

                    If orespMsg.OMgetFieldCount(32766) > 0 Then

                        Dim strError As String = ""
                        Dim irem = 0
                        For irem = 0 To orespMsg.OMgetFieldCount(32766) - 1
                            strError = strError & orespMsg.OMgetDataString(32766, irem) & " | "
                        Next irem
                        ' Unlike the other handlers, no 20008 text is appended here, so these
                        ' exact comparisons see only the joined 32766 entries.
                        If strError = "1304 | User database rejected request | " Then
                            strError = "1304 | User ID or Broker ID is invalid | "
                            If orespMsg.OMgetFieldCount(32760) > 0 Then strError = strError & orespMsg.OMgetDataString(32760, 0)
                        ElseIf strError = "1410 | User Does Not Exist | " Then
                            strError = "1410 | User Does Not Exist | "
                            If orespMsg.OMgetFieldCount(32760) > 0 Then
                                strError = strError
                            End If
                        End If

                        If strError <> " | " Then
                            If orespMsg.OMgetFieldCount(54001) > 0 Then
                                strError = strError & orespMsg.OMgetDataString(54001, 0)
                            ElseIf orespMsg.OMgetFieldCount(31003) > 0 Then
                                strError = strError & orespMsg.OMgetDataString(31003, 0)
                            End If
                            ' Failures set both iinvestorFlow and iFlag to 2, whereas most other
                            ' handlers use 1 for iinvestorFlow.
                            iinvestorFlow = 2
                            iFlag = 2
                            If boolAuto Then
                                theRow = ErrorTable.NewRow()
                                theRow("ErrorRows") = strError
                                ErrorTable.Rows.Add(theRow)
                            Else
                                theFileUploadForm.lstUpdationFailure.Items.Add(strError)
                                ' In manual mode the 32760 value is also split here when it is
                                ' longer than ten characters. The split below repeats the same
                                ' work whenever the field exists, so its result is the one used.
                                strRowNo = orespMsg.OMgetDataString(32760, 0)
                                If Len(strRowNo) > 10 Then
                                    strInvestorClientType = Mid(strRowNo, 1, InStr(strRowNo, ",") - 1)
                                    strRowNo = Mid(strRowNo, InStr(strRowNo, ",") + 1, Len(strRowNo))
                                End If

                            End If


                        Else
                            If boolAuto Then
                                theRow = ErrorTable.NewRow()
                                If orespMsg.OMgetFieldCount(54001) > 0 Then
                                    strError = "0 | Client Successfully Uploaded | " & orespMsg.OMgetDataString(54001, 0)
                                ElseIf orespMsg.OMgetFieldCount(31003) > 0 Then
                                    strError = "0 |  User Successfully Uploaded | " & orespMsg.OMgetDataString(31003, 0)
                                End If
                                ' After a success, a row is added only when a 54001 or 31003 value
                                ' replaced the ' | ' text. With neither field present, no success
                                ' row is written.
                                If strError <> " | " Then
                                    theRow("ErrorRows") = strError
                                    ErrorTable.Rows.Add(theRow)
                                End If
                                ' Successes set iinvestorFlow and iFlag to 1 in both auto and
                                ' manual mode.
                                iinvestorFlow = 1
                                iFlag = 1
                            Else
                                iinvestorFlow = 1
                                iFlag = 1
                            End If
                        End If
                    End If
                    If orespMsg.OMgetFieldCount(32760) > 0 Then
                        ' The value is read as 'type,key'. The text before the first comma becomes
                        ' strInvestorClientType and the rest becomes the key. For example,
                        ' 'InvestorClient,3,5' gives type 'InvestorClient' and key '3,5'.
                        strRowNo = orespMsg.OMgetDataString(32760, 0)
                        strInvestorClientType = Mid(strRowNo, 1, InStr(strRowNo, ",") - 1)
                        strRowNo = Mid(strRowNo, InStr(strRowNo, ",") + 1, Len(strRowNo))
                        ' The key is looked up with single quotes doubled for the Select filter. A
                        ' row is added only when none matches, so InvestorClientTable holds one
                        ' row per distinct key.
                        theRows = InvestorClientTable.Select("InvestorClientCount='" & Replace(Trim(strRowNo), "'", "''") & "'")
                        If theRows.Length = 0 Then
                            theRow = InvestorClientTable.NewRow()
                            theRow("InvestorClientCount") = strRowNo
                            InvestorClientTable.Rows.Add(theRow)
                            InvestorClientTable.AcceptChanges()
                        End If
                        ' Completion compares the number of distinct keys with the text after the
                        ' key's comma, so for '3,5' it is the fifth distinct key. InvestorClient
                        ' completes on either outcome, while InvestorDealer completes only when
                        ' this last response failed (iFlag 2).
                        If InvestorClientTable.Rows.Count = Mid(strRowNo, InStr(strRowNo, ",") + 1, Len(strRowNo)) Then
                            If strInvestorClientType = "InvestorDealer" And iFlag = 2 Then
                                UpdateLog(strRowNo)
                                WritetoFullLog("Upload")
                            End If
                            If strInvestorClientType = "InvestorClient" Then
                                UpdateLog(strRowNo)
                                WritetoFullLog("Upload")
                            End If
                        End If
                    End If

                End If

            Catch em As com.prideren.omne.om.OMException
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Builds a remark that starts with values from the reply's first message, then applies the
    ''' usual failure and success recording. It finishes on the distinct-key count without showing
    ''' row progress.
    ''' </summary>
    Class CRqCbResponse
        Inherits com.prideren.omne.ose.RqCb
        Public Overrides Sub notify(ByVal oRq As com.prideren.omne.om.OMRequest, ByVal oNM As com.prideren.omne.om.OMNM, ByVal oContext As Object)
            Try
                Dim iRpCount, iMaxRpCount As Integer
                Dim theRow As DataRow
                Dim strRowNo As String = "", strRemarks As String = "", strRowNo_new As String = ""
                Dim arrSplit() As String
                Dim strclient As String = ""
                iRpCount = oRq.OMgetRpCount()
                iMaxRpCount = oRq.OMgetMaxRpCount()
                If iRpCount > 0 Then
                    Dim omnmList As IList = oRq.OMgetRp(0).OMgetRpMsgs()
                    Dim omnmMsg As com.prideren.omne.om.OMNM
                    ' Only the first message is read, because the loop body exits on its first
                    ' pass. strclient starts as the first 64053 and 20008 values joined by ' | ',
                    ' or stays empty when there are no messages.
                    If omnmList.Count > 0 Then
                        Dim cnt As Integer = omnmList.Count
                        Dim icnt As Integer = 0
                        Do While icnt <= cnt
                            omnmMsg = CType(omnmList(icnt), com.prideren.omne.om.OMNM)
                            strclient = omnmMsg.OMgetDataString(64053, 0) & " | " & omnmMsg.OMgetDataString(20008, 0)
                            Exit Do
                        Loop
                    End If
                    Dim orespMsg As com.prideren.omne.om.OMNM
                    orespMsg = oRq.OMgetRp(0).OMgetRpCodeMsg
                    ' The 32766 entries are appended after that prefix. The comparisons below
                    ' therefore apply to the combined text rather than to the entries alone.
                    If orespMsg.OMgetFieldCount(32766) > 0 Then
                        Dim irem = 0
                        For irem = 0 To orespMsg.OMgetFieldCount(32766) - 1
                            strclient = strclient & orespMsg.OMgetDataString(32766, irem) & " | "
                        Next irem

                        If strclient = "1304 | User database rejected request | " Then
                            strclient = "1304 | User ID or Broker ID is invalid | "
                            If orespMsg.OMgetFieldCount(32760) > 0 Then strclient = strclient & orespMsg.OMgetDataString(32760, 0)
                        ElseIf strclient = "1410 | User Does Not Exist | " Then
                            strclient = "1410 | User Does Not Exist | "
                            If orespMsg.OMgetFieldCount(32760) > 0 Then
                                arrSplit = Split(orespMsg.OMgetDataString(32760, 0), ",")
                                If UBound(arrSplit) = 2 Then
                                    strclient = strclient & arrSplit(0)
                                End If
                            End If
                        End If

                        ' Failures get the first 54001 value, or else the first 31003 value,
                        ' appended. They go to ErrorTable in auto mode or to the form list
                        ' otherwise.
                        If strclient <> " | " Then
                            If orespMsg.OMgetFieldCount(54001) > 0 Then
                                strclient = strclient & orespMsg.OMgetDataString(54001, 0)
                            ElseIf orespMsg.OMgetFieldCount(31003) > 0 Then
                                strclient = strclient & orespMsg.OMgetDataString(31003, 0)
                            End If
                            If boolAuto Then
                                iinvestorFlow = 1
                                theRow = ErrorTable.NewRow()
                                theRow("ErrorRows") = strclient
                                ErrorTable.Rows.Add(theRow)
                            Else
                                theFileUploadForm.lstUpdationFailure.Items.Add(strclient)
                            End If
                        Else
                            If boolAuto Then
                                theRow = ErrorTable.NewRow()
                                If orespMsg.OMgetFieldCount(54001) > 0 Then
                                    strclient = "0 | Client Successfully Uploaded | " & orespMsg.OMgetDataString(54001, 0)
                                ElseIf orespMsg.OMgetFieldCount(31003) > 0 Then
                                    strclient = "0 |  User Successfully Uploaded | " & orespMsg.OMgetDataString(31003, 0)
                                End If
                                theRow("ErrorRows") = strclient
                                ErrorTable.Rows.Add(theRow)
                            End If
                        End If

                        ' The row key is built as in CRqCb: with three parts it is the second and
                        ' third parts, otherwise the whole value. No form progress is updated
                        ' here.
                        If orespMsg.OMgetFieldCount(32760) > 0 Then
                            arrSplit = Split(orespMsg.OMgetDataString(32760, 0), ",")
                            If UBound(arrSplit) = 2 Then
                                strRowNo = arrSplit(1) & "," & arrSplit(2)
                            Else
                                strRowNo = orespMsg.OMgetDataString(32760, 0)
                            End If
                            If ArrOMResponseCount.Count = 0 Then
                                ArrOMResponseCount.Add(strRowNo)
                            End If
                            If ArrOMResponseCount.IndexOf(strRowNo) < 0 Then
                                ArrOMResponseCount.Add(strRowNo)
                            End If

                            ' Completion is reached when the number of distinct keys equals the
                            ' text after the key's first comma, for example ten keys for '4,10'.
                            ' UpdateLog and WritetoFullLog then run, and boolDone is not set.
                            If ArrOMResponseCount.Count = Mid(strRowNo, InStr(strRowNo, ",") + 1, Len(strRowNo)) Then
                                UpdateLog(strRowNo)
                                WritetoFullLog("Upload")

                            End If
                        End If
                    End If
                    If boolAuto Then
                        lloopcount = lloopcount + 1
                    End If
                    orespMsg = Nothing
                End If
                oRq = Nothing
                oNM = Nothing
                oContext = Nothing
                theRow = Nothing
            Catch em As com.prideren.omne.om.OMException
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Joins the first reply's 32766 entries into a local remark and changes no shared state. The
    ''' only visible effect is a message box when an OMException occurs.
    ''' </summary>
    Class CRqCbChkUserClient
        Inherits com.prideren.omne.ose.RqCb

        Public Overrides Sub notify(ByVal oRq As com.prideren.omne.om.OMRequest, ByVal oNM As com.prideren.omne.om.OMNM, ByVal oContext As Object)
            Try
                Dim iRpCount, iMaxRpCount As Integer
                Dim strRemarks As String = ""
                iRpCount = oRq.OMgetRpCount()
                iMaxRpCount = oRq.OMgetMaxRpCount()

                If iRpCount > 0 Then
                    Dim orespMsg As com.prideren.omne.om.OMNM
                    orespMsg = oRq.OMgetRp(0).OMgetRpCodeMsg
                    If orespMsg.OMgetFieldCount(32766) > 0 Then
                        Dim irem = 0
                        For irem = 0 To orespMsg.OMgetFieldCount(32766) - 1
                            strRemarks = strRemarks & orespMsg.OMgetDataString(32766, irem) & " | "
                        Next irem
                    End If
                End If

            Catch em As com.prideren.omne.om.OMException
                MsgBox(em.Message, MsgBoxStyle.OkOnly, "Nest_File_Uploader")
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Loads BSE scrip details from every message of the first reply into SCRIPmasTable and the two
    ''' ISIN tables. It then sets boolScripmas and boolISINScrip and rebuilds custDS before calling
    ''' nnfsecurity.
    ''' </summary>
    Class CRqCbGetBSEdetail
        Inherits com.prideren.omne.ose.RqCb
        Public Overrides Sub notify(ByVal oRq As com.prideren.omne.om.OMRequest, ByVal oNM As com.prideren.omne.om.OMNM, ByVal oContext As Object)
            Try
                Dim iRpCount, iMaxRpCount, irow As Integer, isinscrip As Integer = 0
                Dim theRow As DataRow

                iRpCount = oRq.OMgetRpCount()
                iMaxRpCount = oRq.OMgetMaxRpCount()
                irow = 0

                If iRpCount > 0 Then
                    Dim orespMsg As com.prideren.omne.om.OMNM
                    Dim bolerror As Boolean = False
                    orespMsg = oRq.OMgetRp(0).OMgetRpCodeMsg
                    ' An error is assumed only when field 32766 exists and its first entry is
                    ' non-empty. In that case all entries are logged with ' - ' separators, and no
                    ' table or flag is touched.
                    If orespMsg.OMgetFieldCount(32766) > 0 Then
                        If orespMsg.OMgetDataString(32766, 0) <> "" Then
                            bolerror = True

                            Dim strRemarks As String = ""
                            Dim irem = 0
                            For irem = 0 To orespMsg.OMgetFieldCount(32766) - 1
                                strRemarks = strRemarks & orespMsg.OMgetDataString(32766, irem) & " - "
                            Next irem
                            WriteLog("BSE Scrip Details Uploaded. : " & strRemarks, "")
                        Else
                            bolerror = False
                        End If
                    Else : bolerror = False
                    End If
                    If bolerror = False Then
                        Dim omnmList As IList = oRq.OMgetRp(0).OMgetRpMsgs()
                        ' Every reply message is examined, and only those whose first 10100 value
                        ' passes IsNumeric are processed further.
                        For irow = 0 To omnmList.Count - 1
                            Dim omnmMsg As com.prideren.omne.om.OMNM
                            omnmMsg = CType(omnmList(irow), com.prideren.omne.om.OMNM)
                            If IsNumeric(omnmMsg.OMgetDataString(10100, 0)) Then
                                If Trim(omnmMsg.OMgetDataString(10100, 0)) <> "" Then
                                    ' Each numeric code adds one SCRIPmasTable row, copying the
                                    ' trading symbol, group, reference key and ISIN from fields
                                    ' 63100, 10610, 63003 and 61002 and leaving Desc empty.
                                    Dim theRow1 As DataRow = SCRIPmasTable.NewRow()
                                    theRow1("Scripcode") = omnmMsg.OMgetDataString(10100, 0)
                                    theRow1("TradingSymbol") = omnmMsg.OMgetDataString(63100, 0)
                                    theRow1("Desc") = ""
                                    theRow1("Group") = omnmMsg.OMgetDataString(10610, 0)
                                    theRow1("ScripRefKey") = omnmMsg.OMgetDataString(63003, 0)
                                    theRow1("ISIN") = omnmMsg.OMgetDataString(61002, 0)
                                    SCRIPmasTable.Rows.Add(theRow1)
                                End If
                                ' An ISIN row requires a non-blank 61002 value and a code in the
                                ' range from 500000 up to but not including 600000, or a code of
                                ' at least 700000. For example, 500325 and 700010 qualify, while
                                ' 600001 and 650000 do not. isinscrip counts only these rows.
                                If Trim(omnmMsg.OMgetDataString(61002, 0)) <> "" And ((CDbl(omnmMsg.OMgetDataString(10100, 0)) >= 500000 And CDbl(omnmMsg.OMgetDataString(10100, 0)) < 600000) Or (CDbl(omnmMsg.OMgetDataString(10100, 0)) >= 700000)) Then
                                    Dim theRow1 As DataRow = ISINmasTable.NewRow()
                                    isinscrip = isinscrip + 1
                                    theRow1("Scripcode") = omnmMsg.OMgetDataString(10100, 0)
                                    theRow1("ISIN") = omnmMsg.OMgetDataString(61002, 0)
                                    theRow1("ScripRefKey") = omnmMsg.OMgetDataString(63003, 0)
                                    ISINmasTable.Rows.Add(theRow1)
                                End If
                                ' The same condition adds a two-column row to ISINmasTable1, so
                                ' both ISIN tables receive the same set of codes.
                                If Trim(omnmMsg.OMgetDataString(61002, 0)) <> "" And ((CDbl(omnmMsg.OMgetDataString(10100, 0)) >= 500000 And CDbl(omnmMsg.OMgetDataString(10100, 0)) < 600000) Or (CDbl(omnmMsg.OMgetDataString(10100, 0)) >= 700000)) Then
                                    Dim theRow1 As DataRow = ISINmasTable1.NewRow()
                                    theRow1("Scripcode") = omnmMsg.OMgetDataString(10100, 0)
                                    theRow1("ISIN") = omnmMsg.OMgetDataString(61002, 0)
                                    ISINmasTable1.Rows.Add(theRow1)
                                End If

                            End If
                        Next irow

                        ' The logged number is isinscrip, the count of ISIN rows added by this
                        ' call, not the number of SCRIPmasTable rows.
                        WriteLog("BSE Scrip Details Uploaded. : " & isinscrip & "", "")

                        ' The thread that delivered this callback is held for ten seconds before
                        ' boolScripmas and boolISINScrip are set, so code that reads those flags
                        ' sees them only after the pause.
                        Thread.Sleep(10000)
                        boolScripmas = True
                        boolISINScrip = True
                        ' custDS is replaced by a new Securitymaster DataSet with an empty
                        ' Security table before nnfsecurity runs. A failure in nnfsecurity is
                        ' shown in a message box and does not undo the flags already set.
                        If custDS IsNot Nothing Then custDS = Nothing
                        custDS = New DataSet("Securitymaster")
                        SecurityTable = custDS.Tables.Add("Security")
                        Try
                            nnfsecurity()
                        Catch ex As Exception

                            MsgBox(ex.Message)
                        End Try
                    End If

                End If
            Catch em As com.prideren.omne.om.OMException
                MsgBox(em.Message)
            End Try

        End Sub
    End Class

    ''' <summary>
    ''' Logs failures from the first reply with their identifier and shows the latest row in the
    ''' progress text box. It sets no done flag.
    ''' </summary>
    Class CRqCbSLBMTrades
        Inherits com.prideren.omne.ose.RqCb
        Public Overrides Sub notify(ByVal oRq As com.prideren.omne.om.OMRequest, ByVal oNM As com.prideren.omne.om.OMNM, ByVal oContext As Object)
            Try
                Dim iRpCount, iMaxRpCount As Integer
                Dim strRowNo As String = ""
                Dim arrSplit() As String
                iRpCount = oRq.OMgetRpCount()
                iMaxRpCount = oRq.OMgetMaxRpCount()
                Console.Out.WriteLine("Total Responses: " + iRpCount.ToString().Trim())
                If iRpCount > 0 Then
                    Dim orespMsg As com.prideren.omne.om.OMNM
                    orespMsg = oRq.OMgetRp(0).OMgetRpCodeMsg
                    If orespMsg.OMgetFieldCount(32766) > 0 Then
                        Dim strError As String = ""
                        Dim irem = 0
                        For irem = 0 To orespMsg.OMgetFieldCount(32766) - 1
                            strError = strError & orespMsg.OMgetDataString(32766, irem) & " - "
                        Next irem
                        ' No local strRemarks is declared in this method, so this assigns a
                        ' variable defined outside it, giving it the raw joined text.
                        strRemarks = strError
                        If strError <> " - " Then

                            ' The first 54001 value, or else the first 31003 value, is appended
                            ' before the failure is written with WriteLog. Failures are not added
                            ' to the form list.
                            If orespMsg.OMgetFieldCount(54001) > 0 Then
                                strError = strError & orespMsg.OMgetDataString(54001, 0)
                            ElseIf orespMsg.OMgetFieldCount(31003) > 0 Then
                                strError = strError & orespMsg.OMgetDataString(31003, 0)
                            End If

                            WriteLog(strError, "")
                        End If

                    End If

                    If orespMsg.OMgetFieldCount(32760) > 0 Then

                        arrSplit = Split(orespMsg.OMgetDataString(32760, 0), ",")
                        If UBound(arrSplit) = 2 Then
                            strRowNo = arrSplit(1) & "," & arrSplit(2)
                            ' A three-part 32760 value shows 'name, Row no. : n' only when the row
                            ' is not behind iPrevRow. Any other value is shown exactly as
                            ' received.
                            If (arrSplit(1) + 1) >= iPrevRow Then
                                theMDIform.txt_om_response.Text = arrSplit(0) & ", Row no. : " & (arrSplit(1) + 1)
                            End If
                            iPrevRow = arrSplit(1) + 1
                        Else
                            theMDIform.txt_om_response.Text = orespMsg.OMgetDataString(32760, 0)
                            strRowNo = orespMsg.OMgetDataString(32760, 0)
                        End If
                    End If
                End If
            Catch em As com.prideren.omne.om.OMException
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Loads every message of the first reply into ISINmrvMasterTable and logs the table's total
    ''' row count.
    ''' </summary>
    Class CRqCbGetISINDetails
        Inherits com.prideren.omne.ose.RqCb
        Public Overrides Sub notify(ByVal oRq As com.prideren.omne.om.OMRequest, ByVal oNM As com.prideren.omne.om.OMNM, ByVal oContext As Object)
            Try
                Dim iRpCount, iMaxRpCount, irow As Integer, isinscrip As Integer = 0
                Dim theRow As DataRow

                iRpCount = oRq.OMgetRpCount()
                iMaxRpCount = oRq.OMgetMaxRpCount()

                irow = 0


                If iRpCount > 0 Then
                    Dim orespMsg As com.prideren.omne.om.OMNM
                    Dim bolerror As Boolean = False
                    orespMsg = oRq.OMgetRp(0).OMgetRpCodeMsg
                    ' Messages are loaded only when field 32766 exists. Its first entry is read,
                    ' but the path taken does not depend on its contents.
                    If orespMsg.OMgetFieldCount(32766) > 0 Then
                        If orespMsg.OMgetDataString(32766, 0) <> "" Then
                        End If
                        Dim omnmList As IList = oRq.OMgetRp(0).OMgetRpMsgs()
                        For irow = 0 To omnmList.Count - 1
                            Dim omnmMsg As com.prideren.omne.om.OMNM
                            omnmMsg = CType(omnmList(irow), com.prideren.omne.om.OMNM)
                            ' Each message becomes one row. ISIN is always assigned, while Token,
                            ' Scripcode, SymbolName, Series and Token_MCXSX_CM are set only when
                            ' the value read is not Nothing, and otherwise keep the column
                            ' default.
                            Dim theRow1 As DataRow = ISINmrvMasterTable.NewRow()

                            theRow1("ISIN") = omnmMsg.OMgetDataString(61002, 0)
                            If omnmMsg.OMgetDataString(64512, 0) IsNot Nothing Then
                                theRow1("Token") = omnmMsg.OMgetDataString(64512, 0)
                            End If
                            If omnmMsg.OMgetDataString(10100, 0) IsNot Nothing Then
                                theRow1("Scripcode") = omnmMsg.OMgetDataString(10100, 0)
                            End If
                            If omnmMsg.OMgetDataString(3, 0) IsNot Nothing Then
                                theRow1("SymbolName") = omnmMsg.OMgetDataString(3, 0)
                            End If
                            If omnmMsg.OMgetDataString(10610, 0) IsNot Nothing Then
                                theRow1("Series") = omnmMsg.OMgetDataString(10610, 0)
                            End If
                            If omnmMsg.OMgetDataString(64537, 0) IsNot Nothing Then
                                theRow1("Token_MCXSX_CM") = omnmMsg.OMgetDataString(64537, 0)
                            End If
                            ISINmrvMasterTable.Rows.Add(theRow1)
                        Next irow


                        ' The logged count is the table's total, which includes rows from earlier
                        ' calls because ISINmrvMasterTable is not cleared here.
                        WriteLog("All ISIN Upload from mrv : " & ISINmrvMasterTable.Rows.Count.ToString, "")

                    End If

                End If
            Catch em As com.prideren.omne.om.OMException
                MsgBox(em.Message)
            End Try

        End Sub
    End Class

End Module
