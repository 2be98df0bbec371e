' Three request builders that each walk the shared File_To_DataTable row by row and turn every row
' not marked "VALIDATE_ERROR" in its first column into one server message. Each function creates a
' single OMRequest, clones a fresh OMNM from it per row, adds a field for each non-blank column
' plus SourceUserId and a "row index,remaining total" tag, and queues the message through
' oNestNexusEngine.addRq. All rows of one call share one CRqCb_Response_count callback object and
' one user-info object. File_To_DataTable must already be loaded with columns in the order each
' function reads before any of them is called. A row whose date column cannot be turned into a
' DateTime is dropped and the shared om_count is lowered.
Imports System.io
Imports com.prideren.omne
Imports Microsoft.Office.Interop
Imports System.Data.OleDb


Partial Module modRequest

#Region "Strategy Add Scrip Group"
    ''' <summary>
    ''' Sends one add-scrip-group request per usable row, reading ten columns: scrip group, segment,
    ''' a code stored under 63100 or 3, three more plain fields, lot size, a d/m/yyyy date and two
    ''' trailing fields.
    ''' </summary>
    Public Function ReqStrategyAddScripGroup()
        Try
            Dim intCounter As Integer
            Dim nlRow As Integer
            Dim nbResString As String
            Dim omRq_add_scrip_group_FU As com.prideren.omne.om.OMRequest
            Dim omNm_add_scrip_group_FU As com.prideren.omne.om.OMNM

            ' One callback instance is shared by every request queued in this call.
            Dim CRqCb_add_scrip_group_FU1 As New modCallBack.CRqCb_Response_count
            Dim oUser_info_obj = New Object


            Dim EXo_lot_size As Long

            nlRow = File_To_DataTable.Rows.Count
            ' The row count is held as a String and later changed by arithmetic through implicit
            ' conversion, so it becomes the total of rows still expected to be sent.
            nbResString = File_To_DataTable.Rows.Count
            ' The progress total is one more than the row count, so after the last row the bar
            ' reports nlRow out of nlRow + 1.
            Dim pB As Double = nlRow + 1

            ' Built once; each row takes a new message from its OMgetRqMsg() rather than reusing a
            ' filled one.
            omRq_add_scrip_group_FU = New com.prideren.omne.om.OMRequest("om_srms_add_scrip_group_fu")


            For intCounter = 0 To nlRow - 1
                Progress_Bar(pB, intCounter + 1)
                If File_To_DataTable.Rows(intCounter).Item(0) <> "VALIDATE_ERROR" Then
                    ' A fresh message per row keeps fields from the previous row out of this one.
                    omNm_add_scrip_group_FU = New com.prideren.omne.om.OMNM(omRq_add_scrip_group_FU.OMgetRqMsg())

                    If Trim(File_To_DataTable.Rows(intCounter).Item(0)) <> "" Then
                        omNm_add_scrip_group_FU.OMaddData(64283, Trim(File_To_DataTable.Rows(intCounter).Item(0)))   '1
                    End If
                    If Trim(File_To_DataTable.Rows(intCounter).Item(1)) <> "" Then
                        ' The raw column text goes through Segments before it is sent, while the
                        ' branches below compare the trimmed raw text such as "BSE" or "CDS".
                        omNm_add_scrip_group_FU.OMaddData(63001, Segments(File_To_DataTable.Rows(intCounter).Item(1)))   '2
                    End If
                    If Trim(File_To_DataTable.Rows(intCounter).Item(2)) <> "" Then
                        ' The same column is sent under tag 63100 for the BSE segment and under
                        ' tag 3 for every other segment.
                        If Trim(File_To_DataTable.Rows(intCounter).Item(1)) = "BSE" Then
                            omNm_add_scrip_group_FU.OMaddData(63100, Trim(File_To_DataTable.Rows(intCounter).Item(2)))  '3
                        Else
                            omNm_add_scrip_group_FU.OMaddData(3, Trim(File_To_DataTable.Rows(intCounter).Item(2))) '3
                        End If
                    End If
                    If Trim(File_To_DataTable.Rows(intCounter).Item(3)) <> "" Then
                        omNm_add_scrip_group_FU.OMaddData(10610, Trim(File_To_DataTable.Rows(intCounter).Item(3)))
                    End If
                    If Trim(File_To_DataTable.Rows(intCounter).Item(4)) <> "" Then
                        omNm_add_scrip_group_FU.OMaddData(10106, Trim(File_To_DataTable.Rows(intCounter).Item(4)))
                    End If
                    If Trim(File_To_DataTable.Rows(intCounter).Item(5)) <> "" Then
                        omNm_add_scrip_group_FU.OMaddData(63006, Trim(File_To_DataTable.Rows(intCounter).Item(5)))
                    End If
                    ' The lot size is scaled by segment before sending; a value of 2 becomes
                    ' 20000000 for CDS, 20000 for MCXSX and 200 for any other segment. Non-numeric
                    ' text raises an error that the outer Catch handles.
                    If Trim(File_To_DataTable.Rows(intCounter).Item(6)) <> "" Then
                        If Trim(File_To_DataTable.Rows(intCounter).Item(1)) = "CDS" Then
                            EXo_lot_size = Trim(File_To_DataTable.Rows(intCounter).Item(6)) * 10000000
                        ElseIf Trim(File_To_DataTable.Rows(intCounter).Item(1)) = "MCXSX" Then
                            EXo_lot_size = Trim(File_To_DataTable.Rows(intCounter).Item(6)) * 10000
                        Else
                            EXo_lot_size = Trim(File_To_DataTable.Rows(intCounter).Item(6)) * 100
                        End If
                        omNm_add_scrip_group_FU.OMaddData(66, EXo_lot_size)
                    End If

                    If Trim(File_To_DataTable.Rows(intCounter).Item(7)) <> "" Then
                        Dim date1 As String()
                        ' The date is split on "/" and read as day, month, year, so element 0 is
                        ' the day and element 2 is the year.
                        date1 = Split(Trim(File_To_DataTable.Rows(intCounter).Item(7)), "/")
                        Dim dateFinal As String

                        ' If the date cannot be built, the message is shown and this row is not
                        ' sent and is taken off om_count, while the remaining rows continue.
                        Try
                            ' Day and month pass through twoDigit; a bad day, month or year, or
                            ' fewer than three parts, throws and lands in the Catch below.
                            Dim dt1 As New DateTime(date1(2), twoDigit(date1(1)), twoDigit(date1(0)))
                            dateFinal = dt1
                        Catch ex As Exception
                            MsgBox(ex.Message)
                            om_count = om_count - 1
                            Continue For
                        End Try


                        ' BFO sends the getDateBOE value unchanged, MCX and MCXSX add 106199, and
                        ' every other segment reaches the last branch, which subtracts 315513000
                        ' and adds 52200.
                        If Trim(File_To_DataTable.Rows(intCounter).Item(1)) = "BFO" Then
                            omNm_add_scrip_group_FU.OMaddData(46002, getDateBOE(CDate(Trim(dateFinal))))
                        ElseIf Trim(File_To_DataTable.Rows(intCounter).Item(1)) = "MCX" Or Trim(File_To_DataTable.Rows(intCounter).Item(1)) = "MCXSX" Then
                            omNm_add_scrip_group_FU.OMaddData(46002, (getDateBOE(CDate(Trim(dateFinal))) + 106199))
                        ElseIf Trim(File_To_DataTable.Rows(intCounter).Item(1)) <> "MCX" Then
                            omNm_add_scrip_group_FU.OMaddData(46002, (getDateBOE(CDate(Trim(dateFinal))) - 315513000 + 52200))
                        End If
                    End If

                    If Trim(File_To_DataTable.Rows(intCounter).Item(8)) <> "" Then
                        omNm_add_scrip_group_FU.OMaddData(64285, Trim(File_To_DataTable.Rows(intCounter).Item(8)))
                    End If
                    If Trim(File_To_DataTable.Rows(intCounter).Item(9)) <> "" Then
                        omNm_add_scrip_group_FU.OMaddData(10025, Trim(File_To_DataTable.Rows(intCounter).Item(9)))
                    End If
                    ' Every queued message carries the source user id under tag 54247.
                    omNm_add_scrip_group_FU.OMaddData(54247, Trim(SourceUserId))

                    ' For example, with 5 rows where row 1 is "VALIDATE_ERROR", row 0 sends "0,5"
                    ' and row 2 sends "2,4", because the total drops as skipped rows are passed.
                    omNm_add_scrip_group_FU.OMaddData(32760, intCounter & "," & nbResString)
                    ' The request is only queued here; its result comes back through the shared
                    ' callback, not as a return value.
                    oNestNexusEngine.addRq(omNm_add_scrip_group_FU, CRqCb_add_scrip_group_FU1, oUser_info_obj)
                    omNm_add_scrip_group_FU = Nothing
                Else
                    ' A skipped row is taken off the total that later rows report in tag 32760.
                    nbResString = nbResString - 1
                End If
            Next
        Catch ex As Exception
            ' Any other error ends the loop, so rows after the failing one are not sent while
            ' those already queued stay queued.
            MsgBox(ex.Message)
        End Try
    End Function
#End Region


#Region "Strategy Assigning ScripGroup To Category"
    ''' <summary>
    ''' Sends one category request per usable row: column 0 is the category value under tag 13034
    ''' and column 1 is a comma-separated list of scrip groups.
    ''' </summary>
    Public Function ReqStrategyAssigningScripGroupToCategory()
        Try
            Dim nlRow As Integer
            Dim nbResString As String
            Dim omRq_Tag_Address_FU As com.prideren.omne.om.OMRequest
            Dim omNm_Tag_Address_FU As com.prideren.omne.om.OMNM

            Dim CRqCb_Tag_Address_FU As New modCallBack.CRqCb_Response_count
            Dim oUser_info_obj = New Object

            nlRow = File_To_DataTable.Rows.Count
            nbResString = File_To_DataTable.Rows.Count
            Dim pB As Double = nlRow + 1

            ' One request template for all rows; each row clones its own message from it below.
            omRq_Tag_Address_FU = New com.prideren.omne.om.OMRequest("om_srms_add_scrip_group_category_fu")

            For intCounter = 0 To nlRow - 1
                Progress_Bar(pB, intCounter + 1)
                If File_To_DataTable.Rows(intCounter).Item(0) <> "VALIDATE_ERROR" Then
                    omNm_Tag_Address_FU = New com.prideren.omne.om.OMNM(omRq_Tag_Address_FU.OMgetRqMsg())

                    If Trim(File_To_DataTable.Rows(intCounter).Item(0)) <> "" Then
                        omNm_Tag_Address_FU.OMaddData(13034, Trim(File_To_DataTable.Rows(intCounter).Item(0)))   '1
                    End If
                    Dim scripgroups() As String
                    ' Splitting on "," lets one row name several scrip groups; "A,,B" yields an
                    ' empty middle entry that the loop skips.
                    scripgroups = Split(Trim(File_To_DataTable.Rows(intCounter).Item(1)), ",")

                    If UBound(scripgroups) >= 0 Then
                        ' Each non-blank group is added as its own field, so tag 64283 repeats
                        ' once per group in the same message.
                        For co = 0 To UBound(scripgroups)
                            If Trim(scripgroups(co)) <> "" Then
                                ' The entry is trimmed, so spaces after a comma do not reach the
                                ' server.
                                omNm_Tag_Address_FU.OMaddData(64283, Trim(scripgroups(co)))
                            End If
                        Next co
                    End If
                    omNm_Tag_Address_FU.OMaddData(54247, Trim(SourceUserId))
                    ' Same "index,remaining total" tag as the add-scrip-group request, with the
                    ' total lowered for each skipped row seen so far.
                    omNm_Tag_Address_FU.OMaddData(32760, intCounter & "," & nbResString)
                    oNestNexusEngine.addRq(omNm_Tag_Address_FU, CRqCb_Tag_Address_FU, oUser_info_obj)
                    omNm_Tag_Address_FU = Nothing
                Else
                    ' Keeps later rows' reported total in step with the rows actually sent.
                    nbResString = nbResString - 1
                End If
            Next


        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function
#End Region


#Region "Strategy Add/Delete Allowed Group"
    ''' <summary>
    ''' Adds or deletes allowed groups using the same row layout as the add-scrip-group request,
    ''' shifted one column right, with column 1 sent under tag 12003.
    ''' </summary>
    Public Function ReqStrategyAdd_DeleteAllowedgroup(ByVal strType As String)
        Try
            Dim nlRow As Integer
            Dim nbResString As String
            Dim omRq_Allowed_Group_FU As com.prideren.omne.om.OMRequest
            Dim omNm_Allowed_Group_FU As com.prideren.omne.om.OMNM

            Dim CRqCb_Allowed_Group_FU As New modCallBack.CRqCb_Response_count
            Dim oUser_info_obj = New Object
            Dim intCounter As Integer
            Dim omReqType As String

            Dim EXo_lot_size As Long

            nlRow = File_To_DataTable.Rows.Count
            nbResString = File_To_DataTable.Rows.Count


            Dim pB As Double = nlRow + 1

            ' Only the exact strings "Adding" and "Delete" pick a request name; any other value
            ' leaves omReqType unset.
            If strType = "Adding" Then
                omReqType = "om_srms_add_allowed_group_fu"
            ElseIf strType = "Delete" Then
                omReqType = "om_srms_delete_allowed_group_fu"
            End If

            ' Both the add and the delete request are filled with the same fields; only the
            ' request name differs.
            omRq_Allowed_Group_FU = New com.prideren.omne.om.OMRequest(omReqType)

            For intCounter = 0 To nlRow - 1

                Progress_Bar(pB, intCounter + 1)
                If File_To_DataTable.Rows(intCounter).Item(0) <> "VALIDATE_ERROR" Then
                    omNm_Allowed_Group_FU = New com.prideren.omne.om.OMNM(omRq_Allowed_Group_FU.OMgetRqMsg())

                    If Trim(File_To_DataTable.Rows(intCounter).Item(0)) <> "" Then
                        omNm_Allowed_Group_FU.OMaddData(13034, Trim(File_To_DataTable.Rows(intCounter).Item(0)))    '1
                    End If

                    If Trim(File_To_DataTable.Rows(intCounter).Item(1)) <> "" Then
                        omNm_Allowed_Group_FU.OMaddData(12003, Trim(File_To_DataTable.Rows(intCounter).Item(1)))
                    End If

                    If Trim(File_To_DataTable.Rows(intCounter).Item(2)) <> "" Then
                        ' Column 2 is the segment here, and the BSE, CDS, MCXSX, BFO and MCX
                        ' checks below read this column.
                        omNm_Allowed_Group_FU.OMaddData(63001, Segments(File_To_DataTable.Rows(intCounter).Item(2)))
                    End If

                    ' BSE rows send this column under tag 63100, others under tag 3.
                    If Trim(File_To_DataTable.Rows(intCounter).Item(3)) <> "" Then
                        If Trim(File_To_DataTable.Rows(intCounter).Item(2)) = "BSE" Then
                            omNm_Allowed_Group_FU.OMaddData(63100, Trim(File_To_DataTable.Rows(intCounter).Item(3)))
                        Else
                            omNm_Allowed_Group_FU.OMaddData(3, Trim(File_To_DataTable.Rows(intCounter).Item(3)))
                        End If
                    End If

                    If Trim(File_To_DataTable.Rows(intCounter).Item(4)) <> "" Then
                        omNm_Allowed_Group_FU.OMaddData(10610, Trim(File_To_DataTable.Rows(intCounter).Item(4)))
                    End If

                    If Trim(File_To_DataTable.Rows(intCounter).Item(5)) <> "" Then
                        omNm_Allowed_Group_FU.OMaddData(10106, Trim(File_To_DataTable.Rows(intCounter).Item(5)))
                    End If

                    If Trim(File_To_DataTable.Rows(intCounter).Item(6)) <> "" Then
                        omNm_Allowed_Group_FU.OMaddData(63006, Trim(File_To_DataTable.Rows(intCounter).Item(6)))
                    End If

                    ' Same lot-size scaling as the add-scrip-group request, reading column 7 and
                    ' the segment in column 2.
                    If Trim(File_To_DataTable.Rows(intCounter).Item(7)) <> "" Then
                        If Trim(File_To_DataTable.Rows(intCounter).Item(2)) = "CDS" Then
                            EXo_lot_size = Trim(File_To_DataTable.Rows(intCounter).Item(7)) * 10000000
                        ElseIf Trim(File_To_DataTable.Rows(intCounter).Item(2)) = "MCXSX" Then
                            EXo_lot_size = Trim(File_To_DataTable.Rows(intCounter).Item(7)) * 10000
                        Else
                            EXo_lot_size = Trim(File_To_DataTable.Rows(intCounter).Item(7)) * 100
                        End If
                        omNm_Allowed_Group_FU.OMaddData(66, EXo_lot_size)  '8
                    End If

                    ' The date in column 8 follows the same day/month/year split as the
                    ' add-scrip-group request; a failure skips only this row and lowers om_count.
                    If Trim(File_To_DataTable.Rows(intCounter).Item(8)) <> "" Then
                        Dim date1 As String()
                        date1 = Split(Trim(File_To_DataTable.Rows(intCounter).Item(8)), "/")
                        Dim dateFinal As String
                        Try
                            Dim dt1 As New DateTime(date1(2), twoDigit(date1(1)), twoDigit(date1(0)))
                            dateFinal = dt1
                        Catch ex As Exception
                            MsgBox(ex.Message)
                            om_count = om_count - 1
                            Continue For
                        End Try
                        ' Segment offsets match the add-scrip-group request: BFO unchanged, MCX
                        ' and MCXSX plus 106199, others minus 315513000 plus 52200.
                        If Trim(File_To_DataTable.Rows(intCounter).Item(2)) = "BFO" Then
                            omNm_Allowed_Group_FU.OMaddData(46002, getDateBOE(CDate(Trim(dateFinal))))
                        ElseIf Trim(File_To_DataTable.Rows(intCounter).Item(2)) = "MCX" Or Trim(File_To_DataTable.Rows(intCounter).Item(2)) = "MCXSX" Then
                            omNm_Allowed_Group_FU.OMaddData(46002, (getDateBOE(CDate(Trim(dateFinal))) + 106199))
                        ElseIf Trim(File_To_DataTable.Rows(intCounter).Item(2)) <> "MCX" Then
                            omNm_Allowed_Group_FU.OMaddData(46002, (getDateBOE(CDate(Trim(dateFinal))) - 315513000 + 52200))
                        End If
                    End If

                    omNm_Allowed_Group_FU.OMaddData(54247, Trim(SourceUserId))
                    ' Row index and remaining total are sent as "index,total" under tag 32760.
                    omNm_Allowed_Group_FU.OMaddData(32760, intCounter & "," & nbResString)
                    oNestNexusEngine.addRq(omNm_Allowed_Group_FU, CRqCb_Allowed_Group_FU, oUser_info_obj)
                    omNm_Allowed_Group_FU = Nothing
                Else
                    ' A row marked "VALIDATE_ERROR" lowers the total seen by later rows.
                    nbResString = nbResString - 1
                End If
            Next

        Catch ex As Exception
            ' An error outside the date parse stops the remaining rows after showing its message.
            MsgBox(ex.Message)
        End Try

    End Function
#End Region

End Module
