<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPS03Upload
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
        Me.chkPostFixBroker = New System.Windows.Forms.CheckBox
        Me.cmbProductCode = New System.Windows.Forms.ComboBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.btn_upload = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.cmbSource_exc = New System.Windows.Forms.ComboBox
        Me.btnUpload = New System.Windows.Forms.Button
        Me.txtBrowse = New System.Windows.Forms.TextBox
        Me.btnBrowse = New System.Windows.Forms.Button
        Me.Label5 = New System.Windows.Forms.Label
        Me.cmbdest = New System.Windows.Forms.ComboBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.cmbClearing = New System.Windows.Forms.ComboBox
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.chkPostFixBroker)
        Me.GroupBox1.Controls.Add(Me.cmbProductCode)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.btn_upload)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.cmbSource_exc)
        Me.GroupBox1.Controls.Add(Me.btnUpload)
        Me.GroupBox1.Controls.Add(Me.txtBrowse)
        Me.GroupBox1.Controls.Add(Me.btnBrowse)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.cmbdest)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.cmbClearing)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 7)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(601, 294)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'chkPostFixBroker
        '
        Me.chkPostFixBroker.AutoSize = True
        Me.chkPostFixBroker.Location = New System.Drawing.Point(25, 19)
        Me.chkPostFixBroker.Name = "chkPostFixBroker"
        Me.chkPostFixBroker.Size = New System.Drawing.Size(94, 17)
        Me.chkPostFixBroker.TabIndex = 36
        Me.chkPostFixBroker.Text = "PostFix Broker"
        Me.chkPostFixBroker.UseVisualStyleBackColor = True
        '
        'cmbProductCode
        '
        Me.cmbProductCode.FormattingEnabled = True
        Me.cmbProductCode.Location = New System.Drawing.Point(196, 56)
        Me.cmbProductCode.Name = "cmbProductCode"
        Me.cmbProductCode.Size = New System.Drawing.Size(136, 21)
        Me.cmbProductCode.TabIndex = 0
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(22, 57)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(104, 16)
        Me.Label3.TabIndex = 34
        Me.Label3.Text = "Product Code"
        '
        'btn_upload
        '
        Me.btn_upload.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Bold)
        Me.btn_upload.Location = New System.Drawing.Point(460, 19)
        Me.btn_upload.Name = "btn_upload"
        Me.btn_upload.Size = New System.Drawing.Size(121, 40)
        Me.btn_upload.TabIndex = 33
        Me.btn_upload.Text = "Upload Contract"
        Me.btn_upload.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(22, 119)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(128, 16)
        Me.Label1.TabIndex = 30
        Me.Label1.Text = "Source Exchange"
        '
        'cmbSource_exc
        '
        Me.cmbSource_exc.FormattingEnabled = True
        Me.cmbSource_exc.Location = New System.Drawing.Point(196, 119)
        Me.cmbSource_exc.Name = "cmbSource_exc"
        Me.cmbSource_exc.Size = New System.Drawing.Size(260, 21)
        Me.cmbSource_exc.TabIndex = 2
        '
        'btnUpload
        '
        Me.btnUpload.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnUpload.Location = New System.Drawing.Point(368, 244)
        Me.btnUpload.Name = "btnUpload"
        Me.btnUpload.Size = New System.Drawing.Size(88, 28)
        Me.btnUpload.TabIndex = 5
        Me.btnUpload.Text = "&Upload"
        '
        'txtBrowse
        '
        Me.txtBrowse.Location = New System.Drawing.Point(196, 202)
        Me.txtBrowse.Margin = New System.Windows.Forms.Padding(4)
        Me.txtBrowse.Name = "txtBrowse"
        Me.txtBrowse.Size = New System.Drawing.Size(260, 20)
        Me.txtBrowse.TabIndex = 4
        '
        'btnBrowse
        '
        Me.btnBrowse.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBrowse.Location = New System.Drawing.Point(493, 202)
        Me.btnBrowse.Margin = New System.Windows.Forms.Padding(4)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.Size = New System.Drawing.Size(100, 28)
        Me.btnBrowse.TabIndex = 26
        Me.btnBrowse.Text = "Browse"
        Me.btnBrowse.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(22, 162)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(168, 16)
        Me.Label5.TabIndex = 25
        Me.Label5.Text = "Destination Exchange"
        '
        'cmbdest
        '
        Me.cmbdest.FormattingEnabled = True
        Me.cmbdest.Location = New System.Drawing.Point(198, 160)
        Me.cmbdest.Name = "cmbdest"
        Me.cmbdest.Size = New System.Drawing.Size(258, 21)
        Me.cmbdest.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(22, 85)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(128, 16)
        Me.Label2.TabIndex = 23
        Me.Label2.Text = "Clearing Member"
        '
        'cmbClearing
        '
        Me.cmbClearing.FormattingEnabled = True
        Me.cmbClearing.Location = New System.Drawing.Point(196, 83)
        Me.cmbClearing.Name = "cmbClearing"
        Me.cmbClearing.Size = New System.Drawing.Size(260, 21)
        Me.cmbClearing.TabIndex = 1
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'frmPS03Upload
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(625, 314)
        Me.Controls.Add(Me.GroupBox1)
        Me.Name = "frmPS03Upload"
        Me.Text = "PS03 Upload"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cmbClearing As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmbdest As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents txtBrowse As System.Windows.Forms.TextBox
    Friend WithEvents btnUpload As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmbSource_exc As System.Windows.Forms.ComboBox
    Friend WithEvents btn_upload As System.Windows.Forms.Button
    Friend WithEvents cmbProductCode As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents chkPostFixBroker As System.Windows.Forms.CheckBox
End Class
