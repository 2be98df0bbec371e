<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmmaker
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
        Me.btn_continue = New System.Windows.Forms.Button
        Me.lbl_status = New System.Windows.Forms.Label
        Me.txtlimit = New System.Windows.Forms.TextBox
        Me.txtcount = New System.Windows.Forms.TextBox
        Me.txtfiletype = New System.Windows.Forms.TextBox
        Me.btn_cancel = New System.Windows.Forms.Button
        Me.btn_authenticate = New System.Windows.Forms.Button
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.btn_continue)
        Me.GroupBox1.Controls.Add(Me.lbl_status)
        Me.GroupBox1.Controls.Add(Me.txtlimit)
        Me.GroupBox1.Controls.Add(Me.txtcount)
        Me.GroupBox1.Controls.Add(Me.txtfiletype)
        Me.GroupBox1.Controls.Add(Me.btn_cancel)
        Me.GroupBox1.Controls.Add(Me.btn_authenticate)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(526, 238)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'btn_continue
        '
        Me.btn_continue.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Bold)
        Me.btn_continue.Location = New System.Drawing.Point(373, 176)
        Me.btn_continue.Name = "btn_continue"
        Me.btn_continue.Size = New System.Drawing.Size(106, 42)
        Me.btn_continue.TabIndex = 9
        Me.btn_continue.Text = "Continue Upload"
        Me.btn_continue.UseVisualStyleBackColor = True
        '
        'lbl_status
        '
        Me.lbl_status.AutoSize = True
        Me.lbl_status.ForeColor = System.Drawing.Color.Red
        Me.lbl_status.Location = New System.Drawing.Point(220, 140)
        Me.lbl_status.Name = "lbl_status"
        Me.lbl_status.Size = New System.Drawing.Size(39, 13)
        Me.lbl_status.TabIndex = 8
        Me.lbl_status.Text = "Label4"
        '
        'txtlimit
        '
        Me.txtlimit.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtlimit.Location = New System.Drawing.Point(223, 97)
        Me.txtlimit.Name = "txtlimit"
        Me.txtlimit.ReadOnly = True
        Me.txtlimit.Size = New System.Drawing.Size(133, 20)
        Me.txtlimit.TabIndex = 7
        '
        'txtcount
        '
        Me.txtcount.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtcount.Location = New System.Drawing.Point(223, 61)
        Me.txtcount.Name = "txtcount"
        Me.txtcount.ReadOnly = True
        Me.txtcount.Size = New System.Drawing.Size(133, 20)
        Me.txtcount.TabIndex = 6
        '
        'txtfiletype
        '
        Me.txtfiletype.BackColor = System.Drawing.SystemColors.Control
        Me.txtfiletype.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtfiletype.Location = New System.Drawing.Point(223, 19)
        Me.txtfiletype.Name = "txtfiletype"
        Me.txtfiletype.Size = New System.Drawing.Size(235, 20)
        Me.txtfiletype.TabIndex = 5
        '
        'btn_cancel
        '
        Me.btn_cancel.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Bold)
        Me.btn_cancel.Location = New System.Drawing.Point(229, 174)
        Me.btn_cancel.Name = "btn_cancel"
        Me.btn_cancel.Size = New System.Drawing.Size(127, 44)
        Me.btn_cancel.TabIndex = 4
        Me.btn_cancel.Text = "Cancel"
        Me.btn_cancel.UseVisualStyleBackColor = True
        '
        'btn_authenticate
        '
        Me.btn_authenticate.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Bold)
        Me.btn_authenticate.Location = New System.Drawing.Point(81, 174)
        Me.btn_authenticate.Name = "btn_authenticate"
        Me.btn_authenticate.Size = New System.Drawing.Size(130, 44)
        Me.btn_authenticate.TabIndex = 3
        Me.btn_authenticate.Text = "Send to Checker"
        Me.btn_authenticate.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Bold)
        Me.Label3.Location = New System.Drawing.Point(16, 97)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(80, 16)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Limit Set"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Bold)
        Me.Label2.Location = New System.Drawing.Point(16, 61)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(184, 16)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "No. of records in File"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Bold)
        Me.Label1.Location = New System.Drawing.Point(16, 27)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(80, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "File Type"
        '
        'frmmaker
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(544, 257)
        Me.Controls.Add(Me.GroupBox1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmmaker"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Authenticate"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btn_authenticate As System.Windows.Forms.Button
    Friend WithEvents txtfiletype As System.Windows.Forms.TextBox
    Friend WithEvents btn_cancel As System.Windows.Forms.Button
    Friend WithEvents txtlimit As System.Windows.Forms.TextBox
    Friend WithEvents txtcount As System.Windows.Forms.TextBox
    Friend WithEvents lbl_status As System.Windows.Forms.Label
    Friend WithEvents btn_continue As System.Windows.Forms.Button
End Class
