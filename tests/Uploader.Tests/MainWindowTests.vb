Imports System.Collections.Generic
Imports System.Windows.Forms
Imports Xunit
Imports nest_file_uploader.nsNest_Net

Public Class MainWindowTests
    <Fact>
    Public Sub StartServerIsTheOnlyActionBesidesExit()
        Dim oForm As New MDIForm()
        oForm.Show()
        Dim asEnabled As New List(Of String)
        For Each oItem As MenuItem In oForm.Menu.MenuItems(0).MenuItems
            If oItem.Enabled AndAlso oItem.Visible Then asEnabled.Add(oItem.Text)
        Next
        Assert.Equal(New String() {"Start Server", "Exit"}, asEnabled.ToArray())
    End Sub

    <Fact>
    Public Sub StartServerConnectsBothEnginesBehindTheLicenceCheck()
        Using oSession As New Session()
            Assert.StartsWith("Connected", oSession.Form.StatusBarPanel1.Text)
            Assert.True(oSession.Form.grpLogin.Visible)
            Assert.False(oSession.Form.mnuStartServer.Enabled)
        End Using
    End Sub
End Class
