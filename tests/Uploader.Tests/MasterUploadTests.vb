Imports System.IO
Imports System.Linq
Imports System.Windows.Forms
Imports Xunit
Imports nest_file_uploader.nsNest_Net

''' <summary>
''' The exchange masters of the main window: the user's own files in the program folder, ticked and
''' loaded with Upload.
''' </summary>
Public Class MasterUploadTests

    Private Shared Function Logged(ByVal oSession As Session, ByVal sText As String) As Boolean
        Return oSession.Form.lstLogs.Items.Cast(Of Object)().Any(Function(o) o.ToString().EndsWith(": " & sText))
    End Function

    <Fact>
    Public Sub UploadLoadsTheTickedContractAndScripMasters()
        Dim sDir As String = Application.StartupPath & "/"
        ' NSE FO contracts: a header, then only "N" (field 68) rows are loaded
        File.WriteAllLines(sDir & "contract.txt", {"header",
            Row(70, "|", "0=35001", "2=FUTIDX", "3=NIFTY", "6=1400000000", "7=-1", "8=XX", "31=50", "53=NIFTY FUT", "68=N"),
            Row(70, "|", "0=35002", "2=OPTIDX", "3=NIFTY", "6=1400000000", "7=2200000", "8=CE", "31=50", "53=NIFTY CE", "68=N"),
            Row(70, "|", "0=35003", "2=FUTIDX", "3=BANKNIFTY", "6=1400000000", "68=Y")})
        ' BSE scrips (code, ISIN at 17), no header; then the NSE securities the scrip reply leads to
        File.WriteAllLines(sDir & "SCRIP.TXT", {Row(18, "|", "0=500325", "17=INE002A01018"), Row(18, "|", "0=500180", "17=INE040A01034")})
        File.WriteAllLines(sDir & "nnf_security.dat", {"header", Row(54, "|", "0=2885", "1=RELIANCE", "2=EQ", "8=1", "53=INE002A01018")})
        Try
            Using oSession As New Session()
                oSession.Form.chkContractMaster.Checked = True
                oSession.Form.chkScripmas.Checked = True
                oSession.Form.btnUpload.PerformClick()
                Assert.True(boolContract)
                Assert.Equal(2, ContractTable.Rows.Count)
                Assert.Equal(2, ISINBSETable.Rows.Count)
                ' the scrip reply of the back office comes later and sets the flags after a pause
                Dim dEnd As Date = Now.AddSeconds(40)
                Do Until boolSecurity OrElse Now > dEnd
                    Application.DoEvents()
                    Threading.Thread.Sleep(100)
                Loop
                Application.DoEvents()
                Assert.True(boolScripmas)
                Assert.Equal(3, SCRIPmasTable.Rows.Count)
                Assert.True(Logged(oSession, "BSE Scrip Details Uploaded. : 3"))
                Assert.True(boolSecurity)
                Assert.Equal(1, SecurityTable.Rows.Count)
                Assert.Empty(oSession.Dialogs.Texts)
            End Using
        Finally
            File.Delete(sDir & "contract.txt")
            File.Delete(sDir & "SCRIP.TXT")
            File.Delete(sDir & "nnf_security.dat")
        End Try
    End Sub

    <Fact>
    Public Sub UploadOfAMissingMasterShowsItsMessage()
        File.Delete(Application.StartupPath & "/contract.txt")
        boolContract = False
        Using oSession As New Session()
            oSession.Form.chkContractMaster.Checked = True
            oSession.Form.btnUpload.PerformClick()
            Assert.Contains(oSession.Dialogs.Texts, Function(s) s.Contains("contract.txt File does not exists"))
            Assert.False(boolContract)
            ' a security file whose row is short: the load stops there and says why
            File.WriteAllLines(Application.StartupPath & "/SCRIP.TXT", {Row(18, "|", "0=500325", "17=INE002A01018")})
            File.WriteAllLines(Application.StartupPath & "/nnf_security.dat", {"header", "2885|RELIANCE|EQ"})
            Try
                oSession.Form.chkContractMaster.Checked = False
                oSession.Form.chkScripmas.Checked = True
                oSession.Form.btnUpload.PerformClick()
                WaitFor(Function() oSession.Dialogs.Texts.Count > 1)
                Assert.Equal(2, oSession.Dialogs.Texts.Count)
                Assert.False(boolSecurity)
            Finally
                File.Delete(Application.StartupPath & "/SCRIP.TXT")
                File.Delete(Application.StartupPath & "/nnf_security.dat")
            End Try
        End Using
    End Sub
End Class
