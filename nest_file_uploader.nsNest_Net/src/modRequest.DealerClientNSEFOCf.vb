' Reads each validated upload row from the form's list, turns it into a carry-forward position
' message and submits that message to the engine, one row at a time. For each comma-separated row
' it normalises the strike and expiry and looks up the contract in the segment's own table. That
' lookup supplies the token and scaling factors, and quantity and price are then converted to the
' units each segment expects. Rows with no buy or sell quantity, or with no matching contract, are
' skipped silently. The request template, callback object and INWEIGHTS setting are made once and
' shared by every row.
Imports Microsoft.Win32
Imports System.CodeDom.Compiler
Imports com.prideren.omne.om
Imports com.prideren.omne.ose
Imports com.prideren.omne.oj
Imports com.prideren.omne.oe
Imports com.prideren.omne.util
Imports Microsoft.Office.Interop
Partial Module modRequest

#Region "Request_Generation"

  '/************************************************************
  '    ' * This function will be used to generate request in oms.
  '    ' ************************************************************/

  Public Function ReqDealerClientPositionNSEFO_cf() ' Function to generate request for nse_fo

    ' Any exception stops the loop, so rows after the failing one are never sent, while rows
    ' already submitted stay submitted.
    Try

      ' One callback object and one property object are reused for every request submitted below.
      Dim oCrqcb As New modCallBack.CRqCb()
      Dim oCxProperty As Object
      oCxProperty = New Object()

      Dim commodityString() As String
      Dim price As Long
      Dim Progress_Count As Double
      Dim exp As Integer
      Dim multiplier As Integer

      Dim Count As Integer
      Dim Num As Integer
      Dim TokenNo As String

      Dim DrContract() As System.Data.DataRow
      Dim LotSize As Long
      Dim PriceNum As Double
      Dim PriceDen As Double
      Dim GeneralNum As Double
      Dim GeneralDen As Double

      ' Row columns as used below: 0 user, 1 account, 2 segment, 3 instrument, 4 symbol, 5 expiry,
      ' 6 strike, 7 option type, 8 buy quantity, 9 buy price, 10 sell quantity, 11 sell price, 12
      ' value for tag 64030.
      Count = theFileUploadForm.lstValidationFine.Items.Count
      Progress_Count = theFileUploadForm.lstValidationFine.Items.Count

      ' Only the template is built here; each row takes a fresh message from it through
      ' OMgetRqMsg, so no fields carry over between rows.
      Dim mOMCfPosition As OMRequest = New OMRequest("om_publish_cf_positions_fu")
      Dim strInWeights As String = ""
      Dim cg_values As String
      cg_values = "INWEIGHTS"
      Dim filterstr As Object
      ' The INWEIGHTS value is checked only in the ncx_fo branch, where it decides whether
      ' quantities are multiplied by lot size.
      fetche_config_value(cg_values, strInWeights)

      For Num = 0 To Count - 1
        ' while Sending Carry forward broker positon following should be sent down.
        Dim omcfPos As OMNM = New OMNM(mOMCfPosition.OMgetRqMsg())
        Dim Nest_columns As String = theFileUploadForm.lstValidationFine.Items(Num)
        ' Progress is reported with the total and the 1-based row number, so the last row reports
        ' Count of Count.
        Progress_Bar(Progress_Count, Num + 1)
        commodityString = Split(Nest_columns, ",")

        ' If both quantity columns are empty, skip the row
        If Val(commodityString(8)) = 0 And Val(commodityString(10)) = 0 Then
          GoTo marker
        End If

        ' Futures are looked up with strike -1. Option strikes are scaled to the table's units:
        ' 72.25 on cde_fo becomes 722500000, 2500.5 on nse_fo becomes 250050. Price is a Long, so
        ' fractions left after scaling are rounded away.
        If Mid(commodityString(3), 1, 3) = "FUT" Then
          price = -1

        ElseIf Mid(commodityString(3), 1, 3) = "OPT" Then
          If commodityString(2) = "cde_fo" Or commodityString(2) = "bcs_fo" Then
            price = Val(commodityString(6)) * 10 ^ 7

          ElseIf commodityString(2) = "mcx_sx" Then

            price = Val(commodityString(6)) * 10000
          Else
            price = Val(commodityString(6)) * 100

          End If

        End If

        ' split the expiry date and expand a two digit year to four digits

        filterstr = Split(Trim(commodityString(5)), "-")
        ' A two-digit year takes the first two digits of the current year, so in 2025 "27-mar-25"
        ' becomes "27-MAR-2025". Four-digit years pass unchanged, and an expiry without two
        ' hyphens throws, ending the run through the Catch.
        If Len(filterstr(2)) <> 4 Then
          If Len(filterstr(2)) = 2 Then
            Dim Centuary As String = Microsoft.VisualBasic.Left(Year(Now()), 2)
            filterstr(2) = Centuary & filterstr(2)
            commodityString(5) = UCase(filterstr(0) & "-" & filterstr(1) & "-" & filterstr(2))
          End If
        End If

        Dim TotalQuantity As String = ""

        ' Each segment has its own contract table. All branches filter on instrument, symbol,
        ' expiry, strike and option type, and only the first match is used.
        If commodityString(2) = "nse_fo" Then


          DrContract = ContractTable.Select("InstrumentName='" & Trim(commodityString(3)) & " ' AND Symbol='" & Trim(commodityString(4)) & "' AND ExpiryDate='" & Trim(commodityString(5)) _
          & "' AND StrikePrice ='" & Trim(price) & "' and OptionType='" & Trim(commodityString(7)) & "'")

        ElseIf commodityString(2) = "ncx_fo" Then

          DrContract = ncdexContractTable.Select("InstrumentName='" & Trim(commodityString(3)) & " ' AND Symbol='" & Trim(commodityString(4)) & "' AND ExpiryDate='" & Trim(commodityString(5)) _
          & "' AND StrikePrice ='" & Val(price) & "' and OptionType='" & Trim(commodityString(7)) & "'")

        ElseIf commodityString(2) = "mcx_fo" Then

          DrContract = mcxContractTable.Select("InstrumentName='" & Trim(commodityString(3)) & " ' AND Symbol='" & Trim(commodityString(4)) & "' AND ExpiryDate='" & Trim(commodityString(5)) _
          & "' AND StrikePrice ='" & Val(price) & "' and OptionType='" & Trim(commodityString(7)) & "'")
        ElseIf commodityString(2) = "mcx_sx" Then

          DrContract = mcxsxContractTable.Select("InstrumentName='" & Trim(commodityString(3)) & " ' AND Symbol='" & Trim(commodityString(4)) & "' AND ExpiryDate='" & Trim(commodityString(5)) _
          & "' AND StrikePrice ='" & Val(price) & "' and OptionType='" & Trim(commodityString(7)) & "'")

        ElseIf commodityString(2) = "cde_fo" Then

          DrContract = CDContractTable.Select("InstrumentName='" & Trim(commodityString(3)) & " ' AND Symbol='" & Trim(commodityString(4)) & "' AND ExpiryDate='" & Trim(commodityString(5)) _
          & "' AND StrikePrice ='" & Val(price) & "' and OptionType='" & Trim(commodityString(7)) & "'")


        ElseIf commodityString(2) = "bcs_fo" Then

          DrContract = bse_CDContractTable.Select("InstrumentName='" & Trim(commodityString(3)) & " ' AND Symbol='" & Trim(commodityString(4)) & "' AND ExpiryDate='" & Trim(commodityString(5)) _
          & "' AND StrikePrice ='" & Val(price) & "' and OptionType='" & Trim(commodityString(7)) & "'")
        ElseIf (commodityString(2) = "mcx_cmfo") Then
          ' For mcx_cmfo futures the strike is matched as 0 instead of -1.
          If Mid(commodityString(3), 1, 3) = "FUT" Then
            price = 0
          End If
          DrContract = ContractTableMCXFO.Select("InstrumentName='" & Trim(commodityString(3)) & " ' AND Symbol='" & Trim(commodityString(4)) & "' AND ExpiryDate='" & Trim(UCase(commodityString(5))) _
          & "' AND StrikePrice ='" & Trim(price) & "' and OptionType='" & Trim(commodityString(7)) & "'")
        ElseIf (commodityString(2) = "bse_com") Then

          DrContract = BCX_CO_ContractTable.Select("InstrumentName='" & Trim(commodityString(3)) & " ' AND Symbol='" & Trim(commodityString(4)) & "' AND ExpiryDate='" & Trim(UCase(commodityString(5))) _
          & "' AND StrikePrice ='" & Val(price) & "' and OptionType='" & Trim(commodityString(7)) & "'")
        ElseIf (commodityString(2) = "nse_com") Then

          DrContract = NSE_CO_ContractTable.Select("InstrumentName='" & Trim(commodityString(3)) & " ' AND Symbol='" & Trim(commodityString(4)) & "' AND ExpiryDate='" & Trim(UCase(commodityString(5))) _
       & "' AND StrikePrice ='" & Val(price) & "' and OptionType='" & Trim(commodityString(7)) & "'")
        End If
        If DrContract.Length() > 0 Then
          TokenNo = DrContract(0)("Token").ToString
          ' Blank or zero factors are replaced by 1, so the price divisions below never divide by
          ' zero and default to no scaling.
          If commodityString(2) = "mcx_fo" Or commodityString(2) = "mcx_sx" Or commodityString(2) = "ncx_fo" Then
            LotSize = DrContract(0)("LotSize")
            If DrContract(0)("PriceNum") = "" OrElse DrContract(0)("PriceNum") = 0 Then
              PriceNum = 1
            Else
              PriceNum = DrContract(0)("PriceNum")
            End If
            If DrContract(0)("PriceDen") = "" OrElse DrContract(0)("PriceDen") = 0 Then
              PriceDen = 1
            Else
              PriceDen = DrContract(0)("PriceDen")
            End If
            If DrContract(0)("GeneralNum") = "" OrElse DrContract(0)("GeneralNum") = 0 Then
              GeneralNum = 1
            Else
              GeneralNum = DrContract(0)("GeneralNum")
            End If
            If DrContract(0)("GeneralDen") = "" OrElse DrContract(0)("GeneralDen") = 0 Then
              GeneralDen = 1
            Else
              GeneralDen = DrContract(0)("GeneralDen")
            End If
          End If

          ' exp is the power of ten applied to prices. The currency segments read it and
          ' Multiplier from the contract, and mcx_sx fixes it at 4.
          If commodityString(2) = "cde_fo" Or commodityString(2) = "bcs_fo" Then
            exp = Integer.Parse(DrContract(0)("Precision").ToString)
            '' commodity level (multiplier)
            multiplier = DrContract(0)("Multiplier")
          ElseIf commodityString(2) = "mcx_sx" Then
            exp = 4
          End If

          ' With the postfix option ticked, user, account and account reference all get "-" plus
          ' BrokerCode, so "abc" becomes "ABC-" followed by the code.
          If (theFileUploadForm.chkPostFixBroker.Checked) Then

            omcfPos.OMaddData(31003, Trim(UCase(commodityString(0))) & "-" & BrokerCode)         'USERID
          Else
            omcfPos.OMaddData(31003, Trim(UCase(commodityString(0))))
          End If

          If (theFileUploadForm.chkPostFixBroker.Checked) Then

            omcfPos.OMaddData(54001, Trim(UCase(commodityString(1))) & "-" & BrokerCode)

          Else
            omcfPos.OMaddData(54001, Trim(UCase(commodityString(1))))               ' able to give seprate ref number instead of Internal account ref
          End If

          If (theFileUploadForm.chkPostFixBroker.Checked) Then
            omcfPos.OMaddData(64050, "account-" & Trim(UCase(commodityString(1))) & "-" & BrokerCode)
          Else
            omcfPos.OMaddData(64050, "account-" & Trim(UCase(commodityString(1))))
          End If


          omcfPos.OMaddData(63001, Trim(commodityString(2)))
          omcfPos.OMaddData(10100, Trim(TokenNo))

          ' Only one side is sent per row: buy when column 8 is non-zero, else sell when column 10
          ' is non-zero. Tags 64770/64772 carry buy quantity and price, 64771/64773 sell.
          If commodityString(2) = "mcx_fo" Then


            If Val(commodityString(8)) <> 0 Then
              omcfPos.OMaddData(12003, "B")
              ' Lots become units, and the price is scaled by 100 and divided by the general and
              ' price ratios. For example, 5000.5 with all factors 1 gives 500050, and with a
              ' general ratio of 10 it gives 50005.
              omcfPos.OMaddData(64770, Val(commodityString(8)) * LotSize)


              omcfPos.OMaddData(64772, Val(commodityString(9)) * 100 / ((GeneralNum / GeneralDen) * (PriceNum / PriceDen)))

            ElseIf Val(commodityString(10)) <> 0 Then
              omcfPos.OMaddData(12003, "S")
              omcfPos.OMaddData(64771, Val(commodityString(10)) * LotSize)

              omcfPos.OMaddData(64773, Val(commodityString(11)) * 100 / ((GeneralNum / GeneralDen) * (PriceNum / PriceDen)))
            End If
          ElseIf commodityString(2) = "ncx_fo" Then
            ' With INWEIGHTS "N" lots are converted by lot size, and with "Y" the quantity is sent
            ' unchanged. Any other value adds no side fields, but the message is still submitted.
            If UCase(strInWeights) = "N" Then
              If Val(commodityString(8)) <> 0 Then
                omcfPos.OMaddData(12003, "B")
                omcfPos.OMaddData(64770, Val(commodityString(8)) * LotSize)

                omcfPos.OMaddData(64772, Val(commodityString(9)) * 100 / ((GeneralNum / GeneralDen) * (PriceNum / PriceDen)))

              ElseIf Val(commodityString(10)) <> 0 Then
                omcfPos.OMaddData(12003, "S")
                omcfPos.OMaddData(64771, Val(commodityString(10)) * LotSize)

                omcfPos.OMaddData(64773, Val(commodityString(11)) * 100 / ((GeneralNum / GeneralDen) * (PriceNum / PriceDen)))
              End If

            ElseIf UCase(strInWeights) = "Y" Then
              If Val(commodityString(8)) <> 0 Then
                omcfPos.OMaddData(12003, "B")
                omcfPos.OMaddData(64770, Val(commodityString(8)))

                omcfPos.OMaddData(64772, Val(commodityString(9)) * 100 / ((GeneralNum / GeneralDen) * (PriceNum / PriceDen)))

              ElseIf Val(commodityString(10)) <> 0 Then
                omcfPos.OMaddData(12003, "S")
                omcfPos.OMaddData(64771, Val(commodityString(10)))

                omcfPos.OMaddData(64773, Val(commodityString(11)) * 100 / ((GeneralNum / GeneralDen) * (PriceNum / PriceDen)))
              End If
            End If

          ElseIf commodityString(2) = "cde_fo" Then

            ' ' THIS IS CURRENCY DERIVATIVES

            If Val(commodityString(8)) <> 0 Then
              omcfPos.OMaddData(12003, "B")
              omcfPos.OMaddData(64770, Val(commodityString(8)))


              ' The multiplier is taken in thousandths here. For example, 74.2525 with exp 4 and
              ' multiplier 1000 gives 742525.
              omcfPos.OMaddData(64772, Val(commodityString(9)) * 10 ^ exp / (multiplier / 1000))

            ElseIf Val(commodityString(10)) <> 0 Then
              omcfPos.OMaddData(12003, "S")
              omcfPos.OMaddData(64771, Val(commodityString(10)))

              omcfPos.OMaddData(64773, Val(commodityString(11)) * 10 ^ exp / (multiplier / 1000))
            End If
          ElseIf commodityString(2) = "bcs_fo" Then

            ' THIS IS CURRENCY DERIVATIVES

            If Val(commodityString(8)) <> 0 Then
              omcfPos.OMaddData(12003, "B")
              omcfPos.OMaddData(64770, Val(commodityString(8)))


              ' Unlike cde_fo, the full multiplier is the divisor. For example, 74.2525 with exp 4
              ' and multiplier 1 gives 742525.
              omcfPos.OMaddData(64772, Val(commodityString(9)) * (10 ^ exp / multiplier))

            ElseIf Val(commodityString(10)) <> 0 Then
              omcfPos.OMaddData(12003, "S")
              omcfPos.OMaddData(64771, Val(commodityString(10)))

              omcfPos.OMaddData(64773, Val(commodityString(11)) * (10 ^ exp / multiplier))
            End If
          ElseIf commodityString(2) = "mcx_sx" Then

            ' THIS IS MCX_SX 

            If Val(commodityString(8)) <> 0 Then
              omcfPos.OMaddData(12003, "B")
              omcfPos.OMaddData(64770, Val(commodityString(8)) * LotSize)


              ' The fixed exp of 4 scales the price before dividing by the contract ratios, so
              ' 12.5 with all factors 1 gives 125000.
              omcfPos.OMaddData(64772, Val(commodityString(9)) * 10 ^ exp / (GeneralNum / GeneralDen * (PriceNum / PriceDen)))

            ElseIf Val(commodityString(10)) <> 0 Then
              omcfPos.OMaddData(12003, "S")
              omcfPos.OMaddData(64771, Val(commodityString(10)) * LotSize)

              omcfPos.OMaddData(64773, Val(commodityString(11)) * 10 ^ exp / (GeneralNum / GeneralDen * (PriceNum / PriceDen)))
            End If
            ' END of MCX_SX
          Else
            ' The remaining segments (nse_fo, mcx_cmfo, bse_com, nse_com) send quantity as given
            ' and price times 100.
            If Val(commodityString(8)) <> 0 Then
              omcfPos.OMaddData(12003, "B")
              omcfPos.OMaddData(64770, Val(commodityString(8)))

              omcfPos.OMaddData(64772, Val(commodityString(9)) * 100)

            ElseIf Val(commodityString(10)) <> 0 Then
              omcfPos.OMaddData(12003, "S")
              omcfPos.OMaddData(64771, Val(commodityString(10)))
              omcfPos.OMaddData(64773, Val(commodityString(11)) * 100)
            End If

          End If

          omcfPos.OMaddData(64030, Trim(commodityString(12)))
          omcfPos.OMaddData(54211, "user cf pos")                       ' Update text if any
          omcfPos.OMaddData(64056, UserIdBroker)                                 ' Update Broker login id 

          omcfPos.OMaddData(54247, Trim(SourceUserId))                 'Update Source user id 

          ' The position date sent is always today's date, in whatever form getDateBOE produces.
          omcfPos.OMaddData(50100, getDateBOE(Now()))
          omcfPos.OMaddData(63059, "1")               ''fine
          ' Tag 32760 carries the zero-based row index and the total, for example "0,25" for the
          ' first of 25 rows.
          omcfPos.OMaddData(32760, Num & "," & Count)


          ' Each row is submitted as soon as it is built; the returned request is not kept.
          ' Responses arrive through the shared callback.
          Dim omRqPos As OMRequest = oNestNexusEngine.addRq(omcfPos, oCrqcb, oCxProperty)
          omcfPos = Nothing
        Else
          ' A row whose contract is not found is dropped with no message to the user.
          omcfPos = Nothing
        End If

' Target for skipped rows; the loop moves on to the next row.
marker:

      Next

      ' Jumps past the Catch. The function never assigns a return value, so callers receive
      ' Nothing.
      GoTo End_Function
    Catch ex As Exception
      ' Only the exception text is shown, without naming the row that failed.
      MsgBox(ex.Message)
    End Try
End_Function:

  End Function
#End Region

End Module
