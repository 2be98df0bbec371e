Partial Class frmFileUpload
    Inherits System.Windows.Forms.Form

    Public Sub New()
        InitializeComponent()
    End Sub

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

    Friend WithEvents txtBrowse As System.Windows.Forms.TextBox
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents cboOptions As System.Windows.Forms.ComboBox
    Friend WithEvents btnUpload As System.Windows.Forms.Button
    Friend WithEvents cmdValidate As System.Windows.Forms.Button
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents tabValidatedRow As System.Windows.Forms.TabPage
    Friend WithEvents tabErrorRows As System.Windows.Forms.TabPage
    Friend WithEvents tabFailedRows As System.Windows.Forms.TabPage
    Friend WithEvents lstValidationFine As System.Windows.Forms.ListBox
    Friend WithEvents lstValidationError As System.Windows.Forms.ListBox
    Friend WithEvents lstUpdationFailure As System.Windows.Forms.ListBox
    Friend WithEvents lblProduct As System.Windows.Forms.Label
    Friend WithEvents lblBasketName As System.Windows.Forms.Label
    Friend WithEvents txtBasketName As System.Windows.Forms.TextBox
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents chkValidatedRows As System.Windows.Forms.CheckBox
    Friend WithEvents grpClientDealer As System.Windows.Forms.GroupBox
    Friend WithEvents radBtnDealerClnt As System.Windows.Forms.RadioButton
    Friend WithEvents radBtnClntDealer As System.Windows.Forms.RadioButton
    Friend WithEvents cmbProductCode As System.Windows.Forms.ComboBox
    Friend WithEvents ExpanAttributes As Expander.XPander
    Friend WithEvents chkLstAttributesAction As System.Windows.Forms.CheckedListBox
    Friend WithEvents chkAttributesAction As System.Windows.Forms.CheckBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents chkPostFixBroker As System.Windows.Forms.CheckBox
    Friend WithEvents grpmrvgroups As System.Windows.Forms.GroupBox
    Friend WithEvents cmbExchange As System.Windows.Forms.ComboBox
    Friend WithEvents txtGroupName As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblGrpName As System.Windows.Forms.Label
    Friend WithEvents grpExposureMarginExtra As System.Windows.Forms.GroupBox
    Friend WithEvents cmbExchangeExtra As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents chkViewRows As System.Windows.Forms.CheckBox
    Friend WithEvents chkRemoveData As System.Windows.Forms.CheckBox
    Friend WithEvents GrpVar As System.Windows.Forms.GroupBox
    Friend WithEvents RadButton_NSE As System.Windows.Forms.RadioButton
    Friend WithEvents RadButton_BSE As System.Windows.Forms.RadioButton
    Friend WithEvents lblBasketper As System.Windows.Forms.Label
    Friend WithEvents txtBasketPer As System.Windows.Forms.TextBox
    Friend WithEvents lbldptypeype As System.Windows.Forms.Label
    Friend WithEvents txtdptype As System.Windows.Forms.ComboBox
    Friend WithEvents lblCategory As System.Windows.Forms.Label
    Friend WithEvents cmbCategory As System.Windows.Forms.ComboBox
    Friend WithEvents txtBrowse1 As System.Windows.Forms.TextBox
    Friend WithEvents btnBrowse1 As System.Windows.Forms.Button
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents lstProcessingMsgs As New System.Windows.Forms.ListBox
End Class
