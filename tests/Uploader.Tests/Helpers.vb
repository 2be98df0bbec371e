Imports System.IO
Imports System.Linq
Imports System.Windows.Forms
Imports nest_file_uploader.nsNest_Net

''' <summary>What several tests use: test files, the stand-in's log, waiting for the program.</summary>
Module Helpers
    ''' <summary>A line of iFields fields "0" joined by sSep, with the fields given as "index=value".</summary>
    Function Row(ByVal iFields As Integer, ByVal sSep As String, ByVal ParamArray asSet() As String) As String
        Dim asField As String() = Enumerable.Repeat("0", iFields).ToArray()
        For Each s As String In asSet
            asField(CInt(s.Substring(0, s.IndexOf("=")))) = s.Substring(s.IndexOf("=") + 1)
        Next
        Return String.Join(sSep, asField)
    End Function

    ''' <summary>The stand-in's log lines of the request sRequest that carry every field of asField ("id=value").</summary>
    Function Sent(ByVal sRequest As String, ByVal ParamArray asField() As String) As String()
        Dim sOut As String = If(Environment.GetEnvironmentVariable("TEST_OUT"), "tests/out")
        Return File.ReadAllLines(Path.Combine(sOut, "DD.log")).Where(Function(s) s.Contains(vbTab & sRequest & vbTab) And
            asField.All(Function(x) (s & vbTab).Contains(vbTab & x & vbTab))).ToArray()
    End Function

    ''' <summary>
    ''' Loads the BSE scrips (SCRIP.TXT and the stand-in's scrips: 500325 INE002A01018, 500180
    ''' INE040A01034; SCRIP.TXT alone: 500209 INE009A01021) and the NSE securities (2885 INE002A01018,
    ''' 1594 INE009A01021) from master files in the program folder.
    ''' </summary>
    Sub LoadScripMasters(ByVal oSession As Session)
        Dim sDir As String = Application.StartupPath & "/"
        File.WriteAllLines(sDir & "SCRIP.TXT", {Row(18, "|", "0=500325", "17=INE002A01018"), Row(18, "|", "0=500180", "17=INE040A01034"), Row(18, "|", "0=500209", "17=INE009A01021")})
        File.WriteAllLines(sDir & "nnf_security.dat", {"header", Row(54, "|", "0=2885", "1=RELIANCE", "2=EQ", "8=1", "53=INE002A01018"),
                                                       Row(54, "|", "0=1594", "1=INFY", "2=EQ", "8=1", "53=INE009A01021")})
        Try
            boolScripmas = False
            boolSecurity = False
            oSession.Form.chkScripmas.Checked = True
            oSession.Form.btnUpload.PerformClick()
            WaitFor(Function() boolSecurity)
            Xunit.Assert.True(boolSecurity)
        Finally
            File.Delete(sDir & "SCRIP.TXT")
            File.Delete(sDir & "nnf_security.dat")
        End Try
    End Sub

    ''' <summary>Lets the program run until fDone holds (or 20 s pass).</summary>
    Sub WaitFor(ByVal fDone As Func(Of Boolean))
        Dim dEnd As Date = Now.AddSeconds(20)
        Do Until fDone() OrElse Now > dEnd
            Application.DoEvents()
            Threading.Thread.Sleep(100)
        Loop
    End Sub
End Module
