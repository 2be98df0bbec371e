Imports System.Data
Imports System.IO
Imports System.Linq
Imports System.Windows.Forms
Imports Xunit
Imports nest_file_uploader.nsNest_Net

''' <summary>
''' File Upload: a type chosen, a file browsed, Validate, then Upload to the back-office stand-in, as an
''' admin of stubs/StandIns/users.txt.
''' </summary>
Public Class FileUploadTests
    ''' <summary>An account id no other test uses (the stand-in keeps its records for the whole run).</summary>
    Friend Shared Function NewId() As String
        Return "T" & (Now.Ticks Mod 10000000000L).ToString()
    End Function

    ''' <summary>A client row (Client Information - Addition): 25 fields, the mandatory ones set.</summary>
    Friend Shared Function Client(ByVal sId As String, ByVal sName As String) As String
        Return sId & "|" & sName & "|BR1||||||||FAM1|||||ABCDE1234F|NI|||||A||ADMIN1|Online-Sqroff"
    End Function

    ''' <summary>Opens File Upload, chooses sType and validates a file of asLines named sName.</summary>
    Friend Shared Function Validate(ByVal oSession As Session, ByVal sType As String, ByVal sName As String, ByVal ParamArray asLines() As String) As frmFileUpload
        oSession.Form.mnuFileUpload.PerformClick()
        Dim f As frmFileUpload = oSession.Form.ofrmFileUpload
        f.txtBrowse.Text = Path.Combine(Path.GetTempPath(), sName)
        File.WriteAllLines(f.txtBrowse.Text, asLines)
        f.cboOptions.Text = sType
        ' a click takes the focus: the options box clears the lists when it loses it (as to a dialog Validate opens)
        f.cmdValidate.Focus()
        f.cmdValidate.PerformClick()
        File.Delete(f.txtBrowse.Text)
        Return f
    End Function

    ''' <summary>Presses Upload and lets the replies come in until fDone holds (or 20 s pass).</summary>
    Friend Shared Sub Upload(ByVal f As frmFileUpload, ByVal fDone As Func(Of Boolean))
        f.btnUpload.PerformClick()
        WaitFor(fDone)
    End Sub

    <Fact>
    Public Sub AClientFileValidatesRowByRowAndItsGoodRowsAreAdded()
        Dim sId As String = NewId()
        Using oSession = LoginTests.LogIn("ADMIN1", "admin1")
            ' the fifth row has no '|': a box tells so, and the row is an error, not uploaded
            Dim f = Validate(oSession, "Client Information - Addition", sId & ".txt",
                             Client(sId & "A", "Alpha"), Client(sId & "B", "Beta"), Client(sId & "C", "Gamma"), Client(sId & "D", ""), sId & "E")
            Assert.Equal({Client(sId & "A", "Alpha"), Client(sId & "B", "Beta"), Client(sId & "C", "Gamma")}, f.lstValidationFine.Items.Cast(Of String)())
            Assert.Contains("AccountName field blank in Row4", f.lstValidationError.Items.Cast(Of String)())
            Assert.Contains(oSession.Dialogs.Texts, Function(s) s.Contains("Seperator has to be '|'"))
            Upload(f, Function() oSession.Form.txt_om_response.Text = "Upload Count = 3")
            Assert.Equal("Upload Count = 3", oSession.Form.txt_om_response.Text)
            For Each s In {"A=Alpha", "B=Beta", "C=Gamma"}
                Assert.Single(Sent("om_add_account_fu", "54001=" & sId & s(0), "54002=" & s.Substring(2), "64052=FAM1", "64916=ABCDE1234F"))
            Next
            Assert.Contains(oSession.Form.lstLogs.Items.Cast(Of String)(), Function(s) s.EndsWith("Client Information - Addition File Uploaded. : 3 Records Uploaded."))
            f.Close()
        End Using
    End Sub

    <Fact>
    Public Sub AClientAddedTwiceGetsTheBackOfficesErrorForItsRow()
        Dim sId As String = NewId()
        Using oSession = LoginTests.LogIn("ADMIN1", "admin1")
            For i = 1 To 2
                Dim iSent As Integer = i
                Dim f = Validate(oSession, "Client Information - Addition", sId & i & ".txt", Client(sId, "Alpha"))
                Upload(f, Function() Sent("om_add_account_fu", "54001=" & sId).Length = iSent AndAlso oSession.Form.txt_om_response.Text = "Upload Count = 1")
            Next
            Dim oForm = oSession.Form.ofrmFileUpload
            Threading.Thread.Sleep(500)
            Application.DoEvents()
            Assert.Equal({"Account Id already exists " & sId}, oForm.lstUpdationFailure.Items.Cast(Of String)())
            oForm.Close()
        End Using
    End Sub

    <Fact>
    Public Sub AnRmsLimitsFileIsCheckedAsATableAndItsValidRowsSent()
        Dim sId As String = NewId()
        Dim sTail As String = String.Concat(Enumerable.Repeat("|", 51))
        Using oSession = LoginTests.LogIn("ADMIN1", "admin1")
            Dim f = Validate(oSession, "RMS Limits", sId & ".txt", "header",
                             sId & "|NSE|CASH|CNC" & sTail, "|NSE|CASH|CNC" & sTail, sId & "X|NSE|CASH|CNC|many" & sTail.Substring(1))
            Assert.Equal({sId & "|NSE|CASH|CNC" & sTail}, f.lstValidationFine.Items.Cast(Of String)())
            Assert.Contains("AccountId  field blank in Row 2", f.lstValidationError.Items.Cast(Of String)())
            Assert.Contains("Collateral/Margin value to be Numeric in Row 3", f.lstValidationError.Items.Cast(Of String)())
            Upload(f, Function() oSession.Form.txt_om_response.Text = "Upload Count = 1")
            Assert.Single(Sent("om_rms_limits_fu", "54001=" & sId))
            Assert.Empty(Sent("om_rms_limits_fu", "54001=" & sId & "X"))
            ' the incremental notional cash check names the row in the same layout
            f = Validate(oSession, "Incremental Notional Cash", sId & "N.txt", "header", sId & "|5", sId & "|many|NSE|CASH|CNC")
            Assert.Equal({sId & "|5"}, f.lstValidationFine.Items.Cast(Of String)())
            Assert.Contains("Notional Cash has to be numeric in Row 2", f.lstValidationError.Items.Cast(Of String)())
            ' the option changed to Add/Modify clears the list, and Upload ends: a hung one is freed after 10 s
            f.cboOptions.Text = "Client Information - Add/Modify"
            f.cboOptions.Focus()
            f.btnUpload.Focus()
            Dim bHung As Boolean
            Using oWatch As New Threading.Timer(Sub()
                                                    bHung = Not boolClnt
                                                    boolClnt = True
                                                End Sub, Nothing, 10000, -1)
                f.btnUpload.PerformClick()
            End Using
            Assert.False(bHung)
            f.Close()
        End Using
    End Sub

    <Fact>
    Public Sub SegmentwiseHoldingsAreCheckedMergedByAccountAndIsinAndSentWithTheirCodes()
        Dim sId As String = NewId()
        Using oSession = LoginTests.LogIn("ADMIN1", "admin1")
            LoadScripMasters(oSession)
            Dim f = Validate(oSession, "ISIN Holding - Segmentwise", sId & ".txt", "header",
                             "1|" & sId & "|DP1|INE002A01018|100|CASH|1|0", "2|" & sId & "|DP1|INE002A01018|40|FO|1|0", "3|" & sId & "|DP1|INE999Z01011|5|CASH|1|0",
                             "4|" & sId & "|DP1|INE009A01021|7|CASH|1|0", "5|" & sId & "|DP1|INE009A01021|9|CASH|1|0", "6|" & sId & "X|DP1|INE009A01021|3|CASH|1")
            ' a second CASH row of an account and ISIN stands for the first; a row without evaluation method has it empty
            Assert.Equal({sId & "|DP1|INE002A01018|100|CASH|1|0|||40|FO", sId & "|DP1|INE009A01021|9|CASH|1|0", sId & "X|DP1|INE009A01021|3|CASH|1|"}, f.lstValidationFine.Items.Cast(Of String)())
            Assert.Contains("ISIN does not match with any of the Contract files INE999Z01011", f.lstValidationError.Items.Cast(Of DataRowView)().Select(Function(o) CStr(o("ErrorDesp"))))
            Upload(f, Function() Sent("om_add_holdings_fu", "54001=" & sId).Length > 1)
            Assert.Single(Sent("om_add_holdings_fu", "54001=" & sId, "63001=bse_cm", "10100=500325", "63001=nse_cm", "10100=2885", "64044=100", "64300=40", "64030=CNC"))
            ' a BSE code found only in SCRIP.TXT, by the ISIN
            Assert.Single(Sent("om_add_holdings_fu", "54001=" & sId, "63001=bse_cm", "10100=500209", "63001=nse_cm", "10100=1594", "64044=9"))
            f.Close()
        End Using
    End Sub

    <Fact>
    Public Sub ADefaultDistributionRowIsCheckedForItsExchange()
        Using oSession = LoginTests.LogIn("ADMIN1", "admin1")
            Dim f = Validate(oSession, "Distribution Data ISIN", NewId() & ".txt", "D1,Default,NSE,DEFAULT,USER,10:00,50", "D2,Default,XYZ,DEFAULT,USER,10:00,50")
            Assert.Equal({"D1,Default,NSE,DEFAULT,USER,10:00,50"}, f.lstValidationFine.Items.Cast(Of String)())
            Assert.Contains(f.lstValidationError.Items.Cast(Of String)(), Function(s) s.StartsWith("Segemnt Enabled to be ") And s.EndsWith(" in Row 2"))
            f.Close()
        End Using
    End Sub

    <Fact>
    Public Sub RestrictedScripBasketsAreSentUnderTheBasketNameAndProductOfTheForm()
        Dim sId As String = NewId()
        Using oSession = LoginTests.LogIn("ADMIN1", "admin1")
            LoadScripMasters(oSession)
            For Each a In {({"NSE Restricted Scrip Basket", "RELIANCE|EQ", "63001=nse_cm", "10100=2885"}),
                           ({"BSE Restricted Scrip Basket", "500325", "63001=bse_cm", "10100=500325"})}
                Dim f = Validate(oSession, a(0), sId & ".txt", a(1))
                Assert.Equal({a(1)}, f.lstValidationFine.Items.Cast(Of String)())
                f.txtBasketName.Text = sId & a(2)
                f.cmbProductCode.Text = "CNC"
                Upload(f, Function() Sent("om_add_rest_scrip_basket", "64029=" & sId & a(2)).Length > 0)
                Assert.Single(Sent("om_add_rest_scrip_basket", "64029=" & sId & a(2), "64030=CNC", a(2), a(3)))
                f.Close()
            Next
        End Using
    End Sub

    <Fact>
    Public Sub ABseScripMarginRowIsSentForItsScripcode()
        Dim sId As String = NewId()
        Using oSession = LoginTests.LogIn("ADMIN1", "admin1")
            Dim sCode As String = (500000 + Now.Ticks Mod 99999).ToString()
            Dim f = Validate(oSession, "BSE Adhoc/Scrip Margin", sId & ".txt", sCode & "|10|5")
            Assert.Equal({sCode & "|10|5"}, f.lstValidationFine.Items.Cast(Of String)())
            Upload(f, Function() Sent("om_set_scrip_margin_fu", "10100=" & sCode).Length > 0)
            Assert.Single(Sent("om_set_scrip_margin_fu", "63001=bse_cm", "10100=" & sCode, "64185=10", "64042=5"))
            Assert.Empty(f.lstUpdationFailure.Items)
            f.Close()
        End Using
    End Sub

    <Fact>
    Public Sub ASecondUploadOfAFileNameOfAUniqueTypeIsRefused()
        Dim sId As String = NewId()
        ArrUniqueFileList.Add("CLIENT INFORMATION - ADDITION")
        Try
            Using oSession = LoginTests.LogIn("ADMIN1", "admin1")
                Dim f = Validate(oSession, "Client Information - Addition", sId & ".txt", Client(sId, "Alpha"))
                Upload(f, Function() oSession.Form.txt_om_response.Text = "Upload Count = 1")
                f = Validate(oSession, "Client Information - Addition", sId & ".txt", Client(sId & "B", "Beta"))
                Upload(f, Function() oSession.Dialogs.Texts.Count > 0)
                Assert.Contains(oSession.Dialogs.Texts, Function(s) s.Contains("File " & sId & ".txt is already uploaded once"))
                Assert.Empty(Sent("om_add_account_fu", "54001=" & sId & "B"))
                f.Close()
            End Using
        Finally
            ArrUniqueFileList.Remove("CLIENT INFORMATION - ADDITION")
        End Try
    End Sub
End Class
