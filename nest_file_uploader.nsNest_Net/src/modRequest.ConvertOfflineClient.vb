' Builds user-administration requests from the file-upload screen and submits them to the engine.
' ReqConvertOfflinetoInvestorClient and ReqDealerPasswordReset walk the rows of the form's
' lstValidationFine list and split each row on pipes. ReqDealer2FAPwd walks
' modDataset.File_To_DataTable instead. For each usable row, a fresh message is made from one
' request template and filled with tagged fields through OMaddData. The message is then stamped
' with the source user id and a row index and total, and handed to oNestNexusEngine with a
' callback object, while Progress_Bar advances once per row. ReqDealerUploaderRoles and
' ReqUploadCountSetting each send a single message for one user with a fixed 0,0 counter.
Imports com.prideren.omne
Imports com.prideren.omne.om
Imports com.prideren.omne.ose
Imports System.Reflection
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel

Partial Module modRequest

    ''' <summary>
    ''' Only the "Add" mode fills in the request name and the per-column field mapping; for other
    ''' values of strAdd, only the common header, the optional attribute fields and the trailer are
    ''' added to each message.
    ''' </summary>
    Public Function ReqConvertOfflinetoInvestorClient(ByVal strAdd As String)
        Dim objRqCb As modCallBack.CRqCb_client = New modCallBack.CRqCb_client()
        Dim oContext = New Object()
        Dim NST_REQ As String
        If strAdd = "Add" Then
            NST_REQ = "om_add_user_fu"
        End If

        ' One request template serves the whole upload; each row below gets its own message built
        ' from objRq.OMgetRqMsg().
        Dim objRq As com.prideren.omne.om.OMRequest = New com.prideren.omne.om.OMRequest(NST_REQ)

        modGeneral.DeclareArr("DealerInformation")

        Dim lngUpperBound As Long
        Dim lngLoop As Integer
        Dim strDealerInfo As String
        Dim intLoop As Integer
        Dim arrInfo() As String
        Dim dblTotalCount As Double
        Dim arrDealerFully() As String

        ' The count is read once, so the loop bound is fixed even if the list changes while
        ' requests are being queued.
        Dim count As Long = modGeneral.theFileUploadForm.lstValidationFine.Items.Count
        dblTotalCount = modGeneral.theFileUploadForm.lstValidationFine.Items.Count
        ' The total row count is also kept in shared module state so that other code can read how
        ' many requests this upload produced.
        modGeneral.om_count = count
        For lngLoop = 0 To count - 1  ' For Progress Bar Count 
            strDealerInfo = modGeneral.theFileUploadForm.lstValidationFine.Items.Item(lngLoop)
            ' Progress is reported with a 1-based position, so the bar reaches the total on the
            ' last row even when that row is blank and skipped.
            modGeneral.Progress_Bar(dblTotalCount, lngLoop + 1)         ' Progress Bar
            ' Empty list entries are skipped entirely, but they still count toward the index and
            ' the total sent with later rows.
            If strDealerInfo <> "" Then
                Dim objNm As com.prideren.omne.om.OMNM = New com.prideren.omne.om.OMNM(objRq.OMgetRqMsg())

                ' Columns are positional; a row with fewer columns simply yields a smaller upper
                ' bound, and every column read below is guarded by a UBound check.
                arrInfo = Split(strDealerInfo, "|")

                lngUpperBound = UBound(arrInfo)

                objNm.OMaddData(54247, Trim(SourceUserId))
                ' The first field carries the user id together with the row index and total, e.g.
                ' "U01,2,10" for the third of ten rows.
                objNm.OMaddData(32760, Trim(arrInfo(0)) & "," & lngLoop & "," & count)

                If strAdd = "Add" Then

                    If UBound(arrInfo) >= 0 Then
                        If Trim(arrInfo(0)) <> "" Then
                            objNm.OMaddData(31003, Trim(arrInfo(0)))    'User Id
                        End If
                    End If
                    If UBound(arrInfo) >= 1 Then
                        If Trim(arrInfo(1)) <> "" Then
                            objNm.OMaddData(30001, Trim(arrInfo(1)))   'First Name
                        End If
                    End If

                    If UBound(arrInfo) >= 2 Then
                        If Trim(arrInfo(2)) <> "" Then
                            If theFileUploadForm.chkPostFixBroker.Checked = True Then
                                ' With the postfix box checked, the last name is upper-cased and
                                ' suffixed with the broker code, e.g. "smith" and broker code "B1"
                                ' give "SMITH-B1".
                                objNm.OMaddData(64053, Trim(UCase(arrInfo(2))) & "-" & modGeneral.BrokerCode)  'Last Name
                            Else
                                objNm.OMaddData(64053, Trim(UCase(arrInfo(2))))  'Last Name
                            End If
                        End If
                    End If

                    If UBound(arrInfo) >= 3 Then
                        If Trim(arrInfo(3)) <> "" Then
                            objNm.OMaddData(30004, Trim(arrInfo(3)))      'Client Type
                        End If
                    End If

                    If UBound(arrInfo) >= 4 Then                      'Client Desk
                        If Trim(arrInfo(4)) <> "" Then
                            objNm.OMaddData(63211, Trim(arrInfo(4)))
                        End If
                    End If

                    If UBound(arrInfo) >= 5 Then                      'Area Code
                        If Trim(arrInfo(5)) <> "" Then
                            objNm.OMaddData(50110, Trim(arrInfo(5)))
                        End If
                    End If

                    If UBound(arrInfo) >= 6 Then                      ' Email Id
                        If Trim(arrInfo(6)) <> "" Then
                            objNm.OMaddData(64710, Trim(arrInfo(6)))
                        End If
                    End If

                    If UBound(arrInfo) >= 7 Then                      ' Broker Code
                        If Trim(arrInfo(7)) <> "" Then

                            If theFileUploadForm.chkPostFixBroker.Checked = True Then
                                ' Only "ADMIN" is exempt from the broker-code suffix, so "D01"
                                ' becomes "D01-B1" while "ADMIN" is sent unchanged.
                                If Trim(arrInfo(7)) <> "ADMIN" And Trim(arrInfo(7)) <> "" Then
                                    objNm.OMaddData(64060, Trim(arrInfo(7)) & "-" & modGeneral.BrokerCode) ' Broker Code
                                ElseIf Trim(arrInfo(7)) = "ADMIN" Then
                                    objNm.OMaddData(64060, Trim(arrInfo(7)))
                                End If
                            Else
                                objNm.OMaddData(64060, Trim(arrInfo(7)))
                            End If
                        End If
                    End If

                    If UBound(arrInfo) >= 8 Then                      ' Group
                        If Trim(arrInfo(8)) <> "" Then
                            objNm.OMaddData(54036, Trim(arrInfo(8)))
                        End If
                    End If

                    If UBound(arrInfo) >= 9 Then
                        If Trim(arrInfo(9)) <> "" Then
                            ' The comparison upper-cases the raw value without trimming, so "
                            ' manual" or any unlisted type matches no branch and no dealer-type
                            ' field is added for the row.
                            If UCase(arrInfo(9)) = "DMA ALGO" Then
                                objNm.OMaddData(63217, "DMA-Algo")      'Dealer Type Base
                            ElseIf UCase(arrInfo(9)) = "DMA NON-ALGO" Then
                                objNm.OMaddData(63217, "DMA-Non Algo")      'Dealer Type Base
                            ElseIf UCase(arrInfo(9)) = "MANUAL" Then
                                objNm.OMaddData(63217, "manual")      'Dealer Type Base
                            ElseIf UCase(arrInfo(9)) = "PROGRAM" Then
                                objNm.OMaddData(63217, "program")
                            End If
                        End If
                    End If

                    If UBound(arrInfo) >= 10 Then                     ' Dealer Code
                        If Trim(arrInfo(10)) <> "" Then
                            objNm.OMaddData(63236, Trim(arrInfo(10)))
                        End If

                    End If

                    If UBound(arrInfo) >= 11 Then                     ' User Status
                        If Trim(arrInfo(11)) <> "" Then
                            ' Commas inside this column are turned into pipes before sending, e.g.
                            ' "A,B" becomes "A|B".
                            arrInfo(11) = Replace(Trim(arrInfo(11)), ",", "|")
                            objNm.OMaddData(63215, Trim(arrInfo(11)))
                        End If
                    End If


                    If UBound(arrInfo) >= 12 Then                     ' DQuote
                        If Trim(arrInfo(12)) <> "" Then
                            objNm.OMaddData(10046, Trim(arrInfo(12)))
                        End If
                    End If

                    If UBound(arrInfo) >= 13 Then                     ' Pan No.
                        If Trim(arrInfo(13)) <> "" Then
                            objNm.OMaddData(63248, Trim(arrInfo(13)))
                        End If
                    End If

                    'UserDivision(Pro/Client)
                    If UBound(arrInfo) >= 14 Then                     ' Clint/Pro ID
                        If Trim(arrInfo(14)) <> "" Then
                            objNm.OMaddData(63227, Trim(arrInfo(14)))
                        End If
                    End If

                    ' Portals may be a comma list: "WEB, MOB" adds two portal fields, "WEB" and
                    ' "MOB". A single value is added as-is, and a missing or blank column falls
                    ' back to "TWS".
                    If UBound(arrInfo) >= 15 AndAlso Trim(arrInfo(15)) <> "" Then     'PORTAL
                        Dim strTmp As String = arrInfo(15)
                        arrDealerFully = Split(strTmp, ",")
                        If UBound(arrDealerFully) = 0 Then
                            objNm.OMaddData(63212, Trim(arrInfo(15)))   'PORTALS
                        Else
                            Dim len1 As Integer = UBound(arrDealerFully)
                            intLoop = 0
                            While intLoop <= len1
                                objNm.OMaddData(63212, Trim(arrDealerFully(intLoop)))   'PORTALS
                                intLoop = intLoop + 1
                            End While
                        End If
                    Else
                        objNm.OMaddData(63212, "TWS")   'PORTALS
                    End If

                    If UBound(arrInfo) >= 16 Then
                        If UBound(arrInfo) >= 16 Then
                            ' Only a super-admin can pass a broker user id through column 16; in
                            ' every other case, including a missing column, the session's
                            ' UserIdBroker is sent.
                            If Str_UserType = "SUPER_ADMIN" And arrInfo(16) <> "" Then
                                objNm.OMaddData(64056, Trim(arrInfo(16)))
                            Else
                                objNm.OMaddData(64056, UserIdBroker)
                            End If
                        End If
                    Else
                        objNm.OMaddData(64056, UserIdBroker)
                    End If ' For BrokerCode

                    'CLIENT GROUP
                    If UBound(arrInfo) >= 17 Then
                        If Trim(arrInfo(17)) <> "" Then
                            ' Each comma-separated client group becomes its own field; blank
                            ' entries such as the middle of "G1,,G2" are skipped, and the kept
                            ' entries are added without trimming.
                            arrDealerFully = Split(arrInfo(17), ",")
                            If UBound(arrDealerFully) >= 0 Then
                                Dim len As Integer = UBound(arrDealerFully)
                                intLoop = 0
                                While intLoop <= len
                                    If Trim(arrDealerFully(intLoop)) <> "" Then
                                        objNm.OMaddData(64030, arrDealerFully(intLoop))   'CLIENT GROUP
                                    End If
                                    intLoop = intLoop + 1
                                End While
                            End If
                        End If
                    End If

                    If UBound(arrInfo) >= 18 Then                     ' Risk level
                        If Trim(arrInfo(18)) <> "" Then
                            objNm.OMaddData(63225, Trim(arrInfo(18)))
                        End If
                    End If

                    ' Client Category
                    If UBound(arrInfo) >= 19 Then                     'Corporate Flag 
                        If Trim(arrInfo(19)) <> "" Then
                            objNm.OMaddData(63213, Trim(arrInfo(19)))
                        End If
                    End If

                    If UBound(arrInfo) >= 20 Then                     ' Bank for corporate Client Flag
                        If Trim(arrInfo(20)) <> "" Then
                            objNm.OMaddData(63201, Trim(arrInfo(20)))
                        End If
                    End If

                    If UBound(arrInfo) >= 21 Then                     'Mobile Number
                        If Trim(arrInfo(21)) <> "" Then
                            objNm.OMaddData(63202, Trim(arrInfo(21)))
                        End If
                    End If

                    If UBound(arrInfo) >= 22 Then                     ' Place Of Issuance
                        If Trim(arrInfo(22)) <> "" Then
                            objNm.OMaddData(64765, Trim(arrInfo(22)))
                        End If
                    End If

                    If UBound(arrInfo) >= 23 Then                     ' SHORT NAME 
                        If Trim(arrInfo(23)) <> "" Then
                            objNm.OMaddData(43438, Trim(arrInfo(23)))
                        End If
                    End If

                    ' KYC compliance flag
                    If UBound(arrInfo) >= 25 Then
                        If Trim(arrInfo(25)) <> "" Then
                            objNm.OMaddData(63216, Trim(arrInfo(25)))  'Client KYC compliance flag
                        End If
                    End If

                    ' kyc expiry date
                    If UBound(arrInfo) >= 26 Then
                        If arrInfo(26) <> "" Then
                            ' The expiry date is rewritten by convert_to_mmddyyyy before sending;
                            ' the blank check here uses the untrimmed value.
                            arrInfo(26) = convert_to_mmddyyyy(arrInfo(26))
                            objNm.OMaddData(64903, Trim(arrInfo(26)))  'Client KYC exp date  
                        End If
                    End If

                    If UBound(arrInfo) >= 27 Then
                        If Trim(arrInfo(27)) <> "" Then
                            objNm.OMaddData(64916, Trim(arrInfo(27)))  ' master group flag
                        End If
                    End If
                    ' client fa code 
                    If UBound(arrInfo) >= 28 Then
                        If Trim(arrInfo(28)) <> "" Then
                            ' The FA code is trimmed and upper-cased, e.g. " fa12" is sent as
                            ' "FA12".
                            objNm.OMaddData(54001, Trim(UCase(arrInfo(28))))  ' Client FA code
                        End If
                    End If


                    ' Every added user gets these four order-type fields in this order, whatever
                    ' the row contains.
                    objNm.OMaddData(10109, "MKT")
                    objNm.OMaddData(10109, "L")
                    objNm.OMaddData(10109, "SL")
                    objNm.OMaddData(10109, "SL-M")

                    Dim str_auenable As String = ""
                    ' The extra "AU" order type is added only when the ENABLE_AU configuration
                    ' value is "Y" in any case.
                    fetche_config_value("ENABLE_AU", str_auenable)
                    If UCase(str_auenable) = "Y" Then
                        objNm.OMaddData(10109, "AU")
                    End If
                    ' These two fields are added last in every "Add" message, after any value
                    ' column 20 put under the same 63201 tag.
                    objNm.OMaddData(63201, "Y")
                    objNm.OMaddData(64019, "5")

                End If


                ' Role of users when uploaded from xls
                If theFileUploadForm.chkAttributesAction.Checked = True Then
                    Dim cntr, len As Integer
                    Dim newattributes() As String
                    ' The shared strNestAttributes list is cleared for each row, so its contents
                    ' reflect only the current row's selections.
                    strNestAttributes.Clear()
                    len = theFileUploadForm.chkLstAttributesAction.CheckedItems.Count
                    If len > 0 Then
                        For cntr = 0 To theFileUploadForm.chkLstAttributesAction.CheckedItems.Count - 1
                            ' Each checked item is split on ":". An item such as "R1:view" is sent
                            ' whole under 64815, and its prefix "R1" is collected once. An item
                            ' with no colon, such as "R2", only contributes its prefix.
                            newattributes = Split(theFileUploadForm.chkLstAttributesAction.CheckedItems.Item(cntr), ":")
                            If Not strNestAttributes.Contains(newattributes(0)) Then
                                strNestAttributes.Add(newattributes(0))
                            End If
                            If UBound(newattributes) > 0 Then
                                objNm.OMaddData(64815, theFileUploadForm.chkLstAttributesAction.CheckedItems.Item(cntr))
                            End If
                        Next
                        ' The de-duplicated prefixes are sent after all detailed items; for
                        ' "R1:view", "R1:edit" and "R2" this yields 44201 fields "R1" and "R2".
                        For intLoop = 0 To strNestAttributes.Count - 1
                            objNm.OMaddData(44201, strNestAttributes.Item(intLoop))
                        Next
                    End If
                End If


                objNm.OMaddData(54247, Trim(SourceUserId))
                ' The trailer repeats the source user id and a row index and total pair such as
                ' "2,10". The engine receives the finished message and the shared callback object
                ' through addRq.
                objNm.OMaddData(32760, lngLoop & "," & count)
                Dim objCbData As com.prideren.omne.om.OMRequest = _
                             oNestNexusEngine.addRq(objNm, objRqCb, oContext)
                ' The reference is dropped so that the next row always starts from a fresh
                ' message.
                objNm = Nothing

            End If

        Next lngLoop
    End Function

    ''' <summary>
    ''' Resends contact details for each validated row; rows are read as user id, then a mobile
    ''' column and an email column by position.
    ''' </summary>
    Public Function ReqDealerPasswordReset()
        Dim objRqCb As modCallBack.CRqCb = New modCallBack.CRqCb()
        Dim oContext = New Object()
        Dim NST_REQ = "om_change_user_details_fu"
        Dim objRq As com.prideren.omne.om.OMRequest = New com.prideren.omne.om.OMRequest(NST_REQ)
        Dim lngLoop As Integer
        Dim strDealerInfo As String
        Dim arrInfo() As String
        Dim dblTotalCount As Double

        Dim count As Long = modGeneral.theFileUploadForm.lstValidationFine.Items.Count
        dblTotalCount = modGeneral.theFileUploadForm.lstValidationFine.Items.Count
        For lngLoop = 0 To count - 1
            strDealerInfo = modGeneral.theFileUploadForm.lstValidationFine.Items.Item(lngLoop)
            modGeneral.Progress_Bar(dblTotalCount, lngLoop + 1)
            If strDealerInfo <> "" Then
                Dim objNm As com.prideren.omne.om.OMNM = New com.prideren.omne.om.OMNM(objRq.OMgetRqMsg())

                arrInfo = Split(strDealerInfo, "|")

                ' Columns 1 and 2 are read without a UBound check, so each non-empty row is
                ' expected to have at least three pipe-separated parts.
                objNm.OMaddData(31003, Trim(arrInfo(0)))    'User Id

                If Trim(arrInfo(1)) <> "" Then
                    objNm.OMaddData(50110, Trim(arrInfo(1)))    'mobile 1
                End If

                If Trim(arrInfo(2)) <> "" Then
                    objNm.OMaddData(30004, Trim(arrInfo(2)))    'email 1
                End If

                ' Both fixed flags are sent for every row regardless of which optional contact
                ' fields were present.
                objNm.OMaddData(63201, "Y")
                objNm.OMaddData(63213, "E")

                objNm.OMaddData(54247, Trim(SourceUserId))
                ' The index and total pair lets the callback relate each response to its position,
                ' e.g. "0,5" for the first of five rows.
                objNm.OMaddData(32760, lngLoop & "," & count)

                Dim objCbData As com.prideren.omne.om.OMRequest = _
                             oNestNexusEngine.addRq(objNm, objRqCb, oContext)
                objNm = Nothing
            End If
        Next

    End Function

    ''' <summary>
    ''' Reads rows from the loaded data table rather than the list box; any exception stops the
    ''' remaining rows and is shown in a message box.
    ''' </summary>
    Public Function ReqDealer2FAPwd()
        Try
            Dim objRqCb As modCallBack.CRqCb_Response_count = New modCallBack.CRqCb_Response_count()
            Dim oContext = New Object()
            Dim NST_REQ = "om_modify_user_fu"

            Dim lngLength As Integer
            Dim lngLengthOfArr As Integer
            Dim lngLoop As Integer
            Dim dblTotalCount As Double

            lngLength = modDataset.File_To_DataTable.Rows.Count
            lngLengthOfArr = modDataset.File_To_DataTable.Rows.Count
            dblTotalCount = lngLength
            Dim objRq As com.prideren.omne.om.OMRequest = New com.prideren.omne.om.OMRequest(NST_REQ)
            For lngLoop = 0 To lngLength - 1

                modGeneral.Progress_Bar(dblTotalCount, lngLoop + 1)

                ' Rows marked "VALIDATE_ERROR" in the first column are skipped but still advance
                ' the progress bar and keep their index.
                If modDataset.File_To_DataTable.Rows(lngLoop)(0) <> "VALIDATE_ERROR" Then
                    Dim objNm As com.prideren.omne.om.OMNM = New com.prideren.omne.om.OMNM(objRq.OMgetRqMsg())

                    If theFileUploadForm.chkPostFixBroker.Checked = True Then
                        ' The user id is upper-cased and, when the postfix box is checked,
                        ' suffixed with the broker code, e.g. "d01" becomes "D01-B1".
                        objNm.OMaddData(31003, Trim(UCase(modDataset.File_To_DataTable.Rows(lngLoop)(0))) & "-" & modGeneral.BrokerCode)    'User Id
                    Else
                        objNm.OMaddData(31003, Trim(UCase(modDataset.File_To_DataTable.Rows(lngLoop)(0))))    'User Id
                    End If

                    If Trim(modDataset.File_To_DataTable.Rows(lngLoop)(1)) <> "" Then
                        ' Both mobile numbers share tag 43436 and are told apart by a slot prefix,
                        ' e.g. "1 9000000000" for the first and "2 ..." for the second.
                        objNm.OMaddData(43436, "1 " & Trim(modDataset.File_To_DataTable.Rows(lngLoop)(1)))    'mobile 1
                    End If

                    If Trim(modDataset.File_To_DataTable.Rows(lngLoop)(2)) <> "" Then
                        objNm.OMaddData(43436, "2 " & Trim(modDataset.File_To_DataTable.Rows(lngLoop)(2)))    'mobile 2
                    End If

                    ' Column 3 is checked for DBNull before trimming; columns 1 and 2 are trimmed
                    ' directly.
                    If modDataset.File_To_DataTable.Rows(lngLoop)(3) IsNot DBNull.Value Then
                        If Trim(modDataset.File_To_DataTable.Rows(lngLoop)(3)) <> "" Then
                            objNm.OMaddData(48154, Trim(modDataset.File_To_DataTable.Rows(lngLoop)(3)))

                        End If
                    End If


                    objNm.OMaddData(54247, Trim(SourceUserId))
                    objNm.OMaddData(32760, lngLoop & "," & lngLength)

                    Dim objCbData As com.prideren.omne.om.OMRequest = _
                                 oNestNexusEngine.addRqDontStore(objNm, objRqCb, oContext)
                    objNm = Nothing
                End If
            Next
        Catch obex As Exception
            MsgBox(obex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Sends one message assigning the given role string to one user; nothing is sent when strRoles
    ''' is empty.
    ''' </summary>
    Public Function ReqDealerUploaderRoles(ByVal strUser As String, ByVal strRoles As String)
        Dim objRqCb As modCallBack.CRqCb = New modCallBack.CRqCb()
        Dim oContext = New Object()

        Dim NST_REQ = "om_modify_user_fu"

        Dim objRq As com.prideren.omne.om.OMRequest = New com.prideren.omne.om.OMRequest(NST_REQ)

        modGeneral.DeclareArr("DealerInformation")

        If strRoles <> "" Then

            Dim objNm As com.prideren.omne.om.OMNM = New com.prideren.omne.om.OMNM(objRq.OMgetRqMsg())

            objNm.OMaddData(54247, Trim(SourceUserId))
            objNm.OMaddData(63265, strRoles)
            objNm.OMaddData(31003, strUser)

            ' Single-user requests carry a fixed "0,0" counter instead of a row index and total.
            objNm.OMaddData(32760, 0 & "," & 0)

            Dim objCbData As com.prideren.omne.om.OMRequest = _
                         oNestNexusEngine.addRq(objNm, objRqCb, oContext)
            objNm = Nothing
        End If
    End Function


    ''' <summary>
    ''' Sends one message setting a count value for one user; an empty strcount sends nothing, and
    ''' the callback object passed here is of the no-response-needed type.
    ''' </summary>
    Public Function ReqUploadCountSetting(ByVal strUser As String, ByVal strcount As String)
        Dim objRqCb As modCallBack.CRqCbNoResponseNeeded = New modCallBack.CRqCbNoResponseNeeded()
        Dim oContext = New Object()
        Dim NST_REQ = "om_modify_user_fu" ' Request
        Dim objRq As com.prideren.omne.om.OMRequest = _
                         New com.prideren.omne.om.OMRequest(NST_REQ)

        If strcount <> "" Then
            Dim objNm As com.prideren.omne.om.OMNM = New com.prideren.omne.om.OMNM(objRq.OMgetRqMsg())
            objNm.OMaddData(54247, Trim(SourceUserId))
            objNm.OMaddData(63279, strcount)
            objNm.OMaddData(31003, strUser)
            ' As with the role request, the fixed "0,0" counter marks this as a single request
            ' rather than part of a row upload.
            objNm.OMaddData(32760, 0 & "," & 0)
            Dim objCbData As com.prideren.omne.om.OMRequest = _
                         oNestNexusEngine.addRq(objNm, objRqCb, oContext)
            objNm = Nothing
        End If

    End Function
End Module
