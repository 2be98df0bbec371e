' Decides for each uploaded row that passed validation whether its lien deletion is due, then
' submits one delete-lien request per due row. The first pass compares the row's arrival date in
' column 8 with today and a configured cut-off time, and rewrites column 0 to "TRUE" or "FALSE".
' The second pass reads only that flag. Both passes share File_To_DataTable, and delete_lien_count
' records how many rows were due. Any exception stops the remaining rows and is shown in a message
' box.
Imports nest_file_uploader.nsNest_Net.modGeneral
Imports nest_file_uploader.nsNest_Net.modXml
Imports com.prideren

Partial Module modRequest

    Function ReqDeleteLien()

        Dim oRqCb As modCallBack.CRqCb_Response_count_DeleteLien
        Dim oContext
        Dim oRq As omne.om.OMRequest
        Dim datarows() As String
        Try
            oRqCb = New modCallBack.CRqCb_Response_count_DeleteLien
            oContext = New Object
            Dim total_rows_int As Integer
            Dim i As Integer
            Dim total_rows As Integer
            total_rows_int = File_To_DataTable.Rows.Count
            total_rows = File_To_DataTable.Rows.Count
            Dim total_rows_lng As Double
            total_rows_lng = total_rows_int
            ' Reset to zero before any request of this run is submitted.
            resp_count_delete = 0
            Dim total_run As New Integer
            Dim total_skip As New Integer
            Dim trigger As Boolean = False
            WriteLog("Delete Lien: Total number of rows for Delete Lien: " & total_rows_int, "")
            Dim cfg_time_str As String = ""
            fetche_config_value("DELETE_LIEN_TIME", cfg_time_str)
            Dim sys_date As Date = Now.Date
            Dim sys_date_minus_one As Date = DateAdd(DateInterval.Day, -1, Now.Date)
            ' The setting must split on ":" into at least three numeric parts (hours, minutes,
            ' seconds). Otherwise CInt or indexing throws, and nothing is sent.
            Dim cfg_time_arr() As String = cfg_time_str.Split(":")
            Dim kyc_arrival_cfg_time As Date = New Date(sys_date.Year, sys_date.Month, sys_date.Day, CInt(cfg_time_arr(0)), CInt(cfg_time_arr(1)), CInt(cfg_time_arr(2)))
            For i = 0 To total_rows_int - 1
                ' Rows marked VALIDATE_ERROR are neither counted nor rewritten, so they keep their
                ' marker for the second pass.
                If File_To_DataTable.Rows(i)(0) <> "VALIDATE_ERROR" Then
                    trigger = False
                    Dim kyc_arrival_date_arr() As String = CStr(File_To_DataTable.Rows(i)(8)).Split("-")
                    ' Column 8 is split on "-" and read in year, month, day order.
                    Dim kyc_arrival_date As Date = New Date(CInt(kyc_arrival_date_arr(0)), CInt(kyc_arrival_date_arr(1)), CInt(kyc_arrival_date_arr(2)))
                    ' With a cut-off of 18:30:00, a row dated before today is always due. A row
                    ' dated today is due only when the run starts at or after 18:30 today. A
                    ' future-dated row is skipped.
                    If kyc_arrival_date < sys_date Then
                        trigger = True
                        File_To_DataTable.Rows(i)(0) = "TRUE"
                    ElseIf kyc_arrival_date = sys_date Then
                        If Now >= kyc_arrival_cfg_time Then
                            trigger = True
                            File_To_DataTable.Rows(i)(0) = "TRUE"
                        End If
                    End If
                    If trigger Then
                        total_run += 1
                    ElseIf Not trigger Then
                        total_skip += 1
                        File_To_DataTable.Rows(i)(0) = "FALSE"
                    End If
                End If
            Next
            WriteLog("Delete Lien: Total Number of rows send to Delete Lien " & total_run, "")
            WriteLog("Delete Lien: Total Number of rows not send to Delete Lien " & total_skip, "")
            ' Holds the number of rows flagged "TRUE", not the number of rows read.
            delete_lien_count = total_run

            For i = 0 To total_rows_int - 1
                ' Progress advances for every row, including skipped and invalid ones.
                Progress_Bar(total_rows_lng, i + 1)
                If File_To_DataTable.Rows(i)(0) <> "VALIDATE_ERROR" And File_To_DataTable.Rows(i)(0) = "TRUE" Then
                    oRq = New omne.om.OMRequest("om_fund_delete_lien_fu")
                    Dim OMNM As New omne.om.OMNM(oRq.OMgetRqMsg)
                    If theFileUploadForm.chkPostFixBroker.Checked Then
                        ' The account id is upper-cased and trimmed, and gets a "-" plus the
                        ' broker code when the form's checkbox is ticked.
                        OMNM.OMaddData(54001, UCase(Trim(File_To_DataTable.Rows(i)(1))) & "-" & BrokerCode)
                    Else
                        OMNM.OMaddData(54001, UCase(Trim(File_To_DataTable.Rows(i)(1))))
                    End If
                    OMNM.OMaddData(30028, Trim(File_To_DataTable.Rows(i)(2)))
                    ' The segment field is added only when column 6 is non-blank.
                    If Trim(File_To_DataTable.Rows(i)(6)) <> "" Then
                        OMNM.OMaddData(63002, Trim(File_To_DataTable.Rows(i)(6)))
                    End If
                    OMNM.OMaddData(64953, Trim(File_To_DataTable.Rows(i)(7)))
                    OMNM.OMaddData(31003, Trim(SourceUserId))
                    OMNM.OMaddData(54247, Trim(SourceUserId))
                    ' Free-text description built from the untrimmed segment and bank account
                    ' columns.
                    OMNM.OMaddData(32760, "AccountId : " & UCase(Trim(File_To_DataTable.Rows(i)(1))) & ", Segment : " & File_To_DataTable.Rows(i)(6) & ", BankAccountNo :" & File_To_DataTable.Rows(i)(7))

                    ' One callback object and one context object are shared by every request of this run.
                    oRq = oNestNexusEngine.addRq(OMNM, oRqCb, oContext)
                    OMNM = Nothing
                End If
            Next
        Catch exception As Exception
            ' Requests already submitted before the failure are not withdrawn.
            MsgBox(exception.Message)
        End Try
    End Function
End Module
