Imports System.IO
Imports System.Linq
Imports System.Windows.Forms
Imports Xunit
Imports nest_file_uploader.nsNest_Net

''' <summary>Upload Option Setting and Upload Row Limit Setting, as a SUPER_ADMIN of users.txt.</summary>
Public Class UploadOptionTests
    <Fact>
    Public Sub AnOptionTurnedOffLeavesTheUsersNextLoginAndTheReport()
        Dim sReport As String = Nothing
        Dim sOff As String = Nothing
        Try
            Using oSession = LoginTests.LogIn("SUPER1", "super1")
                Assert.True(oSession.Form.mnuUploadOptionSetting.Enabled)
                Using f As New frmUploadOption()
                    f.Show(oSession.Form)
                    f.cmbUser.SelectedItem = "ADMIN1"
                    Assert.Equal(UploaderOptionList.Count, f.chkListMenuOption.CheckedItems.Count)
                    Assert.False(f.chkOpt.Checked)
                    sOff = f.chkListMenuOption.Items(2)
                    f.chkListMenuOption.SetItemChecked(2, False)
                    f.btnSave.PerformClick()
                    f.btn_report.PerformClick()
                    f.btn_report.PerformClick()
                End Using
                sReport = sAppPath & "Log\uploader_users_role_" & Format(Now, "dd-MM-yy") & ".csv"
                Dim asLines = File.ReadAllLines(sReport)
                Assert.Equal("UserId,Upload Option", asLines(0))
                Assert.Equal(UploaderOptionList.Count - 1, asLines.Count(Function(s) s.StartsWith("ADMIN1,")))
                Assert.Contains("SUPER1," & sOff, asLines)
                Assert.DoesNotContain("ADMIN1," & sOff, asLines)
            End Using
            Using oSession = LoginTests.LogIn("ADMIN1", "admin1")
                oSession.Form.mnuFileUpload.PerformClick()
                Dim oItems = oSession.Form.ofrmFileUpload.cboOptions.Items
                Assert.Equal(UploaderOptionList.Count - 1, oItems.Count)
                Assert.DoesNotContain(sOff, oItems.Cast(Of String)())
                oSession.Form.ofrmFileUpload.Close()
            End Using
        Finally
            If sReport IsNot Nothing Then File.Delete(sReport)
            ' ALL gives the user every option back
            Using oSession = LoginTests.LogIn("SUPER1", "super1")
                Using f As New frmUploadOption()
                    f.Show(oSession.Form)
                    f.cmbUser.SelectedItem = "ADMIN1"
                    f.chkALL.Checked = True
                    f.btnSave.PerformClick()
                    f.cmbUser.SelectedItem = "SUPER1"
                    f.cmbUser.SelectedItem = "ADMIN1"
                    Assert.Equal(UploaderOptionList.Count, f.chkListMenuOption.CheckedItems.Count)
                End Using
            End Using
        End Try
    End Sub

    <Fact>
    Public Sub AUsersReplyWithoutDataEndsTheWaitForTheUsers()
        Using oSession = LoginTests.LogIn("SUPER1", "super1")
            ' a source user the back office does not hold: its error reply carries no users
            SourceUserId = "NOSUCHUSER"
            Try
                boolAllUsers = False
                omGetAllUsersFU(SourceUserId)
                WaitFor(Function() boolAllUsers)
                Assert.True(boolAllUsers)
                boolAllUsersDetail = False
                omGetAllUsersReportFU(SourceUserId)
                WaitFor(Function() boolAllUsersDetail)
                Assert.True(boolAllUsersDetail)
                Using f As New frmUploadOption()
                    f.Show(oSession.Form)
                    Assert.Equal(0, f.cmbUser.Items.Count)
                End Using
            Finally
                SourceUserId = "SUPER1"
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ARowLimitSavedInTheGridComesBackInTheUserInfo()
        Using oSession = LoginTests.LogIn("SUPER1", "super1")
            Using f As New frmUploadOptionGrid()
                f.Show(oSession.Form)
                Assert.Equal("1000", f.DataGridView1(1, 0).Value)
                Try
                    f.DataGridView1(1, 0).Value = "500"
                    f.btnSave.PerformClick()
                    Assert.StartsWith("500,1000,", UserInfo("ADMIN1"))
                Finally
                    f.DataGridView1(1, 0).Value = "1000"
                    f.btnSave.PerformClick()
                    Assert.StartsWith("1000,1000,", UserInfo("ADMIN1"))
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>The row limits om_get_user_info_fu answers for a user.</summary>
    Private Function UserInfo(ByVal sUser As String) As String
        UploaderRolescount = ""
        omGetUserdetail(sUser)
        Do While UploaderRolescount = "" : Application.DoEvents() : Loop
        Return UploaderRolescount
    End Function
End Class
