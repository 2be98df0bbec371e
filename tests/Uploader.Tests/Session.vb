Imports nest_file_uploader.nsNest_Net

''' <summary>
''' A user's session on the main window, behind the licence check: Start Server, then (when a user is
''' given) the login box; message boxes are answered by Dialogs. Dispose stops both engines.
''' </summary>
Public Class Session
    Implements IDisposable

    Public ReadOnly Form As New MDIForm()
    Public ReadOnly Dialogs As New Dialogs()

    Public Sub New(Optional ByVal sUser As String = Nothing, Optional ByVal sPwd As String = Nothing)
        Licensed.Enable()
        Form.Show()
        Form.mnuStartServer.PerformClick()
        If sUser IsNot Nothing Then
            Form.txtUserName.Text = sUser
            Form.txtPwd.Text = sPwd
            Form.btnLogin.PerformClick()
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dialogs.Dispose()
        If oNestNexusEngine IsNot Nothing Then oNestNexusEngine.stop()
        If oTPlantEngine IsNot Nothing Then oTPlantEngine.stop()
        oNestNexusEngine = Nothing
        oTPlantEngine = Nothing
    End Sub
End Class
