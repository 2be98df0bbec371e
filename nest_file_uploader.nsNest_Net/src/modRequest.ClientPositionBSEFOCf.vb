' Turns each validated upload line on the file upload form into a carry-forward position request
' and sends it through oNestNexusEngine, one message per line. Each line is split on commas, its
' strike and expiry are normalised, and a contract token is looked up in BFOContractTable. Lines
' with zero in fields 7 and 9, or with no matching contract, are skipped. The progress bar
' advances per line, and any exception ends the whole loop with a message box.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports com.prideren.omne.om
Imports nest_file_uploader.modCallBack
Imports System.Data.OleDb
Imports System.Data.SqlClient
Partial Module modRequest

    Public Function ReqClientPositionBSEFO_cf()
        Dim RqCb As CRqCb
        Dim i As Integer
        Dim Gsplit() As String
        Dim thestr As String
        Dim Ratio As Double
        Dim Linethestr As Integer
        Dim year2D As String
        Dim token As String
        Dim row() As DataRow
        Dim Strikeprice As Long
        Dim str1 As String

        Try
            RqCb = New CRqCb
            Dim CD As New Object
            i = theFileUploadForm.lstValidationFine.Items.Count

            Ratio = theFileUploadForm.lstValidationFine.Items.Count
            For Linethestr = 0 To (i - 1)
                Dim clsMsg As New OMNM
                ' From the List Values Extract
                ' Write the Request Message
                thestr = theFileUploadForm.lstValidationFine.Items(Linethestr)
                Progress_Bar(Ratio, Linethestr + 1)
                Gsplit = Split(thestr, ",")
                ' Val returns 0 for blank or non-numeric text, so such lines are skipped too.
                If Val(Gsplit(7)) = 0.0 And Val(Gsplit(9)) = 0.0 Then
                    GoTo END_FOR
                End If

                ' Futures use strike 0. Option strikes are scaled by 100, so 1250.5 becomes
                ' 125050. Any other instrument code keeps the strike from the previous line,
                ' because Strikeprice is declared outside the loop.
                If Trim(Gsplit(3)) = "EF" Or Trim(Gsplit(3)) = "IF" Or Trim(Gsplit(3)) = "SF" Then
                    Strikeprice = 0
                ElseIf Trim(Gsplit(3)) = "EO" Or Trim(Gsplit(3)) = "IO" Or Trim(Gsplit(3)) = "SO" Then
                    Strikeprice = Val(Gsplit(5)) * 100.0
                End If

                ' Expiry needs at least three dash-separated parts, or the index raises an error
                ' caught below. A two-digit year gets the current century digits, so "05-jan-25"
                ' in 2024 becomes "05-JAN-2025". Other year lengths are left unchanged.
                CD = Split(Trim(Gsplit(4)), "-")
                If Len(CD(2)) <> 4 Then
                    If Len(CD(2)) = 2 Then
                        year2D = Mid(CStr(VB.DateAndTime.Year(Now)), 1, 2)
                        CD(2) = year2D & CD(2)
                        Gsplit(4) = UCase(CD(0) & "-" & CD(1) & "-" & CD(2))
                    End If
                End If

                token = ""
                row = Nothing
                If Gsplit(1) = "bse_fo" Then
                    ' StrikePrice is compared as text, so it must match the table's stored form
                    ' exactly.
                    row = BFOContractTable.Select("InstrumentName='" & Trim(Gsplit(3)) & " ' AND Symbol='" & Trim(Gsplit(2)) & "' AND ExpiryDate='" & Trim(Gsplit(4)) & "' AND StrikePrice ='" & Trim(Strikeprice) & "' and OptionType='" & Trim(Gsplit(6)) & "'")
                End If

                If row IsNot Nothing AndAlso row.Length > 0 Then
                    For j As Integer = 0 To row.Length - 1
                        ' Takes the last character of TradingSymbol. The first row whose symbol
                        ' does not end in "S" supplies the token.
                        str1 = Mid(row(j).Item("TradingSymbol").ToString, Len(row(j).Item("TradingSymbol").ToString), 1)
                        If Not str1 = "S" Then
                            token = row(j).Item("Token").ToString
                            Exit For
                        End If
                    Next
                End If

                ' With no token, nothing is sent for this line.
                If token <> "" Then

                    ' With the checkbox set, client "ABC" is sent as "ABC-" followed by
                    ' BrokerCode. The same suffix is used for the account field below.
                    If theFileUploadForm.chkPostFixBroker.Checked Then
                        clsMsg.OMaddData(54001, Trim(UCase(Gsplit(0))) & "-" & BrokerCode)
                    Else
                        clsMsg.OMaddData(54001, Trim(UCase(Gsplit(0))))
                    End If
                    If theFileUploadForm.chkPostFixBroker.Checked Then
                        clsMsg.OMaddData(64050, "account" & "-" & Trim(UCase(Gsplit(0))) & "-" & BrokerCode)
                    Else
                        clsMsg.OMaddData(64050, "account" & "-" & Trim(UCase(Gsplit(0))))
                    End If
                    clsMsg.OMaddData(63001, Trim(Gsplit(1))) 'Exchange
                    clsMsg.OMaddData(10100, Trim(token)) 'token value
                    ' To Add Netqty Avg price and BOT Qty and Avg price SOLQTY and AVG Price
                    If Gsplit(1) = "bse_fo" Then
                        clsMsg.OMaddData(64770, Val(Gsplit(7))) 'For bse_fo
                        ' Fields 8 and 10 are scaled by 100 like the strike, so 12.34 is sent as
                        ' 1234.
                        clsMsg.OMaddData(64772, Val(Gsplit(8)) * 100.0) 'For bse_fo
                        clsMsg.OMaddData(64771, Val(Gsplit(9))) 'For bse_fo
                        clsMsg.OMaddData(64773, Val(Gsplit(10)) * 100.0) 'For bse_fo
                    End If

                    clsMsg.OMaddData(64030, Trim(Gsplit(11))) 'ClientName

                    ' Ends here
                    clsMsg.OMaddData(54211, "cf pos") 'Request Sub type
                    clsMsg.OMaddData(64056, UserIdBroker)
                    clsMsg.OMaddData(54247, Trim(SourceUserId)) ' it is expected
                    clsMsg.OMaddData(50100, getDateBOE(Now) & "") ' time stamp
                    clsMsg.OMaddData(63059, "1") ' Last Req
                    ' Messages are sent one at a time inside the loop, so lines before a failure
                    ' have already gone out.
                    oNestNexusEngine.sendMsg(clsMsg)
                    clsMsg = Nothing
                Else
                    clsMsg = Nothing
                End If
END_FOR:
            Next

        Catch ex As Exception
            ' An error on any line stops the remaining lines from being processed.
            MsgBox(ex.Message)
        End Try
    End Function

End Module
