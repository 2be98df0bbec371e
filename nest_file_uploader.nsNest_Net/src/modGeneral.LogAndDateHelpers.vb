' Helpers shared across the uploader: appending lines to date-stamped log and report files,
' checking and reformatting day/month/year strings, converting between a count of seconds and a
' DateTime, appending lines or messages to CSV and .mnm files, counting a file's lines, testing
' e-mail addresses, and setting the upload form's progress bar. The three log writers build their
' folder from the LOG_ERRORS_PATH setting or sAppPath. Each call opens the file, appends one line
' and closes it, so a new file starts whenever the date changes. Many helpers catch their own
' errors and show them in a message box, so callers get a default result rather than an exception.
' Others, such as insToCSV and insToMNM, let exceptions reach the caller. Option Strict Off lets
' the date checks compare string parts directly with numbers.
Option Strict Off
Option Explicit On
Imports CommManager.nsCommManager
Imports System.Text.RegularExpressions
Imports Excel = Microsoft.Office.Interop.Excel
Imports Expander
Imports System.Data.Odbc

Imports System.Configuration
Imports com.prideren.omne
Imports com.prideren.omne.om
Partial Module modGeneral

    
    ''' <summary>
    ''' Declared as a Function with no return type or Return statement, so it yields Nothing;
    ''' callers use it only for the write.
    ''' </summary>
    Public Function writeto_log(ByVal log_msg As String)
        '-------------------------------------------------------------------------------------------------------------
        'IT WRITES LOG MESSAGES. IT FIRST CHECKS WHETHER THERE ALREADY EXISTS A log DIRECTORY
        'IF NOT, IT ATTEMPTS TO CREATE IT. IT THEN CREATES A TEXT FILE UNDER THE log DIRECTORY
        'WITH FILE_NAME DENOTING CURRENT DATE.
        '--------------------------------------------------------------------------------------------------------------
        Try
            Dim fnro As Integer
            Dim sLogPath As String
            Dim sLog_File_Name As String
            ' A missing key reads as Nothing, which VB compares equal to "", so it also falls back
            ' to sAppPath; that path is joined straight to "Log", so it must already end with a
            ' backslash, which the other branch adds itself.
            If ConfigurationSettings.AppSettings("LOG_ERRORS_PATH") = "" Then
                sLogPath = sAppPath
            Else
                sLogPath = ConfigurationSettings.AppSettings("LOG_ERRORS_PATH") + "\"
            End If
            If Not System.IO.Directory.Exists(sLogPath & "Log") Then
                System.IO.Directory.CreateDirectory(sLogPath & "Log")
            End If

            ' The name is the day and month as formatted by twoDigit plus the last two year digits
            ' taken by Mid$ from the four-digit year (2024 gives "24"), so each calendar day gets
            ' its own file and later calls that day append to it.
            sLog_File_Name = sLogPath & "Log\" & "nest_file_uploader_" & twoDigit(Microsoft.VisualBasic.DateAndTime.Day(Now)) & "-" & twoDigit(Microsoft.VisualBasic.DateAndTime.Month(Now)) & "-" & Mid$(Microsoft.VisualBasic.DateAndTime.Year(Now), 3) & "_LOG.txt"
            fnro = FreeFile()
            ' Append mode creates the file on the first write of the day; the number from FreeFile
            ' is released by FileClose, so no handle stays open between messages.
            FileOpen(fnro, sLog_File_Name, OpenMode.Append)
            PrintLine(fnro, log_msg)
            FileClose(fnro)
        Catch ex As Exception
            ' Failures go to a message box rather than upward, so a log problem does not stop the
            ' caller.
            MsgBox(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same steps and same file as writeto_log; only the failure message differs, prefixed with
    ''' this function's name.
    ''' </summary>
    Public Function write_to_log_file(ByVal log_msg As String)
        '-------------------------------------------------------------------------------------------------------------
        'IT WRITES LOG MESSAGES. IT FIRST CHECKS WHETHER THERE ALREADY EXISTS A log DIRECTORY
        'IF NOT, IT ATTEMPTS TO CREATE IT. IT THEN CREATES A TEXT FILE UNDER THE log DIRECTORY
        'WITH FILE_NAME DENOTING CURRENT DATE.
        '--------------------------------------------------------------------------------------------------------------
        Try
            Dim fnro As Integer
            Dim sLogPath As String
            Dim sLog_File_Name As String
            If ConfigurationSettings.AppSettings("LOG_ERRORS_PATH") = "" Then
                sLogPath = sAppPath
            Else
                sLogPath = ConfigurationSettings.AppSettings("LOG_ERRORS_PATH") + "\"
            End If
            If Not System.IO.Directory.Exists(sLogPath & "Log") Then
                System.IO.Directory.CreateDirectory(sLogPath & "Log")
            End If

            sLog_File_Name = sLogPath & "Log\" & "nest_file_uploader_" & twoDigit(Microsoft.VisualBasic.DateAndTime.Day(Now)) & "-" & twoDigit(Microsoft.VisualBasic.DateAndTime.Month(Now)) & "-" & Mid$(Microsoft.VisualBasic.DateAndTime.Year(Now), 3) & "_LOG.txt"
            fnro = FreeFile()
            FileOpen(fnro, sLog_File_Name, OpenMode.Append)
            PrintLine(fnro, log_msg)
            FileClose(fnro)
        Catch ex As Exception
            MsgBox("write_to_log_file " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Uses the same folder rules as the log writers but a separate daily file ending in .csv, so
    ''' each line passed in is written as given, one row per call.
    ''' </summary>
    Public Function write_userreports(ByVal strtext As String)
        '-------------------------------------------------------------------------------------------------------------
        'IT WRITES USER REPORT LINES. IT FIRST CHECKS WHETHER THERE ALREADY EXISTS A log DIRECTORY
        'IF NOT, IT ATTEMPTS TO CREATE IT. IT THEN CREATES A CSV FILE UNDER THE log DIRECTORY
        'WITH FILE_NAME DENOTING CURRENT DATE.
        '--------------------------------------------------------------------------------------------------------------
        Try
            Dim fnro As Integer
            Dim sLogPath As String
            Dim sLog_File_Name As String
            If ConfigurationSettings.AppSettings("LOG_ERRORS_PATH") = "" Then
                sLogPath = sAppPath
            Else
                sLogPath = ConfigurationSettings.AppSettings("LOG_ERRORS_PATH") + "\"
            End If
            If Not System.IO.Directory.Exists(sLogPath & "Log") Then
                System.IO.Directory.CreateDirectory(sLogPath & "Log")
            End If

            sLog_File_Name = sLogPath & "Log\" & "uploader_users_role_" & twoDigit(Microsoft.VisualBasic.DateAndTime.Day(Now)) & "-" & twoDigit(Microsoft.VisualBasic.DateAndTime.Month(Now)) & "-" & Mid$(Microsoft.VisualBasic.DateAndTime.Year(Now), 3) & ".csv"
            fnro = FreeFile()
            FileOpen(fnro, sLog_File_Name, OpenMode.Append)
            PrintLine(fnro, strtext)
            FileClose(fnro)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Function
    Public Function ddmmyyyy(ByVal sdate As String) As Boolean
        Dim datechecker() As String
        Try
            ddmmyyyy = False
            ' Under Option Strict Off each part is turned into a number when compared below, so a
            ' part such as "ab" throws, is caught at the bottom and gives False after a message
            ' box.
            datechecker = Split(sdate, "/")
            ' Exactly three parts are required: "5/6/2024" has upper bound 2 and continues, while
            ' "5/6" or "5/6/20/24" returns False.
            If UBound(datechecker) <> 2 Then
                ddmmyyyy = False
                Exit Function
            End If

            ' Only ranges are tested, with no calendar check, so "31/02/2024" returns True; the
            ' year is checked only for having four characters.
            If datechecker(0) >= 1 And datechecker(0) <= 31 Then
                If datechecker(1) >= 1 And datechecker(1) <= 12 Then
                    If Len(datechecker(2)) = 4 Then
                        Try
                            If Len(datechecker(0)) = 1 Then
                                datechecker(0) = "0" & datechecker(0)
                            End If

                            If Len(datechecker(1)) = 1 Then
                                datechecker(1) = "0" & datechecker(1)
                            End If

                            ddmmyyyy = True
                        Catch ex As Exception
                            ddmmyyyy = False
                        End Try
                    End If
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

    Public Function yyyymmdd(ByVal sdate As String) As Boolean
        Dim datechecker() As String
        Try
            yyyymmdd = False
            ' Same checks as ddmmyyyy but split on "-" with parts in year-month-day order, e.g.
            ' "2024-06-15" gives True and "2024-13-01" gives False.
            datechecker = Split(sdate, "-")
            If UBound(datechecker) <> 2 Then
                yyyymmdd = False
                Exit Function
            End If

            If datechecker(2) >= 1 And datechecker(2) <= 31 Then
                If datechecker(1) >= 1 And datechecker(1) <= 12 Then
                    If Len(datechecker(0)) = 4 Then
                        Try
                            If Len(datechecker(1)) = 1 Then
                                datechecker(1) = "0" & datechecker(0)
                            End If

                            If Len(datechecker(2)) = 1 Then
                                datechecker(2) = "0" & datechecker(1)
                            End If

                            yyyymmdd = True
                        Catch ex As Exception
                            yyyymmdd = False
                        End Try
                    End If
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns the text "True" or "False", not a Boolean, so callers must compare strings.
    ''' </summary>
    Public Function convert_to_mmddyyyy_validate(ByVal date_ddmmyyyy As String)
        convert_to_mmddyyyy_validate = "False"
        Dim datechecker() As String
        Dim tempdatecheck As Date
        datechecker = Split(date_ddmmyyyy, "/")
        If UBound(datechecker) = 2 Then
            ' These range checks sit outside the Try, so a non-numeric day or month throws to the
            ' caller instead of giving "False".
            If datechecker(0) >= 1 And datechecker(0) <= 31 Then
                If datechecker(1) >= 1 And datechecker(1) <= 12 Then
                    If Len(datechecker(2)) = 4 Then
                        Try
                            If Len(datechecker(0)) = 1 Then
                                datechecker(0) = "0" & datechecker(0)
                            End If

                            If Len(datechecker(1)) = 1 Then
                                datechecker(1) = "0" & datechecker(1)
                            End If
                            ' Building the Date is the real calendar check: "31/02/2024" passes
                            ' the range tests but throws here and yields "False".
                            tempdatecheck = New Date(datechecker(2), datechecker(1), datechecker(0))
                            convert_to_mmddyyyy_validate = "True"
                        Catch ex As Exception
                            convert_to_mmddyyyy_validate = "False"
                        End Try
                    End If
                End If
            End If
        Else
            convert_to_mmddyyyy_validate = "False"
        End If

    End Function
    ''' <summary>
    ''' Same checks as convert_to_mmddyyyy_validate, but on success returns the date rewritten month
    ''' first; otherwise "False".
    ''' </summary>
    Public Function convert_to_mmddyyyy(ByVal date_ddmmyyyy As String)
        convert_to_mmddyyyy = "False"
        Dim datechecker() As String
        Dim tempdatecheck As Date
        datechecker = Split(date_ddmmyyyy, "/")
        If UBound(datechecker) = 2 Then
            If datechecker(0) >= 1 And datechecker(0) <= 31 Then
                If datechecker(1) >= 1 And datechecker(1) <= 12 Then
                    If Len(datechecker(2)) = 4 Then
                        Try
                            If Len(datechecker(0)) = 1 Then
                                datechecker(0) = "0" & datechecker(0)
                            End If

                            If Len(datechecker(1)) = 1 Then
                                datechecker(1) = "0" & datechecker(1)
                            End If
                            tempdatecheck = New Date(datechecker(2), datechecker(1), datechecker(0))
                            ' Trace: "5/6/2024" splits into "5", "6" and "2024", padding gives
                            ' "05" and "06", and the result is "06/05/2024".
                            convert_to_mmddyyyy = datechecker(1) & "/" & datechecker(0) & "/" & datechecker(2)
                        Catch ex As Exception
                            convert_to_mmddyyyy = "False"
                        End Try
                    End If
                End If
            End If
        Else
            convert_to_mmddyyyy = "False"
        End If

    End Function
    Public Function date_expiry_validate(ByVal sdate As String) As Boolean
        Dim datechecker() As String
        Dim tempdate As Date
        Try
            ' Expects day/month/year; fewer than three parts or an impossible date throws, shows a
            ' message and leaves the result at its default False.
            datechecker = Split(sdate, "/")
            tempdate = New Date(datechecker(2), datechecker(1), datechecker(0))
            date_expiry_validate = True
            ' The new Date has no time part; a negative whole-day difference from now marks the
            ' date as past and returns False.
            If DateDiff(DateInterval.Day, Now, tempdate) < 0 Then
                date_expiry_validate = False
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function
    Public Function Comparedate(ByVal sdate1 As String, ByVal sdate2 As String) As String
        Dim dtFromDateToCompare As Date
        Dim dtToDateToCompare As Date
        Try
            ' The invariant culture keeps "/" as the date separator in the format.
            dtFromDateToCompare = Date.ParseExact(sdate1.ToString(), "dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)
            dtToDateToCompare = Date.ParseExact(sdate2.ToString(), "dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)
            ' Date.Compare gives -1, 0 or 1, returned as text because the function is typed
            ' String: "01/02/2024" against "15/01/2024" yields "1". Day and month must have two
            ' digits, so "1/2/2024" fails to parse, shows a message and returns Nothing.
            Comparedate = Date.Compare(dtFromDateToCompare, dtToDateToCompare)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

    Public Sub insToCSV(ByVal sFileName As String, ByVal sBuffer As String)

        ' ".csv" is appended to the name given, and nothing is caught, so a locked or unreachable
        ' file throws to the caller.
        Dim nReturn As Integer = FreeFile()
        FileOpen(nReturn, sFileName & ".csv", OpenMode.Append)
        PrintLine(nReturn, sBuffer)
        FileClose(nReturn)

    End Sub

    Public Sub insToMNM(ByVal sFileName As String, ByVal sBuffer As OMMessage)
        Try

            ' The file gets a ".mnm" extension and is opened for append, so each call adds to
            ' existing content; the name without extension and the writer are both handed to
            ' OMFileStream, which writes the message through that writer.
            Dim nReturn As New IO.FileStream(sFileName & ".mnm", IO.FileMode.Append, IO.FileAccess.Write)
            Dim sw As IO.StreamWriter
            sw = New IO.StreamWriter(nReturn)
            Dim nRet As OMFileStream = New OMFileStream(sFileName, sw)
            nRet.OMputMessage(sBuffer)
            ' The writer is closed before the stream so its buffered text reaches the file first.
            sw.Close()
            nReturn.Close()
            sw = Nothing
            nReturn = Nothing
        Catch ex As Exception
            ' Errors are rethrown, so unlike the log writers this helper leaves reporting to the
            ' caller.
            Throw ex
        End Try

    End Sub

    Public Function getBOEDate(ByVal sSeconds As String) As Date

        ' Val reads leading digits and gives 0 for non-numeric text, so bad input maps to the base
        ' instant plus the offset.
        Dim nSecs As Integer = Val(sSeconds)
        Dim d1 As DateTime = New DateTime(1970, 1, 1, 0, 0, 0)

        Dim ts5_30 As New TimeSpan(5, 30, 0)
        ' Seconds are added to midnight 1 January 1970, then a fixed 5 h 30 min: "3600" gives
        ' 1970-01-01 06:30.
        Dim d2 As DateTime = d1.AddSeconds((nSecs)) + ts5_30

        Return d2

    End Function

    ''' <summary>
    ''' Inverse of getBOEDate: removes the same 5 h 30 min, then counts seconds since the 1970 base.
    ''' </summary>
    Public Function getDateBOE(ByVal dDate As DateTime) As Integer

        Dim dtBase As DateTime = New DateTime(1970, 1, 1, 0, 0, 0)
        Dim ts5_30 As New TimeSpan(5, 30, 0)

        Dim dtDiff As DateTime = dDate.Subtract(ts5_30)
        Dim dtDiff1 As TimeSpan = dDate.Subtract(ts5_30).Subtract(dtBase)
        ' TotalSeconds is a Double: 1970-01-01 06:30 gives 3600. A result beyond the Integer range
        ' raises OverflowException on this conversion.
        Dim nDiff As Integer = dtDiff1.TotalSeconds
        Return nDiff

    End Function

    Public Function NV3_Decrypt(ByVal sEncPwd As String) As String

        Dim encry As New ENCDECLib.EncryptDecryptClass
        Dim sPwd As String
        ' The result is whatever Decrypt leaves in sPwd, so the second argument serves as the
        ' output.
        encry.Decrypt(sEncPwd, sPwd)
        Return sPwd

    End Function
    ''' <summary>
    ''' Counts lines, not bytes: "a", "b" and "c" on three lines give 3, a trailing line break adds
    ''' no extra line, and an empty file gives 0.
    ''' </summary>
    Public Function getsizeoffile(ByVal strfilename As String) As Double

        Try
            Dim objstreamreader As IO.StreamReader
            objstreamreader = New IO.StreamReader(strfilename)
            Dim strLine As String
            Dim sizeoffile As Double
            ' Peek returns -1 at end of file, which ends the loop before ReadLine runs out.
            While objstreamreader.Peek() <> -1
                strLine = objstreamreader.ReadLine()
                sizeoffile = sizeoffile + 1
            End While
            objstreamreader.Close()
            getsizeoffile = sizeoffile
        Catch ex As Exception
            ' On failure the full exception text is shown and the result stays 0.
            MsgBox(ex.ToString)
        End Try
    End Function

    Public Function EmailAddressCheck(ByVal emailAddress As String) As Boolean

        Dim pattern As String = "^[a-zA-Z0-9][\w\.-]*[a-zA-Z0-9]@[a-zA-Z0-9][\w\.-]*[a-zA-Z0-9]\.[a-zA-Z][a-zA-Z\.]*[a-zA-Z]$"
        Dim emailAddressMatch As Match = Regex.Match(emailAddress, pattern)
        If emailAddressMatch.Success Then
            EmailAddressCheck = True
        Else
            EmailAddressCheck = False
        End If

    End Function

    ''' <summary>
    ''' Returns Nothing; ilong is taken as the count done out of the total sizeoffile.
    ''' </summary>
    Public Function Progress_Bar(ByVal sizeoffile As Double, ByVal ilong As Long)
        Try

            ' The value is the percentage done, rounded on conversion: 25 of 200 gives 12.5, which
            ' VB rounds to even, giving 12. A zero total gives a non-finite result that cannot
            ' convert, and a value outside the bar's range is refused; both end in a message box.
            theFileUploadForm.ProgressBar1.Value = (ilong * 100) / sizeoffile

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

End Module
