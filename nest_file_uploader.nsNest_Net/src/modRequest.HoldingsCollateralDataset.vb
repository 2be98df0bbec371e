' Two routines turn each row of File_To_DataTable into an "om_add_holdings_fu" request and submit
' it to oNestNexusEngine. Each walks the rows in order and skips rows whose first column is
' "VALIDATE_ERROR". For every other row it builds an OMNM from the shared request template, fills
' numbered tags from fixed column positions, and supplies defaults for blank cells. The first
' routine reads a layout covering several exchanges and can take haircuts from HaircutTable; the
' second reads an nsel layout with one segment. Both rely on module state (File_To_DataTable,
' theFileUploadForm, BrokerCode, SourceUserId, UserIdBroker, oNestNexusEngine) being set before
' they are called.
Imports System.IO
Imports OmneStreamEngine
Imports com.prideren.omne.om
Imports com.prideren.omne
Imports com.prideren.omne.ose
Imports System.Data.OleDb
Partial Module modRequest

    ''' <summary>
    ''' Sends one request per valid row of the multi-exchange layout, using addRqDontStore with a
    ''' fresh callback object for each row.
    ''' </summary>
    Public Sub ReqHoldingsCollateral1_dataset()
        Dim ROWS As Integer, i As Integer, bStoreMsg As Object
        Dim ProgressSteps As Double, StrToken As String, strScripCode As String, orqmsg As OMRequest
        Dim REC_COUNT As Integer, k As Integer, dblHairCut As Double
        Dim drHaircuts() As DataRow, onm As OMNM
        ' Any exception ends the whole loop: rows already handed to the engine stay sent, later
        ' rows are never sent, and the log line is not written.
        Try
            ROWS = File_To_DataTable.Rows.Count
            REC_COUNT = File_To_DataTable.Rows.Count

            ProgressSteps = ROWS

            ' One template is created before the loop, and every row's OMNM is built from its
            ' message.
            orqmsg = New OMRequest("om_add_holdings_fu")
            For i = 0 To ROWS - 1
                ' Keeps the form responsive and lets the progress bar repaint while a large file
                ' is processed; the position passed is 1-based, so the last row reports ROWS of
                ' ROWS.
                System.Windows.Forms.Application.DoEvents()
                Progress_Bar(ProgressSteps, i + 1)
                ' dblHairCut is reset for every row because the default-haircut check further down
                ' reads it.
                strScripCode = ""
                dblHairCut = 0
                If File_To_DataTable.Rows(i).Item(0) <> "VALIDATE_ERROR" Then
                    onm = New OMNM(orqmsg.OMgetRqMsg)

                    With onm
                        ' With the checkbox ticked, column 0 is upper-cased, trimmed and suffixed,
                        ' so " ab1 " becomes "AB1-" followed by BrokerCode.
                        If theFileUploadForm.chkPostFixBroker.Checked = True Then
                            .OMaddData(54001, Trim(UCase(File_To_DataTable.Rows(i).Item(0))) & "-" & BrokerCode)
                        Else
                            .OMaddData(54001, Trim(UCase(File_To_DataTable.Rows(i).Item(0))))
                        End If

                        ' A row can carry up to three segment and token pairs: BSE from column 1
                        ' when its numeric value is positive, NSE from column 16 and MCX from
                        ' column 17 when those cells are non-null and non-blank.
                        If Val(File_To_DataTable.Rows(i).Item(1)) > 0 Then
                            .OMaddData(63001, "bse_cm")
                            .OMaddData(10100, Val(File_To_DataTable.Rows(i).Item(1)))
                        End If
                        If (File_To_DataTable.Rows(i).Item(16) IsNot DBNull.Value) Then
                            If (Trim(File_To_DataTable.Rows(i).Item(16)) <> "") Then
                                .OMaddData(63001, "nse_cm")
                                .OMaddData(10100, File_To_DataTable.Rows(i).Item(16))
                            End If
                        End If
                        If (File_To_DataTable.Rows(i).Item(17) IsNot DBNull.Value) Then
                            If (Trim(File_To_DataTable.Rows(i).Item(17)) <> "") Then
                                .OMaddData(63001, "mcx_cm")
                                .OMaddData(10100, File_To_DataTable.Rows(i).Item(17))
                            End If
                        End If

                        ' Quantity is truncated toward negative infinity, so "150.9" is sent as
                        ' 150.
                        .OMaddData(64044, Math.Floor(Val(File_To_DataTable.Rows(i).Item(4))))

                        ' A haircut is worked out only when column 5 is 1. A positive value in
                        ' column 8 takes priority over any table lookup.
                        If Val(File_To_DataTable.Rows(i).Item(5)) = 1 Then
                            If Val(File_To_DataTable.Rows(i).Item(8)) > 0 Then
                                dblHairCut = Val(File_To_DataTable.Rows(i).Item(8))
                                .OMaddData(64172, Val(File_To_DataTable.Rows(i).Item(8)))
                            ElseIf Not HaircutDS Is Nothing Then
                                ' When the row has both a BSE code and an NSE token, HaircutTable
                                ' is searched by Scripcode first. The NSE token is tried only when
                                ' that search finds nothing, and if both miss no haircut is added
                                ' here.
                                If Val(File_To_DataTable.Rows(i).Item(1)) > 0 And File_To_DataTable.Rows(i).Item(16) <> "" Then
                                    drHaircuts = HaircutTable.Select("Scripcode='" & Val(File_To_DataTable.Rows(i).Item(1)) & "'")
                                    If drHaircuts.Length > 0 Then
                                        ' Only the first matching row is used, and its second
                                        ' column holds the haircut value.
                                        dblHairCut = Val(drHaircuts(0).Item(1))
                                        .OMaddData(64172, dblHairCut)
                                    Else
                                        If File_To_DataTable.Rows(i).Item(16) <> "" Then
                                            drHaircuts = HaircutTable.Select("Token='" & File_To_DataTable.Rows(i).Item(16) & "'")
                                            If drHaircuts.Length > 0 Then
                                                dblHairCut = Val(drHaircuts(0).Item(1))
                                                .OMaddData(64172, dblHairCut)
                                            End If
                                        End If
                                    End If
                                Else
                                    ' With a single identifier, the lookup order is BSE Scripcode,
                                    ' then NSE Token, then MCXToken. With none of them, the array
                                    ' is left empty so the default below applies.
                                    If Val(File_To_DataTable.Rows(i).Item(1)) > 0 Then
                                        drHaircuts = HaircutTable.Select("Scripcode='" & Val(File_To_DataTable.Rows(i).Item(1)) & "'")
                                    ElseIf File_To_DataTable.Rows(i).Item(16) <> "" Then
                                        drHaircuts = HaircutTable.Select("Token='" & File_To_DataTable.Rows(i).Item(16) & "'")
                                    ElseIf File_To_DataTable.Rows(i).Item(17) <> "" Then
                                        drHaircuts = HaircutTable.Select("MCXToken='" & File_To_DataTable.Rows(i).Item(17) & "'")
                                    Else
                                        drHaircuts = New DataRow() {}
                                    End If
                                    If drHaircuts.Length > 0 Then
                                        dblHairCut = Val(drHaircuts(0).Item(1))
                                        .OMaddData(64172, dblHairCut)
                                    Else
                                        ' Unlike the branch above, a miss in this branch records 1
                                        ' in dblHairCut, so the default check below does not add
                                        ' the tag a second time.
                                        dblHairCut = 1
                                        .OMaddData(64172, "1")
                                    End If
                                End If
                            End If
                        End If
                        ' Covers rows where column 5 is not 1, rows where HaircutDS is Nothing,
                        ' and lookups that found nothing or returned 0; all of them end up with a
                        ' haircut of "1".
                        If dblHairCut = 0 Then .OMaddData(64172, "1")
                        .OMaddData(64170, Val(File_To_DataTable.Rows(i).Item(5)))
                        .OMaddData(64171, Val(File_To_DataTable.Rows(i).Item(6)))
                        ' Columns 7, 9 and 10 are optional. A blank cell omits the tag; otherwise
                        ' the floored numeric value is sent.
                        If File_To_DataTable.Rows(i).Item(7) <> "" Then .OMaddData(64297, Math.Floor(Val(File_To_DataTable.Rows(i).Item(7))))
                        If File_To_DataTable.Rows(i).Item(9) <> "" Then .OMaddData(64301, Math.Floor(Val(File_To_DataTable.Rows(i).Item(9))))
                        If File_To_DataTable.Rows(i).Item(10) <> "" Then .OMaddData(64300, Math.Floor(Val(File_To_DataTable.Rows(i).Item(10))))

                        ' Column 11 is scaled by 100 before sending, so 12.5 becomes 1250.
                        If Trim(File_To_DataTable.Rows(i).Item(11)) <> "" Then .OMaddData(59351, Val(File_To_DataTable.Rows(i).Item(11)) * 100)
                        If Trim(File_To_DataTable.Rows(i).Item(12)) <> "" Then .OMaddData(64461, Math.Floor(Val(File_To_DataTable.Rows(i).Item(12))))
                        If Trim(File_To_DataTable.Rows(i).Item(13)) <> "" Then .OMaddData(64462, Math.Floor(Val(File_To_DataTable.Rows(i).Item(13))))
                        ' Blank product columns fall back to fixed values: column 21 defaults to
                        ' "CNC" and column 22 to "MIS".
                        If Trim(File_To_DataTable.Rows(i).Item(21)) <> "" Then
                            .OMaddData(64030, File_To_DataTable.Rows(i).Item(21))
                        Else
                            .OMaddData(64030, "CNC")
                        End If
                        If Trim(File_To_DataTable.Rows(i).Item(22)) <> "" Then
                            .OMaddData(64182, File_To_DataTable.Rows(i).Item(22))
                        Else
                            .OMaddData(64182, "MIS")
                        End If
                        .OMaddData(54247, Trim(SourceUserId))
                        .OMaddData(64056, UserIdBroker)
                        Dim orq1 As OMRequest
                        ' The returned request is not used afterwards. bStoreMsg is never
                        ' assigned, so it is passed in uninitialised.
                        orq1 = oNestNexusEngine.addRqDontStore(onm, New CRqCbDontStore, bStoreMsg)
                    End With   'end with request
                    onm = Nothing
                End If 'valition error
            Next i
            ' Reached only when every row was processed without an exception.
            WriteLog("Holdings With Collateral Qty - File Uploaded.", "")
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Sends one request per valid row of the nsel layout, with a fixed "nsel_sm" segment and
    ''' column positions shifted from the first routine. A single callback object and a single state
    ''' object are shared by all rows.
    ''' </summary>
    Public Sub ReqHoldingsCollateral_NSEL()
        Dim oRqcb As New CRq_Cb
        Dim Req_Cb_Obj_new As New Object
        Dim ROWS As Integer, i As Integer
        Dim ProgressSteps As Double, StrToken As String, strScripCode As String
        Dim REC_COUNT As Integer, k As Integer, dblHairCut As Double
        Dim drHaircuts() As DataRow, onm As OMNM
        Try
            REC_COUNT = File_To_DataTable.Rows.Count
            ROWS = File_To_DataTable.Rows.Count

            ProgressSteps = REC_COUNT

            Dim orqmsg As New OMRequest("om_add_holdings_fu")

            For i = 0 To REC_COUNT - 1
                System.Windows.Forms.Application.DoEvents()
                Progress_Bar(ProgressSteps, i + 1)
                strScripCode = ""
                dblHairCut = 0
                If File_To_DataTable.Rows(i).Item(0) <> "VALIDATE_ERROR" Then
                    ' Rows whose column 3 and column 6 both evaluate to 0 (for example blank or
                    ' non-numeric) are skipped without sending anything.
                    If Val(File_To_DataTable.Rows(i).Item(3)) = 0 And Val(File_To_DataTable.Rows(i).Item(6)) = 0 Then
                    Else
                        onm = New OMNM(orqmsg.OMgetRqMsg)
                        With onm
                            If theFileUploadForm.chkPostFixBroker.Checked = True Then
                                .OMaddData(54001, Trim(UCase(File_To_DataTable.Rows(i).Item(0))) & "-" & BrokerCode)
                            Else
                                .OMaddData(54001, Trim(UCase(File_To_DataTable.Rows(i).Item(0))))
                            End If

                            .OMaddData(63001, "nsel_sm")
                            ' The token in column 9 is optional; the segment tag is added even
                            ' when no token follows it.
                            If (File_To_DataTable.Rows(i).Item(9) IsNot DBNull.Value) Then
                                If (Trim(File_To_DataTable.Rows(i).Item(9)) <> "") Then
                                    .OMaddData(10100, File_To_DataTable.Rows(i).Item(9))
                                End If
                            End If

                            .OMaddData(64044, Math.Floor(Val(File_To_DataTable.Rows(i).Item(3))))

                            ' The haircut comes only from the file: column 7 when it is positive,
                            ' otherwise "1". When column 4 is not 1, no haircut tag is sent at
                            ' all.
                            If Val(File_To_DataTable.Rows(i).Item(4)) = 1 Then
                                If Val(File_To_DataTable.Rows(i).Item(7)) > 0 Then
                                    .OMaddData(64172, Val(File_To_DataTable.Rows(i).Item(7)))
                                Else
                                    .OMaddData(64172, "1")
                                End If
                            End If
                            .OMaddData(64170, Val(File_To_DataTable.Rows(i).Item(4)))
                            .OMaddData(64171, Val(File_To_DataTable.Rows(i).Item(5)))
                            If File_To_DataTable.Rows(i).Item(6) <> "" Then .OMaddData(64297, Math.Floor(Val(File_To_DataTable.Rows(i).Item(6))))
                            ' As in the first routine, column 8 is multiplied by 100, so 7.25 is
                            ' sent as 725.
                            If Trim(File_To_DataTable.Rows(i).Item(8)) <> "" Then .OMaddData(59351, Val(File_To_DataTable.Rows(i).Item(8)) * 100)
                            ' This layout has no product columns, so both product tags always take
                            ' their fixed defaults.
                            .OMaddData(64182, "MIS")
                            .OMaddData(54247, Trim(SourceUserId))
                            .OMaddData(64030, "CNC")
                            .OMaddData(64056, UserIdBroker)
                            Dim orq1 As OMRequest
                            ' Unlike the first routine, this call uses addRq with oRqcb and
                            ' Req_Cb_Obj_new, which are created once before the loop and shared by
                            ' every row.
                            orq1 = oNestNexusEngine.addRq(onm, oRqcb, Req_Cb_Obj_new)
                        End With   'end with request
                        onm = Nothing
                    End If 'chkvalidatedata
                End If 'valition error
            Next i
            WriteLog("Holdings With Collateral Qty - File Uploaded.", "")
        Catch ex As Exception
            ' Only the exception message is shown. Rows sent before the failure are not rolled
            ' back.
            MsgBox(ex.Message)
        End Try
    End Sub

End Module
