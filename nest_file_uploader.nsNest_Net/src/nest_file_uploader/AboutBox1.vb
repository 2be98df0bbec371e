Imports nest_file_uploader.nsNest_Net
Namespace Global.nest_file_uploader
Public NotInheritable Class AboutBox1

    Private Sub AboutBox1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Set the title of the form.
        Dim ApplicationTitle As String
        ' GetFileNameWithoutExtension drops everything from the last dot, so an assembly named
        ' Nest.Uploader with no title would show "About Nest".
        If My.Application.Info.Title <> "" Then
            ApplicationTitle = My.Application.Info.Title
        Else
            ApplicationTitle = System.IO.Path.GetFileNameWithoutExtension(My.Application.Info.AssemblyName)
        End If
        Me.Text = String.Format("About {0}", ApplicationTitle)
        ' Initialize all of the text displayed on the About Box.
        Me.LabelProductName.Text = My.Application.Info.ProductName
        Me.LabelVersion.Text = String.Format("Version {0}", My.Application.Info.Version.ToString)
        Me.LabelCopyright.Text = My.Application.Info.Copyright
        Me.LabelCompanyName.Text = My.Application.Info.CompanyName
        Me.TextBoxDescription.Text = My.Application.Info.Description
    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        Me.Close()
    End Sub

    Private Sub LabelProductName_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabelProductName.Click

    End Sub

    Private Sub TableLayoutPanel_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles TableLayoutPanel.Paint
        ' This runs on every repaint of the panel, so these literals replace whatever Load or any
        ' other code put in the labels.
        LabelProductName.Text = "Product Name : nest_file_uploader"
        LabelVersion.Text = "Version :2.5.10.2"
        LabelCopyright.Text = "Copyright :© 2009"
        LabelCompanyName.Text = "Company Name: Northwind Software Ltd"
        TextBoxDescription.Text = "Warning: This computer program is protected by copyright law. Unauthorised distribution or repoduction of this program, or any portion of it may result in severe criminal and civil penalties and will be prosecuted to the maximum extent popssible under the law."
    End Sub
End Class
End Namespace
