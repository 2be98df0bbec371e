' Turns each row of the upload form's validated-rows list into a position message and queues it on
' the engine, with one function per file layout. Each function splits a comma-separated row, skips
' rows with no buy or sell quantity, and derives a strike and option type from the instrument
' column. It then gives the expiry a four-digit year and looks up the token in a contract table.
' Finally it fills the message with account, quantities, values, product, user and date, and
' passes it to oNestNexusEngine.addRq with a callback object. The variants differ in contract
' table, strike and value scaling, field tags, and how unmatched or skipped rows are reported.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Math

Imports com.prideren.omne
Imports com.prideren.omne.om
Imports com.prideren.omne.ose
Imports com.prideren.omne.rpt

Partial Module modRequest

#Region " ReqPS03File_nsecom "
    ''' <summary>
    ''' Handles the commodity layout using NSE_CO_ContractTable. Values are scaled by each
    ''' contract's Precision column. Rows that match no contract are copied to the failure list, and
    ''' rows with zero quantities are tallied and logged once after the loop.
    ''' </summary>
    Public Function ReqPS03File_nsecom() As Object

        ' One callback instance and one context object are shared by every request this call
        ' queues.
        Dim lRqCb As New modCallBack.CRqCb()
        Dim oContext As New Object

        Dim arrsplit() As String

        Dim lLoopCount As Integer
        Dim strRow As String
        Dim Mcount As Int64
        Dim Exp As Object
        Dim percent As Double
        Dim lRow As DataRow()
        Dim strtokenno As String
        Dim actMultiplier As String
        Dim tokenPrec As Integer

        Dim lTmp As Integer

        Dim LoopCount As Integer
        LoopCount = modGeneral.theFileUploadForm.lstValidationFine.Items.Count

        ' Built once as a template. Each row gets a fresh OMNM from OMgetRqMsg, so fields never
        ' carry over between rows.
        Dim OM As New OMRequest("om_publish_cf_positions_fu")
        percent = modGeneral.theFileUploadForm.lstValidationFine.Items.Count

        For lLoopCount = 0 To LoopCount - 1
            Dim posMsg As New OMNM(OM.OMgetRqMsg())

            ' Receives the total row count and a 1-based position, so the last row passes equal
            ' values.
            Progress_Bar(percent, lLoopCount + 1)
            strRow = modGeneral.theFileUploadForm.lstValidationFine.Items.Item(lLoopCount)
            ' The row needs at least 33 comma-separated columns, up to index 32, or the indexing
            ' below fails. Quoted commas are not treated specially.
            arrsplit = Split(strRow, ",")

            ' Columns 28 and 30 are the buy and sell quantities. When both evaluate to zero
            ' through Val, the row is counted in lTmp and sent nowhere. Non-numeric text also
            ' counts as zero here.
            If (Val(arrsplit(28)) = 0 And Val(arrsplit(30)) = 0) Then
                lTmp = lTmp + 1
                Continue For
            End If

            ' Futures match contracts with strike -1 and option type "XX". Options match on the
            ' strike times 10000, so a strike of 1234.5 is looked up as 12345000.
            If Mid(arrsplit(8), 1, 3) = "FUT" Then
                Mcount = -1
                arrsplit(12) = "XX"
            ElseIf Mid(arrsplit(8), 1, 3) = "OPT" Then
                Mcount = Val(arrsplit(11)) * 10000
            End If
            ' The expiry must have at least three hyphen-separated parts, day-month-year, or
            ' Exp(2) fails.
            Exp = Split(Trim(arrsplit(10)), "-")

            ' Only two-digit years are widened, using the current century taken from the first two
            ' digits of Year(Now). For example "5-jan-25" becomes "05-JAN-25" → "05-JAN-2025".
            ' Four-digit years and other lengths are left as they are.
            If Len(Exp(2)) <> 4 Then
                If Len(Exp(2)) = 2 Then
                    Dim acYr As String
                    acYr = Mid(Year(Now), 1, 2)
                    Exp(2) = acYr & Exp(2)
                    If Len(Exp(0)) = 1 Then
                        Exp(0) = "0" & Exp(0)
                    End If
                    arrsplit(10) = UCase(Exp(0) & "-" & Exp(1) & "-" & Exp(2))
                End If
            End If
            ' The filter compares against the normalized strings, so its formats must match the
            ' contract table's ExpiryDate and StrikePrice text exactly. Only the first matching
            ' row is used.
            lRow = NSE_CO_ContractTable.Select("InstrumentName='" & Trim(arrsplit(8)) & " ' AND Symbol='" & Trim(arrsplit(9)) & "' AND ExpiryDate='" & Trim(arrsplit(10)) & "' AND StrikePrice ='" & Val(Mcount) & "' and OptionType='" & Trim(arrsplit(12)) & "'")
            If lRow.Length > 0 Then
                strtokenno = lRow(0).Item("Token")
                actMultiplier = Val(lRow(0).Item("Multiplier"))
                ' Precision must parse as an integer. Otherwise Integer.Parse throws and aborts
                ' the remaining rows.
                tokenPrec = Integer.Parse(lRow(0).Item("Precision").ToString)
                ' Proprietary rows, with "P" in column 6, book under the firm ID. Other rows use
                ' the client code from column 7, uppercased. With the broker postfix checked,
                ' "abc12" and BrokerCode "B1" give "ABC12-B1" and "account-ABC12-B1".
                If Trim(arrsplit(6)) = "P" Then
                    posMsg.OMaddData(54001, Trim(modGeneral.UserFirmID))
                    posMsg.OMaddData(64050, "account" & "-" & Trim(modGeneral.UserFirmID))
                Else
                    If modGeneral.theFileUploadForm.chkPostFixBroker.Checked Then
                        posMsg.OMaddData(54001, Trim(UCase(arrsplit(7))) & "-" & modGeneral.BrokerCode)
                        posMsg.OMaddData(64050, "account" & "-" & Trim(UCase(arrsplit(7))) & "-" & modGeneral.BrokerCode)
                    Else
                        posMsg.OMaddData(54001, Trim(UCase(arrsplit(7))))
                        posMsg.OMaddData(64050, "account" & "-" & Trim(UCase(arrsplit(7))))
                    End If
                End If
                posMsg.OMaddData(63001, "nse_com")
                posMsg.OMaddData(10100, Trim(strtokenno))
                ' A side with zero quantity gets "0" for both quantity and value, not a computed
                ' zero.
                If (Val(arrsplit(28)) <> 0) Then
                    posMsg.OMaddData(54041, CStr(Val(arrsplit(28))))
                    ' Value is quantity times the price in column 32 times 10^Precision. For
                    ' example, 10 × 250.5 × 10^2 = 250500.
                    posMsg.OMaddData(54043, CStr(Val(arrsplit(28)) * Val(arrsplit(32)) * Pow(10, tokenPrec)))
                Else
                    posMsg.OMaddData(54041, "0")
                    posMsg.OMaddData(54043, "0")
                End If
                If (Val(arrsplit(30)) <> 0) Then
                    posMsg.OMaddData(54042, CStr(Val(arrsplit(30))))
                    posMsg.OMaddData(54044, CStr(Val(arrsplit(30)) * Val(arrsplit(32)) * Pow(10, tokenPrec)))
                Else
                    posMsg.OMaddData(54042, "0")
                    posMsg.OMaddData(54044, "0")
                End If
                ' Product comes from the form's combo box, so every row in one upload shares it.
                posMsg.OMaddData(64030, Trim(modGeneral.theFileUploadForm.cmbProductCode.Text))
                posMsg.OMaddData(54211, "NP")
                posMsg.OMaddData(64056, UserIdBroker)
                posMsg.OMaddData(54247, Trim(SourceUserId))
                posMsg.OMaddData(50100, getDateBOE(Now()))
                posMsg.OMaddData(63059, "1")
                ' Carries the zero-based row index and the total count, e.g. "0,5" for the first
                ' of five rows, including rows that were skipped.
                posMsg.OMaddData(32760, lLoopCount & "," & LoopCount)
                ' The message is queued with the shared callback. The returned request object is
                ' not used afterwards.
                Dim rqCf As OMRequest = oNestNexusEngine.addRq(posMsg, lRqCb, oContext)
                posMsg = Nothing
            Else
                posMsg = Nothing
                ' An unmatched row is written to the failure list as three entries: a heading, the
                ' raw row and a separator.
                theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the Contract file uploaded")
                theFileUploadForm.lstUpdationFailure.Items.Add(theFileUploadForm.lstValidationFine.Items.Item(lLoopCount))
                theFileUploadForm.lstUpdationFailure.Items.Add("----------------------------------------------")
            End If
        Next lLoopCount
        ' The log is written once per call, and only when at least one row had both quantities
        ' zero.
        If lTmp > 0 Then
            WriteLog("Buy and Sell Qty are ZERO in " & lTmp & " rows", "")
        End If
    End Function
#End Region


#Region " ReqPS03File_nsecom_cf "
    ''' <summary>
    ''' Same row handling as ReqPS03File_nsecom, with three differences. It queues with a callback
    ''' that needs no response, and it writes quantities and values under the 64770–64773 tags.
    ''' Zero-quantity and unmatched rows are dropped without any tally, log or failure entry.
    ''' </summary>
    Public Function ReqPS03File_nsecom_cf() As Object

        Dim lRqCb As New modCallBack.CRqCbNoResponseNeeded()
        Dim oContext As New Object

        Dim arrsplit() As String

        Dim lLoopCount As Integer
        Dim strRow As String
        Dim Mcount As Int64
        Dim Exp As Object
        Dim percent As Double
        Dim lRow As DataRow()
        Dim strtokenno As String
        Dim actMultiplier As String
        Dim tokenPrec As Integer

        Dim LoopCount As Integer
        LoopCount = modGeneral.theFileUploadForm.lstValidationFine.Items.Count

        Dim OM As New OMRequest("om_publish_cf_positions_fu")
        percent = modGeneral.theFileUploadForm.lstValidationFine.Items.Count

        For lLoopCount = 0 To LoopCount - 1
            Dim posMsg As New OMNM(OM.OMgetRqMsg())

            Progress_Bar(percent, lLoopCount + 1)
            strRow = modGeneral.theFileUploadForm.lstValidationFine.Items.Item(lLoopCount)
            arrsplit = Split(strRow, ",")

            ' Skipped rows are not counted here, unlike the other two functions.
            If (Val(arrsplit(28)) = 0 And Val(arrsplit(30)) = 0) Then
                Continue For
            End If

            If Mid(arrsplit(8), 1, 3) = "FUT" Then
                Mcount = -1
                arrsplit(12) = "XX"
            ElseIf Mid(arrsplit(8), 1, 3) = "OPT" Then
                ' Strike scaling matches the first function (×10000), and so does the
                ' NSE_CO_ContractTable lookup below.
                Mcount = Val(arrsplit(11)) * 10000
            End If
            Exp = Split(Trim(arrsplit(10)), "-")

            If Len(Exp(2)) <> 4 Then
                If Len(Exp(2)) = 2 Then
                    Dim acYr As String
                    acYr = Mid(Year(Now), 1, 2)
                    Exp(2) = acYr & Exp(2)
                    If Len(Exp(0)) = 1 Then
                        Exp(0) = "0" & Exp(0)
                    End If
                    arrsplit(10) = UCase(Exp(0) & "-" & Exp(1) & "-" & Exp(2))
                End If
            End If
            lRow = NSE_CO_ContractTable.Select("InstrumentName='" & Trim(arrsplit(8)) & " ' AND Symbol='" & Trim(arrsplit(9)) & "' AND ExpiryDate='" & Trim(arrsplit(10)) & "' AND StrikePrice ='" & Val(Mcount) & "' and OptionType='" & Trim(arrsplit(12)) & "'")
            If lRow.Length > 0 Then
                strtokenno = lRow(0).Item("Token")
                actMultiplier = Val(lRow(0).Item("Multiplier"))
                tokenPrec = Integer.Parse(lRow(0).Item("Precision").ToString)
                If Trim(arrsplit(6)) = "P" Then
                    posMsg.OMaddData(54001, Trim(modGeneral.UserFirmID))
                    posMsg.OMaddData(64050, "account" & "-" & Trim(modGeneral.UserFirmID))
                Else
                    If modGeneral.theFileUploadForm.chkPostFixBroker.Checked Then
                        posMsg.OMaddData(54001, Trim(UCase(arrsplit(7))) & "-" & modGeneral.BrokerCode)
                        posMsg.OMaddData(64050, "account" & "-" & Trim(UCase(arrsplit(7))) & "-" & modGeneral.BrokerCode)
                    Else
                        posMsg.OMaddData(54001, Trim(UCase(arrsplit(7))))
                        posMsg.OMaddData(64050, "account" & "-" & Trim(UCase(arrsplit(7))))
                    End If
                End If
                posMsg.OMaddData(63001, "nse_com")
                posMsg.OMaddData(10100, Trim(strtokenno))
                If (Val(arrsplit(28)) <> 0) Then
                    ' Buy quantity and value go to 64770/64772 and sell to 64771/64773, computed
                    ' the same way as in the first function.
                    posMsg.OMaddData(64770, CStr(Val(arrsplit(28))))
                    posMsg.OMaddData(64772, CStr(Val(arrsplit(28)) * Val(arrsplit(32)) * Pow(10, tokenPrec)))
                Else
                    posMsg.OMaddData(64770, "0")
                    posMsg.OMaddData(64772, "0")
                End If
                If (Val(arrsplit(30)) <> 0) Then
                    posMsg.OMaddData(64771, CStr(Val(arrsplit(30))))
                    posMsg.OMaddData(64773, CStr(Val(arrsplit(30)) * Val(arrsplit(32)) * Pow(10, tokenPrec)))
                Else
                    posMsg.OMaddData(64771, "0")
                    posMsg.OMaddData(64773, "0")
                End If
                posMsg.OMaddData(64030, Trim(modGeneral.theFileUploadForm.cmbProductCode.Text))
                ' Marked "cf pos" rather than "NP". No row-index tag 32760 is added in this
                ' variant.
                posMsg.OMaddData(54211, "cf pos")
                posMsg.OMaddData(64056, UserIdBroker)
                posMsg.OMaddData(50100, getDateBOE(Now()))
                posMsg.OMaddData(54247, Trim(SourceUserId))
                posMsg.OMaddData(63059, "1")
                Dim rqCf As OMRequest = oNestNexusEngine.addRq(posMsg, lRqCb, oContext)
                posMsg = Nothing
            Else
                ' An unmatched row is discarded with no report.
                posMsg = Nothing
            End If
        Next lLoopCount
    End Function
#End Region


#Region " ReqPS04File "
    ''' <summary>
    ''' Handles the F&amp;O layout against ContractTable. Strikes are scaled by 100 and values by a
    ''' fixed 100 rather than a per-contract precision. The account is a group taken from columns 4
    ''' and 5, and the product comes from column 37 of each row.
    ''' </summary>
    Public Function ReqPS04File() As Object

        Dim lRqCb As New modCallBack.CRqCb()
        Dim oContext As New Object

        Dim arrsplit() As String

        Dim lLoopCount As Integer
        Dim strRow As String
        Dim Mcount As Int64
        Dim Exp As Object
        Dim percent As Double
        Dim lRow As DataRow()
        Dim strtokenno As String

        Dim lTmp As Integer

        Dim LoopCount As Integer
        LoopCount = modGeneral.theFileUploadForm.lstValidationFine.Items.Count

        Dim OM As New OMRequest("om_publish_cf_positions_fu")
        percent = modGeneral.theFileUploadForm.lstValidationFine.Items.Count

        For lLoopCount = 0 To LoopCount - 1
            Dim posMsg As New OMNM(OM.OMgetRqMsg())
            Progress_Bar(percent, lLoopCount + 1)
            strRow = modGeneral.theFileUploadForm.lstValidationFine.Items.Item(lLoopCount)
            arrsplit = Split(strRow, ",")

            ' Rows are skipped when both quantities are zero, or when column 35 or 36 is non-zero.
            ' Both cases add to the same lTmp tally that is logged at the end.
            If (Val(arrsplit(28)) = 0 And Val(arrsplit(30)) = 0) Then
                lTmp = lTmp + 1
                Continue For
            ElseIf (Val(arrsplit(35)) <> 0 Or Val(arrsplit(36)) <> 0) Then
                lTmp = lTmp + 1
                Continue For
            End If

            If Mid(arrsplit(8), 1, 3) = "FUT" Then
                Mcount = -1
                arrsplit(12) = "XX"
            ElseIf Mid(arrsplit(8), 1, 3) = "OPT" Then
                ' Option strikes are scaled by 100 here, so 1234.5 is looked up as 123450.
                Mcount = Val(arrsplit(11)) * 100
            End If
            Exp = Split(Trim(arrsplit(10)), "-")

            If Len(Exp(2)) <> 4 Then
                If Len(Exp(2)) = 2 Then
                    Dim acYr As String
                    acYr = Mid(Year(Now), 1, 2)
                    Exp(2) = acYr & Exp(2)
                    If Len(Exp(0)) = 1 Then
                        Exp(0) = "0" & Exp(0)
                    End If
                    arrsplit(10) = UCase(Exp(0) & "-" & Exp(1) & "-" & Exp(2))
                End If
            End If
            lRow = ContractTable.Select("InstrumentName='" & Trim(arrsplit(8)) & " ' AND Symbol='" & Trim(arrsplit(9)) & "' AND ExpiryDate='" & Trim(arrsplit(10)) & "' AND StrikePrice ='" & Val(Mcount) & "' and OptionType='" & Trim(arrsplit(12)) & "'")
            If lRow.Length > 0 Then
                ' The token is read as text from the first matching contract row.
                strtokenno = ContractTable.Select("InstrumentName='" & Trim(arrsplit(8)) & " ' AND Symbol='" & Trim(arrsplit(9)) & "' AND ExpiryDate='" & Trim(arrsplit(10)) & "' AND StrikePrice ='" & Val(Mcount) & "' and OptionType='" & Trim(arrsplit(12)) & "'")(0).Item("Token").ToString()

                ' "M" in column 4 books under the firm ID as a group. Otherwise the group code
                ' from column 5 is used, with "-" & BrokerCode appended when the postfix box is
                ' checked.
                If Trim(arrsplit(4)) = "M" Then
                    posMsg.OMaddData(64052, Trim(modGeneral.UserFirmID))
                    posMsg.OMaddData(64050, "group" & "-" & Trim(modGeneral.UserFirmID))
                Else
                    If modGeneral.theFileUploadForm.chkPostFixBroker.Checked Then
                        posMsg.OMaddData(64052, Trim(arrsplit(5)) & "-" & modGeneral.BrokerCode)
                    Else
                        posMsg.OMaddData(64052, Trim(arrsplit(5)))
                    End If
                    If modGeneral.theFileUploadForm.chkPostFixBroker.Checked Then
                        posMsg.OMaddData(64050, "group" & "-" & Trim(UCase(arrsplit(5))) & "-" & modGeneral.BrokerCode)
                    Else
                        posMsg.OMaddData(64050, "group" & "-" & Trim(UCase(arrsplit(5))))
                    End If
                End If
                ' The exchange segment is "nse_fo" here, against "nse_com" in the two functions
                ' above.
                posMsg.OMaddData(63001, "nse_fo")
                posMsg.OMaddData(10100, Trim(strtokenno))
                If (Val(arrsplit(28)) <> 0) Then
                    posMsg.OMaddData(54041, CStr(Val(arrsplit(28))))
                    ' Value is quantity × price × 100. For example, 10 × 250.5 × 100 = 250500,
                    ' whatever the contract's precision.
                    posMsg.OMaddData(54043, CStr(Val(arrsplit(28)) * Val(arrsplit(32)) * 100))
                Else
                    posMsg.OMaddData(54041, "0")
                    posMsg.OMaddData(54043, "0")
                End If
                If (Val(arrsplit(30)) <> 0) Then
                    posMsg.OMaddData(54042, CStr(Val(arrsplit(30))))
                    posMsg.OMaddData(54044, CStr(Val(arrsplit(30)) * Val(arrsplit(32)) * 100))
                Else
                    posMsg.OMaddData(54042, "0")
                    posMsg.OMaddData(54044, "0")
                End If
                ' The product is taken per row from column 37, so rows need at least 38 columns.
                posMsg.OMaddData(64030, Trim(arrsplit(37)))
                posMsg.OMaddData(54211, "NP")
                posMsg.OMaddData(64056, UserIdBroker)
                posMsg.OMaddData(54247, Trim(SourceUserId))
                posMsg.OMaddData(50100, getDateBOE(Now()))
                posMsg.OMaddData(63059, "1")
                ' Same "index,total" tag as the first function. Total counts all rows in the list.
                posMsg.OMaddData(32760, lLoopCount & "," & LoopCount)
                Dim rqCf As OMRequest = oNestNexusEngine.addRq(posMsg, lRqCb, oContext)
                posMsg = Nothing
            Else
                posMsg = Nothing
                ' Failure reporting matches the first function: heading, raw row, separator.
                theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the Contract file uploaded")
                theFileUploadForm.lstUpdationFailure.Items.Add(theFileUploadForm.lstValidationFine.Items.Item(lLoopCount))
                theFileUploadForm.lstUpdationFailure.Items.Add("----------------------------------------------")
            End If

        Next lLoopCount
        ' The count covers both kinds of skipped rows, though the message mentions only zero
        ' quantities.
        If lTmp > 0 Then
            WriteLog("Buy and Sell Qty are ZERO in " & lTmp & " rows", "")
        End If
    End Function
#End Region

End Module
