' Sends the rows already loaded into File_To_DataTable, one at a time, as messages to two engines,
' oTPlantEngine and oNestNexusEngine, for a haircut upload and for two kinds of fund lien upload.
' Each routine walks the rows from index 0, updates Progress_Bar for each row, and skips rows
' whose validation column holds "VALIDATE_ERROR". The haircut routine also rebuilds the shared
' HaircutDS/HaircutTable from the accepted ADD rows, and it maps the segment text to a field key
' through Get_segmentAccount. File_To_DataTable must be filled before any of these routines is
' called.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System
Imports System.IO

Imports Microsoft.Win32
Imports com.prideren.omne.ose
Imports com.prideren.omne.om
Imports System.Data.OleDb
Imports System.Data
Imports System.Data.SqlClient
Imports nest_file_uploader.nsNest_Net.modCallBack
Imports Microsoft.VisualBasic.FileIO
Imports nest_file_uploader.nsNest_Net.modDataValidation


Partial Module modRequest

#Region "Haircut Flat File Upload"
    ''' <summary>
    ''' Expected columns are 0 ISIN, 1 haircut, 2 segment, 3 action, 4 BSE code, 5 NSE code and 6
    ''' MCX code. Every valid row sends its haircut to each exchange that has a code. ADD or blank
    ''' rows are also stored in HaircutTable, and MODIFY rows also send one combined
    ''' om_set_scrip_haircut_fu request.
    ''' </summary>
    Public Sub ReqISINHaircutSegmentwise()
        Try

            Dim cliRq As New modCallBack.CRqCbDontStore
            Dim dummyo As New Object
            Dim i As Integer
            Dim count As Double
            Dim scripCode As Integer
            Dim Org_Scripcode As String

            'if(any problem, check the index on the dataset - it starts from 0 and not 1
            count = File_To_DataTable.Rows.Count
            Dim LoopEnd As Integer = File_To_DataTable.Rows.Count
            Dim HaircutChecked As Boolean
            Dim SegmentChecked As Boolean
            Dim InstrumentNameChecked As Boolean
            Dim ValidationSuccess As Boolean
            Dim ScripcodeChecked As Boolean
            Dim Haircutval As Double
            If HaircutDS IsNot Nothing Then
                HaircutDS = Nothing
            End If
            ' A new DataSet is built on each call, so the table only ever holds rows from the
            ' current file.
            HaircutDS = New DataSet("CollateralHaircut")
            HaircutTable = HaircutDS.Tables.Add("Hair_cut")


            ' Runs after HaircutTable exists and before the loop calls NewRow on it.
            HaircutGenerated()
            Dim newRow As DataRow
            Dim Validated_Token As String
            ' count is a Double and the loop runs from 0 to count - 1, so an empty table runs no
            ' iterations at all.
            For i = 0 To (count - 1)

                ' Lets the form repaint and handle input between rows, so the progress bar visibly
                ' advances during a long upload.
                System.Windows.Forms.Application.DoEvents()
                Progress_Bar(count, i + 1)
                Dim om As New OMNM
                Haircutval = 0

                ' Here the error marker is checked in column 1, the haircut column, not in column
                ' 0 as the fund lien routines do.
                If File_To_DataTable.Rows(i)(1) <> "VALIDATE_ERROR" Then

                    newRow = HaircutTable.NewRow

                    ' A row is stored only when at least one of the three exchange codes is
                    ' present. Any code that is blank is left unset in the new row.
                    If VB.UCase(File_To_DataTable.Rows(i)(3)) = "ADD" Or File_To_DataTable.Rows(i)(3) = "" Then
                        If (File_To_DataTable.Rows(i)(4) <> "" Or File_To_DataTable.Rows(i)(5) <> "" Or File_To_DataTable.Rows(i)(6) <> "") Then
                            If (File_To_DataTable.Rows(i)(5) <> "") Then
                                newRow("Token") = File_To_DataTable.Rows(i)(5)
                            End If
                            If (File_To_DataTable.Rows(i)(4) <> "") Then
                                newRow("Scripcode") = File_To_DataTable.Rows(i)(4)
                            End If
                            If (File_To_DataTable.Rows(i)(6) <> "") Then
                                newRow("MCXToken") = File_To_DataTable.Rows(i)(6)
                            End If
                            ' Val takes the leading number from the text, so "12.5" gives 12.5 and
                            ' non-numeric text gives 0.
                            newRow("Haircut") = Val(File_To_DataTable.Rows(i)(1))
                            newRow("Segment") = Trim(File_To_DataTable.Rows(i)(2))
                            newRow("ISIN") = Trim(File_To_DataTable.Rows(i)(0))

                            'Adding values to HaircutTable
                            HaircutTable.Rows.Add(newRow)

                        End If
                    End If
                    '-----------------------------------------
                    If (File_To_DataTable.Rows(i)(4) <> "") And (File_To_DataTable.Rows(i)(2) <> "MTF") Then
                        om = New OMNM
                        om.OMaddData(63001, "bse_cm")
                        om.OMaddData(10100, File_To_DataTable.Rows(i)(4))
                        ' The Integer key returned by the lookup is stored in a String, which
                        ' Option Strict Off allows. For example, "FO" becomes "41375" and is then
                        ' used as the field key for the haircut value.
                        Dim scripc As String = Get_segmentAccount(File_To_DataTable.Rows(i)(2))
                        om.OMaddData(scripc, Val(File_To_DataTable.Rows(i)(1)))
                        oTPlantEngine.sendMsg(om)
                        om = Nothing
                    End If
                    If (File_To_DataTable.Rows(i)(5) <> "") And (File_To_DataTable.Rows(i)(2) <> "MTF") Then
                        om = New OMNM
                        om.OMaddData(63001, "nse_cm")
                        om.OMaddData(10100, File_To_DataTable.Rows(i)(5))
                        Dim scripc As String = Get_segmentAccount(File_To_DataTable.Rows(i)(2))
                        om.OMaddData(scripc, Val(File_To_DataTable.Rows(i)(1)))
                        oTPlantEngine.sendMsg(om)
                        om = Nothing
                    End If
                    If (File_To_DataTable.Rows(i)(6) <> "") And (File_To_DataTable.Rows(i)(2) <> "MTF") Then
                        om = New OMNM
                        om.OMaddData(63001, "mcx_cm")
                        om.OMaddData(10100, File_To_DataTable.Rows(i)(6))
                        Dim scripc As String = Get_segmentAccount(File_To_DataTable.Rows(i)(2))
                        om.OMaddData(scripc, Val(File_To_DataTable.Rows(i)(1)))
                        oTPlantEngine.sendMsg(om)
                        om = Nothing
                    End If
                    ' For MODIFY, all present exchanges are packed into one request in BSE, NSE,
                    ' MCX order, so the same keys 63001/10100 can appear more than once in the
                    ' message. MTF rows are sent here too, flagged with field 64030.
                    If VB.UCase(File_To_DataTable.Rows(i)(3)) = "MODIFY" Then
                        'BSE  connection
                        Dim cliRqs As New OMRequest("om_set_scrip_haircut_fu")
                        Dim om1 As New OMNM((cliRqs.OMgetRqMsg))
                        If (File_To_DataTable.Rows(i)(4) <> "") Then
                            om1.OMaddData(63001, "bse_cm")
                            om1.OMaddData(10100, File_To_DataTable.Rows(i)(4))
                            Dim scripc As String = Get_segmentAccount(File_To_DataTable.Rows(i)(2))
                            om1.OMaddData(scripc, Val(File_To_DataTable.Rows(i)(1)))
                        End If
                        If (File_To_DataTable.Rows(i)(5) <> "") Then
                            om1.OMaddData(63001, "nse_cm")
                            om1.OMaddData(10100, File_To_DataTable.Rows(i)(5))
                            Dim scripc As String = Get_segmentAccount(File_To_DataTable.Rows(i)(2))
                            om1.OMaddData(scripc, Val(File_To_DataTable.Rows(i)(1)))
                        End If
                        If (File_To_DataTable.Rows(i)(6) <> "") Then
                            om1.OMaddData(63001, "mcx_cm")
                            om1.OMaddData(10100, File_To_DataTable.Rows(i)(6))
                            Dim scripc As String = Get_segmentAccount(File_To_DataTable.Rows(i)(2))
                            om1.OMaddData(scripc, Val(File_To_DataTable.Rows(i)(1)))
                        End If
                        If (File_To_DataTable.Rows(i)(2) = "MTF") Then
                            om1.OMaddData(64030, File_To_DataTable.Rows(i)(2))
                        End If
                        om1.OMaddData(54247, VB.Trim(SourceUserId))
                        ' Sent without storing the request, using the CRqCbDontStore callback
                        ' created before the loop.
                        Dim Rqs As OMRequest = oNestNexusEngine.addRqDontStore(om1, cliRq, dummyo)
                        om1 = Nothing
                    End If

                End If

            Next
            ' Marks every added row as unchanged, so HaircutTable holds no pending changes once
            ' the loop finishes.
            HaircutTable.AcceptChanges()

            ' LoopEnd is the full row count, including rows that were skipped as VALIDATE_ERROR.
            WriteLog("File Uploaded." & LoopEnd & " Rows Updated", "Sucess")

        Catch ex As Exception
            ' Any exception ends the whole loop, and messages already sent for earlier rows are
            ' not undone.
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' CASH and MTF share 64172, FO maps to 41375 and CUR to 41483. Any other text falls through to
    ''' the end of the function and returns the Integer default of 0.
    ''' </summary>
    Private Function Get_segmentAccount(ByVal segment_acount As String) As Integer
        Try
            If (segment_acount = "CASH") Or (segment_acount = "MTF") Then
                Return 64172
            ElseIf segment_acount = "FO" Then
                Return 41375
            ElseIf segment_acount = "CUR" Then
                Return 41483
            End If

        Catch ex As Exception
            MsgBox("Get_segmentAccount " & ex.Message)
        End Try

    End Function

#End Region

    ''' <summary>
    ''' sRequestStatus chooses the status fields. "Request_Sent" sends "-" in 30011, while "Success"
    ''' adds a "Lien:" value from column 2 and sends column 4 in 30011. Any other value sends only
    ''' the common fields. Each message goes out through sendMsg, so this routine waits for no
    ''' reply.
    ''' </summary>
    Public Function ReqFundLienUploadBank(ByVal sRequestStatus As String)
        Try

            Dim CliRqc As New CRqCbNoResponseNeeded
            Dim dummy As New Object
            Dim strDD_MM_YYYY As String()

            Dim i As Integer
            Dim count As Double
            'if(any problem, check the index on the dataset - it starts from 0 and not 1
            Dim LoopStart As Integer = 0
            Dim LoopEnd As Integer = File_To_DataTable.Rows.Count
            count = File_To_DataTable.Rows.Count
            For i = LoopStart To LoopEnd - 1
                Progress_Bar(count, i + 1)

                'Define the request
                If File_To_DataTable.Rows(i)(0) <> "VALIDATE_ERROR" Then

                    Dim om As New OMNM
                    If sRequestStatus = "Request_Sent" Then
                        om.OMaddData(54211, "bank trans")
                        om.OMaddData(13004, "Hold Request sent")
                        om.OMaddData(54288, "holdfunds")
                        om.OMaddData(20001, "No")
                        om.OMaddData(10303, "Request_Sent")
                        om.OMaddData(30011, "-")
                    ElseIf sRequestStatus = "Success" Then
                        om.OMaddData(54211, "bank trans")
                        om.OMaddData(13004, "Hold Success")
                        om.OMaddData(54288, "holdfunds")
                        om.OMaddData(20001, "No")
                        om.OMaddData(10303, "Success")
                        om.OMaddData(20008, "Lien:" & VB.Trim(File_To_DataTable.Rows(i)(2)))
                        om.OMaddData(30011, VB.Trim(VB.Trim(File_To_DataTable.Rows(i)(4))))
                    End If

                    Dim strBANK_NAME As String = ""
                    ' The bank name is read from configuration again for every row, so all rows
                    ' carry whatever value the lookup returns at that moment.
                    fetche_config_value("BANK_NAME", strBANK_NAME)
                    om.OMaddData(64911, strBANK_NAME)

                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        ' The client code is trimmed and upper-cased, so " ab12 " becomes "AB12".
                        ' When the form checkbox is set, BrokerCode is appended after a hyphen.
                        om.OMaddData(54001, VB.UCase(VB.Trim(File_To_DataTable.Rows(i)(1))) & "-" & BrokerCode)
                    Else
                        om.OMaddData(54001, VB.UCase(VB.Trim(File_To_DataTable.Rows(i)(1))))
                    End If

                    om.OMaddData(30028, VB.Trim(File_To_DataTable.Rows(i)(2)))

                    Dim strDate As String
                    ' The date in column 3 passes through getDateBOE before it is sent in field
                    ' 49148.
                    strDate = (getDateBOE(VB.Trim(File_To_DataTable.Rows(i)(3))))
                    om.OMaddData(49148, strDate)
                    ' Column 5 is sent under two keys, 54226 and 30019.
                    om.OMaddData(54226, VB.Trim(File_To_DataTable.Rows(i)(5)))
                    om.OMaddData(30019, VB.Trim(File_To_DataTable.Rows(i)(5)))
                    om.OMaddData(63002, VB.Trim(File_To_DataTable.Rows(i)(6)))
                    om.OMaddData(64953, VB.Trim(File_To_DataTable.Rows(i)(7)))
                    om.OMaddData(31003, VB.Trim(SourceUserId))
                    om.OMaddData(54247, VB.Trim(SourceUserId))
                    ' Field 32760 carries the row position and the total, so the third row of ten
                    ' sends "2,10".
                    om.OMaddData(32760, i & "," & count)
                    oNestNexusEngine.sendMsg(om)
                    om = Nothing

                End If

            Next

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sends one rs_validate_update_lien request per valid row through addRq, passing the same
    ''' CRqCb_Response_count_FundLienUploadBank callback object for every row.
    ''' </summary>
    Public Function ReqPay_in_FundLienUploadBank()
        Try
            Dim cliRqc As New CRqCb_Response_count_FundLienUploadBank
            Dim dummy As New Object
            Dim strDD_MM_YYYY As String()
            Dim i As Integer
            Dim count As Double
            'if(any problem, check the index on the dataset - it starts from 0 and not 1

            Dim LoopStart As Integer = 0
            Dim LoopEnd As Integer = File_To_DataTable.Rows.Count
            count = File_To_DataTable.Rows.Count
            For i = LoopStart To LoopEnd - 1
                Progress_Bar(count, i + 1)

                'Define the request
                If File_To_DataTable.Rows(i)(0) <> "VALIDATE_ERROR" Then
                    Dim cliRq As New OMRequest("rs_validate_update_lien")
                    Dim om As New OMNM((cliRq.OMgetRqMsg))

                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        om.OMaddData(54001, VB.UCase(VB.Trim(File_To_DataTable.Rows(i)(1))) & "-" & BrokerCode)
                    Else
                        ' Both branches send the client code trimmed and upper-cased, and only the
                        ' checkbox branch appends the broker code.
                        om.OMaddData(54001, VB.Trim(VB.UCase(VB.Trim(File_To_DataTable.Rows(i)(1)))))
                    End If
                    om.OMaddData(41363, VB.Trim(VB.Trim(File_To_DataTable.Rows(i)(2))))

                    ' Column 6 is optional here and field 63002 is left out when it is blank,
                    ' whereas ReqFundLienUploadBank always sends it.
                    If VB.Trim(File_To_DataTable.Rows(i)(6)) <> "" Then
                        om.OMaddData(63002, VB.Trim(File_To_DataTable.Rows(i)(6)))
                    End If

                    om.OMaddData(54247, VB.Trim(SourceUserId))

                    ' The "i,count" position travels with each request, just as it does in
                    ' ReqFundLienUploadBank.
                    om.OMaddData(32760, i & "," & count)
                    Dim Rq As OMRequest = oNestNexusEngine.addRq(om, cliRqc, dummy)
                    om = Nothing
                End If

            Next

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function


End Module
