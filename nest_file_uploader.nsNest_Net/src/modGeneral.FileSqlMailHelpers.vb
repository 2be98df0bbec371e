' Collects the module's shared helpers for a file uploader: a reversible character-shift cipher
' used to decode the SQL password kept in the app settings, SQL select and update wrappers that
' build their connection from those settings, writers that dump the first table of a DataSet as
' delimited text, string helpers for delimiter-separated records, and daily log writers. doSelect
' and doUpdate both call doDecrypt, so the SQL_PASSWORD setting must hold text produced by
' doEncrypt with the same S_ENC_DEC_KEY. The DataSet writers go through insToDSV and chReplace,
' editCol builds on getColCount and getCol, and doMail reads the daily log file named by the same
' day-month-year pattern that WritetoFullLog writes.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.IO

Partial Module modGeneral
    'functions to be used to encrypt and decrypt data sent to sql query
    Public Function doEncrypt(ByVal sWord As String) As String
        Dim iNo As Integer
        Dim lNo As Integer
        Dim iAsc As Integer
        Dim iKey As Integer
        Dim sKey As String
        Dim iReminder As Integer
        Dim lTot As Integer

        ''Generate Encryption Key
        sKey = S_ENC_DEC_KEY
        ' The key string is reduced to one number: its character codes are summed and Int(total *
        ' 0.1 / 6) is kept. For example a total of 1200 gives Int(20) = 20, so sKey becomes "20";
        ' doDecrypt must derive the same number or the text will not come back.
        lNo = Len(sKey)
        lTot = 0
        For iNo = 1 To lNo
            iAsc = Asc(Mid(sKey, iNo, 1))
            lTot = lTot + iAsc
        Next iNo
        lTot = Int(lTot * 0.1 / 6)
        sKey = CStr(lTot)

        ' iReminder counts positions in a cycle of six: the first character gets 1, then 2, 3, 4,
        ' 5, 0, and the seventh character starts over at 1. The output has exactly one character
        ' per input character; an empty input leaves the function result as Nothing.
        iReminder = 0
        lNo = Len(sWord)
        For iNo = 1 To lNo
            iAsc = Asc(Mid(sWord, iNo, 1))
            iReminder = iReminder + 1
            If iReminder = 6 Then
                iReminder = 0
            End If
            iKey = 0

            ' Each cycle position shifts the code up or down by the key less a fixed amount, and
            ' the position itself is then added. With key 20, "A" (65) at position 1 becomes 65 +
            ' 15 + 1 = 81, which is "Q".
            If iReminder = 0 Then iKey = iAsc - (CDbl(sKey) - 2)
            If iReminder = 1 Then iKey = iAsc + (CDbl(sKey) - 5)
            If iReminder = 2 Then iKey = iAsc - (CDbl(sKey) - 4)
            If iReminder = 3 Then iKey = iAsc + (CDbl(sKey) - 2)
            If iReminder = 4 Then iKey = iAsc - (CDbl(sKey) - 3)
            If iReminder = 5 Then iKey = iAsc + (CDbl(sKey) - 5)


            iKey = iKey + iReminder

            doEncrypt = doEncrypt & Chr(iKey)
        Next iNo

    End Function

    ''' <summary>
    ''' Undoes doEncrypt by deriving the same key from S_ENC_DEC_KEY and, at each position of the
    ''' same six-step cycle, applying the opposite shift and then subtracting the position.
    ''' Continuing the example with key 20, "Q" (81) at position 1 gives 81 - 15 - 1 = 65, which is
    ''' "A" again. The two methods must keep their six offsets and their cycle in step, or the
    ''' SQL_PASSWORD setting will no longer decode.
    ''' </summary>
    Public Function doDecrypt(ByVal sWord As String) As String
        Dim iNo As Integer
        Dim lNo As Integer
        Dim iAsc As Integer
        Dim iKey As Integer
        Dim sKey As String
        Dim iReminder As Integer
        Dim lTot As Integer

        ''Generate Encryption Key
        sKey = S_ENC_DEC_KEY
        lNo = Len(sKey)
        lTot = 0

        For iNo = 1 To lNo
            iAsc = Asc(Mid(sKey, iNo, 1))
            lTot = lTot + iAsc
        Next iNo
        lTot = Int(lTot * 0.1 / 6)
        sKey = CStr(lTot)

        iReminder = 0
        lNo = Len(sWord)
        For iNo = 1 To lNo
            iAsc = Asc(Mid(sWord, iNo, 1))
            iReminder = iReminder + 1
            If iReminder = 6 Then
                iReminder = 0
            End If
            iKey = 0

            If iReminder = 0 Then iKey = iAsc + (CDbl(sKey) - 2)
            If iReminder = 1 Then iKey = iAsc - (CDbl(sKey) - 5)
            If iReminder = 2 Then iKey = iAsc + (CDbl(sKey) - 4)
            If iReminder = 3 Then iKey = iAsc - (CDbl(sKey) - 2)
            If iReminder = 4 Then iKey = iAsc + (CDbl(sKey) - 3)
            If iReminder = 5 Then iKey = iAsc - (CDbl(sKey) - 5)

            iKey = iKey - iReminder
            doDecrypt = doDecrypt & Chr(iKey)
        Next iNo
    End Function


    Public Sub insToDSV(ByVal sFileName As String, ByVal sBuffer As String, ByVal iFileMode As Integer)
        'This routine will open a file with same "Name" & "object_id"
        'and with extension as ".dsv"
        'this supports filemode by passing iFileMode
        'so it will create a new file
        'if it is File_Overwrite type OverWrite it again
        'if it is File_Append_NoTs type then Append data to the file
        'this will add a new line for every new record

        Dim iFileNo As Integer

        ' FreeFile returns a file number not currently open; the file is opened, written and
        ' closed within each call, so no handle stays open between records. iFileMode is an
        ' Integer passed where FileOpen expects an OpenMode, which Option Strict Off allows.
        ' PrintLine ends the buffer with a line break, so each call adds one line to sFileName
        ' plus ".dsv".
        iFileNo = FreeFile()
        FileOpen(iFileNo, sFileName & ".dsv", iFileMode, OpenAccess.Write)
        PrintLine(iFileNo, sBuffer)
        FileClose(iFileNo)
    End Sub

    ''' <summary>
    ''' Writes only the first table of dst as delimited lines appended to sFileName.dsv, reopening
    ''' the file for each line through insToDSV. An empty table writes nothing, not even the header,
    ''' and since every line is appended, existing file content is kept. Line feeds inside values
    ''' become tabs so each row stays on a single line; column names are written as they are.
    ''' </summary>
    Public Sub dstToDSV(ByVal dst As DataSet, ByVal sFileName As String, ByVal sDelim As String, ByVal bIncHeader As Boolean)

        Dim sBuffer As String
        Dim iNoOfRows As Integer
        Dim iNoOfCols As Integer
        Dim iRowCount As Integer
        Dim iColCount As Integer
        Dim iNoOfCharsToBeTrimmed As Integer

        If dst.Tables(0).Rows.Count > 0 Then


            iNoOfRows = dst.Tables(0).Rows.Count
            iNoOfCols = dst.Tables(0).Columns.Count

            If bIncHeader Then
                For iColCount = 0 To iNoOfCols - 1
                    sBuffer = sBuffer & dst.Tables(0).Columns(iColCount).ColumnName & sDelim
                Next

                'chop off the last delimiter
                iNoOfCharsToBeTrimmed = Len(sDelim)
                ' Each field is followed by sDelim and the final Len(sDelim) characters are then
                ' cut off, so columns A and B with "|" give "A|B|" and then "A|B". With no columns
                ' the buffer stays empty, the cut is skipped and an empty line is written.
                If Len(sBuffer) > 0 Then
                    sBuffer = Mid(sBuffer, 1, Len(sBuffer) - iNoOfCharsToBeTrimmed)
                End If

                insToDSV(sFileName, sBuffer, OpenMode.Append)
                sBuffer = ""
            End If

            For iRowCount = 0 To iNoOfRows - 1
                For iColCount = 0 To iNoOfCols - 1
                    sBuffer = sBuffer & chReplace(dst.Tables(0).Rows(iRowCount).Item(iColCount).ToString, vbLf, vbTab) & sDelim
                Next

                'chop off the last delimiter
                iNoOfCharsToBeTrimmed = Len(sDelim)
                If Len(sBuffer) > 0 Then
                    sBuffer = Mid(sBuffer, 1, Len(sBuffer) - iNoOfCharsToBeTrimmed)
                End If

                insToDSV(sFileName, sBuffer, OpenMode.Append)
                sBuffer = ""
            Next
        End If

    End Sub


    ''' <summary>
    ''' Gives the same output as dstToDSV except that the values of the fourth and fifth columns
    ''' (indexes 3 and 4) are passed through NV3_Decrypt before being written, and those two values
    ''' do not get the line feed to tab replacement. The column positions are fixed, so the query
    ''' that fills dst must put those columns in those places.
    ''' </summary>
    Public Sub dstToDSV_ForNv3TradingPassword(ByVal dst As DataSet, ByVal sFileName As String, ByVal sDelim As String, ByVal bIncHeader As Boolean)

        Dim sBuffer As String
        Dim iNoOfRows As Integer
        Dim iNoOfCols As Integer
        Dim iRowCount As Integer
        Dim iColCount As Integer
        Dim iNoOfCharsToBeTrimmed As Integer

        If dst.Tables(0).Rows.Count > 0 Then

            iNoOfRows = dst.Tables(0).Rows.Count
            iNoOfCols = dst.Tables(0).Columns.Count

            If bIncHeader Then
                For iColCount = 0 To iNoOfCols - 1
                    sBuffer = sBuffer & dst.Tables(0).Columns(iColCount).ColumnName & sDelim
                Next

                'chop off the last delimiter
                iNoOfCharsToBeTrimmed = Len(sDelim)
                If Len(sBuffer) > 0 Then
                    sBuffer = Mid(sBuffer, 1, Len(sBuffer) - iNoOfCharsToBeTrimmed)
                End If

                insToDSV(sFileName, sBuffer, OpenMode.Append)
                sBuffer = ""
            End If

            For iRowCount = 0 To iNoOfRows - 1
                For iColCount = 0 To iNoOfCols - 1
                    If iColCount = 3 Or iColCount = 4 Then
                        sBuffer = sBuffer & NV3_Decrypt(dst.Tables(0).Rows(iRowCount).Item(iColCount).ToString) & sDelim
                    Else
                        sBuffer = sBuffer & chReplace(dst.Tables(0).Rows(iRowCount).Item(iColCount).ToString, vbLf, vbTab) & sDelim
                    End If
                Next

                'chop off the last delimiter
                iNoOfCharsToBeTrimmed = Len(sDelim)
                If Len(sBuffer) > 0 Then
                    sBuffer = Mid(sBuffer, 1, Len(sBuffer) - iNoOfCharsToBeTrimmed)
                End If

                insToDSV(sFileName, sBuffer, OpenMode.Append)
                sBuffer = ""
            Next
        End If

    End Sub


    ''' <summary>
    ''' Builds a one-table, one-row DataSet whose columns are named Error and Description, holding
    ''' the text "Error" and the exception message. doSelect returns this in place of its results
    ''' when anything fails, so callers can tell a failure by those column names.
    ''' </summary>
    Public Function getErrDS(ByVal oX As System.Exception) As DataSet
        'This routine will generate the Error DataSet from the Exception passed

        Dim dtCol As DataColumn
        Dim oDt As New DataTable
        Dim oDs As DataSet
        Dim oRow As DataRow

        dtCol = New DataColumn("Error")
        oDt.Columns.Add(dtCol)
        dtCol = New DataColumn("Description")
        oDt.Columns.Add(dtCol)

        oRow = oDt.NewRow
        oRow.Item(0) = "Error"
        oRow.Item(1) = oX.Message
        oDt.Rows.Add(oRow)

        oDs = New DataSet
        oDs.Tables.Add(oDt)

        getErrDS = oDs
    End Function

    ''' <summary>
    ''' Runs sParamQry as a text command with ExecuteNonQuery on a connection opened for this call
    ''' only. The query text is executed as given, with no parameters attached. Errors are rethrown
    ''' to the caller after the Finally block has released the command and connection.
    ''' </summary>
    Public Sub doUpdate(ByVal sParamQry As String)
        'This Subroutine handles all sql updations
        Dim sConnString As String
        Dim oConn As SqlConnection
        Dim oCmd As SqlCommand

        Try
            ' The connection string is assembled from four app settings; SQL_PASSWORD is stored
            ' encoded and decoded with doDecrypt, so it must have been produced by doEncrypt.
            sConnString = "Data Source=" & System.Configuration.ConfigurationSettings.AppSettings.Get("SQL_DATA_SOURCE") & ";" & _
                            "Initial Catalog=" & System.Configuration.ConfigurationSettings.AppSettings.Get("SQL_INITIAL_CATALOG") & ";" & _
                            "User Id=" & System.Configuration.ConfigurationSettings.AppSettings.Get("SQL_USER_ID") & ";" & _
                            "Password=" & doDecrypt(System.Configuration.ConfigurationSettings.AppSettings.Get("SQL_PASSWORD")) & ";"

            oConn = New SqlConnection
            oConn.ConnectionString = sConnString
            oConn.Open()

            oCmd = New SqlCommand
            oCmd.Connection = oConn
            oCmd.CommandType = CommandType.Text
            oCmd.CommandText = sParamQry
            oCmd.ExecuteNonQuery()

        Catch ex As Exception
            Throw ex
        Finally
            ' oCmd or oConn stays Nothing when the failure happens before it is created, so each
            ' is checked before it is released.
            If Not oCmd Is Nothing Then
                oCmd.Dispose()
            End If
            oCmd = Nothing
            If Not oConn Is Nothing Then
                oConn.Close()
                oConn.Dispose()
            End If
            oConn = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Fills a new DataSet from sParamQry over a connection built the same way as in doUpdate.
    ''' Unlike doUpdate it does not throw: any failure, whether in connecting or in the query,
    ''' returns the DataSet from getErrDS instead, so the caller must check the result's columns.
    ''' </summary>
    Public Function doSelect(ByVal sParamQry As String) As DataSet
        'This function handles all the sql selections
        Dim sConnString As String
        Dim oConn As SqlConnection
        Dim oAdp As SqlDataAdapter
        Dim oDs As DataSet

        Try
            sConnString = "Data Source=" & System.Configuration.ConfigurationSettings.AppSettings.Get("SQL_DATA_SOURCE") & ";" & _
                            "Initial Catalog=" & System.Configuration.ConfigurationSettings.AppSettings.Get("SQL_INITIAL_CATALOG") & ";" & _
                            "User Id=" & System.Configuration.ConfigurationSettings.AppSettings.Get("SQL_USER_ID") & ";" & _
                            "Password=" & doDecrypt(System.Configuration.ConfigurationSettings.AppSettings.Get("SQL_PASSWORD")) & ";"

            oConn = New SqlConnection
            oConn.ConnectionString = sConnString
            oConn.Open()
            oAdp = New SqlDataAdapter(sParamQry, oConn)
            oDs = New DataSet
            oAdp.Fill(oDs)
            doSelect = oDs

        Catch ex As Exception
            doSelect = getErrDS(ex)
        Finally
            If Not oDs Is Nothing Then
                oDs.Dispose()
            End If
            oDs = Nothing
            If Not oConn Is Nothing Then
                oConn.Close()
                oConn.Dispose()
            End If
            oConn = Nothing
        End Try
    End Function

	''' <summary>
	''' Reads today's log file from the Log folder under strFilename and hands it, with a subject
	''' and message, to oNestNexusEngine.addRq together with a callback that expects no response.
	''' Sender and recipient come from the FROM_ADDRESS and TO_ADDRESS configuration values. Any
	''' failure, including a missing log file, is only written with WriteLog and not raised.
	''' </summary>
	Public Sub doMail(ByVal strToList As String, ByVal strSubject As String, ByVal strMsg As String, ByVal strFilename As String)
        Dim strFilenamePath As String
        Dim strFilenameonly As String
        Dim strFromAddress As String
        Dim strToAddress As String
        Dim strMessage As String = ""

        Try
            ' The name follows the pattern WritetoFullLog uses when LOG_ERRORS_PATH is empty:
            ' twoDigit pads day and month, and Mid from position 3 keeps the last two digits of
            ' the year, so day 5 of month 3 gives "05-03-" followed by those two digits.
            strFilenamePath = strFilename + "\Log\nest_file_uploader_" & twoDigit(DateAndTime.Day(Now)) & "-" & twoDigit(Month(Now)) & "-" & Mid(Year(Now).ToString, 3) & "_LOG.txt"
            strFilenameonly = "nest_file_uploader_" & twoDigit(DateAndTime.Day(Now)) & "-" & twoDigit(Month(Now)) & "-" & Mid(Year(Now).ToString, 3) & "_LOG.txt"

            Dim fInfo As New FileInfo(strFilenamePath)
            Dim numBytes As Integer = CInt(fInfo.Length)
            ' FileShare.ReadWrite lets the file be read while another handle still has it open for
            ' writing; the whole file is read into memory as bytes. FileInfo.Length throws when
            ' the file does not exist, which lands in the Catch.
            Dim fStream As New FileStream(strFilenamePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            Dim br As New BinaryReader(fStream)
            Dim data() As Byte = br.ReadBytes(numBytes)
            br.Close()
            Dim oCBKNoReturn As New CRqCbNoResponseNeeded
            Dim oUserObj As New Object

            Dim oMailRq As New com.prideren.omne.om.OMRequest("nmc_mail")
            Dim oMailMsg As New com.prideren.omne.om.OMNM(oMailRq.OMgetRqMsg)

            ' strMessage is cleared before each fetche_config_value call and read after it as that
            ' call's result.
            strMessage = ""
            fetche_config_value("FROM_ADDRESS", strMessage)
            strFromAddress = strMessage
            strMessage = ""
            fetche_config_value("TO_ADDRESS", strMessage)
            strToAddress = strMessage

            With oMailMsg
                .OMaddData(50001, Trim(strFromAddress)) '50001
                .OMaddData(50002, Trim(strToAddress)) '50002
                .OMaddData(50006, strSubject) '50006
                .OMaddData(50000, strMsg) '50000 
                .OMaddData(48201, data)
                .OMaddData(50027, strFilenameonly) 'Filename
                .OMaddData(55555, "text/plain") 'Content-Type
            End With

            Dim oRs As com.prideren.omne.om.OMRequest = oNestNexusEngine.addRq(oMailMsg, oCBKNoReturn, oUserObj)
            oMailMsg = Nothing

        Catch ex As Exception
            WriteLog("doMail : " & ex.Message, "")
        End Try

	End Sub

    ''' <summary>
    ''' Pads a value of one character with a leading zero: "7" becomes "07", "12" stays as it is,
    ''' and an empty string becomes "0".
    ''' </summary>
    Public Function twoDigit(ByVal oNo As String) As String
        ' This function is to make date 1 - 01... etc
        If Len(oNo) > 1 Then
            twoDigit = oNo
        Else
            twoDigit = "0" & oNo
        End If
    End Function
    ''' <summary>
    ''' Compares the string with its upper-case form using binary comparison (0), so it is True when
    ''' the text has no lower-case letters, including text with no letters at all.
    ''' </summary>
    Public Function checkUpper(ByVal str As String) As Boolean
        If StrComp(str, UCase(str), 0) = 0 Then
            checkUpper = True
        Else
            checkUpper = False
        End If
        Exit Function
    End Function
    ''' <summary>
    ''' True when Val of the text is a whole number: "3" and "3.0" give True, "2.5" gives False
    ''' because it rounds to 2. Val reads only a leading number, so text that does not start with
    ''' one reads as 0 and also gives True.
    ''' </summary>
    Public Function checkDecimal(ByVal iNo As String) As Boolean
        If Val(iNo) = Math.Round(Val(iNo)) Then
            checkDecimal = True
        Else
            checkDecimal = False
        End If
    End Function

    Public Function getCol(ByVal sOrig As String, ByVal sDel As String, ByVal iCol As Integer) As String
        ' This routine is designed to extract the required column number 
        'from the sOriginal string. This is used for DSV dataformat.
        'use -->getCol(sString, chr(31), 2)

        Dim iNo As Integer
        Dim sTemp As String
        Dim sSeg As String

        ' Column numbers start at 1; each pass takes the text before the first delimiter and drops
        ' the text up to and including the delimiter's first character. For "a|b|c" and column 2
        ' the passes yield "a" then "b". Past the last column the remainder is returned, so column
        ' 5 of "a|b|c" gives "c"; an iCol of 0 or less returns Nothing.
        sTemp = sOrig
        For iNo = 1 To iCol
            If InStr(1, sTemp, sDel, CompareMethod.Binary) > 0 Then
                sSeg = Mid(sTemp, 1, InStr(1, sTemp, sDel, CompareMethod.Binary) - 1)
                sTemp = Mid(sTemp, InStr(1, sTemp, sDel, CompareMethod.Binary) + 1)
            Else
                sSeg = sTemp
            End If
        Next iNo
        getCol = sSeg
    End Function

    Public Function getColCount(ByVal sOrig As String, ByVal sDel As String) As Integer
        ' This routine is designed to return the number of columns 
        'in the sOriginal string. This is used for DSV dataformat.
        'use -->getColCount(sString, chr(31))

        Dim iNo As Integer
        Dim sTemp As String
        iNo = 0

        ' Counts delimiters plus one, so "a||b" gives 3 and "a|" gives 2; empty text gives 0.
        sTemp = sOrig
        If Len(sTemp) > 0 Then
            iNo = 1
            Do While InStr(1, sTemp, sDel, CompareMethod.Binary) > 0
                iNo = iNo + 1
                sTemp = Mid(sTemp, InStr(1, sTemp, sDel, CompareMethod.Binary) + 1)
            Loop
        Else
            iNo = 0
        End If
        getColCount = iNo
    End Function

    Public Function editCol(ByVal sOrig As String, ByVal sDel As String, ByVal iColNo As Integer, ByVal sNewVal As String) As String
        ' This routine is used to edit the particular column number with a particular text
        'It returns the modified string 
        'this is used for DSV dataformat..
        'use -->('Input String', chr(31), No of column to be replaced, 'New Value of the Column';)

        Dim sSeg As String
        Dim iNo As Integer
        Dim iColCount As Integer

        ' The record is rebuilt column by column through getCol, putting sNewVal at iColNo; an
        ' iColNo outside 1 to the column count gives back the same columns. "a|b|c", column 2, "x"
        ' builds "a|x|c|" and then "a|x|c". Only one character is cut at the end, so the trailing
        ' delimiter is fully removed only when it is one character long. Empty sOrig returns
        ' Nothing.
        iColCount = getColCount(sOrig, sDel)

        For iNo = 1 To iColCount
            If iNo <> iColNo Then
                sSeg = sSeg & getCol(sOrig, sDel, iNo) & sDel
            Else
                sSeg = sSeg & sNewVal & sDel
            End If
        Next
        If sSeg <> "" Then sSeg = Left(sSeg, Len(sSeg) - 1)
        editCol = sSeg
    End Function

    Public Function quoteDelimList(ByVal sOrig As String, ByVal sDelim As String, ByVal sQuoteWith As String) As String
        ' Trims trailing copies of the first character of sDelim, wraps the text in single quotes,
        ' then turns each delimiter into sQuoteWith, delimiter, sQuoteWith. With "," and "'":
        ' "a,b," becomes "a,b", then "'a,b'", then "'a','b'". chReplace matches one character at a
        ' time, so sDelim must be a single character.
        If sOrig <> "" Then
            sOrig = sOrig.TrimEnd(CChar(sDelim))
            sOrig = "'" & sOrig & "'"
            quoteDelimList = chReplace(sOrig, sDelim, sQuoteWith & sDelim & sQuoteWith)
        Else
            quoteDelimList = ""
        End If
    End Function

    Public Function chReplace(ByVal sOrig As String, ByVal sFind As String, ByVal sRep As String) As String
        ' This routine is similar to Replace function in vb

        Dim lNo As Long
        Dim lMax As Long
        Dim sCh As String

        ' Walks sOrig one character at a time and swaps each character equal to sFind for sRep, so
        ' only a one-character sFind can ever match. An empty sOrig leaves the result as Nothing.
        lMax = Len(sOrig)
        For lNo = 1 To lMax
            sCh = Mid(sOrig, lNo, 1)
            If sCh = sFind Then
                chReplace = chReplace & sRep
            Else
                chReplace = chReplace & sCh
            End If
        Next lNo
    End Function

    'this function will take some text and filename and log it if needed
    Public Sub insToFile(ByVal sFileType As String, ByVal sBuffer As String, Optional ByVal bAppendTimeStamp As Boolean = True)
        Dim ifilenumber As Integer

        ' Each known sFileType appends to its own daily file under the NOTIFY_PATH setting,
        ' opening and closing it on every call; any other value writes nothing. Day and month are
        ' not padded, so day 5 of month 3 gives "_5_3_" followed by the four-digit year. With
        ' bAppendTimeStamp the line starts with the current time in brackets.
        Select Case sFileType

            'Notify log
            Case "FILE_NOTIFY"
                ifilenumber = FreeFile()
                FileOpen(ifilenumber, Configuration.ConfigurationSettings.AppSettings.Get("NOTIFY_PATH") & "\Notify_" & Date.Now.Day & "_" & Date.Now.Month & "_" & Date.Now.Year & ".txt", OpenMode.Append)
                If bAppendTimeStamp Then
                    PrintLine(ifilenumber, "[" & Date.Now.ToString & "]" & ": " & sBuffer)
                Else
                    PrintLine(ifilenumber, sBuffer)
                End If
                FileClose(ifilenumber)

                'Error Log
            Case "FILE_ERRORS"
                ifilenumber = FreeFile()
                FileOpen(ifilenumber, Configuration.ConfigurationSettings.AppSettings.Get("NOTIFY_PATH") & "\Error_" & Date.Now.Day & "_" & Date.Now.Month & "_" & Date.Now.Year & ".txt", OpenMode.Append)
                If bAppendTimeStamp Then
                    PrintLine(ifilenumber, "[" & Date.Now.ToString & "]" & ": " & sBuffer)
                Else
                    PrintLine(ifilenumber, sBuffer)
                End If
                FileClose(ifilenumber)

                'Recovery Log
            Case "FILE_RECOVERY"
                ifilenumber = FreeFile()
                FileOpen(ifilenumber, Configuration.ConfigurationSettings.AppSettings.Get("NOTIFY_PATH") & "\Recovery_" & Date.Now.Day & "_" & Date.Now.Month & "_" & Date.Now.Year & ".txt", OpenMode.Append)
                If bAppendTimeStamp Then
                    PrintLine(ifilenumber, "[" & Date.Now.ToString & "]" & ": " & sBuffer)
                Else
                    PrintLine(ifilenumber, sBuffer)
                End If
                FileClose(ifilenumber)

        End Select
        Exit Sub
    End Sub

    Public Sub WritetoFullLog(ByVal strform As String)
        Dim nIndex As Integer = 0
        Dim nIndex_Erroridx As Integer = 0
        Dim nRecords As Long
        ' Appends to two daily files, a log under Log and an error file under Error, named with
        ' padded day and month and a two-digit year. "Login" and "Logout" write a timestamped line
        ' and a separator to the log only; any other value copies each entry of
        ' theFileUploadForm.lstUpdationFailure to both files, once the upload form exists and the
        ' list has entries.
        Try

            Dim strFilenamePath As String
            Dim strcmp As String
            ' When LOG_ERRORS_PATH is empty the base is sAppPath, to which "Log" is joined
            ' directly, and the host name is left out of the file names; when it is set, a
            ' backslash is added and HostName goes into both names.
            If Configuration.ConfigurationSettings.AppSettings.Get("LOG_ERRORS_PATH") = "" Then
                strcmp = sAppPath
            Else
                strcmp = Configuration.ConfigurationSettings.AppSettings.Get("LOG_ERRORS_PATH") & "\"
            End If

            ' The subfolders are created on demand so the Append opens below find their folders.
            If Not (System.IO.Directory.Exists(strcmp & "Log")) Then
                System.IO.Directory.CreateDirectory(strcmp & "Log")
            End If
            If Not (System.IO.Directory.Exists(strcmp & "Error")) Then
                System.IO.Directory.CreateDirectory(strcmp & "Error")
            End If

            Dim strErrfilenamePath As String
            If Configuration.ConfigurationSettings.AppSettings.Get("LOG_ERRORS_PATH") = "" Then
                strFilenamePath = strcmp & "Log\nest_file_uploader_" & twoDigit(DateAndTime.Day(Now)) & "-" & twoDigit(Month(Now)) & "-" & Mid(Year(Now).ToString, 3) & "_LOG.txt"
                strErrfilenamePath = strcmp & "Error\nest_file_uploader_" & twoDigit(DateAndTime.Day(Now)) & "-" & twoDigit(Month(Now)) & "-" & Mid(Year(Now).ToString, 3) & "_ERR.txt"
            Else
                strFilenamePath = strcmp & "Log\nest_file_uploader_" & twoDigit(DateAndTime.Day(Now)) & "-" & twoDigit(Month(Now)) & "-" & Mid(Year(Now).ToString, 3) & "-" & HostName & "_LOG.txt"
                strErrfilenamePath = strcmp & "Error\nest_file_uploader_" & twoDigit(DateAndTime.Day(Now)) & "-" & twoDigit(Month(Now)) & "-" & Mid(Year(Now).ToString, 3) & "-" & HostName & "_ERR.txt"
            End If
            ' Both files are opened on every call, even for Login and Logout, which write to the
            ' log only.
            nIndex = FreeFile()
            FileOpen(nIndex, strFilenamePath, OpenMode.Append)

            nIndex_Erroridx = FreeFile()
            FileOpen(nIndex_Erroridx, strErrfilenamePath, OpenMode.Append)


            '' Write the login start of error to the log file

            If strform = "Login" Then
                ' PrintLine with two values writes them on one line in separate print zones.
                PrintLine(nIndex, SourceUserId, "Logged in : " & Now)
                PrintLine(nIndex, "- - - - - - - - - - - - - - - - - -")
            ElseIf strform = "Logout" Then
                PrintLine(nIndex, SourceUserId, "Logged out : " & Now)
                PrintLine(nIndex, "- - - - - - - - - - - - - - - - - -")
            Else
                If Not theMDIform.ofrmFileUpload Is Nothing Then
                    If theFileUploadForm.lstUpdationFailure.Items.Count > 0 Then

                        ' The error file gets a header with the time and the selected cboOptions
                        ' text before the failure entries.
                        PrintLine(nIndex_Erroridx, Now & "- " & theFileUploadForm.cboOptions.Text)
                        PrintLine(nIndex, "Updation Failure in mrv")

                        For nRecords = 0 To theFileUploadForm.lstUpdationFailure.Items.Count - 1
                            '' Write to log file
                            PrintLine(nIndex, theFileUploadForm.lstUpdationFailure.Items.Item(nRecords))
                            PrintLine(nIndex_Erroridx, theFileUploadForm.lstUpdationFailure.Items.Item(nRecords))
                        Next

                        PrintLine(nIndex, "* * * * * * * * * * * * * * * * * *")
                        PrintLine(nIndex_Erroridx, "* * * * * * * * * * * * * * * * * *")

                    End If
                End If
            End If

            FileClose(nIndex)
            FileClose(nIndex_Erroridx)

        Catch ex As Exception
            '' file write error - force close the file
            FileClose(nIndex)
            ' Closing both file numbers here keeps a failed write from leaving either file open.
            FileClose(nIndex_Erroridx)

        End Try

    End Sub


End Module
