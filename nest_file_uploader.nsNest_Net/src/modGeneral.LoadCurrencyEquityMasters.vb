' Loads exchange contract and security master files from the folder held in sApppath into
' module-level DataTables, with one loader function per file. Each loader calls its Create...table
' routine for the target table. It then reads its file line by line, splits each line on commas or
' pipes, and copies chosen fields by position into a new row. Some loaders first return early when
' boolcontract_size is True and compare_the_file_size returns False. After the last line the
' loader accepts the table's changes and sets a matching boolean flag True, so an early exit or
' error leaves that flag unset. Errors end a load either with a message box (Try/Catch loaders) or
' silently (On Error GoTo CL loaders).
Imports System.Math
Imports System.IO
Imports System.Data
Imports System.Data.OleDb
Imports Microsoft.Office.Interop

Partial Module modGeneral
    ''' <summary>
    ''' Reads BINX_CO.csv from its very first line, skipping no header, and keeps comma-separated
    ''' rows whose field 44 is "N". Fields map as 2 Token, 0 InstrumentName, 4 Symbol, 9 ExpiryDate
    ''' as given, 18 LotSize, 46 to 49 the price and general numerator/denominator pairs, and 52
    ''' Precision. A line with fewer fields than an index read here raises an exception, ending the
    ''' whole load in the Catch with boolBINXContract unset.
    ''' </summary>
    Function BINXcontractmaster()
        Dim objStreamReader As StreamReader
        Dim strFileLine As String
        Dim intRowCount As Integer
        Try
            intRowCount = 0
            Call CreateBINXContracttable()
            ' The path is sApppath joined directly to the file name, so sApppath must already end
            ' with a path separator.
            If File.Exists(sApppath & "BINX_CO.csv") Then
                ' The logged file time uses a 12-hour clock with an AM/PM designator.
                Call WriteLog("Uploading the BINX_CO.csv File dated " & Format(File.GetLastWriteTime(sApppath & "BINX_CO.csv"), "dd-MM-yyyy hh:mm:ss tt"), "")
                objStreamReader = File.OpenText(sApppath & "BINX_CO.csv")
            Else
                MsgBox("BINX_CO.csv File does not exists")
                Exit Function
            End If
            strFileLine = objStreamReader.ReadLine
            Do While strFileLine IsNot Nothing
                Dim sExpiry As String
                ' Split replaces this array, so its declared size does not decide which indexes
                ' exist; the field count of the line does.
                Dim sDate(40) As String
                sDate = Split(strFileLine, ",")
                Dim drContract As DataRow = BINXContractTable.NewRow
                If sDate(44) = "N" Then
                    drContract.Item("Token") = sDate(2)
                    drContract.Item("InstrumentName") = sDate(0)
                    drContract.Item("Symbol") = sDate(4)
                    sExpiry = sDate(9)
                    drContract.Item("ExpiryDate") = sExpiry
                    ' The first three characters of the instrument name pick strike and option
                    ' type: FUT or CPF gives strike -1 and option type XX, OPT or CPO copies
                    ' fields 8 and 7, and any other prefix leaves both columns unassigned.
                    If Mid(sDate(0), 1, 3) = "FUT" Or Mid(sDate(0), 1, 3) = "CPF" Then
                        drContract.Item("StrikePrice") = -1
                        drContract.Item("OptionType") = "XX"
                    ElseIf Mid(sDate(0), 1, 3) = "OPT" Or Mid(sDate(0), 1, 3) = "CPO" Then
                        drContract.Item("StrikePrice") = sDate(8)
                        drContract.Item("OptionType") = sDate(7)
                    End If
                    drContract.Item("LotSize") = sDate(18)
                    drContract.Item("PriceNum") = sDate(46)
                    drContract.Item("PriceDen") = sDate(47)
                    drContract.Item("GeneralNum") = sDate(48)
                    drContract.Item("GeneralDen") = sDate(49)
                    drContract.Item("Precision") = sDate(52)
                    BINXContractTable.Rows.Add(drContract)
                End If
                strFileLine = objStreamReader.ReadLine
            Loop
            objStreamReader.Close()
            ' AcceptChanges marks the added rows as unchanged, so the loaded table starts with no
            ' pending changes.
            BINXContractTable.AcceptChanges()
            ' The flag is reached only after the whole file has been read without an exception.
            boolBINXContract = True
            Call WriteLog("BINX_CO Contract File Uploaded", "")
            Call WritetoFullLog("BINX_CO Contract File Uploaded")
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Loads pipe-separated security_slb.txt into SLBMContractTable, skipping its first line and
    ''' keeping rows whose field 44 is "N". Each kept row takes Token, Symbol and Series from fields
    ''' 0 to 2 and ISIN from field 46.
    ''' </summary>
    Function SLBMcontractmaster()
        Dim objStreamReader As StreamReader
        Dim strFileLine As String
        Dim intRowCount As Integer
        Try
            intRowCount = 0
            Call CreateSLBMContracttable()
            ' When size checking is on and compare_the_file_size returns False for this file, the
            ' function returns before opening it and boolSLBMContract stays unset.
            If boolcontract_size = True Then
                If compare_the_file_size("security_slb.txt") = False Then
                    Exit Function
                End If
            End If
            If File.Exists(sApppath & "security_slb.txt") Then
                Call WriteLog("Uploading the security_slb.txt File dated " & Format(File.GetLastWriteTime(sApppath & "security_slb.txt"), "dd-MM-yyyy hh:mm:ss tt"), "")
                Call WritetoFullLog("Uploading the security_slb.txt File dated " & Format(File.GetLastWriteTime(sApppath & "security_slb.txt"), "dd-MM-yyyy hh:mm:ss tt"))
                objStreamReader = File.OpenText(sApppath & "security_slb.txt")
            Else
                MsgBox("security_slb.txt File doesn't exists", , "Nest_File_Uploader")
                Exit Function
            End If
            ' The first ReadLine discards the header line; the second fetches the first data line
            ' for the loop.
            strFileLine = objStreamReader.ReadLine
            strFileLine = objStreamReader.ReadLine
            Do While strFileLine IsNot Nothing
                Dim sNormal As String
                Dim sDate(200) As String
                sDate = Split(strFileLine, "|")
                If sDate(44) = "N" Then
                    Dim sExpiry As String
                    Dim drContract As DataRow = SLBMContractTable.NewRow
                    drContract.Item("Token") = sDate(0)
                    drContract.Item("Symbol") = sDate(1)
                    drContract.Item("Series") = sDate(2)
                    ' Field 21 is converted numerically and added to 315513000, and the sum is
                    ' passed to getBOEDate. The result is formatted as two-digit day, abbreviated
                    ' month name and four-digit year, then upper-cased, so a month shown as Jan is
                    ' stored as JAN.
                    sExpiry = UCase(Format(getBOEDate(sDate(21) + 315513000), "dd-MMM-yyyy"))
                    drContract.Item("ExpiryDate") = sExpiry
                    drContract.Item("ISIN") = sDate(46)
                    SLBMContractTable.Rows.Add(drContract)
                End If
                strFileLine = objStreamReader.ReadLine
            Loop
            objStreamReader.Close()
            SLBMContractTable.AcceptChanges()
            boolSLBMContract = True
            Call WriteLog("SLBM Security File Uploaded", "")
            Call WritetoFullLog("SLBM Security File Uploaded")
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Loads pipe-separated cd_contract.txt into CDContractTable after skipping the header, keeping
    ''' rows whose field 68 is "N". Any runtime error jumps through On Error GoTo CL to the end of
    ''' the function without a message, leaving boolContractCD unset.
    ''' </summary>
    Function cdcontractmaster()
        On Error GoTo CL
        Dim objStreamReader As StreamReader
        Dim strFileLine As String
        Dim intRowCount As Integer
        intRowCount = 0
        Call CreateCDContracttable()

        If boolcontract_size = True Then
            If compare_the_file_size("cd_contract.txt") = False Then
                Exit Function
            End If
        End If

        If File.Exists(sApppath & "cd_contract.txt") Then
            Call WriteLog("Uploading the cd_contract.txt File dated " & Format(File.GetLastWriteTime(sApppath & "cd_contract.txt"), "dd-MM-yyyy hh:mm:ss tt"), "")
            objStreamReader = File.OpenText(sApppath & "cd_contract.txt")
        Else
            MsgBox("cd_contract.txt File does not exists")
            Exit Function
        End If

        strFileLine = objStreamReader.ReadLine
        strFileLine = objStreamReader.ReadLine

        Do While strFileLine IsNot Nothing
            Dim sNormal As String
            Dim sDate(200) As String
            sDate = Split(strFileLine, "|")
            If sDate(68) = "N" Then
                Dim sExpiry As String
                Dim drContract As DataRow = CDContractTable.NewRow
                drContract.Item("Token") = sDate(0)
                drContract.Item("InstrumentName") = sDate(2)
                drContract.Item("Symbol") = sDate(3)
                ' Expiry uses the same offset, getBOEDate and upper-cased dd-MMM-yyyy conversion
                ' as the SLBM loader, here on field 6.
                sExpiry = UCase(Format(getBOEDate(sDate(6) + 315513000), "dd-MMM-yyyy"))
                drContract.Item("ExpiryDate") = sExpiry
                drContract.Item("StrikePrice") = sDate(7)
                drContract.Item("OptionType") = sDate(8)
                drContract.Item("Precision") = sDate(9)
                ' Multiplier and TradingSymbol come from fields 51 and 53, so a kept line needs at
                ' least 69 fields for field 68 to exist at all.
                drContract.Item("Multiplier") = sDate(51)
                drContract.Item("TradingSymbol") = sDate(53)
                CDContractTable.Rows.Add(drContract)
            End If
            strFileLine = objStreamReader.ReadLine
        Loop
        CDContractTable.AcceptChanges()
        boolContractCD = True
        Call WriteLog("cd-Contract File Uploaded", "")
        objStreamReader.Close()
        Exit Function
CL:
    End Function

    ''' <summary>
    ''' Loads ccrsett_prce.csv into CrossCurrencyTable after skipping its header. Every non-blank
    ''' line becomes a row with no field filter, taking trimmed fields 1, 2, 4, 5 and 6 plus an
    ''' expiry built from field 3.
    ''' </summary>
    Function CrossCurrencymaster()
        Dim objStreamReader As StreamReader
        Dim strFileLine As String
        Dim intRowCount As Integer
        Dim strExpirydate, sdate(200), strYear As String
        Dim temp
        Try
            intRowCount = 0
            Call CreateCrossCurrencytable()
            If File.Exists(sApppath & "ccrsett_prce.csv") Then
                Call WriteLog("Uploading the ccrsett_prce.csv File dated " & Format(File.GetLastWriteTime(sApppath & "ccrsett_prce.csv"), "dd-MM-yyyy hh:mm:ss tt"), "")
                Call WritetoFullLog("Uploading the dt_contract.txt File dated " & Format(File.GetLastWriteTime(sApppath & "ccrsett_prce.csv"), "dd-MM-yyyy hh:mm:ss tt"))
                objStreamReader = File.OpenText(sApppath & "ccrsett_prce.csv")
            Else
                MsgBox("ccrsett_prce.csv File doesn't exists", , "NOW_File_Uploader")
                Exit Function
            End If
            strFileLine = objStreamReader.ReadLine
            strFileLine = objStreamReader.ReadLine
            Do While strFileLine IsNot Nothing
                ' A blank line reads the next line and jumps to the label just before Loop, so the
                ' loop condition is tested again without building a row.
                If strFileLine = "" Then
                    strFileLine = objStreamReader.ReadLine
                    GoTo L
                End If

                sdate = Split(strFileLine, ",")
                Dim drContract As DataRow = CrossCurrencyTable.NewRow
                drContract.Item("InstrumentName") = Trim(sdate(1))
                drContract.Item("Symbol") = Trim(sdate(2))
                ' An empty field 3 gives an empty ExpiryDate. Otherwise the value is split on
                ' hyphens and only the third part is checked: a two-digit year gets the first two
                ' digits of the current year as a prefix, and the date is rebuilt upper-cased. Any
                ' other length keeps the trimmed text as it is. For example, when the current year
                ' starts with 20, a year part 27 becomes 2027.
                If sdate(3) <> "" Then
                    strExpirydate = Trim(sdate(3))
                    ' A non-empty value with fewer than two hyphens leaves temp(2) out of range,
                    ' which ends the load in the Catch.
                    temp = Split(Trim(sdate(3)), "-")
                    If Len(temp(2)) <> 4 Then
                        If Len(temp(2)) = 2 Then
                            strYear = Mid(Year(Now), 1, 2)
                            temp(2) = strYear & temp(2)
                            strExpirydate = UCase(temp(0) & "-" & temp(1) & "-" & temp(2))
                        End If
                    End If
                Else
                    strExpirydate = ""
                End If
                drContract.Item("ExpiryDate") = strExpirydate
                drContract.Item("CrossCurrencyPrice") = Trim(sdate(4))
                drContract.Item("RBIRefferencyRate") = Trim(sdate(5))
                drContract.Item("MTMSettlementPrice") = Trim(sdate(6))
                CrossCurrencyTable.Rows.Add(drContract)
                strFileLine = objStreamReader.ReadLine
L:
            Loop
            objStreamReader.Close()
            CrossCurrencyTable.AcceptChanges()
            boolCrossCurrencyt = True
            Call WriteLog("ccrsett_prce File Uploaded", "")
            Call WritetoFullLog("ccrsett_prce File Uploaded")

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Loads comma-separated bsecd_contract.csv into bse_CDContractTable after skipping the header.
    ''' Only lines that split into exactly 69 fields (last index 68) and whose field 68 is "N" are
    ''' kept. Lines with any other field count are passed over without an error.
    ''' </summary>
    Function bsecd_contractmaster()
        Dim objStreamReader As StreamReader
        Dim strFileLine As String
        Dim intRowCount As Integer
        Try
            intRowCount = 0
            Call CreateBSECDContracttable()
            If boolcontract_size = True Then
                If compare_the_file_size("bsecd_contract.csv") = False Then
                    Exit Function
                End If
            End If
            If File.Exists(sApppath & "bsecd_contract.csv") Then
                Call WriteLog("Uploading the bsecd_contract.csv File dated " & Format(File.GetLastWriteTime(sApppath & "bsecd_contract.csv"), "dd-MM-yyyy hh:mm:ss tt"), "")
                Call WritetoFullLog("Uploading the bsecd_contract.csv File dated " & Format(File.GetLastWriteTime(sApppath & "bsecd_contract.csv"), "dd-MM-yyyy hh:mm:ss tt"))
                objStreamReader = File.OpenText(sApppath & "bsecd_contract.csv")
            Else
                MsgBox("bsecd_contract.csv File doesn't exists", , "Nest_File_Uploader")
                Exit Function
            End If
            strFileLine = objStreamReader.ReadLine
            strFileLine = objStreamReader.ReadLine

            Do While strFileLine IsNot Nothing
                Dim sDate(200) As String, sexpiry() As String
                Dim dtdate, sperpetualexpiry, stryear, strexpdate As String
                sDate = Split(strFileLine, ",")
                If UBound(sDate) = 68 Then
                    If sDate(68) = "N" Then
                        Dim drContract As DataRow = bse_CDContractTable.NewRow
                        drContract.Item("Token") = sDate(0)
                        drContract.Item("InstrumentName") = sDate(2)
                        drContract.Item("Symbol") = sDate(3)
                        sexpiry = Split(Trim(sDate(6)), "-")
                        ' A length of 2 already differs from 4, so this branch runs exactly when
                        ' the year part has two characters, and it adds the current century prefix
                        ' as the cross currency loader does. Otherwise the untrimmed field 6 is
                        ' stored unchanged.
                        If Len(sexpiry(2)) <> 4 AndAlso Len(sexpiry(2)) = 2 Then
                            stryear = Mid(Year(Now), 1, 2)
                            sexpiry(2) = stryear & sexpiry(2)
                            strexpdate = UCase(sexpiry(0) & "-" & sexpiry(1) & "-" & sexpiry(2))
                        Else
                            strexpdate = sDate(6)
                        End If
                        ' For futures the strike and option type fields are overwritten in the
                        ' split array before being copied, which yields -1 and XX as in the BINX
                        ' loader.
                        If Mid(Trim(sDate(2)), 1, 3) = "FUT" Then
                            sDate(7) = "-1"
                            sDate(8) = "XX"
                        End If
                        drContract.Item("ExpiryDate") = strexpdate
                        drContract.Item("StrikePrice") = sDate(7)
                        drContract.Item("OptionType") = sDate(8)
                        drContract.Item("Precision") = sDate(9)
                        drContract.Item("Multiplier") = sDate(51)
                        drContract.Item("TradingSymbol") = sDate(53)
                        bse_CDContractTable.Rows.Add(drContract)
                    End If
                End If
                strFileLine = objStreamReader.ReadLine
            Loop
            objStreamReader.Close()
            bse_CDContractTable.AcceptChanges()
            boolContractBSECD = True
            Call WriteLog("bse_cd Contract File Uploaded", "")
            Call WritetoFullLog("bse_cd Contract File Uploaded")
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Loads ContractMaster.csv from its first line into DGCXContractTable. It keeps rows whose
    ''' field 44 is "N" and whose field 9, stored as ExpiryDate, is not blank after trimming. Token
    ''' comes from field 15 and UniqueIdentifier from field 2.
    ''' </summary>
    Function DGCXcontractmaster()
        Dim objStreamReader As StreamReader
        Dim strFileLine As String
        Dim intRowCount As Integer
        Dim sdate(40) As String
        Dim sExpiry, strFile As String
        Try
            intRowCount = 0
            Call CreateDGCXContracttable()
            If boolcontract_size = True Then
                If compare_the_file_size("ContractMaster.csv") = False Then
                    Exit Function
                End If
            End If
            If File.Exists(sApppath & "ContractMaster.csv") Then
                Call WriteLog("Uploading the DGCX ContractMaster.csv File dated " & Format(File.GetLastWriteTime(sApppath & "ContractMaster.csv"), "dd-MM-yyyy hh:mm:ss tt"), "")
                objStreamReader = File.OpenText(sApppath & "ContractMaster.csv")
            Else
                MsgBox("DGCX ContractMaster.csv File does not exists")
                Exit Function
            End If
            strFileLine = objStreamReader.ReadLine
            Do While strFileLine IsNot Nothing
                sdate = Split(strFileLine, ",")
                If sdate(44) = "N" And Trim(sdate(9)) <> "" Then
                    Dim drContract As DataRow = DGCXContractTable.NewRow
                    drContract.Item("UniqueIdentifier") = sdate(2)
                    drContract.Item("Token") = sdate(15)
                    drContract.Item("RecordType") = sdate(0)
                    drContract.Item("ContractCode") = sdate(4)
                    drContract.Item("OptionType") = sdate(7)
                    ' Val reads the leading numeric part of the text and yields 0 for a
                    ' non-numeric strike instead of raising.
                    drContract.Item("StrikePrice") = Val(sdate(8))
                    drContract.Item("ExpiryDate") = sdate(9)
                    drContract.Item("LotSize") = sdate(12)
                    Dim tmp1 As Double
                    Dim tmp2 As String
                    Dim leng As Integer
                    ' Precision is the number of characters after the decimal point once field 19
                    ' is parsed by Val and turned back to text, so trailing zeros are dropped. For
                    ' example, 0.25 gives 4 - 2 = 2, 0.50 becomes 0.5 and gives 1, and 5 has no
                    ' point and gives 0.
                    tmp1 = Val(sdate(19))
                    tmp2 = CStr(tmp1)
                    If InStr(tmp2, ".") = 0 Then
                        leng = 0
                    Else
                        leng = tmp2.Length - InStr(tmp2, ".")
                    End If
                    drContract.Item("Precision") = leng
                    DGCXContractTable.Rows.Add(drContract)
                End If
                strFileLine = objStreamReader.ReadLine
            Loop
            objStreamReader.Close()
            DGCXContractTable.AcceptChanges()
            boolContractDGCX = True
            Call WriteLog("DGCX ContractMaster.csv File Uploaded", "")
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Loads EQUITY_L.csv into EquityTable after skipping its header, taking every line with no
    ''' filter: field 0 as Symbol, 2 as Series and 6 as ISIN. A runtime error, including a line with
    ''' fewer than seven fields, jumps silently to CL and leaves boolEquity unset.
    ''' </summary>
    Function EquityMaster()
        On Error GoTo CL
        Dim objStreamReader As StreamReader
        Dim strFileLine As String
        Dim intRowCount As Integer
        intRowCount = 0
        Call CreateEquitytable()
        If File.Exists(sApppath & "EQUITY_L.csv") Then
            Call WriteLog("Uploading the EQUITY_L.csv File dated " & Format(File.GetLastWriteTime(sApppath & "EQUITY_L.csv"), "dd-MM-yyyy hh:mm:ss tt"), "")
            objStreamReader = File.OpenText(sApppath & "EQUITY_L.csv")
        Else
            MsgBox("EQUITY_L.csv File does not exists")
            Exit Function
        End If

        strFileLine = objStreamReader.ReadLine
        strFileLine = objStreamReader.ReadLine

        Do While strFileLine IsNot Nothing
            Dim sequity(200) As String
            sequity = Split(strFileLine, ",")
            Dim drContract As DataRow = EquityTable.NewRow
            drContract.Item("Symbol") = sequity(0)
            drContract.Item("Series") = sequity(2)
            drContract.Item("ISIN") = sequity(6)
            EquityTable.Rows.Add(drContract)
            strFileLine = objStreamReader.ReadLine
        Loop
        objStreamReader.Close()
        EquityTable.AcceptChanges()
        boolEquity = True
        Call WriteLog("EQUITY_L.csv File Uploaded", "")
        Exit Function
CL:
    End Function
    ''' <summary>
    ''' Reads the same EQUITY_L.csv into EquityTable after calling CreateEquitytable, with the same
    ''' header skip and column mapping as EquityMaster. It writes no log entries and sets
    ''' boolSecurity rather than boolEquity when it finishes.
    ''' </summary>
    Function Collateral_Haircut()
        On Error GoTo CL
        Dim objStreamReader As StreamReader
        Dim strFileLine As String
        Dim intRowCount As Integer
        intRowCount = 0
        Call CreateEquitytable()
        If File.Exists(sApppath & "EQUITY_L.csv") Then
            objStreamReader = File.OpenText(sApppath & "EQUITY_L.csv")
        Else
            MsgBox("EQUITY_L.csv File does not exists")
            Exit Function
        End If

        strFileLine = objStreamReader.ReadLine
        strFileLine = objStreamReader.ReadLine

        Do While strFileLine IsNot Nothing
            Dim sequity(200) As String
            sequity = Split(strFileLine, ",")
            Dim drContract As DataRow = EquityTable.NewRow
            drContract.Item("Symbol") = sequity(0)
            drContract.Item("Series") = sequity(2)
            drContract.Item("ISIN") = sequity(6)
            EquityTable.Rows.Add(drContract)
            strFileLine = objStreamReader.ReadLine
        Loop
        EquityTable.AcceptChanges()
        ' As in the other loaders, the flag is set only after the whole file has been read without
        ' a runtime error.
        boolSecurity = True
        Exit Function
CL:
    End Function

End Module
