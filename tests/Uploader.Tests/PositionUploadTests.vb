Imports System.IO
Imports System.Linq
Imports System.Windows.Forms
Imports Xunit
Imports nest_file_uploader.nsNest_Net

''' <summary>
''' The uploads of their own menus (NSDL-CDSL Holdings, SLBM Position, Interoperability, Corporate
''' Action - PS03), as an admin of stubs/StandIns/users.txt, with the masters the user's own small files
''' in the program folder.
''' </summary>
Public Class PositionUploadTests
    Private Shared ReadOnly PRI_sDir As String = Application.StartupPath & "/"

    ''' <summary>Eight digits no other test uses (the stand-in keeps its records for the whole run).</summary>
    Private Shared Function NewId() As String
        Return (Now.Ticks Mod 100000000L).ToString("D8")
    End Function

    Private Shared Function Logged(ByVal oSession As Session, ByVal sText As String) As Boolean
        Return oSession.Form.lstLogs.Items.Cast(Of Object)().Any(Function(o) o.ToString().Contains(sText))
    End Function

    ''' <summary>Clicks oItem, whose dialog of type T is shown modally, runs fAct on it while shown, then closes it.</summary>
    Private Shared Sub Modal(Of T As Form)(ByVal oItem As MenuItem, ByVal fAct As Action(Of T))
        Dim oError As Exception = Nothing, bRan As Boolean = False
        Dim oTimer As New Timer With {.Interval = 200}
        AddHandler oTimer.Tick, Sub()
                                    Dim f As T = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(x) x.Visible)
                                    If f Is Nothing Then Return
                                    oTimer.Stop()
                                    bRan = True
                                    Try
                                        fAct(f)
                                    Catch ex As Exception
                                        oError = ex
                                    Finally
                                        f.Close()
                                    End Try
                                End Sub
        oTimer.Start()
        oItem.PerformClick()
        oTimer.Dispose()
        If oError IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(oError).Throw()
        Assert.True(bRan, oItem.Text & " showed no " & GetType(T).Name)
    End Sub

    ''' <summary>
    ''' Loads the scrip masters (LoadScripMasters), uploads the DP accounts asDp
    ''' ("DP account|client") with File Upload, then validates the CDSL and NSDL files in NSDL-CDSL
    ''' Holdings and runs fAct on the form.
    ''' </summary>
    Private Shared Sub Holdings(ByVal oSession As Session, ByVal asDp() As String, ByVal asCdsl() As String, ByVal asNsdl() As String, ByVal fAct As Action(Of frmNSDLCDSL))
        Dim sCdsl As String = Path.GetTempFileName(), sNsdl As String = Path.GetTempFileName(), sDp As String = Path.GetTempFileName()
        Try
            LoadScripMasters(oSession)

            oSession.Form.mnuFileUpload.PerformClick()
            Dim fUpload As frmFileUpload = oSession.Form.ofrmFileUpload
            File.WriteAllLines(sDp, asDp.Select(Function(s) s.Split("|"c)(0) & "|" & If(s.StartsWith("IN"), "NSDL|NSDL POOL", "CDSL|CDSL POOL") & "|DP|SINGLE|" & s.Split("|"c)(1)))
            fUpload.txtBrowse.Text = sDp
            fUpload.cboOptions.Text = "DP Master ADD"
            fUpload.cmdValidate.PerformClick()
            fUpload.btnUpload.PerformClick()
            WaitFor(Function() asDp.All(Function(s) Sent("om_add_dp_acct_no", "64966=" & s.Split("|"c)(0)).Length > 0))
            fUpload.Close()

            File.WriteAllLines(sCdsl, asCdsl)
            File.WriteAllLines(sNsdl, asNsdl)
            Modal(Of frmNSDLCDSL)(oSession.Form.mnuNSDL_CDSL_Holding,
                                  Sub(f)
                                      f.txtBrowse.Text = sCdsl
                                      f.txtBrowse1.Text = sNsdl
                                      f.cmdValidate.PerformClick()
                                      fAct(f)
                                  End Sub)
        Finally
            File.Delete(sCdsl)
            File.Delete(sNsdl)
            File.Delete(sDp)
        End Try
    End Sub

    ''' <summary>The holdings rows the form lists: account, ISIN, quantity, BSE code, NSE token.</summary>
    Private Shared Function Listed(ByVal f As frmNSDLCDSL) As String()
        Return f.ListView1.Items.Cast(Of ListViewItem)().Select(Function(o) String.Join(",", {2, 3, 4, 5, 6}.Select(Function(i) o.SubItems(i).Text))).ToArray()
    End Function

    <Fact>
    Public Sub CdslAndNsdlHoldingsAreSummedByAccountAndIsinAndSent()
        Dim sId As String = NewId(), sAcct As String = "H" & sId
        Using oSession = LoginTests.LogIn("ADMIN1", "admin1")
            Holdings(oSession, {"12010900" & sId & "|" & sAcct, "IN300001" & sId & "|" & sAcct},
                     {"01~12010900~" & sId & "~X", "04~INE002A01018~10", "04~INE040A01034~3"},
                     {"01IN300001", "02" & Space(15) & sId & "  INE002A01018  " & "5".PadLeft(18)},
                     Sub(f)
                         Assert.Equal(3, f.ListView1.Items.Count)
                         f.btnUpload.PerformClick()
                         Assert.Equal({sAcct & ",INE002A01018,15,500325,2885", sAcct & ",INE040A01034,3,500180,"}, Listed(f))
                         WaitFor(Function() Sent("om_add_btst_holdings_fu", "54001=" & sAcct).Length = 2)
                     End Sub)
            Assert.Single(Sent("om_add_btst_holdings_fu", "54001=" & sAcct, "63001=bse_cm", "10100=500325", "63001=nse_cm", "10100=2885", "64204=15", "64030=CNC", "64056=BRK01"))
            Assert.Single(Sent("om_add_btst_holdings_fu", "54001=" & sAcct, "63001=bse_cm", "10100=500180", "64204=3"))
            Assert.Equal(2, Sent("om_add_btst_holdings_fu", "54001=" & sAcct).Length)
        End Using
    End Sub

    <Fact>
    Public Sub AnIsinNotInTheMasterIsListedWithoutTokensAndNotSent()
        Dim sId As String = NewId(), sAcct As String = "H" & sId
        Using oSession = LoginTests.LogIn("ADMIN1", "admin1")
            Holdings(oSession, {"12010900" & sId & "|" & sAcct},
                     {"01~12010900~" & sId & "~X", "04~INE002A01018~7", "04~INE999Z01011~4"}, {},
                     Sub(f)
                         Assert.Equal({sAcct & ",INE002A01018,7,500325,2885", sAcct & ",INE999Z01011,4,,"}, Listed(f))
                         f.btnUpload.PerformClick()
                         WaitFor(Function() Sent("om_add_btst_holdings_fu", "54001=" & sAcct).Length > 0)
                         Threading.Thread.Sleep(500)
                     End Sub)
            Assert.Single(Sent("om_add_btst_holdings_fu", "54001=" & sAcct))
            Assert.Single(Sent("om_add_btst_holdings_fu", "54001=" & sAcct, "10100=500325", "64204=7"))
        End Using
    End Sub

    <Fact>
    Public Sub AnSlbmFirstLegFileIsWrittenOutAndItsPositionsSent()
        Dim sId As String = "9" & NewId(), sAcct As String = "S" & sId
        Dim sLeg As String = Path.GetTempPath() & "slbm" & sId & ".txt", sBhav As String = Path.GetTempPath() & "bhav" & sId & ".csv"
        File.WriteAllLines(PRI_sDir & "security_slb.txt", {"header", Row(47, "|", "0=9001", "1=RELIANCE", "2=EQ", "21=1400000000", "44=N", "46=INE002A01018")})
        File.WriteAllLines(sLeg, {"header", Row(17, ",", "1=B", "2=" & sId, "3=01-04-2024", "4=L", "5=2024001", "6=RELIANCE", "7=EQ", "8=25-APR-2024", "13=" & sAcct, "14=100", "15=2.5", "16=250")})
        File.WriteAllLines(sBhav, {"header", "0,EQ,RELIANCE,0,2450.5"})
        Try
            Using oSession = LoginTests.LogIn("ADMIN1", "admin1")
                oSession.Form.chkSLBMcontract.Checked = True
                oSession.Form.btnUpload.PerformClick()
                Assert.True(boolSLBMContract)
                Modal(Of frmSLBMPosition)(oSession.Form.mnuSLBMPosition,
                                          Sub(f)
                                              f.txtBrowse.Text = sLeg
                                              f.txtBhavcopy.Text = sBhav
                                              f.btnNewPS03.PerformClick()
                                              WaitFor(Function() Sent("om_publish_cf_positions_fu", "54001=" & sAcct).Length > 0)
                                          End Sub)
                Assert.Single(Sent("om_publish_cf_positions_fu", "54001=" & sAcct, "63001=nse_slb", "10100=9001", "10308=100", "63474=245050", "10307=250", "12003=C/F-B", "54211=cf trades", "64030=NRML"))
                Assert.Equal(sId & ",2024001,ADMIN1," & sAcct & ",SLBM,RELIANCE,EQ,25-APR-2024,100,2450.5,C/F-B,2.5", File.ReadAllLines(sLeg.Replace(".txt", "_New.txt")).Last())
            End Using
        Finally
            File.Delete(PRI_sDir & "security_slb.txt")
            File.Delete(sLeg)
            File.Delete(sLeg.Replace(".txt", "_New.txt"))
            File.Delete(sBhav)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the PS03 form of oItem, loads its contracts (Upload Contract), then converts the NSE FO
    ''' position file written from fLines for sDest and uploads it.
    ''' </summary>
    Private Shared Sub Ps03(Of T As frmPS03Upload)(ByVal oItem As MenuItem, ByVal sDest As String, ByVal fLines As Func(Of String()), ByVal fDone As Func(Of Boolean))
        Dim sFile As String = Path.GetTempFileName()
        Try
            Modal(Of T)(oItem, Sub(f)
                                   f.btn_upload.PerformClick()
                                   File.WriteAllLines(sFile, fLines())
                                   f.cmbClearing.Text = "NSCCL"
                                   f.cmbSource_exc.Text = "NSEFO"
                                   f.cmbdest.Text = sDest
                                   f.cmbProductCode.Text = "NRML"
                                   f.txtBrowse.Text = sFile
                                   f.btnUpload.PerformClick()
                                   WaitFor(fDone)
                               End Sub)
        Finally
            File.Delete(sFile)
        End Try
    End Sub

    <Fact>
    Public Sub AnInteroperabilityPs03FileIsMappedToBseFoAndAnUnmappedContractLogged()
        Dim sAcct As String = "P" & NewId()
        File.WriteAllLines(PRI_sDir & "EQD_CC_contract.csv", {"header", Row(54, ",", "0=880001", "2=IF", "3=NIFTY", "4=NIFTY", "6=12-MAY-2024", "9=2", "51=1", "53=NIFTY FUT")})
        File.WriteAllLines(PRI_sDir & "Applicable_Contract_FO.csv", {"header", Row(20, ",", "0=FUTIDX", "1=NIFTY", "2=2024-5-12", "5=IF", "6=NIFTY", "7=2024-5-12", "12=2024-5-12", "15=FUTIDX", "16=NIFTY", "17=2024-5-12")})
        Try
            Using oSession = LoginTests.LogIn("ADMIN1", "admin1")
                Ps03(Of frmPS03Upload)(oSession.Form.mnuInteroperability, "BSEFO",
                     Function() {Row(37, ",", "6=C", "7=" & sAcct, "8=FUTIDX", "9=NIFTY", "10=12-MAY-2024", "28=50", "32=22000.5"),
                                 Row(37, ",", "6=C", "7=" & sAcct, "8=FUTIDX", "9=BANKNIFTY", "10=12-MAY-2024", "28=25", "32=48000")},
                     Function() Sent("om_publish_cf_positions_fu", "54001=" & sAcct).Length = 2)
                Assert.Single(Sent("om_publish_cf_positions_fu", "54001=" & sAcct, "63001=bse_fo", "10100=880001", "54041=50", "54043=110002500", "54211=NP", "64030=NRML"))
                Assert.Single(Sent("om_publish_cf_positions_fu", "54001=" & sAcct, "63001=bse_fo", "10100=880001", "64770=50", "54211=cf pos"))
                Assert.True(Logged(oSession, "Mismatch with the Contract file uploaded :FUTIDX,BANKNIFTY,12-MAY-2024,-1,XX"))
                Assert.True(Logged(oSession, "BSEFO: PS03 file is uploaded : No. Of Rows :1"))
            End Using
        Finally
            File.Delete(PRI_sDir & "EQD_CC_contract.csv")
            File.Delete(PRI_sDir & "Applicable_Contract_FO.csv")
        End Try
    End Sub

    <Fact>
    Public Sub TheCorporateActionMenuConvertsAndUploadsAPs03File()
        Dim sAcct As String = "P" & NewId()
        File.WriteAllLines(PRI_sDir & "contract.txt", {"header", Row(70, "|", "0=35001", "2=FUTIDX", "3=NIFTY", "6=1400000000", "7=-1", "8=XX", "31=50", "53=NIFTY FUT", "68=N")})
        Try
            Using oSession = LoginTests.LogIn("ADMIN1", "admin1")
                Ps03(Of frmCorpAct)(oSession.Form.mnuCorpActPS03, "NSEFO",
                     Function() {Row(37, ",", "6=C", "7=" & sAcct, "8=FUTIDX", "9=NIFTY", "10=" & ContractTable.Rows(0)("ExpiryDate").ToString(), "30=75", "32=22000")},
                     Function() Sent("om_publish_cf_positions_fu", "54001=" & sAcct).Length = 2)
                Assert.Single(Sent("om_publish_cf_positions_fu", "54001=" & sAcct, "63001=nse_fo", "10100=35001", "54042=75", "54211=NP"))
                Assert.True(Logged(oSession, "NSEFO: PS03 file is uploaded : No. Of Rows :1"))
            End Using
        Finally
            File.Delete(PRI_sDir & "contract.txt")
        End Try
    End Sub
End Class
