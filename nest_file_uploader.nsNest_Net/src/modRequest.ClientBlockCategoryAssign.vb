' Turns each validated row on the upload form into a request message and queues it on the engine.
' Both functions read pipe-separated rows from lstValidationFine and advance the progress bar once
' per row. Each row fills an OMNM message with numbered fields, adds the source user id and an
' "index,count" position field, and is passed to oNestNexusEngine.addRq. The first function adds
' or removes a block for a client or dealer, optionally narrowed by exchange. The second assigns a
' category to a user, account, branch or client group. Neither sets a return value.
Imports com.prideren.omne
Imports com.prideren.omne.om
Imports nest_file_uploader.nsNest_Net.modDataset


Partial Module modRequest
#Region "BOE User"


#End Region

#Region "RMS Limits"

#End Region

#Region "Newly added"
    'this method block or unblock the Clients/Dealer at sub level
    'i.e. at General level or allowed segment level
    Public Function ReqAccountClientBlock(ByVal strBlock As String, ByVal strBlockType As String, ByVal strType As String)
        ' Cmd and rqobj go unchanged to every addRq call, so all rows share one callback object
        ' and context.
        Dim Cmd As New CRqCb
        Dim rqobj As New Object

        Dim Buff As String
        Dim clientDetails() As String
        Dim SubProgress As Double
        Dim Progress As Double
        Dim i, numOffsets As Integer
        Dim strreqtype As String

        ' Both values equal the row count; SubProgress is the total given to Progress_Bar with i +
        ' 1 as the step, so five rows report steps 1 through 5.
        numOffsets = theFileUploadForm.lstValidationFine.Items.Count
        SubProgress = theFileUploadForm.lstValidationFine.Items.Count

        For i = 0 To numOffsets - 1
            Buff = theFileUploadForm.lstValidationFine.Items(i)
            Progress_Bar(SubProgress, i + 1)
            ' Field 0 is the id, field 1 is optional, field 2 is always read, and fields 3 and 4
            ' depend on strBlock; a row with fewer than three fields fails at clientDetails(2).
            clientDetails = Split(Buff, "|")

            ' If strBlockType is neither "Block" nor "Unblock", strreqtype keeps the previous
            ' row's value, or Nothing on the first row.
            If strBlockType = "Block" Then
                strreqtype = "om_add_block"
            ElseIf strBlockType = "Unblock" Then
                strreqtype = "om_delete_block"
            End If

            Dim rq As New OMRequest(strreqtype)
            Dim nm As New OMNM(rq.OMgetRqMsg)

            ' With the checkbox on, the id is trimmed, upper-cased and suffixed, so " ab12 " with
            ' BrokerCode "X" becomes "AB12-X". Clients use tag 54001 and dealers use 31003; any
            ' other strType adds no id.
            If strType = "Client" Then
                If theFileUploadForm.chkPostFixBroker.Checked = True Then
                    nm.OMaddData(54001, Trim(UCase(clientDetails(0))) & "-" & BrokerCode)
                Else
                    nm.OMaddData(54001, Trim(UCase(clientDetails(0))))
                End If
            ElseIf strType = "Dealer" Then
                If theFileUploadForm.chkPostFixBroker.Checked = True Then
                    nm.OMaddData(31003, Trim(UCase(clientDetails(0))) & "-" & BrokerCode)
                Else
                    nm.OMaddData(31003, Trim(UCase(clientDetails(0))))
                End If
            End If

            ' Field 1 is sent only when non-blank, but field 2 is sent even when blank.
            If Trim(clientDetails(1)) <> "" Then
                nm.OMaddData(12003, Trim(clientDetails(1)))
            End If
            nm.OMaddData(64253, Trim(clientDetails(2)))


            If strBlock = "General" Then
                'This is for '''''System Level Block/Unblock'''''''''''''''''''''''''''''''''''''''''''''''''''''''
                If UBound(clientDetails) = 3 Then
                    nm.OMaddData(63001, Trim(clientDetails(3)))
                End If
            ElseIf strBlock = "nse" Then
                'This is for '''''NSE Block/Unblck'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                nm.OMaddData(63001, "nse_cm")

                ' With five fields, the pair picks the tag: both filled sends "f3-f4" under 63100,
                ' only field 3 sends tag 3, only field 4 sends tag 10610, and both blank add
                ' nothing beyond the exchange.
                If UBound(clientDetails) = 3 Then
                    nm.OMaddData(3, Trim(clientDetails(3)))
                ElseIf UBound(clientDetails) = 4 Then
                    If Trim(clientDetails(3)) <> "" And Trim(clientDetails(4)) <> "" Then
                        nm.OMaddData(63100, Trim(clientDetails(3)) & "-" & Trim(clientDetails(4)))
                    ElseIf Trim(clientDetails(3)) <> "" And Trim(clientDetails(4)) = "" Then
                        nm.OMaddData(3, Trim(clientDetails(3)))
                    ElseIf Trim(clientDetails(3)) = "" And Trim(clientDetails(4)) <> "" Then
                        nm.OMaddData(10610, Trim(clientDetails(4)))
                    End If
                End If

            ElseIf strBlock = "bse" Then
                'This is for '''''BSE Block/Unblck'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                nm.OMaddData(63001, "bse_cm")
                If UBound(clientDetails) = 3 Then
                    ' Single quotes are doubled so the scrip code stays inside the filter literal;
                    ' only a matching row sends its TradingSymbol under 63100, and an unknown code
                    ' adds nothing.
                    Dim dataRows() As DataRow = SCRIPmasTable.Select("Scripcode='" & Replace(Trim(clientDetails(3)), "'", "''") & "'")
                    If dataRows.Length > 0 Then
                        Dim TradingSymbol As String = SCRIPmasTable.Select("Scripcode='" & Replace(Trim(clientDetails(3)), "'", "''") & "'")(0).Item("TradingSymbol").ToString
                        nm.OMaddData(63100, Trim(TradingSymbol))
                    End If
                End If

            ElseIf strBlock = "nse_fo" Then
                'This is for '''''NSE FO Block/Unblck'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                nm.OMaddData(63001, "nse_fo")
                ' Four or more fields send field 3, but only exactly five fields also send field 4
                ' under 10106, so a sixth field drops field 4.
                If UBound(clientDetails) >= 3 Then
                    nm.OMaddData(3, Trim(clientDetails(3)))
                End If
                If UBound(clientDetails) = 4 Then
                    nm.OMaddData(10106, Trim(clientDetails(4)))
                End If
            End If


            nm.OMaddData(54247, Trim(SourceUserId))
            ' Block messages carry the current time as formatted by getDateBOE; the category
            ' messages below do not.
            nm.OMaddData(50100, getDateBOE(Now))

            ' Sends the zero-based row index and the total, e.g. "0,5" for the first of five rows.
            nm.OMaddData(32760, i & "," & numOffsets)
            oNestNexusEngine.addRq(nm, Cmd, rqobj)
            nm = Nothing
        Next
    End Function

    'this method assigns the RMS category to Users/Accounts/Branches/Client groups
    Public Function ReqCheckRMSCategoryAssign(ByVal strType As String)
        ' One callback object and context are shared by every row's addRq call.
        Dim CmdRMSLimit As New CRqCb
        Dim oContext As New Object

        Dim Buff As String
        Dim clientDetails() As String
        Dim SubProgress As Double
        Dim Progress As Double
        Dim i, numOffsets As Integer

        numOffsets = theFileUploadForm.lstValidationFine.Items.Count
        SubProgress = theFileUploadForm.lstValidationFine.Items.Count
        ' Unlike the block function, a single om_rms_limits_fu request is built before the loop,
        ' and each row gets a new message from it.
        Dim rq As New OMRequest("om_rms_limits_fu")

        For i = 0 To numOffsets - 1
            Buff = theFileUploadForm.lstValidationFine.Items(i)
            Progress_Bar(SubProgress, i + 1)
            clientDetails = Split(Buff, "|")

            Dim nm As New OMNM(rq.OMgetRqMsg)

            ' The id tag depends on strType: 31003 for User, 54001 for Account, 64053 for Branch
            ' and 64052 for ClientGroup. Client group ids keep their case, and any other strType
            ' adds no id.
            If strType = "User" Then
                If theFileUploadForm.chkPostFixBroker.Checked = True Then
                    nm.OMaddData(31003, Trim(UCase(clientDetails(0))) & "-" & BrokerCode)
                Else
                    nm.OMaddData(31003, Trim(UCase(clientDetails(0))))
                End If
            ElseIf strType = "Account" Then
                If theFileUploadForm.chkPostFixBroker.Checked = True Then
                    nm.OMaddData(54001, Trim(UCase(clientDetails(0))) & "-" & BrokerCode)
                Else
                    nm.OMaddData(54001, Trim(UCase(clientDetails(0))))
                End If
            ElseIf strType = "Branch" Then
                If theFileUploadForm.chkPostFixBroker.Checked = True Then
                    nm.OMaddData(64053, Trim(UCase(clientDetails(0))) & "-" & BrokerCode)
                Else
                    nm.OMaddData(64053, Trim(UCase(clientDetails(0))))
                End If
            ElseIf strType = "ClientGroup" Then
                If theFileUploadForm.chkPostFixBroker.Checked = True Then
                    nm.OMaddData(64052, Trim(clientDetails(0)) & "-" & BrokerCode)
                Else
                    nm.OMaddData(64052, Trim(clientDetails(0)))
                End If
            End If

            ' Field 1 is always sent under 13034 and suffixed with BrokerCode like the id, so
            ' every row needs at least two fields.
            If theFileUploadForm.chkPostFixBroker.Checked = True Then
                nm.OMaddData(13034, Trim(UCase(clientDetails(1))) & "-" & BrokerCode)
            Else
                nm.OMaddData(13034, Trim(UCase(clientDetails(1))))
            End If

            ' Fields 2 to 4 are optional; each is sent only when present and non-blank, under
            ' 10101, 63002 and 64030.
            If UBound(clientDetails) >= 2 Then
                If Trim(clientDetails(2)) <> "" Then
                    nm.OMaddData(10101, Trim(clientDetails(2)))
                End If
            End If

            If UBound(clientDetails) >= 3 Then
                If Trim(clientDetails(3)) <> "" Then
                    nm.OMaddData(63002, Trim(clientDetails(3)))
                End If
            End If

            If UBound(clientDetails) >= 4 Then
                If Trim(clientDetails(4)) <> "" Then
                    nm.OMaddData(64030, Trim(clientDetails(4)))
                End If
            End If

            nm.OMaddData(54247, Trim(SourceUserId))
            nm.OMaddData(32760, i & "," & numOffsets)
            oNestNexusEngine.addRq(nm, CmdRMSLimit, oContext)
            nm = Nothing
        Next
    End Function


#End Region

End Module
