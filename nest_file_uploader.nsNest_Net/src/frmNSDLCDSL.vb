''' <summary>
''' Loads depository holdings from a "~"-delimited CDSL text file and a fixed-width NSDL text file
''' into Holdings_Table. It maps each ISIN to BSE and NSE codes and each depository account to a
''' client id, then shows the rows in ListView1. On load the form requires the security and scrip
''' master flags, then requests the DPID-to-client mapping and waits for it. Validate rebuilds the
''' table from the two browsed files and fills in codes and client ids. Upload then groups those
''' rows by client and ISIN, sums the quantities and calls ReqBTST_NSDL_CDSL, so it relies on
''' Validate having filled AccountId and the token columns first.
''' </summary>
Public Class frmNSDLCDSL

    ''' <summary>
    ''' Shared by Read_CDSL, Read_NSDL, Read_ISIN and btnUpload_Click. Later code reads it by column
    ''' index, so the column order matters: 0 Type, 1 DPID, 2 AccountId, 3 ISIN, 4 HoldingQty, 5
    ''' TokenBSE, 6 TokenNSE.
    ''' </summary>
    Public Holdings_Table As DataTable

    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        Dim tempfilename As String
        Dim reader As System.IO.StreamReader
        Dim holdings() As String
        Try
            With OpenFileDialog1
                .Filter = "TXT files (*.txt) |*.txt|(*.*)All files|*.*"
                If (.ShowDialog = Windows.Forms.DialogResult.OK) Then
                    ' The path placed in txtBrowse is the file that Read_CDSL opens.
                    txtBrowse.Text = .FileName()
                End If
            End With
            OpenFileDialog1.Dispose()

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            If reader IsNot Nothing Then reader.Close()
        End Try
    End Sub
    Private Sub btnBrowse1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse1.Click
        Dim tempfilename As String
        Dim reader As System.IO.StreamReader
        Dim holdings() As String

        Try


            With OpenFileDialog1
                .Filter = "TXT files (*.txt) |*.txt|(*.*)All files|*.*"
                If (.ShowDialog = Windows.Forms.DialogResult.OK) Then
                    ' The path placed in txtBrowse1 is the file that Read_NSDL opens.
                    txtBrowse1.Text = .FileName()
                End If
            End With
            OpenFileDialog1.Dispose()

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            If reader IsNot Nothing Then reader.Close()
        End Try
    End Sub
    Private Sub frmNSDLCDSL_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Both flags are set elsewhere. Until both are True, validation and upload stay disabled
        ' and nothing below runs, including the client mapping request.
        If boolSecurity = False Then
            MsgBox("Upload the nnf_security.dat file")
            cmdValidate.Enabled = False
            btnUpload.Enabled = False
            Exit Sub
        End If

        If boolScripmas = False Then
            MsgBox("Upload the Scrip.mas file")
            cmdValidate.Enabled = False
            btnUpload.Enabled = False
            Exit Sub
        End If
        cmdValidate.Enabled = True
        btnUpload.Enabled = True

        thefrmNSDLCDSL = Me

        Holdings_Table = New DataTable
        Holdings_Table.Columns.Add("Type", Type.GetType("System.String"))
        Holdings_Table.Columns.Add("DPID", Type.GetType("System.String"))
        Holdings_Table.Columns.Add("AccountId", Type.GetType("System.String"))
        Holdings_Table.Columns.Add("ISIN", Type.GetType("System.String"))
        Holdings_Table.Columns.Add("HoldingQty", Type.GetType("System.Double"))
        Holdings_Table.Columns.Add("TokenBSE", Type.GetType("System.String"))
        Holdings_Table.Columns.Add("TokenNSE", Type.GetType("System.String"))

        DPID_ClientID_Table = New DataTable
        DPID_ClientID_Table.Columns.Add("DPID", Type.GetType("System.String"))
        DPID_ClientID_Table.Columns.Add("ClientId", Type.GetType("System.String"))

        ' The flag is cleared before the request so the loop below waits until the mapping
        ' response sets it True. DoEvents keeps the form pumping messages meanwhile, and if
        ' nothing ever sets the flag the form stays in this loop.
        boolDPID_ClientID = False
        omGetDPID_ClientID_Mapping(Trim(UserIdBroker))
        While boolDPID_ClientID = False
            Application.DoEvents()
        End While
        Dim dr() As DataRow = DPID_ClientID_Table.Select()

    End Sub

    Private Sub cmdValidate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdValidate.Click
        ' Clear removes the columns as well as the items, which is why Read_ISIN adds the columns
        ' again.
        ListView1.Clear()
        Read_ISIN()
        ' Logs the number of rows shown, which is one per holding line read from both files.
        WriteLog("NDSL_CDSL Holding, Rows validated : " & ListView1.Items.Count, "")

    End Sub
    Private Function Read_CDSL()

        Dim CDSL_BOID_List As String
        Dim filename, sString As String
        Dim dr As DataRow
        Dim holdings() As String

        Try
            Dim CDSL_Holdings(5) As String
            filename = txtBrowse.Text
            ' A "01" line supplies the BO id as fields 1 and 2 joined after trimming. Each later
            ' "04" line is one holding under that id, for example "04~<ISIN>~150" gives ISIN field
            ' 1 and quantity 150.
            Using sReader As New System.IO.StreamReader(filename)
            While sReader.Peek <> -1
                sString = sReader.ReadLine
                holdings = Split(sString, "~")
                If holdings(0) = "01" Then
                    CDSL_BOID_List = Trim(holdings(1)) & Trim(holdings(2))
                ElseIf holdings(0) = "04" Then
                    dr = Holdings_Table.NewRow()
                    dr("Type") = "CDSL"
                    dr("DPID") = CDSL_BOID_List
                    dr("AccountId") = ""
                    dr("ISIN") = holdings(1)
                    dr("HoldingQty") = Val(holdings(2))
                    Holdings_Table.Rows.Add(dr)
                End If
            End While
            End Using
        Catch ex As Exception
            ' Rows added before an error stay in the table, and Read_ISIN still goes on to
            ' Read_NSDL.
            MsgBox(ex.Message)
        End Try

    End Function
    Private Function Read_NSDL()
        Dim filename, sString, NSDL_BOID_List, NSDL_DPID As String
        Dim dr As DataRow
        Dim holdings() As String
        Dim sValue As String

        Try
            Dim NSDL_Holdings(5) As String
            filename = txtBrowse1.Text
            ' Fixed-width layout read with 1-based Mid. A "01" header gives the DPID from
            ' characters 3 to 10. Each "02" line gives the BO id as that DPID plus characters 18
            ' to 25, the ISIN from characters 28 to 39 and the quantity from characters 42 to 59.
            Using sReader As New System.IO.StreamReader(filename)
            While sReader.Peek <> -1
                sString = sReader.ReadLine
                sValue = Mid(sString, 1, 2)
                If sValue = "01" Then
                    NSDL_DPID = Mid(sString, 3, 8)
                End If
                If sValue = "02" Then
                    NSDL_BOID_List = NSDL_DPID & Mid(sString, 18, 8)
                    dr = Holdings_Table.NewRow()
                    dr("Type") = "NSDL"
                    dr("DPID") = NSDL_BOID_List
                    dr("AccountId") = ""
                    dr("ISIN") = Mid(sString, 28, 12)
                    ' Val reads the leading number and ignores the rest, so "000000000000150.000"
                    ' becomes 150, and a field with no digits becomes 0.
                    dr("HoldingQty") = Val(Mid(sString, 42, 18))
                    Holdings_Table.Rows.Add(dr)
                End If
            End While
            End Using

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

    Private Function Read_ISIN()

        Dim iLine As Integer
        Dim drx As DataRow
        Dim Lvitem As ListViewItem
        Dim drx2() As DataRow
        Dim strScripcode As String
        Dim strToken As String
        Dim strTempISIN As String
        Dim dvX As DataView
        Dim itemeach(6) As String

        Try
            ' The table is rebuilt so that each Validate starts empty instead of appending to the
            ' rows of the previous run.
            If Not Holdings_Table Is Nothing Then
                Holdings_Table = Nothing
                Holdings_Table = New DataTable
                Holdings_Table.Columns.Add("Type", Type.GetType("System.String"))
                Holdings_Table.Columns.Add("DPID", Type.GetType("System.String"))
                Holdings_Table.Columns.Add("AccountId", Type.GetType("System.String"))
                Holdings_Table.Columns.Add("ISIN", Type.GetType("System.String"))
                Holdings_Table.Columns.Add("HoldingQty", Type.GetType("System.Double"))
                Holdings_Table.Columns.Add("TokenBSE", Type.GetType("System.String"))
                Holdings_Table.Columns.Add("TokenNSE", Type.GetType("System.String"))


            End If

            Read_CDSL()
            Read_NSDL()
            Holdings_Table.AcceptChanges()

            ListView1.View = View.Details
            ListView1.GridLines = True
            ListView1.FullRowSelect = True
            ListView1.Scrollable = True
            ListView1.Columns.Add("Type", 50)
            ListView1.Columns.Add("DP ID", 100)
            ListView1.Columns.Add("AccountId", 100)
            ListView1.Columns.Add("ISIN", 70)
            ListView1.Columns.Add("Holdings Qty", 70)
            ListView1.Columns.Add("TokenBSE", 70)
            ListView1.Columns.Add("TokenNSE", 70)
            strScripcode = ""
            strToken = ""

            Dim dr() As DataRow

            ' Sorting by ISIN puts equal ISINs next to each other, so the master lookup below runs
            ' once per distinct ISIN and reuses the cached codes for the following rows. Writes
            ' through dvX change the underlying Holdings_Table rows, and none of them touch the
            ' sort column.
            dvX = New DataView(Holdings_Table, "", "ISIN", DataViewRowState.CurrentRows)
            dvX.AllowEdit = True

            Application.DoEvents()

            Dim ilFinal As Double = dvX.Count
            For iLine = 0 To dvX.Count - 1

                Progress_Bar1(ilFinal, iLine + 1)

                ' On the first row strTempISIN is Nothing, which VB compares as an empty string,
                ' so any non-empty ISIN triggers a lookup.
                If strTempISIN = dvX(iLine)(3) Then
                    strTempISIN = dvX(iLine)(3)
                Else
                    'Look up in ISIN master
                    strScripcode = ""
                    strToken = ""

                    strTempISIN = dvX(iLine)(3)
                    ' Only the first matching master row is used: Scripcode goes into TokenBSE and
                    ' Token into TokenNSE. With no match both stay empty, and btnUpload_Click then
                    ' drops the row.
                    drx2 = ISINmasTable1.Select("ISIN='" & Trim(strTempISIN) & "'")
                    If drx2.Length > 0 Then

                        strScripcode = drx2(0).Item("Scripcode").ToString
                        strToken = drx2(0).Item("Token").ToString

                    Else

                        'Not Found
                    End If
                End If

                dvX(iLine)(5) = strScripcode
                dvX(iLine)(6) = strToken

                itemeach(0) = dvX(iLine)(0)
                itemeach(1) = dvX(iLine)(1)

                ' The full BO id built by the readers is matched against the DPID column of the
                ' mapping. With no match, AccountId is left empty, and the upload filter excludes
                ' such rows.
                dr = DPID_ClientID_Table.Select("DPID ='" & dvX(iLine)(1) & "'")
                If dr.Length > 0 Then
                    itemeach(2) = dr(0).Item("ClientId").ToString
                    dvX(iLine)(2) = itemeach(2)
                Else
                    itemeach(2) = ""
                    dvX(iLine)(2) = ""
                End If

                itemeach(3) = dvX(iLine)(3)
                itemeach(4) = dvX(iLine)(4)

                itemeach(5) = strScripcode
                itemeach(6) = strToken
                Lvitem = New ListViewItem(itemeach)
                ListView1.Items.Add(Lvitem)

            Next
            ProgressBar1.Value = 0


        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Function
    Private Function Progress_Bar1(ByVal sizeoffile As Double, ByVal ilong As Long)
        Try
            ' The value is a percentage of rows done, for example row 3 of 12 gives 25 and the
            ' last row gives 100.
            ProgressBar1.Value = ((ilong * 100) / sizeoffile)

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

    Private Sub btnUpload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpload.Click

        'Sum up of the file

        Dim iLine As Integer

        Dim strClientId, strDPID As String
        Dim itemeach(6) As String


        ListView1.Clear()


        ListView1.View = View.Details
        ListView1.GridLines = True
        ListView1.FullRowSelect = True
        ListView1.Scrollable = True
        ListView1.Columns.Add("Type", 50)
        ListView1.Columns.Add("DP ID", 100)
        ListView1.Columns.Add("AccountId", 100)
        ListView1.Columns.Add("ISIN", 70)
        ListView1.Columns.Add("Holdings Qty", 70)
        ListView1.Columns.Add("TokenBSE", 70)
        ListView1.Columns.Add("TokenNSE", 70)


        Dim lvItem As ListViewItem
        Dim cumQty As Int64
        Dim dvX As DataView

        ' Keeps only rows that have a client id and at least one token. Sorting by AccountId then
        ' ISIN makes all rows for the same client and ISIN adjacent, so one pass can sum them.
        dvX = New DataView(Holdings_Table, "AccountId <> '' and  not(TokenBSE='' and TokenNSE='') ", "Accountid,ISIN", DataViewRowState.CurrentRows)
        dvX.AllowEdit = True

        Application.DoEvents()
        strClientId = ""
        strDPID = ""
        For iLine = 0 To dvX.Count - 1

            If iLine = 0 Then
                itemeach(0) = dvX(iLine)(0)
                itemeach(1) = dvX(iLine)(1)
                itemeach(2) = dvX(iLine)(2)
                itemeach(3) = dvX(iLine)(3)
                ' cumQty is Int64, so the Double quantity is rounded to a whole number when it is
                ' assigned.
                cumQty = dvX(iLine)(4)
                itemeach(4) = cumQty
                itemeach(5) = dvX(iLine)(5)
                itemeach(6) = dvX(iLine)(6)

                strClientId = dvX(iLine)(2)
                ' strDPID actually holds column 3, the ISIN, so groups are keyed on client id plus
                ' ISIN. Type, DPID and the token columns come from the first row of each group.
                strDPID = dvX(iLine)(3)
            End If

            If iLine > 0 Then


                ' Example: client C1 with rows X 100, X 50, Y 10. The second row raises the sum to
                ' 150, and the third differs, so C1/X/150 is emitted and Y starts at 10.
                If strClientId = dvX(iLine)(2) And strDPID = dvX(iLine)(3) Then
                    cumQty = cumQty + dvX(iLine)(4)
                    itemeach(4) = cumQty
                Else

                    lvItem = New ListViewItem(itemeach)
                    ListView1.Items.Add(lvItem)

                    cumQty = 0

                    itemeach(0) = dvX(iLine)(0)
                    itemeach(1) = dvX(iLine)(1)
                    itemeach(2) = dvX(iLine)(2)
                    itemeach(3) = dvX(iLine)(3)
                    cumQty = dvX(iLine)(4)
                    itemeach(4) = dvX(iLine)(4)
                    itemeach(5) = dvX(iLine)(5)
                    itemeach(6) = dvX(iLine)(6)

                    strClientId = dvX(iLine)(2)
                    strDPID = dvX(iLine)(3)

                End If


            End If

        Next

        ' The last group is still pending after the loop and is added here.
        lvItem = New ListViewItem(itemeach)
        ListView1.Items.Add(lvItem)


        'Upload


        om_count = 0
        ' Both counters are reset before ReqBTST_NSDL_CDSL is called.
        resp_count = 0
        ReqBTST_NSDL_CDSL()

    End Sub

    Private Sub GroupBox1_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupBox1.Enter

    End Sub
End Class
