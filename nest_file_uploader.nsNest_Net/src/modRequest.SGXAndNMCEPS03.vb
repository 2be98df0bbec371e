' Turns each validated line in the upload form's list box into one position request message and
' queues it on oNestNexusEngine for the exchange chosen by the caller. Two line layouts are
' handled: comma-separated lines with a month-letter contract code built from prefix and expiry
' (the SGX functions), and pipe-separated lines carrying a ready contract code and a signed
' quantity (the nmce functions). Every function follows the same path: read lstValidationFine,
' report progress through Progress_Bar, fill a fresh OMNM from one OMRequest template with
' numbered fields, and pass it to addRq with a callback object. The _cf variants use
' CRqCbNoResponseNeeded instead of CRqCb and tag field 54211 with "cf pos" instead of "NP". All
' four read module-level state: theFileUploadForm, BrokerCode, SourceUserId, UserIdBroker, and
' they reset strRemarks.
Imports System.Windows.Forms
Imports System.Net.Mail
Imports com.prideren.omne.om
Imports com.prideren.omne.ose
Imports com.prideren.omne.om.Utility
Imports nest_file_uploader.nsNest_Net.modGeneral
Imports nest_file_uploader.nsNest_Net.modCallBack
Imports System.IO
Imports Microsoft.VisualBasic
Partial Module modRequest

    ''' <summary>
    ''' Skips rows whose quantity is zero, counting them in errCount, and queues every other row
    ''' with a CRqCb callback. An exception is shown in a message box and ends the loop, but rows
    ''' queued before it stay queued. There is no Return, so the function yields Nothing.
    ''' </summary>
    Function ReqSGXPS03File()
        Try
            Dim CRqCb03 As New CRqCb
            Dim UserDat As New Object

            Dim RowCount As Integer

            Dim sContractCode As String

            Dim A As Double

            'Set the value of RowCount with Number of entries in list Box'
            RowCount = theFileUploadForm.lstValidationFine.Items.Count
            ' Progress_Bar receives this total as a Double together with the 1-based number of the
            ' current row.
            A = theFileUploadForm.lstValidationFine.Items.Count

            ' strRemarks is module-level state and is cleared at the start of every upload.
            strRemarks = ""

            ' oReq serves only as a template; each row builds a new OMNM from OMgetRqMsg, so no
            ' field from one row carries into the next.
            Dim oReq = New OMRequest("om_publish_cf_positions_fu")
            Dim rowRec, totalRowPlus As Integer
            Dim FO_posline As String
            Dim Pos_transaction As Integer
            Dim sMonthCode As String
            Dim errCount As Integer

            errCount = 0


            For rowRec = 0 To RowCount - 1
                Progress_Bar(A, rowRec + 1)


                Dim oNm1 As New OMNM(oReq.OMgetRqMsg) ' Create Message
                FO_posline = theFileUploadForm.lstValidationFine.Items.Item(rowRec)

                ' Indexes used: 0 line id, 1 account, 4 contract prefix, 5 expiry, 10 side, 11
                ' quantity, 12 value multiplier; a line with fewer than 13 fields raises an
                ' exception that the Try turns into a message box.
                Dim arrTranLine() As String = Split(FO_posline, ",")

                ' Val gives 0 for empty or non-numeric text, so such quantities are counted as
                ' errors and skipped as well.
                If Val(arrTranLine(11)) = 0 Then
                    errCount = errCount + 1
                Else
                    Dim arrExp() As String = Split(arrTranLine(5), "-")
                    sMonthCode = ""

                    ' A month letter is added only when the expiry has exactly one "-" and its
                    ' second part is a known month name; otherwise sMonthCode stays empty.
                    If UBound(arrExp) = 1 Then
                        Select Case UCase(arrExp(1))
                            Case "JAN"
                                sMonthCode = "F"
                            Case "FEB"
                                sMonthCode = "G"
                            Case "MAR"
                                sMonthCode = "H"
                            Case "APR"
                                sMonthCode = "J"
                            Case "MAY"
                                sMonthCode = "K"
                            Case "JUN"
                                sMonthCode = "M"
                            Case "JUL"
                                sMonthCode = "N"
                            Case "AUG"
                                sMonthCode = "Q"
                            Case "SEP"
                                sMonthCode = "U"
                            Case "OCT"
                                sMonthCode = "V"
                            Case "NOV"
                                sMonthCode = "X"
                            Case "DEC"
                                sMonthCode = "Z"
                        End Select
                    End If


                    ' Example: prefix " IU " and expiry "24-MAR" give "IU" & "H" & "24" = "IUH24";
                    ' with no dash the whole expiry text follows the prefix.
                    sContractCode = Trim(arrTranLine(4)) & sMonthCode & arrExp(0)
                    ' The multiplier is 1000 for IU and 100 for IN. Any other prefix leaves 0, so
                    ' its value fields become 0 while its quantity is still sent.
                    Pos_transaction = 0
                    If Trim(arrTranLine(4)) = "IU" Then
                        Pos_transaction = 1000
                    Else
                        If Trim(arrTranLine(4)) = "IN" Then
                            Pos_transaction = 100
                        End If
                    End If
                    ' With the box checked the account gets "-" & BrokerCode appended and keeps
                    ' its case; unchecked, it is uppercased with no suffix.
                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        oNm1.OMaddData(54001, Trim(arrTranLine(1)) & "-" & BrokerCode)
                        oNm1.OMaddData(64050, "account" & "-" & Trim(arrTranLine(1)) & "-" & BrokerCode)
                    Else
                        oNm1.OMaddData(54001, Trim(UCase(arrTranLine(1))))
                        oNm1.OMaddData(64050, "account" & "-" & Trim(UCase(arrTranLine(1))))
                    End If
                    oNm1.OMaddData(63001, "sgx_fo")

                    oNm1.OMaddData(10100, Trim(sContractCode))
                    ' Side "B" fills the buy pair 54041/54043 and zeroes the sell pair; e.g. IU,
                    ' quantity 5, multiplier field 20 gives 54041=5 and 54043=5*20*1000=100000. A
                    ' side other than B or S sends zeros in all four.
                    If Trim(arrTranLine(10)) = "B" Then
                        oNm1.OMaddData(54041, Val(arrTranLine(11)))
                        oNm1.OMaddData(54043, Val(arrTranLine(11)) * Val(arrTranLine(12)) * Pos_transaction)
                    Else
                        oNm1.OMaddData(54041, "0")
                        oNm1.OMaddData(54043, "0")
                    End If

                    If Trim(arrTranLine(10)) = "S" Then
                        oNm1.OMaddData(54042, Val(arrTranLine(11)))
                        oNm1.OMaddData(54044, Val(arrTranLine(11)) * Val(arrTranLine(12)) * Pos_transaction)
                    Else
                        oNm1.OMaddData(54042, "0")
                        oNm1.OMaddData(54044, "0")
                    End If

                    oNm1.OMaddData(64030, theFileUploadForm.cmbProductCode.Text)

                    oNm1.OMaddData(54211, "NP")
                    ' The date is taken when each row is built, not once per upload.
                    oNm1.OMaddData(50100, getDateBOE(Now))

                    'New Field , check for a new message

                    oNm1.OMaddData(63059, "1")

                    oNm1.OMaddData(54247, Trim(SourceUserId))
                    oNm1.OMaddData(64056, UserIdBroker)


                    ' Carries line id, zero-based row index and total row count, e.g. "T1,3,10"
                    ' for the fourth of ten rows.
                    oNm1.OMaddData(32760, Trim(arrTranLine(0)) & "," & rowRec & "," & RowCount) 'Adding Line No
                    totalRowPlus = totalRowPlus + 1

                    ' Every row of this upload shares the same CRqCb03 callback and UserDat
                    ' object.
                    Dim oRp5 As OMRequest = oNestNexusEngine.addRq(oNm1, CRqCb03, UserDat)

                    oNm1 = Nothing
                End If
            Next
            ' Only the skipped zero-quantity rows are logged; queued rows are not counted in the
            ' log.
            If errCount > 0 Then
                WriteLog("Buy and Sell Qty are ZERO in " & errCount & " rows", "")
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Parses and maps rows the same way as ReqSGXPS03File, but with a CRqCbNoResponseNeeded
    ''' callback, "cf pos" in 54211 and no 32760 line-number field. The account is uppercased in
    ''' both branches. With no Try, an exception from a short line or from addRq goes to the caller.
    ''' </summary>
    Function ReqSGXPS03File_cf()

        Dim CRqCb04 As New CRqCbNoResponseNeeded
        Dim UserDat As New Object

        Dim RowCount As Integer

        Dim sContractCode As String

        Dim A As Double

        'Set the value of RowCount with Number of entries in list Box'
        RowCount = theFileUploadForm.lstValidationFine.Items.Count
        A = theFileUploadForm.lstValidationFine.Items.Count

        strRemarks = ""
        Dim oReq = New OMRequest("om_publish_cf_positions_fu")
        Dim rowRec As Integer
        Dim FO_posline As String
        Dim Pos_transaction As Integer
        Dim sMonthCode As String

        ' positionCount counts the rows queued; errCount counts the zero-quantity rows skipped.
        Dim errCount, positionCount As Integer

        positionCount = 0

        errCount = 0
        For rowRec = 0 To RowCount - 1
            Progress_Bar(A, rowRec + 1)


            Dim oNm1 As New OMNM(oReq.OMgetRqMsg) ' Create Message
            FO_posline = theFileUploadForm.lstValidationFine.Items.Item(rowRec)

            Dim arrTranLine() As String = Split(FO_posline, ",")

            ' The same zero-quantity rule applies: empty or non-numeric text also counts as zero.
            If Val(arrTranLine(11)) = 0 Then
                errCount = errCount + 1
            Else
                Dim arrExp() As String = Split(arrTranLine(5), "-")
                sMonthCode = ""

                If UBound(arrExp) = 1 Then
                    Select Case UCase(arrExp(1))
                        Case "JAN"
                            sMonthCode = "F"
                        Case "FEB"
                            sMonthCode = "G"
                        Case "MAR"
                            sMonthCode = "H"
                        Case "APR"
                            sMonthCode = "J"
                        Case "MAY"
                            sMonthCode = "K"
                        Case "JUN"
                            sMonthCode = "M"
                        Case "JUL"
                            sMonthCode = "N"
                        Case "AUG"
                            sMonthCode = "Q"
                        Case "SEP"
                            sMonthCode = "U"
                        Case "OCT"
                            sMonthCode = "V"
                        Case "NOV"
                            sMonthCode = "X"
                        Case "DEC"
                            sMonthCode = "Z"
                    End Select
                End If


                ' The contract code is built as in ReqSGXPS03File, e.g. "IN", "JUN" and "25" give
                ' "INM25".
                sContractCode = Trim(arrTranLine(4)) & sMonthCode & arrExp(0)
                Pos_transaction = 0
                If Trim(arrTranLine(4)) = "IU" Then
                    Pos_transaction = 1000
                Else
                    If Trim(arrTranLine(4)) = "IN" Then
                        Pos_transaction = 100
                    End If
                End If
                If theFileUploadForm.chkPostFixBroker.Checked = True Then
                    oNm1.OMaddData(54001, Trim(UCase(arrTranLine(1))) & "-" & BrokerCode)
                    oNm1.OMaddData(64050, "account" & "-" & Trim(UCase(arrTranLine(1))) & "-" & BrokerCode)
                Else
                    oNm1.OMaddData(54001, Trim(UCase(arrTranLine(1))))
                    oNm1.OMaddData(64050, "account" & "-" & Trim(UCase(arrTranLine(1))))

                End If

                oNm1.OMaddData(63001, "sgx_fo")

                oNm1.OMaddData(10100, Trim(sContractCode))
                ' Only "B" and "S" fill a pair; the other pair is sent as "0".
                If Trim(arrTranLine(10)) = "B" Then
                    oNm1.OMaddData(54041, Val(arrTranLine(11)))
                    oNm1.OMaddData(54043, Val(arrTranLine(11)) * Val(arrTranLine(12)) * Pos_transaction)
                Else
                    oNm1.OMaddData(54041, "0")
                    oNm1.OMaddData(54043, "0")
                End If

                If Trim(arrTranLine(10)) = "S" Then
                    oNm1.OMaddData(54042, Val(arrTranLine(11)))
                    oNm1.OMaddData(54044, Val(arrTranLine(11)) * Val(arrTranLine(12)) * Pos_transaction)
                Else
                    oNm1.OMaddData(54042, "0")
                    oNm1.OMaddData(54044, "0")
                End If

                oNm1.OMaddData(64030, theFileUploadForm.cmbProductCode.Text)
                ' "cf pos" is the only value in this function's 54211 field that differs from
                ' ReqSGXPS03File's "NP".
                oNm1.OMaddData(54211, "cf pos")
                oNm1.OMaddData(50100, getDateBOE(Now))

                'New Field , check for a new message

                oNm1.OMaddData(63059, "1")

                oNm1.OMaddData(54247, Trim(SourceUserId))

                oNm1.OMaddData(64056, UserIdBroker)
                positionCount = positionCount + 1
                Dim oRp5 As OMRequest = oNestNexusEngine.addRq(oNm1, CRqCb04, UserDat)

            End If
            ' The message reference is dropped for skipped rows as well as for queued ones.
            oNm1 = Nothing
        Next

    End Function

    ''' <summary>
    ''' Reads pipe-separated rows and queues each with a CRqCb callback, with no zero-quantity
    ''' skipping: a zero quantity is sent with all four buy/sell fields "0". The contract code comes
    ''' straight from the line, and the product code comes from the line rather than the combo box.
    ''' </summary>
    Function ReqnmcePS03File()
        Try
            Dim CRqCb02 As New CRqCb
            Dim UserDat As New Object

            Dim RowCount As Integer

            Dim A As Double

            'Set the value of RowCount with Number of entries in list Box'
            RowCount = theFileUploadForm.lstValidationFine.Items.Count
            A = theFileUploadForm.lstValidationFine.Items.Count

            strRemarks = ""

            Dim oReq = New OMRequest("om_publish_cf_positions_fu")
            Dim rowRec As Integer
            Dim FO_posline As String
            Dim count1, cnt2 As Integer

            count1 = 0
            cnt2 = 0


            For rowRec = 0 To RowCount - 1
                Progress_Bar(A, rowRec + 1)


                Dim oNm1 As New OMNM(oReq.OMgetRqMsg) ' Create Message
                FO_posline = theFileUploadForm.lstValidationFine.Items.Item(rowRec)

                ' Indexes used: 4 account, 6 contract code, 7 signed quantity, 8 value multiplier,
                ' 9 product code; a line with fewer than 10 fields raises an exception that is
                ' shown in a message box.
                Dim arrTranLine() As String = Split(FO_posline, "|")
                If theFileUploadForm.chkPostFixBroker.Checked = True Then
                    oNm1.OMaddData(54001, Trim(UCase(arrTranLine(4))) & "-" & BrokerCode)
                    oNm1.OMaddData(64050, "account" & "-" & Trim(UCase(arrTranLine(4))) & "-" & BrokerCode)
                Else
                    oNm1.OMaddData(54001, Trim(UCase(arrTranLine(4))))
                    oNm1.OMaddData(64050, "account" & "-" & Trim(UCase(arrTranLine(4))))

                End If

                oNm1.OMaddData(63001, "nmc_fo")

                oNm1.OMaddData(10100, Trim(arrTranLine(6)))
                ' The sign of the quantity picks the side, and the multiplier is always 100. For
                ' example, -3 with field 8 "50" gives sell 54042=3 and 54044=3*50*100=15000, with
                ' the buy pair "0".
                If Val(arrTranLine(7)) > 0 Then
                    oNm1.OMaddData(54041, Val(arrTranLine(7)))
                    oNm1.OMaddData(54043, Val(arrTranLine(7)) * Val(arrTranLine(8)) * 100)
                Else
                    oNm1.OMaddData(54041, "0")
                    oNm1.OMaddData(54043, "0")
                End If
                If Val(arrTranLine(7)) < 0 Then
                    oNm1.OMaddData(54042, Val(arrTranLine(7)) * -1)
                    ' Multiplying the text by -1 converts it to a number first, so the sell value
                    ' is positive.
                    oNm1.OMaddData(54044, Val(arrTranLine(7) * -1) * Val(arrTranLine(8)) * 100)
                Else
                    oNm1.OMaddData(54042, "0")
                    oNm1.OMaddData(54044, "0")
                End If

                ' The product code is taken from each line, so rows in one upload can carry
                ' different products.
                oNm1.OMaddData(64030, Trim(arrTranLine(9)))
                oNm1.OMaddData(54211, "NP")
                oNm1.OMaddData(50100, getDateBOE(Now))

                'New Field , check for a new message

                oNm1.OMaddData(63059, "1")

                oNm1.OMaddData(64056, UserIdBroker)

                oNm1.OMaddData(54247, Trim(SourceUserId))
                ' The first part of this field is the account, not a line id, followed by the row
                ' index and the row count.
                oNm1.OMaddData(32760, Trim(arrTranLine(4)) & "," & rowRec & "," & RowCount) 'Adding Line No
                count1 = count1 + 1
                Dim oRp8 As OMRequest = oNestNexusEngine.addRq(oNm1, CRqCb02, UserDat)

                oNm1 = Nothing

            Next
            ' count1 grows for every row, so this log entry appears only when the list box was
            ' empty.
            If count1 = 0 Then
                WriteLog("PS03 File Upload - NCDEX : " & count1 & "  Records Uploaded", "")
            End If
            If cnt2 > 0 Then
                WriteLog("PS03 File Upload - NCDEX : Both Buy Qty and Sell Qty are ZERO: " & cnt2 & " Rows", "")
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors ReqnmcePS03File but writes the quantities and values to 64770–64773 instead of
    ''' 54041–54044. It uses a CRqCbNoResponseNeeded callback, "cf pos" in 54211 and no line-number
    ''' field. Without the broker suffix the account is trimmed but not uppercased, and an exception
    ''' goes to the caller.
    ''' </summary>
    Function ReqnmcePS03File_cf()
        Dim CRqCb02 As New CRqCbNoResponseNeeded
        Dim UserDat As New Object

        Dim RowCount As Integer

        Dim A As Double

        'Set the value of RowCount with Number of entries in list Box'
        RowCount = theFileUploadForm.lstValidationFine.Items.Count
        A = theFileUploadForm.lstValidationFine.Items.Count

        strRemarks = ""

        Dim oReq = New OMRequest("om_publish_cf_positions_fu")
        Dim rowRec As Integer
        Dim FO_posline As String
        Dim count1, cnt2 As Integer

        count1 = 0
        cnt2 = 0

        For rowRec = 0 To RowCount - 1
            Progress_Bar(A, rowRec + 1)
            Dim oNm1 As New OMNM(oReq.OMgetRqMsg) ' Create Message

            FO_posline = theFileUploadForm.lstValidationFine.Items.Item(rowRec)

            Dim arrTranLine() As String = Split(FO_posline, "|")
            If theFileUploadForm.chkPostFixBroker.Checked = True Then
                oNm1.OMaddData(54001, Trim(UCase(arrTranLine(4))) & "-" & BrokerCode)
                oNm1.OMaddData(64050, "account" & "-" & Trim(UCase(arrTranLine(4))) & "-" & BrokerCode)
            Else
                oNm1.OMaddData(54001, Trim(arrTranLine(4)))
                oNm1.OMaddData(64050, "account" & "-" & Trim(arrTranLine(4)))

            End If

            oNm1.OMaddData(63001, "nmc_fo")

            oNm1.OMaddData(10100, Trim(arrTranLine(6)))
            ' A positive quantity fills 64770/64772 and a negative one fills 64771/64773 with the
            ' sign flipped, both with value = quantity * field 8 * 100. A zero quantity sends "0"
            ' in all four.
            If Val(arrTranLine(7)) > 0 Then
                oNm1.OMaddData(64770, Val(arrTranLine(7)))
                oNm1.OMaddData(64772, Val(arrTranLine(7)) * Val(arrTranLine(8)) * 100)
            Else
                oNm1.OMaddData(64770, "0")
                oNm1.OMaddData(64772, "0")
            End If
            If Val(arrTranLine(7)) < 0 Then
                oNm1.OMaddData(64771, Val(arrTranLine(7)) * -1)
                oNm1.OMaddData(64773, Val(arrTranLine(7) * -1) * Val(arrTranLine(8)) * 100)
            Else
                oNm1.OMaddData(64771, "0")
                oNm1.OMaddData(64773, "0")
            End If

            oNm1.OMaddData(64030, Trim(arrTranLine(9)))
            oNm1.OMaddData(54211, "cf pos")
            oNm1.OMaddData(50100, getDateBOE(Now))

            'New Field , check for a new message

            oNm1.OMaddData(63059, "1")

            ' UserIdBroker and SourceUserId come from module-level state, the same for every row.
            oNm1.OMaddData(64056, UserIdBroker)
            oNm1.OMaddData(54247, Trim(SourceUserId))
            count1 = count1 + 1
            ' All rows share the one no-response callback and UserDat; the returned request is not
            ' used.
            Dim oRp8 As OMRequest = oNestNexusEngine.addRq(oNm1, CRqCb02, UserDat)

            oNm1 = Nothing

        Next

    End Function

End Module
