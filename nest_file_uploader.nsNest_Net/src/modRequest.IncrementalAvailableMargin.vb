' Turns each row of the uploaded table into a message for the "om_validate_update_payin_payout"
' request and queues it with the engine, with every message sharing one response callback and one
' cookie object. The row's id comes from column 0 and goes under the field chosen by strType, with
' the broker code appended when the form's checkbox is ticked. Columns 2 to 4 are added only when
' column 5's count reaches them.
Option Strict Off
Option Explicit On

Imports com.prideren
Imports com.prideren.omne
Imports com.prideren.omne.om
Imports com.prideren.omne.ose

Module modRequest


    Function ReqIncrementalAvailableMargin_Dataset(ByVal strType As String)


        Try

            Dim theResponseCallBack As New CRqCb_Response_count

            Dim ptrCookie As Object
            ptrCookie = New Object


            Dim thTotRows As Integer
            thTotRows = File_To_DataTable.Rows.Count

            Dim QTY_Temp As Integer
            Dim QTY As Double
            QTY_Temp = File_To_DataTable.Rows.Count
            QTY = thTotRows

            Dim theRequest As OMRequest
            theRequest = New OMRequest("om_validate_update_payin_payout")
            For AA = 0 To thTotRows - 1

                ' Reports the 1-based row, so the first of 10 rows shows as 1 of 10.
                Progress_Bar(QTY, AA + 1)

                Dim theUser As OMNM
                ' Each row gets a fresh message taken from the single request built before the
                ' loop.
                theUser = New OMNM(theRequest.OMgetRqMsg())


                ' Any strType other than these two adds no id field, but the row is still sent.
                If strType = "AccountId" Then
                    If theFileUploadForm.chkPostFixBroker.Checked = True Then

                        theUser.OMaddData(54001, Trim(UCase(File_To_DataTable.Rows(AA).Item(0))) + "-" + BrokerCode)
                    Else
                        theUser.OMaddData(54001, Trim(UCase(File_To_DataTable.Rows(AA).Item(0))))
                    End If

                ElseIf strType = "UserId" Then
                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        theUser.OMaddData(31003, Trim(File_To_DataTable.Rows(AA).Item(0)) + "-" + BrokerCode)
                    Else
                        theUser.OMaddData(31003, Trim(File_To_DataTable.Rows(AA).Item(0)))
                    End If

                End If
                theUser.OMaddData(64191, Trim(File_To_DataTable.Rows(AA).Item(1)))

                ' A count of 3 in column 5 adds columns 2 and 3 but not 4, and blank values are
                ' skipped.
                If File_To_DataTable.Rows(AA).Item(5) >= 2 Then
                    If Trim(File_To_DataTable.Rows(AA).Item(2)) <> "" Then
                        theUser.OMaddData(10101, Trim(File_To_DataTable.Rows(AA).Item(2)))
                    End If
                End If

                If File_To_DataTable.Rows(AA).Item(5) >= 3 Then
                    If Trim(File_To_DataTable.Rows(AA).Item(3)) <> "" Then
                        theUser.OMaddData(63002, Trim(File_To_DataTable.Rows(AA).Item(3)))
                    End If
                End If


                If File_To_DataTable.Rows(AA).Item(5) >= 4 Then
                    If Trim(File_To_DataTable.Rows(AA).Item(4)) <> "" Then
                        theUser.OMaddData(64030, Trim(File_To_DataTable.Rows(AA).Item(4)))
                    End If
                End If

                theUser.OMaddData(54247, Trim(SourceUserId))
                ' Holds the zero-based index and total, so rows of a 10-row file run from "0,10"
                ' to "9,10".
                theUser.OMaddData(32760, CStr(AA) + "," + CStr(thTotRows))


                ' The returned request is not used, and replies come through the shared callback.
                Dim theRqe As OMRequest = oNestNexusEngine.addRq(theUser, theResponseCallBack, ptrCookie)

                theUser = Nothing

            Next

        Catch ex As Exception
            ' An exception stops the remaining rows, but rows already queued stay queued.
            MsgBox(ex.Message)
        End Try

    End Function

End Module
