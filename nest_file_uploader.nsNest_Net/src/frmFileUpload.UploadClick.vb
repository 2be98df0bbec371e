' Handles the Upload button of the file upload form. It resets the per-run state, and for some
' options it passes the file name to omUniqueFileUpload and waits for a reply. It then checks that
' validated rows exist for options that need them and dispatches on the trimmed option text to one
' or more request methods. Rows reach those methods through lstValidationFine and the shared
' File_To_DataTable, and failures come back through lstUpdationFailure, which drives the closing
' log lines and the tab switch. Replies reach the two waiting loops only through shared flags set
' outside this method while Application.DoEvents pumps messages, and contract-file flags such as
' boolContract must be set by an earlier load before the position-file options can run.
Imports System
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.IO.StringReader
Imports System.IO.StreamReader
Imports System.IO
Imports com.expertoffice.support
Imports System.Data.OleDb
Imports System.Threading
Imports nest_file_uploader.ClientPOA
Imports Microsoft.Office.Interop
Imports System.Runtime.InteropServices


Partial Public Class frmFileUpload

    ''' <summary>
    ''' Runs one complete upload for the option chosen in cboOptions and returns nothing; results
    ''' show up as log lines, entries in lstUpdationFailure, the MDI response box and the selected
    ''' tab. Both buttons are disabled on entry. Early exits restore them, though some restore only
    ''' Validate, and a completed run or the Catch path gives back only Validate, so Upload stays
    ''' off until other code enables it again.
    ''' </summary>
    Private Sub btnUpload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpload.Click
        ' An exception raised here or inside any request method this calls ends in the Catch
        ' below, which shows the message and skips the summary logging and the release of
        ' File_To_DataTable.
        Try
            Dim i As Integer
            ' number, a and investor_client are used only by the 'Investor Client Products
            ' Enabled' branch; number is a Double even though it holds a row count.
            Dim number As Double
            Dim a As Integer
            Dim j As Integer
            Dim investor_client As String
            ' iPrevRow is kept outside this method and is zeroed at the start of every run, so a
            ' value left by an earlier upload does not carry into this one.
            iPrevRow = 0

            ' resp_count is zeroed for the whole run; several branches zero it again immediately
            ' before their own request, so those branches start from zero even after the
            ' unique-file wait below.
            resp_count = 0

            ' Both buttons are disabled before the first DoEvents loop: Application.DoEvents
            ' processes queued clicks, so leaving them enabled would let a second upload or a
            ' validation start inside this one.
            btnUpload.Enabled = False
            cmdValidate.Enabled = False

            ' Failures from an earlier run are discarded here; the list is cleared a second time
            ' just before dispatch.
            lstUpdationFailure.Items.Clear()

            ' The MDI form's response text box is shown and emptied so it holds only text from
            ' this run; the list form of the response is hidden further down.
            theMDIform.txt_om_response.Visible = True

            theMDIform.txt_om_response.Text = ""

            ' str_filename_remarks and boolUniqueUploadResponse carry the reply to the unique-file
            ' request. They are reset before the request is sent so the wait below cannot be ended
            ' by a reply left over from an earlier upload.
            str_filename_remarks = ""
            boolUniqueUploadResponse = False

            ' The duplicate-file check applies only to options listed in ArrUniqueFileList. The
            ' option text is trimmed and upper-cased before the lookup, so the list must hold
            ' upper-case entries: a combo text of ' Holdings ' is looked up as 'HOLDINGS'.
            If ArrUniqueFileList.Contains(Trim(UCase(Me.cboOptions.Text))) Then
                ' Only the file name part of the browsed path is passed, so C:\in\pos.csv and
                ' D:\old\pos.csv are both sent as pos.csv.
                omUniqueFileUpload(Path.GetFileName(Me.txtBrowse.Text))

                ' Waits for the reply by pumping messages until boolUniqueUploadResponse becomes
                ' True, which only code outside this method can do. The loop has no time limit, so
                ' without a reply the run never moves past this point, though the form still
                ' repaints because of DoEvents.
                While (boolUniqueUploadResponse = False)
                    Application.DoEvents()
                End While

                ' Only this exact remark text blocks the upload; any other remark lets the run
                ' continue, and a remark that differs in spacing or case does not match.
                If (str_filename_remarks = "1831 - file already exists - ") Then
                    ' For a repeated file the user is told, the event is logged, both buttons are
                    ' given back and nothing is sent.
                    MsgBox("File " & Path.GetFileName(Me.txtBrowse.Text) & " is already uploaded once", MsgBoxStyle.Critical, "Nest_File_Uploader")
                    WriteLog(Path.GetFileName(Me.txtBrowse.Text) & " is already uploaded once", "")
                    btnUpload.Enabled = True
                    cmdValidate.Enabled = True
                    Exit Sub
                Else
                End If
            End If

            ' The product choice is written to both logs only when the product combo box is
            ' visible; its text is logged as shown, without trimming.
            If Me.cmbProductCode.Visible = True Then
                WriteLog(Trim(Me.cboOptions.Text) & ": Product selected is " & Me.cmbProductCode.Text, "")
                WritetoFullLog(Trim(Me.cboOptions.Text) & ": Product selected is " & Me.cmbProductCode.Text)
            End If

            ' Options in this list skip the row-count check entirely, because the empty Then
            ' branch falls through to a2. For any other option an enabled chkViewRows also skips
            ' the check; otherwise at least one validated row is required. The first nineteen
            ' labels are compared after Trim and the last six without it, so surrounding spaces on
            ' those six send them on to the other two tests.
            If Trim(Me.cboOptions.Text) = "Collateral Multiplier" _
            Or Trim(Me.cboOptions.Text) = "RMS Limits" _
            Or Trim(Me.cboOptions.Text) = "RMS Limits-UserId" _
            Or Trim(Me.cboOptions.Text) = "RMS Limits-Client Group Level" _
            Or Trim(Me.cboOptions.Text) = "RMS Limits-Branch Level" _
            Or Trim(Me.cboOptions.Text) = "RMS Limits-Broker Level" _
            Or Trim(Me.cboOptions.Text) = "Holdings" _
            Or Trim(Me.cboOptions.Text) = "Clear and Upload Holdings" _
            Or Trim(Me.cboOptions.Text) = "RMS Limits Multiplier" _
            Or Trim(Me.cboOptions.Text) = "RMS Limits Multiplier-UserId" _
            Or Trim(Me.cboOptions.Text) = "RMS Limits Multiplier-Client Group Level" _
            Or Trim(Me.cboOptions.Text) = "RMS Limits Multiplier-Branch Level" _
            Or Trim(Me.cboOptions.Text) = "RMS Limits Multiplier-Broker Level" _
            Or Trim(Me.cboOptions.Text) = "ISIN - Holdings" _
            Or Trim(Me.cboOptions.Text) = "Clear and Upload ISIN - Holdings" _
            Or Trim(Me.cboOptions.Text) = "RMS Exclution List - Append" _
            Or Trim(Me.cboOptions.Text) = "RMS Exclution List - Delete" _
            Or Trim(Me.cboOptions.Text) = "Holdings With Collateral Qty - ISIN" _
            Or Trim(Me.cboOptions.Text) = "Clear and Upload Holdings With Collateral Qty - ISIN" _
            Or Me.cboOptions.Text = "Holdings With Collateral Qty" _
            Or Me.cboOptions.Text = "Clear and Upload Holdings With Collateral Qty" _
            Or Me.cboOptions.Text = "OFS Add Company" _
            Or Me.cboOptions.Text = "OFS Modify Company" _
            Or Me.cboOptions.Text = "OFS Add Company Issue" _
            Or Me.cboOptions.Text = "OFS Modify Company Issue" _
            Then

            ElseIf Me.chkViewRows.Enabled = True Then
                ' Jumping to a2 has the same effect as falling through, but it bypasses the
                ' empty-list test, so an option can run with zero validated rows whenever
                ' chkViewRows is enabled.
                GoTo a2
            ElseIf Me.lstValidationFine.Items.Count <= 0 Then
                ' With no validated rows there is nothing to send: the user is told, both buttons
                ' are restored and the method ends before the progress bar is reset.
                MsgBox("No rows to upload", MsgBoxStyle.Critical, Nothing)
                btnUpload.Enabled = True
                cmdValidate.Enabled = True
                Exit Sub
            End If


' Every path that goes on to an upload arrives here, whether through the skip list, the
' chkViewRows jump or a passed row check.
a2:


            ' The progress bar is reset to an empty continuous 0 to 100 bar before any request
            ' runs. The Investor Client Products Enabled branch below calls Progress_Bar with the
            ' row count and the 1-based row number.
            Me.ProgressBar1.Minimum = 0
            Me.ProgressBar1.Maximum = 100
            Me.ProgressBar1.Value = 0
            Me.ProgressBar1.Style = ProgressBarStyle.Continuous

            ' Cleared again right before dispatch so the list holds only entries added while the
            ' request methods run, which is what the summary at the end counts.
            lstUpdationFailure.Items.Clear()

            ' ArrOMResponseCount may not exist yet. It is cleared only when it does, and it is
            ' left as Nothing otherwise.
            If ArrOMResponseCount Is Nothing = False Then
                ArrOMResponseCount.Clear()
            End If

            ' For the dealer and investor add or modify options and the offline-conversion option,
            ' each checked item in chkLstAttributesAction is appended to strNestAttributes.
            ' Nothing here empties strNestAttributes first, so the checked items are added after
            ' whatever it already holds.
            If Me.cboOptions.Text = "Dealer Information - Addition" _
               Or Me.cboOptions.Text = "Dealer Information - Modification" _
               Or Me.cboOptions.Text = "Investor Client - Addition" _
               Or Me.cboOptions.Text = "Investor Client - Modification" _
               Or Me.cboOptions.Text = "Convert Offline to Investor Client (Add Dealer)" Then
                For i = 0 To Me.chkLstAttributesAction.CheckedItems.Count - 1
                    strNestAttributes.Add(Me.chkLstAttributesAction.CheckedItems(i))
                Next
            End If


            ' LogBool is raised before any request method is called, so it is already True while
            ' they run.
            LogBool = True

            ' The list form of the MDI response is hidden while the text box form, shown above,
            ' displays this run's replies.
            theMDIform.lst_om_response.Visible = False


            With Me.cboOptions
                ' Dispatch compares the trimmed option text exactly with each label. Text that
                ' matches no label falls past the Select, sends nothing and reaches the summary
                ' with an empty failure list, so only the final bookkeeping runs.
                Select Case Trim(Me.cboOptions.Text)
                    Case ("Client Information - Add/Modify")
                        ' 'Add' is the only mode this form passes to AddModifyClntInformation.
                        AddModifyClntInformation("Add")

                    Case ("RMS Limits - ExchAcctId")
                        ReqRMSLimits_QUALATIA()

                    Case ("Client Position Information - NSEFO - ExchAcctId")
                        ReqClientPositionNSEFOJPM()


                    Case ("Client Information - Addition")
                        AddClientInformation("Add")

                    Case ("Client Information - Modification")
                        AddClientInformation("Modify")

                    ' Client records are sent first and the category clients second, within the
                    ' same click.
                    Case ("Client Information - Addition With Category")
                        AddClientInformationWithCategory("Add")
                        ReqRMSCategoryClients()


                    Case ("Client Segment Enabled")
                        ReqClientSegmentEnabled()

                    Case ("Incremental Client Segment Enabled")
                        ReqClientSegmentEnableDisable()

                    Case ("Client PCode")
                        AddClientPCode()

                    Case ("Client Products Enabled")
                        ReqClientProductsEnabled()


                    ' Both dealer-mapping options share ReqAssignAccountUser and differ only in
                    ' the argument: 'Assign' for the clear-and-assign option and 'Append' for the
                    ' plain one. resp_count is zeroed right before each.
                    Case ("Client : Dealer Mapping - Clear and Assign")
                        resp_count = 0

                        ReqAssignAccountUser("Assign")

                    Case ("Client : Dealer Mapping")
                        resp_count = 0

                        ReqAssignAccountUser("Append")

                        'Branch Assignment
                    Case ("Clientid - Target SubId")
                        resp_count = 0
                        ClientidTargetSubId()

                        'Client POA Information
                    Case ("Client POA Information")
                        ReqClientPOAInformation()

                        'FamilyId Modification
                    Case ("FamilyId Modification")
                        ReqFamilyIdModification()

                        'Dealer FirmId Mapping
                    Case ("Dealer FirmId Mapping")
                        ReqDealerFirmIdMapping()

                        'Client : Exch Client id Mapping
                    Case ("Client : Exch Client id Mapping")
                        ReqClientExchClientMapping()

                    Case ("Client UCC Mapping")
                        AddClientUCC()


                    Case ("Client : Delete")
                        ReqClientDelete()

                        'clientListDelete
                    Case ("Clients In Active Entity List")
                        ReqClientsInActiveEntityList()

                    Case ("Dealer : Delete")
                        ReqDealerDelete()


                    Case ("Investor Client : Delete")
                        ReqDealerInvestorClientDelete()

                        'convert offline to InvestorClient
                    Case ("Convert Offline to Investor Client (Add Dealer)")
                        ' Conversion is always sent with 'Add'; it is also one of the options
                        ' whose checked attributes were collected into strNestAttributes above.
                        ReqConvertOfflinetoInvestorClient("Add")


                        'Dealer
                    Case ("Dealer Information - Addition")
                        ' Dealer add and modify go through one method and differ only in the mode
                        ' string; strNestAttributes was filled above for both.
                        ReqDealerInformation("Add")

                    Case ("Dealer Information - Modification")
                        ReqDealerInformation("Modify")

                    Case ("Dealer Password Reset")
                        ReqDealerPasswordReset()

                    Case ("Dealer Segment Enabled")
                        ReqDealerSegment()

                    Case ("Dealer Products Enabled")
                        ReqDealerProductsEnabled()

                    Case ("Dealer : Order Type Enable")
                        ReqDealerOrderTypeEnabled()

                    Case ("Dealer 2FA Password")
                        resp_count = 0

                        ReqDealer2FAPwd()

                    ' Only the MODIFY form zeroes resp_count again here; ADD relies on the reset
                    ' made at the start of the run.
                    Case ("DP Master ADD")
                        ReqDPMaster("ADD")

                    Case ("DP Master MODIFY")
                        resp_count = 0

                        ReqDPMaster("MODIFY")

                        'Investor Client
                    Case ("Investor Client - Addition")

                        ReqInvestorClientInformation("Add")

                    Case ("Investor Client - Modification")
                        ReqInvestorClientInformation("Modify")

                    ' The MFSS variants use a separate method with the same Add or Modify argument
                    ' pattern as the plain investor client options.
                    Case ("Investor Client MFSS - Addition")

                        ReqInvestorClientInformation_MFSS("Add")

                    Case ("Investor Client MFSS - Modification")
                        ReqInvestorClientInformation_MFSS("Modify")

                    Case ("Investor Client Segment Enabling")
                        ' The client segment request goes before the dealer segment request, and
                        ' both run for this one option.
                        ReqSpeedInvestorClientSegment()
                        ReqSpeedInvDealerSegment()

                    Case ("Investor Client Products Enabled")

                        ' Any dataset kept from an earlier product upload is dropped before the
                        ' new requests run.
                        If Not InvestorClientDS Is Nothing Then
                            InvestorClientDS = Nothing
                        End If

                        ' product_cnt and number both hold the validated-row count, one as an
                        ' Integer and one as a Double.
                        Dim product_cnt As Integer
                        product_cnt = theFileUploadForm.lstValidationFine.Items.Count

                        a = 0
                        number = theFileUploadForm.lstValidationFine.Items.Count

                        ' The bar is advanced for row 1 of number before the first request is
                        ' sent.
                        Progress_Bar(number, a + 1)

                        ' Only the first validated row, index 0, is read here. If the list is
                        ' empty, which can happen when chkViewRows let the run skip the row check,
                        ' this indexer throws and the Catch shows the message.
                        investor_client = theFileUploadForm.lstValidationFine.Items(a)

                        ' The row index and row count are passed as one comma-joined string, so
                        ' with 5 validated rows both calls get '0,5'. The dealer products request
                        ' goes before the client products request, both for the same first row.
                        ReqInvDealerProductsEnabled(investor_client, a & "," & product_cnt)

                        ReqInvestorClientProducts(investor_client, a & "," & product_cnt)


                    Case ("Investor Client Branch Change")
                        ReqInvestorClientBranchChange()

                        'dealer Branch/Broker Change
                    Case ("Dealer Branch/Broker Change")


                        ReqDealerBranchBrokerChange()

                    Case ("Incremental Investor Client Products Enabled")
                        ReqIncrementalInvestorClientProductsEnabled()

                    Case ("Incremental Investor Client User Access Type")
                        ReqIncrementalInvestorClientUserAccessType()


                        '=== Fund Activity ===
                    Case ("Exercise Confirmation")
                        ReqExerciseConfirmation()


                    Case ("Fund Lien Upload")
                        ' The plain 'Fund Lien Upload' option is served by ReqPay_in alone; the
                        ' bank variant further down sends a longer sequence.
                        ReqPay_in()


                        '=== Client Margin
                    Case ("Client Margin")
                        resp_count = 0

                        ' Client and dealer margins use one method for full uploads and one for
                        ' incremental uploads, told apart by the key 'AccountId' or 'UserId'.
                        ' resp_count is zeroed before each of the four.
                        ReqAvailableMargin_Dataset("AccountId")

                    Case ("Incremental Client Margin")
                        resp_count = 0

                        ReqIncrementalAvailableMargin_Dataset("AccountId")

                        'Dealer  Margin
                    Case ("Dealer Margin")

                        resp_count = 0

                        ReqAvailableMargin_Dataset("UserId")


                    Case ("Incremental Dealer Margin")

                        resp_count = 0

                        ReqIncrementalAvailableMargin_Dataset("UserId")


                        ''' RMS Limits (Transact Set up)
                    Case ("RMS Limits")

                        ' The five RMS Limits options differ only in the level string passed:
                        ' 'AccountId', 'UserId', 'ClientGroup', 'BranchLevel' or 'Broker'. These
                        ' options and the multiplier ones below are all in the list that skips the
                        ' row-count check.
                        ReqRMSLimits_Dataset("AccountId")

                    Case ("RMS Limits-UserId")
                        ReqRMSLimits_Dataset("UserId")

                    Case ("RMS Limits-Client Group Level")
                        ReqRMSLimits_Dataset("ClientGroup")

                    Case ("RMS Limits-Branch Level")
                        ReqRMSLimits_Dataset("BranchLevel")

                    Case ("RMS Limits-Broker Level")
                        ReqRMSLimits_Dataset("Broker")

                    Case ("RMS Limits Multiplier")
                        ' The multiplier options reuse the same five level strings with
                        ' ReqRMSLimits_Mult.
                        ReqRMSLimits_Mult("AccountId")

                    Case ("RMS Limits Multiplier-UserId")
                        ReqRMSLimits_Mult("UserId")

                    Case ("RMS Limits Multiplier-Client Group Level")
                        ReqRMSLimits_Mult("ClientGroup")

                    Case ("RMS Limits Multiplier-Branch Level")
                        ReqRMSLimits_Mult("BranchLevel")

                    Case ("RMS Limits Multiplier-Broker Level")
                        ReqRMSLimits_Mult("Broker")


                        ' Category.

                    Case ("Add Category Details")

                        ' Adding and modifying category details share one method, selected by
                        ' 'Add' or 'Modify'.
                        ReqCategoryDetails("Add")

                    Case ("Modify Category Details")

                        ReqCategoryDetails("Modify")

                    Case ("Category Details - Custom Product Factors")

                        ReqCategoryDetailsCustomProductFactors()


                        'TransactSetupRMS
                    Case ("RMS Remarks/Amount")
                        ReqRMSRemarks()

                    Case ("RMS Holdings Max Collateral")
                        ReqRMSHoldingsMaxCollateral()

                    Case ("RSS Limits")
                        ReqRSSLimits()

                    Case ("RSS Scrip Group")
                        ReqRSSScripGroup()

                    Case ("Strategy RMS Limits Client")
                        ReqStrategyRMSLimitsClient()


                    Case ("Strategy RMS Limits Dealer")
                        ' Dealer and client-group limits share ReqStrategyRMSLimitsdealer, passed
                        ' lower-case 'dealer' or 'clientgroup'; client limits use their own method
                        ' above.
                        ReqStrategyRMSLimitsdealer("dealer")

                    Case ("Strategy RMS Limits Client Group")
                        ReqStrategyRMSLimitsdealer("clientgroup")

                    Case ("Strategy RMS Blocking Client")
                        ' All eight blocking and unblocking options share one method. The target
                        ' is passed in lower case, with an 'unblock_' prefix for the unblocking
                        ' forms; for example, 'Strategy RMS Unblocking Dealer' sends
                        ' 'unblock_dealer'.
                        ReqStrategyRMSblockingClient("client")

                    Case ("Strategy RMS Blocking Dealer")
                        ReqStrategyRMSblockingClient("dealer")

                    Case ("Strategy RMS Blocking Client Group")
                        ReqStrategyRMSblockingClient("clientgroup")

                    Case ("Strategy RMS Blocking Category")
                        ReqStrategyRMSblockingClient("category")

                    Case ("Strategy RMS Unblocking Client")
                        ReqStrategyRMSblockingClient("unblock_client")

                    Case ("Strategy RMS Unblocking Dealer")
                        ReqStrategyRMSblockingClient("unblock_dealer")

                    Case ("Strategy RMS Unblocking Client Group")
                        ReqStrategyRMSblockingClient("unblock_clientgroup")

                    Case ("Strategy RMS Unblocking Category")
                        ReqStrategyRMSblockingClient("unblock_category")

                    Case ("Strategy Add Scrip Group")
                        ReqStrategyAddScripGroup()
                    Case ("Strategy Assigning Scrip Group To Category")
                        ReqStrategyAssigningScripGroupToCategory()
                    Case ("Strategy Adding Allowed Groups")
                        ' The add option passes 'Adding' and the delete option passes 'Delete';
                        ' the called method receives those exact strings.
                        ReqStrategyAdd_DeleteAllowedgroup("Adding")
                    Case ("Strategy Deleting Allowed Groups")
                        ReqStrategyAdd_DeleteAllowedgroup("Delete")


                        'TRansact  GRS
                    Case ("GRS Limits-Broker")
                        ReqGRSLimits("Broker")

                    Case ("GRS Limits-Client Group Level")
                        ReqGRSLimits("clientgroup")

                    ' The dealer-wise and broker-wise scrip or group limit options call the same
                    ' method with no argument, so this call passes nothing that tells them apart.
                    Case ("DealerWise-ScripWise/GroupWise Limit")
                        ReqDealerBrokerWiseScripWiseGroupWise()


                    Case ("BrokerWise-ScripWise/GroupWise Limit")
                        ReqDealerBrokerWiseScripWiseGroupWise()

                        'Transact - Branch Adhoc Margin

                    Case ("Branch Adhoc Limit")
                        ReqBranchAdhocLimit()

                    Case ("Branch Adhoc To Client")
                        ReqBranchAdhocClient()

                    Case ("NRIBasketScrip")
                        ReqNRIBasketScrip()

                        '===PS03

                    Case ("PS03 File Upload-nfo")
                        ' Position files need their contract file loaded first, tracked here by
                        ' boolContract. When it is loaded, the _cf request goes first, then the
                        ' main request, then previous 'nse_fo' positions are cleared. When it is
                        ' not, only Validate is re-enabled before returning, so Upload stays
                        ' disabled.
                        If boolContract = True Then
                            ReqPS03File_cf()
                            ReqPS03File()
                            ReqRSClearPrevPosition("nse_fo")
                        Else
                            MsgBox("Upload the Contract.txt file")
                            cmdValidate.Enabled = True
                            Exit Sub
                        End If

                        '===PS04
                    Case ("PS04 File Upload-nfo")
                        ' Uses the same order and the same boolContract gate as the PS03 option
                        ' for this segment: _cf, then main, then the clear of previous 'nse_fo'
                        ' positions.
                        If boolContract = True Then
                            ReqPS04File_cf()
                            ReqPS04File()
                            ReqRSClearPrevPosition("nse_fo")
                        Else

                            MsgBox("Upload the Contract.txt file")
                            cmdValidate.Enabled = True
                            Exit Sub
                        End If

                        '===PS04 Client Wise
                    Case ("PS04 File Upload-nfo - Clientwise")
                        ' The clientwise PS04 option keeps the same order, the same gate and the
                        ' same 'nse_fo' clear.
                        If boolContract = True Then

                            ReqPS04File_clientwise_cf()
                            ReqPS04File_clientwise()
                            ReqRSClearPrevPosition("nse_fo")

                        Else

                            MsgBox("Upload the Contract.txt file")
                            cmdValidate.Enabled = True
                            Exit Sub
                        End If

                        '=================BSE FO PS03 File================

                    Case ("PS03 File Upload-BSEFO")
                        ' Gated on boolBFOContract; previous 'bse_fo' positions are cleared after
                        ' both requests.
                        If boolBFOContract = True Then
                            ReqBSEFOPS03File_cf()
                            ReqBSEFOPS03File()
                            ReqRSClearPrevPosition("bse_fo")
                        Else
                            MsgBox("Upload the BFO_Contract.csv file")
                            cmdValidate.Enabled = True
                            Exit Sub
                        End If

                    Case ("PS03 File Upload-BSE CS")
                        ' This branch and several below restore both buttons when the contract
                        ' file is missing, unlike the branches above, which restore only Validate.
                        ' No clear of previous positions follows the two requests for this option.
                        If boolContractBSECD = True Then
                            ReqBSECDSPS03File_cf()
                            ReqBSECDSPS03File()
                        Else
                            MsgBox("Upload the bsecd_contract.csv file", MsgBoxStyle.OkOnly, "Nest_File_Uploader")
                            btnUpload.Enabled = True
                            cmdValidate.Enabled = True
                            Exit Sub
                        End If

                    Case ("PS03 File Upload BINX")
                        ' Gated on boolBINXContract, with no previous-position clear after its two
                        ' requests.
                        If boolBINXContract = True Then
                            ReqBINXPS03File_cf()
                            ReqBINXPS03File()
                        Else
                            MsgBox("Upload the BINX.csv file", MsgBoxStyle.OkOnly, "Nest_File_Uploader")
                            btnUpload.Enabled = True
                            cmdValidate.Enabled = True
                            Exit Sub
                        End If

                    Case ("PS03 File Upload BSE-COM")
                        ' Gated on boolBCXCOContract; previous 'bse_com' positions are cleared
                        ' after both requests.
                        If boolBCXCOContract = True Then
                            ReqBCXPS03File_cf()
                            ReqBCXPS03File()
                            ReqRSClearPrevPosition("bse_com")
                        Else
                            MsgBox("Upload the BCX_CO_Contract.csv file", MsgBoxStyle.OkOnly, "Nest_File_Uploader")
                            btnUpload.Enabled = True
                            cmdValidate.Enabled = True
                            Exit Sub
                        End If

                    Case ("PS03 File Upload NSE-COM")
                        ' Gated on boolNSECOContract; previous 'nse_com' positions are cleared
                        ' after both requests.
                        If boolNSECOContract = True Then
                            ReqPS03File_nsecom_cf()
                            ReqPS03File_nsecom()
                            ReqRSClearPrevPosition("nse_com")
                        Else
                            MsgBox("Upload the co_contract.txt file", MsgBoxStyle.OkOnly, "Nest_File_Uploader")
                            btnUpload.Enabled = True
                            cmdValidate.Enabled = True
                            Exit Sub
                        End If

                    Case ("PS03 File Upload ncdex")

                        ' Gated on boolncdexContract; previous 'ncx_fo' positions are cleared
                        ' after both requests, and a missing file restores only Validate.
                        If boolncdexContract = True Then
                            ReqncdexPS03File_cf()
                            ReqncdexPS03File()
                            ReqRSClearPrevPosition("ncx_fo")
                        Else
                            MsgBox("Upload the ncdex_contract.txt file")
                            cmdValidate.Enabled = True
                            Exit Sub
                        End If

                        '===============MCX PS03 File============================
                    Case ("PS03 File Upload MCX")

                        ' The PS03 and PS04 options here share the boolmcxContract gate and the
                        ' 'mcx_fo' clear, and each uses its own pair of request methods.
                        If boolmcxContract = True Then
                            ReqmcxPS03File_cf()
                            ReqmcxPS03File()
                            ReqRSClearPrevPosition("mcx_fo")
                        Else
                            MsgBox("Upload the MCXScrips.bcp file")
                            cmdValidate.Enabled = True
                            Exit Sub
                        End If

                        '===============MCX PS04 File ===


                    Case ("PS04 File Upload MCX")

                        If boolmcxContract = True Then
                            ReqmcxPS04File_cf()
                            ReqmcxPS04File()
                            ReqRSClearPrevPosition("mcx_fo")
                        Else
                            MsgBox("Upload the MCXScrips.bcp file")
                            cmdValidate.Enabled = True
                            Exit Sub
                        End If


                    ' Gated on boolmcxsxContract; previous 'mcx_sx' positions are cleared after
                    ' both requests.
                    Case ("PS03 File Upload MCX-SX")
                        If boolmcxsxContract = True Then
                            ReqmcxsxPS03File_cf()
                            ReqmcxsxPS03File()
                            ReqRSClearPrevPosition("mcx_sx")
                        Else
                            MsgBox("Upload the MCXSXScrips.bcp file")
                            cmdValidate.Enabled = True
                            Exit Sub
                        End If

                    ' Gated on boolContractMCXFO; previous 'mcx_cmfo' positions are cleared after
                    ' both requests.
                    Case ("PS03 File Upload MCXSX-FO")
                        If boolContractMCXFO = True Then
                            ReqmcxsxfoPS03File_cf()
                            ReqmcxsxfoPS03File()
                            ReqRSClearPrevPosition("mcx_cmfo")
                        Else
                            MsgBox("Upload the MCXSXScrips.bcp file")
                            cmdValidate.Enabled = True
                            Exit Sub
                        End If

                        '==============CDE Position============
                    Case ("PS03 File Upload-CD")
                        ' Gated on boolContractCD; previous 'cde_fo' positions are cleared after
                        ' both requests.
                        If boolContractCD = True Then
                            ReqPS03CDFile_cf()
                            ReqPS03CDFile()
                            ReqRSClearPrevPosition("cde_fo")
                        Else
                            MsgBox("Upload the cd-Contract.txt file")
                            cmdValidate.Enabled = True
                            Exit Sub
                        End If

                        ' ==================DGCX Ps03 ===============

                    Case ("PS03 File Upload-DGCX")

                        ' Gated on boolContractDGCX; previous 'dgx_fo' positions are cleared after
                        ' both requests.
                        If boolContractDGCX = True Then
                            ReqPS03DGCXFile_cf()
                            ReqPS03DGCXFile()
                            ReqRSClearPrevPosition("dgx_fo")
                        Else
                            MsgBox("Upload the DGCX ContractMaster.csv file")
                            cmdValidate.Enabled = True
                            Exit Sub
                        End If

                        ' ==================ACE PS03=====================
                    Case ("PS03 File Upload ACE")
                        ' Here the order is reversed: the main request goes before the _cf
                        ' request, and 'ace_fo' positions are cleared last. The SGX, NMCE and ICEX
                        ' branches below also send the main request first.
                        If boolACEContract = True Then
                            ReqACEPS03File()
                            ReqACEPS03File_cf()
                            ReqRSClearPrevPosition("ace_fo")
                        Else
                            MsgBox("Upload the ACE contract file")
                            btnUpload.Enabled = True
                            cmdValidate.Enabled = True
                            Exit Sub
                        End If


                    ' This option has no contract-file gate, so both requests and the 'sgx_fo'
                    ' clear run unconditionally.
                    Case ("PS03 File Upload SGX")
                        ReqSGXPS03File()
                        ReqSGXPS03File_cf()
                        ReqRSClearPrevPosition("sgx_fo")


                        '===============NMCE PS03 File============================
                    Case ("PS03 File Upload NMCE")
                        ' Gated on boolNMCEContract, with no previous-position clear after the two
                        ' requests.
                        If boolNMCEContract = True Then
                            ReqnmcePS03File()
                            ReqnmcePS03File_cf()
                        Else
                            MsgBox("Upload the ncdex_contract.txt file", MsgBoxStyle.OkOnly, "Nest_File_Uploader")
                            btnUpload.Enabled = True
                            cmdValidate.Enabled = True
                            Exit Sub
                        End If

                    Case ("PS03 File Upload ICEX")
                        ' Gated on boolICEXContract; the main request goes before _cf, with no
                        ' previous-position clear.
                        If boolICEXContract = True Then
                            ReqICEXPS03File()
                            ReqICEXPS03File_cf()
                        Else
                            MsgBox("Upload the ICEX contract file", MsgBoxStyle.OkOnly, "Nest_File_Uploader")
                            btnUpload.Enabled = True
                            cmdValidate.Enabled = True
                            Exit Sub
                        End If

                        'PS05
                    Case "Client Position Information - NSEFO", "Client Position Information - CDS", _
                          "Client Position Information - MCX", "Client Position Information - NCDEX", _
                          "Client Position Information - MCX-SX", "Client Position Information - NSEL", _
                          "Client Position Information - MCXSX-FO", "Client Position Information - BSE-CS"
                        ' One request method serves all eight client-position options listed in
                        ' this case.
                        ReqClientPositionNSEFO()

                    Case "Client Position Information - NSE", "Client Position Information - MCXSX-CM"

                        ' The two options that share this case are told apart by re-reading
                        ' theFileUploadForm.cboOptions.Text without Trim, while the Select matched
                        ' the trimmed Me.cboOptions.Text. If the text has surrounding spaces,
                        ' neither inner test matches and nothing is sent. Each option has its own
                        ' master-file flag, boolSecurity or boolMCXSX_EQScrip.
                        If theFileUploadForm.cboOptions.Text = "Client Position Information - NSE" Then
                            If boolSecurity = True Then
                                ReqClientPositionNSE()
                            Else
                                MsgBox("Upload the nnf_security.dat file")
                                cmdValidate.Enabled = True
                                Exit Sub
                            End If
                        End If

                        If theFileUploadForm.cboOptions.Text = "Client Position Information - MCXSX-CM" Then
                            If boolMCXSX_EQScrip = True Then
                                ReqClientPositionNSE()
                            Else
                                MsgBox("Upload the MCX-SX-EQ_Scrips.bcp file")
                                cmdValidate.Enabled = True
                                Exit Sub
                            End If
                        End If

                    Case ("Client Position Information - DGCX")
                        ReqClientPositionDGCX()


                        'PS05 BSE
                    Case ("Client Position Information - BSE")
                        ReqClientPositionBSE()
                    Case ("Client Position Information - ACE")


                        'awaiting for message layout

                        ReqClientPositionACE()

                    Case ("Client Position Information - BSEFO")
                        ReqClientPositionBSEFO()


                        'Dealer - Client Position File
                    Case "Dealer-Client Position Information - NSEFO", _
                          "Dealer-Client Position Information - MCX", _
                          "Dealer-Client Position Information - MCX-SX", _
                          "Dealer-Client Position Information - CDS", _
                          "Dealer-Client Position Information - BSE-CS", _
                          "Dealer-Client Position Information - NCDEX", _
                          "Dealer-Client Position Information - MCXSX-FO"
                        ' Each dealer-client position option sends its main request and then its
                        ' _cf request, the reverse of the PS03 and PS04 order above. One pair of
                        ' methods serves all seven options in this case.
                        ReqDealerClientPositionNSEFO()
                        ReqDealerClientPositionNSEFO_cf()

                    ' These two options share one main and _cf pair and have no master-file check,
                    ' unlike the matching client-position case above.
                    Case "Dealer-Client Position Information - NSE", "Dealer-Client Position Information - MCXSX-CM"
                        ReqDealerClientPositionNSE()
                        ReqDealerClientPositionNSE_cf()

                    Case ("Dealer-Client Position Information - BSE")
                        ReqDealerClientPositionBSE()
                        ReqDealerClientPositionBSE_cf()
                    Case ("Dealer-Client Position Information - ACE")
                        'awaiting for message layout
                        ReqDealerClientPositionACE()
                        ReqDealerClientPositionACE_cf()

                    Case ("Dealer-Client Position Information - DGCX")
                        ReqDealerClientPositionDGCX()
                        ReqDealerClientPositionDGCX_cf()

                    Case ("AutoSqrExclClient")
                        ReqAutoSqrExclClient()

                    Case ("RMS Exclution List - Append")
                        ' Append and Delete share one method, and resp_count is zeroed first; both
                        ' options are in the list that skips the row-count check.
                        resp_count = 0

                        ReqRMSExclutionListAppendDelete("Append")

                    Case ("RMS Exclution List - Delete")
                        resp_count = 0

                        ReqRMSExclutionListAppendDelete("Delete")

                    Case ("Holdings")
                        ' Holdings uploads zero resp_count and repeat the reset of the MDI
                        ' response box, so it shows only this upload's replies.
                        resp_count = 0

                        theMDIform.txt_om_response.Visible = True

                        theMDIform.txt_om_response.Text = ""

                        ReqHoldings_Dataset()

                    Case ("Holdings - Mutual Fund")

                        theMDIform.txt_om_response.Visible = True

                        theMDIform.txt_om_response.Text = ""

                        ReqHoldingsMutualFund()

                    Case ("Clear and Upload Holdings - Mutual Fund")
                        ' Existing mutual fund holdings are cleared, then the same upload request
                        ' used by the plain option runs, with no wait between the two calls.
                        ReqClearHoldingsMutualFund()

                        ReqHoldingsMutualFund()

                    Case ("Holdings Mutual Fund - BSE STAR")
                        resp_count = 0

                        theMDIform.txt_om_response.Visible = True
                        theMDIform.txt_om_response.Text = ""

                        ReqHoldingsMutualFundBSESTAR()

                    Case ("Holdings - Mutual Fund ISIN")
                        ReqHoldingsMutualFund_dataset()

                    Case ("Clear and Upload Holdings - Mutual Fund ISIN")

                    Case ("Clear and Upload Holdings")
                        resp_count = 0
                        theMDIform.txt_om_response.Visible = True
                        theMDIform.txt_om_response.Text = ""

                        Dim temp_str As String = ""

                        ' fetche_config_value writes the setting into temp_str. Only the exact
                        ' value 'Y' turns on the extra prompt, so 'y', 'N' or any other value
                        ' skips it, and answering Yes adds the update-quantity clear before the
                        ' holdings clear.
                        fetche_config_value("CLEAR_HOLDINGS_UPDATE_QTY", temp_str)
                        If temp_str = "Y" Then
                            If MsgBox("Do you want to CLEAR HOLDINGS UPDATE QTY ALSO?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                                ReqClearHoldingsUpdateQty()
                            End If
                        End If

                        ' The clear request is followed by a fixed five-second sleep on the UI
                        ' thread before the re-upload. Nothing here confirms the clear finished,
                        ' and the form does not repaint during the pause.
                        ReqClearHoldings()
                        Threading.Thread.Sleep(5000)

                        ReqHoldings_Dataset()

                    Case ("T1 Holdings")
                        ReqBTST()

                    Case ("ISIN - Holdings")
                        resp_count = 0
                        ReqISINHoldings_Dataset()
                        ' File_To_DataTable is released right after the ISIN upload. This assumes
                        ' the request left it set, because a Nothing value here throws into the
                        ' Catch; once it is Nothing, the release at the end skips it.
                        File_To_DataTable.Dispose()
                        File_To_DataTable = Nothing

                    Case ("Clear and Upload ISIN - Holdings")
                        ' Clears holdings, sleeps a fixed five seconds, then runs the same ISIN
                        ' upload and table release as the option above.
                        ReqClearHoldings()
                        Threading.Thread.Sleep(5000)

                        resp_count = 0

                        ReqISINHoldings_Dataset()
                        File_To_DataTable.Dispose()
                        File_To_DataTable = Nothing


                    Case ("T1 ISIN - Holdings")
                        resp_count = 0
                        ReqISINT1Holdings_dataset()

                        File_To_DataTable.Dispose()
                        File_To_DataTable = Nothing

                    ' The DPID-keyed and AccountId-keyed update-quantity options use one method
                    ' and release File_To_DataTable afterwards.
                    Case "DPID-ISIN Holding Update Qty", "AccountId-ISIN Holding Update Qty"
                        resp_count = 0
                        ReqDPIDISINHoldingUpdateQty()
                        File_To_DataTable.Dispose()
                        File_To_DataTable = Nothing

                    Case ("Clear and Upload T1 ISIN - Holdings")
                        resp_count = 0

                        ' T1 holdings are cleared and a fixed five-second pause comes before the
                        ' upload; the table is left for the release at the end.
                        ReqClearT1Holdings()
                        Threading.Thread.Sleep(5000)

                        ReqISINT1Holdings_dataset()

                    Case ("Clear and Upload T1 Holdings")
                        ' The T1 clear and the ReqBTST request run back to back with no pause,
                        ' unlike the ISIN T1 option above.
                        ReqClearT1Holdings()

                        ReqBTST()

                    Case ("Holdings With Collateral Qty")
                        Dim upload_temp_str As String = ""

                        ' With UPLOAD_WITHOUT_TEMP_DATASET set to exactly 'Y', the direct request
                        ' is used and Exit Select leaves at once. Any other value zeroes
                        ' resp_count and uses the dataset request.
                        fetche_config_value("UPLOAD_WITHOUT_TEMP_DATASET", upload_temp_str)
                        If upload_temp_str = "Y" Then
                            ReqHoldingsCollateral1()
                            Exit Select
                        Else
                            resp_count = 0
                            ReqHoldingsCollateral1_dataset()
                        End If


                    Case ("Holdings With Collateral Qty - NSEL")
                        resp_count = 0
                        ReqHoldingsCollateral_NSEL()


                    Case ("Clear and Upload Holdings With Collateral Qty")
                        ' The clear-and-upload form pauses five seconds after the clear and then
                        ' reads the same setting. Its direct path calls ReqHoldingsCollateral
                        ' rather than the ReqHoldingsCollateral1 used by the plain option; its
                        ' dataset path is the same.
                        ReqClearHoldings()

                        Threading.Thread.Sleep(5000)
                        Dim upload_temp_str As String = ""

                        fetche_config_value("UPLOAD_WITHOUT_TEMP_DATASET", upload_temp_str)
                        If upload_temp_str = "Y" Then
                            ReqHoldingsCollateral()
                            Exit Select
                        Else
                            resp_count = 0

                            ReqHoldingsCollateral1_dataset()
                        End If


                    Case ("Holdings With Collateral Qty - ISIN")
                        resp_count = 0
                        ReqHoldingsCollateralISIN_dataset()


                    Case ("Clear and Upload Holdings With Collateral Qty - ISIN")
                        ' This option waits for confirmation. boolclearhold is set False before
                        ' the clear, so only a new reply can end the loop; the five-second sleep
                        ' runs first and blocks the UI, and the DoEvents loop after it has no time
                        ' limit.
                        boolclearhold = False
                        ReqClearHoldings()
                        Threading.Thread.Sleep(5000)

                        While boolclearhold = False
                            Application.DoEvents()
                        End While

                        ' The loop above can end only with boolclearhold True, so this test passes
                        ' whenever it is reached.
                        If boolclearhold = True Then
                            resp_count = 0

                            ReqHoldingsCollateralISIN_dataset()
                        End If

                    Case ("ISIN Holding - Segmentwise")
                        ' The add and incremental segmentwise holdings options use separate
                        ' methods, and resp_count is zeroed for each.
                        resp_count = 0
                        ReqISINHoldingSegmentwise_add()

                    Case ("ISIN Holding - Segmentwise - Incr")
                        resp_count = 0
                        ReqISINHoldingSegmentwise_modify()

                    Case ("ISIN Haircut - Segmentwise")
                        resp_count = 0
                        ReqISINHaircutSegmentwise()


                    Case ("Fund Lien Upload - Bank")
                        ' delete_lien_failure_count is zeroed along with resp_count, and then four
                        ' requests are sent in this fixed order: the 'Request_Sent' call, the
                        ' 'Success' call, the pay-in request and the lien delete.
                        resp_count = 0
                        delete_lien_failure_count = 0

                        ReqFundLienUploadBank("Request_Sent")
                        ReqFundLienUploadBank("Success")

                        ReqPay_in_FundLienUploadBank()

                        ReqDeleteLien()

                        'RMS Blocking/Unblocking
                    Case ("RMS Blocking/UnBlocking")
                        ReqRMSBlockingUnBlocking()

                    Case ("RMS Blocking/UnBlocking - Spread Order")
                        ReqRMSBlockingUnBlocking_SpreadOrder()

                        'Account/Client Block

                    Case ("Dealer Block")
                        ' Sixteen options map to one method with three strings: the segment
                        ' ('General', 'nse', 'bse' or 'nse_fo'), the action ('Block' or 'Unblock')
                        ' and the holder ('Dealer' or 'Client'). For example, 'Client BSE Unblock'
                        ' sends ('bse', 'Unblock', 'Client').
                        ReqAccountClientBlock("General", "Block", "Dealer")

                    Case ("Dealer NSE Block")
                        ReqAccountClientBlock("nse", "Block", "Dealer")

                    Case ("Dealer BSE Block")
                        ReqAccountClientBlock("bse", "Block", "Dealer")

                    Case ("Dealer NSE FO Block")
                        ReqAccountClientBlock("nse_fo", "Block", "Dealer")

                    Case ("Dealer Unblock")
                        ReqAccountClientBlock("General", "Unblock", "Dealer")

                    Case ("Dealer NSE Unblock")
                        ReqAccountClientBlock("nse", "Unblock", "Dealer")

                    Case ("Dealer BSE Unblock")
                        ReqAccountClientBlock("bse", "Unblock", "Dealer")

                    Case ("Dealer NSE FO Unblock")
                        ReqAccountClientBlock("nse_fo", "Unblock", "Dealer")

                    Case ("Client Block")
                        ReqAccountClientBlock("General", "Block", "Client")

                    Case ("Client NSE Block")
                        ReqAccountClientBlock("nse", "Block", "Client")

                    Case ("Client BSE Block")
                        ReqAccountClientBlock("bse", "Block", "Client")

                    Case ("Client NSE FO Block")
                        ReqAccountClientBlock("nse_fo", "Block", "Client")

                    Case ("Client Unblock")
                        ReqAccountClientBlock("General", "Unblock", "Client")

                    Case ("Client NSE Unblock")
                        ReqAccountClientBlock("nse", "Unblock", "Client")

                    Case ("Client BSE Unblock")
                        ReqAccountClientBlock("bse", "Unblock", "Client")

                    Case ("Client NSE FO Unblock")
                        ReqAccountClientBlock("nse_fo", "Unblock", "Client")

                        '  Categories

                    Case ("RMS Category Assign to Users")

                        ' The four category-assign options pass 'User', 'Account', 'Branch' or
                        ' 'ClientGroup' to one checking method.
                        ReqCheckRMSCategoryAssign("User")

                    Case ("RMS Category Assign to Account")

                        ReqCheckRMSCategoryAssign("Account")

                    Case ("RMS Category Assign to Branch")
                        ReqCheckRMSCategoryAssign("Branch")

                    Case ("RMS Category Assign to ClientGroup")
                        ReqCheckRMSCategoryAssign("ClientGroup")

                    Case ("Add RMS Scrip Group")
                        ReqAddRMSScripGroup()

                    Case ("Assign RMS Scrip Group")
                        ReqAssignRMSScripGroup()

                    Case ("Delete RMS Scrip Group")
                        ReqDeleteRMSScripGroup()

                        'Collateral Multiplier
                        'Single Collateral Value

                    Case ("Single Collateral Value")

                        ReqSingleCollateralValue()

                    Case ("Collateral Master")
                        ReqCollateralMaster()

                    Case ("Collateral Master ISIN")

                        ReqCollateralMasterISIN()


                        ' Collateral Multiplier
                    Case ("Collateral Multiplier")
                        ' Collateral Multiplier is in the list that skips the row-count check. The
                        ' ISIN form below is not, so it needs validated rows unless chkViewRows is
                        ' enabled.
                        ReqCollateralMultiplier_Dataset()

                        ' Collatral Multipulier ISIN
                    Case ("Collateral Multiplier ISIN")

                        ReqCollateralMultiplierISIN_Dataset()

                        ' ================= Notional Cash  Upload ==================
                    Case "Notional Cash", "Incremental Notional Cash"
                        ' Full and incremental notional cash share one dataset method after
                        ' resp_count is zeroed.
                        resp_count = 0
                        ReqNotionalCash_dataset()
                        ' =================Incremental AdhocMargin ==================
                    Case ("Incremental Adhoc Margin")
                        resp_count = 0
                        ReqIncrementalAdhocMargin()
                    Case ("Adhoc Margin")
                        resp_count = 0
                        ReqAdhocMargin()

                    Case ("Historical Average Volume")
                        ReqHistoricalVolume()

                        'scrip basket

                    Case ("BSE Scrip Basket")
                        ReqBSEScripBasket()

                    Case "NSE Scrip Basket", "MCXSX-CM Scrip Basket"
                        ' Two basket options share ReqNSEScripBasket with no argument, while the
                        ' four below pass an exchange tag to ReqNFOScripBasket.
                        ReqNSEScripBasket()

                    Case ("NFO Scrip Basket")
                        ReqNFOScripBasket("NFO")

                    Case ("MCX Scrip Basket")
                        ReqNFOScripBasket("MCX")

                    Case ("NCDEX Scrip Basket")
                        ReqNFOScripBasket("NCDEX")

                    Case ("NSEL Scrip Basket")
                        ReqNFOScripBasket("NSEL")

                    Case ("Scrip Basket")
                        ReqScripBasket()


                    Case ("Assign Scrip Baskets")

                        ReqAssignScripBasket()

                        ' Security RMS limit

                    Case ("Security Limits NSE")
                        ReqSecurityLimitsNSE()

                    Case ("Security Limits BSE")
                        ReqSecurityLimitsBSE()

                    Case ("Security Limits NSEFO")
                        ReqSecurityLimitsNSEFO()

                        ' PositionLimits
                    Case ("NSE Position Limits")

                        ReqPositionLimits("NSE")

                    Case ("BSE Position Limits")

                        ReqPositionLimits("BSE")


                    Case ("NFO Position Limits")

                        ReqPositionLimits("NFO")

                    Case ("NCDEX Position Limits")

                        ReqPositionLimits("NCDEX")

                    Case ("MCX Position Limits")

                        ReqPositionLimits("MCX")

                    Case ("CDS Position Limits")

                        ReqPositionLimits("CDS")

                        'Restricted ScripBasket : BSE

                    Case ("BSE Restricted Scrip Basket")

                        ReqBSERestrictedScripBasket()

                        'Restricted ScripBasket : NSE

                    Case ("NSE Restricted Scrip Basket")

                        ReqNSERestrictedScripBasket()

                        'Restricted ScripBasket : NFO

                    Case ("NFO Restricted Scrip Basket")

                        ReqNFORestrictedScripBasket("NFO")

                    Case ("Restricted Scrip Basket")

                        ' The generic restricted basket passes an empty tag to the same method
                        ' that the exchange-specific options use.
                        ReqNFORestrictedScripBasket("")

                    Case ("MCX Restricted Scrip Basket")

                        ReqNFORestrictedScripBasket("MCX")

                    Case ("NCDEX Restricted Scrip Basket")

                        ReqNFORestrictedScripBasket("NCDEX")

                    Case ("NSEL Restricted Scrip Basket")

                        ReqNFORestrictedScripBasket("NSEL")

                    Case ("Assign Restricted Scrip Baskets")

                        ReqAssignRestrictedScripBasket()

                    Case ("Price Range - NSE")
                        ReqPriceRange("NSE")

                    Case ("Price Range - BSE")
                        ReqPriceRange("BSE")

                    Case ("Price Range - NSEFO")
                        ReqPriceRange("NSEFO")

                    Case ("NSE Adhoc/Scrip Margin")
                        ReqScripMargin("NSE")

                    Case ("BSE Adhoc/Scrip Margin")
                        ReqScripMargin("BSE")

                    Case ("NFO Adhoc/Scrip Margin")
                        ' The NFO option passes 'NSEFO', not 'NFO', unlike the scrip-basket and
                        ' position-limit calls above.
                        ReqScripMargin("NSEFO")

                    Case ("NCDEX Adhoc/Scrip Margin")
                        ReqScripMargin("NCDEX")

                    Case ("MCX Adhoc/Scrip Margin")

                        ReqScripMargin("MCX")

                    Case ("CDS Adhoc/Scrip Margin")

                        ReqScripMargin("CDS")

                    Case ("NSEL Adhoc/Scrip Margin")

                        ReqScripMargin("NSEL")


                        ' Collateral Cap
                    Case ("Collateral Cap")

                        ' Collateral cap and both distribution-data options clear first and upload
                        ' immediately after, with no pause between the two calls.
                        ReqClearCollateralCap()
                        ReqCollateralCap()

                        ' Distribution Data
                    Case ("Distribution Data")

                        ReqClearDistributionData()
                        ReqDistributionData()

                    ' The ISIN form calls exactly the same two methods as the plain
                    ' distribution-data option.
                    Case ("Distribution Data ISIN")

                        ReqClearDistributionData()
                        ReqDistributionData()

                        'Research File
                    Case ("Add mrv Groups")
                        ReqAddMrvGroups()
                    Case ("Research File Upload")
                        ReqResearchFileUpload()

                    Case ("Add Branch")
                        ReqAddBranch()
                    Case ("Add Allowed Groups")
                        ReqAddAllowedGroups()
                    Case ("Delete Allowed Groups")
                        ReqDeleteAllowedGroups()
                    Case ("Exposure Margin")
                        ReqExposureMargin()
                    Case ("Exposure Margin - Extra")
                        ReqExposureMarginExtra()

                    Case ("Open Interest Limit - Expirywise")
                        ReqOpenInterestLimit("Expirywise")

                    Case ("Open Interest Limit - Symbolwise")
                        ReqOpenInterestLimit("Symbolwise")
                    Case ("Cancel Open Orders")
                        ReqCancelOpenOrders()
                    Case ("Cover Order Trigger Percentage - MCX")
                        ' Four options pass an exchange tag to ReqCoverOrderTriggerPercenatge and
                        ' the generic option passes an empty tag; two further options use
                        ' ReqCoverOrderTriggerPercenatgeNSEBSE.
                        ReqCoverOrderTriggerPercenatge("MCX")
                    Case ("Cover Order Trigger Percentage - NCDEX")
                        ReqCoverOrderTriggerPercenatge("NCDEX")
                    Case ("Cover Order Trigger Percentage - NFO")
                        ReqCoverOrderTriggerPercenatge("NFO")
                    Case ("Cover Order Trigger Percentage - CDS")
                        ReqCoverOrderTriggerPercenatge("CDS")
                    Case ("Cover Order Trigger Percentage - NSE")
                        ReqCoverOrderTriggerPercenatgeNSEBSE("NSE")
                    Case ("Cover Order Trigger Percentage - BSE")
                        ReqCoverOrderTriggerPercenatgeNSEBSE("BSE")
                    Case ("Cover Order Trigger Percentage")
                        ReqCoverOrderTriggerPercenatge("")
                    Case ("Open Order Quantity Limit")
                        ReqOpenOrderQuantityLimit()
                    Case ("Setting Throttle Limit")
                        ReqSettingThrottleLimit()

                    Case ("OFS Add Company")
                        ' The OFS company and issue options take 'Add' or 'Modify'. All four are
                        ' in the row-check skip list, where they are compared untrimmed.
                        ReqOFSAddModifyCompany("Add")

                    Case ("OFS Modify Company")
                        ReqOFSAddModifyCompany("Modify")

                    Case ("OFS Add Company Issue")
                        ReqOFSAddModifyCompanyIssue("Add")

                    Case ("OFS Modify Company Issue")
                        ReqOFSAddModifyCompanyIssue("Modify")

                    Case ("OFS Broker App Num Range")
                        ReqOFSBrokerAppNumRange()

                    Case ("OFS Broker Chq Num Range")
                        ReqOFSBrokerChqNumRange()

                    Case ("OFS Scrip Basket")
                        ReqOFSScripBasket()

                End Select

            End With


            ' Each failure entry is forwarded through ReqSendLog with the untrimmed option text
            ' and ': ' in front; for option 'RMS Limits' and entry 'X', the call receives 'RMS
            ' Limits: X'.
            If lstUpdationFailure.Items.Count > 0 Then
                For i = 0 To lstUpdationFailure.Items.Count - 1
                    ReqSendLog(Me.cboOptions.Text & ": " & lstUpdationFailure.Items(i))
                Next
            End If

            If lstUpdationFailure.Items.Count > 0 Then
                ' For the position-file, position-limit and order-quantity options listed here,
                ' the reported failure count is the list length divided by three and truncated: 7
                ' entries give 7/3 = 2.33, logged as 2, and 2 entries are logged as 0.
                If Trim(Me.cboOptions.Text) = "PS03 File Upload-nfo" _
                Or Trim(Me.cboOptions.Text) = "PS04 File Upload-nfo" _
                Or Trim(Me.cboOptions.Text) = "PS03 File Upload-CD" _
                Or Trim(Me.cboOptions.Text) = "PS03 File Upload ncdex" _
                Or Trim(Me.cboOptions.Text) = "PS03 File Upload MCX" _
                Or Trim(Me.cboOptions.Text) = "PS04 File Upload MCX" _
                Or Trim(Me.cboOptions.Text) = "PS03 File Upload MCX-SX" _
                Or Trim(Me.cboOptions.Text) = "PS03 File Upload-BSEFO" _
                Or Trim(Me.cboOptions.Text) = "PS03 File Upload-BSE CS" _
                Or Trim(Me.cboOptions.Text) = "PS03 File Upload ICEX" _
                Or Trim(Me.cboOptions.Text) = "Client Position Information - NSEFO" _
                Or Trim(Me.cboOptions.Text) = "Client Position Information - MCXSX-FO" _
                Or Trim(Me.cboOptions.Text) = "Client Position Information - NSE" _
                Or Trim(Me.cboOptions.Text) = "Client Position Information - MCXSX-CM" _
                Or Trim(Me.cboOptions.Text) = "Client Position Information - BSE" _
                Or Trim(Me.cboOptions.Text) = "Client Position Information - ACE" _
                Or Trim(Me.cboOptions.Text) = "Client Position Information - BSEFO" _
                Or Trim(Me.cboOptions.Text) = "Client Position Information - MCX" _
                Or Trim(Me.cboOptions.Text) = "Client Position Information - NSEL" _
                Or Trim(Me.cboOptions.Text) = "Client Position Information - MCX-SX" _
                Or Trim(Me.cboOptions.Text) = "Client Position Information - CDS" _
                Or Trim(Me.cboOptions.Text) = "Client Position Information - BSE-CS" _
                Or Trim(Me.cboOptions.Text) = "Client Position Information - NCDEX" _
                Or Trim(Me.cboOptions.Text) = "Dealer-Client Position Information - NSEFO" _
                Or Trim(Me.cboOptions.Text) = "Dealer-Client Position Information - MCXSX-FO" _
                Or Trim(Me.cboOptions.Text) = "Dealer-Client Position Information - NSE" _
                Or Trim(Me.cboOptions.Text) = "Dealer-Client Position Information - MCXSX-CM" _
                Or Trim(Me.cboOptions.Text) = "Dealer-Client Position Information - BSE" _
                Or Trim(Me.cboOptions.Text) = "Dealer-Client Position Information - ACE" _
                Or Trim(Me.cboOptions.Text) = "Dealer-Client Position Information - MCX" _
                Or Trim(Me.cboOptions.Text) = "Dealer-Client Position Information - MCX-SX" _
                Or Trim(Me.cboOptions.Text) = "Dealer-Client Position Information - CDS" _
                Or Trim(Me.cboOptions.Text) = "Dealer-Client Position Information - BSE-CS" _
                Or Trim(Me.cboOptions.Text) = "Dealer-Client Position Information - NCDEX" _
                Or Trim(Me.cboOptions.Text) = "Open Order Quantity Limit" _
                Or Trim(Me.cboOptions.Text) = "NFO Position Limits" _
                Or Trim(Me.cboOptions.Text) = "CDS Position Limits" _
                Or Trim(Me.cboOptions.Text) = "PS03 File Upload ACE" _
                Or Trim(Me.cboOptions.Text) = "PS03 File Upload SGX" _
                Or Trim(Me.cboOptions.Text) = "PS03 File Upload BINX" _
                Then
                    WriteLog("File Uploaded. But failed to update " & Math.Truncate(lstUpdationFailure.Items.Count / 3) & ". Pls Check the log.", "Error")
                End If
                ' For these options the raw entry count is reported. Options in neither list write
                ' no failure summary, although their failures were still forwarded above and the
                ' tab still switches.
                If Trim(Me.cboOptions.Text) = "AutoSqrExclClient" _
                Or Trim(Me.cboOptions.Text) = "Collateral Master" _
                Or Trim(Me.cboOptions.Text) = "Collateral Master ISIN" _
                Or Trim(Me.cboOptions.Text) = "Collateral Multiplier ISIN" _
                Or Trim(Me.cboOptions.Text) = "Holdings With Collateral Qty" _
                Or Trim(Me.cboOptions.Text) = "Single Collateral Value" _
                Or Trim(Me.cboOptions.Text) = "RMS Category Assign to Account" _
                Or Trim(Me.cboOptions.Text) = "RMS Category Assign to Users" _
                Or Trim(Me.cboOptions.Text) = "Add RMS Scrip Group" _
                Or Trim(Me.cboOptions.Text) = "Assign RMS Scrip Group" _
                Or Trim(Me.cboOptions.Text) = "Assign Scrip Baskets" _
                Or Trim(Me.cboOptions.Text) = "Security Limits NSE" _
                Or Trim(Me.cboOptions.Text) = "Security Limits BSE" _
                Or Trim(Me.cboOptions.Text) = "Security Limits NSEFO" _
                Or Trim(Me.cboOptions.Text) = "Historical Average Volume" _
                Or Trim(Me.cboOptions.Text) = "Cover Order Trigger Percentage - NCDEX" _
                Or Trim(Me.cboOptions.Text) = "Cover Order Trigger Percentage - MCX" _
                Or Trim(Me.cboOptions.Text) = "Cover Order Trigger Percentage - NFO" _
                Or Trim(Me.cboOptions.Text) = "Cover Order Trigger Percentage - NSE" _
                Or Trim(Me.cboOptions.Text) = "Cover Order Trigger Percentage - BSE" _
                Or Trim(Me.cboOptions.Text) = "Cover Order Trigger Percentage" _
                Then
                    WriteLog("File Uploaded. But failed to update " & lstUpdationFailure.Items.Count & ". Pls Check the log.", "Error")
                End If
                ' Any failure switches the form to the tab at index 2, the third tab.
                Me.TabControl1.SelectedIndex = 2
            ElseIf lstUpdationFailure.Items.Count = 0 Then
                ' With no failures, only these options log a success line, and it counts validated
                ' rows rather than server replies: 12 rows give 'File Uploaded.12 Rows Updated'.
                ' Every other option logs nothing at this point.
                If Trim(Me.cboOptions.Text) = "AutoSqrExclClient" _
                Or Trim(Me.cboOptions.Text) = "Collateral Multiplier ISIN" _
                Or Trim(Me.cboOptions.Text) = "Collateral Master ISIN" _
                Or Trim(Me.cboOptions.Text) = "Collateral Master" _
                Or Trim(Me.cboOptions.Text) = "Cover Order Trigger Percentage - MCX" _
                Or Trim(Me.cboOptions.Text) = "Cover Order Trigger Percentage - NCDEX" _
                Or Trim(Me.cboOptions.Text) = "Cover Order Trigger Percentage - NFO" _
                Or Trim(Me.cboOptions.Text) = "Cover Order Trigger Percentage - CDS" _
                Or Trim(Me.cboOptions.Text) = "Cover Order Trigger Percentage - NSE" _
                Or Trim(Me.cboOptions.Text) = "Cover Order Trigger Percentage - BSE" _
                Or Trim(Me.cboOptions.Text) = "Cover Order Trigger Percentage - NFO" _
                Or Trim(Me.cboOptions.Text) = "Cover Order Trigger Percentage - CDS" _
                Or Trim(Me.cboOptions.Text) = "Cover Order Trigger Percentage" _
                Then
                    WriteLog("File Uploaded." & Me.lstValidationFine.Items.Count & " Rows Updated", "Sucess")
                End If
            Else
                WriteLog("File Uploaded.", "")
            End If
            ' Only Validate is re-enabled after a completed run, so Upload stays disabled, and the
            ' progress bar goes back to zero.
            cmdValidate.Enabled = True
            Me.ProgressBar1.Value = 0


            ' Any table left by the request methods is cleared and disposed, then the reference is
            ' dropped so the next run starts without it. Branches that already set it to Nothing
            ' skip the clear and dispose.
            If Not File_To_DataTable Is Nothing Then
                File_To_DataTable.Clear()
                File_To_DataTable.Dispose()
            End If

            File_To_DataTable = Nothing

        Catch ex As Exception

            ' The message is shown and Validate is given back, as after a completed run. The
            ' progress bar and table are not reset on this path.
            MessageBox.Show(ex.Message)
            cmdValidate.Enabled = True
        End Try
    End Sub

End Class
