Imports System.Windows.Forms.ToolBarButton
Imports System.Windows.Forms.ToolBar
Imports System.Drawing.Printing

Partial Public Class frmFileUpload
    Inherits System.Windows.Forms.Form

End Class
