' Turns each validated comma-separated row in the upload form's lstValidationFine list into a
' position message and submits it through oNestNexusEngine.addRq, with one function per exchange
' variant. Each function counts the rows and creates one om_publish_cf_positions_fu request before
' its loop. For each row it splits the fields, skips rows whose buy and sell quantities are both
' zero, fills the message from the row and from module-level values (BrokerCode, UserIdBroker,
' SourceUserId), and submits it with a callback object shared by the whole loop.
' ReqDealerClientPositionNSE, its _cf partner and ReqDealerClientPositionACE first resolve the
' instrument to an identifier and send only rows that resolve; the BSE functions take the
' identifier straight from the row. Any exception ends the loop with a message box, and rows
' already submitted stay submitted.
Imports omnesys.omne.om.OMCommFactory
Imports com.prideren.omne.om
Imports com.prideren.omne.ose
Imports System.Data.OleDb
Imports VB = Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Activation
Imports System.IO
Imports System.Math

Partial Module modRequest

    ''' <summary>
    ''' Declared without a return type and never assigns a result, so callers get Nothing and see
    ''' only its effects. These are the submitted requests and the failure list. As read here, field
    ''' 4/5 is buy quantity/price, 6/7 is sell quantity/price, fields 2 and 3 drive the lookup, and
    ''' field 8 goes to tag 64030.
    ''' </summary>
    Public Function ReqDealerClientPositionNSE()
        ' The same callback object and context are passed to every addRq call in the loop, so all
        ' rows of one upload share this CRqCb instance.
        Dim crq As New modCallBack.CRqCb
        Dim oContext As New Object
        Dim iTempCounter As Integer
        Dim iTotalCount As Double

        Dim strText() As String
        Dim rqFO As OMRequest
        Dim rqReply As OMRequest
        Dim posMsg As OMNM
        Dim mystring As String

        Dim accountid As String

        Try
            iTempCounter = theFileUploadForm.lstValidationFine.Items.Count
            iTotalCount = theFileUploadForm.lstValidationFine.Items.Count

            ' Created once before the loop; every row's message is built from this request's
            ' message.
            rqFO = New OMRequest("om_publish_cf_positions_fu")

            ' With an empty list the loop body never runs, and nothing is sent or reported.
            For i As Integer = 0 To iTempCounter - 1
                posMsg = New OMNM(rqFO.OMgetRqMsg())
                mystring = theFileUploadForm.lstValidationFine.Items.Item(i)

                ' Progress advances before the zero-quantity check, so skipped rows still count;
                ' e.g. index 4 of a 10-row list reports 5 of 10.
                Progress_Bar(iTotalCount, i + 1)
                ' Split keeps empty fields, so "A,,B" gives three entries. Each row needs at least
                ' nine fields because index 8 is read below; a shorter row throws and the Catch
                ' stops the upload at that row.
                strText = Split(mystring, ",")

                ' Val returns 0 for blank or non-numeric text, so a row with no usable quantity in
                ' either field 4 or field 6 is dropped without any entry in the failure list.
                If Val(strText(4)) = 0 And Val(strText(6)) = 0 Then
                    Continue For
                End If

                ' The exchange is chosen by exact match on the combo box caption. With any other
                ' caption neither branch runs and tag 63001 is not set.
                If theFileUploadForm.cboOptions.Text = "Dealer-Client Position Information - NSE" Then
                    ' Fields 2 and 3 are trimmed and passed to GetToken with the exchange name. An
                    ' empty result counts as no matching contract and sends the row to the failure
                    ' list below.
                    accountid = GetToken("NSE", Trim(strText(2)), Trim(strText(3)), "", "", 0, "", "", "", "", "", "")
                    posMsg.OMaddData(63001, "nse_cm")
                ElseIf theFileUploadForm.cboOptions.Text = "Dealer-Client Position Information - MCXSX-CM" Then
                    accountid = GetToken("MCXSX-EQ", Trim(strText(2)), Trim(strText(3)), "", "", 0, "", "", "", "", "", "")
                    posMsg.OMaddData(63001, "mcx_cm")
                End If

                ' Only rows with a resolved identifier are submitted. Other rows are written to
                ' lstUpdationFailure as a three-line block: message, original row, separator.
                If accountid <> "" Then

                    ' With chkPostFixBroker checked, "-" and BrokerCode are appended to the
                    ' trimmed, upper-cased value; e.g. "ab01" with broker code "BR" becomes
                    ' "AB01-BR". The same rule is applied to tags 31003, 54001 and 64050.
                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        posMsg.OMaddData(31003, Trim(UCase(strText(0))) & "-" & BrokerCode)
                    Else
                        posMsg.OMaddData(31003, Trim(UCase(strText(0))))
                    End If

                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        posMsg.OMaddData(54001, Trim(UCase(strText(1))) & "-" & BrokerCode)
                    Else
                        posMsg.OMaddData(54001, Trim(UCase(strText(1))))
                    End If

                    ' Field 1 feeds both 54001 and 64050; 64050 also gets the "account-" prefix,
                    ' so "c1" becomes "account-C1" or "account-C1-BR".
                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        posMsg.OMaddData(64050, "account-" & Trim(UCase(strText(1))) & "-" & BrokerCode)
                    Else
                        posMsg.OMaddData(64050, "account-" & Trim(UCase(strText(1))))
                    End If

                    posMsg.OMaddData(10100, Trim(accountid))

                    ' Buy side wins: when field 4 is non-zero, only buy values are sent and any
                    ' sell quantity in field 6 is ignored. The sell tags are used only when field
                    ' 4 is zero.
                    If Val(strText(4)) <> 0 Then
                        posMsg.OMaddData(12003, "B")
                        posMsg.OMaddData(54041, Val(strText(4)))
                        ' Prices are scaled by 100 before sending; e.g. 12.5 in field 5 is sent as
                        ' 1250.
                        posMsg.OMaddData(54043, (Val(strText(5)) * 100))
                    ElseIf Val(strText(6)) <> 0 Then
                        posMsg.OMaddData(12003, "S")
                        posMsg.OMaddData(54042, Val(strText(6)))
                        posMsg.OMaddData(54044, (Val(strText(7)) * 100))
                    End If
                    posMsg.OMaddData(64030, Trim(strText(8)))

                    posMsg.OMaddData(54211, "NP")
                    posMsg.OMaddData(64056, UserIdBroker)
                    posMsg.OMaddData(54247, Trim(SourceUserId))
                    ' The timestamp is taken from the local clock as each row is built, so rows of
                    ' one upload can carry different times.
                    posMsg.OMaddData(50100, getDateBOE(Now()))
                    posMsg.OMaddData(63059, "1")
                    ' Sends the zero-based row index and the list total, e.g. "2,10" for the third
                    ' of ten rows. The index counts every list row, so skipped rows leave gaps in
                    ' the sequence.
                    posMsg.OMaddData(32760, i & "," & iTempCounter)

                    rqReply = oNestNexusEngine.addRq(posMsg, crq, oContext)
                    posMsg = Nothing
                Else
                    posMsg = Nothing
                    theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the Contract file uploaded")
                    theFileUploadForm.lstUpdationFailure.Items.Add(theFileUploadForm.lstValidationFine.Items.Item(i))
                    theFileUploadForm.lstUpdationFailure.Items.Add("----------------------------------------------")
                End If
            Next
        Catch ex As Exception
            ' Any exception, including a row with too few fields, stops the remaining rows; only
            ' the exception text is shown.
            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as ReqDealerClientPositionNSE, but fills quantity and price tags 64770–64773
    ''' instead of 54041–54044 and sends "user cf pos" in tag 54211. A row whose lookup fails is
    ''' skipped without a failure-list entry.
    ''' </summary>
    Public Function ReqDealerClientPositionNSE_cf()
        Dim crq As New modCallBack.CRqCb
        Dim oContext As New Object
        Dim iTempCounter As Integer
        Dim iTotalCount As Double

        Dim strText() As String
        Dim rqFO As OMRequest
        Dim rqReply As OMRequest
        Dim posMsg As OMNM
        Dim mystring As String

        Dim accountid As String

        Try
            iTempCounter = theFileUploadForm.lstValidationFine.Items.Count
            iTotalCount = theFileUploadForm.lstValidationFine.Items.Count

            rqFO = New OMRequest("om_publish_cf_positions_fu")

            For i As Integer = 0 To iTempCounter - 1
                posMsg = New OMNM(rqFO.OMgetRqMsg())
                mystring = theFileUploadForm.lstValidationFine.Items.Item(i)

                Progress_Bar(iTotalCount, i + 1)
                strText = Split(mystring, ",")

                If Val(strText(4)) = 0 And Val(strText(6)) = 0 Then
                    Continue For
                End If

                If theFileUploadForm.cboOptions.Text = "Dealer-Client Position Information - NSE" Then
                    accountid = GetToken("NSE", Trim(strText(2)), Trim(strText(3)), "", "", 0, "", "", "", "", "", "")
                    posMsg.OMaddData(63001, "nse_cm")
                ElseIf theFileUploadForm.cboOptions.Text = "Dealer-Client Position Information - MCXSX-CM" Then
                    accountid = GetToken("MCXSX-EQ", Trim(strText(2)), Trim(strText(3)), "", "", 0, "", "", "", "", "", "")
                    posMsg.OMaddData(63001, "mcx_cm")
                End If

                If accountid <> "" Then

                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        posMsg.OMaddData(31003, Trim(UCase(strText(0))) & "-" & BrokerCode)
                    Else
                        posMsg.OMaddData(31003, Trim(UCase(strText(0))))
                    End If

                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        posMsg.OMaddData(54001, Trim(UCase(strText(1))) & "-" & BrokerCode)
                    Else
                        posMsg.OMaddData(54001, Trim(UCase(strText(1))))
                    End If

                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        posMsg.OMaddData(64050, "account-" & Trim(UCase(strText(1))) & "-" & BrokerCode)
                    Else
                        posMsg.OMaddData(64050, "account-" & Trim(UCase(strText(1))))
                    End If

                    posMsg.OMaddData(10100, Trim(accountid))

                    ' Buy quantity goes to 64770 and buy price×100 to 64772; the sell side uses
                    ' 64771 and 64773.
                    If Val(strText(4)) <> 0 Then
                        posMsg.OMaddData(12003, "B")
                        posMsg.OMaddData(64770, Val(strText(4)))
                        posMsg.OMaddData(64772, (Val(strText(5)) * 100))
                    ElseIf Val(strText(6)) <> 0 Then
                        posMsg.OMaddData(12003, "S")
                        posMsg.OMaddData(64771, Val(strText(6)))
                        posMsg.OMaddData(64773, (Val(strText(7)) * 100))
                    End If
                    posMsg.OMaddData(64030, Trim(strText(8)))

                    posMsg.OMaddData(54211, "user cf pos")
                    posMsg.OMaddData(64056, UserIdBroker)
                    posMsg.OMaddData(54247, Trim(SourceUserId))
                    posMsg.OMaddData(50100, getDateBOE(Now()))
                    posMsg.OMaddData(63059, "1")
                    posMsg.OMaddData(32760, i & "," & iTempCounter)

                    rqReply = oNestNexusEngine.addRq(posMsg, crq, oContext)
                    posMsg = Nothing
                Else
                    posMsg = Nothing
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' No lookup is made here: field 2 is sent as-is in tag 63001 and the numeric value of field 3
    ''' in tag 10100. Every row with a non-zero quantity is therefore submitted. Rows need at least
    ''' ten fields because field 9 is read.
    ''' </summary>
    Public Function ReqDealerClientPositionBSE()
        Dim crq As New modCallBack.CRqCb
        Dim oContext As New Object
        Dim iTempCounter As Integer
        Dim iTotalCount As Double

        Dim strText() As String
        Dim rqFO As OMRequest
        Dim rqReply As OMRequest
        Dim posMsg As OMNM
        Dim mystring As String

        Try
            iTempCounter = theFileUploadForm.lstValidationFine.Items.Count
            iTotalCount = theFileUploadForm.lstValidationFine.Items.Count

            rqFO = New OMRequest("om_publish_cf_positions_fu")

            For i As Integer = 0 To iTempCounter - 1
                mystring = theFileUploadForm.lstValidationFine.Items.Item(i)

                Progress_Bar(iTotalCount, i + 1)
                strText = Split(mystring, ",")

                If Val(strText(4)) = 0 And Val(strText(6)) = 0 Then
                    Continue For
                End If
                ' Unlike the NSE functions, the message is created only after the zero-quantity
                ' check, so skipped rows never build one.
                posMsg = New OMNM(rqFO.OMgetRqMsg())

                If theFileUploadForm.chkPostFixBroker.Checked = True Then
                    posMsg.OMaddData(31003, Trim(UCase(strText(0))) & "-" & BrokerCode)
                Else
                    posMsg.OMaddData(31003, Trim(UCase(strText(0))))
                End If

                If theFileUploadForm.chkPostFixBroker.Checked = True Then
                    posMsg.OMaddData(54001, Trim(UCase(strText(1))) & "-" & BrokerCode)
                Else
                    posMsg.OMaddData(54001, Trim(UCase(strText(1))))
                End If

                If theFileUploadForm.chkPostFixBroker.Checked = True Then
                    posMsg.OMaddData(64050, "account-" & Trim(UCase(strText(1))) & "-" & BrokerCode)
                Else
                    posMsg.OMaddData(64050, "account-" & Trim(UCase(strText(1))))
                End If

                posMsg.OMaddData(63001, Trim(strText(2)))
                ' Val reads only the leading number, so "123" gives 123 and "ABC" gives 0; a zero
                ' identifier is still sent.
                posMsg.OMaddData(10100, Val(strText(3)))

                If Val(strText(4)) <> 0 Then
                    posMsg.OMaddData(12003, "B")
                    posMsg.OMaddData(54041, Val(strText(4)))
                    posMsg.OMaddData(54043, (Val(strText(5)) * 100))
                ElseIf Val(strText(6)) <> 0 Then
                    posMsg.OMaddData(12003, "S")
                    posMsg.OMaddData(54042, Val(strText(6)))
                    posMsg.OMaddData(54044, (Val(strText(7)) * 100))
                End If
                posMsg.OMaddData(64030, Trim(strText(8)))
                posMsg.OMaddData(63059, Trim(strText(9)))
                posMsg.OMaddData(54211, "NP")
                posMsg.OMaddData(64056, UserIdBroker)
                posMsg.OMaddData(50100, getDateBOE(Now()))
                posMsg.OMaddData(63059, "1")
                posMsg.OMaddData(54247, Trim(SourceUserId))
                posMsg.OMaddData(32760, i & "," & iTempCounter)

                rqReply = oNestNexusEngine.addRq(posMsg, crq, oContext)

                posMsg = Nothing
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same as ReqDealerClientPositionBSE except for the quantity and price tags 64770–64773 and
    ''' the "user cf pos" text in tag 54211.
    ''' </summary>
    Public Function ReqDealerClientPositionBSE_cf()
        Dim crq As New modCallBack.CRqCb
        Dim oContext As New Object
        Dim iTempCounter As Integer
        Dim iTotalCount As Double

        Dim strText() As String
        Dim rqFO As OMRequest
        Dim rqReply As OMRequest
        Dim posMsg As OMNM
        Dim mystring As String

        Try
            iTempCounter = theFileUploadForm.lstValidationFine.Items.Count
            iTotalCount = theFileUploadForm.lstValidationFine.Items.Count

            rqFO = New OMRequest("om_publish_cf_positions_fu")

            For i As Integer = 0 To iTempCounter - 1
                mystring = theFileUploadForm.lstValidationFine.Items.Item(i)

                Progress_Bar(iTotalCount, i + 1)
                strText = Split(mystring, ",")

                If Val(strText(4)) = 0 And Val(strText(6)) = 0 Then
                    Continue For
                End If
                posMsg = New OMNM(rqFO.OMgetRqMsg())

                If theFileUploadForm.chkPostFixBroker.Checked = True Then
                    posMsg.OMaddData(31003, Trim(UCase(strText(0))) & "-" & BrokerCode)
                Else
                    posMsg.OMaddData(31003, Trim(UCase(strText(0))))
                End If

                If theFileUploadForm.chkPostFixBroker.Checked = True Then
                    posMsg.OMaddData(54001, Trim(UCase(strText(1))) & "-" & BrokerCode)
                Else
                    posMsg.OMaddData(54001, Trim(UCase(strText(1))))
                End If

                If theFileUploadForm.chkPostFixBroker.Checked = True Then
                    posMsg.OMaddData(64050, "account-" & Trim(UCase(strText(1))) & "-" & BrokerCode)
                Else
                    posMsg.OMaddData(64050, "account-" & Trim(UCase(strText(1))))
                End If

                posMsg.OMaddData(63001, Trim(strText(2)))
                posMsg.OMaddData(10100, Val(strText(3)))

                If Val(strText(4)) <> 0 Then
                    posMsg.OMaddData(12003, "B")
                    posMsg.OMaddData(64770, Val(strText(4)))
                    posMsg.OMaddData(64772, (Val(strText(5)) * 100))
                ElseIf Val(strText(6)) <> 0 Then
                    posMsg.OMaddData(12003, "S")
                    posMsg.OMaddData(64771, Val(strText(6)))
                    posMsg.OMaddData(64773, (Val(strText(7)) * 100))
                End If
                posMsg.OMaddData(64030, Trim(strText(8)))
                posMsg.OMaddData(63059, Trim(strText(9)))
                posMsg.OMaddData(54211, "user cf pos")
                posMsg.OMaddData(64056, UserIdBroker)
                posMsg.OMaddData(50100, getDateBOE(Now()))
                posMsg.OMaddData(63059, "1")
                posMsg.OMaddData(54247, Trim(SourceUserId))
                posMsg.OMaddData(32760, i & "," & iTempCounter)

                rqReply = oNestNexusEngine.addRq(posMsg, crq, oContext)

                posMsg = Nothing
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Field 3 is looked up in ACEContractTable by UniqueIdentifier. The matched contract supplies
    ''' the identifier sent in tag 10100 and the multiplier and trading lot used to convert
    ''' quantities and prices. Rows without a match go to lstUpdationFailure, as in the NSE
    ''' function.
    ''' </summary>
    Public Function ReqDealerClientPositionACE()
        Dim crq As New modCallBack.CRqCb
        Dim oContext As New Object
        Dim iTempCounter As Integer
        Dim iTotalCount As Double

        Dim strText() As String
        Dim rqFO As OMRequest
        Dim rqReply As OMRequest
        Dim posMsg As OMNM
        Dim mystring As String

        ' These hold values from the matched contract row and are assigned only when a match is
        ' found.
        Dim iMultiplier As Integer
        Dim iTradingLot As Long
        Dim lotMultiplier As Double
        Dim priceMultiplier As Double
        Dim aceid As String
        Dim drContracts() As DataRow

        Try
            iTempCounter = theFileUploadForm.lstValidationFine.Items.Count
            iTotalCount = theFileUploadForm.lstValidationFine.Items.Count

            rqFO = New OMRequest("om_publish_cf_positions_fu")

            For i As Integer = 0 To iTempCounter - 1
                mystring = theFileUploadForm.lstValidationFine.Items.Item(i)

                Progress_Bar(iTotalCount, i + 1)
                strText = Split(mystring, ",")

                If Val(strText(4)) = 0 And Val(strText(6)) = 0 Then
                    Continue For
                End If
                posMsg = New OMNM(rqFO.OMgetRqMsg())

                If theFileUploadForm.chkPostFixBroker.Checked = True Then
                    posMsg.OMaddData(31003, Trim(UCase(strText(0))) & "-" & BrokerCode)
                Else
                    posMsg.OMaddData(31003, Trim(UCase(strText(0))))
                End If

                If theFileUploadForm.chkPostFixBroker.Checked = True Then
                    posMsg.OMaddData(54001, Trim(UCase(strText(1))) & "-" & BrokerCode)
                Else
                    posMsg.OMaddData(54001, Trim(UCase(strText(1))))
                End If

                If theFileUploadForm.chkPostFixBroker.Checked = True Then
                    posMsg.OMaddData(64050, "account-" & Trim(UCase(strText(1))) & "-" & BrokerCode)
                Else
                    posMsg.OMaddData(64050, "account-" & Trim(UCase(strText(1))))
                End If

                posMsg.OMaddData(63001, Trim(strText(2)))

                ' Single quotes are doubled so an identifier containing one still forms a valid
                ' DataTable.Select filter; e.g. O'X becomes 'O''X'.
                drContracts = ACEContractTable.Select("UniqueIdentifier='" & Replace(Trim(Trim(strText(3))), "'", "''") & "'")
                aceid = ""

                ' If several contract rows share the identifier, only the first is used.
                If drContracts.Length > 0 Then
                    aceid = drContracts(0).Item("SecurityTypeName")
                    ' CInt and CLng throw on null or non-numeric Multiplier or TradingLot values,
                    ' and the Catch then ends the upload.
                    iMultiplier = CInt(drContracts(0).Item("Multiplier"))
                    iTradingLot = CLng(drContracts(0).Item("TradingLot"))

                    priceMultiplier = 1
                    ' The / operator yields a Double even for integer operands; e.g. Multiplier 10
                    ' and TradingLot 5 give lotMultiplier 2. priceMultiplier stays 1, so the price
                    ' divisor equals lotMultiplier.
                    lotMultiplier = iMultiplier / iTradingLot

                    posMsg.OMaddData(10100, aceid)

                    If Val(strText(4)) <> 0 Then
                        posMsg.OMaddData(12003, "B")
                        ' The quantity in field 4 is treated as lots and converted to units: 3
                        ' lots with TradingLot 5 sends 15.
                        posMsg.OMaddData(54041, Val(strText(4)) * iTradingLot)
                        ' The price is scaled by 100 and then divided by lotMultiplier: price 12.5
                        ' with lotMultiplier 2 gives 1250 / 2 = 625.
                        posMsg.OMaddData(54043, (Val(strText(5)) * 100 / (lotMultiplier / priceMultiplier)))
                    ElseIf Val(strText(6)) <> 0 Then
                        posMsg.OMaddData(12003, "S")
                        posMsg.OMaddData(54042, Val(strText(6)) * iTradingLot)
                        posMsg.OMaddData(54044, (Val(strText(7)) * 100 / (lotMultiplier / priceMultiplier)))
                    End If
                    posMsg.OMaddData(64030, Trim(strText(8)))
                    posMsg.OMaddData(63059, "1")
                    posMsg.OMaddData(54211, "NP")
                    posMsg.OMaddData(64056, UserIdBroker)
                    posMsg.OMaddData(50100, getDateBOE(Now()))
                    posMsg.OMaddData(63059, "1")
                    posMsg.OMaddData(54247, Trim(SourceUserId))
                    posMsg.OMaddData(32760, i & "," & iTempCounter)

                    rqReply = oNestNexusEngine.addRq(posMsg, crq, oContext)
                    posMsg = Nothing
                Else
                    posMsg = Nothing
                    theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the Contract file uploaded")
                    theFileUploadForm.lstUpdationFailure.Items.Add(theFileUploadForm.lstValidationFine.Items.Item(i))
                    theFileUploadForm.lstUpdationFailure.Items.Add("----------------------------------------------")
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

End Module
