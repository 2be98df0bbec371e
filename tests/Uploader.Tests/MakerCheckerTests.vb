Imports System.IO
Imports System.Linq
Imports System.Windows.Forms
Imports Xunit
Imports nest_file_uploader.nsNest_Net

''' <summary>
''' Maker and checker (MAKER_CHECKER=Y): MAKER1's client files of 3 and 4 rows, over its row limit of 2, wait
''' for the checker. This one process is the checker too: it subscribes as a SUPER_ADMIN's login does, and
''' both sides' messages go through the back-office stand-in.
''' </summary>
Public Class MakerCheckerTests
    ''' <summary>MAKER1 logged in with MAKER_CHECKER=Y and a row limit of 2, subscribed as the checker too.</summary>
    Private Shared Function LogIn() As Session
        Dim sFile As String = Path.Combine(Application.StartupPath, "Default_Setting.txt")
        Dim sShipped As String = File.ReadAllText(sFile)
        Dim oSession As Session
        File.WriteAllText(sFile, sShipped.Replace("MAKER_CHECKER=N", "MAKER_CHECKER=Y"))
        Try
            oSession = New Session()
        Finally
            File.WriteAllText(sFile, sShipped)
        End Try
        ' the limit of users.txt again: the row limit a SUPER_ADMIN saves goes to every user
        ReqUploadCountSetting("MAKER1", "2,2")
        modGeneral.strLoginStatus = ""
        modGeneral.UserIdBroker = ""
        oSession.Form.txtUserName.Text = "MAKER1"
        oSession.Form.txtPwd.Text = "maker1"
        oSession.Form.btnLogin.PerformClick()
        oSession.Form.subchecker()
        Return oSession
    End Function

    ''' <summary>
    ''' Validates a file of iRows clients and answers as the two users would: Send to Checker; the checker's
    ''' sAnswer on the first row of the grid (kept in sRow); then Continue Upload, or Cancel after a Reject.
    ''' </summary>
    Private Shared Function Check(ByVal oSession As Session, ByVal sAnswer As String, ByVal iRows As Integer, ByRef sRow As String) As frmFileUpload
        Dim sId As String = FileUploadTests.NewId(), sSeen As String = Nothing
        Dim dEnd As Date = Now.AddSeconds(20)
        Dim oTimer As New Timer With {.Interval = 100}
        thefrmmaker = Nothing
        AddHandler oTimer.Tick, Sub()
                                    If thefrmmaker Is Nothing Then Exit Sub
                                    If thefrmmaker.btn_authenticate.Enabled Then thefrmmaker.btn_authenticate.PerformClick()
                                    If makerTable.Rows.Count > 0 Then
                                        sSeen = String.Join(",", thefrmchecker.DataGridView1.Rows(0).Cells.Cast(Of DataGridViewCell)().Select(Function(c) c.Value))
                                        ' the checker is another process in use: here the maker's dialog must not disable its window
                                        thefrmchecker.Enabled = True
                                        thefrmchecker.DataGridView1.CurrentCell = thefrmchecker.DataGridView1(0, 0)
                                        If sAnswer = "Approve" Then thefrmchecker.Button1.PerformClick() Else thefrmchecker.Button2.PerformClick()
                                    End If
                                    If thefrmmaker.lbl_status.Text = sAnswer Or Now > dEnd Then
                                        oTimer.Stop()
                                        If thefrmmaker.btn_continue.Visible Then thefrmmaker.btn_continue.PerformClick() Else thefrmmaker.btn_cancel.PerformClick()
                                    End If
                                End Sub
        oTimer.Start()
        Dim f = FileUploadTests.Validate(oSession, "Client Information - Addition", sId & ".txt",
                                         Enumerable.Range(0, iRows).Select(Function(i) FileUploadTests.Client(sId & Chr(65 + i), "Name" & i)).ToArray())
        oTimer.Dispose()
        sRow = sSeen
        Return f
    End Function

    <Fact>
    Public Sub AnUploadOverTheRowLimitGoesOnOnceTheCheckerApprovesAndTheNextStopsWhenTheCheckerRejects()
        Dim sRow As String = Nothing
        Using oSession = LogIn()
            Dim f = Check(oSession, "Approve", 3, sRow)
            Assert.StartsWith("MAKER1,Client Information - Addition,3,2,MC", sRow)
            Assert.True(f.btnUpload.Enabled)
            FileUploadTests.Upload(f, Function() oSession.Form.txt_om_response.Text = "Upload Count = 3")
            Assert.Equal("Upload Count = 3", oSession.Form.txt_om_response.Text)
            Assert.Equal(0, makerTable.Rows.Count)
            f.Close()
            ' the next request, after the first answer, shows in the checker's grid
            f = Check(oSession, "Reject", 4, sRow)
            Assert.StartsWith("MAKER1,Client Information - Addition,4,2,MC", sRow)
            Assert.Equal("Reject", thefrmmaker.lbl_status.Text)
            Assert.Contains(oSession.Form.lstLogs.Items.Cast(Of String)(), Function(s) s.EndsWith("MAKER1,Client Information - Addition: Rejected"))
            Assert.False(f.btnUpload.Enabled)
            f.Close()
            ' an answer that fails, here with no row chosen, is told to the checker
            Dim iBoxes As Integer = oSession.Dialogs.Texts.Count
            thefrmchecker.DataGridView1.CurrentCell = Nothing
            thefrmchecker.Button1.PerformClick()
            thefrmchecker.Button2.PerformClick()
            Assert.Equal(iBoxes + 2, oSession.Dialogs.Texts.Count)
            thefrmchecker.Close()
        End Using
    End Sub
End Class
