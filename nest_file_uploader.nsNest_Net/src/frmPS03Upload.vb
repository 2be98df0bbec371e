' Loads a position CSV picked by the user and turns each usable line into a row of the shared
' ps03_source_file_dt table, holding account, contract and quantity fields. For some source and
' destination pairs it also looks up a destination contract token, then passes the table to the
' request routines for the chosen destination. The lookup tables come first: btn_upload_Click
' builds them from four CSV files under sAppPath and also calls contractmaster and
' cdcontractmaster. Only that handler sets boolInteroperability and enables btnUpload, which the
' Load handler otherwise leaves disabled. The combo boxes cascade on focus loss: the clearing
' choice fills the source list, and the source picks which pair of destinations is offered.
Imports System.Data.SqlClient
Public Class frmPS03Upload
    ''' <summary>
    ''' Source exchange codes offered for the selected clearing value, split into two groups; both
    ''' lists are rebuilt from scratch on every focus loss of cmbClearing.
    ''' </summary>
    Public exchange_list_fo As New ArrayList
    Public exchange_list_com As New ArrayList
    ''' <summary>
    ''' Destination groups that cmbSource_exc_LostFocus checks the source against: the fo list holds
    ''' "NSEFO" and "BSEFO", the com list holds "CD" and "BSECS", so a source is only ever offered
    ''' destinations from its own group.
    ''' </summary>
    Public exchange_dest_list_fo As New ArrayList
    Public exchange_dest_list_com As New ArrayList
    ''' <summary>
    ''' Only records the chosen path in txtBrowse; the file itself is opened later by read_ps03 when
    ''' btnUpload is clicked.
    ''' </summary>
    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        Dim sr As IO.StreamReader, strData As String

        Try
            With OpenFileDialog1
                ' Lists CSV files first, with an all-files fallback, because read_ps03 splits
                ' every line on commas.
                .Filter = "CSV files (*.CSV)|*.CSV|All files|*.*"

                If .ShowDialog() = DialogResult.OK Then
                    txtBrowse.Text = .FileName
                End If
            End With

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            If sr IsNot Nothing Then sr.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Sets up the fixed clearing choices and the product list, and gates the broker and upload
    ''' controls on state prepared elsewhere.
    ''' </summary>
    Private Sub frmPS03Upload_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ir As Integer
        Me.cmbClearing.Items.Add("ICCL")
        Me.cmbClearing.Items.Add("NSCCL")
        ' The post-fix broker option only makes sense when a broker code exists, so a blank or
        ' all-space BrokerCode disables the checkbox.
        If Trim(BrokerCode) = "" Then chkPostFixBroker.Enabled = False Else chkPostFixBroker.Enabled = True

        cmbSource_exc.Items.Clear()
        With cmbProductCode
            ' UBound gives the last index, so the loop runs inclusively from 0 and adds every
            ' element of ProductList.
            For ir = 0 To UBound(ProductList)
                .Items.Add(ProductList(ir))
            Next ir
        End With


        ' Uploading needs the lookup tables built by btn_upload_Click, which is the handler that
        ' sets this flag and re-enables the button.
        If boolInteroperability = False Then btnUpload.Enabled = False
    End Sub
    ''' <summary>
    ''' Clicking the clearing combo wipes the dependent source, destination and file choices, so a
    ''' file or exchange picked under the old clearing value cannot be uploaded under the new one.
    ''' </summary>
    Private Sub cmbClearing_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbClearing.Click
        cmbSource_exc.Items.Clear()
        cmbdest.Items.Clear()
        txtBrowse.Text = ""
        cmbSource_exc.Text = ""
        cmbdest.Text = ""
    End Sub

    ''' <summary>
    ''' Rebuilds the source exchange list from the clearing text: "NSCCL" offers "NSEFO" and "CD",
    ''' "ICCL" offers "BSEFO" and "BSECS", and any other text leaves the source list empty.
    ''' Exceptions are swallowed, so the combos keep whatever state they reached.
    ''' </summary>
    Private Sub cmbClearing_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbClearing.LostFocus
        Dim ir As Integer
        Try
            ' This handler runs on every focus loss, so the lists are cleared before adding to
            ' them; without this each visit would append duplicate codes.
            exchange_list_fo.Clear()
            exchange_list_com.Clear()
            exchange_dest_list_fo.Clear()
            exchange_dest_list_com.Clear()
            If cmbClearing.Text = "NSCCL" Then
                exchange_list_fo.Add("NSEFO")
                exchange_list_fo.Add("CD")
            End If
            If cmbClearing.Text = "ICCL" Then
                exchange_list_com.Add("BSEFO")
                exchange_list_com.Add("BSECS")
            End If
            ' The destination groups are filled whatever the clearing value, because the
            ' destination depends only on which group the source code belongs to.
            exchange_dest_list_fo.Add("NSEFO")
            exchange_dest_list_fo.Add("BSEFO")
            exchange_dest_list_com.Add("CD")
            exchange_dest_list_com.Add("BSECS")
            ' Dependent inputs are reset again here so the user must re-pick source, destination
            ' and file after any change of clearing.
            cmbSource_exc.Items.Clear()
            cmbdest.Items.Clear()
            txtBrowse.Text = ""
            cmbSource_exc.Text = ""
            cmbdest.Text = ""
            ' The fo list is added first, so for "NSCCL" the combo reads "NSEFO" then "CD".
            For ir = 0 To exchange_list_fo.Count - 1
                cmbSource_exc.Items.Add(exchange_list_fo.Item(ir))
            Next ir
            For ir = 0 To exchange_list_com.Count - 1
                cmbSource_exc.Items.Add(exchange_list_com.Item(ir))
            Next ir

        Catch ex As Exception

        End Try

    End Sub

    Private Sub cmbClearing_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbClearing.SelectedIndexChanged
    End Sub

    ''' <summary>
    ''' Offers the destinations that share a group with the chosen source. For example, source "CD"
    ''' is in the com group, so cmbdest gets "CD" and "BSECS"; source "BSEFO" gets "NSEFO" and
    ''' "BSEFO". Typed text found in neither group leaves cmbdest empty.
    ''' </summary>
    Private Sub cmbSource_exc_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbSource_exc.LostFocus
        Dim ir As Integer
        cmbdest.Text = ""
        cmbdest.Items.Clear()
        If exchange_dest_list_fo.Contains(cmbSource_exc.Text) Then
            For ir = 0 To exchange_dest_list_fo.Count - 1
                cmbdest.items.add(exchange_dest_list_fo.Item(ir))
            Next ir
        End If
        If exchange_dest_list_com.Contains(cmbSource_exc.Text) Then
            For ir = 0 To exchange_dest_list_com.Count - 1
                cmbdest.items.add(exchange_dest_list_com.Item(ir))
            Next ir
        End If

    End Sub

    Private Sub cmbSource_exc_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbSource_exc.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Runs one upload: rebuilds an empty ps03_source_file_dt, defines its columns, parses the file
    ''' into it, then calls the two request routines for the destination, the _cf_ variant before
    ''' the plain one. Each gets the source code, product code and post-fix flag.
    ''' </summary>
    Private Sub btnUpload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpload.Click
        Dim Src_Exch As String
        Dim Dest_Exch As String
        If Not (ps03_source_file_ds Is Nothing) Then
            ps03_source_file_ds = Nothing
        End If
        ' Reset before the request routines run; this handler only logs the count afterwards and
        ' never increments it itself.
        iposition_count = 0
        ' A fresh DataSet and table per click means rows from an earlier upload never mix with
        ' this one.
        ps03_source_file_ds = New DataSet("PS03_Master")
        ps03_source_file_dt = ps03_source_file_ds.Tables.Add("PS03Master")
        ' Must come before read_ps03, which writes to the columns by name and would fail on a
        ' table without them.
        Call CreatePS03_source()
        Call read_ps03(cmbSource_exc.Text, cmbdest.Text)
        ' Destination text selects the routine pair; a destination outside these four values runs
        ' no routine but still writes the log line.
        If cmbdest.Text = "CD" Then
            Call ReqPS03CDFile_cf_Interoperability(cmbSource_exc.Text, cmbProductCode.Text, chkPostFixBroker.Checked)
            Call ReqPS03CDFile_Interoperability(cmbSource_exc.Text, cmbProductCode.Text, chkPostFixBroker.Checked)

        ElseIf cmbdest.Text = "NSEFO" Then
            Call ReqPS03File_cf_Interoperability(cmbSource_exc.Text, cmbProductCode.Text, chkPostFixBroker.Checked)
            Call ReqPS03File_Interoperability(cmbSource_exc.Text, cmbProductCode.Text, chkPostFixBroker.Checked)
        ElseIf cmbdest.Text = "BSECS" Then
            Call ReqBSECDSPS03File_cf_Interoperability(cmbSource_exc.Text, cmbProductCode.Text, chkPostFixBroker.Checked)
            Call ReqBSECDSPS03File_Interoperability(cmbSource_exc.Text, cmbProductCode.Text, chkPostFixBroker.Checked)
        ElseIf cmbdest.Text = "BSEFO" Then
            Call ReqBSEFOPS03File_cf_Interoperability(cmbSource_exc.Text, cmbProductCode.Text, chkPostFixBroker.Checked)
            Call ReqBSEFOPS03File_Interoperability(cmbSource_exc.Text, cmbProductCode.Text, chkPostFixBroker.Checked)
        End If
        WriteLog(cmbdest.Text + ": PS03 file is uploaded : No. Of Rows :" & iposition_count, "")

    End Sub

    ''' <summary>
    ''' Parses the CSV at txtBrowse into ps03_source_file_dt, reading fields by fixed index after a
    ''' plain comma split. The column layout and the token lookups depend on strExch (source) and
    ''' strDestExch (destination). Rows whose quantities fail the zero checks are counted in reccnt
    ''' and skipped.
    ''' </summary>
    Private Sub read_ps03(ByVal strExch As String, ByVal strDestExch As String)
        Dim strpath As String
        Dim sr As System.IO.StreamReader, strLine As String
        Dim strArr() As String
        Dim strrec_type As String, str_sp As String, strParticipantClientCode As String, strAccountCode As String, strContractSymbol As String, strContractSymbol1 As String
        Dim strIncome_Tax_No As String, strInstrmentType As String, strUnderlying_Asset_Symbol As String, strExpiryDate As String, strStrikePrice As String, strOption_Type As String, strSec_Name_Long As String, strSec_Name_Short As String, strBUY_OPEN_POS_QTY As String, strbuy_trade_qty As String, strbuy_exct_qty As String, strsell_open_trade_qty As String, strsell_exct_qty As String, strCl_price As String, strNaN As String, straction As String
        Dim reccnt As Integer
        Dim strdate As String, strdate1 As Object, strtime As String
        Dim str_ExpiryDate As String
        Dim strBSEStrikePrice As String, strBSEOption_Type As String
        Dim strInstrument As String, strsymbol As String, strExpiry As String, strToken As String
        Dim strCallPut As String, strPrecision As String, strMultiplier As String
        Dim arr_qrySplit() As String
        Dim dr As DataRow

        strpath = txtBrowse.Text()
        ' The reader is opened outside the Try, so a missing or locked file throws straight to
        ' btnUpload_Click; once inside, the Finally closes the reader even when a bad line throws.
        sr = New System.IO.StreamReader(strpath)
        Try

        ' Peek returns -1 at end of stream, so the loop reads line by line until the file is
        ' exhausted.
        While sr.Peek() <> -1
            strLine = sr.ReadLine()

            ' Blank lines are skipped without being counted.
            If strLine = "" Then
            Else
                strArr = Split(strLine, ",")
                If strExch = "NSEFO" Then
                    ' Val turns non-numeric text into 0, so a row whose buy quantity (field 28)
                    ' and sell quantity (field 30) are both zero or unreadable is counted and
                    ' dropped.
                    If Val(strArr(28)) = 0 And Val(strArr(30)) = 0 Then
                        reccnt = reccnt + 1
                    Else
                        ' Rows with a non-zero value in field 35 or 36 are also counted and
                        ' dropped, and they are included in the single total logged at the end.
                        If Val(strArr(35)) <> 0 Or Val(strArr(36)) <> 0 Then
                            reccnt = reccnt + 1
                        Else
                            dr = ps03_source_file_dt.NewRow()
                            dr.Item("Pro") = strArr(6)
                            dr.Item("AccountId") = strArr(7)
                            dr.Item("InstrumentName") = strArr(8)
                            dr.Item("Symbol") = strArr(9)

                            Dim strMonth As String

                            strdate1 = Split(strArr(10), "-")

                            If Len(strdate1(2)) <> 4 Then
                                If Len(strdate1(2)) = 2 Then
                                    strMonth = Mid(Year(Now), 1, 2)
                                    strdate1(2) = "20" & strdate1(2)
                                End If
                            End If
                            str_ExpiryDate = Mid(strArr(10), 1, 2) & "-" & UCase(Mid(strArr(10), 4, 3)) & "-" & strdate1(2)
                            dr.Item("ExpiryDate") = str_ExpiryDate
                            ' Futures are stored with strike "-1" and option "XX", the same
                            ' markers the contract loaders write, so the later Select filters can
                            ' match futures by these values. Options take fields 11 and 12. Any
                            ' other instrument prefix leaves both row columns empty.
                            If Mid(strArr(8), 1, 3) = "FUT" Then
                                dr.Item("StrikePrice") = "-1"
                                dr.Item("OptionType") = "XX"
                                strStrikePrice = "-1"
                                strOption_Type = "XX"
                            ElseIf Mid(strArr(8), 1, 3) = "OPT" Then
                                dr.Item("StrikePrice") = Val(strArr(11))
                                dr.Item("OptionType") = strArr(12)
                                ' Val strips the text down to its number, so strStrikePrice holds
                                ' the plain numeric form, e.g. field " 1500.50" becomes "1500.5".
                                strStrikePrice = Val(strArr(11))
                                strOption_Type = strArr(12)
                            End If

                            dr.Item("BuyQty") = strArr(28)
                            dr.Item("SellQty") = strArr(30)
                            dr.Item("Price") = strArr(32)

                            ' "BSEFO" destination maps in two steps. First it finds the FO
                            ' applicable row whose APP_ columns match the source contract and
                            ' reads that row's BSE_ side. It then uses those values to look up the
                            ' token in EquityContractTable_Interoperability.
                            If strDestExch = "BSEFO" Then
                                Dim StrInstr As String, strFOSym As String
                                Dim result() As DataRow

                                ' APP_STRIKE is a string column, so the unscaled strike is
                                ' compared as quoted text and must match the applicable file's
                                ' text exactly.
                                result = FO_Applicable_Contract_Table.Select("APP_INSTRUMENT='" & Trim(strArr(8)) & " ' AND APP_SYMBOL='" & Trim(strArr(9)) & "' AND APP_EXPIRY='" & Trim(str_ExpiryDate) & "' AND APP_STRIKE ='" & strStrikePrice & "' and APP_OPTION ='" & Trim(strOption_Type) & "'")
                                If result.Length > 0 Then
                                    StrInstr = result(0).Item("BSE_INSTRUMENT").ToString
                                    strFOSym = result(0).Item("BSE_SYMBOL").ToString
                                    strExpiryDate = result(0).Item("BSE_EXPIRY").ToString
                                    ' A BSE_STRIKE of "-1" is the futures marker and is kept as
                                    ' -1; any other value is multiplied by 100, e.g. "1500.5"
                                    ' becomes 150050, to compare with the Int32 StrikePrice column
                                    ' of the interoperability table.
                                    If result(0).Item("BSE_STRIKE").ToString = "-1" Then
                                        strBSEStrikePrice = Val(result(0).Item("BSE_STRIKE").ToString)
                                    Else
                                        strBSEStrikePrice = Val(result(0).Item("BSE_STRIKE").ToString) * 100
                                    End If
                                    strBSEOption_Type = result(0).Item("BSE_OPTION").ToString


                                    ' A blank BSE_INSTRUMENT means the applicable row has no
                                    ' BSE-side contract, so the code falls back to looking up the
                                    ' source contract directly in ContractTable.
                                    If Trim(StrInstr) <> "" Then
                                        Dim resultBsefo() As DataRow
                                        ' The match is made on NSESymbol, which the loader fills
                                        ' from field 4 of the contract file; only the first
                                        ' matching row's token is used.
                                        resultBsefo = EquityContractTable_Interoperability.Select("InstrumentName='" & StrInstr & "' and NSESymbol='" & strFOSym & "' and ExpiryDate ='" & strExpiryDate & "' and  StrikePrice ='" & strBSEStrikePrice & "' and OptionType='" & strBSEOption_Type & "'")

                                        If resultBsefo.Length > 0 Then
                                            strToken = resultBsefo(0).Item("Token").ToString
                                            dr.Item("Token") = strToken
                                        End If

                                    Else
                                        ' ContractTable strikes are compared after multiplying by
                                        ' 100, e.g. "1500.5" becomes "150050"; the "-1" futures
                                        ' marker is left unscaled.
                                        If strStrikePrice <> "-1" Then
                                            strStrikePrice = strStrikePrice * 100

                                        End If
                                        ' The strike is written unquoted, so this comparison is
                                        ' numeric, unlike the quoted text comparison against the
                                        ' applicable table.
                                        result = ContractTable.Select("InstrumentName='" & Trim(strArr(8)) & " ' AND Symbol='" & Trim(strArr(9)) & "' AND ExpiryDate='" & Trim(str_ExpiryDate) & "' AND StrikePrice =" & Trim(strStrikePrice) & " and OptionType='" & Trim(strOption_Type) & "'")
                                        If result.Length > 0 Then
                                            ' A fallback hit fills NSEToken rather than Token, so
                                            ' the request routines can tell which table supplied
                                            ' the token.
                                            dr.Item("NSEToken") = result(0).Item("Token").ToString()
                                        End If
                                    End If

                                End If
                            ElseIf strDestExch = "NSEFO" Then

                                ' "NSEFO" destination tries the direct ContractTable lookup first,
                                ' with the strike scaled by 100 as for the fallback above.
                                If strStrikePrice <> "-1" Then
                                    strStrikePrice = strStrikePrice * 100
                                End If
                                Dim result() As DataRow
                                result = ContractTable.Select("InstrumentName='" & Trim(strArr(8)) & " ' AND Symbol='" & Trim(strArr(9)) & "' AND ExpiryDate='" & Trim(str_ExpiryDate) & "' AND StrikePrice =" & Trim(strStrikePrice) & " and OptionType='" & Trim(strOption_Type) & "'")
                                If result.Length > 0 Then
                                    dr.Item("NSEToken") = result(0).Item("Token").ToString()
                                Else

                                    ' On a miss the strike is reset to the unscaled Val of field
                                    ' 11, because APP_STRIKE holds the applicable file's own
                                    ' unscaled text. For example 150050 goes back to "1500.5".
                                    If strStrikePrice <> "-1" Then
                                        strStrikePrice = Val(strArr(11))
                                    End If
                                    Dim StrInstr As String, strFOSym As String
                                    Dim resultFo() As DataRow
                                    ' Second attempt: map through the FO applicable table to a
                                    ' BSE-side contract and take its token, using the same scaling
                                    ' rules as the "BSEFO" branch.
                                    resultFo = FO_Applicable_Contract_Table.Select("APP_INSTRUMENT='" & Trim(strArr(8)) & " ' AND APP_SYMBOL='" & Trim(strArr(9)) & "' AND APP_EXPIRY='" & Trim(str_ExpiryDate) & "' AND APP_STRIKE ='" & strStrikePrice & "' and APP_OPTION ='" & Trim(strOption_Type) & "'")
                                    If resultFo.Length > 0 Then
                                        StrInstr = resultFo(0).Item("BSE_INSTRUMENT").ToString
                                        strFOSym = resultFo(0).Item("BSE_SYMBOL").ToString
                                        strExpiryDate = resultFo(0).Item("BSE_EXPIRY").ToString
                                        If resultFo(0).Item("BSE_STRIKE").ToString = "-1" Then
                                            strBSEStrikePrice = Val(resultFo(0).Item("BSE_STRIKE").ToString)
                                        Else
                                            strBSEStrikePrice = Val(resultFo(0).Item("BSE_STRIKE").ToString) * 100
                                        End If
                                        strBSEOption_Type = resultFo(0).Item("BSE_OPTION").ToString

                                        If Trim(StrInstr) <> "" Then

                                            Dim resultBsefo() As DataRow
                                            resultBsefo = EquityContractTable_Interoperability.Select("InstrumentName='" & StrInstr & "' and NSESymbol='" & strFOSym & "' and ExpiryDate ='" & strExpiryDate & "' and  StrikePrice ='" & strBSEStrikePrice & "' and OptionType='" & strBSEOption_Type & "'")

                                            If resultBsefo.Length > 0 Then
                                                strToken = resultBsefo(0).Item("Token").ToString
                                                dr.Item("Token") = strToken
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            ' The row is added whether or not a token was found; with no match,
                            ' both Token and NSEToken stay empty for the request routines to deal
                            ' with.
                            ps03_source_file_dt.Rows.Add(dr)
                        End If
                    End If
                ElseIf strExch = "BSEFO" Then
                    If Val(strArr(30)) = 0 And Val(strArr(32)) = 0 Then
                        reccnt = reccnt + 1
                    Else
                        dr = ps03_source_file_dt.NewRow()
                        dr.Item("Pro") = strArr(6)
                        dr.Item("AccountId") = strArr(7)
                        dr.Item("InstrumentName") = strArr(8)
                        dr.Item("Symbol") = strArr(10)

                        ' Expiry is sliced positionally from characters 1-2, 4-6 and 8-11 of a
                        ' "DD-Mon-YYYY" field. The month is kept as written, not uppercased.
                        dr.Item("ExpiryDate") = Mid(strArr(11), 1, 2) + "-" + Mid(strArr(11), 4, 3) + "-" + Mid(strArr(11), 8, 4)

                        ' Futures are recognised by an "F" in the second character of the
                        ' instrument, the same rule the equity contract and FO applicable loaders
                        ' use for the BSE side.
                        If Mid(strArr(8), 2, 1) = "F" Then
                            dr.Item("StrikePrice") = "-1"
                            dr.Item("OptionType") = "XX"
                        Else

                            ' Option strikes are stored already multiplied by 100, e.g. "1500.5"
                            ' becomes "150050" in the string column.
                            dr.Item("StrikePrice") = Val(strArr(12)) * 100
                            dr.Item("OptionType") = strArr(13)
                        End If

                        dr.Item("BuyQty") = strArr(30)
                        dr.Item("SellQty") = strArr(32)
                        dr.Item("Price") = strArr(34)
                        ' Only this source fills TradingSymbol, taken from field 14.
                        dr.Item("TradingSymbol") = strArr(14)
                        ps03_source_file_dt.Rows.Add(dr)
                    End If
                ElseIf strExch = "CD" Then
                    ' "CD" source uses the same field positions as "NSEFO" but without the field
                    ' 35/36 check.
                    If Val(strArr(28)) = 0 And Val(strArr(30)) = 0 Then
                        reccnt = reccnt + 1
                    Else
                        dr = ps03_source_file_dt.NewRow()
                        dr.Item("Pro") = strArr(6)
                        dr.Item("AccountId") = strArr(7)
                        dr.Item("InstrumentName") = strArr(8)
                        dr.Item("Symbol") = strArr(9)


                        Dim strMonth As String
                        strdate1 = Split(strArr(10), "-")
                        ' An expiry with no dashes is sliced positionally, treating characters 3
                        ' and 7 as separators, e.g. "DD Mon YYYY" becomes "DD-Mon-YYYY". A dashed
                        ' expiry has a two-digit year "YY" expanded to "20YY". Neither path
                        ' uppercases the month.
                        If UBound(strdate1) = 0 Then
                            str_ExpiryDate = Mid(strArr(10), 1, 2) + "-" + Mid(strArr(10), 4, 3) + "-" + Mid(strArr(10), 8, 4)
                        Else
                            If Len(strdate1(2)) <> 4 Then
                                If Len(strdate1(2)) = 2 Then
                                    strMonth = Mid(Year(Now), 1, 2)
                                    strdate1(2) = "20" & strdate1(2)
                                End If
                            End If
                            str_ExpiryDate = Mid(strArr(10), 1, 2) + "-" + Mid(strArr(10), 4, 3) + "-" & strdate1(2)
                        End If
                        dr.Item("ExpiryDate") = str_ExpiryDate
                        If Mid(strArr(8), 1, 3) = "FUT" Then
                            dr.Item("StrikePrice") = "-1"
                            dr.Item("OptionType") = "XX"
                            strStrikePrice = "-1"
                            strOption_Type = "XX"

                        ElseIf Mid(strArr(8), 1, 3) = "OPT" Then
                            dr.Item("StrikePrice") = Val(strArr(11))
                            dr.Item("OptionType") = strArr(12)
                            strStrikePrice = Val(strArr(11))
                            strOption_Type = strArr(12)
                        End If

                        dr.Item("BuyQty") = strArr(28)
                        dr.Item("SellQty") = strArr(30)
                        dr.Item("Price") = strArr(32)
                        ' "BSECS" destination maps through CD_Applicable_Contract_Table to a
                        ' BSE-side currency contract, then reads its token, precision and
                        ' multiplier from bse_CDContractTable_Interoperability.
                        If strDestExch = "BSECS" Then
                            Dim StrInstr As String, strFOSym As String
                            Dim result() As DataRow, resultBsecs() As DataRow

                            result = CD_Applicable_Contract_Table.Select("APP_INSTRUMENT='" & Trim(strArr(8)) & " ' AND APP_SYMBOL='" & Trim(strArr(9)) & "' AND APP_EXPIRY='" & Trim(str_ExpiryDate) & "' AND APP_STRIKE ='" & strStrikePrice & "' and APP_OPTION ='" & Trim(strOption_Type) & "'")
                            If result.Length > 0 Then
                                StrInstr = result(0).Item("BSE_INSTRUMENT").ToString
                                strFOSym = result(0).Item("BSE_SYMBOL").ToString
                                strExpiryDate = result(0).Item("BSE_EXPIRY").ToString
                                ' Non-futures BSE strikes are multiplied by 10000000 to match the
                                ' Int32 StrikePrice column, e.g. "83.25" becomes 832500000; the
                                ' "-1" marker is kept as -1.
                                If result(0).Item("BSE_STRIKE").ToString = "-1" Then
                                    strBSEStrikePrice = Val(result(0).Item("BSE_STRIKE").ToString)
                                Else
                                    strBSEStrikePrice = Val(result(0).Item("BSE_STRIKE").ToString) * 10000000
                                End If
                                strBSEOption_Type = result(0).Item("BSE_OPTION").ToString

                                ' With no BSE-side instrument, the code falls back to
                                ' CDContractTable using the source contract, and the hit fills
                                ' NSEToken, Precision and Multiplier.
                                If Trim(StrInstr) <> "" Then

                                    resultBsecs = bse_CDContractTable_Interoperability.Select("InstrumentName='" & StrInstr & "' and Symbol='" & strFOSym & "' and ExpiryDate ='" & strExpiryDate & "' and  StrikePrice =" & strBSEStrikePrice & " and OptionType='" & strBSEOption_Type & "'")

                                    If resultBsecs.Length > 0 Then
                                        strToken = resultBsecs(0).Item("Token").ToString
                                        dr.Item("Token") = strToken
                                        dr.Item("Precision") = resultBsecs(0).Item("Precision").ToString
                                        dr.Item("Multiplier") = resultBsecs(0).Item("Multiplier").ToString
                                    End If
                                Else
                                    If strStrikePrice <> "-1" Then
                                        ' The same 10000000 scaling is applied for
                                        ' CDContractTable, e.g. "83.25" becomes "832500000". Val
                                        ' then turns it back into a number for the unquoted
                                        ' comparison.
                                        strStrikePrice = strStrikePrice * 10000000
                                    End If
                                    result = CDContractTable.Select("InstrumentName='" & Trim(strArr(8)) & " ' AND Symbol='" & Trim(strArr(9)) & "' AND ExpiryDate='" & Trim(str_ExpiryDate) & "' AND StrikePrice =" & Val(strStrikePrice) & " and OptionType='" & Trim(strOption_Type) & "'")

                                    If result.Length > 0 Then
                                        dr.Item("NSEToken") = result(0).Item("Token").ToString()
                                        dr.Item("Precision") = result(0).Item("Precision").ToString
                                        dr.Item("Multiplier") = result(0).Item("Multiplier").ToString

                                    End If

                                End If
                            End If
                        ElseIf strDestExch = "CD" Then
                            ' The unscaled strike is saved first because the direct lookup needs
                            ' the scaled value, while the applicable-table fallback compares
                            ' against unscaled text.
                            Dim lastStrikePrice As String
                            lastStrikePrice = strStrikePrice
                            If strStrikePrice <> "-1" Then
                                strStrikePrice = strStrikePrice * 10000000
                            End If
                            Dim result() As DataRow
                            result = CDContractTable.Select("InstrumentName='" & Trim(strArr(8)) & " ' AND Symbol='" & Trim(strArr(9)) & "' AND ExpiryDate='" & Trim(str_ExpiryDate) & "' AND StrikePrice =" & Val(strStrikePrice) & " and OptionType='" & Trim(strOption_Type) & "'")
                            If result.Length > 0 Then
                                dr.Item("NSEToken") = result(0).Item("Token").ToString()
                                dr.Item("Precision") = result(0).Item("Precision").ToString
                                dr.Item("Multiplier") = result(0).Item("Multiplier").ToString
                            Else
                                ' The saved value is restored for the APP_STRIKE text comparison,
                                ' e.g. "832500000" goes back to "83.25".
                                strStrikePrice = lastStrikePrice
                                Dim StrInstr As String, strFOSym As String
                                Dim resultCd() As DataRow, resultBsecs() As DataRow

                                resultCd = CD_Applicable_Contract_Table.Select("APP_INSTRUMENT='" & Trim(strArr(8)) & " ' AND APP_SYMBOL='" & Trim(strArr(9)) & "' AND APP_EXPIRY='" & Trim(str_ExpiryDate) & "' AND APP_STRIKE ='" & strStrikePrice & "' and APP_OPTION ='" & Trim(strOption_Type) & "'")
                                If resultCd.Length > 0 Then
                                    StrInstr = resultCd(0).Item("BSE_INSTRUMENT").ToString
                                    strFOSym = resultCd(0).Item("BSE_SYMBOL").ToString
                                    strExpiryDate = resultCd(0).Item("BSE_EXPIRY").ToString
                                    If resultCd(0).Item("BSE_STRIKE").ToString = "-1" Then
                                        strBSEStrikePrice = Val(resultCd(0).Item("BSE_STRIKE").ToString)
                                    Else
                                        strBSEStrikePrice = Val(resultCd(0).Item("BSE_STRIKE").ToString) * 10000000
                                    End If
                                    strBSEOption_Type = resultCd(0).Item("BSE_OPTION").ToString

                                    If Trim(StrInstr) <> "" Then

                                        ' The BSE-side strike is matched unquoted against the
                                        ' Int32 column, after the same -1 check and 10000000
                                        ' scaling as the "BSECS" branch.
                                        resultBsecs = bse_CDContractTable_Interoperability.Select("InstrumentName='" & StrInstr & "' and Symbol='" & strFOSym & "' and ExpiryDate ='" & strExpiryDate & "' and  StrikePrice =" & strBSEStrikePrice & " and OptionType='" & strBSEOption_Type & "'")

                                        If resultBsecs.Length > 0 Then
                                            strToken = resultBsecs(0).Item("Token").ToString
                                            dr.Item("Token") = strToken
                                            dr.Item("Precision") = resultBsecs(0).Item("Precision").ToString
                                            dr.Item("Multiplier") = resultBsecs(0).Item("Multiplier").ToString
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        ' As in the other branches, the row is kept even when every lookup missed.
                        ps03_source_file_dt.Rows.Add(dr)

                    End If
                ElseIf strExch = "BSECS" Then
                    If Val(strArr(28)) = 0 And Val(strArr(30)) = 0 Then
                        reccnt = reccnt + 1
                    Else
                        dr = ps03_source_file_dt.NewRow()
                        dr.Item("Pro") = strArr(6)
                        dr.Item("AccountId") = strArr(7)
                        dr.Item("InstrumentName") = strArr(8)
                        dr.Item("Symbol") = strArr(9)

                        dr.Item("ExpiryDate") = Mid(strArr(10), 1, 2) + "-" + Mid(strArr(10), 4, 3) + "-" + Mid(strArr(10), 8, 4)

                        If Mid(strArr(8), 1, 3) = "FUT" Then
                            dr.Item("StrikePrice") = "-1"
                            dr.Item("OptionType") = "XX"
                        ElseIf Mid(strArr(8), 1, 3) = "OPT" Then
                            dr.Item("StrikePrice") = Val(strArr(11)) * 10000000
                            dr.Item("OptionType") = strArr(12)

                        End If

                        dr.Item("BuyQty") = strArr(28)
                        dr.Item("SellQty") = strArr(30)
                        dr.Item("Price") = strArr(32)
                        ps03_source_file_dt.Rows.Add(dr)
                    End If
                End If
            End If
        End While
        Finally
            sr.Close()
        End Try
        ' One log line reports every skipped row, covering both the zero-quantity rows and, for
        ' "NSEFO", the rows dropped by the field 35/36 check.
        If reccnt > 0 Then
            Call WriteLog("Buy and Sell Qty are ZERO in " & reccnt & " rows", "")
        End If
    End Sub
    ''' <summary>
    ''' Defines the columns read_ps03 writes and the request routines read. Every column is String,
    ''' so numbers such as the Val results are stored in their text form. It must run on a freshly
    ''' created table, since adding an existing column name throws.
    ''' </summary>
    Private Function CreatePS03_source()
        ps03_source_file_dt.Columns.Add("Pro", System.Type.[GetType]("System.String"))
        ps03_source_file_dt.Columns.Add("AccountId", System.Type.[GetType]("System.String"))
        ps03_source_file_dt.Columns.Add("Token", System.Type.[GetType]("System.String"))
        ps03_source_file_dt.Columns.Add("InstrumentName", System.Type.[GetType]("System.String"))
        ps03_source_file_dt.Columns.Add("Symbol", System.Type.[GetType]("System.String"))
        ps03_source_file_dt.Columns.Add("ExpiryDate", System.Type.[GetType]("System.String"))
        ps03_source_file_dt.Columns.Add("StrikePrice", System.Type.[GetType]("System.String"))
        ps03_source_file_dt.Columns.Add("OptionType", System.Type.[GetType]("System.String"))
        ps03_source_file_dt.Columns.Add("Precision", System.Type.[GetType]("System.String"))
        ps03_source_file_dt.Columns.Add("Multiplier", System.Type.[GetType]("System.String"))

        ps03_source_file_dt.Columns.Add("TradingSymbol", System.Type.[GetType]("System.String"))

        ps03_source_file_dt.Columns.Add("BuyQty", System.Type.[GetType]("System.String"))
        ps03_source_file_dt.Columns.Add("SellQty", System.Type.[GetType]("System.String"))
        ps03_source_file_dt.Columns.Add("Price", System.Type.[GetType]("System.String"))
        ps03_source_file_dt.Columns.Add("NSEToken", System.Type.[GetType]("System.String"))

    End Function

    ''' <summary>
    ''' StrikePrice is Int32, so read_ps03 can compare scaled strikes numerically. The loader's
    ''' strike text must therefore be a whole number or "-1"; anything else throws on assignment and
    ''' aborts that file's load.
    ''' </summary>
    Private Function CreateBSECDContracttable_Interoperability()

        bse_CDContractTable_Interoperability.Columns.Add("Token", System.Type.GetType("System.String"))
        bse_CDContractTable_Interoperability.Columns.Add("InstrumentName", System.Type.GetType("System.String"))
        bse_CDContractTable_Interoperability.Columns.Add("Symbol", System.Type.GetType("System.String"))
        bse_CDContractTable_Interoperability.Columns.Add("ExpiryDate", System.Type.GetType("System.String"))
        bse_CDContractTable_Interoperability.Columns.Add("StrikePrice", System.Type.GetType("System.Int32"))
        bse_CDContractTable_Interoperability.Columns.Add("OptionType", System.Type.GetType("System.String"))
        bse_CDContractTable_Interoperability.Columns.Add("Precision", System.Type.GetType("System.String"))
        bse_CDContractTable_Interoperability.Columns.Add("Multiplier", System.Type.GetType("System.String"))
        bse_CDContractTable_Interoperability.Columns.Add("TradingSymbol", System.Type.GetType("System.String"))
        bse_CDContractTable_Interoperability.Columns.Add("NSE_Token", System.Type.GetType("System.String"))
        bse_CDContractTable_Interoperability.Columns.Add("MCX_Token", System.Type.GetType("System.String"))
    End Function

    ''' <summary>
    ''' Same shape as the currency table plus NSESymbol, which read_ps03 matches against the
    ''' BSE_SYMBOL value taken from the FO applicable table.
    ''' </summary>
    Private Function CreateEq_DerivativesContracttable_Interoperability()
        EquityContractTable_Interoperability.Columns.Add("Token", System.Type.GetType("System.String"))
        EquityContractTable_Interoperability.Columns.Add("InstrumentName", System.Type.GetType("System.String"))
        EquityContractTable_Interoperability.Columns.Add("Symbol", System.Type.GetType("System.String"))
        EquityContractTable_Interoperability.Columns.Add("NSESymbol", System.Type.GetType("System.String"))
        EquityContractTable_Interoperability.Columns.Add("ExpiryDate", System.Type.GetType("System.String"))
        EquityContractTable_Interoperability.Columns.Add("StrikePrice", System.Type.GetType("System.Int32"))
        EquityContractTable_Interoperability.Columns.Add("OptionType", System.Type.GetType("System.String"))
        EquityContractTable_Interoperability.Columns.Add("Precision", System.Type.GetType("System.String"))
        EquityContractTable_Interoperability.Columns.Add("Multiplier", System.Type.GetType("System.String"))
        EquityContractTable_Interoperability.Columns.Add("TradingSymbol", System.Type.GetType("System.String"))
        EquityContractTable_Interoperability.Columns.Add("NSE_Token", System.Type.GetType("System.String"))
        EquityContractTable_Interoperability.Columns.Add("MCX_Token", System.Type.GetType("System.String"))

    End Function

    ''' <summary>
    ''' Four groups of five String columns, one group per prefix: NSE, BSE, MSE and APP. read_ps03
    ''' matches the source contract on the APP_ group and reads the BSE_ group, so strikes here are
    ''' compared as text, not numbers.
    ''' </summary>
    Private Function Create_CD_Applicable_Contract()
        CD_Applicable_Contract_Table.Columns.Add("NSE_INSTRUMENT", System.Type.[GetType]("System.String"))
        CD_Applicable_Contract_Table.Columns.Add("NSE_SYMBOL", System.Type.[GetType]("System.String"))
        CD_Applicable_Contract_Table.Columns.Add("NSE_EXPIRY", System.Type.[GetType]("System.String"))
        CD_Applicable_Contract_Table.Columns.Add("NSE_STRIKE", System.Type.[GetType]("System.String"))
        CD_Applicable_Contract_Table.Columns.Add("NSE_OPTION", System.Type.[GetType]("System.String"))

        CD_Applicable_Contract_Table.Columns.Add("BSE_INSTRUMENT", System.Type.[GetType]("System.String"))
        CD_Applicable_Contract_Table.Columns.Add("BSE_SYMBOL", System.Type.[GetType]("System.String"))
        CD_Applicable_Contract_Table.Columns.Add("BSE_EXPIRY", System.Type.[GetType]("System.String"))
        CD_Applicable_Contract_Table.Columns.Add("BSE_STRIKE", System.Type.[GetType]("System.String"))
        CD_Applicable_Contract_Table.Columns.Add("BSE_OPTION", System.Type.[GetType]("System.String"))

        CD_Applicable_Contract_Table.Columns.Add("MSE_INSTRUMENT", System.Type.[GetType]("System.String"))
        CD_Applicable_Contract_Table.Columns.Add("MSE_SYMBOL", System.Type.[GetType]("System.String"))
        CD_Applicable_Contract_Table.Columns.Add("MSE_EXPIRY", System.Type.[GetType]("System.String"))
        CD_Applicable_Contract_Table.Columns.Add("MSE_STRIKE", System.Type.[GetType]("System.String"))
        CD_Applicable_Contract_Table.Columns.Add("MSE_OPTION", System.Type.[GetType]("System.String"))

        CD_Applicable_Contract_Table.Columns.Add("APP_INSTRUMENT", System.Type.[GetType]("System.String"))
        CD_Applicable_Contract_Table.Columns.Add("APP_SYMBOL", System.Type.[GetType]("System.String"))
        CD_Applicable_Contract_Table.Columns.Add("APP_EXPIRY", System.Type.[GetType]("System.String"))
        CD_Applicable_Contract_Table.Columns.Add("APP_STRIKE", System.Type.[GetType]("System.String"))
        CD_Applicable_Contract_Table.Columns.Add("APP_OPTION", System.Type.[GetType]("System.String"))
    End Function

    Private Function Create_FO_Applicable_Contract()
        FO_Applicable_Contract_Table.Columns.Add("NSE_INSTRUMENT", System.Type.[GetType]("System.String"))
        FO_Applicable_Contract_Table.Columns.Add("NSE_SYMBOL", System.Type.[GetType]("System.String"))
        FO_Applicable_Contract_Table.Columns.Add("NSE_EXPIRY", System.Type.[GetType]("System.String"))
        FO_Applicable_Contract_Table.Columns.Add("NSE_STRIKE", System.Type.[GetType]("System.String"))
        FO_Applicable_Contract_Table.Columns.Add("NSE_OPTION", System.Type.[GetType]("System.String"))

        FO_Applicable_Contract_Table.Columns.Add("BSE_INSTRUMENT", System.Type.[GetType]("System.String"))
        FO_Applicable_Contract_Table.Columns.Add("BSE_SYMBOL", System.Type.[GetType]("System.String"))
        FO_Applicable_Contract_Table.Columns.Add("BSE_EXPIRY", System.Type.[GetType]("System.String"))
        FO_Applicable_Contract_Table.Columns.Add("BSE_STRIKE", System.Type.[GetType]("System.String"))
        FO_Applicable_Contract_Table.Columns.Add("BSE_OPTION", System.Type.[GetType]("System.String"))

        FO_Applicable_Contract_Table.Columns.Add("MSE_INSTRUMENT", System.Type.[GetType]("System.String"))
        FO_Applicable_Contract_Table.Columns.Add("MSE_SYMBOL", System.Type.[GetType]("System.String"))
        FO_Applicable_Contract_Table.Columns.Add("MSE_EXPIRY", System.Type.[GetType]("System.String"))
        FO_Applicable_Contract_Table.Columns.Add("MSE_STRIKE", System.Type.[GetType]("System.String"))
        FO_Applicable_Contract_Table.Columns.Add("MSE_OPTION", System.Type.[GetType]("System.String"))

        FO_Applicable_Contract_Table.Columns.Add("APP_INSTRUMENT", System.Type.[GetType]("System.String"))
        FO_Applicable_Contract_Table.Columns.Add("APP_SYMBOL", System.Type.[GetType]("System.String"))
        FO_Applicable_Contract_Table.Columns.Add("APP_EXPIRY", System.Type.[GetType]("System.String"))
        FO_Applicable_Contract_Table.Columns.Add("APP_STRIKE", System.Type.[GetType]("System.String"))
        FO_Applicable_Contract_Table.Columns.Add("APP_OPTION", System.Type.[GetType]("System.String"))
    End Function
    ''' <summary>
    ''' Fills bse_CDContractTable_Interoperability from BFX_CC_contract.csv under sAppPath. When
    ''' boolcontract_size is set and compare_the_file_size returns False, the load is skipped
    ''' entirely. A missing file shows a message and adds no rows.
    ''' </summary>
    Private Function bsecd_contractmaster_Interoperability()
        Try
            Dim strpath As String
            Dim sr As IO.StreamReader, strdate1 As String
            Dim strArray() As String
            Dim strBSETokenNo As String, strInstrumentName_bsecd As String, strSymbol_bsecd As String, strExpiryDate_bsecd As String, strStrikePrice_bsecd As String, strOptionType_bsecd As String, strPrecision As String, strMultiplier As String, strTradingSymbol As String, strNseToken As String, strMcxToken As String
            Dim reccount As Integer = 0
            Dim Strfiledate As String
            Dim dr_bse_CDContracttable_Interoperability As DataRow

            If boolcontract_size = True Then
                If compare_the_file_size("BFX_CC_contract.csv") = False Then
                    GoTo ends
                End If
            End If

            If IO.File.Exists(sAppPath + "BFX_CC_contract.csv") Then

                WriteLog("Uploading the BFX_CC_contract.csv File dated " & Format(IO.File.GetLastWriteTime(sAppPath & "BFX_CC_contract.csv"), "dd-MM-yyyy hh:mm:ss tt"), "")
                WritetoFullLog("Uploading the BFX_CC_contract.csv File dated " & Format(IO.File.GetLastWriteTime(sAppPath & "BFX_CC_contract.csv"), "dd-MM-yyyy hh:mm:ss tt"))
                sr = IO.File.OpenText(sAppPath & "BFX_CC_contract.csv")
            Else
                MsgBox("BFX_CC_contract.csv File doesn't exists", MsgBoxStyle.OkOnly, "Nest_File_Uploader")
                GoTo ends
            End If


            Try
            ' The first ReadLine discards the header; the second fetches the first data line. The
            ' loop then runs until ReadLine returns Nothing at end of file.
            Strfiledate = sr.ReadLine()
            Strfiledate = sr.ReadLine()
            Do While Strfiledate Is Nothing = False

                strArray = Split(Strfiledate, ",")
                ' Only lines with exactly 69 fields whose last field is "N" are loaded; every
                ' other line is skipped silently.
                If UBound(strArray) = 68 Then
                    If strArray(68) = "N" Then
                        dr_bse_CDContracttable_Interoperability = bse_CDContractTable_Interoperability.NewRow()
                        dr_bse_CDContracttable_Interoperability.Item("Token") = strArray(0)
                        dr_bse_CDContracttable_Interoperability.Item("InstrumentName") = strArray(2)
                        dr_bse_CDContracttable_Interoperability.Item("Symbol") = strArray(3)
                        Dim strdate() As String
                        Dim strdate2 As String
                        Dim strMonth As String
                        ' Only a two-digit year part "YY" is expanded, using the first two digits
                        ' of the current year, e.g. "20" + "YY" gives "20YY", and the result is
                        ' uppercased. Any other expiry is stored exactly as written, untrimmed and
                        ' in its original case.
                        strdate = Split(Trim(strArray(6)), "-")

                        If Len(strdate(2)) <> 4 AndAlso Len(strdate(2)) = 2 Then
                            strMonth = Mid(Year(Now), 1, 2)
                            strdate(2) = strMonth & strdate(2)
                            strdate2 = UCase(strdate(0) & "-" & strdate(1) & "-" & strdate(2))
                        Else
                            strdate2 = strArray(6)
                        End If

                        ' Futures get the "-1" and "XX" markers so that read_ps03's scaled-strike
                        ' filters, which keep -1 for futures, find them.
                        If Mid(Trim(strArray(2)), 1, 3) = "FUT" Then
                            strArray(7) = "-1"
                            strArray(8) = "XX"
                        End If
                        dr_bse_CDContracttable_Interoperability.Item("ExpiryDate") = strdate2
                        dr_bse_CDContracttable_Interoperability.Item("StrikePrice") = strArray(7)
                        dr_bse_CDContracttable_Interoperability.Item("OptionType") = strArray(8)
                        dr_bse_CDContracttable_Interoperability.Item("Precision") = strArray(9)
                        dr_bse_CDContracttable_Interoperability.Item("Multiplier") = strArray(51)
                        dr_bse_CDContracttable_Interoperability.Item("TradingSymbol") = strArray(53)

                        dr_bse_CDContracttable_Interoperability.Item("NSE_Token") = strArray(38)
                        dr_bse_CDContracttable_Interoperability.Item("MCX_Token") = strArray(39)
                        bse_CDContractTable_Interoperability.Rows.Add(dr_bse_CDContracttable_Interoperability)
                    End If
                End If
                Strfiledate = sr.ReadLine()
            Loop
            Finally
                ' The reader is closed even when a malformed line throws; that exception then
                ' reaches the outer Catch, and rows already added stay in the table.
                sr.Close()
            End Try
            ' AcceptChanges marks the loaded rows as unchanged before the table is queried.
            bse_CDContractTable_Interoperability.AcceptChanges()


            WriteLog("BFX_CC_contract  File Uploaded", "")
            WritetoFullLog("BFX_CC_contract  File Uploaded")
        Catch es As Exception
            MsgBox(es.Message)
        End Try
ends:
    End Function

    ''' <summary>
    ''' Fills EquityContractTable_Interoperability from EQD_CC_contract.csv, with the same size
    ''' check, header skip and expiry handling as the currency loader. There is no field-count
    ''' filter, so every data line must have at least 54 fields, or the index throws and the load
    ''' stops.
    ''' </summary>
    Private Function Eq_Derivatives_contractmaster_Interoperability()
        Try
            Dim strpath As String
            Dim sr As IO.StreamReader, strdate1 As String
            Dim strArray() As String
            Dim strBSETokenNo As String, strInstrumentName_bsecd As String, strSymbol_bsecd As String, strExpiryDate_bsecd As String, strStrikePrice_bsecd As String, strOptionType_bsecd As String, strPrecision As String, strMultiplier As String, strTradingSymbol As String, strNseToken As String, strMcxToken As String
            Dim reccount As Integer = 0
            Dim Strfiledate As String
            Dim dr_EquityContracttable_Interoperability As DataRow

            If boolcontract_size = True Then
                If compare_the_file_size("EQD_CC_contract.csv") = False Then
                    GoTo ends
                End If
            End If

            If IO.File.Exists(sAppPath + "EQD_CC_contract.csv") Then

                WriteLog("Uploading the EQD_CC_contract.csv File dated " & Format(IO.File.GetLastWriteTime(sAppPath & "EQD_CC_contract.csv"), "dd-MM-yyyy hh:mm:ss tt"), "")
                WritetoFullLog("Uploading the EQD_CC_contract.csv File dated " & Format(IO.File.GetLastWriteTime(sAppPath & "EQD_CC_contract.csv"), "dd-MM-yyyy hh:mm:ss tt"))
                sr = IO.File.OpenText(sAppPath & "EQD_CC_contract.csv")
            Else
                MsgBox("EQD_CC_contract.csv File doesn't exists", MsgBoxStyle.OkOnly, "Nest_File_Uploader")
                GoTo ends
            End If


            Try
            Strfiledate = sr.ReadLine()
            Strfiledate = sr.ReadLine()
            Do While Strfiledate Is Nothing = False

                strArray = Split(Strfiledate, ",")

                dr_EquityContracttable_Interoperability = EquityContractTable_Interoperability.NewRow()
                dr_EquityContracttable_Interoperability.Item("Token") = strArray(0)
                dr_EquityContracttable_Interoperability.Item("InstrumentName") = strArray(2)
                dr_EquityContracttable_Interoperability.Item("Symbol") = strArray(3)
                dr_EquityContracttable_Interoperability.Item("NSESymbol") = strArray(4)

                Dim strdate() As String
                Dim strdate2 As String
                Dim strMonth As String
                strdate = Split(Trim(strArray(6)), "-")

                If Len(strdate(2)) <> 4 AndAlso Len(strdate(2)) = 2 Then
                    strMonth = Mid(Year(Now), 1, 2)
                    strdate(2) = strMonth & strdate(2)
                    strdate2 = UCase(strdate(0) & "-" & strdate(1) & "-" & strdate(2))
                Else
                    strdate2 = strArray(6)
                End If

                ' Futures here are recognised by an "F" in the second character of the instrument,
                ' matching the BSE-side rule in the FO applicable loader and in read_ps03.
                If Mid(Trim(strArray(2)), 2, 1) = "F" Then
                    strArray(7) = "-1"
                    strArray(8) = "XX"
                End If
                dr_EquityContracttable_Interoperability.Item("ExpiryDate") = strdate2
                dr_EquityContracttable_Interoperability.Item("StrikePrice") = strArray(7)
                dr_EquityContracttable_Interoperability.Item("OptionType") = strArray(8)
                dr_EquityContracttable_Interoperability.Item("Precision") = strArray(9)
                dr_EquityContracttable_Interoperability.Item("Multiplier") = strArray(51)
                dr_EquityContracttable_Interoperability.Item("TradingSymbol") = strArray(53)

                dr_EquityContracttable_Interoperability.Item("NSE_Token") = strArray(38)
                dr_EquityContracttable_Interoperability.Item("MCX_Token") = strArray(39)
                EquityContractTable_Interoperability.Rows.Add(dr_EquityContracttable_Interoperability)

                Strfiledate = sr.ReadLine()

            Loop
            Finally
                sr.Close()
            End Try
            EquityContractTable_Interoperability.AcceptChanges()

            WriteLog("EQD_CC_contract File Uploaded", "")
            WritetoFullLog("EQD_CC_contract File Uploaded")
        Catch es As Exception
            MsgBox(es.Message)
        End Try
ends:
    End Function

    ''' <summary>
    ''' Fills CD_Applicable_Contract_Table from Applicable_Contract_CD.csv. Each line holds four
    ''' groups of five fields: instrument, symbol, expiry, strike and option. Expiries go through
    ''' Common_date_format mode 2 so they compare equal to the "DD-MON-YYYY" form read_ps03 builds.
    ''' </summary>
    Private Function CD_Applicable_Contract()
        Try
            Dim strpath As String
            Dim sr As IO.StreamReader, strdate As String
            Dim strArray() As String
            Dim strNSE_INSTRUMENT As String, strNSE_SYMBOL As String, strNSE_EXPIRY As String, strNSE_STRIKE As String, strNSE_OPTION As String, strBSE_INSTRUMENT As String, strBSE_SYMBOL As String, strBSE_EXPIRY As String, strBSE_STRIKE As String, strBSE_OPTION As String, strMSE_INSTRUMENT As String, strMSE_SYMBOL As String, strMSE_EXPIRY As String, strMSE_STRIKE As String, strMSE_OPTION As String, strAPP_INSTRUMENT As String, strAPP_SYMBOL As String, strAPP_EXPIRY As String, strAPP_STRIKE As String, strAPP_OPTION As String, strPrecision As String, strMultiplier As String, strTradingSymbol As String
            Dim reccount As Integer = 0
            Dim Strfiledate As String
            Dim dr_CDApplicable_cont_Interoperability As DataRow
            If boolcontract_size = True Then
                If compare_the_file_size("Applicable_Contract_CD.csv") = False Then
                    GoTo ends
                End If
            End If
            If IO.File.Exists(sAppPath + "Applicable_Contract_CD.csv") Then
                WriteLog("Uploading the Applicable_Contract_CD.csv File dated " & Format(IO.File.GetLastWriteTime(sAppPath & "Applicable_Contract_CD.csv"), "dd-MM-yyyy hh:mm:ss tt"), "")
                WritetoFullLog("Uploading the Applicable_Contract_CD.csv File dated " & Format(IO.File.GetLastWriteTime(sAppPath & "Applicable_Contract_CD.csv"), "dd-MM-yyyy hh:mm:ss tt"))
                sr = IO.File.OpenText(sAppPath & "Applicable_Contract_CD.csv")
            Else
                MsgBox("Applicable_Contract_CD.csv File doesn't exists", MsgBoxStyle.OkOnly, "Nest_File_Uploader")
                GoTo ends
            End If
            Try
            Strfiledate = sr.ReadLine()
            Strfiledate = sr.ReadLine()
            Do While Strfiledate Is Nothing = False
                strArray = Split(Strfiledate, ",")
                dr_CDApplicable_cont_Interoperability = CD_Applicable_Contract_Table.NewRow()
                dr_CDApplicable_cont_Interoperability.Item("NSE_INSTRUMENT") = strArray(0)
                dr_CDApplicable_cont_Interoperability.Item("NSE_SYMBOL") = strArray(1)
                dr_CDApplicable_cont_Interoperability.Item("NSE_EXPIRY") = Common_date_format(strArray(2), 2)
                ' For each group a blank instrument leaves strike and option empty. A "FUT" prefix
                ' stores -1, converted to "-1" by the String column, and "XX", so futures match
                ' read_ps03's markers.
                If Trim(strArray(0)) <> "" Then
                    If Mid(strArray(0), 1, 3) = "FUT" Then
                        dr_CDApplicable_cont_Interoperability.Item("NSE_STRIKE") = -1
                        dr_CDApplicable_cont_Interoperability.Item("NSE_OPTION") = "XX"
                    Else
                        dr_CDApplicable_cont_Interoperability.Item("NSE_STRIKE") = strArray(3)
                        dr_CDApplicable_cont_Interoperability.Item("NSE_OPTION") = strArray(4)
                    End If
                End If
                dr_CDApplicable_cont_Interoperability.Item("BSE_INSTRUMENT") = strArray(5)
                dr_CDApplicable_cont_Interoperability.Item("BSE_SYMBOL") = strArray(6)
                dr_CDApplicable_cont_Interoperability.Item("BSE_EXPIRY") = Common_date_format(strArray(7), 2)

                If Trim(strArray(5)) <> "" Then
                    If Mid(strArray(5), 1, 3) = "FUT" Then
                        dr_CDApplicable_cont_Interoperability.Item("BSE_STRIKE") = -1
                        dr_CDApplicable_cont_Interoperability.Item("BSE_OPTION") = "XX"
                    Else
                        dr_CDApplicable_cont_Interoperability.Item("BSE_STRIKE") = strArray(8)
                        dr_CDApplicable_cont_Interoperability.Item("BSE_OPTION") = strArray(9)
                    End If
                End If


                dr_CDApplicable_cont_Interoperability.Item("MSE_INSTRUMENT") = strArray(10)
                dr_CDApplicable_cont_Interoperability.Item("MSE_SYMBOL") = strArray(11)
                dr_CDApplicable_cont_Interoperability.Item("MSE_EXPIRY") = Common_date_format(strArray(12), 2)

                If Trim(strArray(10)) <> "" Then
                    If Mid(strArray(10), 1, 3) = "FUT" Then
                        dr_CDApplicable_cont_Interoperability.Item("MSE_STRIKE") = -1
                        dr_CDApplicable_cont_Interoperability.Item("MSE_OPTION") = "XX"
                    Else
                        dr_CDApplicable_cont_Interoperability.Item("MSE_STRIKE") = strArray(13)
                        dr_CDApplicable_cont_Interoperability.Item("MSE_OPTION") = strArray(14)
                    End If
                End If


                dr_CDApplicable_cont_Interoperability.Item("APP_INSTRUMENT") = strArray(15)
                dr_CDApplicable_cont_Interoperability.Item("APP_SYMBOL") = strArray(16)
                dr_CDApplicable_cont_Interoperability.Item("APP_EXPIRY") = Common_date_format(strArray(17), 2)

                If Trim(strArray(15)) <> "" Then
                    If Mid(strArray(15), 1, 3) = "FUT" Then
                        dr_CDApplicable_cont_Interoperability.Item("APP_STRIKE") = -1
                        dr_CDApplicable_cont_Interoperability.Item("APP_OPTION") = "XX"
                    Else
                        dr_CDApplicable_cont_Interoperability.Item("APP_STRIKE") = strArray(18)
                        dr_CDApplicable_cont_Interoperability.Item("APP_OPTION") = strArray(19)
                    End If
                End If


                ' Every line is added, including those whose groups are all blank; fewer than 20
                ' fields makes an index throw and ends the load.
                CD_Applicable_Contract_Table.Rows.Add(dr_CDApplicable_cont_Interoperability)
                Strfiledate = sr.ReadLine()
            Loop
            Finally
                sr.Close()
            End Try
            CD_Applicable_Contract_Table.AcceptChanges()
            WriteLog("Applicable_Contract_CD.csv File Uploaded", "")
            WritetoFullLog("Applicable_Contract_CD.csv File Uploaded")
        Catch es As Exception
            MsgBox(es.Message)
        End Try
ends:
    End Function
    ''' <summary>
    ''' Same layout and rules as the CD applicable loader, except the BSE group detects futures by
    ''' an "F" in the second character of the instrument.
    ''' </summary>
    Private Function FO_Applicable_Contract()
        Try
            Dim strpath As String
            Dim sr As IO.StreamReader, strdate As String
            Dim strArray() As String
            Dim strNSE_INSTRUMENT As String, strNSE_SYMBOL As String, strNSE_EXPIRY As String, strNSE_STRIKE As String, strNSE_OPTION As String, strBSE_INSTRUMENT As String, strBSE_SYMBOL As String, strBSE_EXPIRY As String, strBSE_STRIKE As String, strBSE_OPTION As String, strMSE_INSTRUMENT As String, strMSE_SYMBOL As String, strMSE_EXPIRY As String, strMSE_STRIKE As String, strMSE_OPTION As String, strAPP_INSTRUMENT As String, strAPP_SYMBOL As String, strAPP_EXPIRY As String, strAPP_STRIKE As String, strAPP_OPTION As String, strPrecision As String, strMultiplier As String, strTradingSymbol As String
            Dim reccount As Integer = 0
            Dim Strfiledate As String
            Dim dr_FOApplicable_cont_Interoperability As DataRow

            If boolcontract_size = True Then
                If compare_the_file_size("Applicable_Contract_FO.csv") = False Then
                    GoTo ends
                End If
            End If

            If IO.File.Exists(sAppPath + "Applicable_Contract_FO.csv") Then
                WriteLog("Uploading the Applicable_Contract_FO.csv File dated " & Format(IO.File.GetLastWriteTime(sAppPath & "Applicable_Contract_FO.csv"), "dd-MM-yyyy hh:mm:ss tt"), "")
                WritetoFullLog("Uploading the Applicable_Contract_FO.csv File dated " & Format(IO.File.GetLastWriteTime(sAppPath & "Applicable_Contract_FO.csv"), "dd-MM-yyyy hh:mm:ss tt"))
                sr = IO.File.OpenText(sAppPath & "Applicable_Contract_FO.csv")
            Else
                MsgBox("Applicable_Contract_FO.csv File doesn't exists", MsgBoxStyle.OkOnly, "Nest_File_Uploader")
                GoTo ends
            End If
            Try
            Strfiledate = sr.ReadLine()
            Strfiledate = sr.ReadLine()
            Do While Strfiledate Is Nothing = False
                strArray = Split(Strfiledate, ",")
                dr_FOApplicable_cont_Interoperability = FO_Applicable_Contract_Table.NewRow()
                dr_FOApplicable_cont_Interoperability.Item("NSE_INSTRUMENT") = strArray(0)
                dr_FOApplicable_cont_Interoperability.Item("NSE_SYMBOL") = strArray(1)
                dr_FOApplicable_cont_Interoperability.Item("NSE_EXPIRY") = Common_date_format(strArray(2), 2)
                If Trim(strArray(0)) <> "" Then
                    If Mid(strArray(0), 1, 3) = "FUT" Then
                        dr_FOApplicable_cont_Interoperability.Item("NSE_STRIKE") = -1
                        dr_FOApplicable_cont_Interoperability.Item("NSE_OPTION") = "XX"
                    Else
                        dr_FOApplicable_cont_Interoperability.Item("NSE_STRIKE") = strArray(3)
                        dr_FOApplicable_cont_Interoperability.Item("NSE_OPTION") = strArray(4)
                    End If
                End If
                dr_FOApplicable_cont_Interoperability.Item("BSE_INSTRUMENT") = strArray(5)
                dr_FOApplicable_cont_Interoperability.Item("BSE_SYMBOL") = strArray(6)
                dr_FOApplicable_cont_Interoperability.Item("BSE_EXPIRY") = Common_date_format(strArray(7), 2)

                If Trim(strArray(5)) <> "" Then
                    If Mid(strArray(5), 2, 1) = "F" Then
                        dr_FOApplicable_cont_Interoperability.Item("BSE_STRIKE") = -1
                        dr_FOApplicable_cont_Interoperability.Item("BSE_OPTION") = "XX"
                    Else
                        dr_FOApplicable_cont_Interoperability.Item("BSE_STRIKE") = strArray(8)
                        dr_FOApplicable_cont_Interoperability.Item("BSE_OPTION") = strArray(9)
                    End If
                End If


                dr_FOApplicable_cont_Interoperability.Item("MSE_INSTRUMENT") = strArray(10)
                dr_FOApplicable_cont_Interoperability.Item("MSE_SYMBOL") = strArray(11)
                dr_FOApplicable_cont_Interoperability.Item("MSE_EXPIRY") = Common_date_format(strArray(12), 2)

                If Trim(strArray(10)) <> "" Then
                    If Mid(strArray(10), 1, 3) = "FUT" Then
                        dr_FOApplicable_cont_Interoperability.Item("MSE_STRIKE") = -1
                        dr_FOApplicable_cont_Interoperability.Item("MSE_OPTION") = "XX"
                    Else
                        dr_FOApplicable_cont_Interoperability.Item("MSE_STRIKE") = strArray(13)
                        dr_FOApplicable_cont_Interoperability.Item("MSE_OPTION") = strArray(14)
                    End If
                End If
                dr_FOApplicable_cont_Interoperability.Item("APP_INSTRUMENT") = strArray(15)
                dr_FOApplicable_cont_Interoperability.Item("APP_SYMBOL") = strArray(16)
                dr_FOApplicable_cont_Interoperability.Item("APP_EXPIRY") = Common_date_format(strArray(17), 2)

                If Trim(strArray(15)) <> "" Then
                    If Mid(strArray(15), 1, 3) = "FUT" Then
                        dr_FOApplicable_cont_Interoperability.Item("APP_STRIKE") = -1
                        dr_FOApplicable_cont_Interoperability.Item("APP_OPTION") = "XX"
                    Else
                        dr_FOApplicable_cont_Interoperability.Item("APP_STRIKE") = strArray(18)
                        dr_FOApplicable_cont_Interoperability.Item("APP_OPTION") = strArray(19)
                    End If
                End If
                FO_Applicable_Contract_Table.Rows.Add(dr_FOApplicable_cont_Interoperability)
                Strfiledate = sr.ReadLine()
            Loop
            Finally
                sr.Close()
            End Try
            FO_Applicable_Contract_Table.AcceptChanges()
            WriteLog("Applicable_Contract_FO.csv File Uploaded", "")
            WritetoFullLog("Applicable_Contract_FO.csv File Uploaded")
        Catch es As Exception
            MsgBox(es.Message)
        End Try
ends:
    End Function
    ''' <summary>
    ''' Normalises a dash-separated date. Mode 1 reads day-month-year and returns "DD-MM-YYYY"; mode
    ''' 2 reads year-month-day and returns "DD-MON-YYYY". An empty input returns "". An exception,
    ''' or any other iMode, returns Nothing because the Catch is empty.
    ''' </summary>
    Private Function Common_date_format(ByVal strdate As Object, ByVal iMode As Integer)
        Try
            Dim arrDateParts() As String, strYear As String, strdate1 As String
            If iMode = 1 Then
                If strdate <> "" Then

                    arrDateParts = Split(Trim(strdate), "-")


                    ' Single-digit day and month parts get a leading zero, e.g. "3" becomes "03".
                    If Len(arrDateParts(0)) = 1 Then arrDateParts(0) = "0" & arrDateParts(0)


                    If Len(arrDateParts(1)) = 1 Then arrDateParts(1) = "0" & arrDateParts(1)

                    ' Only a two-digit year "YY" is expanded to the current century, giving
                    ' "20YY"; a four-digit year passes through, and both branches produce the same
                    ' layout.
                    If Len(arrDateParts(2)) <> 4 AndAlso Len(arrDateParts(2)) = 2 Then
                        strYear = Mid(Year(Now), 1, 2)
                        arrDateParts(2) = strYear & arrDateParts(2)
                        Common_date_format = arrDateParts(0) & "-" & arrDateParts(1) & "-" & arrDateParts(2)
                    Else
                        Common_date_format = arrDateParts(0) & "-" & arrDateParts(1) & "-" & arrDateParts(2)
                    End If

                Else
                    Common_date_format = ""
                End If
            ElseIf iMode = 2 Then
                ' Mode 2 reverses the order, e.g. "YYYY-3-7" becomes "07-MAR-YYYY". MonthName with
                ' True gives the abbreviated month name, which is then uppercased. A non-numeric
                ' month part throws, so the function returns Nothing.
                If strdate <> "" Then
                    arrDateParts = Split(Trim(strdate), "-")
                    If Len(arrDateParts(2)) = 1 Then arrDateParts(2) = "0" & arrDateParts(2)


                    If Len(arrDateParts(1)) = 1 Then arrDateParts(1) = "0" & arrDateParts(1)
                    If Len(arrDateParts(0)) <> 4 AndAlso Len(arrDateParts(0)) = 2 Then
                        strYear = Mid(Year(Now), 1, 2)
                        arrDateParts(0) = strYear & arrDateParts(0)
                        Common_date_format = arrDateParts(2) & "-" & UCase(MonthName(arrDateParts(1), True)) & "-" & arrDateParts(0)
                    Else
                        Common_date_format = arrDateParts(2) & "-" & UCase(MonthName(arrDateParts(1), True)) & "-" & arrDateParts(0)
                    End If
                Else
                    Common_date_format = ""
                End If
            End If
        Catch es As Exception

        End Try
    End Function


    ''' <summary>
    ''' Builds every lookup table read_ps03 needs. Each table gets a new DataSet, then its columns,
    ''' then is filled from its file, so repeated clicks start from empty tables instead of
    ''' appending duplicates. Each file loader catches its own errors, so a missing or bad file
    ''' still lets the flag and upload button be set at the end.
    ''' </summary>
    Private Sub btn_upload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_upload.Click
        Try
            If Not (bse_CDContractSet_Interoperability Is Nothing) Then
                bse_CDContractSet_Interoperability = Nothing
            End If
            bse_CDContractSet_Interoperability = New DataSet("BSECDContractmaster_Interoperability")
            bse_CDContractTable_Interoperability = bse_CDContractSet_Interoperability.Tables.Add("BSECDContract_Interoperability")

            ' Columns must exist before the loader runs, because the loader writes by column name.
            Call CreateBSECDContracttable_Interoperability()
            Call bsecd_contractmaster_Interoperability()

            If Not (EquityContractSet_Interoperability Is Nothing) Then
                EquityContractSet_Interoperability = Nothing
            End If
            EquityContractSet_Interoperability = New DataSet("EquityDerivatives_Interoperability")
            EquityContractTable_Interoperability = EquityContractSet_Interoperability.Tables.Add("Equity_Derivatives_Interoperability")
            Call CreateEq_DerivativesContracttable_Interoperability()

            Call Eq_Derivatives_contractmaster_Interoperability()

            If Not (CD_Applicable_Contract_Set Is Nothing) Then
                CD_Applicable_Contract_Set = Nothing
            End If

            CD_Applicable_Contract_Set = New DataSet("CDApplicableContrac")
            CD_Applicable_Contract_Table = CD_Applicable_Contract_Set.Tables.Add("CD_Applicable_Contrac")
            Call Create_CD_Applicable_Contract()

            Call CD_Applicable_Contract()

            If Not (FO_Applicable_Contract_Set Is Nothing) Then
                FO_Applicable_Contract_Set = Nothing
            End If

            FO_Applicable_Contract_Set = New DataSet("FOApplicableContract")
            FO_Applicable_Contract_Table = FO_Applicable_Contract_Set.Tables.Add("FO_Applicable_Contract")
            Call Create_FO_Applicable_Contract()
            Call FO_Applicable_Contract()

            If Not (custDScontract Is Nothing) Then
                custDScontract = Nothing
            End If
            ' ContractTable and CDContractTable are created empty here and filled by
            ' contractmaster and cdcontractmaster. read_ps03 later queries them on InstrumentName,
            ' Symbol, ExpiryDate, StrikePrice and OptionType.
            custDScontract = New DataSet("Contractmaster")
            ContractTable = custDScontract.Tables.Add("Contract")

            Call contractmaster()

            If Not (custDSCDcontract Is Nothing) Then
                custDSCDcontract = Nothing
            End If
            custDSCDcontract = New DataSet("CDContractmaster")
            CDContractTable = custDSCDcontract.Tables.Add("CDContract")

            Call cdcontractmaster()
            ' Only reached when no exception escapes the steps above; enabling btnUpload here is
            ' what lets the Load handler's initial disable be lifted.
            boolInteroperability = True
            btnUpload.Enabled = True
        Catch es As Exception
            MsgBox("btn_upload_Click : " & es.Message)
        End Try
    End Sub
End Class
