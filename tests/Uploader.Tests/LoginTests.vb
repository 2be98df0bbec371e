Imports System.Windows.Forms
Imports Xunit
Imports nest_file_uploader.nsNest_Net

''' <summary>The login box and the session set-up after it, against the users of stubs/StandIns/users.txt.</summary>
Public Class LoginTests
    ''' <summary>A session logged in through the login box, without the replies an earlier test left behind.</summary>
    Friend Shared Function LogIn(ByVal sUser As String, ByVal sPwd As String) As Session
        modGeneral.strLoginStatus = ""
        modGeneral.UserIdBroker = ""
        Return New Session(sUser, sPwd)
    End Function

    <Fact>
    Public Sub AnAdminGetsTheUploadMenusAndEveryUploadType()
        Using oSession = LogIn("ADMIN1", "admin1")
            Dim f = oSession.Form
            For Each oItem As MenuItem In {f.mnuFileUpload, f.mnuCorpActPS03, f.mnuSLBMPosition, f.mnuNSDL_CDSL_Holding, f.mnuInteroperability}
                Assert.True(oItem.Enabled, oItem.Text)
            Next
            Assert.False(f.mnuUploadOptionSetting.Enabled)
            Assert.False(f.grpLogin.Visible)
            Assert.Empty(oSession.Dialogs.Texts)
            Threading.Thread.Sleep(300)
            Application.DoEvents()
            Assert.Contains("ADMIN1", f.Text)
            f.mnuFileUpload.PerformClick()
            Assert.Equal(UploaderOptionList.Count, f.ofrmFileUpload.cboOptions.Items.Count)
            f.ofrmFileUpload.Close()
        End Using
    End Sub

    <Fact>
    Public Sub AWrongPasswordShowsTheErrorAndEnablesNothing()
        Using oSession = LogIn("ADMIN1", "wrong")
            For i = 1 To 50
                If oSession.Dialogs.Texts.Count > 0 Then Exit For
                Threading.Thread.Sleep(100)
            Next
            Assert.Contains(oSession.Dialogs.Texts, Function(s) s.Contains("invalid user name or password"))
            Assert.False(oSession.Form.mnuFileUpload.Enabled)
            Assert.True(oSession.Form.grpLogin.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub AnotherUserTypeIsRefusedAndTheLoginBoxServesAgain()
        Using oSession = LogIn("DEALER1", "dealer1")
            Dim f = oSession.Form
            WaitFor(Function() oSession.Dialogs.Texts.Count > 0)
            Assert.Contains(oSession.Dialogs.Texts, Function(s) s.Contains("-THE USER TYPE HAS TO BE SUPER_ADMIN OR ADMIN-"))
            Assert.False(f.mnuFileUpload.Enabled)
            Assert.True(f.grpLogin.Visible)
            f.txtUserName.Text = "ADMIN1"
            f.txtPwd.Text = "admin1"
            f.btnLogin.PerformClick()
            Assert.True(f.mnuFileUpload.Enabled)
            Assert.False(f.grpLogin.Visible)
        End Using
    End Sub
End Class
