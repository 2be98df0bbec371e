' Builds account-update requests, one per uploaded client line, and queues each on
' oNestNexusEngine with a callback object and an empty context. Each line is split on "|": the
' client id comes first, followed by segment names, product codes or "segment,quantity" pairs.
' Segments maps those names to the codes that are sent. Lines come from the "FileRows" column of
' FilesTable when strAutoLoad is True, and from lstValidationFine otherwise. Every request also
' carries field 32760 with a running index and the total.
Imports com.prideren.omne.om
Imports System.Data.SqlClient

Module modRequest

    ''' <summary>
    ''' Queues one om_modify_account_fu request per line and stores the line count in om_count. For
    ''' example, with the broker box ticked and BrokerCode "B1", the line "ab12|NSE|MCX" sends 54001
    ''' "AB12-B1" and then 64021 "nse_cm" and "mcx_fo". progval is set only in the list branch, so
    ''' in auto-load mode Progress_Bar is given 0 as its total.
    ''' </summary>
    Public Function ReqClientSegmentEnabled()

        Dim omcb As New modCallBack.CRq_Cb
        Dim oContext As New Object
        Dim omreq As New OMRequest("om_modify_account_fu")
        Dim omrequest As OMRequest


        Dim arrseg() As String
        Dim progval As Double
        Dim drow() As DataRow
        Dim intCnt As Integer
        If strAutoLoad = True Then

            ' Select with no filter returns every row. ltotloopcount keeps that count for other
            ' code in the module to use.
            drow = FilesTable.Select

            ltotloopcount = drow.Length
            intCnt = drow.Length

        ElseIf strAutoLoad = False Then
            intCnt = theFileUploadForm.lstValidationFine.Items.Count

            progval = theFileUploadForm.lstValidationFine.Items.Count
        End If
        om_count = intCnt
        For i = 0 To intCnt - 1
            Progress_Bar(progval, i + 1)
            ' A new OMNM is built from the request template on each pass, so fields added for one
            ' client are not carried into the next.
            Dim omNM As New OMNM(omreq.OMgetRqMsg)
            Dim strData As String
            Dim intLoopCnt As Integer
            Dim strSegData As String
            If strAutoLoad = True Then
                strData = drow(i)("FileRows").ToString
            ElseIf strAutoLoad = False Then
                strData = theFileUploadForm.lstValidationFine.Items(i)
            End If
            arrseg = Split(strData, "|")

            If theFileUploadForm.chkPostFixBroker.Checked = True Then
                omNM.OMaddData(54001, Trim(UCase(arrseg(0))) & "-" & BrokerCode)
            Else
                omNM.OMaddData(54001, Trim(UCase(arrseg(0))))
            End If
            ' A line with no "|" at all, such as "AB12", has UBound 0 and sends a single 64021
            ' value of "0". "AB12|" has UBound 1 with an empty field, so it sends no 64021 at all.
            If UBound(arrseg) = 0 Then
                omNM.OMaddData(64021, CStr(0))

            End If

            For intLoopCnt = 1 To UBound(arrseg)
                If Trim(arrseg(intLoopCnt)) <> "" Then
                    strSegData = Segments(Trim(arrseg(intLoopCnt)))

                    omNM.OMaddData(64021, strSegData)
                End If
            Next
            omNM.OMaddData(54247, Trim(SourceUserId))
            ' Sends the upper-cased id, the zero-based index and the total. The first of three
            ' lines gives "AB12,0,3".
            omNM.OMaddData(32760, Trim(UCase(arrseg(0))) & "," & i & "," & intCnt)
            omrequest = oNestNexusEngine.addRq(omNM, omcb, oContext)
            omNM = Nothing
        Next

    End Function

    ''' <summary>
    ''' Sends om_append_user_acct_data_fu requests from list items only. For "AB12|NSE,100|MCX,50"
    ''' it adds 64021 "nse_cm" with 63076 "100", then 64021 "mcx_fo" with 63076 "50". Every field
    ''' after the id must contain a comma, because arrseg1(1) is read without a check. Blank fields
    ''' are not skipped here.
    ''' </summary>
    Public Function ReqClientSegmentEnableDisable()

        Dim omcb As New modCallBack.CRqCb
        Dim oContext As New Object

        Dim arrseg() As String

        Dim lngClntId As Long
        Dim omreq As New OMRequest("om_append_user_acct_data_fu")
        ' lngClntId holds the number of list items, not a client id.
        lngClntId = theFileUploadForm.lstValidationFine.Items.Count
        Dim arrseg1() As String
        Dim seg As String
        Dim strqty As String
        Dim intLoopCnt As Integer
        Dim strdata As String
        Dim progval As Double

        progval = theFileUploadForm.lstValidationFine.Items.Count
        For j = 0 To lngClntId - 1
            Progress_Bar(progval, j + 1)

            Dim omNM As New OMNM(omreq.OMgetRqMsg)

            strdata = theFileUploadForm.lstValidationFine.Items(j)

            arrseg = Split(strdata, "|")
            omNM.OMaddData(54247, Trim(SourceUserId))

            If theFileUploadForm.chkPostFixBroker.Checked = True Then
                omNM.OMaddData(54001, Trim(UCase(arrseg(0))) & "-" & BrokerCode)
            Else
                omNM.OMaddData(54001, Trim(UCase(arrseg(0))))
            End If

            For intLoopCnt = 1 To UBound(arrseg)
                arrseg1 = Split(arrseg(intLoopCnt), ",")
                seg = Segments(Trim(arrseg1(0)))
                strqty = arrseg1(1)
                omNM.OMaddData(64021, seg)
                omNM.OMaddData(63076, strqty)
            Next
            ' Here the client id in 32760 is upper-cased. ReqAutoClientSegmentEnabled only trims
            ' it.
            omNM.OMaddData(32760, Trim(UCase(arrseg(0))) & "," & j & "," & theFileUploadForm.lstValidationFine.Items.Count)
            Dim omrequest As OMRequest
            omrequest = oNestNexusEngine.addRq(omNM, omcb, oContext)
            omNM = Nothing
        Next

    End Function
    ''' <summary>
    ''' Has no progress bar, no broker postfix and no 54247 field, and reads at most fields 1 to 7
    ''' of a line. Anything after the seventh segment is dropped.
    ''' </summary>
    Public Function ReqAutoClientSegmentEnabled()

        Dim omcb As New modCallBack.CRqCb
        Dim oContext As New Object
        Dim omreq As New OMRequest("om_modify_account_fu")
        Dim omrequest As OMRequest


        Dim arrseg() As String

        Dim intCnt As Integer
        Dim drow() As DataRow
        If strAutoLoad = True Then
            drow = FilesTable.Select
            ltotloopcount = drow.Length
            ' intCnt is the last index here, not the count. That is why the loop runs To intCnt
            ' and the total is sent as intCnt + 1.
            intCnt = drow.Length - 1
        ElseIf strAutoLoad = False Then
            intCnt = theFileUploadForm.lstValidationFine.Items.Count - 1
        End If
        For i = 0 To intCnt
            Dim strData As String
            Dim omNM As New OMNM(omreq.OMgetRqMsg)
            If strAutoLoad = True Then
                strData = drow(i)("FileRows").ToString
            ElseIf strAutoLoad = False Then
                strData = theFileUploadForm.lstValidationFine.Items(i)
            End If
            arrseg = Split(strData, "|")
            ' The client id is sent trimmed but not upper-cased, unlike 54001 below, with index
            ' and total after it, as CRqCb does sums on the part after the first comma.
            omNM.OMaddData(32760, Trim(arrseg(0)) & "," & i & "," & (intCnt + 1))

            omNM.OMaddData(54001, Trim(UCase(arrseg(0))))
            Dim seg As String
            ' Each of the seven blocks checks UBound before indexing, so a short line such as
            ' "AB12|NSE" stops after field 1. Empty fields are skipped.
            If UBound(arrseg) >= 1 Then
                If Trim(arrseg(1)) <> "" Then
                    seg = Segments(Trim(arrseg(1)))
                    omNM.OMaddData(64021, seg)
                End If
            End If
            If UBound(arrseg) >= 2 Then
                If Trim(arrseg(2)) <> "" Then
                    seg = Segments(Trim(arrseg(2)))
                    omNM.OMaddData(64021, seg)
                End If
            End If

            If UBound(arrseg) >= 3 Then
                If Trim(arrseg(3)) <> "" Then
                    seg = Segments(Trim(arrseg(3)))
                    omNM.OMaddData(64021, seg)
                End If
            End If

            If UBound(arrseg) >= 4 Then
                If Trim(arrseg(4)) <> "" Then
                    seg = Segments(Trim(arrseg(4)))
                    omNM.OMaddData(64021, seg)
                End If
            End If

            If UBound(arrseg) >= 5 Then
                If Trim(arrseg(5)) <> "" Then
                    seg = Segments(Trim(arrseg(5)))
                    omNM.OMaddData(64021, seg)
                End If
            End If

            If UBound(arrseg) >= 6 Then
                If Trim(arrseg(6)) <> "" Then
                    seg = Segments(Trim(arrseg(6)))
                    omNM.OMaddData(64021, seg)
                End If
            End If

            If UBound(arrseg) >= 7 Then
                If Trim(arrseg(7)) <> "" Then
                    seg = Segments(Trim(arrseg(7)))
                    omNM.OMaddData(64021, seg)
                End If
            End If
            omrequest = oNestNexusEngine.addRq(omNM, omcb, oContext)
            omNM = Nothing
        Next





    End Function
    ''' <summary>
    ''' Product codes are sent trimmed as 64030 without any mapping, and blank fields are skipped.
    ''' </summary>
    Public Function ReqClientProductsEnabled()
        Dim omcb As New modCallBack.CRqCb
        Dim oContext As New Object
        Dim lngClntId As Integer
        Dim progval As Double
        Dim omreq As New OMRequest("om_modify_account_fu")
        Dim omrequest As OMRequest
        Dim arrseg() As String
        Dim j As Integer

        ' lngClntId is the item count, used as both the loop bound and the progress total.
        lngClntId = theFileUploadForm.lstValidationFine.Items.Count
        progval = theFileUploadForm.lstValidationFine.Items.Count
        For j = 0 To lngClntId - 1
            Progress_Bar(progval, j + 1)
            Dim omNM As New OMNM(omreq.OMgetRqMsg)

            Dim strData As String
            Dim strdata1 As String

            strData = theFileUploadForm.lstValidationFine.Items(j)
            arrseg = Split(strData, "|")
            If theFileUploadForm.chkPostFixBroker.Checked = True Then
                omNM.OMaddData(54001, Trim(UCase(arrseg(0))) & "-" & BrokerCode)
            Else
                omNM.OMaddData(54001, Trim(UCase(arrseg(0))))

            End If

            Dim intLoopCnt As Integer
            For intLoopCnt = 1 To UBound(arrseg)

                If Trim(arrseg(intLoopCnt)) <> "" Then

                    omNM.OMaddData(64030, Trim(arrseg(intLoopCnt)))
                End If
            Next
            omNM.OMaddData(54247, Trim(SourceUserId))
            ' Unlike the segment requests, the client id is not included, so the value is only
            ' "index,total", such as "2,5" for the third of five lines.
            omNM.OMaddData(32760, CStr(j) & "," & lngClntId)
            omrequest = oNestNexusEngine.addRq(omNM, omcb, oContext)
            omNM = Nothing
        Next

    End Function
    ''' <summary>
    ''' Maps upload segment names to the codes sent in 64021, matching the trimmed text exactly.
    ''' "NSEFO" and "NFO" both give "nse_fo", and "MCXSX-EQ" and "MCXSX-CM" both give "mcx_cm". A
    ''' name not listed, including a lower-case "nse", leaves the result unassigned, so Nothing is
    ''' returned.
    ''' </summary>
    Private Function Segments(ByVal strSeg As String) As String
        Select Case strSeg
            Case "NSE"
                Segments = "nse_cm"
            Case "BSE"
                Segments = "bse_cm"
            Case "NSEFO", "NFO"
                Segments = "nse_fo"
            Case "NCDEX"
                Segments = "ncx_fo"
            Case "MCX"
                Segments = "mcx_fo"
            Case "BFO"
                Segments = "bse_fo"
            Case "N-SPOT"
                Segments = "ncx_sm"
            Case "IPO"
                Segments = "nse_ipo"
            Case "CDS"
                Segments = "cde_fo"
            Case "DGCX"
                Segments = "dgx_fo"
            Case "MFSS"
                Segments = "nse_mf"
            Case "MCXSX"
                Segments = "mcx_sx"
            Case "USE"
                Segments = "use_fo"
            Case "NSEL"
                Segments = "nsel_sm"
            Case "ICEX"
                Segments = "icx_fo"
            Case "MCXSX-EQ", "MCXSX-CM"
                Segments = "mcx_cm"
            Case "MCXSX-FO"
                Segments = "mcx_cmfo"
            Case "ACE"
                Segments = "ace_fo"
            Case "SLBM"
                Segments = "nse_slb"
            Case "BCD"
                Segments = "bcs_fo"
            Case "BSE-IPO"
                Segments = "bse_ipo"
            Case "BSEMF"
                Segments = "bse_mf"
            Case "NMCE"
                Segments = "nmc_fo"
            Case "BSE-COM"
                Segments = "bse_com"
            Case "NSE-COM"
                Segments = "nse_com"
            Case "BINX"
                Segments = "binx_fo"
        End Select
    End Function
    ''' <summary>
    ''' Looks up a row of default_settingTable by its header. On a match, it overwrites both ByRef
    ''' arguments with the stored header and value. If there is no match, both arguments are left as
    ''' passed. Errors are shown in a message box instead of being raised to the caller.
    ''' </summary>
    Public Function fetche_config_value(ByRef strheader As String, ByRef strvalue As String)
        Try
            Dim drow() As DataRow
            ' Single quotes are doubled so that a header like O'Neil becomes 'O''Neil' and still
            ' forms a valid filter expression.
            drow = default_settingTable.Select("header='" & Replace(Trim(strheader), "'", "''") & "'")
            ' Only the first matching row is used if several share a header.
            If drow.Length > 0 Then
                strheader = drow(0)("header").ToString()
                strvalue = drow(0)("value").ToString

            End If

        Catch ex As Exception
            MsgBox("fetche_config_value " & ex.Message)
        End Try
    End Function

End Module
