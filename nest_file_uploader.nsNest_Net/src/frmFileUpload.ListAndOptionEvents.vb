' Handles the upload form's option combo, its three result lists and its attribute checklist:
' leaving the option combo checks the typed option and shows or hides the input controls that
' option needs, and clears the result lists. Right-clicking a result list appends its lines to a
' chosen text file, and double-clicking shows the selected line. Basket files prefill product,
' basket name and percentage from one pipe-separated line. Attribute items arrive as "Name,flag"
' strings; they are checked from the flag and cut to the name, with boolSkipAttribute used to skip
' one later rebuild after AttributsSetup1 has set things up.
Imports System.IO

Partial Public Class frmFileUpload
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads only the file's second line, since the first ReadLine is discarded, and the loop
    ''' always exits after one pass. The product field index depends on the exchange: BSE 2, NSE 3,
    ''' NFO 6, empty 7, and any other exchange leaves it at 0. For NSE, "a|b|c|P1|Bsk|50" has upper
    ''' bound 5, which is above 3, so P1 becomes the product, Bsk the basket name and 50 the
    ''' percentage.
    ''' </summary>
    Private Function LoadBasketDeatils_AssignBasket(ByVal FileName As String, ByVal strExch As String)

        Dim intPrdFld As Integer
        Dim objR As StreamReader = Nothing
        Try
            objR = New StreamReader(FileName)

            Do While objR.Peek() <> -1
                Dim _intUB As Integer
                Dim sItem() As String

                Dim _strLine As String = objR.ReadLine
                _strLine = objR.ReadLine

                If strExch = "BSE" Then
                    intPrdFld = 2
                ElseIf strExch = "NSE" Then
                    intPrdFld = 3
                ElseIf strExch = "NFO" Then
                    intPrdFld = 6
                ElseIf strExch = "" Then
                    intPrdFld = 7
                End If

                sItem = Split(_strLine, "|")
                ' The product field must have at least one field after it. A line that ends at the
                ' product field leaves every control unchanged.
                If UBound(sItem) > intPrdFld Then
                    ' Array.BinarySearch needs ProductList sorted in the same order as this
                    ' comparison; a negative result means the trimmed product is not in the list.
                    _intUB = Array.BinarySearch(ProductList, Trim(sItem(intPrdFld)))
                    If _intUB < 0 Then
                        MsgBox("Product Enabled to be " & strProductList, MsgBoxStyle.Critical)
                        ' Leaves the function before any control is filled, so an unknown product
                        ' changes nothing on the form.
                        Exit Function
                    End If
                    If UBound(sItem) >= intPrdFld Then
                        cmbProductCode.Text = Trim(sItem(intPrdFld))
                    End If
                    If UBound(sItem) >= intPrdFld + 1 Then
                        txtBasketName.Text = Trim(sItem(intPrdFld + 1))
                    End If
                    If UBound(sItem) >= intPrdFld + 2 Then
                        txtBasketPer.Text = Trim(sItem(intPrdFld + 2))
                    End If
                End If

                If Not objR Is Nothing Then objR.Close()
                Exit Do
            Loop

        Catch ex As Exception
            MsgBox("LoadBasketDeatils_AssignBasket " & ex.Message)
        Finally
            ' Runs on success, on early exit and on error, so the reader is closed on every path.
            If Not objR Is Nothing Then objR.Close()
        End Try

    End Function

    Private Sub lstValidationFine_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstValidationFine.DoubleClick
        MsgBox(lstValidationFine.SelectedItem)
    End Sub

    ''' <summary>
    ''' Runs each time focus leaves the option combo, so every control that depends on the option is
    ''' reset from the current text. For this reason, each block below sets both the shown and the
    ''' hidden state.
    ''' </summary>
    Private Sub cboOptions_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboOptions.LostFocus


        chkViewRows.Visible = False
        theMDIform.txt_om_response.Visible = False

        Dim _Flag As Boolean = False
        Dim RecordCount As Integer

        cmdValidate.Enabled = True

        ' Typed text must equal one of the items exactly; an empty text skips this check and falls
        ' through with Validate enabled.
        If Trim(cboOptions.Text) <> "" Then
            For i As Integer = 0 To cboOptions.Items.Count - 1
                If cboOptions.Text = cboOptions.Items(i).ToString() Then
                    _Flag = True
                    Exit For
                End If
            Next
            If Not _Flag Then
                MsgBox("Invalid Option Selected")
                cmdValidate.Enabled = False
                ' An unknown option leaves Validate disabled and skips all layout changes and list
                ' clearing below.
                Exit Sub
            End If
        End If

        If cboOptions.Text = "DPID-ISIN Holding Update Qty" Or cboOptions.Text = "AccountId-ISIN Holding Update Qty" Then

            lbldptypeype.Visible = True
            txtdptype.Visible = True

            txtdptype.Items.Clear()

            txtdptype.Items.Add("1")
            txtdptype.Items.Add("2")

            ' The holding-update options always start with depository type "1" selected.
            txtdptype.SelectedIndex = 0

        Else
            lbldptypeype.Visible = False
            txtdptype.Visible = False
            txtdptype.Text = ""
        End If

        ' Options that need a product code: PS03/PS04 uploads and every scrip basket variant.
        If cboOptions.Text = "PS03 File Upload-nfo" Or Trim(cboOptions.Text) = "PS04 File Upload-nfo" Or Trim(cboOptions.Text) = "PS04 File Upload-nfo - Clientwise" Or cboOptions.Text = "PS03 File Upload-CD" Or cboOptions.Text = "BSE Scrip Basket" Or cboOptions.Text = "NSE Scrip Basket" Or cboOptions.Text = "MCXSX-CM Scrip Basket" Or cboOptions.Text = "NFO Scrip Basket" Or cboOptions.Text = "MCX Scrip Basket" Or cboOptions.Text = "NCDEX Scrip Basket" Or cboOptions.Text = "NSEL Scrip Basket" Or _
            cboOptions.Text = "PS03 File Upload ncdex" Or cboOptions.Text = "PS03 File Upload MCX" Or cboOptions.Text = "PS04 File Upload MCX" Or cboOptions.Text = "PS03 File Upload MCX-SX" Or cboOptions.Text = "NSE Restricted Scrip Basket" Or cboOptions.Text = "BSE Restricted Scrip Basket" Or cboOptions.Text = "Restricted Scrip Basket" Or cboOptions.Text = "NFO Restricted Scrip Basket" Or cboOptions.Text = "MCX Restricted Scrip Basket" Or cboOptions.Text = "NCDEX Restricted Scrip Basket" Or cboOptions.Text = "NSEL Restricted Scrip Basket" Or cboOptions.Text = "Client Position Information - NSEFO - ExchAcctId" Or cboOptions.Text = "PS03 File Upload-DGCX" Or cboOptions.Text = "PS03 File Upload-BSEFO" Or cboOptions.Text = "PS03 File Upload MCXSX-FO" Or cboOptions.Text = "PS03 File Upload-BSE CS" Or cboOptions.Text = "PS03 File Upload ACE" Or cboOptions.Text = "PS03 File Upload SGX" Or cboOptions.Text = "PS03 File Upload NMCE" Or cboOptions.Text = "PS03 File Upload ICEX" Or cboOptions.Text = "OFS Scrip Basket" Or cboOptions.Text = "PS03 File Upload BSE-COM" Or cboOptions.Text = "PS03 File Upload NSE-COM" Or cboOptions.Text = "PS03 File Upload BINX" Or cboOptions.Text = "Scrip Basket" Then
            lblProduct.Visible = True
            cmbProductCode.Visible = True
        Else
            lblProduct.Visible = False
            cmbProductCode.Visible = False
        End If

        ' Only this option uses the second browse box.
        If cboOptions.Text = "PS03 File Upload NMCE" Then
            btnBrowse1.Visible = True
            txtBrowse1.Visible = True
        Else
            btnBrowse1.Visible = False
            txtBrowse1.Visible = False
        End If

        ' Plain and restricted baskets ask for a name; the name box is emptied each time.
        If cboOptions.Text = "BSE Scrip Basket" Or cboOptions.Text = "NSE Scrip Basket" Or cboOptions.Text = "MCXSX-CM Scrip Basket" Or cboOptions.Text = "NFO Scrip Basket" Or cboOptions.Text = "MCX Scrip Basket" Or cboOptions.Text = "NCDEX Scrip Basket" Or cboOptions.Text = "NSEL Scrip Basket" Or cboOptions.Text = "BSE Restricted Scrip Basket" Or cboOptions.Text = "NSE Restricted Scrip Basket" Or cboOptions.Text = "Restricted Scrip Basket" Or cboOptions.Text = "NFO Restricted Scrip Basket" Or cboOptions.Text = "MCX Restricted Scrip Basket" Or cboOptions.Text = "NCDEX Restricted Scrip Basket" Or cboOptions.Text = "NSEL Restricted Scrip Basket" Or cboOptions.Text = "OFS Scrip Basket" Or cboOptions.Text = "Scrip Basket" Then
            txtBasketName.Visible = True
            lblBasketName.Visible = True
            txtBasketName.Clear()
        Else
            txtBasketName.Visible = False
            lblBasketName.Visible = False
        End If

        ' Restricted baskets are absent here, so they get a name but no percentage.
        If cboOptions.Text = "BSE Scrip Basket" Or cboOptions.Text = "NSE Scrip Basket" Or cboOptions.Text = "MCXSX-CM Scrip Basket" Or cboOptions.Text = "NFO Scrip Basket" Or cboOptions.Text = "MCX Scrip Basket" Or cboOptions.Text = "NCDEX Scrip Basket" Or cboOptions.Text = "NSEL Scrip Basket" Or cboOptions.Text = "Distribution Data" Or cboOptions.Text = "Distribution Data ISIN" Or cboOptions.Text = "OFS Scrip Basket" Or cboOptions.Text = "Scrip Basket" Then

            txtBasketPer.Visible = True
            lblBasketper.Visible = True
            lblBasketper.Text = "Basket Per"
            txtBasketPer.Clear()
        Else
            txtBasketPer.Visible = False
            lblBasketper.Visible = False
        End If

        ' Must follow the previous block: that block shows the box and labels it "Basket Per", and
        ' this one relabels it as minutes and sets it to 0.
        If cboOptions.Text = "Distribution Data" Or cboOptions.Text = "Distribution Data ISIN" Then
            lblBasketper.Visible = True
            lblBasketper.Text = "Time in Min."
            txtBasketPer.Text = 0
        End If

        If cboOptions.Text = "Client : Dealer Mapping" Or cboOptions.Text = "Client : Dealer Mapping - Clear and Assign" Then
            grpClientDealer.Visible = True
            radBtnClntDealer.Checked = True
        Else
            ' The client-dealer radio button is reset to checked even when its group is hidden, so
            ' the next display starts from that choice.
            radBtnClntDealer.Checked = True
            grpClientDealer.Visible = False
        End If

        If cboOptions.Text = "Client : Delete" Or cboOptions.Text = "Dealer : Delete" Or cboOptions.Text = "Investor Client : Delete" Or cboOptions.Text = "Delete RMS Scrip Group" Then
            MsgBox("The data once deleted cannot be retrieved", MsgBoxStyle.Critical)
        End If

        If cboOptions.Text = "Dealer Information - Addition" Or cboOptions.Text = "Dealer Information - Modification" Or cboOptions.Text = "Investor Client - Addition" Or cboOptions.Text = "Investor Client - Modification" Or cboOptions.Text = "Investor Client MFSS - Addition" Or cboOptions.Text = "Investor Client MFSS - Modification" Or cboOptions.Text = "Convert Offline to Investor Client (Add Dealer)" Then

            Me.chkAttributesAction.Visible = True
            ' Setting Checked here can raise CheckedChanged, which runs AttributsSetup before the
            ' list is rebuilt. The flag is cleared afterwards so that AttributsSetup1 starts from
            ' a known state.
            Me.chkAttributesAction.Checked = True

            ExpanAttributes.Visible = True
            boolSkipAttribute = False
            Call AttributsSetup1()

        Else
            chkAttributesAction.Visible = False
            ExpanAttributes.Visible = False
        End If

        If cboOptions.Text = "Add mrv Groups" Then
            grpmrvgroups.Visible = True
            txtGroupName.Text = ""
            cmbExchange.Items.IndexOf(0)

        Else
            grpmrvgroups.Visible = False
        End If

        If cboOptions.Text = "Exposure Margin - Extra" Then
            grpExposureMarginExtra.Visible = True
        Else
            grpExposureMarginExtra.Visible = False
        End If


        ' Any option switch discards the previous run's validation and update results.
        lstValidationFine.Items.Clear()
        lstValidationError.Items.Clear()
        lstUpdationFailure.Items.Clear()


        If cboOptions.Text = "Investor Client MFSS - Modification" Then
            chkRemoveData.Visible = True
            chkRemoveData.Checked = False
        Else
            chkRemoveData.Visible = False
        End If


        If cboOptions.Text = "Collateral Multiplier" Then
            GrpVar.Visible = True
            RadButton_NSE.Checked = False
            RadButton_BSE.Checked = False
        Else
            GrpVar.Visible = False
        End If

        If cboOptions.Text = "Category Details - Custom Product Factors" Then

            cmbCategory.Items.Clear()

            ' Refills the category choices from ArrCategory each time, so no duplicates build up.
            For RecordCount = 0 To ArrCategory.Count - 1
                cmbCategory.Items.Add(ArrCategory(RecordCount).ToString)
            Next

            lblCategory.Visible = True
            cmbCategory.Visible = True
        Else
            lblCategory.Visible = False
            cmbCategory.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Right-click export of the validated rows. OpenMode.Append adds to an existing file of the
    ''' same name instead of replacing it, with one line per list item.
    ''' </summary>
    Private Sub lstValidationFine_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstValidationFine.MouseDown

        Dim FN As Integer

        If e.Button = Windows.Forms.MouseButtons.Right Then

            With SaveFileDialog1

                .FileName = "ValidationFine.txt"
                .Filter = "Text files (*.txt)|*.txt|All files|*.*"
                If .ShowDialog() = Windows.Forms.DialogResult.OK Then

                    FN = FreeFile()
                    FileOpen(FN, .FileName, OpenMode.Append)

                    Dim i As Long
                    For i = 0 To lstValidationFine.Items.Count - 1
                        PrintLine(FN, lstValidationFine.Items.Item(i))
                    Next

                End If
                FileClose(FN)
            End With

        End If

    End Sub

    Private Sub lstValidationError_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstValidationError.DoubleClick
        MsgBox(lstValidationError.SelectedItem)
    End Sub

    ''' <summary>
    ''' Same export as the validated-rows list, for validation errors.
    ''' </summary>
    Private Sub lstValidationError_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstValidationError.MouseDown
        Dim FN As Integer

        If e.Button = Windows.Forms.MouseButtons.Right Then

            With SaveFileDialog1

                .FileName = "ValidationError.txt"
                .Filter = "Text files (*.txt)|*.txt|All files|*.*"
                If .ShowDialog() = Windows.Forms.DialogResult.OK Then

                    FN = FreeFile()
                    FileOpen(FN, .FileName, OpenMode.Append)

                    Dim i As Long
                    For i = 0 To lstValidationError.Items.Count - 1
                        PrintLine(FN, lstValidationError.Items.Item(i))
                    Next

                End If
                FileClose(FN)
            End With

        End If
    End Sub

    Private Sub lstUpdationFailure_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstUpdationFailure.DoubleClick
        MsgBox(lstUpdationFailure.SelectedItem)
    End Sub

    ''' <summary>
    ''' Same export again, for update failures.
    ''' </summary>
    Private Sub lstUpdationFailure_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstUpdationFailure.MouseDown
        Dim FN As Integer

        If e.Button = Windows.Forms.MouseButtons.Right Then

            With SaveFileDialog1

                .FileName = "UpdationFailure.txt"
                .Filter = "Text files (*.txt)|*.txt|All files|*.*"
                If .ShowDialog() = Windows.Forms.DialogResult.OK Then

                    FN = FreeFile()
                    FileOpen(FN, .FileName, OpenMode.Append)

                    Dim i As Long
                    For i = 0 To lstUpdationFailure.Items.Count - 1
                        PrintLine(FN, lstUpdationFailure.Items.Item(i))
                    Next

                End If
                FileClose(FN)
            End With

        End If
    End Sub

    Private Sub chkValidatedRows_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkValidatedRows.CheckedChanged
        ' Checked binds the list to ArrValidationFine, so it shows that collection's current
        ' contents; unchecked unbinds it, leaving the list empty.
        If chkValidatedRows.Checked Then
            lstValidationFine.DataSource = ArrValidationFine
        ElseIf Not chkValidatedRows.Checked Then
            lstValidationFine.DataSource = Nothing

        End If
    End Sub

    Private Sub lstValidationFine_SelectedIndexChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstValidationFine.SelectedIndexChanged

    End Sub

    Private Sub lstValidationError_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstValidationError.SelectedIndexChanged

    End Sub

    Private Sub lstUpdationFailure_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstUpdationFailure.SelectedIndexChanged

    End Sub

    Private Sub grpClientDealer_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles grpClientDealer.Enter

    End Sub

    ''' <summary>
    ''' Each toggle of the attribute checkbox reapplies the item flags and the expander state,
    ''' unless AttributsSetup1 has just set the skip flag.
    ''' </summary>
    Private Sub chkAttributesAction_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAttributesAction.CheckedChanged
        AttributsSetup()
    End Sub

    ''' <summary>
    ''' Errors are swallowed, so a failure leaves the checklist partly updated with no message.
    ''' </summary>
    Private Function AttributsSetup()
        Try

            If Not boolSkipAttribute Then
                Dim _strSplit
                Dim _intCount As Integer
                For _intCount = 0 To chkLstAttributesAction.Items.Count - 1
                    '"SLBM Flag,"
                    _strSplit = Split(CStr(chkLstAttributesAction.Items.Item(_intCount)), ",")

                    ' Only items still in "Name,flag" form are set from their flag, and their text
                    ' is cut to the name. Items already cut to a name have no comma and are
                    ' unchecked by the other branch.
                    If UBound(_strSplit) = 1 Then
                        If _strSplit(1) = 1 Then
                            chkLstAttributesAction.SetItemCheckState(_intCount, CheckState.Checked)
                        End If
                        chkLstAttributesAction.Items.Item(_intCount) = _strSplit(0)
                    Else
                        chkLstAttributesAction.SetItemCheckState(_intCount, CheckState.Unchecked)
                    End If

                Next

                ' The expander follows the checkbox: enabled when checked, collapsed and disabled
                ' otherwise.
                If chkAttributesAction.Checked Then

                    ExpanAttributes.Enabled = True
                ElseIf chkAttributesAction.Checked = False Then
                    ExpanAttributes.Collapse()
                    ExpanAttributes.Enabled = False

                End If
            Else
                ' Consumes the one skip set by AttributsSetup1, so only the next toggle is
                ' ignored.
                boolSkipAttribute = False
            End If
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the checklist from strNestAttributesAction. "SLBM Flag,1" becomes a checked "SLBM
    ''' Flag", "X,0" becomes an unchecked "X" and sets nothing, and "Y" stays unchecked.
    ''' </summary>
    Private Function AttributsSetup1()
        Try

            Dim _strSplit
            Dim _boolChecked As Boolean = False
            Dim _intCount As Integer
            chkLstAttributesAction.Items.Clear()
            For _intCount = 0 To strNestAttributesAction.Count - 1
                chkLstAttributesAction.Items.Add(strNestAttributesAction(_intCount))

            Next
            For _intCount = 0 To chkLstAttributesAction.Items.Count - 1

                '"SLBM Flag,"
                _strSplit = Split(CStr(chkLstAttributesAction.Items.Item(_intCount)), ",")

                ' Any two-part entry marks the list as having attributes, whatever its flag value.
                If UBound(_strSplit) = 1 Then
                    _boolChecked = True
                    If Val(_strSplit(1)) = 1 Then
                        chkLstAttributesAction.SetItemCheckState(_intCount, CheckState.Checked)
                    End If
                    chkLstAttributesAction.Items.Item(_intCount) = _strSplit(0)
                Else
                    chkLstAttributesAction.SetItemCheckState(_intCount, CheckState.Unchecked)
                End If

            Next
            ' Checked is set before the skip flag, so any CheckedChanged raised here runs
            ' AttributsSetup while the skip is still off. The skip then applies to the user's next
            ' toggle.
            If _boolChecked Then
                chkAttributesAction.Checked = True
                boolSkipAttribute = True

            Else
                chkAttributesAction.Checked = False
            End If
            If chkAttributesAction.Checked Then

                ExpanAttributes.Enabled = True

            ElseIf chkAttributesAction.Checked = False Then

                ExpanAttributes.Collapse()
                ExpanAttributes.Enabled = False


            End If

        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Calls GetToken with fixed NSE, ACC and EQ arguments, zero for the numeric argument and empty
    ''' strings for the rest. Its result is not used.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        Call GetToken("NSE", "ACC", "EQ", "", "", 0, "", "", "", "", "", "")
    End Sub

    Private Sub txtBrowse_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBrowse.TextChanged

    End Sub

End Class
