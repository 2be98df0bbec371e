' Shows the rows of ErrorListTable in the validation-error list box, each listed by its ErrorDesp
' column.
Imports System.DateTime
Imports VB = Microsoft.VisualBasic


Partial Public Class frmFileUpload
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region

  Private Function ErrorListmappingValidationError()
    Try
      ' Redrawing waits until EndUpdate, so the list repaints once after both binding settings
      ' change.
      lstValidationError.BeginUpdate()
      lstValidationError.DataSource = ErrorListTable
      lstValidationError.DisplayMember = "ErrorDesp"
      lstValidationError.EndUpdate()
      Me.Refresh()
    Catch ex As Exception

    End Try
  End Function
End Class
