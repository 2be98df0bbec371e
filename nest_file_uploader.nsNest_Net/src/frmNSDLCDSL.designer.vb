<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmNSDLCDSL
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.ListView1 = New System.Windows.Forms.ListView
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.lv_nsdl_cdsl = New System.Windows.Forms.ListView
        Me.chkPostFixBroker = New System.Windows.Forms.CheckBox
        Me.cmdValidate = New System.Windows.Forms.Button
        Me.btnUpload = New System.Windows.Forms.Button
        Me.btnBrowse1 = New System.Windows.Forms.Button
        Me.txtBrowse1 = New System.Windows.Forms.TextBox
        Me.btnBrowse = New System.Windows.Forms.Button
        Me.txtBrowse = New System.Windows.Forms.TextBox
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.ListView1)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.lv_nsdl_cdsl)
        Me.GroupBox1.Controls.Add(Me.chkPostFixBroker)
        Me.GroupBox1.Controls.Add(Me.cmdValidate)
        Me.GroupBox1.Controls.Add(Me.btnUpload)
        Me.GroupBox1.Controls.Add(Me.btnBrowse1)
        Me.GroupBox1.Controls.Add(Me.txtBrowse1)
        Me.GroupBox1.Controls.Add(Me.btnBrowse)
        Me.GroupBox1.Controls.Add(Me.txtBrowse)
        Me.GroupBox1.Location = New System.Drawing.Point(1, 3)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(560, 375)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'ListView1
        '
        Me.ListView1.Location = New System.Drawing.Point(15, 141)
        Me.ListView1.Name = "ListView1"
        Me.ListView1.Size = New System.Drawing.Size(535, 228)
        Me.ListView1.TabIndex = 27
        Me.ListView1.UseCompatibleStateImageBehavior = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(6, 79)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(40, 13)
        Me.Label2.TabIndex = 26
        Me.Label2.Text = "NSDL"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(6, 35)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(39, 13)
        Me.Label1.TabIndex = 25
        Me.Label1.Text = "CDSL"
        '
        'lv_nsdl_cdsl
        '
        Me.lv_nsdl_cdsl.Location = New System.Drawing.Point(15, 140)
        Me.lv_nsdl_cdsl.Name = "lv_nsdl_cdsl"
        Me.lv_nsdl_cdsl.Size = New System.Drawing.Size(495, 36)
        Me.lv_nsdl_cdsl.TabIndex = 24
        Me.lv_nsdl_cdsl.UseCompatibleStateImageBehavior = False
        '
        'chkPostFixBroker
        '
        Me.chkPostFixBroker.AutoSize = True
        Me.chkPostFixBroker.Location = New System.Drawing.Point(15, 107)
        Me.chkPostFixBroker.Name = "chkPostFixBroker"
        Me.chkPostFixBroker.Size = New System.Drawing.Size(94, 17)
        Me.chkPostFixBroker.TabIndex = 23
        Me.chkPostFixBroker.Text = "PostFix Broker"
        Me.chkPostFixBroker.UseVisualStyleBackColor = True
        '
        'cmdValidate
        '
        Me.cmdValidate.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdValidate.Location = New System.Drawing.Point(160, 107)
        Me.cmdValidate.Name = "cmdValidate"
        Me.cmdValidate.Size = New System.Drawing.Size(80, 28)
        Me.cmdValidate.TabIndex = 21
        Me.cmdValidate.Text = "&Validate"
        '
        'btnUpload
        '
        Me.btnUpload.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnUpload.Location = New System.Drawing.Point(256, 107)
        Me.btnUpload.Name = "btnUpload"
        Me.btnUpload.Size = New System.Drawing.Size(88, 28)
        Me.btnUpload.TabIndex = 22
        Me.btnUpload.Text = "&Upload"
        '
        'btnBrowse1
        '
        Me.btnBrowse1.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBrowse1.Location = New System.Drawing.Point(414, 68)
        Me.btnBrowse1.Name = "btnBrowse1"
        Me.btnBrowse1.Size = New System.Drawing.Size(96, 24)
        Me.btnBrowse1.TabIndex = 6
        Me.btnBrowse1.Text = "&Browse"
        '
        'txtBrowse1
        '
        Me.txtBrowse1.Location = New System.Drawing.Point(61, 72)
        Me.txtBrowse1.Name = "txtBrowse1"
        Me.txtBrowse1.Size = New System.Drawing.Size(329, 20)
        Me.txtBrowse1.TabIndex = 5
        '
        'btnBrowse
        '
        Me.btnBrowse.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBrowse.Location = New System.Drawing.Point(414, 24)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.Size = New System.Drawing.Size(96, 24)
        Me.btnBrowse.TabIndex = 4
        Me.btnBrowse.Text = "&Browse"
        '
        'txtBrowse
        '
        Me.txtBrowse.Location = New System.Drawing.Point(61, 28)
        Me.txtBrowse.Name = "txtBrowse"
        Me.txtBrowse.Size = New System.Drawing.Size(329, 20)
        Me.txtBrowse.TabIndex = 3
        '
        'OpenFileDialog1
        '
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(200, 384)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(322, 22)
        Me.ProgressBar1.TabIndex = 13
        '
        'frmNSDLCDSL
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(563, 408)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.GroupBox1)
        Me.Name = "frmNSDLCDSL"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "NSDL_CDSL Holding"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents btnBrowse1 As System.Windows.Forms.Button
    Friend WithEvents txtBrowse1 As System.Windows.Forms.TextBox
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents txtBrowse As System.Windows.Forms.TextBox
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents chkPostFixBroker As System.Windows.Forms.CheckBox
    Friend WithEvents cmdValidate As System.Windows.Forms.Button
    Friend WithEvents btnUpload As System.Windows.Forms.Button
    Friend WithEvents lv_nsdl_cdsl As System.Windows.Forms.ListView
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
End Class
