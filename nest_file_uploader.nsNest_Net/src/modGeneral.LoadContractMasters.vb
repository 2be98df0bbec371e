' Each function loads one exchange master file into a module-level DataTable and marks that table
' as loaded. Most follow the same order. They call the matching Create...table routine first. When
' boolcontract_size is set, compare_the_file_size can cancel the load. They then check that the
' file exists under sAppPath and log its timestamp. Next they skip a header, split each line, keep
' only lines of the expected shape and copy chosen fields into columns. Last they call
' AcceptChanges and set the matching bool...Contract flag. NMCEPricemaster and PS03file take their
' paths from the form or a parameter and set no flag. With Option Strict Off, text fields are
' converted to numbers implicitly wherever arithmetic is done on them.
Option Strict Off
Option Explicit On

Imports Microsoft.Office.Interop
Imports System.Data.OleDb

Imports nest_file_uploader.OmneStreamEngine
Imports nest_file_uploader.ExpanderEng
Imports nest_file_uploader.OmneVerse.OmneTP
Partial Module modGeneral

#Region "Code for FileUploads"
    ''' <summary>
    ''' Loads Series_nmce.mas, which is pipe-delimited, into NMCEContractTable. The Catch is empty,
    ''' so a failure part-way shows no message. Rows added before the failure stay in the table, and
    ''' boolNMCEContract is not set.
    ''' </summary>
    Public Function NMCEcontractmaster()

        Try

            Dim iID As Integer = 0

            Dim filecontent As String
            Dim contractStreamreader As System.IO.StreamReader


            ' The table set-up runs before the size and existence checks. Either early exit
            ' therefore happens after this call has already run.
            CreateNMCEContracttable()

            ' The size comparison applies only when boolcontract_size is on. A False result leaves
            ' through Exit Try, before the existence check and the log lines, so the loaded flag
            ' is left as it was.
            If boolcontract_size = True Then
                If compare_the_file_size("Series_nmce.mas") = False Then
                    Exit Try
                End If
            End If

            If System.IO.File.Exists(sAppPath & "Series_nmce.mas") = True Then
                WriteLog("Uploading the Series_nmce.mas File dated " & Format(System.IO.File.GetLastWriteTime(sAppPath & "Series_nmce.mas"), "dd-MM-yyyy hh:mm:ss tt"))
                WritetoFullLog("Uploading the Series_nmce.mas File dated " & Format(System.IO.File.GetLastWriteTime(sAppPath & "Series_nmce.mas"), "dd-MM-yyyy hh:mm:ss tt"))
                contractStreamreader = System.IO.File.OpenText(sAppPath & "Series_nmce.mas")
            Else
                MsgBox("Series_nmce.mas File doesn't exists", MsgBoxStyle.OkOnly, "Nest_File_Uploader")
                Exit Try
            End If
            ' This first read throws away the header line. The second read fetches the first data
            ' line. For a file with only a header, or an empty file, filecontent is Nothing and
            ' the loop body never runs.
            filecontent = contractStreamreader.ReadLine

            filecontent = contractStreamreader.ReadLine
            While Not filecontent Is Nothing
                Dim arr_contract() As String
                arr_contract = Split(filecontent, "|")
                ' UBound of 19 means exactly 20 fields, for example a line with 19 pipes. Lines
                ' with more or fewer fields are dropped without any log entry.
                If UBound(arr_contract) = 19 Then
                    Dim drNMCEContractTable As DataRow
                    drNMCEContractTable = NMCEContractTable.NewRow()
                    drNMCEContractTable("Token") = arr_contract(6)
                    drNMCEContractTable("InstrumentName") = arr_contract(1)
                    drNMCEContractTable("Symbol") = arr_contract(3)

                    Dim strexpiry As String
                    strexpiry = arr_contract(18)
                    ' The expiry text from field 18 is stored exactly as read. Unlike the BFO
                    ' loader, its case and format are not normalised.
                    drNMCEContractTable("ExpiryDate") = strexpiry
                    drNMCEContractTable("StrikePrice") = arr_contract(14)
                    ' The two fields are joined with no separator. If either one is empty, the
                    ' other alone is stored.
                    drNMCEContractTable("OptionType") = arr_contract(12) & arr_contract(13)
                    drNMCEContractTable("TradingSymbol") = arr_contract(5)
                    NMCEContractTable.Rows.Add(drNMCEContractTable)
                End If
                filecontent = contractStreamreader.ReadLine
            End While
            contractStreamreader.Close()

            ' AcceptChanges turns the Added rows into Unchanged rows. Later change tracking on the
            ' table therefore starts from the freshly loaded state.
            NMCEContractTable.AcceptChanges()
            ' The flag is set only after the whole file has been read. Any exception in the loop
            ' leaves it unset.
            boolNMCEContract = True
            WriteLog("NMCE Contract File Uploaded")
            WritetoFullLog("NMCE Contract File Uploaded")
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Fills NMCEPriceTable with Token and ClosingPrice pairs. It has no size check and sets no
    ''' loaded flag. Unlike NMCEcontractmaster, it shows exceptions in a message box.
    ''' </summary>
    Public Function NMCEPricemaster()
        Try

            Dim filecontent As String
            Dim contractStreamreader As System.IO.StreamReader
            Dim iID As Integer = 0


            Dim arr_contract() As String

            CreateNMCEPricetable()
            ' The path comes from the form's first browse box, not from sAppPath, so
            ' theFileUploadForm must be set before this runs. Otherwise the Catch shows
            ' the error and nothing is loaded.
            If System.IO.File.Exists(theFileUploadForm.txtBrowse1.Text) = True Then
                WriteLog("Uploading the " & theFileUploadForm.txtBrowse1.Text & " File dated " & Format(System.IO.File.GetLastWriteTime(theFileUploadForm.txtBrowse1.Text), "dd-MM-yyyy hh:mm:ss tt"))
                WritetoFullLog("Uploading the " & theFileUploadForm.txtBrowse1.Text & " File dated " & Format(System.IO.File.GetLastWriteTime(theFileUploadForm.txtBrowse1.Text), "dd-MM-yyyy hh:mm:ss tt"))
                contractStreamreader = System.IO.File.OpenText(theFileUploadForm.txtBrowse1.Text)
            Else
                MsgBox(theFileUploadForm.txtBrowse1.Text & " File doesn't exists", MsgBoxStyle.OkOnly, "Nest_File_Uploader")
                Exit Try
            End If
            ' Eight reads happen before the loop. The first seven lines are discarded, and the
            ' eighth is the first line examined. A file of seven lines or fewer leaves filecontent
            ' as Nothing, so no rows are added, but AcceptChanges still runs.
            filecontent = contractStreamreader.ReadLine
            filecontent = contractStreamreader.ReadLine
            filecontent = contractStreamreader.ReadLine
            filecontent = contractStreamreader.ReadLine
            filecontent = contractStreamreader.ReadLine
            filecontent = contractStreamreader.ReadLine
            filecontent = contractStreamreader.ReadLine
            filecontent = contractStreamreader.ReadLine

            While Not filecontent Is Nothing

                arr_contract = Split(filecontent, "|")
                ' Only lines with exactly 16 pipe-separated fields are kept. Both stored values
                ' are trimmed, unlike the untrimmed values in the NMCE contract loader.
                If UBound(arr_contract) = 15 Then
                    Dim drNMCEPriceTable As DataRow
                    drNMCEPriceTable = NMCEPriceTable.NewRow()
                    drNMCEPriceTable("Token") = Trim(arr_contract(2))
                    drNMCEPriceTable("ClosingPrice") = Trim(arr_contract(7))
                    NMCEPriceTable.Rows.Add(drNMCEPriceTable)
                End If

                filecontent = contractStreamreader.ReadLine
            End While
            contractStreamreader.Close()
            NMCEPriceTable.AcceptChanges()

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Loads BFO_Contract.csv, which is comma-separated, into BFOContractTable. The reader is
    ''' declared outside the Try so that the Finally block can close it on every path, including the
    ''' early exits and errors.
    ''' </summary>
    Public Function BFOcontractmaster()
        Dim contractStreamreader As System.IO.StreamReader
        Try

            Dim iID As Integer = 0
            Dim filecontent As String
            Dim arr_contract() As String

            CreateBFOContracttable()
            If boolcontract_size = True Then
                If compare_the_file_size("BFO_Contract.csv") = False Then
                    Exit Try
                End If
            End If
            If System.IO.File.Exists(sAppPath & "BFO_Contract.csv") = True Then
                WriteLog("Uploading the BFO_Contract.csv File dated " & Format(System.IO.File.GetLastWriteTime(sAppPath & "BFO_Contract.csv"), "dd-MM-yyyy hh:mm:ss tt"))
                contractStreamreader = System.IO.File.OpenText(sAppPath & "BFO_Contract.csv")
            Else
                MsgBox("BFO_Contract.csv File does not exists", MsgBoxStyle.OkOnly, "Nest_File_Uploader")
                Exit Try
            End If
            filecontent = contractStreamreader.ReadLine

            filecontent = contractStreamreader.ReadLine
            While Not filecontent Is Nothing

                arr_contract = Split(filecontent, ",")
                ' A line needs at least 66 fields, because Symbol is taken from index 65. Extra
                ' trailing fields are accepted here, unlike the exact counts used by the NMCE
                ' loaders.
                If UBound(arr_contract) >= 65 Then
                    Dim drBFOContractTable As DataRow
                    drBFOContractTable = BFOContractTable.NewRow()
                    drBFOContractTable("Token") = Trim(arr_contract(0))
                    drBFOContractTable("InstrumentName") = Trim(arr_contract(2))
                    drBFOContractTable("Symbol") = Trim(arr_contract(65))
                    Dim arrexpirytemp() As String

                    ' The expiry in field 6 must contain two hyphens. For example, "05-Jan-2024"
                    ' becomes "05-JAN-2024". A value with fewer parts throws an index error, which
                    ' ends the whole load in the Catch, and boolBFOContract is not set.
                    arrexpirytemp = Split(Trim(arr_contract(6)), "-")
                    Dim strexpiry As String
                    strexpiry = arrexpirytemp(0) & "-" & UCase(Trim(arrexpirytemp(1))) & "-" & arrexpirytemp(2)

                    drBFOContractTable("ExpiryDate") = strexpiry
                    ' Val reads only the leading numeric part of the field. A blank or non-numeric
                    ' strike is stored as 0, not rejected.
                    drBFOContractTable("StrikePrice") = Val(arr_contract(7))
                    ' A blank option type is replaced with "XX", so every row carries a non-empty
                    ' OptionType.
                    If Trim(arr_contract(8)) = "" Then
                        drBFOContractTable("OptionType") = "XX"
                    Else
                        drBFOContractTable("OptionType") = Trim(arr_contract(8))
                    End If
                    drBFOContractTable("TradingSymbol") = Trim(arr_contract(52)) ' Without Date Tradingsymbol

                    BFOContractTable.Rows.Add(drBFOContractTable)
                End If
                filecontent = contractStreamreader.ReadLine

            End While
            BFOContractTable.AcceptChanges()
            boolBFOContract = True
            WriteLog("BFO Contract File Uploaded")
            WritetoFullLog("BFO Contract File Uploaded")

        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            ' On the exits taken before OpenText, the reader is still Nothing. The check stops
            ' Close from being called on a reader that was never opened.
            If Not contractStreamreader Is Nothing Then contractStreamreader.Close()
        End Try
    End Function
    ''' <summary>
    ''' Reads every line with no header skip and keeps the raw line in PS03row. Each line needs at
    ''' least 11 comma-separated fields. There is no Catch, so a missing file or a short line raises
    ''' the error to the caller.
    ''' </summary>
    Public Function PS03file(ByVal strfilepath As String)
        Dim filecontent As String
        Dim contractStreamreader As System.IO.StreamReader

        Dim arr_contract() As String

        CreatePS03table()

        ' The file is opened before the Try, so the Finally block runs only once a reader exists.
        ' An open failure reaches the caller directly.
        contractStreamreader = System.IO.File.OpenText(strfilepath)
        ' This Try has no Catch. The reader is closed even when a short line throws, but the error
        ' still goes to the caller and AcceptChanges below is skipped.
        Try

        filecontent = contractStreamreader.ReadLine

        While Not filecontent Is Nothing

            arr_contract = Split(filecontent, ",")
            Dim drPS03Table As DataRow
            drPS03Table = PS03Table.NewRow()
            drPS03Table("AccountId") = arr_contract(7)
            drPS03Table("Symbol") = arr_contract(9)
            drPS03Table("Expirydate") = arr_contract(10)
            ' The unsplit line is kept next to the three extracted fields, so the full original
            ' record stays available from each row.
            drPS03Table("PS03row") = filecontent
            PS03Table.Rows.Add(drPS03Table)
            filecontent = contractStreamreader.ReadLine

        End While
        Finally
            contractStreamreader.Close()
        End Try
        PS03Table.AcceptChanges()
    End Function

    ''' <summary>
    ''' Loads ncdex_contract.txt, which is pipe-delimited, into ncdexContractTable after skipping
    ''' one header line. There is no field-count guard. A line with fewer than 75 fields throws at
    ''' index 74 and ends the load through the Catch.
    ''' </summary>
    Public Function ncdexcontractmaster()
        Try

            Dim iID As Integer = 0
            Dim filecontent As String
            Dim contractStreamreader As System.IO.StreamReader
            Dim arr_contract() As String

            CreatencdexContracttable()
            If boolcontract_size = True Then
                If compare_the_file_size("ncdex_contract.txt") = False Then
                    Exit Try
                End If
            End If
            If System.IO.File.Exists(sAppPath & "ncdex_contract.txt") = True Then
                WriteLog("Uploading the ncdex_contract.txt File dated " & Format(System.IO.File.GetLastWriteTime(sAppPath & "ncdex_contract.txt"), "dd-MM-yyyy hh:mm:ss tt"))
                contractStreamreader = System.IO.File.OpenText(sAppPath & "ncdex_contract.txt")
            Else
                MsgBox("ncdex_contract.txt File does not exists")
                Exit Try
            End If
            filecontent = contractStreamreader.ReadLine

            filecontent = contractStreamreader.ReadLine
            While Not filecontent Is Nothing

                arr_contract = Split(filecontent, "|")
                ' Only lines whose field 74 is exactly "N" become rows. Any other value, including
                ' lower case or padded text, is skipped.
                If arr_contract(74) = "N" Then
                    Dim drncdexContractTable As DataRow
                    drncdexContractTable = ncdexContractTable.NewRow()
                    drncdexContractTable("Token") = arr_contract(0)
                    drncdexContractTable("InstrumentName") = arr_contract(2)

                    drncdexContractTable("Symbol") = arr_contract(3)

                    ' With Option Strict Off, adding a number to the text field converts the text
                    ' to a number, so this is arithmetic, not concatenation. The constant offset
                    ' is added before getBOEDate converts the value. The result is then formatted
                    ' as dd-MMM-yyyy and upper-cased. A non-numeric field 6 throws and stops the
                    ' load.
                    Dim procdate As String = UCase(Format(getBOEDate(arr_contract(6) + 315513000), "dd-MMM-yyyy"))
                    drncdexContractTable("ExpiryDate") = procdate
                    drncdexContractTable("StrikePrice") = arr_contract(7)
                    drncdexContractTable("OptionType") = arr_contract(8)
                    ' TradingSymbol here is the same field-0 value stored in Token. The loader
                    ' does not build a symbol from its parts.
                    drncdexContractTable("TradingSymbol") = arr_contract(0)
                    drncdexContractTable("LotSize") = arr_contract(31)
                    drncdexContractTable("PriceNum") = arr_contract(69)
                    drncdexContractTable("PriceDen") = arr_contract(70)
                    ' Both general multipliers are fixed at 1 for every row. The MCX-style loaders
                    ' read these from fields 83 and 84 instead.
                    drncdexContractTable("GeneralNum") = 1
                    drncdexContractTable("GeneralDen") = 1
                    ncdexContractTable.Rows.Add(drncdexContractTable)
                End If
                filecontent = contractStreamreader.ReadLine

            End While
            contractStreamreader.Close()

            ncdexContractTable.AcceptChanges()
            boolncdexContract = True
            WriteLog("ncdex Contract File Uploaded")
        Catch ex As Exception
            MsgBox("ncdexcontractmaster " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Reads MCXScrips.bcp with TextFieldParser, which splits on commas and handles quoted fields.
    ''' No header line is skipped. Rows with fewer than 85 fields are passed over, because columns
    ''' up to index 84 are read.
    ''' </summary>
    Public Function mcxcontractmaster()
        Try

            Dim iID As Integer = 0
            Dim filecontent As String
            Dim contractStreamreader As System.IO.StreamReader
            Dim arr_contract() As String

            CreatemcxContracttable()
            If boolcontract_size = True Then
                If compare_the_file_size("MCXScrips.bcp") = False Then
                    Exit Try
                End If
            End If

            If System.IO.File.Exists(sAppPath & "MCXScrips.bcp") = True Then
                WriteLog("Uploading the MCXScrips.bcp File dated " & Format(System.IO.File.GetLastWriteTime(sAppPath & "MCXScrips.bcp"), "dd-MM-yyyy hh:mm:ss tt"))
                ' The Using block disposes the parser on every path out, so no explicit Close is
                ' needed, unlike the StreamReader loaders.
                Using parser As New Microsoft.VisualBasic.FileIO.TextFieldParser(sAppPath & "MCXScrips.bcp")
                    parser.SetDelimiters(",")
                    Dim currentRow As String()
                    Dim procdate As String
                    Do While (Not parser.EndOfData)
                        currentRow = parser.ReadFields()
                        If UBound(currentRow) >= 84 Then
                            Dim drMcxContractTable As DataRow
                            drMcxContractTable = mcxContractTable.NewRow()
                            drMcxContractTable("Token") = currentRow(5)
                            drMcxContractTable("InstrumentName") = currentRow(53)
                            drMcxContractTable("Symbol") = currentRow(6)
                            ' Field 54 is converted from text to a number implicitly, the constant
                            ' offset is subtracted, and getBOEDate turns the result into a date.
                            ' The formatted upper-case string is what the Month and Year lines
                            ' below parse back into a date.
                            procdate = UCase(Format(getBOEDate(currentRow(54) - 19800), "dd-MMM-yyyy"))
                            drMcxContractTable("ExpiryDate") = procdate
                            drMcxContractTable("Month") = UCase(MonthName(Month(procdate), True))
                            ' Year returns a number, so Mid of its text from position 3 keeps the
                            ' last two digits. For example, 2024 gives "24", because asking for
                            ' four characters from position 3 yields only the two that remain.
                            drMcxContractTable("Year") = Mid(Year(procdate), 3, 4)
                            ' Futures are recognised by InstrumentName starting with "FUT". Their
                            ' strike is stored as -1, and every other instrument keeps field 55.
                            If Mid(currentRow(53), 1, 3) = "FUT" Then
                                drMcxContractTable("StrikePrice") = -1
                            Else
                                drMcxContractTable("StrikePrice") = currentRow(55)
                            End If
                            drMcxContractTable("OptionType") = currentRow(56)
                            drMcxContractTable("LotSize") = currentRow(20)
                            drMcxContractTable("PriceNum") = currentRow(80)
                            drMcxContractTable("PriceDen") = currentRow(82)
                            drMcxContractTable("GeneralNum") = currentRow(83)
                            drMcxContractTable("GeneralDen") = currentRow(84)
                            If Mid(currentRow(53), 1, 3) = "FUT" Then
                                ' For futures, the symbol is built as Symbol, then the two-digit
                                ' year, then GetMonth of the expiry month, then "FUT". For
                                ' example, the parts "ABC", "24", GetMonth(1) and "FUT" are joined
                                ' in that order.
                                drMcxContractTable("TradingSymbol") = currentRow(6) & Mid(Year(procdate), 3, 2) & GetMonth(Month(procdate)) & Mid(currentRow(53), 1, 3)
                            Else
                                ' For options, the strike from field 55 is divided by 100 before
                                ' it is appended, so 250000 becomes 2500 in the symbol. The
                                ' StrikePrice column keeps the undivided value.
                                drMcxContractTable("TradingSymbol") = currentRow(6) & Mid(Year(procdate), 3, 2) & GetMonth(Month(procdate)) & currentRow(55) / 100 & currentRow(56)
                            End If
                            mcxContractTable.Rows.Add(drMcxContractTable)
                        End If

                    Loop
                End Using
            Else
                MsgBox("MCXScrips.bcp File does not exists")
                Exit Try
            End If
            ' The Else branch exits before this point. AcceptChanges and the flag are therefore
            ' reached only after the parser has read the whole file.
            mcxContractTable.AcceptChanges()
            boolmcxContract = True
            WriteLog("MCX Scrips File Uploaded")
        Catch ex As Exception
            MsgBox("mcxcontractmaster : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same column layout as the MCX loader, but has no field-count check. Any row shorter
    ''' than 85 fields throws, and the Catch ends the load with the rows added so far still in the
    ''' table.
    ''' </summary>
    Public Function mcxsxcontractmaster()
        Try

            Dim iID As Integer = 0
            Dim filecontent As String
            Dim contractStreamreader As System.IO.StreamReader
            Dim arr_contract() As String

            CreatemcxsxContracttable()
            If boolcontract_size = True Then
                If compare_the_file_size("MCXSXScrips.bcp") = False Then
                    Exit Try
                End If
            End If
            If System.IO.File.Exists(sAppPath & "MCXSXScrips.bcp") = True Then
                WriteLog("Uploading the MCXSXScrips.bcp File dated " & Format(System.IO.File.GetLastWriteTime(sAppPath & "MCXSXScrips.bcp"), "dd-MM-yyyy hh:mm:ss tt"))

                Using parser As New Microsoft.VisualBasic.FileIO.TextFieldParser(sAppPath & "MCXSXScrips.bcp")
                    parser.SetDelimiters(",")
                    Dim currentRow As String()
                    Dim procdate As String
                    Do While (Not parser.EndOfData)
                        currentRow = parser.ReadFields()

                        Dim drMcxsxContractTable As DataRow
                        drMcxsxContractTable = mcxsxContractTable.NewRow()
                        drMcxsxContractTable("Token") = currentRow(5)
                        drMcxsxContractTable("InstrumentName") = currentRow(53)
                        drMcxsxContractTable("Symbol") = currentRow(6)

                        procdate = UCase(Format(getBOEDate(currentRow(54) - 19800), "dd-MMM-yyyy"))
                        drMcxsxContractTable("ExpiryDate") = procdate

                        drMcxsxContractTable("Month") = UCase(MonthName(Month(procdate), True))
                        drMcxsxContractTable("Year") = Mid(Year(procdate), 3, 4)

                        If Mid(currentRow(53), 1, 3) = "FUT" Then
                            drMcxsxContractTable("StrikePrice") = -1
                        Else
                            drMcxsxContractTable("StrikePrice") = currentRow(55)
                        End If
                        drMcxsxContractTable("OptionType") = currentRow(56)
                        drMcxsxContractTable("LotSize") = currentRow(20)
                        drMcxsxContractTable("PriceNum") = currentRow(80)
                        drMcxsxContractTable("PriceDen") = currentRow(82)
                        drMcxsxContractTable("GeneralNum") = currentRow(83)
                        drMcxsxContractTable("GeneralDen") = currentRow(84)
                        ' The symbol has no futures branch and no division by 100. Field 55 and
                        ' field 56 are appended as raw text for every row, even when StrikePrice
                        ' was set to -1.
                        drMcxsxContractTable("TradingSymbol") = currentRow(6) & Mid(Year(procdate), 3, 2) & GetMonth(Month(procdate)) & currentRow(55) & currentRow(56)

                        mcxsxContractTable.Rows.Add(drMcxsxContractTable)

                    Loop
                End Using
            Else
                MsgBox("MCXSXScrips.bcp File does not exists")
                Exit Try
            End If
            mcxsxContractTable.AcceptChanges()
            boolmcxsxContract = True
            WriteLog("MCX-SX Scrips File Uploaded")
        Catch ex As Exception
            MsgBox("mcxsxcontractmaster :" & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Uses the same column layout and the same lack of a row-length check as the MCX-SX loader.
    ''' Any short row ends the load through the Catch.
    ''' </summary>
    Public Function NSELcontractmaster()
        Try
            Dim iID As Integer = 0
            Dim filecontent As String
            Dim contractStreamreader As System.IO.StreamReader
            Dim arr_contract() As String

            CreateNSELContracttable()
            If boolcontract_size = True Then
                If compare_the_file_size("NSELContracts.bcp") = False Then
                    Exit Try
                End If
            End If

            If System.IO.File.Exists(sAppPath & "NSELContracts.bcp") = True Then
                WriteLog("Uploading the NSELContracts.bcp File dated " & Format(System.IO.File.GetLastWriteTime(sAppPath & "NSELContracts.bcp"), "dd-MM-yyyy hh:mm:ss tt"))

                Using parser As New Microsoft.VisualBasic.FileIO.TextFieldParser(sAppPath & "NSELContracts.bcp")
                    parser.SetDelimiters(",")
                    Dim currentRow As String()
                    Dim procdate As String
                    Do While (Not parser.EndOfData)
                        currentRow = parser.ReadFields()

                        Dim drNSELContractTable As DataRow
                        drNSELContractTable = NSELContractTable.NewRow()
                        drNSELContractTable("Token") = currentRow(5)
                        drNSELContractTable("InstrumentName") = currentRow(53)
                        drNSELContractTable("Symbol") = currentRow(6)

                        procdate = UCase(Format(getBOEDate(currentRow(54) - 19800), "dd-MMM-yyyy"))
                        drNSELContractTable("ExpiryDate") = procdate

                        drNSELContractTable("Month") = UCase(MonthName(Month(procdate), True))
                        drNSELContractTable("Year") = Mid(Year(procdate), 3, 4)

                        If Mid(currentRow(53), 1, 3) = "FUT" Then
                            drNSELContractTable("StrikePrice") = -1
                        Else
                            drNSELContractTable("StrikePrice") = currentRow(55)
                        End If
                        drNSELContractTable("OptionType") = currentRow(56)
                        drNSELContractTable("LotSize") = currentRow(20)
                        drNSELContractTable("PriceNum") = currentRow(80)
                        drNSELContractTable("PriceDen") = currentRow(82)
                        drNSELContractTable("GeneralNum") = currentRow(83)
                        drNSELContractTable("GeneralDen") = currentRow(84)
                        ' Every symbol ends with the first three characters of InstrumentName,
                        ' whatever the instrument type. Options rows therefore carry no strike or
                        ' option type in their TradingSymbol.
                        drNSELContractTable("TradingSymbol") = currentRow(6) & Mid(Year(procdate), 3, 2) & GetMonth(Month(procdate)) & Mid(currentRow(53), 1, 3)

                        NSELContractTable.Rows.Add(drNSELContractTable)

                    Loop
                End Using
            Else
                MsgBox("NSELContracts.bcp File does not exists")
                Exit Try
            End If
            NSELContractTable.AcceptChanges()
            boolNSELContract = True
            WriteLog("NSEL Scrips File Uploaded")
        Catch ex As Exception
            MsgBox("NSELcontractmaster : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Loads ACEContractMaster.csv, which is comma-separated, into ACEContractTable keyed by
    ''' UniqueIdentifier. It skips one header line and keeps lines with at least 52 fields, because
    ''' Multiplier comes from index 51.
    ''' </summary>
    Public Function ACEcontractmaster()
        Try

            Dim iID As Integer = 0
            Dim filecontent As String
            Dim contractStreamreader As System.IO.StreamReader
            Dim arr_contract() As String
            Dim filename As String

            CreateACEContracttable()
            If boolcontract_size = True Then
                If compare_the_file_size("ACEContractMaster.csv") = False Then
                    Exit Try
                End If
            End If
            ' The size check above uses its own literal name. The variable set here feeds only the
            ' existence check, the log lines and the open call.
            filename = "ACEContractMaster.csv"
            If System.IO.File.Exists(sAppPath & filename) = True Then
                WriteLog("Uploading the " & filename & " File dated " & Format(System.IO.File.GetLastWriteTime(sAppPath & filename), "dd-MM-yyyy hh:mm:ss tt"))
                WritetoFullLog("Uploading the " & filename & " File dated " & Format(System.IO.File.GetLastWriteTime(sAppPath & filename), "dd-MM-yyyy hh:mm:ss tt"))
                contractStreamreader = System.IO.File.OpenText(sAppPath & filename)
            Else
                MsgBox(filename & " doesn't exists", MsgBoxStyle.OkOnly, "Nest_File_Uploader")
                Exit Try
            End If
            filecontent = contractStreamreader.ReadLine

            filecontent = contractStreamreader.ReadLine
            While Not filecontent Is Nothing

                arr_contract = Split(filecontent, ",")
                ' Any line short of 52 fields is skipped quietly. Values are stored untrimmed, so
                ' padding in the CSV carries into the table.
                If UBound(arr_contract) >= 51 Then
                    Dim drACEContractTable As DataRow
                    drACEContractTable = ACEContractTable.NewRow()
                    drACEContractTable("UniqueIdentifier") = arr_contract(3)
                    drACEContractTable("TradingLot") = arr_contract(10)
                    drACEContractTable("TradingUnit") = arr_contract(11)
                    drACEContractTable("SecurityTypeName") = arr_contract(2)
                    drACEContractTable("Multiplier") = arr_contract(51)
                    ACEContractTable.Rows.Add(drACEContractTable)
                End If
                filecontent = contractStreamreader.ReadLine
            End While
            contractStreamreader.Close()

            ACEContractTable.AcceptChanges()
            boolACEContract = True
            WriteLog("ACE Contract File Uploaded")
            WritetoFullLog("ACE Contract File Uploaded")
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Loads icex.csv into ICEXContractTable. Unlike the other contract loaders, it never consults
    ''' boolcontract_size or compare_the_file_size. It skips one header line and writes to both logs
    ''' on completion.
    ''' </summary>
    Public Function ICEXcontractmaster()
        Try

            Dim iID As Integer = 0
            Dim filecontent As String
            Dim contractStreamreader As System.IO.StreamReader
            Dim arr_contract() As String

            CreateICEXContracttable()
            If System.IO.File.Exists(sAppPath & "icex.csv") = True Then
                WriteLog("Uploading the icex.csv File dated " & Format(System.IO.File.GetLastWriteTime(sAppPath & "icex.csv"), "dd-MM-yyyy hh:mm:ss tt"))

                contractStreamreader = System.IO.File.OpenText(sAppPath & "icex.csv")
            Else
                MsgBox("icex.csv File does not exists")
                Exit Try
            End If
            filecontent = contractStreamreader.ReadLine

            filecontent = contractStreamreader.ReadLine
            While Not filecontent Is Nothing

                arr_contract = Split(filecontent, ",")

                ' Only fields up to index 13 are read, but lines with fewer than 50 fields are
                ' still dropped. This keeps out truncated records that would otherwise pass.
                If UBound(arr_contract) >= 49 Then
                    Dim drICEXContractTable As DataRow
                    drICEXContractTable = ICEXContractTable.NewRow()
                    drICEXContractTable("UniqueIdentifier") = arr_contract(1)
                    drICEXContractTable("Symbol") = arr_contract(2)
                    drICEXContractTable("TradingLot") = arr_contract(12)
                    drICEXContractTable("TradingUnit") = arr_contract(13)
                    drICEXContractTable("ContractMultiplier") = arr_contract(10)

                    ICEXContractTable.Rows.Add(drICEXContractTable)
                End If
                filecontent = contractStreamreader.ReadLine

            End While
            contractStreamreader.Close()

            ICEXContractTable.AcceptChanges()
            boolICEXContract = True
            WriteLog("ICEX Contract File Uploaded")
            WritetoFullLog("ICEX Contract File Uploaded")
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function
#End Region

End Module
