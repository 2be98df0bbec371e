Partial Class MDIForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents mnu As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileUpload As System.Windows.Forms.MenuItem
    Friend WithEvents mnuStartServer As System.Windows.Forms.MenuItem
    Friend WithEvents stsBar As System.Windows.Forms.StatusBar
    Friend WithEvents StatusBarPanel1 As System.Windows.Forms.StatusBarPanel
    Friend WithEvents mnuExit As System.Windows.Forms.MenuItem
    Friend WithEvents mnuLogin As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCorpActPS03 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuHelp As System.Windows.Forms.MenuItem
    Friend WithEvents mnuBOInterface As System.Windows.Forms.MenuItem
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAbout As System.Windows.Forms.MenuItem
    Friend WithEvents lstLogs As System.Windows.Forms.ListBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents chkALL As System.Windows.Forms.CheckBox
    Friend WithEvents chkScripmas As System.Windows.Forms.CheckBox
    Friend WithEvents chkmcxScrips As System.Windows.Forms.CheckBox
    Friend WithEvents chkncdexContract As System.Windows.Forms.CheckBox
    Friend WithEvents btnUpload As System.Windows.Forms.Button
    Friend WithEvents chkContractMasterCD As System.Windows.Forms.CheckBox
    Friend WithEvents chkEquity As System.Windows.Forms.CheckBox
    Friend WithEvents chknnf As System.Windows.Forms.CheckBox
    Friend WithEvents chkContractMaster As System.Windows.Forms.CheckBox
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents mnuBSEDetails As System.Windows.Forms.MenuItem
    Friend WithEvents lst_om_response As System.Windows.Forms.ListBox
    Friend WithEvents chkDGCXContractMaster As System.Windows.Forms.CheckBox
    Friend WithEvents grpLogin As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnLogin As System.Windows.Forms.Button
    Friend WithEvents txtPwd As System.Windows.Forms.TextBox
    Friend WithEvents txtUserName As System.Windows.Forms.TextBox
    Friend WithEvents chkMF As System.Windows.Forms.CheckBox
    Friend WithEvents mnuUploadOptionSetting As System.Windows.Forms.MenuItem
    Friend WithEvents chkBSEFOSeries As System.Windows.Forms.CheckBox
    Friend WithEvents chkmcxsxScrips As System.Windows.Forms.CheckBox
    Friend WithEvents chkNSELContractmaster As System.Windows.Forms.CheckBox
    Friend WithEvents txt_om_response As System.Windows.Forms.TextBox
    Friend WithEvents chkSLBMcontract As System.Windows.Forms.CheckBox
    Friend WithEvents mnuSLBMPosition As System.Windows.Forms.MenuItem
    Friend WithEvents chkMCXSXEQ As System.Windows.Forms.CheckBox
    Friend WithEvents chkMCXSXFO As System.Windows.Forms.CheckBox
    Friend WithEvents mnuNSDL_CDSL_Holding As System.Windows.Forms.MenuItem
    Friend WithEvents chk_bse_cds As System.Windows.Forms.CheckBox
    Friend WithEvents chkACEContract As System.Windows.Forms.CheckBox
    Friend WithEvents chkNMCE As System.Windows.Forms.CheckBox
    Friend WithEvents mnuuploadlimit As System.Windows.Forms.MenuItem
    Friend WithEvents chkICEXContract As System.Windows.Forms.CheckBox
    Friend WithEvents chkbinx As System.Windows.Forms.CheckBox
    Friend WithEvents chkCrossCurrency As System.Windows.Forms.CheckBox
    Friend WithEvents grpDisclaimer As System.Windows.Forms.GroupBox
    Friend WithEvents lblDisclaimer As System.Windows.Forms.Label
    Friend WithEvents btnno As System.Windows.Forms.Button
    Friend WithEvents btnyes As System.Windows.Forms.Button
    Friend WithEvents chkBSECommodity As System.Windows.Forms.CheckBox
    Friend WithEvents chkNSECommodity As System.Windows.Forms.CheckBox
    Friend WithEvents mnumaillog As System.Windows.Forms.MenuItem
    Friend WithEvents mnuInteroperability As System.Windows.Forms.MenuItem
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
      Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu(components)
        Me.mnu = New System.Windows.Forms.MenuItem
        Me.mnuStartServer = New System.Windows.Forms.MenuItem
        Me.mnuLogin = New System.Windows.Forms.MenuItem
        Me.mnuFileUpload = New System.Windows.Forms.MenuItem
        Me.mnuCorpActPS03 = New System.Windows.Forms.MenuItem
        Me.mnuSLBMPosition = New System.Windows.Forms.MenuItem
        Me.mnuNSDL_CDSL_Holding = New System.Windows.Forms.MenuItem
        Me.mnuInteroperability = New System.Windows.Forms.MenuItem
        Me.mnuBSEDetails = New System.Windows.Forms.MenuItem
        Me.mnuUploadOptionSetting = New System.Windows.Forms.MenuItem
        Me.mnuuploadlimit = New System.Windows.Forms.MenuItem
        Me.mnumaillog = New System.Windows.Forms.MenuItem
        Me.mnuExit = New System.Windows.Forms.MenuItem
        Me.mnuHelp = New System.Windows.Forms.MenuItem
        Me.mnuBOInterface = New System.Windows.Forms.MenuItem
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.mnuAbout = New System.Windows.Forms.MenuItem
        Me.stsBar = New System.Windows.Forms.StatusBar
        Me.StatusBarPanel1 = New System.Windows.Forms.StatusBarPanel
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
        Me.Button1 = New System.Windows.Forms.Button
        Me.grpDisclaimer = New System.Windows.Forms.GroupBox
        Me.btnno = New System.Windows.Forms.Button
        Me.btnyes = New System.Windows.Forms.Button
        Me.lblDisclaimer = New System.Windows.Forms.Label
        Me.grpLogin = New System.Windows.Forms.GroupBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnLogin = New System.Windows.Forms.Button
        Me.txtPwd = New System.Windows.Forms.TextBox
        Me.txtUserName = New System.Windows.Forms.TextBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.chkNSECommodity = New System.Windows.Forms.CheckBox
        Me.chkBSECommodity = New System.Windows.Forms.CheckBox
        Me.chkCrossCurrency = New System.Windows.Forms.CheckBox
        Me.chkbinx = New System.Windows.Forms.CheckBox
        Me.chkICEXContract = New System.Windows.Forms.CheckBox
        Me.chkNMCE = New System.Windows.Forms.CheckBox
        Me.chkACEContract = New System.Windows.Forms.CheckBox
        Me.chk_bse_cds = New System.Windows.Forms.CheckBox
        Me.chkMCXSXFO = New System.Windows.Forms.CheckBox
        Me.chkMCXSXEQ = New System.Windows.Forms.CheckBox
        Me.chkSLBMcontract = New System.Windows.Forms.CheckBox
        Me.chkNSELContractmaster = New System.Windows.Forms.CheckBox
        Me.chkmcxsxScrips = New System.Windows.Forms.CheckBox
        Me.chkBSEFOSeries = New System.Windows.Forms.CheckBox
        Me.chkMF = New System.Windows.Forms.CheckBox
        Me.chkDGCXContractMaster = New System.Windows.Forms.CheckBox
        Me.chkALL = New System.Windows.Forms.CheckBox
        Me.chkScripmas = New System.Windows.Forms.CheckBox
        Me.chkmcxScrips = New System.Windows.Forms.CheckBox
        Me.chkncdexContract = New System.Windows.Forms.CheckBox
        Me.btnUpload = New System.Windows.Forms.Button
        Me.chkContractMasterCD = New System.Windows.Forms.CheckBox
        Me.chkEquity = New System.Windows.Forms.CheckBox
        Me.chknnf = New System.Windows.Forms.CheckBox
        Me.chkContractMaster = New System.Windows.Forms.CheckBox
        Me.txt_om_response = New System.Windows.Forms.TextBox
        Me.lst_om_response = New System.Windows.Forms.ListBox
        Me.lstLogs = New System.Windows.Forms.ListBox
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        CType(Me.StatusBarPanel1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.grpDisclaimer.SuspendLayout()
        Me.grpLogin.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnu, Me.mnuHelp})
        '
        'mnu
        '
        Me.mnu.Index = 0
        Me.mnu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuStartServer, Me.mnuLogin, Me.mnuFileUpload, Me.mnuCorpActPS03, Me.mnuSLBMPosition, Me.mnuNSDL_CDSL_Holding, Me.mnuInteroperability, Me.mnuBSEDetails, Me.mnuUploadOptionSetting, Me.mnuuploadlimit, Me.mnumaillog, Me.mnuExit})
        Me.mnu.Text = "Menu"
        '
        'mnuStartServer
        '
        Me.mnuStartServer.Index = 0
        Me.mnuStartServer.Text = "Start Server"
        '
        'mnuLogin
        '
        Me.mnuLogin.Index = 1
        Me.mnuLogin.Text = "Login"
        '
        'mnuFileUpload
        '
        Me.mnuFileUpload.Index = 2
        Me.mnuFileUpload.Text = "File Upload"
        '
        'mnuCorpActPS03
        '
        Me.mnuCorpActPS03.Index = 3
        Me.mnuCorpActPS03.Text = "Corporate Action - PS03"
        '
        'mnuSLBMPosition
        '
        Me.mnuSLBMPosition.Index = 4
        Me.mnuSLBMPosition.Text = "SLBM Position"
        '
        'mnuNSDL_CDSL_Holding
        '
        Me.mnuNSDL_CDSL_Holding.Index = 5
        Me.mnuNSDL_CDSL_Holding.Text = "NSDL-CDSL Holdings Upload"
        '
        'mnuInteroperability
        '
        Me.mnuInteroperability.Index = 6
        Me.mnuInteroperability.Text = "Interoperability "
        '
        'mnuBSEDetails
        '
        Me.mnuBSEDetails.Index = 7
        Me.mnuBSEDetails.Text = "Get BSE Details"
        Me.mnuBSEDetails.Visible = False
        '
        'mnuUploadOptionSetting
        '
        Me.mnuUploadOptionSetting.Index = 8
        Me.mnuUploadOptionSetting.Text = "Upload Option Setting"
        '
        'mnuuploadlimit
        '
        Me.mnuuploadlimit.Index = 9
        Me.mnuuploadlimit.Text = "Upload Row Limit Setting"
        '
        'mnumaillog
        '
        Me.mnumaillog.Index = 10
        Me.mnumaillog.Text = "Mail Log"
        '
        'mnuExit
        '
        Me.mnuExit.Index = 11
        Me.mnuExit.Text = "Exit"
        '
        'mnuHelp
        '
        Me.mnuHelp.Index = 1
        Me.mnuHelp.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuBOInterface, Me.MenuItem1, Me.MenuItem2, Me.mnuAbout})
        Me.mnuHelp.Text = "Help"
        Me.mnuHelp.Visible = False
        '
        'mnuBOInterface
        '
        Me.mnuBOInterface.Index = 0
        Me.mnuBOInterface.Text = "BO-Interface"
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 1
        Me.MenuItem1.Text = "ABC"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 2
        Me.MenuItem2.Text = "HTML"
        Me.MenuItem2.Visible = False
        '
        'mnuAbout
        '
        Me.mnuAbout.Index = 3
        Me.mnuAbout.Text = "About"
        '
        'stsBar
        '
        Me.stsBar.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.stsBar.Location = New System.Drawing.Point(0, 532)
        Me.stsBar.Name = "stsBar"
        Me.stsBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.StatusBarPanel1})
        Me.stsBar.ShowPanels = True
        Me.stsBar.Size = New System.Drawing.Size(976, 39)
        Me.stsBar.TabIndex = 1
        Me.stsBar.Text = "StatusBar1"
        '
        'StatusBarPanel1
        '
        Me.StatusBarPanel1.Name = "StatusBarPanel1"
        Me.StatusBarPanel1.Text = "StatusBarPanel1"
        Me.StatusBarPanel1.Width = 400
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainer1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.SplitContainer1.Location = New System.Drawing.Point(15, 1)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.Button1)
        Me.SplitContainer1.Panel1.Controls.Add(Me.grpDisclaimer)
        Me.SplitContainer1.Panel1.Controls.Add(Me.grpLogin)
        Me.SplitContainer1.Panel1.Controls.Add(Me.GroupBox1)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.txt_om_response)
        Me.SplitContainer1.Panel2.Controls.Add(Me.lst_om_response)
        Me.SplitContainer1.Panel2.Controls.Add(Me.lstLogs)
        Me.SplitContainer1.Size = New System.Drawing.Size(961, 523)
        Me.SplitContainer1.SplitterDistance = 338
        Me.SplitContainer1.TabIndex = 0
        Me.SplitContainer1.TabStop = False
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(806, 377)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(94, 30)
        Me.Button1.TabIndex = 3
        Me.Button1.Text = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        Me.Button1.Visible = False
        '
        'grpDisclaimer
        '
        Me.grpDisclaimer.Controls.Add(Me.btnno)
        Me.grpDisclaimer.Controls.Add(Me.btnyes)
        Me.grpDisclaimer.Controls.Add(Me.lblDisclaimer)
        Me.grpDisclaimer.Location = New System.Drawing.Point(520, 25)
        Me.grpDisclaimer.Name = "grpDisclaimer"
        Me.grpDisclaimer.Size = New System.Drawing.Size(434, 256)
        Me.grpDisclaimer.TabIndex = 2
        Me.grpDisclaimer.TabStop = False
        Me.grpDisclaimer.Text = "Disclaimer"
        '
        'btnno
        '
        Me.btnno.Location = New System.Drawing.Point(250, 217)
        Me.btnno.Name = "btnno"
        Me.btnno.Size = New System.Drawing.Size(94, 29)
        Me.btnno.TabIndex = 2
        Me.btnno.Text = "No"
        Me.btnno.UseVisualStyleBackColor = True
        '
        'btnyes
        '
        Me.btnyes.Location = New System.Drawing.Point(70, 215)
        Me.btnyes.Name = "btnyes"
        Me.btnyes.Size = New System.Drawing.Size(94, 29)
        Me.btnyes.TabIndex = 1
        Me.btnyes.Text = "YES"
        Me.btnyes.UseVisualStyleBackColor = True
        '
        'lblDisclaimer
        '
        Me.lblDisclaimer.Location = New System.Drawing.Point(20, 32)
        Me.lblDisclaimer.Name = "lblDisclaimer"
        Me.lblDisclaimer.Size = New System.Drawing.Size(389, 158)
        Me.lblDisclaimer.TabIndex = 0
        Me.lblDisclaimer.Text = "Disclaimer"
        '
        'grpLogin
        '
        Me.grpLogin.Controls.Add(Me.Label2)
        Me.grpLogin.Controls.Add(Me.Label1)
        Me.grpLogin.Controls.Add(Me.btnCancel)
        Me.grpLogin.Controls.Add(Me.btnLogin)
        Me.grpLogin.Controls.Add(Me.txtPwd)
        Me.grpLogin.Controls.Add(Me.txtUserName)
        Me.grpLogin.Location = New System.Drawing.Point(659, 163)
        Me.grpLogin.Name = "grpLogin"
        Me.grpLogin.Size = New System.Drawing.Size(350, 185)
        Me.grpLogin.TabIndex = 0
        Me.grpLogin.TabStop = False
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label2.Location = New System.Drawing.Point(8, 75)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(90, 30)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Password"
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label1.Location = New System.Drawing.Point(8, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(100, 30)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "User Name"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnCancel.Location = New System.Drawing.Point(245, 125)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(90, 41)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "&Cancel"
        '
        'btnLogin
        '
        Me.btnLogin.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnLogin.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnLogin.Location = New System.Drawing.Point(115, 125)
        Me.btnLogin.Name = "btnLogin"
        Me.btnLogin.Size = New System.Drawing.Size(90, 41)
        Me.btnLogin.TabIndex = 2
        Me.btnLogin.Text = "&Login"
        '
        'txtPwd
        '
        Me.txtPwd.Location = New System.Drawing.Point(115, 77)
        Me.txtPwd.Name = "txtPwd"
        Me.txtPwd.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPwd.Size = New System.Drawing.Size(220, 26)
        Me.txtPwd.TabIndex = 1
        '
        'txtUserName
        '
        Me.txtUserName.Location = New System.Drawing.Point(115, 24)
        Me.txtUserName.Name = "txtUserName"
        Me.txtUserName.Size = New System.Drawing.Size(220, 26)
        Me.txtUserName.TabIndex = 0
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.chkNSECommodity)
        Me.GroupBox1.Controls.Add(Me.chkBSECommodity)
        Me.GroupBox1.Controls.Add(Me.chkCrossCurrency)
        Me.GroupBox1.Controls.Add(Me.chkbinx)
        Me.GroupBox1.Controls.Add(Me.chkICEXContract)
        Me.GroupBox1.Controls.Add(Me.chkNMCE)
        Me.GroupBox1.Controls.Add(Me.chkACEContract)
        Me.GroupBox1.Controls.Add(Me.chk_bse_cds)
        Me.GroupBox1.Controls.Add(Me.chkMCXSXFO)
        Me.GroupBox1.Controls.Add(Me.chkMCXSXEQ)
        Me.GroupBox1.Controls.Add(Me.chkSLBMcontract)
        Me.GroupBox1.Controls.Add(Me.chkNSELContractmaster)
        Me.GroupBox1.Controls.Add(Me.chkmcxsxScrips)
        Me.GroupBox1.Controls.Add(Me.chkBSEFOSeries)
        Me.GroupBox1.Controls.Add(Me.chkMF)
        Me.GroupBox1.Controls.Add(Me.chkDGCXContractMaster)
        Me.GroupBox1.Controls.Add(Me.chkALL)
        Me.GroupBox1.Controls.Add(Me.chkScripmas)
        Me.GroupBox1.Controls.Add(Me.chkmcxScrips)
        Me.GroupBox1.Controls.Add(Me.chkncdexContract)
        Me.GroupBox1.Controls.Add(Me.btnUpload)
        Me.GroupBox1.Controls.Add(Me.chkContractMasterCD)
        Me.GroupBox1.Controls.Add(Me.chkEquity)
        Me.GroupBox1.Controls.Add(Me.chknnf)
        Me.GroupBox1.Controls.Add(Me.chkContractMaster)
        Me.GroupBox1.Location = New System.Drawing.Point(16, 34)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(635, 395)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        '
        'chkNSECommodity
        '
        Me.chkNSECommodity.AutoSize = True
        Me.chkNSECommodity.Location = New System.Drawing.Point(249, 327)
        Me.chkNSECommodity.Name = "chkNSECommodity"
        Me.chkNSECommodity.Size = New System.Drawing.Size(161, 24)
        Me.chkNSECommodity.TabIndex = 35
        Me.chkNSECommodity.Text = "NSE Commodity"
        Me.chkNSECommodity.UseVisualStyleBackColor = True
        '
        'chkBSECommodity
        '
        Me.chkBSECommodity.AutoSize = True
        Me.chkBSECommodity.Location = New System.Drawing.Point(8, 327)
        Me.chkBSECommodity.Name = "chkBSECommodity"
        Me.chkBSECommodity.Size = New System.Drawing.Size(161, 24)
        Me.chkBSECommodity.TabIndex = 34
        Me.chkBSECommodity.Text = "BSE Commodity"
        Me.chkBSECommodity.UseVisualStyleBackColor = True
        '
        'chkCrossCurrency
        '
        Me.chkCrossCurrency.AutoSize = True
        Me.chkCrossCurrency.Location = New System.Drawing.Point(249, 301)
        Me.chkCrossCurrency.Name = "chkCrossCurrency"
        Me.chkCrossCurrency.Size = New System.Drawing.Size(371, 24)
        Me.chkCrossCurrency.TabIndex = 33
        Me.chkCrossCurrency.Text = "Cross Currency - Settlement Prices"
        Me.chkCrossCurrency.UseVisualStyleBackColor = True
        '
        'chkbinx
        '
        Me.chkbinx.AutoSize = True
        Me.chkbinx.Location = New System.Drawing.Point(8, 362)
        Me.chkbinx.Name = "chkbinx"
        Me.chkbinx.Size = New System.Drawing.Size(231, 24)
        Me.chkbinx.TabIndex = 32
        Me.chkbinx.Text = "BINX Contract Master"
        Me.chkbinx.UseVisualStyleBackColor = True
        '
        'chkICEXContract
        '
        Me.chkICEXContract.AutoSize = True
        Me.chkICEXContract.Location = New System.Drawing.Point(8, 294)
        Me.chkICEXContract.Name = "chkICEXContract"
        Me.chkICEXContract.Size = New System.Drawing.Size(231, 24)
        Me.chkICEXContract.TabIndex = 31
        Me.chkICEXContract.Text = "ICEX Contract Master"
        Me.chkICEXContract.UseVisualStyleBackColor = True
        '
        'chkNMCE
        '
        Me.chkNMCE.AutoSize = True
        Me.chkNMCE.Location = New System.Drawing.Point(249, 269)
        Me.chkNMCE.Name = "chkNMCE"
        Me.chkNMCE.Size = New System.Drawing.Size(231, 24)
        Me.chkNMCE.TabIndex = 30
        Me.chkNMCE.Text = "NMCE Contract Master"
        Me.chkNMCE.UseVisualStyleBackColor = True
        '
        'chkACEContract
        '
        Me.chkACEContract.AutoSize = True
        Me.chkACEContract.Location = New System.Drawing.Point(8, 265)
        Me.chkACEContract.Name = "chkACEContract"
        Me.chkACEContract.Size = New System.Drawing.Size(221, 24)
        Me.chkACEContract.TabIndex = 29
        Me.chkACEContract.Text = "ACE Contract Master"
        Me.chkACEContract.UseVisualStyleBackColor = True
        '
        'chk_bse_cds
        '
        Me.chk_bse_cds.AutoSize = True
        Me.chk_bse_cds.Location = New System.Drawing.Point(8, 232)
        Me.chk_bse_cds.Name = "chk_bse_cds"
        Me.chk_bse_cds.Size = New System.Drawing.Size(91, 24)
        Me.chk_bse_cds.TabIndex = 28
        Me.chk_bse_cds.Text = "BSE CS"
        Me.chk_bse_cds.UseVisualStyleBackColor = True
        '
        'chkMCXSXFO
        '
        Me.chkMCXSXFO.AutoSize = True
        Me.chkMCXSXFO.Location = New System.Drawing.Point(249, 236)
        Me.chkMCXSXFO.Name = "chkMCXSXFO"
        Me.chkMCXSXFO.Size = New System.Drawing.Size(241, 24)
        Me.chkMCXSXFO.TabIndex = 25
        Me.chkMCXSXFO.Text = "MCX-SX-FO ScripMaster"
        Me.chkMCXSXFO.UseVisualStyleBackColor = True
        '
        'chkMCXSXEQ
        '
        Me.chkMCXSXEQ.AutoSize = True
        Me.chkMCXSXEQ.Location = New System.Drawing.Point(249, 198)
        Me.chkMCXSXEQ.Name = "chkMCXSXEQ"
        Me.chkMCXSXEQ.Size = New System.Drawing.Size(241, 24)
        Me.chkMCXSXEQ.TabIndex = 24
        Me.chkMCXSXEQ.Text = "MCX-SX-EQ ScripMaster"
        Me.chkMCXSXEQ.UseVisualStyleBackColor = True
        '
        'chkSLBMcontract
        '
        Me.chkSLBMcontract.AutoSize = True
        Me.chkSLBMcontract.Location = New System.Drawing.Point(249, 165)
        Me.chkSLBMcontract.Name = "chkSLBMcontract"
        Me.chkSLBMcontract.Size = New System.Drawing.Size(231, 24)
        Me.chkSLBMcontract.TabIndex = 23
        Me.chkSLBMcontract.Text = "SLBM Contract Master"
        Me.chkSLBMcontract.UseVisualStyleBackColor = True
        '
        'chkNSELContractmaster
        '
        Me.chkNSELContractmaster.AutoSize = True
        Me.chkNSELContractmaster.Location = New System.Drawing.Point(249, 129)
        Me.chkNSELContractmaster.Name = "chkNSELContractmaster"
        Me.chkNSELContractmaster.Size = New System.Drawing.Size(231, 24)
        Me.chkNSELContractmaster.TabIndex = 22
        Me.chkNSELContractmaster.Text = "NSEL Contract Master"
        Me.chkNSELContractmaster.UseVisualStyleBackColor = True
        '
        'chkmcxsxScrips
        '
        Me.chkmcxsxScrips.AutoSize = True
        Me.chkmcxsxScrips.Location = New System.Drawing.Point(8, 196)
        Me.chkmcxsxScrips.Name = "chkmcxsxScrips"
        Me.chkmcxsxScrips.Size = New System.Drawing.Size(161, 24)
        Me.chkmcxsxScrips.TabIndex = 21
        Me.chkmcxsxScrips.Text = "MCX-SX Scrips"
        Me.chkmcxsxScrips.UseVisualStyleBackColor = True
        '
        'chkBSEFOSeries
        '
        Me.chkBSEFOSeries.AutoSize = True
        Me.chkBSEFOSeries.Location = New System.Drawing.Point(8, 128)
        Me.chkBSEFOSeries.Name = "chkBSEFOSeries"
        Me.chkBSEFOSeries.Size = New System.Drawing.Size(151, 24)
        Me.chkBSEFOSeries.TabIndex = 20
        Me.chkBSEFOSeries.Text = "BFO Contract"
        Me.chkBSEFOSeries.UseVisualStyleBackColor = True
        '
        'chkMF
        '
        Me.chkMF.AutoSize = True
        Me.chkMF.Location = New System.Drawing.Point(8, 163)
        Me.chkMF.Name = "chkMF"
        Me.chkMF.Size = New System.Drawing.Size(141, 24)
        Me.chkMF.TabIndex = 19
        Me.chkMF.Text = "Mutual Fund"
        Me.chkMF.UseVisualStyleBackColor = True
        '
        'chkDGCXContractMaster
        '
        Me.chkDGCXContractMaster.AutoSize = True
        Me.chkDGCXContractMaster.Location = New System.Drawing.Point(249, 58)
        Me.chkDGCXContractMaster.Name = "chkDGCXContractMaster"
        Me.chkDGCXContractMaster.Size = New System.Drawing.Size(231, 24)
        Me.chkDGCXContractMaster.TabIndex = 6
        Me.chkDGCXContractMaster.Text = "DGCX Contract Master"
        Me.chkDGCXContractMaster.UseVisualStyleBackColor = True
        '
        'chkALL
        '
        Me.chkALL.AutoSize = True
        Me.chkALL.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkALL.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.chkALL.Location = New System.Drawing.Point(249, 353)
        Me.chkALL.Name = "chkALL"
        Me.chkALL.Size = New System.Drawing.Size(61, 24)
        Me.chkALL.TabIndex = 7
        Me.chkALL.Text = "All"
        Me.chkALL.UseVisualStyleBackColor = True
        '
        'chkScripmas
        '
        Me.chkScripmas.AutoSize = True
        Me.chkScripmas.Location = New System.Drawing.Point(8, 56)
        Me.chkScripmas.Name = "chkScripmas"
        Me.chkScripmas.Size = New System.Drawing.Size(171, 24)
        Me.chkScripmas.TabIndex = 5
        Me.chkScripmas.Text = "NSE, BSE Scrip"
        Me.chkScripmas.UseVisualStyleBackColor = True
        '
        'chkmcxScrips
        '
        Me.chkmcxScrips.AutoSize = True
        Me.chkmcxScrips.Location = New System.Drawing.Point(8, 89)
        Me.chkmcxScrips.Name = "chkmcxScrips"
        Me.chkmcxScrips.Size = New System.Drawing.Size(131, 24)
        Me.chkmcxScrips.TabIndex = 4
        Me.chkmcxScrips.Text = "MCX Scrips"
        Me.chkmcxScrips.UseVisualStyleBackColor = True
        '
        'chkncdexContract
        '
        Me.chkncdexContract.AutoSize = True
        Me.chkncdexContract.Location = New System.Drawing.Point(250, 27)
        Me.chkncdexContract.Name = "chkncdexContract"
        Me.chkncdexContract.Size = New System.Drawing.Size(241, 24)
        Me.chkncdexContract.TabIndex = 2
        Me.chkncdexContract.Text = "NCDEX Contract Master"
        Me.chkncdexContract.UseVisualStyleBackColor = True
        '
        'btnUpload
        '
        Me.btnUpload.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnUpload.Location = New System.Drawing.Point(528, 353)
        Me.btnUpload.Name = "btnUpload"
        Me.btnUpload.Size = New System.Drawing.Size(100, 31)
        Me.btnUpload.TabIndex = 8
        Me.btnUpload.Text = "Upload"
        '
        'chkContractMasterCD
        '
        Me.chkContractMasterCD.Location = New System.Drawing.Point(249, 91)
        Me.chkContractMasterCD.Name = "chkContractMasterCD"
        Me.chkContractMasterCD.Size = New System.Drawing.Size(220, 31)
        Me.chkContractMasterCD.TabIndex = 3
        Me.chkContractMasterCD.Text = "CD-Contract Master"
        '
        'chkEquity
        '
        Me.chkEquity.Location = New System.Drawing.Point(360, 194)
        Me.chkEquity.Name = "chkEquity"
        Me.chkEquity.Size = New System.Drawing.Size(56, 30)
        Me.chkEquity.TabIndex = 10
        Me.chkEquity.Text = "Equity"
        Me.chkEquity.Visible = False
        '
        'chknnf
        '
        Me.chknnf.Location = New System.Drawing.Point(112, 360)
        Me.chknnf.Name = "chknnf"
        Me.chknnf.Size = New System.Drawing.Size(76, 34)
        Me.chknnf.TabIndex = 1
        Me.chknnf.Text = "NNF Security"
        Me.chknnf.Visible = False
        '
        'chkContractMaster
        '
        Me.chkContractMaster.Location = New System.Drawing.Point(8, 14)
        Me.chkContractMaster.Name = "chkContractMaster"
        Me.chkContractMaster.Size = New System.Drawing.Size(223, 40)
        Me.chkContractMaster.TabIndex = 0
        Me.chkContractMaster.Text = "NFO Contract Master"
        '
        'txt_om_response
        '
        Me.txt_om_response.Location = New System.Drawing.Point(4, 1)
        Me.txt_om_response.Name = "txt_om_response"
        Me.txt_om_response.Size = New System.Drawing.Size(342, 26)
        Me.txt_om_response.TabIndex = 301
        '
        'lst_om_response
        '
        Me.lst_om_response.ForeColor = System.Drawing.Color.Navy
        Me.lst_om_response.FormattingEnabled = True
        Me.lst_om_response.ItemHeight = 18
        Me.lst_om_response.Location = New System.Drawing.Point(4, 4)
        Me.lst_om_response.Name = "lst_om_response"
        Me.lst_om_response.Size = New System.Drawing.Size(342, 4)
        Me.lst_om_response.TabIndex = 300
        Me.lst_om_response.TabStop = False
        Me.lst_om_response.Visible = False
        '
        'lstLogs
        '
        Me.lstLogs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstLogs.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.lstLogs.ItemHeight = 16
        Me.lstLogs.Location = New System.Drawing.Point(4, 37)
        Me.lstLogs.Name = "lstLogs"
        Me.lstLogs.Size = New System.Drawing.Size(937, 134)
        Me.lstLogs.TabIndex = 1
        Me.lstLogs.TabStop = False
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        '
        'MDIForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(10, 19)
        Me.ClientSize = New System.Drawing.Size(976, 571)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.stsBar)
        Me.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Menu = Me.MainMenu1
        Me.Name = "MDIForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        CType(Me.StatusBarPanel1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.Panel2.PerformLayout()
        Me.SplitContainer1.ResumeLayout(False)
        Me.grpDisclaimer.ResumeLayout(False)
        Me.grpLogin.ResumeLayout(False)
        Me.grpLogin.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub


End Class
