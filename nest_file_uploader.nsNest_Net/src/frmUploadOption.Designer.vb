<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUploadOption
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
        Me.btn_report = New System.Windows.Forms.Button
        Me.chkOpt = New System.Windows.Forms.CheckBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.cmbUser = New System.Windows.Forms.ComboBox
        Me.chkALL = New System.Windows.Forms.CheckBox
        Me.chkListMenuOption = New System.Windows.Forms.CheckedListBox
        Me.btnSave = New System.Windows.Forms.Button
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.btn_report)
        Me.GroupBox1.Controls.Add(Me.chkOpt)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.cmbUser)
        Me.GroupBox1.Controls.Add(Me.chkALL)
        Me.GroupBox1.Controls.Add(Me.chkListMenuOption)
        Me.GroupBox1.Controls.Add(Me.btnSave)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 3)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(494, 396)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'btn_report
        '
        Me.btn_report.Location = New System.Drawing.Point(340, 21)
        Me.btn_report.Name = "btn_report"
        Me.btn_report.Size = New System.Drawing.Size(128, 43)
        Me.btn_report.TabIndex = 7
        Me.btn_report.Text = "Current Users Role"
        Me.btn_report.UseVisualStyleBackColor = True
        '
        'chkOpt
        '
        Me.chkOpt.AutoSize = True
        Me.chkOpt.Location = New System.Drawing.Point(176, 88)
        Me.chkOpt.Name = "chkOpt"
        Me.chkOpt.Size = New System.Drawing.Size(259, 20)
        Me.chkOpt.TabIndex = 6
        Me.chkOpt.Text = "Enable Upload Option Settings"
        Me.chkOpt.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(17, 30)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(56, 16)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "UserId"
        '
        'cmbUser
        '
        Me.cmbUser.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbUser.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbUser.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbUser.FormattingEnabled = True
        Me.cmbUser.Location = New System.Drawing.Point(116, 21)
        Me.cmbUser.Name = "cmbUser"
        Me.cmbUser.Size = New System.Drawing.Size(200, 24)
        Me.cmbUser.TabIndex = 0
        '
        'chkALL
        '
        Me.chkALL.AutoSize = True
        Me.chkALL.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkALL.Location = New System.Drawing.Point(6, 88)
        Me.chkALL.Name = "chkALL"
        Me.chkALL.Size = New System.Drawing.Size(51, 20)
        Me.chkALL.TabIndex = 1
        Me.chkALL.Text = "ALL"
        Me.chkALL.UseVisualStyleBackColor = True
        '
        'chkListMenuOption
        '
        Me.chkListMenuOption.CheckOnClick = True
        Me.chkListMenuOption.FormattingEnabled = True
        Me.chkListMenuOption.Location = New System.Drawing.Point(0, 129)
        Me.chkListMenuOption.Name = "chkListMenuOption"
        Me.chkListMenuOption.Size = New System.Drawing.Size(482, 259)
        Me.chkListMenuOption.TabIndex = 2
        '
        'btnSave
        '
        Me.btnSave.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSave.Location = New System.Drawing.Point(217, 51)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(99, 29)
        Me.btnSave.TabIndex = 3
        Me.btnSave.Text = "Save"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'frmUploadOption
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(510, 403)
        Me.Controls.Add(Me.GroupBox1)
        Me.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmUploadOption"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Enabling/Disabling of Upload Options"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents chkListMenuOption As System.Windows.Forms.CheckedListBox
    Friend WithEvents chkALL As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmbUser As System.Windows.Forms.ComboBox
    Friend WithEvents chkOpt As System.Windows.Forms.CheckBox
    Friend WithEvents btn_report As System.Windows.Forms.Button
End Class
