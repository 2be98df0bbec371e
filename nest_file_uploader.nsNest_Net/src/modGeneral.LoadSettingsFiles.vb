' Loads the program's text settings and reference files into shared module-level lists,
' dictionaries and DataTables, validates uploaded broker cheque-range rows, and writes lines out
' to a file. Most loaders open a file under sAppPath and read it with ReadLine until it returns
' Nothing. They split each line on "=" or "," and add the pieces to a collection prepared just
' before. Failures are shown in message boxes or passed to WriteLog rather than returned, so a
' caller notices a missing file only because the collection stays empty.
Imports System.Net.Mail
Imports nest_file_uploader.nsNest_Net.modDataset
Imports nest_file_uploader.nsNest_Net.modConst
Imports System.Security.Cryptography
Imports System.IO

Partial Module modGeneral

    ''' <summary>
    ''' Checks each row of File_To_DataTable: column 0 broker id, 1 issue id, 2 and 3 start and end
    ''' cheque numbers, 4 exchange, with column 6 used as the row label in messages. Every failed
    ''' check adds a message, so one row can report several errors. A row with any failure is marked
    ''' and counted in lValidateErrorCount; a clean row adds to om_count.
    ''' </summary>
    Function OFSBrokerChqNumRange()
        Try
            Dim iRowCount As Integer, i As Integer, strRowId As String

            iRowCount = File_To_DataTable.Rows.Count

            For i = 0 To (iRowCount - 1)
                ' Reset for each row so that one row's errors do not mark the rows after it.
                iErrorRow = 0
                strRowId = File_To_DataTable.Rows(i).Item(6)

                If Trim(File_To_DataTable.Rows(i).Item(0)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Broker Id field is blank in Row " & strRowId)
                    iErrorRow += 1
                End If

                If Trim(File_To_DataTable.Rows(i).Item(1)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("IssueId is blank in Row " & strRowId)
                    iErrorRow += 1
                End If

                If Not IsNumeric(File_To_DataTable.Rows(i).Item(2)) Then
                    theFileUploadForm.lstValidationError.Items.Add("StartChqNo to be Numeric in Row " & strRowId)
                    iErrorRow += 1
                End If

                If Not IsNumeric(File_To_DataTable.Rows(i).Item(3)) Then
                    theFileUploadForm.lstValidationError.Items.Add("EndChqNo to be Numeric in Row " & strRowId)
                    iErrorRow += 1
                End If

                ' Val gives 0 for text that is not numeric, so start "abc" with end "100" fails
                ' only the numeric check. Start "500" with end "100" fails here because 500 > 100.
                ' Equal start and end pass.
                If Val(File_To_DataTable.Rows(i).Item(2)) > Val(File_To_DataTable.Rows(i).Item(3)) Then
                    theFileUploadForm.lstValidationError.Items.Add("StartChqNo to be less then EndChqNo in Row " & strRowId)
                    iErrorRow += 1
                End If

                ' The match is exact and case-sensitive after trimming, so "NSE_IPO" is rejected.
                If Trim(File_To_DataTable.Rows(i).Item(4)) <> "nse_ipo" And Trim(File_To_DataTable.Rows(i).Item(4)) <> "bse_ipo" Then
                    theFileUploadForm.lstValidationError.Items.Add("Exchange to be nse_ipo or bse_ipo in Row " & strRowId)
                    iErrorRow += 1
                End If

                ' A nonzero Integer counts as True here, so one or more errors choose the error
                ' branch.
                If iErrorRow Then
                    ' The broker id is overwritten by the marker, so the row's original column 0
                    ' value is gone from the table after validation.
                    File_To_DataTable.Rows(i).Item(0) = "VALIDATE_ERROR"
                    lValidateErrorCount += 1
                    ' Column 7 is listed after the row's messages, then a separator line closes
                    ' that row's group in the list.
                    theFileUploadForm.lstValidationError.Items.Add(File_To_DataTable.Rows(i).Item(7))
                    theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
                Else
                    om_count += 1
                End If
            Next i
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function
    ''''''''''''''''''''''''''''''Load Attributes File into Data Structure'''''''''''''''''''''''''''''''''''''''
    Function AttributesFile()
        Try
            Dim st As IO.StreamReader
            Dim j As Integer = 0
            Dim ts As String
            ' Cleared first so a repeated load does not append duplicates. If the file is missing,
            ' the list is left empty.
            strNestAttributesAction.Clear()
            If IO.File.Exists(sAppPath & "Attributes.txt") Then
                st = IO.File.OpenText(sAppPath & "Attributes.txt")
            Else
                MsgBox("Attributes.txt File does not exists", , "Nest_File_Uploader")
                Exit Function
            End If
            ts = st.ReadLine()
            While Not ts Is Nothing
                ' Each line is stored as read, blank lines included.
                strNestAttributesAction.Add(ts)
                ts = st.ReadLine()
            End While
            st.Close()
        Catch ex As Exception
            MsgBox("AttributesFile " + ex.Message)
        End Try

    End Function
    ''''''''''''''''''''''''''''''Load Default_setting into Data Structure'''''''''''''''''''''''''''''''''''''''
    Function Default_setting()
        Try
            Dim st As IO.StreamReader
            Dim j As Integer = 0
            Dim ts As String
            Dim conName() As String

            ' A new DataSet is built on every call, so rows from an earlier load are dropped.
            ' create_default_setting runs before any row sets the header and value columns.
            default_settingDS = New System.Data.DataSet("default_setting")
            default_settingTable = default_settingDS.Tables.Add("default_setting")

            create_default_setting()

            If IO.File.Exists(sAppPath & "Default_Setting.txt") Then
                st = IO.File.OpenText(sAppPath & "Default_Setting.txt")
            Else
                MsgBox("Default_Setting.txt File does not exists", , "Nest_File_Uploader")
                Exit Function
            End If
            ts = st.ReadLine()
            conName = Split(ts, "=")
            While Not ts Is Nothing
                conName = Split(ts, "=")
                ' Lines without "=" are skipped. Only the first two pieces are used, so "a = b =
                ' c" stores header "a" and value "b".
                If UBound(conName) > 0 Then
                    Try
                        Dim NrowDefault_setting As DataRow = default_settingTable.NewRow
                        NrowDefault_setting("header") = Trim(conName(0))
                        NrowDefault_setting("value") = Trim(conName(1))
                        default_settingTable.Rows.Add(NrowDefault_setting)
                    Catch ex As Exception
                        MsgBox("Default_setting : Check the File, " + ex.Message)
                    End Try
                End If
                ts = st.ReadLine()
            End While
            ' Closed, so the file is not held locked against edits while the program runs.
            st.Close()
        Catch ex As Exception
            MsgBox("Default_setting " + ex.Message)
        End Try

    End Function
    ''''''''''''''''''''''''''''''Load Name_Convention.txt into Data Structure'''''''''''''''
    Sub NameConvention()
        Try
            Dim st As IO.StreamReader
            Dim j As Integer = 0
            Dim ts As String
            Dim conName() As String
            If IO.File.Exists(sAppPath & "Name_Convention.txt") Then
                st = IO.File.OpenText(sAppPath & "Name_Convention.txt")
            Else
                ' Unlike the other loaders, a missing file here is logged instead of shown.
                WriteLog("Name_Convention.txt File does not exists", "")
                Exit Sub
            End If
            ts = st.ReadLine()
            While Not ts Is Nothing
                conName = Split(ts, "=")
                If UBound(conName) > 0 Then
                    ' Only values listed in ArrNameConvention are accepted. "X = Y" adds key "X"
                    ' with value "Y". A repeated key makes dict.Add throw; the error is logged,
                    ' the first entry is kept, and reading continues.
                    If ArrNameConvention.Contains(Trim(conName(1))) Then
                        Try
                            dict.Add(Trim(conName(0)), Trim(conName(1)))
                        Catch ex As Exception
                            WriteLog("NameConvention : Check the File, " + ex.Message, "")
                        End Try
                    Else
                        MsgBox("Invalid Value specified in Name_Convention.txt" + conName(1))
                    End If
                End If
                ts = st.ReadLine()
            End While
            st.Close()
        Catch ex As Exception
            MsgBox("NameConvention " + ex.Message)
        End Try

    End Sub

    Function Valuepair_setting()
        Try

        Catch ex As Exception
            MsgBox("Valuepair_setting " + ex.Message)
        End Try
    End Function

    Function contract_size()
        Try
            Dim st As IO.StreamReader
            Dim j As Integer = 0
            Dim ts As String
            Dim conName() As String
            ' The table is created even when the file is absent. boolcontract_size is set only
            ' when the file exists and is not cleared here otherwise.
            CreateContractSize()
            If IO.File.Exists(sAppPath & "contract_size.txt") Then
                st = IO.File.OpenText(sAppPath & "contract_size.txt")
                boolcontract_size = True
                ts = st.ReadLine

                While Not ts Is Nothing
                    conName = Split(ts, ",")
                    ' Exactly two comma-separated fields are required. "abc.txt,2048" stores
                    ' FileSize 2048, a non-numeric size becomes 0, and "a,b,c" is skipped.
                    If UBound(conName) = 1 Then
                        Dim NrowBCopy As DataRow = ContractSizeTable.NewRow
                        NrowBCopy("ContractFileName") = conName(0)
                        NrowBCopy("FileSize") = Val(conName(1))
                        ContractSizeTable.Rows.Add(NrowBCopy)
                    End If
                    ts = st.ReadLine

                End While
                st.Close()
                ' Marks the loaded rows as unchanged.
                ContractSizeTable.AcceptChanges()
            Else
                Exit Function
            End If
        Catch ex As Exception
            MsgBox("contract_size " + ex.Message)
        End Try
    End Function

    Function BhavCopyfile(ByVal filepath As String)
        Dim stBhavCopy As IO.StreamReader
        Try
            Dim j As Integer = 0
            Dim ts As String
            Dim conName() As String
            CreateBhavcopyTable()
            stBhavCopy = IO.File.OpenText(filepath)
            ' The first line is read and discarded as a header, so data starts at the second line.
            ts = stBhavCopy.ReadLine()
            ts = stBhavCopy.ReadLine()
            While Not ts Is Nothing
                conName = Split(ts, ",")
                ' Index 4 is read for the closing price, so each kept line needs at least five
                ' fields. A shorter line throws, which ends the whole load in the Catch and keeps
                ' the rows already added. Values are stored untrimmed.
                If Trim(conName(1)) <> "" And Trim(conName(2)) <> "" Then
                    Dim NrowBCopy As DataRow = BhavcopyTable.NewRow
                    NrowBCopy("Symbol") = conName(2)
                    NrowBCopy("Series") = conName(1)
                    NrowBCopy("ClosingPrice") = conName(4)
                    BhavcopyTable.Rows.Add(NrowBCopy)
                End If
                ts = stBhavCopy.ReadLine()
            End While
            stBhavCopy.Close()
            BhavcopyTable.AcceptChanges()

        Catch ex As Exception
            ' Closes the reader when the failure came after the file was opened.
            If Not stBhavCopy Is Nothing Then stBhavCopy.Close()
            MsgBox(ex.Message, , "Nest_File_Uploader")
        End Try
    End Function

    ''' <summary>
    ''' Creates or overwrites the file at FullPath, writes strHeader first when it is not blank,
    ''' then one line per arrRow element. It returns True only when every write and the close
    ''' succeed.
    ''' </summary>
    Public Function SaveTextToFile1(ByVal arrRow As ArrayList, ByVal FullPath As String, Optional ByVal ErrInfo As String = "", Optional ByVal strHeader As String = "") As Boolean

        Dim strFullPath As String
        Dim sInfo As String
        Dim bAns As Boolean = False
        Dim objReader As System.IO.StreamWriter
        Dim i As Long

        Try
            objReader = New System.IO.StreamWriter(FullPath)
            If Trim(strHeader) <> "" Then
                objReader.WriteLine(strHeader)
            End If
            For i = 0 To arrRow.Count - 1
                objReader.WriteLine(arrRow(i))
            Next
            objReader.Close()
            ' Set only after Close, so a failure during writing or flushing returns False.
            bAns = True

        Catch Ex As Exception
            ErrInfo = Ex.Message
        End Try
        Return bAns
    End Function

End Module
