' Sets up the upload form when it loads. Validation is enabled only when the server flag is set.
' Optional inputs start hidden, and the product, exchange and attribute-action lists are filled.
' The options list is built from a role-flag string, and the broker-postfix checkbox is set from
' the broker code and a configuration value.
Partial Public Class frmFileUpload
    Inherits System.Windows.Forms.Form

    Private Sub frmFileUpload_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '------------------------------------------------------------------------------------------------------
        'Purpose:      ~~~~> To get the form load fdone
        '------------------------------------------------------------------------------------------------------
        If boolStartServer = True Then
            cmdValidate.Enabled = True
        Else
            cmdValidate.Enabled = False
        End If
        btnUpload.Enabled = False
        chkViewRows.Visible = False
        lbldptypeype.Visible = False
        txtdptype.Visible = False
        txtdptype.Text = ""
        txtBrowse.Enabled = False
        btnBrowse1.Visible = False
        txtBrowse1.Visible = False

        With cmbProductCode
            ' UBound gives the last index, so the loop runs through every element of ProductList,
            ' including the final one.
            For intCount As Integer = 0 To UBound(ProductList)
                .Items.Add(ProductList(intCount))
            Next
        End With
        'population of exchanges done here
        With cmbExchange
            .Items.Add("NSE")
            .Items.Add("NSEFO")
            .Items.Add("NCDEX")
            .Items.Add("MCX")
            .Items.Add("CDS")
            .Items.Add("DGCX")
        End With
        'population of exchanges done here
        With cmbExchangeExtra
            .Items.Add("NSEFO")
            .Items.Add("CDS")
        End With
        For iCtrCounter As Int32 = 0 To strNestAttributesAction.Count - 1
            chkLstAttributesAction.Items.Add(strNestAttributesAction(iCtrCounter))
        Next
        chkAttributesAction.Visible = False
        lblProduct.Visible = False
        cmbProductCode.Visible = False
        lblBasketName.Visible = False
        txtBasketName.Visible = False
        grpClientDealer.Visible = False
        ExpanAttributes.Visible = False
        ExpanAttributes.Collapse()
        ExpanAttributes.Enabled = False
        grpmrvgroups.Visible = False
        grpExposureMarginExtra.Visible = False
        ' Clearing first means options come only from the role flags below, not from items already
        ' in the list.
        cboOptions.Items.Clear()
        chkRemoveData.Visible = False
        GrpVar.Visible = False
        txtBasketPer.Visible = False
        lblBasketper.Visible = False
        lblCategory.Visible = False
        cmbCategory.Visible = False
        With cboOptions
            Dim iCounter, iCounter1 As Integer

            ' Only as many flags are read as there are options, so extra characters in
            ' UploaderRoles are ignored.
            iCounter1 = UploaderOptionList.Count

            iCounter = Len(UploaderRoles)
            If Len(UploaderRoles) > iCounter1 Then
                iCounter = iCounter1
            End If

            For iCounter2 As Integer = 1 To iCounter
                ' Character position N controls option N-1. For example, roles "101" with five
                ' options adds options 0 and 2.
                If Mid(UploaderRoles, iCounter2, 1) = 1 Then
                    .Items.Add(UploaderOptionList(iCounter2 - 1))
                End If
            Next
            ' With a blank or whitespace-only broker code, the postfix option cannot be used.
            If Trim(BrokerCode) = "" Then
                chkPostFixBroker.Enabled = False
            Else
                chkPostFixBroker.Enabled = True
                Dim strReturn As String = ""
                Dim strVariableName As String
                strVariableName = "CHK_POSTFIXBROKER"
                fetche_config_value(strVariableName, strReturn)
                If strReturn = "Y" Then
                    chkPostFixBroker.Checked = True
                    ' When the configuration says Y, the box is ticked, and AutoCheck False stops
                    ' a click from clearing it.
                    chkPostFixBroker.AutoCheck = False
                End If
            End If
            ' Places the form at a fixed position on screen, measured in pixels.
            Me.Top = 40
            Me.Left = 310
        End With
    End Sub

End Class
