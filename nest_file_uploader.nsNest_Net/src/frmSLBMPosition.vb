' Turns SLBM first-leg and reverse-leg transaction text files, priced from a Bhavcopy CSV, into
' one comma-separated position file. Load replaces the shared DataSets and tables, and the browse
' buttons only store paths in txtBrowse, txtBrowse2 and txtBhavcopy. btnNewPS03 reads the files
' into the shared tables, nets rows by account, symbol and series, writes the collected lines to a
' _New.txt file beside the input and passes them to ReqSLBMTrades. Button1 runs a separate
' matching variant that only writes the file. The tables, BrokerCode, SourceUserId and
' boolSLBMContract are declared outside the class, so Load must run before any upload.
Imports System
Imports System.Linq
Imports System.IO
Imports System.Windows.Forms

Public Class frmSLBMPosition

    ''' <summary>
    ''' Prepares the form for uploads by placing it near the bottom-right of the primary screen and
    ''' giving the shared first-leg, reverse-leg and summary tables brand-new DataSets. Both upload
    ''' handlers call Clear and Select on SLBMFirstLegTransactions and SLBMReverseLegTransactions,
    ''' so those fields must already point at tables when a button is clicked.
    ''' </summary>
    Private Sub frmSLBMPosition_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' The offsets are measured from the working area, which excludes the taskbar. For example,
        ' a 1920 by 1040 working area puts the form's top-left corner at (920, 390). A working
        ' area narrower than 1000 or shorter than 650 gives a negative coordinate.
        Dim xpos As Integer = Screen.PrimaryScreen.WorkingArea.Width - 1000
        Dim ypos As Integer = Screen.PrimaryScreen.WorkingArea.Height - 650
        Me.Location = New Point(xpos, ypos)

        ' The broker-postfix option only makes sense when a broker code exists, because checking
        ' it makes every output line carry the account id followed by "-" and BrokerCode.
        If Trim(BrokerCode) = "" Then
            chkPostFixBroker.Enabled = False
        Else
            chkPostFixBroker.Enabled = True
        End If

        ' Each load drops the previous DataSet reference and builds a new one, so rows from an
        ' earlier session of the form are never carried into this one.
        If Not SLBMFirstLegTransactionsDS Is Nothing Then
            SLBMFirstLegTransactionsDS = Nothing
        End If
        SLBMFirstLegTransactionsDS = New DataSet("SLBMFirstLegTran")
        SLBMFirstLegTransactions = SLBMFirstLegTransactionsDS.Tables.Add("SLBMFirstLegTransactions")

        If Not SLBMReverseLegTransactionsDS Is Nothing Then
            SLBMReverseLegTransactionsDS = Nothing
        End If
        ' This DataSet and table reuse the first-leg names, but they are separate objects held in
        ' the reverse-leg fields, so the two tables never share rows.
        SLBMReverseLegTransactionsDS = New DataSet("SLBMFirstLegTran")
        SLBMReverseLegTransactions = SLBMReverseLegTransactionsDS.Tables.Add("SLBMFirstLegTransactions")

        If Not SLBMSummaryReportDS Is Nothing Then
            SLBMSummaryReportDS = Nothing
        End If
        SLBMSummaryReportDS = New DataSet("SLBMSummaryReport")
        SLBMSummaryReport = SLBMSummaryReportDS.Tables.Add("SLBMSummaryRept")

        ' The three Create calls run only after the table fields point at the new, still empty
        ' tables. The upload handlers later read and write columns such as TradeNo, AccountId,
        ' TradeQty and LendingPrice by name on these tables.
        CreateSLBMFirstLegTransactions()
        CreateSLBMReverseLegTransactions()
        CreateSLBMSumaryReport()

    End Sub

    ''' <summary>
    ''' Lets the user pick the first-leg transaction file. Only the path is stored in txtBrowse
    ''' here, and the file is opened later by the upload buttons.
    ''' </summary>
    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        Dim strline As String
        Dim objReader As StreamReader
        Dim strValues() As String

        Try
            With OpenFileDialog1
                ' OpenFileDialog1 is shared by all three browse buttons, so each handler sets its
                ' own filter before showing the dialog.
                .Filter = "txt files (*.txt)|*.txt|All files|*.*"
                ' Cancelling the dialog leaves the previously chosen path in the text box
                ' unchanged.
                If .ShowDialog() = DialogResult.OK Then
                    txtBrowse.Text = .FileName
                End If
            End With
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            If Not objReader Is Nothing Then
                objReader.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Same as the first-leg browse, but the chosen path goes to txtBrowse2. The upload handlers
    ''' read that path as the reverse-leg transaction file.
    ''' </summary>
    Private Sub btnBrowse2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse2.Click
        Dim strline As String
        Dim objReader As StreamReader
        Dim strValues() As String

        Try
            With OpenFileDialog1
                .Filter = "txt files (*.txt)|*.txt|All files|*.*"
                If .ShowDialog() = DialogResult.OK Then
                    txtBrowse2.Text = .FileName
                End If
            End With
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            If Not objReader Is Nothing Then
                objReader.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Main upload path. It loads the Bhavcopy and both transaction files into the shared tables,
    ''' then builds output lines in arrText according to which files were given. When both files are
    ''' given, it nets first-leg groups against reverse-leg rows. With one file, it writes that
    ''' file's rows without netting. Each matched or written row is removed from its table so later
    ''' passes skip it. The 12-field lines are then saved and sent on.
    ''' </summary>
    Private Sub btnNewPS03_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNewPS03.Click
        Dim strline As String
        Dim objReader As StreamReader
        Dim strFileLine As String
        Dim intcnt As Integer = 0
        Dim strValues() As String
        Dim intVal As Integer
        Dim intIndex As Integer = 0
        Dim strPrice As String
        Dim strText As String
        Dim IntQty As Integer
        Dim intBalQty As Integer

        Dim dr() As DataRow
        Dim dr1() As DataRow
        Dim dr2() As DataRow
        Dim arrText As ArrayList
        Dim arrSetNo As ArrayList
        Dim strAccountId As String
        Dim strSymbol As String
        Dim strSeries As String
        Dim strStatement As String
        Dim strIndicator As String
        Dim sFile As String
        Dim drdata As DataRow

        Try
            intcnt = 0
            intIndex = 0

            ' Both lists are new for every click and the shared tables are cleared, so pressing
            ' the button twice does not duplicate rows or output lines. arrSetNo remembers which
            ' TradeNo and AccountId pairs have already been written.
            arrText = New ArrayList
            arrSetNo = New ArrayList
            arrText.Clear()
            SLBMFirstLegTransactions.Clear()
            SLBMReverseLegTransactions.Clear()
            ' The filled state of the two path boxes picks the mode. Both blank aborts. Only one
            ' filled asks for confirmation and then uses the single-file branches further down.
            ' Both filled runs the netting passes.
            If Trim(txtBrowse.Text) = "" And Trim(txtBrowse2.Text) = "" Then
                MsgBox("Please upload the Transaction files", vbOKOnly, "Nest_File_Uploader")
                Exit Sub
            ElseIf Not Trim(txtBrowse.Text) = "" And Trim(txtBrowse2.Text) = "" Then
                If MsgBox("Do you want to upload only the First Leg Transaction file ?", MsgBoxStyle.YesNo, "Nest_File_Uploader") = MsgBoxResult.No Then
                    Exit Sub
                End If
            ElseIf Trim(txtBrowse.Text) = "" And Not Trim(txtBrowse2.Text) = "" Then
                If MsgBox("Do you want to upload only the Reverse Leg Transaction file ?", MsgBoxStyle.YesNo, "Nest_File_Uploader") = MsgBoxResult.No Then
                    Exit Sub
                End If
            End If
            ' The Bhavcopy table is rebuilt from the file on every click, so ClosingPrice always
            ' reads the file currently named in txtBhavcopy. A missing Bhavcopy only aborts when a
            ' first-leg file is named, because the reverse-only branch never looks up a closing
            ' price.
            If (System.IO.File.Exists(txtBhavcopy.Text)) Then
                If Not BhavcopyDS Is Nothing Then
                    BhavcopyDS = Nothing
                End If
                BhavcopyDS = New DataSet("Bhavcopy")
                BhavcopyTable = BhavcopyDS.Tables.Add("NSEBhavcopy")
                BhavCopyfile(txtBhavcopy.Text)
            Else
                If Not Trim(txtBrowse.Text) = "" Then
                    MsgBox("Please upload the Bhavcopy file", vbOKOnly, "Nest_File_Uploader")
                    Exit Sub
                End If
            End If
            ' File.Exists returns False for a blank path, so a first-leg file that was not chosen
            ' is simply skipped.
            If (System.IO.File.Exists(txtBrowse.Text)) Then
                objReader = New StreamReader(txtBrowse.Text)

                ' The date written to both logs is the last write time of security_slb.txt under
                ' sAppPath, formatted as day-month-year with a 12-hour clock.
                WriteLog("Uploading the First Leg Transaction File dated " & Format(System.IO.File.GetLastWriteTime(sAppPath & "security_slb.txt"), "dd-MM-yyyy hh:mm:ss tt"), "")
                WritetoFullLog("Uploading the First Leg Transaction File dated " & Format(System.IO.File.GetLastWriteTime(sAppPath & "security_slb.txt"), "dd-MM-yyyy hh:mm:ss tt"))

                ' The first ReadLine discards the header line. The second line is shown in the
                ' date prompt and is also the first line the loop below turns into a row. If that
                ' line has fewer than four fields, strValues(3) throws and the Catch reports the
                ' error.
                strFileLine = objReader.ReadLine
                strFileLine = objReader.ReadLine
                strValues = Split(strFileLine, ",")
                ' Answering No leaves the handler inside the Try, so the Finally block still
                ' closes the open reader.
                If MsgBox("Uploading Position dated " & strValues(3), MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                    Exit Sub
                End If
                While Not strFileLine Is Nothing
                    strValues = Split(strFileLine, ",")
                    ' Only lines with exactly 17 comma-separated fields become rows, so blank
                    ' lines, trailers and any line where a field itself contains a comma are
                    ' silently dropped. Field 1 is buy/sell, 2 the trade number, 4 to 8 settlement
                    ' type, settlement number, symbol, series and expiry, 13 the account, and 14
                    ' to 16 quantity, price and amount.
                    If UBound(strValues) = 16 Then
                        drdata = SLBMFirstLegTransactions.NewRow
                        drdata("TradeNo") = strValues(2)
                        drdata("BuySell") = strValues(1)
                        drdata("SettlementType") = strValues(4)
                        drdata("SettlementNo") = strValues(5)
                        drdata("AccountId") = strValues(13)
                        drdata("Symbol") = strValues(6)
                        drdata("Series") = strValues(7)
                        drdata("Expirydate") = strValues(8)
                        drdata("TradeQty") = strValues(14)
                        drdata("TradePrice") = strValues(15)
                        drdata("TradeAmt") = strValues(16)
                        SLBMFirstLegTransactions.Rows.Add(drdata)
                    End If
                    strFileLine = objReader.ReadLine
                End While
                ' The first-leg reader is closed here because objReader is reused for the
                ' reverse-leg file. The Finally block can only close the last reader assigned.
                objReader.Close()

            End If

            ' The reverse-leg file is read the same way: the header line is skipped, and lines
            ' with at least 14 fields become rows. Fields beyond index 12 are ignored.
            If (System.IO.File.Exists(txtBrowse2.Text)) Then
                objReader = New StreamReader(txtBrowse2.Text)

                WriteLog("Uploading the Reverse Leg Transaction File dated " & Format(System.IO.File.GetLastWriteTime(sAppPath & "security_slb.txt"), "dd-MM-yyyy hh:mm:ss tt"), "")
                WritetoFullLog("Uploading the Reverse Leg Transaction File dated " & Format(System.IO.File.GetLastWriteTime(sAppPath & "security_slb.txt"), "dd-MM-yyyy hh:mm:ss tt"))

                strFileLine = objReader.ReadLine
                strFileLine = objReader.ReadLine
                While Not strFileLine Is Nothing
                    strValues = Split(strFileLine, ",")
                    If Not UBound(strValues) < 13 Then
                        drdata = SLBMReverseLegTransactions.NewRow
                        ' Reverse-leg fields map differently from first-leg ones. Field 3 is the
                        ' trade number, 1 the R/D flag, 9 the quantity, 10 the account and 12 the
                        ' lending price.
                        drdata("TradeNo") = strValues(3)
                        drdata("ReceivingDelivering") = strValues(1)
                        drdata("SettlementType") = strValues(4)
                        drdata("SettlementNo") = strValues(5)
                        drdata("AccountId") = strValues(10)
                        drdata("Symbol") = strValues(6)
                        drdata("Series") = strValues(7)
                        drdata("Expirydate") = strValues(8)
                        drdata("TradeQty") = strValues(9)
                        drdata("LendingPrice") = strValues(12)
                        SLBMReverseLegTransactions.Rows.Add(drdata)

                    End If
                    strFileLine = objReader.ReadLine
                End While

            End If

            ' Netting only happens when both files were named. Rows are handled in a fixed order:
            ' L rows first, then B/C groups against R rows, then S/R groups against D rows, and
            ' finally the reverse-leg rows left over.
            If Not Trim(txtBrowse.Text) = "" And Not Trim(txtBrowse2.Text) = "" Then
                Dim blnDelFlag As Boolean = False
                ' Rows with SettlementType L are written one per trade in TradeNo order. Each gets
                ' indicator C/F-B for B or C/F-L for S, the Bhavcopy closing price in the Lending
                ' Price column, and the row's TradePrice as the final field.
                dr = SLBMFirstLegTransactions.Select("SettlementType='L'", "TradeNo")
                For intcnt = 0 To dr.Length - 1
                    strAccountId = dr(intcnt)("AccountId").ToString
                    strSymbol = dr(intcnt)("Symbol").ToString
                    strSeries = dr(intcnt)("Series").ToString
                    If dr(intcnt)("BuySell").ToString = "B" Then
                        strStatement = "C/F-B"
                    ElseIf dr(intcnt)("BuySell").ToString = "S" Then
                        strStatement = "C/F-L"
                    End If
                    IntQty = dr(intcnt)("TradeQty").ToString
                    ' The price is looked up with series EQ whatever the row's own Series is, and
                    ' ClosingPrice gives 0 when the symbol is not in the Bhavcopy.
                    strPrice = ClosingPrice(dr(intcnt)("Symbol").ToString, "EQ")
                    ' With the postfix box checked, the account field becomes AccountId, "-",
                    ' BrokerCode. For example, account A1 with broker code 99 gives A1-99.
                    ' Everything else on the line is the same in both branches.
                    If chkPostFixBroker.Checked = True Then
                        arrText.Add(dr(intcnt)("TradeNo").ToString & "," & dr(intcnt)("SettlementNo").ToString & "," & SourceUserId & "," & dr(intcnt)("AccountId").ToString & "-" & BrokerCode & "," & "SLBM," & dr(intcnt)("Symbol").ToString & "," & dr(intcnt)("Series").ToString & "," & dr(intcnt)("Expirydate").ToString & "," & IntQty & "," & strPrice & "," & strStatement & "," & dr(intcnt)("TradePrice").ToString)
                    Else
                        arrText.Add(dr(intcnt)("TradeNo").ToString & "," & dr(intcnt)("SettlementNo").ToString & "," & SourceUserId & "," & dr(intcnt)("AccountId").ToString & "," & "SLBM," & dr(intcnt)("Symbol").ToString & "," & dr(intcnt)("Series").ToString & "," & dr(intcnt)("Expirydate").ToString & "," & IntQty & "," & strPrice & "," & strStatement & "," & dr(intcnt)("TradePrice").ToString)
                    End If
                    ' Removing the written row from the table keeps the later Select calls from
                    ' treating it again. dr is a separate array, so removing rows does not disturb
                    ' the loop.
                    SLBMFirstLegTransactions.Rows.RemoveAt(SLBMFirstLegTransactions.Rows.IndexOf(dr(intcnt)))
                Next

                ' Each pass takes the first remaining B/C row and gathers every B/C row with the
                ' same account, symbol and series. It removes that whole group, so the re-select
                ' at the end of the pass moves on to the next group until none are left.
                dr = SLBMFirstLegTransactions.Select("BuySell='B' and SettlementType='C'", "TradeNo")
                While dr.Length > 0
                    strAccountId = dr(0)("AccountId").ToString
                    strSymbol = dr(0)("Symbol").ToString
                    strSeries = dr(0)("Series").ToString
                    IntQty = 0
                    ' Filter values are trimmed and quoted but not escaped, so an account or
                    ' symbol containing a single quote makes Select throw, and the Catch aborts
                    ' the upload.
                    dr1 = SLBMFirstLegTransactions.Select("AccountId='" & Trim(strAccountId) & "' and Symbol= '" & Trim(strSymbol) & "' and Series= '" & Trim(strSeries) & "' and BuySell='B' and SettlementType='C'", "TradeNo")
                    intBalQty = 0
                    If dr1.Length > 0 Then
                        For intcnt = 0 To dr1.Length - 1
                            ' The quantity is a string that VB converts implicitly to a number for
                            ' the addition, so a non-numeric TradeQty throws.
                            intBalQty = intBalQty + dr1(intcnt)("TradeQty").ToString
                            SLBMFirstLegTransactions.Rows.RemoveAt(SLBMFirstLegTransactions.Rows.IndexOf(dr1(intcnt)))
                        Next
                    End If
                    ' The group total is set against the same account's R rows in TradeNo order.
                    ' Any R rows still left after this are handled by the leftover pass further
                    ' down.
                    dr2 = SLBMReverseLegTransactions.Select("AccountId='" & Trim(strAccountId) & "' and Symbol= '" & Trim(strSymbol) & "' and Series= '" & Trim(strSeries) & "' and ReceivingDelivering='R'", "TradeNo")
                    If dr2.Length > 0 Then
                        IntQty = intBalQty
                        For intcnt = 0 To dr2.Length - 1
                            ' IntQty carries the part of the first-leg total not yet used up. For
                            ' example, a B/C total of 500 against R rows of 400 and 200: 400 - 500
                            ' = -100, so the first row is dropped and 100 is carried; then 200 -
                            ' 100 = 100, and one line with quantity 100 is written.
                            IntQty = CDbl(dr2(intcnt)("TradeQty").ToString) - IntQty
                            If IntQty > 0 Then
                                strStatement = "C/F-L"
                                If chkPostFixBroker.Checked = True Then
                                    arrText.Add(dr2(intcnt)("TradeNo").ToString & "," & dr2(intcnt)("SettlementNo").ToString & "," & SourceUserId & "," & dr2(intcnt)("AccountId").ToString & "-" & BrokerCode & "," & "SLBM," & dr2(intcnt)("Symbol").ToString & "," & dr2(intcnt)("Series").ToString & "," & dr2(intcnt)("Expirydate").ToString & "," & IntQty & "," & dr2(intcnt)("LendingPrice").ToString & "," & strStatement & "," & "0")
                                Else
                                    arrText.Add(dr2(intcnt)("TradeNo").ToString & "," & dr2(intcnt)("SettlementNo").ToString & "," & SourceUserId & "," & dr2(intcnt)("AccountId").ToString & "," & "SLBM," & dr2(intcnt)("Symbol").ToString & "," & dr2(intcnt)("Series").ToString & "," & dr2(intcnt)("Expirydate").ToString & "," & IntQty & "," & dr2(intcnt)("LendingPrice").ToString & "," & strStatement & "," & "0")
                                End If
                                SLBMReverseLegTransactions.Rows.RemoveAt(SLBMReverseLegTransactions.Rows.IndexOf(dr2(intcnt)))
                                ' After a row has been written, nothing is left to carry, so each
                                ' later R row in the group is written at its full quantity (for
                                ' example, a following row of 50 gives 50 - 0 = 50).
                                IntQty = 0
                            Else
                                SLBMReverseLegTransactions.Rows.RemoveAt(SLBMReverseLegTransactions.Rows.IndexOf(dr2(intcnt)))
                                ' A result of zero or below means this R row was fully used up by
                                ' the first-leg total. It is removed without output, and the still
                                ' unused amount is carried as a positive number to the next row.
                                IntQty = IntQty * -1
                            End If

                        Next
                    End If
                    dr = SLBMFirstLegTransactions.Select("BuySell='B' and SettlementType='C'", "TradeNo")
                End While

                dr = SLBMFirstLegTransactions.Select("BuySell='B' and SettlementType='C'", "TradeNo")
                While dr.Length > 0
                    strAccountId = dr(0)("AccountId").ToString
                    strSymbol = dr(0)("Symbol").ToString
                    strSeries = dr(0)("Series").ToString
                    dr2 = SLBMReverseLegTransactions.Select("AccountId='" & Trim(strAccountId) & "' and Symbol= '" & Trim(strSymbol) & "' and Series= '" & Trim(strSeries) & "' and ReceivingDelivering='D'", "TradeNo")
                    If dr2.Length > 0 Then
                        For intcnt = 0 To dr2.Length - 1
                            strStatement = "C/F-B"
                            IntQty = dr2(intcnt)("TradeQty").ToString
                            If chkPostFixBroker.Checked = True Then
                                arrText.Add(dr2(intcnt)("TradeNo").ToString & "," & dr2(intcnt)("SettlementNo").ToString & "," & SourceUserId & "," & dr2(intcnt)("AccountId").ToString & "-" & BrokerCode & "," & "SLBM," & dr2(intcnt)("Symbol").ToString & "," & dr2(intcnt)("Series").ToString & "," & dr2(intcnt)("Expirydate").ToString & "," & IntQty & "," & dr2(intcnt)("LendingPrice").ToString & "," & strStatement & "," & "0")
                            Else
                                arrText.Add(dr2(intcnt)("TradeNo").ToString & "," & dr2(intcnt)("SettlementNo").ToString & "," & SourceUserId & "," & dr2(intcnt)("AccountId").ToString & "," & "SLBM," & dr2(intcnt)("Symbol").ToString & "," & dr2(intcnt)("Series").ToString & "," & dr2(intcnt)("Expirydate").ToString & "," & IntQty & "," & dr2(intcnt)("LendingPrice").ToString & "," & strStatement & "," & "0")
                            End If
                            SLBMReverseLegTransactions.Rows.RemoveAt(SLBMReverseLegTransactions.Rows.IndexOf(dr2(intcnt)))
                        Next
                    End If
                    dr = SLBMFirstLegTransactions.Select("BuySell='B' and SettlementType='C'", "TradeNo")
                End While
                ' Mirror of the B/C pass for S/R first-leg groups. Their total is netted against
                ' the same account's D rows, and any surplus is written with indicator C/F-B and
                ' the reverse row's LendingPrice.
                dr = SLBMFirstLegTransactions.Select("BuySell='S' and SettlementType='R'", "TradeNo")
                While dr.Length > 0
                    strAccountId = dr(0)("AccountId").ToString
                    strSymbol = dr(0)("Symbol").ToString
                    strSeries = dr(0)("Series").ToString
                    IntQty = 0
                    dr1 = SLBMFirstLegTransactions.Select("AccountId='" & Trim(strAccountId) & "' and Symbol= '" & Trim(strSymbol) & "' and Series= '" & Trim(strSeries) & "' and BuySell='S' and SettlementType='R'", "TradeNo")
                    intBalQty = 0
                    If dr1.Length > 0 Then
                        For intcnt = 0 To dr1.Length - 1
                            intBalQty = intBalQty + dr1(intcnt)("TradeQty").ToString
                            SLBMFirstLegTransactions.Rows.RemoveAt(SLBMFirstLegTransactions.Rows.IndexOf(dr1(intcnt)))
                        Next
                    End If
                    dr2 = SLBMReverseLegTransactions.Select("AccountId='" & Trim(strAccountId) & "' and Symbol= '" & Trim(strSymbol) & "' and Series= '" & Trim(strSeries) & "' and ReceivingDelivering='D'", "TradeNo")
                    If dr2.Length > 0 Then
                        IntQty = intBalQty
                        For intcnt = 0 To dr2.Length - 1
                            ' Same carry rule as the R netting. For example, an S/R total of 100
                            ' against D rows of 60 and 80: 60 - 100 = -40 is dropped and 40 is
                            ' carried, then 80 - 40 = 40 is written.
                            IntQty = CDbl(dr2(intcnt)("TradeQty").ToString) - IntQty
                            If IntQty > 0 Then
                                strStatement = "C/F-B"
                                If chkPostFixBroker.Checked = True Then
                                    arrText.Add(dr2(intcnt)("TradeNo").ToString & "," & dr2(intcnt)("SettlementNo").ToString & "," & SourceUserId & "," & dr2(intcnt)("AccountId").ToString & "-" & BrokerCode & "," & "SLBM," & dr2(intcnt)("Symbol").ToString & "," & dr2(intcnt)("Series").ToString & "," & dr2(intcnt)("Expirydate").ToString & "," & IntQty & "," & dr2(intcnt)("LendingPrice").ToString & "," & strStatement & "," & "0")
                                Else
                                    arrText.Add(dr2(intcnt)("TradeNo").ToString & "," & dr2(intcnt)("SettlementNo").ToString & "," & SourceUserId & "," & dr2(intcnt)("AccountId").ToString & "," & "SLBM," & dr2(intcnt)("Symbol").ToString & "," & dr2(intcnt)("Series").ToString & "," & dr2(intcnt)("Expirydate").ToString & "," & IntQty & "," & dr2(intcnt)("LendingPrice").ToString & "," & strStatement & "," & "0")
                                End If
                                SLBMReverseLegTransactions.Rows.RemoveAt(SLBMReverseLegTransactions.Rows.IndexOf(dr2(intcnt)))
                                IntQty = 0
                            Else
                                SLBMReverseLegTransactions.Rows.RemoveAt(SLBMReverseLegTransactions.Rows.IndexOf(dr2(intcnt)))
                                IntQty = IntQty * -1
                            End If
                        Next
                    End If
                    dr = SLBMFirstLegTransactions.Select("BuySell='S' and SettlementType='R'", "TradeNo")
                End While
                dr = SLBMFirstLegTransactions.Select("BuySell='S' and SettlementType='R'", "TradeNo")
                While dr.Length > 0
                    strAccountId = dr(0)("AccountId").ToString
                    strSymbol = dr(0)("Symbol").ToString
                    strSeries = dr(0)("Series").ToString
                    dr2 = SLBMReverseLegTransactions.Select("AccountId='" & Trim(strAccountId) & "' and Symbol= '" & Trim(strSymbol) & "' and Series= '" & Trim(strSeries) & "' and ReceivingDelivering='R'", "TradeNo")
                    If dr2.Length > 0 Then
                        For intcnt = 0 To dr2.Length - 1
                            strStatement = "C/F-L"
                            IntQty = dr2(intcnt)("TradeQty").ToString
                            If chkPostFixBroker.Checked = True Then
                                arrText.Add(dr2(intcnt)("TradeNo").ToString & "," & dr2(intcnt)("SettlementNo").ToString & "," & SourceUserId & "," & dr2(intcnt)("AccountId").ToString & "-" & BrokerCode & "," & "SLBM," & dr2(intcnt)("Symbol").ToString & "," & dr2(intcnt)("Series").ToString & "," & dr2(intcnt)("Expirydate").ToString & "," & IntQty & "," & dr2(intcnt)("LendingPrice").ToString & "," & strStatement & "," & "0")
                            Else
                                arrText.Add(dr2(intcnt)("TradeNo").ToString & "," & dr2(intcnt)("SettlementNo").ToString & "," & SourceUserId & "," & dr2(intcnt)("AccountId").ToString & "," & "SLBM," & dr2(intcnt)("Symbol").ToString & "," & dr2(intcnt)("Series").ToString & "," & dr2(intcnt)("Expirydate").ToString & "," & IntQty & "," & dr2(intcnt)("LendingPrice").ToString & "," & strStatement & "," & "0")
                            End If
                            SLBMReverseLegTransactions.Rows.RemoveAt(SLBMReverseLegTransactions.Rows.IndexOf(dr2(intcnt)))
                        Next
                    End If
                    dr = SLBMFirstLegTransactions.Select("BuySell='S' and SettlementType='R'", "TradeNo")

                End While
                'Upload the remaining balance quantity in the Reverse Leg file
                dr = SLBMReverseLegTransactions.Select("ReceivingDelivering='R' or ReceivingDelivering='D'", "TradeNo,AccountId")
                ' Writes what is left of the reverse-leg rows, one line per TradeNo and AccountId
                ' pair. The pairs are visited in TradeNo then AccountId order.
                For intcnt = 0 To dr.Length - 1
                    ' The pair key is the plain concatenation of trade number and account id.
                    ' Every later row with the same key is skipped, because its quantity is
                    ' already included in the sum below.
                    If Not arrSetNo.Contains(dr(intcnt)("TradeNo").ToString & dr(intcnt)("AccountId").ToString) Then
                        strAccountId = dr(intcnt)("AccountId").ToString
                        strSymbol = dr(intcnt)("Symbol").ToString
                        strSeries = dr(intcnt)("Series").ToString
                        ' The sum covers every remaining reverse row with that TradeNo and
                        ' AccountId, whether R or D. The indicator is then taken from the first
                        ' row of the pair, so a pair holding both flags is written once with the
                        ' first row's flag.
                        intVal = Convert.ToInt32(SLBMReverseLegTransactions.Compute("SUM(TradeQty)", "TradeNo='" & dr(intcnt)("TradeNo").ToString & "' and  AccountId='" & dr(intcnt)("AccountId").ToString & "'"))
                        arrSetNo.Add(dr(intcnt)("TradeNo").ToString & dr(intcnt)("AccountId").ToString)
                        IntQty = intVal
                        ' This Select ignores SettlementType, so any first-leg row still left for
                        ' the same account, symbol and series keeps the pair out of the file. B/R
                        ' and S/C rows are never removed by the earlier passes.
                        dr1 = SLBMFirstLegTransactions.Select("AccountId='" & Trim(strAccountId) & "' and Symbol= '" & Trim(strSymbol) & "' and Series= '" & Trim(strSeries) & "'")
                        If dr1.Length = 0 Then
                            If dr(intcnt)("ReceivingDelivering").ToString = "R" Then
                                strStatement = "C/F-L"
                            ElseIf dr(intcnt)("ReceivingDelivering").ToString = "D" Then
                                strStatement = "C/F-B"
                            End If
                            If chkPostFixBroker.Checked = True Then
                                arrText.Add(dr(intcnt)("TradeNo").ToString & "," & dr(intcnt)("SettlementNo").ToString & "," & SourceUserId & "," & dr(intcnt)("AccountId").ToString & "-" & BrokerCode & "," & "SLBM," & dr(intcnt)("Symbol").ToString & "," & dr(intcnt)("Series").ToString & "," & dr(intcnt)("Expirydate").ToString & "," & IntQty & "," & dr(intcnt)("LendingPrice").ToString & "," & strStatement & "," & "0")
                            Else
                                arrText.Add(dr(intcnt)("TradeNo").ToString & "," & dr(intcnt)("SettlementNo").ToString & "," & SourceUserId & "," & dr(intcnt)("AccountId").ToString & "," & "SLBM," & dr(intcnt)("Symbol").ToString & "," & dr(intcnt)("Series").ToString & "," & dr(intcnt)("Expirydate").ToString & "," & IntQty & "," & dr(intcnt)("LendingPrice").ToString & "," & strStatement & "," & "0")
                            End If
                            IntQty = 0
                        End If
                    End If
                Next


            End If

            ' With only the first-leg file, only SettlementType L rows are written, in the same
            ' format as the first netting pass. Rows of other settlement types produce no output
            ' in this mode.
            If Not Trim(txtBrowse.Text) = "" And Trim(txtBrowse2.Text) = "" Then
                'Upload only First Leg Transactions 
                dr = SLBMFirstLegTransactions.Select("SettlementType='L'", "TradeNo")
                For intcnt = 0 To dr.Length - 1
                    strAccountId = dr(intcnt)("AccountId").ToString
                    strSymbol = dr(intcnt)("Symbol").ToString
                    strSeries = dr(intcnt)("Series").ToString
                    If dr(intcnt)("BuySell").ToString = "B" Then
                        strStatement = "C/F-B"
                    ElseIf dr(intcnt)("BuySell").ToString = "S" Then
                        strStatement = "C/F-L"
                    End If
                    strPrice = ClosingPrice(dr(intcnt)("Symbol").ToString, "EQ")
                    IntQty = dr(intcnt)("TradeQty").ToString
                    If chkPostFixBroker.Checked = True Then
                        arrText.Add(dr(intcnt)("TradeNo").ToString & "," & dr(intcnt)("SettlementNo").ToString & "," & SourceUserId & "," & dr(intcnt)("AccountId").ToString & "-" & BrokerCode & "," & "SLBM," & dr(intcnt)("Symbol").ToString & "," & dr(intcnt)("Series").ToString & "," & dr(intcnt)("Expirydate").ToString & "," & IntQty & "," & strPrice & "," & strStatement & "," & dr(intcnt)("TradePrice").ToString)
                    Else
                        arrText.Add(dr(intcnt)("TradeNo").ToString & "," & dr(intcnt)("SettlementNo").ToString & "," & SourceUserId & "," & dr(intcnt)("AccountId").ToString & "," & "SLBM," & dr(intcnt)("Symbol").ToString & "," & dr(intcnt)("Series").ToString & "," & dr(intcnt)("Expirydate").ToString & "," & IntQty & "," & strPrice & "," & strStatement & "," & dr(intcnt)("TradePrice").ToString)
                    End If
                    SLBMFirstLegTransactions.Rows.RemoveAt(SLBMFirstLegTransactions.Rows.IndexOf(dr(intcnt)))
                Next

            End If
            ' With only the reverse-leg file, every TradeNo and AccountId pair is written with its
            ' summed quantity and no netting. The fee field is always 0, and no Bhavcopy lookup is
            ' made.
            If Trim(txtBrowse.Text) = "" And Not Trim(txtBrowse2.Text) = "" Then
                'Upload only Second Leg Transactions 
                dr = SLBMReverseLegTransactions.Select("ReceivingDelivering='R' or ReceivingDelivering='D'", "TradeNo,AccountId")
                For intcnt = 0 To dr.Length - 1
                    If Not arrSetNo.Contains(dr(intcnt)("TradeNo").ToString & dr(intcnt)("AccountId").ToString) Then
                        strAccountId = dr(intcnt)("AccountId").ToString
                        strSymbol = dr(intcnt)("Symbol").ToString
                        strSeries = dr(intcnt)("Series").ToString
                        intVal = Convert.ToInt32(SLBMReverseLegTransactions.Compute("SUM(TradeQty)", "TradeNo='" & dr(intcnt)("TradeNo").ToString & "' and  AccountId='" & dr(intcnt)("AccountId").ToString & "'"))
                        arrSetNo.Add(dr(intcnt)("TradeNo").ToString & dr(intcnt)("AccountId").ToString)
                        IntQty = intVal

                        If dr(intcnt)("ReceivingDelivering").ToString = "R" Then
                            strStatement = "C/F-L"
                        ElseIf dr(intcnt)("ReceivingDelivering").ToString = "D" Then
                            strStatement = "C/F-B"
                        End If
                        If chkPostFixBroker.Checked = True Then
                            arrText.Add(dr(intcnt)("TradeNo").ToString & "," & dr(intcnt)("SettlementNo").ToString & "," & SourceUserId & "," & dr(intcnt)("AccountId").ToString & "-" & BrokerCode & "," & "SLBM," & dr(intcnt)("Symbol").ToString & "," & dr(intcnt)("Series").ToString & "," & dr(intcnt)("Expirydate").ToString & "," & IntQty & "," & dr(intcnt)("LendingPrice").ToString & "," & strStatement & "," & "0")
                        Else
                            arrText.Add(dr(intcnt)("TradeNo").ToString & "," & dr(intcnt)("SettlementNo").ToString & "," & SourceUserId & "," & dr(intcnt)("AccountId").ToString & "," & "SLBM," & dr(intcnt)("Symbol").ToString & "," & dr(intcnt)("Series").ToString & "," & dr(intcnt)("Expirydate").ToString & "," & IntQty & "," & dr(intcnt)("LendingPrice").ToString & "," & strStatement & "," & "0")
                        End If
                        IntQty = 0
                    End If

                Next


            End If
            ' The output path is the input path minus its last four characters plus _New.txt, so
            ' C:\data\pos.txt becomes C:\data\pos_New.txt. The first-leg path is used whenever it
            ' is filled.
            If Not Trim(txtBrowse.Text) = "" Then
                sFile = Strings.Left(txtBrowse.Text, Len(txtBrowse.Text) - 4) & "_New.txt"
            ElseIf Not Trim(txtBrowse2.Text) = "" Then
                sFile = Strings.Left(txtBrowse2.Text, Len(txtBrowse2.Text) - 4) & "_New.txt"
            End If
            ' The header's 12 column names line up with the 12 comma-separated fields of each line
            ' in arrText. strStatement is reused here only to carry the header text.
            strStatement = "Trade No,Settlement No,User ID,Account ID,Exchg Seg,Symbol,Series,Settlement Date,Qty,Lending Price,Indicator,Lending Fee"
            SaveTextToFile1(arrText, sFile, "", strStatement)
            ' ReqSLBMTrades receives the same lines that were just saved, along with the literal
            ' NRML.
            Call ReqSLBMTrades(arrText, "NRML")

        Catch ex As Exception
            ' Any failure before the save ends the click without writing a file or calling
            ' ReqSLBMTrades. The message is prefixed with the handler name.
            MsgBox("btnNewPS03_Click " & ex.Message)
        Finally
            ' Closes whichever reader was opened last. This also covers the early Exit Sub after
            ' the date prompt.
            If Not objReader Is Nothing Then
                objReader.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Lets the user pick the Bhavcopy price file, which is filtered to CSV by default. The file is
    ''' loaded by the upload buttons, not here.
    ''' </summary>
    Private Sub btnBrowse1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse1.Click
        Dim strline As String
        Dim objReader As StreamReader
        Dim strValues() As String

        Try
            With OpenFileDialog1
                .Filter = "CSV files (*.CSV)|*.CSV|All files|*.*"
                If .ShowDialog() = DialogResult.OK Then
                    txtBhavcopy.Text = .FileName
                End If
            End With

        Catch ex As Exception
            MessageBox.Show(ex.Message)

        Finally
            If Not objReader Is Nothing Then
                objReader.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns the ClosingPrice of the first Bhavcopy row matching the symbol and series. It
    ''' returns 0 when txtBhavcopy is blank, when no row matches, or when any exception is raised,
    ''' because the Catch swallows errors after the default has been set.
    ''' </summary>
    Private Function ClosingPrice(ByVal strSymbol As String, ByVal strSeries As String) As Double
        Dim drPosition() As DataRow
        Try
            ClosingPrice = 0.0
            If Not Trim(txtBhavcopy.Text) = "" Then
                ' BhavcopyTable must already have been filled by the upload handler before this is
                ' called. The symbol is trimmed and then followed by a space inside the quotes, so
                ' the match depends on how BhavCopyfile stored the Symbol values.
                drPosition = BhavcopyTable.Select("Symbol='" & Trim(strSymbol) & " ' AND Series='" & Trim(strSeries) & "'")
                If drPosition.Length > 0 Then
                    ' The column value is turned into a string and converted implicitly to Double
                    ' for the return value. Callers in turn store that Double in a String.
                    ClosingPrice = drPosition(0)("ClosingPrice").ToString
                End If
            End If

        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Alternative upload that uses the same files and tables but has no Try block, so an exception
    ''' goes to the form's unhandled-exception path. Unlike btnNewPS03, it always needs the
    ''' Bhavcopy, only writes the _New.txt file and does not call ReqSLBMTrades.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim strline As String
        Dim objReader As StreamReader
        Dim strFileLine As String
        Dim intcnt As Integer = 0
        Dim strValues() As String
        Dim intVal As Integer
        Dim intIndex As Integer = 0
        Dim strPrice As String
        Dim strText As String
        Dim IntQty As Integer
        Dim intBalQty As Integer

        Dim dr() As DataRow
        Dim dr1() As DataRow
        Dim dr2() As DataRow
        Dim arrText As New ArrayList
        Dim strAccountId As String
        Dim strSymbol As String
        Dim strSeries As String
        Dim strStatement As String
        Dim strIndicator As String
        Dim sFile As String

        arrText.Clear()
        SLBMFirstLegTransactions.Clear()
        SLBMReverseLegTransactions.Clear()

        ' A missing Bhavcopy always aborts here, and the message text begins with the first-leg
        ' path.
        If (System.IO.File.Exists(txtBhavcopy.Text)) Then
            If Not BhavcopyDS Is Nothing Then
                BhavcopyDS = Nothing
            End If
            BhavcopyDS = New DataSet("Bhavcopy")
            BhavcopyTable = BhavcopyDS.Tables.Add("NSEBhavcopy")
            BhavCopyfile(txtBhavcopy.Text)
        Else
            MsgBox(txtBrowse.Text & "Please upload the Bhavcopy file", vbOKOnly, "Nest_File_Uploader")
            Exit Sub
        End If

        If (System.IO.File.Exists(txtBrowse.Text)) Then
            objReader = New StreamReader(txtBrowse.Text)

            WriteLog("Uploading the First Leg Transaction File dated " & Format(System.IO.File.GetLastWriteTime(sAppPath & "security_slb.txt"), "dd-MM-yyyy hh:mm:ss tt"), "")
            WritetoFullLog("Uploading the First Leg Transaction File dated " & Format(System.IO.File.GetLastWriteTime(sAppPath & "security_slb.txt"), "dd-MM-yyyy hh:mm:ss tt"))

            strFileLine = objReader.ReadLine
            strFileLine = objReader.ReadLine
            strValues = Split(strFileLine, ",")
            If MsgBox("Uploading Position dated " & strValues(3), MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                Exit Sub
            End If
            While Not strFileLine Is Nothing
                strValues = Split(strFileLine, ",")
                If UBound(strValues) = 16 Then
                    Dim drdata As DataRow
                    drdata = SLBMFirstLegTransactions.NewRow
                    ' Val turns the trade number into a number before it is stored, so non-numeric
                    ' text becomes 0.
                    drdata("TradeNo") = Val(strValues(2))
                    drdata("BuySell") = strValues(1)
                    drdata("SettlementType") = strValues(4)
                    drdata("SettlementNo") = strValues(5)
                    drdata("AccountId") = strValues(13)
                    drdata("Symbol") = strValues(6)
                    drdata("Series") = strValues(7)
                    drdata("Expirydate") = strValues(8)
                    drdata("TradeQty") = strValues(14)
                    drdata("TradePrice") = strValues(15)
                    drdata("TradeAmt") = strValues(16)
                    SLBMFirstLegTransactions.Rows.Add(drdata)
                End If
                strFileLine = objReader.ReadLine
            End While

        End If

        If (System.IO.File.Exists(txtBrowse2.Text)) Then
            objReader = New StreamReader(txtBrowse2.Text)

            WriteLog("Uploading the Reverse Leg Transaction File dated " & Format(System.IO.File.GetLastWriteTime(sAppPath & "security_slb.txt"), "dd-MM-yyyy hh:mm:ss tt"), "")
            WritetoFullLog("Uploading the Reverse Leg Transaction File dated " & Format(System.IO.File.GetLastWriteTime(sAppPath & "security_slb.txt"), "dd-MM-yyyy hh:mm:ss tt"))

            strFileLine = objReader.ReadLine
            strFileLine = objReader.ReadLine
            While Not strFileLine Is Nothing
                strValues = Split(strFileLine, ",")
                If Not UBound(strValues) < 13 Then
                    Dim drdata As DataRow
                    drdata = SLBMReverseLegTransactions.NewRow
                    drdata("TradeNo") = strValues(3)
                    drdata("ReceivingDelivering") = strValues(1)
                    drdata("SettlementType") = strValues(4)
                    drdata("SettlementNo") = strValues(5)
                    drdata("AccountId") = strValues(10)
                    drdata("Symbol") = strValues(6)
                    drdata("Series") = strValues(7)
                    drdata("Expirydate") = strValues(8)
                    drdata("TradeQty") = strValues(9)
                    drdata("LendingPrice") = strValues(12)
                    SLBMReverseLegTransactions.Rows.Add(drdata)
                End If
                strFileLine = objReader.ReadLine
            End While

        End If

        ' L rows are written in every mode in this handler, including when only the reverse file
        ' was chosen, and their TradeQty is written as stored.
        dr = SLBMFirstLegTransactions.Select("SettlementType= 'L'", "TradeNo")
        For intcnt = 0 To dr.Length - 1
            strAccountId = dr(intcnt)("AccountId").ToString
            strSymbol = dr(intcnt)("Symbol").ToString
            strSeries = dr(intcnt)("Series").ToString
            If dr(intcnt)("BuySell").ToString = "B" Then
                strStatement = "C/F-B"
            ElseIf dr(intcnt)("BuySell").ToString = "S" Then
                strStatement = "C/F-L"
            End If
            strPrice = ClosingPrice(dr(intcnt)("Symbol").ToString, "EQ")
            If chkPostFixBroker.Checked = True Then
                arrText.Add(dr(intcnt)("TradeNo").ToString & "," & dr(intcnt)("SettlementNo").ToString & "," & SourceUserId & "," & dr(intcnt)("AccountId").ToString & "-" & BrokerCode & "," & "SLBM," & dr(intcnt)("Symbol").ToString & "," & dr(intcnt)("Series").ToString & "," & dr(intcnt)("Expirydate").ToString & "," & dr(intcnt)("TradeQty").ToString & "," & strPrice & "," & strStatement & "," & dr(intcnt)("TradePrice").ToString)
            Else
                arrText.Add(dr(intcnt)("TradeNo").ToString & "," & dr(intcnt)("SettlementNo").ToString & "," & SourceUserId & "," & dr(intcnt)("AccountId").ToString & "," & "SLBM," & dr(intcnt)("Symbol").ToString & "," & dr(intcnt)("Series").ToString & "," & dr(intcnt)("Expirydate").ToString & "," & dr(intcnt)("TradeQty").ToString & "," & strPrice & "," & strStatement & "," & dr(intcnt)("TradePrice").ToString)
            End If
            SLBMFirstLegTransactions.Rows.RemoveAt(SLBMFirstLegTransactions.Rows.IndexOf(dr(intcnt)))
        Next

        If Not Trim(txtBrowse.Text) = "" And Not Trim(txtBrowse2.Text) = "" Then
            ' Visits the C rows in TradeNo order. Each one first sums and removes its whole
            ' account, symbol and series group of C rows.
            dr = SLBMFirstLegTransactions.Select("SettlementType= 'C'", "TradeNo")
            For intcnt = 0 To dr.Length - 1
                ' Removing a group with RemoveAt detaches every row in it, so later entries of the
                ' same group in dr are skipped.
                If dr(intcnt).RowState = DataRowState.Detached Then Continue For
                strAccountId = dr(intcnt)("AccountId").ToString
                strSymbol = dr(intcnt)("Symbol").ToString
                strSeries = dr(intcnt)("Series").ToString

                dr1 = SLBMFirstLegTransactions.Select("AccountId='" & Trim(strAccountId) & "' and Symbol= '" & Trim(strSymbol) & "' and Series= '" & Trim(strSeries) & "'and SettlementType= 'C'", "TradeNo")

                IntQty = 0
                For intVal = 0 To dr1.Length - 1
                    IntQty = IntQty + dr1(intVal)("TradeQty").ToString
                    SLBMFirstLegTransactions.Rows.RemoveAt(SLBMFirstLegTransactions.Rows.IndexOf(dr1(intVal)))
                Next
                ' The group's D rows are only used when the running quantity is negative. In that
                ' case they are written from the second row on with indicator C/F-B.
                dr2 = SLBMReverseLegTransactions.Select("AccountId='" & Trim(strAccountId) & "' and Symbol= '" & Trim(strSymbol) & "' and Series= '" & Trim(strSeries) & "'and ReceivingDelivering= 'D'", "TradeNo")
                For intVal = 0 To dr2.Length - 1
                    If IntQty < 0 Then
                        For i As Integer = 1 To dr2.Length - 1
                            intBalQty = IntQty
                            If IntQty < 0 Then
                                IntQty = CDbl(dr2(i)("TradeQty").ToString) - IntQty * (-1)
                            Else
                                IntQty = dr2(i)("TradeQty").ToString
                            End If
                            strStatement = "C/F-B"
                            If IntQty > 0 Then
                                If chkPostFixBroker.Checked = True Then
                                    arrText.Add(dr2(i)("TradeNo").ToString & "," & dr2(i)("SettlementNo").ToString & "," & SourceUserId & "," & dr2(i)("AccountId").ToString & "-" & BrokerCode & "," & "SLBM," & dr2(i)("Symbol").ToString & "," & dr2(i)("Series").ToString & "," & dr2(i)("Expirydate").ToString & "," & IntQty & "," & strPrice & "," & strStatement & "," & dr2(i)("LendingPrice").ToString)
                                Else
                                    arrText.Add(dr2(i)("TradeNo").ToString & "," & dr2(i)("SettlementNo").ToString & "," & SourceUserId & "," & dr2(i)("AccountId").ToString & "," & "SLBM," & dr2(i)("Symbol").ToString & "," & dr2(i)("Series").ToString & "," & dr2(i)("Expirydate").ToString & "," & IntQty & "," & strPrice & "," & strStatement & "," & dr2(i)("LendingPrice").ToString)
                                End If
                            End If
                            SLBMReverseLegTransactions.Rows.RemoveAt(SLBMReverseLegTransactions.Rows.IndexOf(dr2(i)))
                        Next
                    End If
                Next
            Next
            dr = SLBMFirstLegTransactions.Select("SettlementType= 'R'", "TradeNo")
            For intcnt = 0 To dr.Length - 1
                strAccountId = dr(intcnt)("AccountId").ToString
                strSymbol = dr(intcnt)("Symbol").ToString
                strSeries = dr(intcnt)("Series").ToString

                dr1 = SLBMFirstLegTransactions.Select("AccountId='" & Trim(strAccountId) & "' and Symbol= '" & Trim(strSymbol) & "' and Series= '" & Trim(strSeries) & "'and SettlementType= 'R'", "TradeNo")
                IntQty = 0
                For intVal = 0 To dr1.Length - 1
                    IntQty = IntQty + dr(intcnt)("TradeQty").ToString
                    SLBMFirstLegTransactions.Rows.RemoveAt(SLBMFirstLegTransactions.Rows.IndexOf(dr(intcnt)))
                Next
                dr2 = SLBMReverseLegTransactions.Select("AccountId='" & Trim(strAccountId) & "' and Symbol= '" & Trim(strSymbol) & "' and Series= '" & Trim(strSeries) & "'and ReceivingDelivering= 'R'", "TradeNo")
                For intVal = 0 To dr2.Length - 1
                    ' Each R row of the group is compared with the group's first R row. For
                    ' example, a group total of 500 against R rows of 400 and 200: 400 - 500 =
                    ' -100, then 200 - 100 = 100 is written with C/F-L and the closing price.
                    IntQty = CDbl(dr2(0)("TradeQty").ToString) - IntQty
                    If IntQty < 0 Then
                        For i As Integer = 1 To dr2.Length - 1
                            intBalQty = IntQty
                            If IntQty < 0 Then
                                IntQty = CDbl(dr2(i)("TradeQty").ToString) - IntQty * (-1)
                            Else
                                IntQty = dr2(i)("TradeQty").ToString
                            End If
                            strStatement = "C/F-L"
                            strPrice = ClosingPrice(dr2(i)("Symbol").ToString, "EQ")
                            If IntQty > 0 Then
                                If chkPostFixBroker.Checked = True Then
                                    arrText.Add(dr2(i)("TradeNo").ToString & "," & dr2(i)("SettlementNo").ToString & "," & SourceUserId & "," & dr2(i)("AccountId").ToString & "-" & BrokerCode & "," & "SLBM," & dr2(i)("Symbol").ToString & "," & dr2(i)("Series").ToString & "," & dr2(i)("Expirydate").ToString & "," & IntQty & "," & strPrice & "," & strStatement & "," & dr2(i)("LendingPrice").ToString)
                                Else
                                    arrText.Add(dr2(i)("TradeNo").ToString & "," & dr2(i)("SettlementNo").ToString & "," & SourceUserId & "," & dr2(i)("AccountId").ToString & "," & "SLBM," & dr2(i)("Symbol").ToString & "," & dr2(i)("Series").ToString & "," & dr2(i)("Expirydate").ToString & "," & IntQty & "," & strPrice & "," & strStatement & "," & dr2(i)("LendingPrice").ToString)
                                End If
                            End If
                            SLBMReverseLegTransactions.Rows.RemoveAt(SLBMReverseLegTransactions.Rows.IndexOf(dr2(i)))

                        Next
                        Exit For
                    End If
                Next
            Next

            dr = SLBMFirstLegTransactions.Select("SettlementType= 'R'", "TradeNo")
            dr2 = SLBMReverseLegTransactions.Select("ReceivingDelivering= 'R'", "TradeNo")
            IntQty = 0
            For intcnt = 0 To dr.Length - 1
                IntQty = IntQty + dr(intcnt)("TradeQty").ToString
                SLBMFirstLegTransactions.Rows.RemoveAt(SLBMFirstLegTransactions.Rows.IndexOf(dr(intcnt)))
            Next
            If IntQty < 0 Then
                Dim intIndx As Integer
                For intIndx = 0 To dr2.Length - 1
                    intBalQty = IntQty
                    If IntQty < 0 Then
                        IntQty = CDbl(dr2(intIndx)("TradeQty").ToString) - IntQty * (-1)
                    Else
                        IntQty = dr2(intIndx)("TradeQty").ToString
                    End If
                    strStatement = "C/F-L"
                    strPrice = ClosingPrice(dr(intcnt)("Symbol").ToString, "EQ")
                    If IntQty > 0 Then
                        If chkPostFixBroker.Checked = True Then
                            arrText.Add(dr2(intIndx)("TradeNo").ToString & "," & dr2(intIndx)("SettlementNo").ToString & "," & SourceUserId & "," & dr2(intIndx)("AccountId").ToString & "-" & BrokerCode & "," & "SLBM," & dr2(intIndx)("Symbol").ToString & "," & dr2(intIndx)("Series").ToString & "," & dr2(intIndx)("Expirydate").ToString & "," & IntQty & "," & strPrice & "," & strStatement & "," & dr2(intIndx)("LendingPrice").ToString)
                        Else
                            arrText.Add(dr2(intIndx)("TradeNo").ToString & "," & dr2(intIndx)("SettlementNo").ToString & "," & SourceUserId & "," & dr2(intIndx)("AccountId").ToString & "," & "SLBM," & dr2(intIndx)("Symbol").ToString & "," & dr2(intIndx)("Series").ToString & "," & dr2(intIndx)("Expirydate").ToString & "," & IntQty & "," & strPrice & "," & strStatement & "," & dr2(intIndx)("LendingPrice").ToString)
                        End If
                    End If
                    SLBMReverseLegTransactions.Rows.RemoveAt(SLBMReverseLegTransactions.Rows.IndexOf(dr2(intIndx)))
                Next

            End If
        End If

        ' Every reverse-leg row still left is written on its own line with its own TradeQty. There
        ' is no grouping by trade and account, and first-leg rows are not checked.
        dr2 = SLBMReverseLegTransactions.Select("ReceivingDelivering= 'R' or ReceivingDelivering= 'D'", "TradeNo")
        'Upload the remaining balance quantity in the Reverse Leg file
        For intcnt = 0 To dr2.Length - 1
            strAccountId = dr2(intcnt)("AccountId").ToString
            strSymbol = dr2(intcnt)("Symbol").ToString
            strSeries = dr2(intcnt)("Series").ToString
            If dr2(intcnt)("ReceivingDelivering").ToString = "R" Then
                strStatement = "C/F-L"
            ElseIf dr2(intcnt)("ReceivingDelivering").ToString = "D" Then
                strStatement = "C/F-B"
            End If
            strPrice = ClosingPrice(dr2(intcnt)("Symbol").ToString, "EQ")
            If chkPostFixBroker.Checked = True Then
                arrText.Add(dr2(intcnt)("TradeNo").ToString & "," & dr2(intcnt)("SettlementNo").ToString & "," & SourceUserId & "," & dr2(intcnt)("AccountId").ToString & "-" & BrokerCode & "," & "SLBM," & dr2(intcnt)("Symbol").ToString & "," & dr2(intcnt)("Series").ToString & "," & dr2(intcnt)("Expirydate").ToString & "," & dr2(intcnt)("TradeQty").ToString & "," & dr2(intcnt)("LendingPrice").ToString & "," & strStatement & "," & "0")
            Else
                arrText.Add(dr2(intcnt)("TradeNo").ToString & "," & dr2(intcnt)("SettlementNo").ToString & "," & SourceUserId & "," & dr2(intcnt)("AccountId").ToString & "," & "SLBM," & dr2(intcnt)("Symbol").ToString & "," & dr2(intcnt)("Series").ToString & "," & dr2(intcnt)("Expirydate").ToString & "," & dr2(intcnt)("TradeQty").ToString & "," & dr2(intcnt)("LendingPrice").ToString & "," & strStatement & "," & "0")
            End If
        Next
        If Not Trim(txtBrowse.Text) = "" Then
            sFile = Strings.Left(txtBrowse.Text, Len(txtBrowse.Text) - 4) & "_New.txt"
        ElseIf Not Trim(txtBrowse2.Text) = "" Then
            sFile = Strings.Left(txtBrowse2.Text, Len(txtBrowse2.Text) - 4) & "_New.txt"
        End If
        strText = "Trade No,Settlement No,User ID,Account ID,Exchg Seg,Symbol,Series,Settlement Date,Qty,Lending Price,Indicator,Lending Fee"
        ' Only the file is written here. The lines are not passed to ReqSLBMTrades.
        SaveTextToFile1(arrText, sFile, "", strText)

    End Sub

    Private Sub GroupBox1_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupBox1.Enter

    End Sub

    ''' <summary>
    ''' btnNewPS03 stays disabled, and a prompt is shown each time the form is shown, until the
    ''' contract master flag boolSLBMContract is True. Button1 is not gated by this flag.
    ''' </summary>
    Private Sub frmSLBMPosition_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        If boolSLBMContract = False Then
            btnNewPS03.Enabled = False
            MsgBox("Upload the SLBM Contract Master file", vbOKOnly, "Nest_File_Uploader")
        Else
            btnNewPS03.Enabled = True
        End If
    End Sub
End Class
