' Turns the rows already accepted into the upload form's validation list into scrip-basket
' requests for the NEST engine. Each row is a pipe-delimited string. The add-basket methods
' resolve each row to an instrument token, gather the matched tokens and quantities into one
' message, and submit it once; unmatched rows go to the form's failure list. The assign method
' instead sends one message per row, and the restricted-basket method adds each row's first field
' as a token with no lookup. Every method updates the progress bar per row and stamps UserIdBroker
' and SourceUserId before submitting through oNestNexusEngine.addRq, and the single-message
' methods also write the shared resp_count.
Imports System.IO
Imports System.Math
Imports com.prideren.omne
Imports com.prideren.omne.ose
Imports com.prideren.omne.om
Imports nest_file_uploader.nsNest_Net.modCallBack
Imports nest_file_uploader.nsNest_Net.modGeneral
Imports nest_file_uploader.nsNest_Net.modDataset

Partial Module modRequest

    '*********************************************************************************
    'SCRIP BASKET REQUEST
    '*********************************************************************************

    '///////////////////////////////////////////////////////////////////////////////////////////////////////////
    'To upload NSE Scrip files
    '///////////////////////////////////////////////////////////////////////////////////////////////////////////

    Public Function ReqNSEScripBasket()
        ' Builds one add-basket message for cash-segment baskets. Columns 0 and 1 of each row
        ' become GetToken's second and third arguments, and column 2 is the quantity. The exchange
        ' given to GetToken and the 63001 segment value both follow the text of cboOptions ("NSE
        ' Scrip Basket" or "MCXSX-CM Scrip Basket").
        Const strField = 0
        Const intToken = 1

        Dim oResponseCb As New CRqCb_Response_count_OnlyOne
        Dim oContext = New Object
        Dim strFields As String()
        Dim dPercentage As Double
        Dim intCount As Integer
        Dim flagRowCount As Boolean
        Dim intRowCount As Integer
        Dim strRowCount As String
        Dim drNSE() As DataRow
        Dim orqNse As OMRequest
        Dim onmNse As OMNM
        Dim strToken As String

        Const intQty = 2

        intRowCount = theFileUploadForm.lstValidationFine.Items.Count
        ' dPercentage holds the total row count, and Progress_Bar gets it with the 1-based row
        ' position. For example, index 2 of a ten-row list is reported as 3 of 10.
        dPercentage = theFileUploadForm.lstValidationFine.Items.Count
        flagRowCount = False
        ' A single message is created before the loop, so each matched row is appended to it as a
        ' repeated 10100/54103 pair and the whole basket goes out in one request.
        Dim orqRequest As New OMRequest("om_add_scrip_basket_fu")
        onmNse = New OMNM(orqRequest.OMgetRqMsg)

        'loop for optimized response handling
        For intCount = 0 To intRowCount - 1
            strRowCount = theFileUploadForm.lstValidationFine.Items.Item(intCount)
            Progress_Bar(dPercentage, intCount + 1)

            ' Split with limit -1 keeps every field, including empty trailing ones.
            strFields = Split(strRowCount, "|", -1)

            ' Rows whose first field is blank are skipped silently: they add no data and are not
            ' listed as failures.
            If Not (Trim$(strFields(strField)) = "") Then
                'search token
                If (theFileUploadForm.cboOptions.Text = "NSE Scrip Basket") Then
                    strToken = GetToken("NSE", Trim$(strFields(strField)), Trim$(strFields(intToken)), "", "", 0, "", "", "", "", "", "")
                ElseIf theFileUploadForm.cboOptions.Text = "MCXSX-CM Scrip Basket" Then
                    strToken = GetToken("MCXSX-EQ", Trim$(strFields(strField)), Trim$(strFields(intToken)), "", "", 0, "", "", "", "", "", "")
                End If

                ' Only a non-empty token counts as a match. flagRowCount records that at least one
                ' pair was added, which decides later whether anything is sent.
                If Not (strToken = "") Then
                    flagRowCount = True

                    onmNse.OMaddData(10100, strToken)
                    onmNse.OMaddData(54103, Trim$(strFields(intQty)))
                Else
                    ' The failure text shows the two lookup fields as read, untrimmed.
                    theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the Scrip file uploaded :" & strFields(strField) & " " & strFields(intToken))

                End If
            Else

            End If

        Next

        ' When no row matched, the message is abandoned and only a log line is written; none of
        ' the header fields below are added.
        If flagRowCount = False Then
            WriteLog("No Rows to upload", "")
            Exit Function

        End If

        ' The segment value mirrors the lookup exchange chosen in the loop: "nse_cm" for NSE and
        ' "mcx_cm" for MCXSX-CM.
        If theFileUploadForm.cboOptions.Text = "NSE Scrip Basket" Then
            onmNse.OMaddData(63001, "nse_cm")
        ElseIf theFileUploadForm.cboOptions.Text = "MCXSX-CM Scrip Basket" Then
            onmNse.OMaddData(63001, "mcx_cm")
        End If

        onmNse.OMaddData(64028, Trim$(theFileUploadForm.txtBasketName.Text))

        ' The 41340 field is optional and is sent only when the form's percentage box holds
        ' non-blank text.
        If Not Trim$(theFileUploadForm.txtBasketPer.Text) = "" Then
            onmNse.OMaddData(41340, Trim$(theFileUploadForm.txtBasketPer.Text))
        End If
        onmNse.OMaddData(64030, Trim$(theFileUploadForm.cmbProductCode.Text))
        onmNse.OMaddData(64056, UserIdBroker)
        onmNse.OMaddData(54247, Trim$(SourceUserId))
        ' After the For loop, intCount equals intRowCount, so an eight-row list sends "8,8" here.
        onmNse.OMaddData(32760, intCount & "," & intRowCount) 'if want to see the item of the datagid corresponding to this response request then send the trigger as the rowindex
        ' resp_count is shared module state. It receives the last row index (row count minus one),
        ' not the number of rows that matched.
        resp_count = intRowCount - 1
        ' The message is submitted once with the count-only callback, and the local reference is
        ' dropped right after.
        orqNse = oNestNexusEngine.addRq(onmNse, oResponseCb, oContext) 'Invocation of the request is done
        onmNse = Nothing
        Exit Function
    End Function

  
    '///////////////////////////////////////////////////////////////////////////////////////////////////////////
    'To upload NFO Scrip files
    '///////////////////////////////////////////////////////////////////////////////////////////////////////////

    Public Function ReqNFOScripBasket(ByVal strExch As String)
        ' Builds one add-basket message for derivative baskets of the given exchange. Columns
        ' follow the constants below: column 0 is tested for FUT/OPT prefixes, then come the
        ' GetToken second argument, expiry, strike, option type and quantity. NSEL rows are
        ' matched against NSELContractTable; other exchanges go through GetToken after the strike
        ' and expiry are normalised.
        Dim oResponseCb As New CRqCb_Response_count_OnlyOne
        Dim oContext = New Object
        Dim dPercentage As Double
        Dim intRowCount As Integer
        Dim intCount As Integer
        Dim strRowCount As String
        Dim strFields As String()
        Dim flagRowCount As Boolean = False

        Dim strSearchToken As String
        Dim lngStrike As Long

        Dim strYear, strMonth As String
        Dim strTokens() As String

        Dim drNSEL() As DataRow
        Dim strExpiry() As String
        Dim strTempStr As String
        Dim onmCombo As OMNM
        Dim orqCombo As OMRequest
        Dim strRqName As String

        Const intFields = 7

        'const array counters
        Const intSymbol = 0
        Const inLotSize = 1
        Const intExpiry = 2
        Const intStrike = 3
        Const intOptionType = 4
        Const intQty = 5
        Const intType = 6

        Const strExp = 0

        intRowCount = theFileUploadForm.lstValidationFine.Items.Count
        dPercentage = theFileUploadForm.lstValidationFine.Items.Count

        'select request for nfo and combo exch 
        If strExch = "NFO" Then
            ' All four accepted exchanges use the same request name. strExch only changes the
            ' lookup path and the tags added after the loop.
            strRqName = "om_add_scrip_basket_fu"
        ElseIf strExch = "NCDEX" Or strExch = "MCX" Or strExch = "NSEL" Then
            strRqName = "om_add_scrip_basket_fu"
        End If

        Dim orqRequest As New OMRequest(strRqName)
        onmCombo = New OMNM(orqRequest.OMgetRqMsg)

        'loop for optimized response handling
        For intCount = 0 To intRowCount - 1
            strRowCount = theFileUploadForm.lstValidationFine.Items.Item(intCount)
            strSearchToken = ""
            Progress_Bar(dPercentage, intCount + 1)

            strFields = Split(strRowCount, "|", -1)
            If strExch = "NSEL" Then
                ' The filter is a DataTable expression, so single quotes in the two fields are
                ' doubled to keep each literal intact. Only the first matching row's Token is
                ' used.
                drNSEL = NSELContractTable.Select("InstrumentName='" & Replace(Trim$(strFields(0)), "'", "''") & " ' AND Symbol='" & Replace(Trim$(strFields(1)), "'", "''") & "'")
                If drNSEL.Length > 0 Then
                    strSearchToken = drNSEL(0).Item("Token").ToString
                End If
            Else
                If Not Trim$(strFields(intSymbol)) = "" Then
                    ' Futures are looked up with strike -1. Options multiply the strike by 100,
                    ' and only when the row has at least four fields; for example, "1250.5"
                    ' becomes 125050.
                    If Mid$(strFields(intSymbol), 1, 3) = "FUT" Then
                        lngStrike = -1
                    ElseIf Mid$(strFields(intSymbol), 1, 3) = "OPT" Then
                        If Not UBound(strFields) < 3 Then
                            lngStrike = Val(strFields(intStrike)) * 100
                        End If
                    End If

                    'Expiry change
                    strExpiry = Split(Trim$(strFields(intExpiry)), "-")
                    ' When the third dash-separated part of the expiry has two characters, the
                    ' first two digits of the current year are prepended and the whole expiry is
                    ' upper-cased. Four-character years and any other lengths pass through
                    ' unchanged.
                    If Not Len(strExpiry(strExp + 2)) = 4 Then
                        If Len(strExpiry(strExp + 2)) = 2 Then
                            strYear = Mid$(Year(Now), 1, 2)
                            strExpiry(strExp + 2) = strYear & strExpiry(strExp + 2)
                            strFields(intExpiry) = UCase$(strExpiry(strExp) & "-" & strExpiry(strExp + 1) & "-" & strExpiry(strExp + 2))

                        End If
                    End If

                    ' For MCX, the expiry text is parsed as a date to get an upper-case
                    ' three-letter month and a two-digit year. Mid$ from position 3 of the
                    ' four-digit year keeps its last two digits. The strike is then passed as raw
                    ' trimmed text instead of lngStrike.
                    If (strExch = "MCX") Then
                        strTempStr = strFields(intExpiry)

                        strMonth = UCase$(MonthName(Month(strTempStr), True))
                        strYear = Mid$(Year(strTempStr), 3, 4)
                        'search token
                        strSearchToken = GetToken(strExch, _
                                                  Trim$(strFields(inLotSize)), _
                                                  "", _
                                                  Trim$(strFields(intSymbol)), _
                                                  Trim$(strFields(intExpiry)), _
                                                  Trim$(strFields(intStrike)), _
                                                  Trim$(strFields(intOptionType)), _
                                                  strMonth, strYear, "", "", "")

                    Else

                        'search token
                        strSearchToken = GetToken(strExch, _
                                                  Trim$(strFields(inLotSize)), _
                                                  "", _
                                                  Trim$(strFields(intSymbol)), _
                                                  Trim$(strFields(intExpiry)), _
                                                  lngStrike, _
                                                  Trim$(strFields(intOptionType)), _
                                                  "", "", "", "", "")


                    End If
                    If strExch = "NFO" Then
                    ElseIf (strExch = "NCDEX") Or (strExch = "MCX") Then
                        ' For NCDEX and MCX, a lookup that returns exactly two comma-separated
                        ' tokens is cut to the first one. Any other result, including three or
                        ' more tokens, is kept whole. NFO results are used as returned.
                        strTokens = Split(strSearchToken, ",")
                        If UBound(strTokens) = 1 Then
                            strSearchToken = strTokens(0)
                        End If
                    End If
                End If

            End If

            If Not (strSearchToken = "") Then
                flagRowCount = True
                onmCombo.OMaddData(10100, strSearchToken)
                onmCombo.OMaddData(54103, Trim$(strFields(intQty)))

            Else
                ' Rows whose lookup found nothing are listed here with five of their fields; on
                ' non-NSEL exchanges this includes rows with a blank first field.
                theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the contract file uploaded :" & strFields(intSymbol) & ", " & strFields(inLotSize) & ", " & strFields(intExpiry) & ", " & strFields(intStrike) & ", " & strFields(intOptionType))

            End If
        Next

        If flagRowCount = False Then
            WriteLog("No Rows to upload", "")
            Exit Function
        End If
        ' Segments maps the exchange name to the 63001 segment value.
        onmCombo.OMaddData(63001, Segments(strExch))
        ' The basket-name tag depends on the exchange: 64403 for NFO, 41027 for NCDEX and MCX, and
        ' 41228 for NSEL.
        If strExch = "NFO" Then
            onmCombo.OMaddData(64403, Trim$(theFileUploadForm.txtBasketName.Text))
        ElseIf (strExch = "NCDEX") Or (strExch = "MCX") Then
            onmCombo.OMaddData(41027, Trim$(theFileUploadForm.txtBasketName.Text))
        ElseIf strExch = "NSEL" Then
            onmCombo.OMaddData(41228, Trim$(theFileUploadForm.txtBasketName.Text))
        End If

        If Not Trim$(theFileUploadForm.txtBasketPer.Text) = "" Then
            onmCombo.OMaddData(41340, Trim$(theFileUploadForm.txtBasketPer.Text))
        End If

        onmCombo.OMaddData(64056, UserIdBroker)
        onmCombo.OMaddData(64030, Trim$(theFileUploadForm.cmbProductCode.Text))
        onmCombo.OMaddData(54247, Trim$(SourceUserId))
        onmCombo.OMaddData(32760, intCount & "," & intRowCount) 'if want to see the item of the datagid corresponding to this response request then send the trigger as the rowindex
        ' As in the cash method, this holds the last row index rather than the match count.
        resp_count = intRowCount - 1
        orqCombo = oNestNexusEngine.addRq(onmCombo, oResponseCb, oContext) 'Invocation of the request is done
        onmCombo = Nothing
        Exit Function

    End Function

    '///////////////////////////////////////////////////////////////////////////////////////////////////////////
    'To upload Scrip Basket files
    '///////////////////////////////////////////////////////////////////////////////////////////////////////////

    Public Function ReqScripBasket()

        'const array counters
        Const intSymbol = 0
        ' Builds one add-basket message where each row names its own type in column 6, so the
        ' token lookup and strike scaling follow that column. Any exception ends the upload in the
        ' Catch with a message box, and nothing is sent if it occurs before addRq. For example, a
        ' row with fewer than seven fields fails on the column 6 read.
        Const inLotSize = 1
        Const intExpiry = 2
        Const intStrike = 3
        Const intOptionType = 4
        Const intQty = 5
        Const intType = 6

        Const strExp = 0

        Try
            Dim intRowCount As Integer
            Const intFields = 7
            Dim oResponseCb As New CRqCb_Response_count_OnlyOne
            Dim oContext = New Object
            Dim flagRowCount As Boolean = False

            Dim dPercentage As Double
            Dim intCount As Integer
            Dim strRowCount As String
            Dim strFields As String()
            Dim strSymbol As String
            Dim strSearchToken As String
            Dim strTokens() As String
            Dim strTokensForCDS() As String
            Dim strType As String

            Dim lngStrike As Long
            Dim strYear, strMonth As String
            Dim strRqName As String
            Dim drSysMod() As DataRow

            intRowCount = theFileUploadForm.lstValidationFine.Items.Count
            dPercentage = theFileUploadForm.lstValidationFine.Items.Count

            strRqName = "om_add_scrip_basket_fu"

            Dim orqNse As OMRequest
            Dim onmNse As OMNM

            Dim orqRequest As New OMRequest(strRqName)
            onmNse = New OMNM(orqRequest.OMgetRqMsg)

            'loop for optimized response handling
            For intCount = 0 To intRowCount - 1
                strRowCount = theFileUploadForm.lstValidationFine.Items.Item(intCount)
                strSearchToken = ""
                Progress_Bar(dPercentage, intCount + 1)
                strFields = Split(strRowCount, "|", -1)

                ' strType is overwritten on every row, so after the loop it holds the type of the
                ' last row read.
                strType = strFields(intType)

                ' Futures use strike -1, and for NSE-COM, BSE-COM and BCD the option type is
                ' forced to "XX". Options are multiplied by 100, with these exceptions: BSE-COM
                ' converts the strike with CLng unscaled, and BCD "OPTCUR" and CDS options use
                ' 10,000,000, so 82.25 becomes 822500000.
                If (strFields(intType) = "NSE-COM") Then
                    If Mid$(strFields(intSymbol), 1, 3) = "FUT" Then
                        lngStrike = -1
                        strFields(intOptionType) = "XX"

                    ElseIf Mid$(strFields(intSymbol), 1, 3) = "OPT" Then
                        lngStrike = Val(strFields(intStrike)) * 100
                    End If
                ElseIf strFields(intType) = "BSE-COM" Then
                    If Mid$(strFields(intSymbol), 1, 3) = "FUT" Then
                        lngStrike = -1
                        strFields(intOptionType) = "XX"

                    ElseIf Mid$(strFields(intSymbol), 1, 3) = "OPT" Then
                        ' CLng rounds fractional text with banker's rounding. Non-numeric text
                        ' throws and lands in the Catch.
                        lngStrike = CLng(strFields(intStrike))

                    End If

                ElseIf strFields(intType) = "BCD" Then

                    If Mid$(strFields(intSymbol), 1, 3) = "FUT" Then
                        lngStrike = -1
                        strFields(intOptionType) = "XX"

                    ElseIf Trim$(strFields(intSymbol)) = "OPTCUR" Then

                        ' OPTCUR is tested on the whole trimmed symbol before the generic "OPT"
                        ' prefix test, so it takes the larger multiplier.
                        lngStrike = Val(strFields(intStrike)) * 100000 * 100


                    ElseIf Mid$(strFields(intSymbol), 1, 3) = "OPT" Then
                        lngStrike = Val(strFields(intStrike)) * 100

                    End If

                ElseIf strFields(intType) = "BFO" Then

                    ' BFO symbols are compared whole. EF, IF and SF are looked up with strike 0,
                    ' and EO, IO and SO with the strike times 100.
                    If Trim$(strFields(intSymbol)) = "EF" Or Trim$(strFields(intSymbol)) = "IF" Or Trim$(strFields(intSymbol)) = "SF" Then
                        lngStrike = 0

                    ElseIf Trim$(strFields(intSymbol)) = "EO" Or Trim$(strFields(intSymbol)) = "IO" Or Trim$(strFields(intSymbol)) = "SO" Then
                        lngStrike = Val(strFields(intStrike)) * 100



                    End If

                ElseIf strType = "CDS" Then
                    If Mid$(strFields(intSymbol), 1, 3) = "FUT" Then
                        lngStrike = -1

                    ElseIf Mid$(strFields(intSymbol), 1, 3) = "OPT" Then
                        If Not UBound(strFields) < 3 Then
                            lngStrike = Val(strFields(intStrike)) * 10000000
                        End If
                    End If

                End If

                strSearchToken = GetToken(Trim$(strFields(intType)), _
                                     Trim$(strFields(inLotSize)), _
                                     "", _
                                     Trim$(strFields(intSymbol)), _
                                     Trim$(strFields(intExpiry)), _
                                     lngStrike, _
                                     Trim$(strFields(intOptionType)), _
                                     "", "", "", "", "")

                ' A CDS lookup may return several comma-separated tokens, and only the first is
                ' kept. An empty result stays empty, so the row falls into the failure list.
                If strType = "CDS" Then
                    If strSearchToken <> "" Then
                        strTokensForCDS = Split(strSearchToken, ",")
                        strSearchToken = strTokensForCDS(0)
                    End If


                End If

                If Not (strSearchToken = "") Then
                    flagRowCount = True
                    onmNse.OMaddData(10100, strSearchToken)
                    onmNse.OMaddData(54103, Trim$(strFields(intQty)))

                Else
                    theFileUploadForm.lstUpdationFailure.Items.Add("Mismatch with the contract file uploaded :" & strFields(intSymbol) & ", " & strFields(inLotSize) & ", " & strFields(intExpiry) & ", " & strFields(intStrike) & ", " & strFields(intOptionType))

                End If
            Next

            If flagRowCount = False Then
                WriteLog("No Rows to upload", "")
                Exit Function
            End If

            ' The segment and basket-name tag follow the last row's type: 64403 for NFO, BCD, BFO
            ' and CDS; 41027 for NSE-COM and BSE-COM; 41228 for NSEL. Any other type gets no
            ' basket-name field.
            onmNse.OMaddData(63001, Segments(strType))

            If strType = "NFO" Or strType = "BCD" Or strType = "BFO" Or strType = "CDS" Then
                onmNse.OMaddData(64403, Trim$(theFileUploadForm.txtBasketName.Text))
            ElseIf strType = "NSE-COM" Or strType = "BSE-COM" Then
                onmNse.OMaddData(41027, Trim$(theFileUploadForm.txtBasketName.Text))
            ElseIf strType = "NSEL" Then
                onmNse.OMaddData(41228, Trim$(theFileUploadForm.txtBasketName.Text))
            End If

            If Not Trim$(theFileUploadForm.txtBasketPer.Text) = "" Then
                onmNse.OMaddData(41340, Trim$(theFileUploadForm.txtBasketPer.Text))
            End If
            onmNse.OMaddData(64056, UserIdBroker)
            onmNse.OMaddData(64030, Trim$(theFileUploadForm.cmbProductCode.Text))
            onmNse.OMaddData(54247, Trim$(SourceUserId))
            onmNse.OMaddData(32760, intCount & "," & intRowCount) 'if want to see the item of the datagid corresponding to this response request then send the trigger as the rowindex
            ' As in the other batch methods, this holds the last row index, not the number of rows
            ' sent.
            resp_count = intRowCount - 1
            orqNse = oNestNexusEngine.addRq(onmNse, oResponseCb, oContext) 'Invocation of the request is done
            onmNse = Nothing


        Catch ex As Exception
            ' The message box is the only report, and it shows only the exception text.
            MsgBox(ex.Message)
        End Try

    End Function

    '///////////////////////////////////////////////////////////////////////////////////////////////////////////
    'To assign Nest Scrip files
    '///////////////////////////////////////////////////////////////////////////////////////////////////////////

    Public Function ReqAssignScripBasket()
        ' Sends one assign message per row instead of a batch, using the plain CRqCb callback and
        ' leaving resp_count untouched. Column 0 is the basket name, column 1 the segment code,
        ' column 2 the product code, and columns 3 onward are the ids to assign.
        Dim intCount, intRowCount As Integer
        Dim strRowCount As String
        Dim strFields() As String
        Dim intStart As Integer
        Dim dPercentage As Double
        Dim oResponseCb As New CRqCb
        Dim oContext = New Object
        Dim strSymbol As String
        Dim drSysMod() As DataRow

        intRowCount = theFileUploadForm.lstValidationFine.Items.Count
        dPercentage = theFileUploadForm.lstValidationFine.Items.Count
        'initialise request and message
        Dim orqNse As OMRequest
        ' One request object serves as the template, and a fresh OMNM is built from its message
        ' for every row, so no data carries over between rows.
        orqNse = New OMRequest("om_assign_scrip_baskets_fu")

        'loop for optimized response handling
        For intCount = 0 To intRowCount - 1
            Dim onmNse As OMNM
            onmNse = New OMNM(orqNse.OMgetRqMsg)
            strRowCount = theFileUploadForm.lstValidationFine.Items.Item(intCount)
            Progress_Bar(dPercentage, intCount + 1)

            strFields = Split(strRowCount, "|", -1)
            ' The segment code picks the basket-name tag. Cash and IPO codes use 64028; nse_fo,
            ' bcs_fo, bse_fo and cde_fo use 64403; ncx_fo, mcx_fo, nse_com and bse_com use 41027;
            ' nsel_sm uses 41228. An unlisted code still sends 63001 and the ids but no basket
            ' name. The comparison uses the untrimmed field, while 63001 receives the trimmed one.
            If (strFields(1) = "nse_cm" Or strFields(1) = "bse_cm" Or strFields(1) = "bse_ipo" Or strFields(1) = "nse_ipo") Then
                onmNse.OMaddData(64028, Trim$(strFields(0)))
            ElseIf (strFields(1) = "nse_fo" Or strFields(1) = "bcs_fo" Or strFields(1) = "bse_fo" Or strFields(1) = "cde_fo") Then
                onmNse.OMaddData(64403, Trim$(strFields(0)))
            ElseIf (strFields(1) = "ncx_fo" Or strFields(1) = "mcx_fo" Or strFields(1) = "nse_com" Or strFields(1) = "bse_com") Then
                onmNse.OMaddData(41027, Trim$(strFields(0)))
            ElseIf (strFields(1) = "nsel_sm") Then
                onmNse.OMaddData(41228, Trim$(strFields(0)))
            End If

            onmNse.OMaddData(63001, Trim$(strFields(1)))
            onmNse.OMaddData(64030, Trim$(strFields(2)))

            Dim orqNse_inloop As OMRequest

            ' Each column from 3 on is added as a repeated 13034 value, so a row with exactly
            ' three fields adds none. With chkPostFixBroker ticked, each id is sent with "-" and
            ' BrokerCode appended.
            For intStart = 3 To UBound(strFields)
                If theFileUploadForm.chkPostFixBroker.Checked = True Then
                    onmNse.OMaddData(13034, Trim$(strFields(intStart)) & "-" & BrokerCode)
                Else
                    onmNse.OMaddData(13034, Trim$(strFields(intStart)))
                End If
            Next

            onmNse.OMaddData(64056, UserIdBroker)
            onmNse.OMaddData(54247, Trim$(SourceUserId))
            ' The loop is still running here, so the trigger is the current index and total; the
            ' third of ten rows sends "2,10".
            onmNse.OMaddData(32760, intCount & "," & intRowCount) 'if want to see the item of the datagid corresponding to this response request then send the trigger as the rowindex
            ' Each row is submitted immediately inside the loop rather than after it.
            orqNse_inloop = oNestNexusEngine.addRq(onmNse, oResponseCb, oContext) 'Invocation of the request is done
            onmNse = Nothing
        Next


    End Function

    '///////////////////////////////////////////////////////////////////////////////////////////////////////////
    'To add ScripBasket Change Request for BSEWeek
    '///////////////////////////////////////////////////////////////////////////////////////////////////////////

    '001 BseWeek Restricted Scrip Basket

    Public Function ReqBSERestrictedScripBasket()

        ' Builds one restricted-basket message for the bse_cm segment. Column 0 of each row is
        ' added directly as a 10100 token with no lookup, so every row counts and nothing goes to
        ' the failure list.
        Const strField = 0
        Const strValoren = 1

        Dim oResponseCb As New CRqCb_Response_count_OnlyOne
        Dim oContext = New Object

        Dim strFields As String()

        Dim dPercentage As Double
        Dim intCount As Integer
        Dim intRowCount As Integer
        Dim strRowCount As String

        intRowCount = theFileUploadForm.lstValidationFine.Items.Count
        dPercentage = theFileUploadForm.lstValidationFine.Items.Count

        'initialise request and message
        Dim orqRequest As New OMRequest("om_add_rest_scrip_basket")
        Dim onmCombo As New OMNM(orqRequest.OMgetRqMsg)
        Dim orqCombo As OMRequest

        'loop for optimized response handling
        For intCount = 0 To intRowCount - 1
            strRowCount = theFileUploadForm.lstValidationFine.Items.Item(intCount)
            Progress_Bar(dPercentage, intCount + 1)
            ' Split without a limit also keeps every field, and only the first is used.
            strFields = Split(strRowCount, "|")
            onmCombo.OMaddData(10100, Trim$(strFields(strField)))

        Next
        ' The empty check uses the raw row count, since no row can fail the loop above.
        If intRowCount = 0 Then
            WriteLog("No Rows to upload", "")
            Exit Function
        End If
        ' Unlike the add-basket methods, this message carries no 41340 percentage field.
        onmCombo.OMaddData(63001, "bse_cm")
        ' The basket name and product come from the form, as for the other restricted baskets. With
        ' no rows nothing is sent and only a log line is written.
        onmCombo.OMaddData(64029, Trim$(theFileUploadForm.txtBasketName.Text))
        onmCombo.OMaddData(64030, Trim$(theFileUploadForm.cmbProductCode.Text))


        onmCombo.OMaddData(64056, UserIdBroker)
        onmCombo.OMaddData(54247, Trim$(SourceUserId))
        ' After the loop, intCount equals intRowCount, so this sends "n,n" for an n-row list.
        onmCombo.OMaddData(32760, intCount & "," & intRowCount) 'if want to see the item of the datagid corresponding to this response request then send the trigger as the rowindex
        resp_count = intRowCount - 1
        orqCombo = oNestNexusEngine.addRq(onmCombo, oResponseCb, oContext) 'Invocation of the request is done
        onmCombo = Nothing

    End Function

End Module
