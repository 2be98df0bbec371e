Imports System.IO

Partial Public Class frmFileUpload
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Validate: reads the browsed file as the chosen type and runs that type's validator. A line
    ''' type checks every line (the file has no header) and lists the lines without errors; a table
    ''' type reads the lines after the header into File_To_DataTable, its validator marks the failed
    ''' rows VALIDATE_ERROR and the other rows are listed. A type without a validator passes its
    ''' rows. Upload is enabled when rows passed; a maker over the type's row limit needs the
    ''' checker's approval first.
    ''' </summary>
    Private Sub cmdValidate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdValidate.Click
        Dim sType As String = Trim(cboOptions.Text)
        Dim fLine As Action(Of String, Integer) = Nothing
        Dim fTable As Action = Nothing
        ' a table type's file columns (Copy_FileToDataTable) and table columns (Create_FileToDataTable)
        Dim iCols As Integer = -1, iTableCols As Integer = -1
        Dim sAcct As String = ""
        ' reads the browsed file into a table of iFile file columns (iTable if the table needs more)
        Dim fLoad As Action(Of Integer, Integer) = Sub(iFile, iTable)
                                                        Create_FileToDataTable(Math.Max(iFile, iTable))
                                                        Copy_FileToDataTable(iFile, "|", 0)
                                                    End Sub
        ' the segmentwise validators list their errors in ErrorListTable, which the error list then shows
        Dim fErrorList As Action(Of Action) = Sub(fCheck)
                                                  ErrorListDS = New DataSet("ErrorList")
                                                  ErrorListTable = ErrorListDS.Tables.Add("ErrorList")
                                                  CreateErrorList()
                                                  fCheck()
                                                  ErrorListmappingValidationError()
                                              End Sub
        Try
            btnUpload.Enabled = False
            lstValidationFine.Items.Clear()
            lstValidationError.DataSource = Nothing
            lstValidationError.Items.Clear()
            lstUpdationFailure.Items.Clear()
            ArrValidationFine.Clear()
            lValidateErrorCount = 0
            iDataRow = 0
            om_count = 0
            Select Case sType
                Case "Client Information - Addition" : fLine = Sub(s, i) CheckAccountAdd(s, i, iErrorRow)
                Case "Client Information - Modification" : fLine = Sub(s, i) CheckAccountModify(s, i, iErrorRow)
                Case "Client Information - Add/Modify" : fLine = Sub(s, i) CheckAccountAddModify(s, i, iErrorRow)
                Case "Client Information - Addition With Category" : fLine = Sub(s, i) CheckAccountAddWithCategory(s, i, iErrorRow)
                Case "Client Segment Enabled" : fLine = Sub(s, i) CheckClientSegmentEnabled(s, i, iErrorRow)
                Case "Incremental Client Segment Enabled" : fLine = Sub(s, i) CheckIncrementalClientSegmentEnabled(s, i, iErrorRow)
                Case "Client PCode" : fLine = Sub(s, i) CheckPCode(s, i, iErrorRow)
                Case "Client Products Enabled" : fLine = Sub(s, i) CheckClientProductEnabled(s, i, iErrorRow)
                Case "Client : Dealer Mapping", "Client : Dealer Mapping - Clear and Assign" : fLine = Sub(s, i) CheckClientDealerMapping(s, i, iErrorRow)
                Case "Client : Exch Client id Mapping" : fLine = Sub(s, i) CheckClientExchClientMapping(s, i, iErrorRow)
                Case "Client : Delete" : fLine = Sub(s, i) CheckClientDelete(s, i, iErrorRow)
                Case "Dealer : Delete" : fLine = Sub(s, i) CheckDealerDelete(s, i, iErrorRow)
                Case "Investor Client : Delete" : fLine = Sub(s, i) CheckInvestorClientDealerDelete(s, i, iErrorRow)
                Case "Clients In Active Entity List" : fLine = Sub(s, i) CheckClientsInActiveEntityList(s, i, iErrorRow)
                Case "Client UCC Mapping" : fLine = Sub(s, i) CheckUCCMapping(s, i, iErrorRow)
                Case "Client POA Information" : fLine = Sub(s, i) CheckClientPOAInformation(s, i, iErrorRow)
                Case "FamilyId Modification" : fLine = Sub(s, i) CheckFamilyIdModification(s, i, iErrorRow)
                Case "Dealer FirmId Mapping" : fLine = Sub(s, i) CheckDealerFirmIdMapping(s, i, iErrorRow)
                Case "Dealer Information - Addition" : fLine = Sub(s, i) CheckDealerAdd(s, i, iErrorRow)
                Case "Dealer Information - Modification" : fLine = Sub(s, i) CheckDealerModify(s, i, iErrorRow)
                Case "Dealer Password Reset" : fLine = Sub(s, i) CheckDealerPwdReset(s, i, iErrorRow)
                Case "Dealer Segment Enabled" : fLine = Sub(s, i) CheckDealerSegmentEnabled(s, i, iErrorRow)
                Case "Dealer Products Enabled" : fLine = Sub(s, i) CheckDealerProductEnabled(s, i, iErrorRow)
                Case "Dealer : Order Type Enable" : fLine = Sub(s, i) CheckDealerOrderType(s, i, iErrorRow)
                Case "Dealer Branch/Broker Change" : fLine = Sub(s, i) CheckDealerBranchBrokerChange(s, i, iErrorRow)
                Case "DP Master ADD", "DP Master MODIFY" : fLine = Sub(s, i) CheckDPMaster(s, i, iErrorRow)
                Case "Convert Offline to Investor Client (Add Dealer)" : fLine = Sub(s, i) CheckConvertOfflineToInvestorClient(s, i, iErrorRow)
                Case "Investor Client - Addition" : fLine = Sub(s, i) CheckInvestorClient(s, i, iErrorRow)
                Case "Investor Client - Modification" : fLine = Sub(s, i) CheckInvestorClientModify(s, i, iErrorRow)
                Case "Investor Client Segment Enabling" : fLine = Sub(s, i) CheckInvestorClientSegemnt(s, i, iErrorRow)
                Case "Investor Client Products Enabled", "Incremental Investor Client Products Enabled" : fLine = Sub(s, i) CheckInvestorClientProductEnabled(s, i, iErrorRow)
                Case "Investor Client Branch Change" : fLine = Sub(s, i) CheckInvestorClientBranchChange(s, i, iErrorRow)
                Case "Incremental Investor Client User Access Type" : fLine = Sub(s, i) CheckInvestorClientUserAccessTypeEnabled(s, i, iErrorRow)
                Case "Exercise Confirmation" : fLine = Sub(s, i) CheckExerciseConfirmation(s, i, iErrorRow)
                Case "Add Category Details" : fLine = Sub(s, i) CheckCategoryDetails(s, i, iErrorRow, "Add")
                Case "Modify Category Details" : fLine = Sub(s, i) CheckCategoryDetails(s, i, iErrorRow, "Modify")
                Case "Category Details - Custom Product Factors" : fLine = Sub(s, i) CheckCategoryDetailsCustomProducts(s, i, iErrorRow, "Modify")
                Case "RMS Remarks/Amount" : fLine = Sub(s, i) CheckRMSRemarks(s, i, iErrorRow)
                Case "RMS Limits - ExchAcctId" : fLine = Sub(s, i) CheckRMSLimitsQUALATIA(s, i, iErrorRow, sAcct, "AccountId")
                Case "RMS Holdings Max Collateral" : fLine = Sub(s, i) CheckRMSHoldingsMaxCollateral(s, i, iErrorRow)
                Case "RMS Blocking/UnBlocking" : fLine = Sub(s, i) CheckRMSBlockUnBlock(s, i, iErrorRow)
                Case "RMS Blocking/UnBlocking - Spread Order" : fLine = Sub(s, i) CheckRMSBlockUnBlock_SpreadOrder(s, i, iErrorRow)
                Case "RMS Category Assign to Account" : fLine = Sub(s, i) CheckRMSCategoryAssign("Account", s, i, iErrorRow)
                Case "RMS Category Assign to Users" : fLine = Sub(s, i) CheckRMSCategoryAssign("User", s, i, iErrorRow)
                Case "RMS Category Assign to Branch" : fLine = Sub(s, i) CheckRMSCategoryAssign("Branch", s, i, iErrorRow)
                Case "RMS Category Assign to ClientGroup" : fLine = Sub(s, i) CheckRMSCategoryAssign("ClientGroup", s, i, iErrorRow)
                Case "Add RMS Scrip Group" : fLine = Sub(s, i) CheckAddRMSScripGroup(s, i, iErrorRow)
                Case "Assign RMS Scrip Group" : fLine = Sub(s, i) CheckAssignRMSScripGroup(s, i, iErrorRow)
                Case "Delete RMS Scrip Group" : fLine = Sub(s, i) CheckDeleteRMSScripGroup(s, i, iErrorRow)
                Case "Single Collateral Value" : fLine = Sub(s, i) CheckSingleCollateralValue(s, i, iErrorRow)
                Case "Branch Adhoc Limit" : fLine = Sub(s, i) CheckBranchAdhocLimit(s, i, iErrorRow)
                Case "Branch Adhoc To Client" : fLine = Sub(s, i) CheckBranchAdhocClient(s, i, iErrorRow)
                Case "NRIBasketScrip" : fLine = Sub(s, i) CheckNRIBasketScrip(s, i, iErrorRow)
                Case "RSS Limits" : fLine = Sub(s, i) CheckRSSLimits(s, i, iErrorRow)
                Case "RSS Scrip Group" : fLine = Sub(s, i) CheckRSSScripGroup(s, i, iErrorRow)
                Case "DealerWise-ScripWise/GroupWise Limit", "BrokerWise-ScripWise/GroupWise Limit" : fLine = Sub(s, i) CheckDealerBrokerScripGroup(s, i, iErrorRow)
                Case "Client Position Information - NSEFO", "Client Position Information - CDS", "Client Position Information - MCX", "Client Position Information - NCDEX", _
                     "Client Position Information - MCX-SX", "Client Position Information - NSEL", "Client Position Information - MCXSX-FO", "Client Position Information - BSE-CS"
                    fLine = Sub(s, i) CheckClientPositionNSEFO(s, i, iErrorRow)
                Case "Client Position Information - NSE", "Client Position Information - MCXSX-CM" : fLine = Sub(s, i) CheckClientPositionNSE(s, i, iErrorRow)
                Case "Client Position Information - BSE" : fLine = Sub(s, i) CheckClientPositionBSE(s, i, iErrorRow)
                Case "Client Position Information - ACE" : fLine = Sub(s, i) CheckClientPositionACE(s, i, iErrorRow)
                Case "Client Position Information - BSEFO" : fLine = Sub(s, i) CheckClientPositionBSEFO(s, i, iErrorRow)
                Case "Client Position Information - DGCX" : fLine = Sub(s, i) CheckClientPositionDGCX(s, i, iErrorRow)
                Case "Client Position Information - NSEFO - ExchAcctId" : fLine = Sub(s, i) CheckClientPositionNSEFOJPM(s, i, iErrorRow, sAcct)
                Case "Dealer-Client Position Information - NSEFO", "Dealer-Client Position Information - MCX", "Dealer-Client Position Information - MCX-SX", "Dealer-Client Position Information - CDS", _
                     "Dealer-Client Position Information - BSE-CS", "Dealer-Client Position Information - NCDEX", "Dealer-Client Position Information - MCXSX-FO"
                    fLine = Sub(s, i) CheckDealerClientPositionNSEFO(s, i, iErrorRow)
                Case "Dealer-Client Position Information - NSE", "Dealer-Client Position Information - MCXSX-CM" : fLine = Sub(s, i) CheckDealerClientPositionNSE(s, i, iErrorRow)
                Case "Dealer-Client Position Information - BSE" : fLine = Sub(s, i) CheckDealerClientPositionBSE(s, i, iErrorRow)
                Case "Dealer-Client Position Information - ACE" : fLine = Sub(s, i) CheckDealerClientPositionACE(s, i, iErrorRow)
                Case "Dealer-Client Position Information - DGCX" : fLine = Sub(s, i) CheckDealerClientPositionDGCX(s, i, iErrorRow)
                Case "AutoSqrExclClient" : fLine = Sub(s, i) CheckAutoSqrExclClient(s, i, iErrorRow)
                Case "Collateral Master" : fLine = Sub(s, i) CheckCollateralMaster(s, i, iErrorRow)
                Case "Collateral Master ISIN" : fLine = Sub(s, i) CheckCollateralMasterISIN(s, i, iErrorRow)
                Case "Collateral Multiplier ISIN" : fLine = Sub(s, i) CheckCollateralMultiplierISIN(s, i, iErrorRow)
                Case "Collateral Cap" : fLine = Sub(s, i) CheckCollateralCap(s, i, iErrorRow)
                Case "Holdings - Mutual Fund", "Clear and Upload Holdings - Mutual Fund" : fLine = Sub(s, i) CheckHoldingsMF(s, i, iErrorRow)
                Case "Holdings Mutual Fund - BSE STAR" : fLine = Sub(s, i) CheckHoldingsMFBSESTAR(s, i, iErrorRow)
                Case "T1 Holdings", "Clear and Upload T1 Holdings" : fLine = Sub(s, i) CheckBTST(s, i, iErrorRow)
                Case "BSE Scrip Basket" : fLine = Sub(s, i) CheckBSEScripBasket(s, i, iErrorRow)
                Case "OFS Scrip Basket" : fLine = Sub(s, i) CheckOFSScripBasket(s, i, iErrorRow)
                Case "NSE Scrip Basket", "MCXSX-CM Scrip Basket" : fLine = Sub(s, i) CheckNSEScripBasket(s, i, iErrorRow)
                Case "NFO Scrip Basket", "MCX Scrip Basket", "NCDEX Scrip Basket", "NSEL Scrip Basket" : fLine = Sub(s, i) CheckNFOScripBasket(s, i, iErrorRow)
                Case "Scrip Basket" : fLine = Sub(s, i) CheckScripBasket(s, i, iErrorRow)
                Case "Assign Scrip Baskets" : fLine = Sub(s, i) CheckAssignScripBaskets(s, i, iErrorRow)
                Case "NSE Restricted Scrip Basket" : fLine = Sub(s, i) CheckNSERestricteScripBasket(s, i, iErrorRow)
                Case "BSE Restricted Scrip Basket" : fLine = Sub(s, i) CheckBSERestricteScripBasket(s, i, iErrorRow)
                Case "NFO Restricted Scrip Basket", "MCX Restricted Scrip Basket", "NCDEX Restricted Scrip Basket", "NSEL Restricted Scrip Basket", "Restricted Scrip Basket"
                    fLine = Sub(s, i) CheckNFORestricteScripBasket(s, i, iErrorRow)
                Case "Assign Restricted Scrip Baskets" : fLine = Sub(s, i) CheckAssignRestrictedScripBasket(s, i, iErrorRow)
                Case "Security Limits NSE" : fLine = Sub(s, i) CheckSecurityLimitsNSE(s, i, iErrorRow)
                Case "Security Limits BSE" : fLine = Sub(s, i) CheckSecurityLimitsBSE(s, i, iErrorRow)
                Case "Security Limits NSEFO" : fLine = Sub(s, i) CheckSecurityLimitsNSEFO(s, i, iErrorRow)
                Case "NSE Position Limits" : fLine = Sub(s, i) CheckPositionLimitsNSE(s, i, iErrorRow)
                Case "BSE Position Limits" : fLine = Sub(s, i) CheckPositionLimitsBSE(s, i, iErrorRow)
                Case "NFO Position Limits", "NCDEX Position Limits", "MCX Position Limits", "CDS Position Limits" : fLine = Sub(s, i) CheckPositionLimitsNFO(s, i, iErrorRow)
                Case "NSE Adhoc/Scrip Margin", "BSE Adhoc/Scrip Margin", "NFO Adhoc/Scrip Margin", "NCDEX Adhoc/Scrip Margin", "MCX Adhoc/Scrip Margin", "CDS Adhoc/Scrip Margin", "NSEL Adhoc/Scrip Margin"
                    ' the exchange as ReqScripMargin takes it: NSE, BSE, NSEFO, NCDEX, MCX, CDS, NSEL
                    Dim sExch As String = Replace(Split(sType, " ")(0), "NFO", "NSEFO")
                    fLine = Sub(s, i) CheckScripMargin(s, i, iErrorRow, sExch)
                Case "Price Range - NSE", "Price Range - BSE", "Price Range - NSEFO" : fLine = Sub(s, i) CheckPriceRange(s, i, iErrorRow, Mid(sType, 15))
                Case "Open Interest Limit - Expirywise", "Open Interest Limit - Symbolwise" : fLine = Sub(s, i) CheckOpenInterestLimit(s, i, iErrorRow, Mid(sType, 23))
                Case "Cover Order Trigger Percentage - NSE" : fLine = Sub(s, i) CheckCoverOrderTriggerPercenatgeNSE(s, i, iErrorRow)
                Case "Cover Order Trigger Percentage - BSE" : fLine = Sub(s, i) CheckCoverOrderTriggerPercenatgeBSE(s, i, iErrorRow)
                Case "Cover Order Trigger Percentage - MCX", "Cover Order Trigger Percentage - NCDEX", "Cover Order Trigger Percentage - NFO", "Cover Order Trigger Percentage - CDS", "Cover Order Trigger Percentage"
                    fLine = Sub(s, i) CheckCoverOrderTriggerPercenatge(s, i, iErrorRow)
                Case "Open Order Quantity Limit" : fLine = Sub(s, i) CheckOpenOrderQuantityLimit(s, i, iErrorRow)
                Case "Exposure Margin - Extra" : fLine = Sub(s, i) CheckExposureMarginExtra(s, i, iErrorRow)
                Case "Historical Average Volume" : fLine = Sub(s, i) CheckHistoricalAverageVolume(s, i, iErrorRow)
                Case "Setting Throttle Limit" : fLine = Sub(s, i) CheckSettingThrottleLimit(s, i, iErrorRow)
                Case "Cancel Open Orders" : fLine = Sub(s, i) CheckCancelOpenOrders(s, i, iErrorRow)
                Case "Distribution Data" : fLine = Sub(s, i) CheckDistributionData(s, i, iErrorRow)
                Case "Distribution Data ISIN" : fLine = Sub(s, i) CheckDistributionDataISIN(s, i, iErrorRow)
                Case "Add mrv Groups" : fLine = Sub(s, i) CheckAddmrvGroups(s, i, iErrorRow)
                Case "Research File Upload" : fLine = Sub(s, i) CheckResearchFileUpload(s, i, iErrorRow)
                Case "Add Branch" : fLine = Sub(s, i) CheckAddBranch(s, i, iErrorRow)
                Case "Add Allowed Groups" : fLine = Sub(s, i) CheckAddAllowedGroups(s, i, iErrorRow)
                Case "Delete Allowed Groups" : fLine = Sub(s, i) CheckDeleteAllowedGroups(s, i, iErrorRow)

                ' table types: the columns of the file, the validator, and more table columns where
                ' the validator or the request writes beyond the file's
                Case "Clientid - Target SubId" : iCols = 2 : fTable = Sub() CheckClientidTargetSubId()
                Case "Dealer 2FA Password" : iCols = 3 : fTable = Sub() CheckDealer2FA_Pwd_Dataset()
                Case "Investor Client MFSS - Addition" : iCols = 102 : fTable = Sub() CheckInvestorClient_MFSS("Add")
                Case "Investor Client MFSS - Modification" : iCols = 102 : fTable = Sub() CheckInvestorClient_MFSS("Modify")
                Case "Fund Lien Upload" : iCols = 4 : fTable = Sub() chkPayInAmount()
                Case "Fund Lien Upload - Bank" : iCols = 9 : fTable = Sub() FundLienUploadBank()
                Case "Client Margin" : iCols = 4 : fTable = Sub() CheckAvailableMargin_Dataset("AccountId")
                Case "Dealer Margin" : iCols = 4 : fTable = Sub() CheckAvailableMargin_Dataset("UserId")
                Case "Incremental Client Margin", "Incremental Dealer Margin" : iCols = 4
                Case "Notional Cash" : iCols = 4 : fTable = Sub() CheckNotionalCash_dataset()
                Case "Incremental Notional Cash" : iCols = 4 : fTable = Sub() CheckIncrementalNotionalCash()
                Case "Adhoc Margin" : iCols = 4 : fTable = Sub() CheckAdhocMargin()
                Case "Incremental Adhoc Margin" : iCols = 5 : fTable = Sub() CheckIncrementalAdhocMargin()
                Case "RMS Limits", "RMS Limits-UserId", "RMS Limits-Client Group Level", "RMS Limits-Branch Level", "RMS Limits-Broker Level", _
                     "RMS Limits Multiplier", "RMS Limits Multiplier-UserId", "RMS Limits Multiplier-Client Group Level", "RMS Limits Multiplier-Branch Level", "RMS Limits Multiplier-Broker Level"
                    ' the level as ReqRMSLimits_Dataset and ReqRMSLimits_Mult take it
                    Dim sLevel As String = "AccountId"
                    If InStr(sType, "-UserId") > 0 Then sLevel = "UserId"
                    If InStr(sType, "-Client Group") > 0 Then sLevel = "ClientGroup"
                    If InStr(sType, "-Branch") > 0 Then sLevel = "BranchLevel"
                    If InStr(sType, "-Broker") > 0 Then sLevel = "Broker"
                    If InStr(sType, "Multiplier") > 0 Then
                        iCols = 76 : fTable = Sub() CheckRMSLimitsMult(sLevel)
                    Else
                        iCols = 54 : fTable = Sub() CheckRMSLimits_Dataset(sLevel)
                    End If
                Case "Strategy RMS Limits Client" : iCols = 5 : fTable = Sub() checkStrategyRMSLimitsClient()
                Case "Strategy RMS Limits Dealer", "Strategy RMS Limits Client Group" : iCols = 4 : fTable = Sub() checkStrategyRMSLimitsDealer()
                Case "Strategy RMS Blocking Client", "Strategy RMS Blocking Dealer", "Strategy RMS Blocking Client Group", "Strategy RMS Blocking Category", _
                     "Strategy RMS Unblocking Client", "Strategy RMS Unblocking Dealer", "Strategy RMS Unblocking Client Group", "Strategy RMS Unblocking Category"
                    iCols = 10 : fTable = Sub() checkStrategyRMSBlockUnBlock()
                Case "Strategy Add Scrip Group" : iCols = 9 : fTable = Sub() checkStrategyAddScripGroup()
                Case "Strategy Assigning Scrip Group To Category" : iCols = 1 : fTable = Sub() checkStrategyAssigningScripGroupToCategory()
                Case "Strategy Adding Allowed Groups", "Strategy Deleting Allowed Groups" : iCols = 9 : fTable = Sub() checkStrategyAdd_DeleteAllowedGroups()
                Case "GRS Limits-Broker", "GRS Limits-Client Group Level" : iCols = 9 : fTable = Sub() checkGRSLimits()
                Case "RMS Exclution List - Append", "RMS Exclution List - Delete" : iCols = 1 : fTable = Sub() CheckRMSExclutionListAppendDelete()
                Case "Collateral Multiplier" : iCols = 5 : fTable = Sub() CheckCollateralMultiplier_dataset()
                Case "Holdings", "Clear and Upload Holdings" : iCols = 10 : iTableCols = 13 : fTable = Sub() CheckHoldings_Dataset()
                Case "ISIN - Holdings", "Clear and Upload ISIN - Holdings" : iCols = 12 : fTable = Sub() CheckISINHoldings_Dataset()
                Case "T1 ISIN - Holdings", "Clear and Upload T1 ISIN - Holdings" : iCols = 12 : fTable = Sub() CheckBTSTHoldingsCollateralISIN_Dataset()
                Case "DPID-ISIN Holding Update Qty", "AccountId-ISIN Holding Update Qty" : iCols = 7 : iTableCols = 8 : fTable = Sub() CheckDPIDISINHoldingUpdateQty()
                Case "Holdings With Collateral Qty", "Clear and Upload Holdings With Collateral Qty"
                    ' btnUpload sends the listed lines, not the table, when UPLOAD_WITHOUT_TEMP_DATASET is Y
                    Dim sWithoutTable As String = ""
                    fetche_config_value("UPLOAD_WITHOUT_TEMP_DATASET", sWithoutTable)
                    If sWithoutTable = "Y" Then
                        fLine = Sub(s, i) CheckHoldingsCollateral(s, i, iErrorRow)
                    Else
                        iCols = 17 : iTableCols = 19 : fTable = Sub() CheckHoldingsCollateral_Dataset()
                    End If
                Case "Holdings With Collateral Qty - ISIN", "Clear and Upload Holdings With Collateral Qty - ISIN" : iCols = 16 : fTable = Sub() CheckHoldingsCollateralISIN_Dataset()
                Case "Holdings With Collateral Qty - NSEL" : iCols = 9 : fTable = Sub() CheckHoldingsCollateral_NSEL()
                Case "ISIN Haircut - Segmentwise" : iCols = 6 : fTable = Sub() CheckHaircutSegmentwiseISIN_Dataset(New DataView(File_To_DataTable, "", "Column0", DataViewRowState.CurrentRows))
                Case "ISIN Holding - Segmentwise - Incr"
                    iCols = 9 : fTable = Sub() fErrorList(Sub() CheckHoldingsSegmentwiseISIN_Dataset(New DataView(File_To_DataTable, "", "Column0,Column2", DataViewRowState.CurrentRows)))
                Case "ISIN Holding - Segmentwise"
                    ' two stages: the file's rows (a leading field, then the upload's fields) are checked
                    ' and the good ones merged by account and ISIN into tmp\holding_segmentwise*.txt,
                    ' which is then read in the upload's layout (iCols 14); the merged lines carry no
                    ' codes, so the checked rows' codes (columns 8 to 10) go to columns 11 to 13 by ISIN
                    iCols = 10
                    fTable = Sub()
                                 fErrorList(Sub() CheckHoldingsSegmentwiseISIN_Dataset_temp(New DataView(File_To_DataTable, "", "Column3", DataViewRowState.CurrentRows)))
                                 Dim oCodes As New Dictionary(Of String, Object())
                                 For Each oRow As DataRow In File_To_DataTable.Rows
                                     oCodes(Trim(oRow(3))) = {oRow(8), oRow(9), oRow(10)}
                                 Next
                                 CheckHoldingsSegmentwiseISIN_group(New DataView(File_To_DataTable, "", "Column1,Column3", DataViewRowState.CurrentRows))
                                 Dim sBrowsed As String = txtBrowse.Text
                                 txtBrowse.Text = sAppPath & "tmp\holding_segmentwise" & twoDigit(DateAndTime.Day(Now)) & "-" & twoDigit(Month(Now)) & "-" & Mid(Year(Now), 3) & ".txt"
                                 iCols = 14
                                 fLoad(iCols, -1)
                                 txtBrowse.Text = sBrowsed
                                 For Each oRow As DataRow In File_To_DataTable.Rows
                                     If oCodes.ContainsKey(Trim(oRow(2))) Then
                                         For j As Integer = 0 To 2 : oRow(11 + j) = oCodes(Trim(oRow(2)))(j) : Next
                                     End If
                                 Next
                             End Sub
                Case "OFS Add Company" : iCols = 13 : fTable = Sub() Check_OFS_Add_Modify_Company("Add")
                Case "OFS Modify Company" : iCols = 13 : fTable = Sub() Check_OFS_Add_Modify_Company("Modify")
                Case "OFS Add Company Issue" : iCols = 35 : fTable = Sub() Check_OFS_Add_Modify_Company_Issue("Add")
                Case "OFS Modify Company Issue" : iCols = 35 : fTable = Sub() Check_OFS_Add_Modify_Company_Issue("Modify")
                Case "OFS Broker App Num Range" : iCols = 4 : fTable = Sub() OFSBrokerAppNumRange()
                Case "OFS Broker Chq Num Range" : iCols = 4 : fTable = Sub() OFSBrokerChqNumRange()
            End Select

            ' View Rows lists a table's valid rows again; btnUpload skips its empty-list check for it
            chkViewRows.Visible = iCols >= 0
            chkViewRows.Enabled = iCols >= 0
            If iCols >= 0 Then
                fLoad(iCols, iTableCols)
                If fTable IsNot Nothing Then fTable()
                If File_To_DataTable IsNot Nothing Then
                    For Each oRow As DataRow In File_To_DataTable.Rows
                        If oRow(0) <> "VALIDATE_ERROR" Then ArrValidationFine.Add(oRow(iCols + 3))
                    Next
                End If
            Else
                Dim iline As Integer = 0
                For Each sRow As String In File.ReadAllLines(txtBrowse.Text)
                    iline = iline + 1
                    iErrorRow = 0
                    If fLine IsNot Nothing Then fLine(sRow, iline)
                    ' CheckAddmrvGroups lists its rows itself, with the token appended
                    If iErrorRow = 0 And Trim(sRow) <> "" And sType <> "Add mrv Groups" Then ArrValidationFine.Add(sRow)
                Next
            End If
            lstValidationFine.Items.AddRange(ArrValidationFine.ToArray())

            Dim iRows As Integer = lstValidationFine.Items.Count
            Dim sMakerChecker As String = ""
            fetche_config_value("MAKER_CHECKER", sMakerChecker)
            If iRows > 0 And UCase(sMakerChecker) = "Y" And Str_UserType <> "SUPER_ADMIN" And headercountTable IsNot Nothing Then
                ' a maker's file over the type's row limit goes to the checker first
                Dim drLimit() As DataRow = headercountTable.Select("header='" & sType & "'")
                If drLimit.Length > 0 AndAlso iRows > Val(drLimit(0)("rowcount")) Then
                    Dim oMaker As New frmmaker
                    oMaker.txtfiletype.Text = sType
                    oMaker.txtcount.Text = iRows
                    oMaker.txtlimit.Text = drLimit(0)("rowcount")
                    oMaker.ShowDialog(Me)
                    If boolmaker <> "Continue" Then iRows = 0
                End If
            End If
            btnUpload.Enabled = iRows > 0
            WriteLog(sType & ", Rows validated : " & lstValidationFine.Items.Count & ", Rows in error : " & lValidateErrorCount, "")
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

End Class
