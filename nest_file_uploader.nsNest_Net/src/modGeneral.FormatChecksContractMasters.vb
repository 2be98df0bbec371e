' Validates single fields (expiry dates, email addresses, PAN numbers, user IDs, passwords) and
' loads five contract master files from sAppPath into module-level DataTables. Each loader first
' calls its own Create... routine for the target table. It then opens the file, splits each line
' on a fixed delimiter, filters the lines and copies fixed column positions into a new DataRow.
' After the loop it calls AcceptChanges, sets its module-level Boolean flag and writes a log
' entry. Validation failures from CheckExpiryDate go to theFileUploadForm.lstValidationError and
' increment the shared counter iErrorRow.
Imports Microsoft.VisualBasic
Imports Microsoft.Office.Interop
Imports System.IO
Imports System.Data
Imports System.Reflection
Imports System.Math
Imports System.Data.SqlClient
Imports System.Text
Imports nest_file_uploader.NestUploaderOmne.NestFileUploader.OmneNestFileUploader
Imports ENCDECLib
Imports OmneStreamEngine
Imports Expander
Imports System.Text.RegularExpressions
Partial Module modGeneral



    ''' <summary>
    ''' Checks that StrField looks like dd-MMM-yyyy, reporting at most one message per call. It
    ''' splits on "-", widens a two-character year, then tests part count, part lengths and the
    ''' month name in that order.
    ''' </summary>
    Public Function CheckExpiryDate(ByVal StrField As String, ByVal iLen As Integer, ByVal StrFieldName As String, ByVal irow As Integer)

        Dim arr As Object

        arr = Split(StrField, "-")
        ' A field with fewer than three parts is reported here; the check below skips it.
        If UBound(arr) < 2 Then
            theFileUploadForm.lstValidationError.Items.Add("Date format has to be dd-MMM-yyyy for " & StrFieldName & " in Row" & irow)
            iErrorRow = iErrorRow + 1
        ElseIf Len(arr(2)) <> 4 Then
            ' Only a two-character year is widened, by prefixing "20". A year of three or five
            ' characters is left alone and then fails the length test below.
            If Len(arr(2)) = 2 Then
                arr(2) = "20" & arr(2)
            End If
        End If


        ' This empty branch keeps a field with fewer than three parts, already reported above,
        ' from being reported a second time.
        If UBound(arr) < 2 Then
        ElseIf UBound(arr) <> 2 Then
            theFileUploadForm.lstValidationError.Items.Add("Date format has to be dd-MMM-yyyy for " & StrFieldName & " in Row" & irow)
            iErrorRow = iErrorRow + 1
        ElseIf Len(arr(0)) <> 2 Or Len(arr(1)) <> 3 Or Len(arr(2)) <> 4 Then
            theFileUploadForm.lstValidationError.Items.Add("Date format has to be dd-MMM-yyyy for " & StrFieldName & " in Row" & irow)
            iErrorRow = iErrorRow + 1
        ElseIf arr(1) <> "JAN" And arr(1) <> "FEB" And arr(1) <> "MAR" And arr(1) <> "APR" And arr(1) <> "MAY" And arr(1) <> "JUN" And arr(1) <> "JUL" And arr(1) <> "AUG" And arr(1) <> "SEP" And arr(1) <> "OCT" And arr(1) <> "NOV" And arr(1) <> "DEC" Then
            theFileUploadForm.lstValidationError.Items.Add("Month format has to be MMM for " & StrFieldName & " in Row" & irow)
            iErrorRow = iErrorRow + 1
        End If


    End Function

    Public Function EmailAddrChk(ByVal emailAddr As String) As Boolean
        If System.Text.RegularExpressions.Regex.IsMatch(emailAddr, "^(?("")("".+?""@)|(([0-9a-zA-Z]((\.(?!\.))|[-!#\$%&'\*\+/=\?\^`\{\}\|~\w])*)(?<=[0-9a-zA-Z])@))(?(\[)(\[(\d{1,3}\.){3}\d{1,3}\])|(([0-9a-zA-Z][-\w]*[0-9a-zA-Z]\.)+[a-zA-Z]{2,9}))$") Then
            Return True
        ElseIf System.Text.RegularExpressions.Regex.IsMatch(emailAddr, "^(?("")("".+?""@)|(([0-9a-zA-Z]((\.(?!\.))|[-!#\$%&'\*\+/=\?\^`\{\}\|~\w])*)(?<=[0-9a-zA-Z])(_)@))(?(\[)(\[(\d{1,3}\.){3}\d{1,3}\])|(([0-9a-zA-Z][-\w]*[0-9a-zA-Z]\.)+[a-zA-Z]{2,9}))$") Then
            Return True
        Else

            Return False
        End If
    End Function

    ''' <summary>
    ''' The literal "PAN_EXEMPT" is accepted before the pattern is tried.
    ''' </summary>
    Public Function PAN_validation(ByVal panno As String) As Boolean

        If panno = "PAN_EXEMPT" Then
            PAN_validation = True
            Exit Function
        End If


        ' Five uppercase letters, four digits, one uppercase letter. For example "ABCDE1234F"
        ' matches, while "abcde1234f" or an 11-character value does not.
        Dim panno_regexp As String = "^[A-Z]{5}\d{4}[A-Z]{1}$"
        Dim mMatch As Match
        mMatch = Regex.Match(panno, panno_regexp)
        If mMatch.Success = True Then
            PAN_validation = True
            Exit Function
        End If
        PAN_validation = False
        Exit Function
    End Function

    ''' <summary>
    ''' Accepts letters, digits, underscore, dot, "@" and hyphen. The quantifier is "*", so an empty
    ''' string also returns True.
    ''' </summary>
    Public Function User_validation(ByVal userid As String) As Boolean
        Dim User_regexp As String
        Dim mMatch As Match
        User_regexp = "^[a-zA-Z0-9_.@\-]*$"
        mMatch = Regex.Match(userid, User_regexp)
        If mMatch.Success = True Then
            User_validation = True
            Exit Function
        End If
        User_validation = False
        Exit Function
    End Function

    ''' <summary>
    ''' Only the length of str_pwd is checked: 6 to 12 characters inclusive. Len of Nothing is 0, so
    ''' a null password returns False.
    ''' </summary>
    Public Function pwd_validation(ByVal str_pwd As String, Optional ByVal str_userId As String = "") As Boolean
        pwd_validation = True
        If pwd_validation = True Then
            If Len(str_pwd) >= 6 And Len(str_pwd) <= 12 Then
                pwd_validation = True
            Else
                pwd_validation = False
                Exit Function
            End If
        End If
    End Function


    ''' <summary>
    ''' Maps 1–12 to uppercase three-letter month names, and any other value to an empty string.
    ''' BFOcontractmaster2 uses it to turn a numeric month into the MMM form.
    ''' </summary>
    Public Function GetMonth(ByVal intMon As Integer) As String
        If intMon = 1 Then
            GetMonth = "JAN"
        ElseIf intMon = 2 Then
            GetMonth = "FEB"
        ElseIf intMon = 3 Then
            GetMonth = "MAR"
        ElseIf intMon = 4 Then
            GetMonth = "APR"
        ElseIf intMon = 5 Then
            GetMonth = "MAY"
        ElseIf intMon = 6 Then
            GetMonth = "JUN"
        ElseIf intMon = 7 Then
            GetMonth = "JUL"
        ElseIf intMon = 8 Then
            GetMonth = "AUG"
        ElseIf intMon = 9 Then
            GetMonth = "SEP"
        ElseIf intMon = 10 Then
            GetMonth = "OCT"
        ElseIf intMon = 11 Then
            GetMonth = "NOV"
        ElseIf intMon = 12 Then
            GetMonth = "DEC"
        Else
            GetMonth = ""
        End If
    End Function

    'uploading NSE
    Public Function contractmaster()
        ' Any runtime error jumps to L0 and shows its message. This includes a line with
        ' fewer than 69 fields. boolContract then stays unset, and AcceptChanges is skipped for
        ' rows already added.
        On Error GoTo L0
        Dim sr As StreamReader
        Dim strLine As String
        Dim hdrArr() As String


        ' Runs before the size and existence checks, so it executes even when the load returns
        ' early.
        Call CreateContracttable()

        'compare the file size
        If boolcontract_size = True Then
            ' When boolcontract_size is set, a False result ends the load before the file is
            ' opened, leaving boolContract unchanged.
            If compare_the_file_size("contract.txt") = False Then
                Exit Function
            End If
        End If

        'Read the contents from contract txt
        If System.IO.File.Exists(sAppPath & "contract.txt") Then
            WriteLog("Uploading the contract.txt File dated " & Format(System.IO.File.GetLastWriteTime(sAppPath & "contract.txt"), "dd-MM-yyyy hh:mm:ss tt"), "")
            sr = File.OpenText(sAppPath & "contract.txt")
        Else
            MsgBox("contract.txt File does not exists")
            Exit Function
        End If

        ' The first read discards the header line; the second fetches the first data line. A
        ' header-only file skips the loop but still sets boolContract.
        strLine = sr.ReadLine
        strLine = sr.ReadLine

        Do While Not strLine Is Nothing
            hdrArr = Split(strLine, "|")

            ' Only lines whose column 68 is "N" become rows; all others are ignored.
            If hdrArr(68) = "N" Then
                Dim contractentry As DataRow
                contractentry = ContractTable.NewRow

                contractentry("Token") = hdrArr(0)
                contractentry("InstrumentName") = hdrArr(2)
                contractentry("Symbol") = hdrArr(3)
                Dim str1Date As String
                ' Column 6 is converted to a number by "+", offset by 315513000, turned into a
                ' date by getBOEDate and formatted as uppercase dd-MMM-yyyy.
                str1Date = UCase(Format(getBOEDate(hdrArr(6) + 315513000), "dd-MMM-yyyy"))

                contractentry("ExpiryDate") = str1Date
                Dim strMonth() As String
                strMonth = Split(str1Date, "-")
                ' Builds MMM-yy from the month part and characters 3–4 of the four-digit year, so
                ' a year ending in 30 gives "JAN-30" for January.
                contractentry("ExpiryMonthYear") = strMonth(1) & "-" & Mid(strMonth(2), 3, 2)
                contractentry("StrikePrice") = hdrArr(7)
                contractentry("OptionType") = hdrArr(8)
                contractentry("TradingSymbol") = hdrArr(53)
                contractentry("LotSize") = hdrArr(31)
                contractentry("MaturityDate") = hdrArr(28)
                ContractTable.Rows.Add(contractentry)

            End If
            strLine = sr.ReadLine
        Loop

        ContractTable.AcceptChanges()
        boolContract = True
        WriteLog("Contract File Uploaded", "")
        If Not theFileUploadForm Is Nothing Then theFileUploadForm.lstProcessingMsgs.Items.Add("Contract File Uploaded")
L0:
        If Err.Number <> 0 Then MsgBox(Err.Description)
        If Not sr Is Nothing Then sr.Close()
        Exit Function
    End Function


    'uploading MCXFO
    Public Function contractmaster_MCXFO()

        ' Declared outside Try so the Finally block can dispose it after an exception or an early
        ' Exit Function.
        Dim sr As StreamReader = Nothing
        Try
            Dim strLine As String
            Dim hdrArr() As String
            CreateContracttableMCXFO()


            'compare the file size
            If boolcontract_size = True Then
                If compare_the_file_size("MCX-SX-EDS_Scrips.bcp") = False Then
                    Exit Function
                End If
            End If

            'Read the contents from MCX-SX-EDS_Scrips.bcp file
            If System.IO.File.Exists(sAppPath & "MCX-SX-EDS_Scrips.bcp") Then
                WriteLog("Uploading the MCX-SX-EDS_Scrips.bcp File dated " & Format(System.IO.File.GetLastWriteTime(sAppPath & "MCX-SX-EDS_Scrips.bcp"), "dd-MM-yyyy hh:mm:ss tt"), "")
                sr = File.OpenText(sAppPath & "MCX-SX-EDS_Scrips.bcp")
            Else
                MsgBox("MCX-SX-EDS_Scrips.bcp File does not exists")
                Exit Function
            End If

            ' No header line is skipped here; the first line of the file is processed as data.
            strLine = sr.ReadLine
            Dim optval As Integer
            Do While Not strLine Is Nothing

                ' Fields are comma-separated, and column 38 holds the "N" filter flag.
                hdrArr = Split(strLine, ",")

                If hdrArr(38) = "N" Then
                    Dim contractentry As DataRow
                    contractentry = ContractTableMCXFO.NewRow

                    contractentry("Token") = Trim(hdrArr(5))  'token
                    contractentry("InstrumentName") = Trim(hdrArr(53)) 'Instrument Name
                    contractentry("Symbol") = Trim(hdrArr(6)) 'symbol
                    Dim str1Date As String
                    ' Column 19 less 19800 is passed to getBOEDate, then formatted like the other
                    ' loaders' expiry dates.
                    str1Date = UCase(Format(getBOEDate(Val(hdrArr(19) - 19800)), "dd-MMM-yyyy"))    'expiry date
                    contractentry("ExpiryDate") = str1Date  'expiry date
                    Dim strMonth() As String
                    strMonth = Split(str1Date, "-")
                    contractentry("ExpiryMonthYear") = strMonth(1) & "-" & Mid(strMonth(2), 3, 2) 'Expiry Month Year
                    contractentry("StrikePrice") = Trim(hdrArr(55)) 'Strike Price i.e 34200.00
                    contractentry("OptionType") = Trim(hdrArr(56))  'OptionType CE/PE

                    ' The first three characters of the untrimmed instrument name decide the
                    ' symbol layout. Futures get symbol & yy & MMM & "FUT", e.g. "ABC", "30",
                    ' "JAN", "FUT" gives "ABC30JANFUT".
                    If Mid(hdrArr(53), 1, 3) = "FUT" Then
                        contractentry("TradingSymbol") = Trim(hdrArr(6)) & Mid(strMonth(2), 3, 2) & strMonth(1) & Mid(hdrArr(53), 1, 3)
                    Else
                        ' CInt parses the strike, and integer division by 100 drops any remainder,
                        ' so "1250.00" becomes 12. A zero or negative strike is used unchanged.
                        optval = CInt(hdrArr(55))
                        If optval > 0 Then
                            optval = CInt(optval \ 100)    'convertingit to normal value if it is >0 i.e 35200.00 to 352
                        End If
                        contractentry("TradingSymbol") = Trim(hdrArr(6)) & Mid(strMonth(2), 3, 2) & strMonth(1) & Trim(CStr(optval)) & Trim(hdrArr(56))
                    End If

                    contractentry("LotSize") = hdrArr(20)  'LotSize
                    ' The four scaling columns are copied without trimming, unlike most other
                    ' fields in this row.
                    contractentry("PriceNum") = hdrArr(80)
                    contractentry("PriceDen") = hdrArr(82)
                    contractentry("GeneralNum") = hdrArr(83)
                    contractentry("GeneralDen") = hdrArr(84)

                    ContractTableMCXFO.Rows.Add(contractentry)
                End If
                strLine = sr.ReadLine
            Loop

            ContractTableMCXFO.AcceptChanges()
            boolContractMCXFO = True
            WriteLog("MCXFO Contract File Uploaded", "")

        Catch ex As Exception
            ' A bad line aborts the whole load. Rows added before it stay in the table without
            ' AcceptChanges, and boolContractMCXFO is not set.
            MsgBox(ex.Message)
        Finally
            If Not sr Is Nothing Then sr.Dispose()
        End Try

    End Function


    'uploading BFO Contract 
    Public Function BFOcontractmaster2()
        Dim sr As StreamReader = Nothing
        Try
            Dim strLine As String
            Dim hdrArr() As String


            ' Unlike the first two loaders, this one has no file-size comparison.
            Call CreateBFOContracttable()

            'Read the contents from BFO txt
            If System.IO.File.Exists(sAppPath & "SERIES.MAS") Then
                WriteLog("Uploading the SERIES.MAS File dated " & Format(System.IO.File.GetLastWriteTime(sAppPath & "SERIES.MAS"), "dd-MM-yyyy hh:mm:ss tt"), "")
                sr = File.OpenText(sAppPath & "SERIES.MAS")
            Else
                MsgBox("SERIES.MAS File does not exists")
                Exit Function
            End If

            ' The first read discards the header line; the second fetches the first data line.
            strLine = sr.ReadLine
            strLine = sr.ReadLine

            Do While Not strLine Is Nothing
                hdrArr = Split(strLine, "|")

                ' Lines with fewer than 22 fields are skipped silently rather than raising an
                ' index error.
                If UBound(hdrArr) < 21 Then

                Else
                    Dim contractentry As DataRow
                    contractentry = BFOContractTable.NewRow

                    contractentry("Token") = hdrArr(6)
                    contractentry("InstrumentName") = Trim(hdrArr(1))
                    contractentry("Symbol") = Trim(hdrArr(3))

                    Dim strexpiry() As String
                    ' Column 18 is treated as dd/mm/yyyy. Day and year come from splitting the
                    ' trimmed field, and the month comes from characters 4–5 of the untrimmed
                    ' field through GetMonth. So "dd/03/yyyy" gives "dd-MAR-yyyy", and a month
                    ' outside 1–12 leaves an empty month part.
                    strexpiry = Split(Trim(hdrArr(18)), "/")
                    Dim str1Date As String
                    str1Date = strexpiry(0) & "-" & GetMonth(Mid(hdrArr(18), 4, 2)) & "-" & strexpiry(2)

                    contractentry("ExpiryDate") = str1Date


                    contractentry("StrikePrice") = hdrArr(14)
                    ' When both option columns are blank the row is marked "XX"; otherwise the two
                    ' trimmed columns are joined.
                    If Trim(hdrArr(12)) & Trim(hdrArr(13)) = "" Then
                        contractentry("OptionType") = "XX"
                    Else
                        contractentry("OptionType") = Trim(hdrArr(12)) & Trim(hdrArr(13))
                    End If
                    ' No ExpiryMonthYear or LotSize is written for this table.
                    contractentry("TradingSymbol") = Trim(hdrArr(21))


                    BFOContractTable.Rows.Add(contractentry)
                End If
                strLine = sr.ReadLine
            Loop

            BFOContractTable.AcceptChanges()
            boolBFOContract = True
            WriteLog("BFO Contract File Uploaded", "")

        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            If Not sr Is Nothing Then sr.Close()
        End Try

    End Function


    'uploading BCX_CO_Contract.csv
    Public Function BCX_CO_ContractMaster()
        Dim sr As StreamReader = Nothing
        Try
            Dim strLine As String
            Dim hdrArr() As String


            Call CreateBCX_CO_Contracttable()

            'Read the contents from BCX_CO_Contract txt
            If System.IO.File.Exists(sAppPath & "BCX_CO_Contract.csv") Then
                WriteLog("Uploading the BCX_CO_Contract.csv File dated " & Format(System.IO.File.GetLastWriteTime(sAppPath & "BCX_CO_Contract.csv"), "dd-MM-yyyy hh:mm:ss tt"), "")
                sr = File.OpenText(sAppPath & "BCX_CO_Contract.csv")
            Else
                MsgBox("BCX_CO_Contract.csv File does not exists")
                Exit Function
            End If

            ' The first read discards the header line; the second fetches the first data line.
            strLine = sr.ReadLine
            strLine = sr.ReadLine

            'Token,Instrument Name,Symbol,Expiry Date,StrikePrice,Option Type,Lot Size,Price Num,Price Den,General Num,
            'General Den,Precision
            Do While Not strLine Is Nothing
                hdrArr = Split(strLine, ",")

                ' A row is kept only when column 44 is "N" and the untrimmed column 0 is exactly
                ' six characters long.
                If hdrArr(44) = "N" Then
                    If Len(hdrArr(0)) = 6 Then
                        Dim contractentry As DataRow
                        contractentry = BCX_CO_ContractTable.NewRow

                        contractentry("Token") = hdrArr(2)
                        contractentry("InstrumentName") = Trim(hdrArr(0))
                        contractentry("Symbol") = Trim(hdrArr(4))

                        ' Futures get a strike of -1 and option type "XX", the same markers
                        ' NSE_CO_ContractMaster uses. Other instruments take columns 8 and 7.
                        If Mid(hdrArr(0), 1, 3) = "FUT" Then
                            contractentry("StrikePrice") = -1
                            contractentry("OptionType") = "XX"
                        Else
                            contractentry("StrikePrice") = hdrArr(8)
                            contractentry("OptionType") = hdrArr(7)
                        End If

                        'Expiry date conversion to DD-MMM-YYYY
                        hdrArr(9) = Replace(hdrArr(9), " ", "-")

                        Dim arr() As String
                        Dim stryear As String
                        ' A date with fewer than three parts raises an index error, which the
                        ' Catch turns into a message, ending the whole load.
                        arr = Split(Trim(hdrArr(9)), "-")

                        If Len(arr(2)) <> 4 Then
                            If Len(arr(2)) = 2 Then
                                ' The century comes from the first two digits of the current year.
                                ' Only this two-digit branch uppercases the result; a four-digit
                                ' year keeps its original month casing.
                                stryear = Mid(Year(Now), 1, 2)
                                arr(2) = stryear & arr(2)
                                hdrArr(9) = UCase(arr(0) & "-" & UCase(arr(1)) & "-" & arr(2))
                            End If
                        End If

                        contractentry("ExpiryDate") = Trim(hdrArr(9))
                        contractentry("LotSize") = Trim(hdrArr(18))
                        contractentry("PriceNum") = Trim(hdrArr(45))
                        contractentry("PriceDen") = Trim(hdrArr(46))
                        contractentry("GeneralNum") = Trim(hdrArr(47))
                        contractentry("GeneralDen") = Trim(hdrArr(48))
                        contractentry("Precision") = Trim(hdrArr(52))

                        BCX_CO_ContractTable.Rows.Add(contractentry)
                    End If
                End If
                strLine = sr.ReadLine
            Loop

            BCX_CO_ContractTable.AcceptChanges()
            boolBCXCOContract = True
            WriteLog("BCX_CO_Contract File Uploaded", "")


        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            If Not sr Is Nothing Then sr.Close()
        End Try

    End Function


    'uploading co_contract.txt
    Public Function NSE_CO_ContractMaster()
        Dim sr As StreamReader = Nothing
        Try
            Dim strLine As String
            Dim hdrArr() As String
            Dim str1Date As String


            Call CreateNSE_CO_Contracttable()

            'Read the contents from NSE_CO_Contract txt
            If System.IO.File.Exists(sAppPath & "co_contract.txt") Then
                WriteLog("Uploading the co_contract.txt File dated " & Format(System.IO.File.GetLastWriteTime(sAppPath & "co_contract.txt"), "dd-MM-yyyy hh:mm:ss tt"), "")
                sr = File.OpenText(sAppPath & "co_contract.txt")
            Else
                MsgBox("co_contract.txt File does not exists")
                Exit Function
            End If

            ' The first read discards the header line; the second fetches the first data line.
            strLine = sr.ReadLine
            strLine = sr.ReadLine

            Do While Not strLine Is Nothing
                hdrArr = Split(strLine, "|")

                ' Besides the column 68 "N" flag, only instruments whose name starts with "FUT" or
                ' "OPT" are loaded.
                If hdrArr(68) = "N" Then
                    If Mid(hdrArr(2), 1, 3) = "FUT" Or Mid(hdrArr(2), 1, 3) = "OPT" Then
                        Dim contractentry As DataRow
                        contractentry = NSE_CO_ContractTable.NewRow

                        contractentry("Token") = hdrArr(0)
                        contractentry("InstrumentName") = Trim(hdrArr(2))
                        contractentry("Symbol") = Trim(hdrArr(3))

                        If Mid(hdrArr(2), 1, 3) = "FUT" Then
                            contractentry("StrikePrice") = -1
                            contractentry("OptionType") = "XX"
                        Else
                            contractentry("StrikePrice") = hdrArr(7)
                            contractentry("OptionType") = hdrArr(8)
                        End If

                        ' A blank expiry column leaves ExpiryDate unassigned instead of passing an
                        ' empty string to the numeric conversion.
                        If hdrArr(6) <> "" Then
                            'Expiry Date DD-MMM-YYYY 
                            str1Date = UCase(Format(getBOEDate(hdrArr(6) + 315513000), "dd-MMM-yyyy"))

                            contractentry("ExpiryDate") = str1Date
                        End If


                        ' Multiplier, Precision and LotSize come from columns 51, 9 and 31, all
                        ' trimmed.
                        contractentry("Multiplier") = Trim(hdrArr(51))
                        contractentry("Precision") = Trim(hdrArr(9))
                        contractentry("LotSize") = Trim(hdrArr(31))

                        NSE_CO_ContractTable.Rows.Add(contractentry)
                    End If
                End If
                strLine = sr.ReadLine
            Loop

            ' Called only after every line is read, so the table's pending changes are committed
            ' in one step before boolNSECOContract is set.
            NSE_CO_ContractTable.AcceptChanges()
            boolNSECOContract = True
            WriteLog("NSE_CO_Contract File Uploaded", "")

        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            If Not sr Is Nothing Then sr.Close()
        End Try

    End Function

End Module
