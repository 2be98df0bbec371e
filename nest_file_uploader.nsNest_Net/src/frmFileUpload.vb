' Builds the File Upload screen and handles two of its events. The screen has a file path box with
' a Browse button, an options combo, Validate and Upload buttons, and three tabs that list
' validated, failed-validation and failed-update rows. Four option groups are placed on almost the
' same spot in the top right of the form. Browse only records the chosen path. Closing the form
' clears the main form's reference to it.
Option Explicit On 

Imports System.IO
Imports System.Data.OleDb
Imports Excel = Microsoft.Office.Interop.Excel

Partial Public Class frmFileUpload
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.btnUpload = New System.Windows.Forms.Button()
        Me.txtBrowse = New System.Windows.Forms.TextBox()
        Me.btnBrowse = New System.Windows.Forms.Button()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.cboOptions = New System.Windows.Forms.ComboBox()
        Me.cmdValidate = New System.Windows.Forms.Button()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.tabValidatedRow = New System.Windows.Forms.TabPage()
        Me.chkValidatedRows = New System.Windows.Forms.CheckBox()
        Me.lstValidationFine = New System.Windows.Forms.ListBox()
        Me.tabErrorRows = New System.Windows.Forms.TabPage()
        Me.lstValidationError = New System.Windows.Forms.ListBox()
        Me.tabFailedRows = New System.Windows.Forms.TabPage()
        Me.lstUpdationFailure = New System.Windows.Forms.ListBox()
        Me.lblProduct = New System.Windows.Forms.Label()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.lblBasketName = New System.Windows.Forms.Label()
        Me.txtBasketName = New System.Windows.Forms.TextBox()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.grpClientDealer = New System.Windows.Forms.GroupBox()
        Me.radBtnDealerClnt = New System.Windows.Forms.RadioButton()
        Me.radBtnClntDealer = New System.Windows.Forms.RadioButton()
        Me.cmbProductCode = New System.Windows.Forms.ComboBox()
        Me.ExpanAttributes = New Expander.XPander()
        Me.chkLstAttributesAction = New System.Windows.Forms.CheckedListBox()
        Me.chkAttributesAction = New System.Windows.Forms.CheckBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.chkPostFixBroker = New System.Windows.Forms.CheckBox()
        Me.grpmrvgroups = New System.Windows.Forms.GroupBox()
        Me.cmbExchange = New System.Windows.Forms.ComboBox()
        Me.txtGroupName = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblGrpName = New System.Windows.Forms.Label()
        Me.grpExposureMarginExtra = New System.Windows.Forms.GroupBox()
        Me.cmbExchangeExtra = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.chkViewRows = New System.Windows.Forms.CheckBox()
        Me.chkRemoveData = New System.Windows.Forms.CheckBox()
        Me.GrpVar = New System.Windows.Forms.GroupBox()
        Me.RadButton_BSE = New System.Windows.Forms.RadioButton()
        Me.RadButton_NSE = New System.Windows.Forms.RadioButton()
        Me.lblBasketper = New System.Windows.Forms.Label()
        Me.txtBasketPer = New System.Windows.Forms.TextBox()
        Me.lbldptypeype = New System.Windows.Forms.Label()
        Me.txtdptype = New System.Windows.Forms.ComboBox()
        Me.lblCategory = New System.Windows.Forms.Label()
        Me.cmbCategory = New System.Windows.Forms.ComboBox()
        Me.txtBrowse1 = New System.Windows.Forms.TextBox()
        Me.btnBrowse1 = New System.Windows.Forms.Button()
        Me.TabControl1.SuspendLayout()
        Me.tabValidatedRow.SuspendLayout()
        Me.tabErrorRows.SuspendLayout()
        Me.tabFailedRows.SuspendLayout()
        Me.grpClientDealer.SuspendLayout()
        Me.ExpanAttributes.SuspendLayout()
        Me.grpmrvgroups.SuspendLayout()
        Me.grpExposureMarginExtra.SuspendLayout()
        Me.GrpVar.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnUpload
        '
        Me.btnUpload.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnUpload.Location = New System.Drawing.Point(326, 113)
        Me.btnUpload.Name = "btnUpload"
        Me.btnUpload.Size = New System.Drawing.Size(110, 35)
        Me.btnUpload.TabIndex = 4
        Me.btnUpload.Text = "&Upload"
        '
        'txtBrowse
        '
        Me.txtBrowse.Location = New System.Drawing.Point(30, 48)
        Me.txtBrowse.Name = "txtBrowse"
        Me.txtBrowse.Size = New System.Drawing.Size(380, 26)
        Me.txtBrowse.TabIndex = 1
        '
        'btnBrowse
        '
        Me.btnBrowse.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBrowse.Location = New System.Drawing.Point(430, 51)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.Size = New System.Drawing.Size(120, 30)
        Me.btnBrowse.TabIndex = 2
        Me.btnBrowse.Text = "&Browse"
        '
        'cboOptions
        '
        Me.cboOptions.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cboOptions.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cboOptions.Location = New System.Drawing.Point(30, 10)
        Me.cboOptions.Name = "cboOptions"
        Me.cboOptions.Size = New System.Drawing.Size(520, 26)
        Me.cboOptions.TabIndex = 0
        '
        'cmdValidate
        '
        Me.cmdValidate.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdValidate.Location = New System.Drawing.Point(206, 113)
        Me.cmdValidate.Name = "cmdValidate"
        Me.cmdValidate.Size = New System.Drawing.Size(100, 35)
        Me.cmdValidate.TabIndex = 3
        Me.cmdValidate.Text = "&Validate"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.tabValidatedRow)
        Me.TabControl1.Controls.Add(Me.tabErrorRows)
        Me.TabControl1.Controls.Add(Me.tabFailedRows)
        Me.TabControl1.Location = New System.Drawing.Point(20, 158)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(830, 337)
        Me.TabControl1.TabIndex = 7
        '
        'tabValidatedRow
        '
        Me.tabValidatedRow.Controls.Add(Me.chkValidatedRows)
        Me.tabValidatedRow.Controls.Add(Me.lstValidationFine)
        Me.tabValidatedRow.Location = New System.Drawing.Point(4, 27)
        Me.tabValidatedRow.Name = "tabValidatedRow"
        Me.tabValidatedRow.Size = New System.Drawing.Size(822, 306)
        Me.tabValidatedRow.TabIndex = 0
        Me.tabValidatedRow.Text = "Validated Rows"
        '
        'chkValidatedRows
        '
        Me.chkValidatedRows.AutoSize = True
        Me.chkValidatedRows.Location = New System.Drawing.Point(5, 4)
        Me.chkValidatedRows.Name = "chkValidatedRows"
        Me.chkValidatedRows.Size = New System.Drawing.Size(211, 24)
        Me.chkValidatedRows.TabIndex = 6
        Me.chkValidatedRows.Text = "View ValidatedRows"
        Me.chkValidatedRows.UseVisualStyleBackColor = True
        Me.chkValidatedRows.Visible = False
        '
        'lstValidationFine
        '
        Me.lstValidationFine.HorizontalScrollbar = True
        Me.lstValidationFine.ItemHeight = 18
        Me.lstValidationFine.Location = New System.Drawing.Point(4, 4)
        Me.lstValidationFine.Name = "lstValidationFine"
        Me.lstValidationFine.Size = New System.Drawing.Size(806, 292)
        Me.lstValidationFine.TabIndex = 5
        '
        'tabErrorRows
        '
        Me.tabErrorRows.Controls.Add(Me.lstValidationError)
        Me.tabErrorRows.Location = New System.Drawing.Point(4, 27)
        Me.tabErrorRows.Name = "tabErrorRows"
        Me.tabErrorRows.Size = New System.Drawing.Size(822, 306)
        Me.tabErrorRows.TabIndex = 1
        Me.tabErrorRows.Text = "Validation Failed"
        '
        'lstValidationError
        '
        Me.lstValidationError.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstValidationError.ForeColor = System.Drawing.Color.Red
        Me.lstValidationError.HorizontalScrollbar = True
        Me.lstValidationError.ItemHeight = 18
        Me.lstValidationError.Location = New System.Drawing.Point(10, 9)
        Me.lstValidationError.Name = "lstValidationError"
        Me.lstValidationError.Size = New System.Drawing.Size(801, 292)
        Me.lstValidationError.TabIndex = 6
        '
        'tabFailedRows
        '
        Me.tabFailedRows.Controls.Add(Me.lstUpdationFailure)
        Me.tabFailedRows.Location = New System.Drawing.Point(4, 27)
        Me.tabFailedRows.Name = "tabFailedRows"
        Me.tabFailedRows.Size = New System.Drawing.Size(822, 306)
        Me.tabFailedRows.TabIndex = 2
        Me.tabFailedRows.Text = "Updation Failure"
        '
        'lstUpdationFailure
        '
        Me.lstUpdationFailure.ForeColor = System.Drawing.Color.Red
        Me.lstUpdationFailure.HorizontalScrollbar = True
        Me.lstUpdationFailure.ItemHeight = 18
        Me.lstUpdationFailure.Location = New System.Drawing.Point(10, 9)
        Me.lstUpdationFailure.Name = "lstUpdationFailure"
        Me.lstUpdationFailure.Size = New System.Drawing.Size(801, 292)
        Me.lstUpdationFailure.TabIndex = 0
        '
        'lblProduct
        '
        Me.lblProduct.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProduct.Location = New System.Drawing.Point(558, 65)
        Me.lblProduct.Name = "lblProduct"
        Me.lblProduct.Size = New System.Drawing.Size(130, 30)
        Me.lblProduct.TabIndex = 8
        Me.lblProduct.Text = "Product Code"
        '
        'lblBasketName
        '
        Me.lblBasketName.AutoSize = True
        Me.lblBasketName.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBasketName.Location = New System.Drawing.Point(558, 109)
        Me.lblBasketName.Name = "lblBasketName"
        Me.lblBasketName.Size = New System.Drawing.Size(119, 20)
        Me.lblBasketName.TabIndex = 10
        Me.lblBasketName.Text = "Basket Name"
        '
        'txtBasketName
        '
        Me.txtBasketName.Location = New System.Drawing.Point(699, 103)
        Me.txtBasketName.Name = "txtBasketName"
        Me.txtBasketName.Size = New System.Drawing.Size(111, 26)
        Me.txtBasketName.TabIndex = 11
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(406, 503)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(403, 28)
        Me.ProgressBar1.TabIndex = 12
        '
        'grpClientDealer
        '
        Me.grpClientDealer.Controls.Add(Me.radBtnDealerClnt)
        Me.grpClientDealer.Controls.Add(Me.radBtnClntDealer)
        Me.grpClientDealer.Location = New System.Drawing.Point(561, 3)
        Me.grpClientDealer.Name = "grpClientDealer"
        Me.grpClientDealer.Size = New System.Drawing.Size(305, 92)
        Me.grpClientDealer.TabIndex = 13
        Me.grpClientDealer.TabStop = False
        '
        'radBtnDealerClnt
        '
        Me.radBtnDealerClnt.AutoSize = True
        Me.radBtnDealerClnt.Location = New System.Drawing.Point(8, 60)
        Me.radBtnDealerClnt.Name = "radBtnDealerClnt"
        Me.radBtnDealerClnt.Size = New System.Drawing.Size(290, 24)
        Me.radBtnDealerClnt.TabIndex = 11
        Me.radBtnDealerClnt.TabStop = True
        Me.radBtnDealerClnt.Text = "ACCOUNT1|USER1|USER2|USER3"
        Me.radBtnDealerClnt.UseVisualStyleBackColor = True
        '
        'radBtnClntDealer
        '
        Me.radBtnClntDealer.AutoSize = True
        Me.radBtnClntDealer.Location = New System.Drawing.Point(8, 19)
        Me.radBtnClntDealer.Name = "radBtnClntDealer"
        Me.radBtnClntDealer.Size = New System.Drawing.Size(260, 24)
        Me.radBtnClntDealer.TabIndex = 10
        Me.radBtnClntDealer.TabStop = True
        Me.radBtnClntDealer.Text = "USER1|ACCOUNT1|ACCOUNT2"
        Me.radBtnClntDealer.UseVisualStyleBackColor = True
        '
        'cmbProductCode
        '
        Me.cmbProductCode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbProductCode.Location = New System.Drawing.Point(699, 61)
        Me.cmbProductCode.Name = "cmbProductCode"
        Me.cmbProductCode.Size = New System.Drawing.Size(110, 26)
        Me.cmbProductCode.TabIndex = 10
        '
        'ExpanAttributes
        '
        Me.ExpanAttributes.BackColor = System.Drawing.Color.Silver
        Me.ExpanAttributes.BorderColor = System.Drawing.Color.Black
        Me.ExpanAttributes.CaptionColor = System.Drawing.Color.FromArgb(CType(CType(198, Byte), Integer), CType(CType(210, Byte), Integer), CType(CType(248, Byte), Integer))
        Me.ExpanAttributes.CaptionFont = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold)
        Me.ExpanAttributes.CaptionText = "Attributes Acton"
        Me.ExpanAttributes.CaptionTextColor = System.Drawing.Color.FromArgb(CType(CType(33, Byte), Integer), CType(CType(93, Byte), Integer), CType(CType(198, Byte), Integer))
        Me.ExpanAttributes.CaptionTextHighlightColor = System.Drawing.Color.FromArgb(CType(CType(66, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.ExpanAttributes.Controls.Add(Me.chkLstAttributesAction)
        Me.ExpanAttributes.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ExpanAttributes.Location = New System.Drawing.Point(488, 122)
        Me.ExpanAttributes.Name = "ExpanAttributes"
        Me.ExpanAttributes.Padding = New System.Windows.Forms.Padding(0, 25, 0, 0)
        Me.ExpanAttributes.Size = New System.Drawing.Size(337, 311)
        Me.ExpanAttributes.TabIndex = 16
        '
        'chkLstAttributesAction
        '
        Me.chkLstAttributesAction.FormattingEnabled = True
        Me.chkLstAttributesAction.Location = New System.Drawing.Point(4, 35)
        Me.chkLstAttributesAction.Name = "chkLstAttributesAction"
        Me.chkLstAttributesAction.Size = New System.Drawing.Size(330, 213)
        Me.chkLstAttributesAction.TabIndex = 17
        '
        'chkAttributesAction
        '
        Me.chkAttributesAction.AutoSize = True
        Me.chkAttributesAction.Location = New System.Drawing.Point(498, 89)
        Me.chkAttributesAction.Name = "chkAttributesAction"
        Me.chkAttributesAction.Size = New System.Drawing.Size(271, 24)
        Me.chkAttributesAction.TabIndex = 18
        Me.chkAttributesAction.Text = "Select Attributes Action"
        Me.chkAttributesAction.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(261, 80)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(59, 21)
        Me.Button1.TabIndex = 19
        Me.Button1.Text = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        Me.Button1.Visible = False
        '
        'chkPostFixBroker
        '
        Me.chkPostFixBroker.AutoSize = True
        Me.chkPostFixBroker.Location = New System.Drawing.Point(25, 113)
        Me.chkPostFixBroker.Name = "chkPostFixBroker"
        Me.chkPostFixBroker.Size = New System.Drawing.Size(171, 24)
        Me.chkPostFixBroker.TabIndex = 20
        Me.chkPostFixBroker.Text = "PostFix Broker"
        Me.chkPostFixBroker.UseVisualStyleBackColor = True
        '
        'grpmrvgroups
        '
        Me.grpmrvgroups.Controls.Add(Me.cmbExchange)
        Me.grpmrvgroups.Controls.Add(Me.txtGroupName)
        Me.grpmrvgroups.Controls.Add(Me.Label1)
        Me.grpmrvgroups.Controls.Add(Me.lblGrpName)
        Me.grpmrvgroups.Location = New System.Drawing.Point(561, 3)
        Me.grpmrvgroups.Name = "grpmrvgroups"
        Me.grpmrvgroups.Size = New System.Drawing.Size(273, 84)
        Me.grpmrvgroups.TabIndex = 21
        Me.grpmrvgroups.TabStop = False
        '
        'cmbExchange
        '
        Me.cmbExchange.FormattingEnabled = True
        Me.cmbExchange.Location = New System.Drawing.Point(112, 51)
        Me.cmbExchange.Name = "cmbExchange"
        Me.cmbExchange.Size = New System.Drawing.Size(152, 26)
        Me.cmbExchange.TabIndex = 3
        '
        'txtGroupName
        '
        Me.txtGroupName.Location = New System.Drawing.Point(112, 15)
        Me.txtGroupName.Name = "txtGroupName"
        Me.txtGroupName.Size = New System.Drawing.Size(152, 26)
        Me.txtGroupName.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 56)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(89, 20)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Exchange"
        '
        'lblGrpName
        '
        Me.lblGrpName.AutoSize = True
        Me.lblGrpName.Location = New System.Drawing.Point(8, 23)
        Me.lblGrpName.Name = "lblGrpName"
        Me.lblGrpName.Size = New System.Drawing.Size(99, 20)
        Me.lblGrpName.TabIndex = 0
        Me.lblGrpName.Text = "GroupName"
        '
        'grpExposureMarginExtra
        '
        Me.grpExposureMarginExtra.Controls.Add(Me.cmbExchangeExtra)
        Me.grpExposureMarginExtra.Controls.Add(Me.Label2)
        Me.grpExposureMarginExtra.Location = New System.Drawing.Point(561, 3)
        Me.grpExposureMarginExtra.Name = "grpExposureMarginExtra"
        Me.grpExposureMarginExtra.Size = New System.Drawing.Size(238, 54)
        Me.grpExposureMarginExtra.TabIndex = 22
        Me.grpExposureMarginExtra.TabStop = False
        '
        'cmbExchangeExtra
        '
        Me.cmbExchangeExtra.FormattingEnabled = True
        Me.cmbExchangeExtra.Location = New System.Drawing.Point(111, 18)
        Me.cmbExchangeExtra.Name = "cmbExchangeExtra"
        Me.cmbExchangeExtra.Size = New System.Drawing.Size(119, 26)
        Me.cmbExchangeExtra.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(8, 23)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(89, 20)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Exchange"
        '
        'chkViewRows
        '
        Me.chkViewRows.AutoSize = True
        Me.chkViewRows.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkViewRows.Location = New System.Drawing.Point(25, 89)
        Me.chkViewRows.Name = "chkViewRows"
        Me.chkViewRows.Size = New System.Drawing.Size(121, 24)
        Me.chkViewRows.TabIndex = 23
        Me.chkViewRows.Text = "View Rows"
        Me.chkViewRows.UseVisualStyleBackColor = True
        '
        'chkRemoveData
        '
        Me.chkRemoveData.AutoSize = True
        Me.chkRemoveData.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkRemoveData.Location = New System.Drawing.Point(206, 80)
        Me.chkRemoveData.Name = "chkRemoveData"
        Me.chkRemoveData.Size = New System.Drawing.Size(241, 24)
        Me.chkRemoveData.TabIndex = 24
        Me.chkRemoveData.Text = "Clear Fields If Blank"
        Me.chkRemoveData.UseVisualStyleBackColor = True
        '
        'GrpVar
        '
        Me.GrpVar.Controls.Add(Me.RadButton_BSE)
        Me.GrpVar.Controls.Add(Me.RadButton_NSE)
        Me.GrpVar.Location = New System.Drawing.Point(561, 9)
        Me.GrpVar.Name = "GrpVar"
        Me.GrpVar.Size = New System.Drawing.Size(181, 67)
        Me.GrpVar.TabIndex = 25
        Me.GrpVar.TabStop = False
        Me.GrpVar.Text = "Var File"
        '
        'RadButton_BSE
        '
        Me.RadButton_BSE.AutoSize = True
        Me.RadButton_BSE.Location = New System.Drawing.Point(81, 27)
        Me.RadButton_BSE.Name = "RadButton_BSE"
        Me.RadButton_BSE.Size = New System.Drawing.Size(60, 24)
        Me.RadButton_BSE.TabIndex = 1
        Me.RadButton_BSE.TabStop = True
        Me.RadButton_BSE.Text = "BSE"
        Me.RadButton_BSE.UseVisualStyleBackColor = True
        '
        'RadButton_NSE
        '
        Me.RadButton_NSE.AutoSize = True
        Me.RadButton_NSE.Location = New System.Drawing.Point(11, 27)
        Me.RadButton_NSE.Name = "RadButton_NSE"
        Me.RadButton_NSE.Size = New System.Drawing.Size(60, 24)
        Me.RadButton_NSE.TabIndex = 0
        Me.RadButton_NSE.TabStop = True
        Me.RadButton_NSE.Text = "NSE"
        Me.RadButton_NSE.UseVisualStyleBackColor = True
        '
        'lblBasketper
        '
        Me.lblBasketper.AutoSize = True
        Me.lblBasketper.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBasketper.Location = New System.Drawing.Point(558, 144)
        Me.lblBasketper.Name = "lblBasketper"
        Me.lblBasketper.Size = New System.Drawing.Size(109, 20)
        Me.lblBasketper.TabIndex = 26
        Me.lblBasketper.Text = "Basket Per"
        '
        'txtBasketPer
        '
        Me.txtBasketPer.Location = New System.Drawing.Point(699, 138)
        Me.txtBasketPer.Name = "txtBasketPer"
        Me.txtBasketPer.Size = New System.Drawing.Size(112, 26)
        Me.txtBasketPer.TabIndex = 12
        '
        'lbldptypeype
        '
        Me.lbldptypeype.AutoSize = True
        Me.lbldptypeype.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbldptypeype.Location = New System.Drawing.Point(554, 98)
        Me.lbldptypeype.Name = "lbldptypeype"
        Me.lbldptypeype.Size = New System.Drawing.Size(79, 20)
        Me.lbldptypeype.TabIndex = 27
        Me.lbldptypeype.Text = "DP Type"
        '
        'txtdptype
        '
        Me.txtdptype.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.txtdptype.FormattingEnabled = True
        Me.txtdptype.Location = New System.Drawing.Point(642, 95)
        Me.txtdptype.Name = "txtdptype"
        Me.txtdptype.Size = New System.Drawing.Size(77, 26)
        Me.txtdptype.TabIndex = 29
        '
        'lblCategory
        '
        Me.lblCategory.AutoSize = True
        Me.lblCategory.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCategory.Location = New System.Drawing.Point(558, 99)
        Me.lblCategory.Name = "lblCategory"
        Me.lblCategory.Size = New System.Drawing.Size(89, 20)
        Me.lblCategory.TabIndex = 30
        Me.lblCategory.Text = "Category"
        '
        'cmbCategory
        '
        Me.cmbCategory.FormattingEnabled = True
        Me.cmbCategory.Location = New System.Drawing.Point(648, 94)
        Me.cmbCategory.Name = "cmbCategory"
        Me.cmbCategory.Size = New System.Drawing.Size(151, 26)
        Me.cmbCategory.TabIndex = 31
        '
        'txtBrowse1
        '
        Me.txtBrowse1.Location = New System.Drawing.Point(246, 80)
        Me.txtBrowse1.Name = "txtBrowse1"
        Me.txtBrowse1.Size = New System.Drawing.Size(164, 26)
        Me.txtBrowse1.TabIndex = 33
        Me.txtBrowse1.Visible = False
        '
        'btnBrowse1
        '
        Me.btnBrowse1.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBrowse1.Location = New System.Drawing.Point(432, 85)
        Me.btnBrowse1.Name = "btnBrowse1"
        Me.btnBrowse1.Size = New System.Drawing.Size(118, 29)
        Me.btnBrowse1.TabIndex = 32
        Me.btnBrowse1.Text = "Browse"
        Me.btnBrowse1.UseVisualStyleBackColor = True
        Me.btnBrowse1.Visible = False
        '
        'frmFileUpload
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(10, 19)
        Me.ClientSize = New System.Drawing.Size(877, 547)
        Me.Controls.Add(Me.txtBrowse1)
        Me.Controls.Add(Me.btnBrowse1)
        Me.Controls.Add(Me.cmbCategory)
        Me.Controls.Add(Me.lblCategory)
        Me.Controls.Add(Me.txtdptype)
        Me.Controls.Add(Me.lbldptypeype)
        Me.Controls.Add(Me.txtBasketPer)
        Me.Controls.Add(Me.lblBasketper)
        Me.Controls.Add(Me.GrpVar)
        Me.Controls.Add(Me.chkRemoveData)
        Me.Controls.Add(Me.chkViewRows)
        Me.Controls.Add(Me.grpmrvgroups)
        Me.Controls.Add(Me.chkPostFixBroker)
        Me.Controls.Add(Me.grpExposureMarginExtra)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.grpClientDealer)
        Me.Controls.Add(Me.chkAttributesAction)
        Me.Controls.Add(Me.ExpanAttributes)
        Me.Controls.Add(Me.cmbProductCode)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.txtBasketName)
        Me.Controls.Add(Me.lblBasketName)
        Me.Controls.Add(Me.lblProduct)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.cmdValidate)
        Me.Controls.Add(Me.cboOptions)
        Me.Controls.Add(Me.btnBrowse)
        Me.Controls.Add(Me.txtBrowse)
        Me.Controls.Add(Me.btnUpload)
        Me.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MaximizeBox = False
        Me.Name = "frmFileUpload"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "File Upload"
        Me.TabControl1.ResumeLayout(False)
        Me.tabValidatedRow.ResumeLayout(False)
        Me.tabValidatedRow.PerformLayout()
        Me.tabErrorRows.ResumeLayout(False)
        Me.tabFailedRows.ResumeLayout(False)
        Me.grpClientDealer.ResumeLayout(False)
        Me.grpClientDealer.PerformLayout()
        Me.ExpanAttributes.ResumeLayout(False)
        Me.grpmrvgroups.ResumeLayout(False)
        Me.grpmrvgroups.PerformLayout()
        Me.grpExposureMarginExtra.ResumeLayout(False)
        Me.grpExposureMarginExtra.PerformLayout()
        Me.GrpVar.ResumeLayout(False)
        Me.GrpVar.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    ''' <summary>
    ''' Lets the user pick the upload file and puts its full path into txtBrowse.
    ''' </summary>
    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        Dim file As StreamReader
        Try
            With OpenFileDialog1
                ' The filter is read as description|pattern pairs, three here; the first pair
                ' (CSV) is the one selected when the dialog opens.
                .Filter = "CSV files (*.CSV)|*.CSV|txt files (*.txt) |*.txt|(*.*)All files|*.*"
                If .ShowDialog = Windows.Forms.DialogResult.OK Then
                    ' Only the chosen path is stored; the file is not opened here. Cancelling
                    ' leaves any earlier path in the box unchanged.
                    txtBrowse.Text = .FileName
                End If
            End With
            ' The dialog is disposed once the user has closed it, whether a file was picked or
            ' not.
            OpenFileDialog1.Dispose()
        Catch ex As Exception
            ' Any error from the dialog is shown to the user and not rethrown, so the click always
            ' ends normally.
            MessageBox.Show(ex.Message)
        Finally
            If Not file Is Nothing Then
                file.Close()
            End If

        End Try


    End Sub

  
    ''' <summary>
    ''' Drops the main form's reference to this screen as it closes, so that reference never points
    ''' at a closed form.
    ''' </summary>
    Private Sub frmFileUpload_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        modGeneral.theMDIform.ofrmFileUpload = Nothing
    End Sub


End Class
