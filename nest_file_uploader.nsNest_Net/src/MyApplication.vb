Namespace My
    ''' <summary>
    ''' The start of the program: the My template's Main runs this application, whose main form is
    ''' MDIForm; closing it ends the program.
    ''' </summary>
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.nest_file_uploader.nsNest_Net.MDIForm
        End Sub
    End Class
End Namespace
