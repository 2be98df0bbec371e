Imports System.IO
Imports System.Linq
Imports System.Windows.Forms
Imports System.Xml.Linq
Imports Xunit
Imports nest_file_uploader.nsNest_Net

''' <summary>Mail Log, and the unattended run a user starts with AUTOLOAD=Y.</summary>
Public Class MailAndAutoLoadTests
    Private Shared ReadOnly PRI_sOut As String = If(Environment.GetEnvironmentVariable("TEST_OUT"), "tests/out")

    <Fact>
    Public Sub MailLogSendsTheDaysLogToTheAddressesOfTheSettings()
        Dim sFile As String = Path.Combine(Application.StartupPath, "Default_Setting.txt")
        Dim sShipped As String = File.ReadAllText(sFile)
        Dim sMail As String = Path.Combine(PRI_sOut, "mail.log")
        Dim oSession As Session
        File.WriteAllText(sFile, sShipped.Replace("FROM_ADDRESS=", "FROM_ADDRESS=uploader@broker.in").Replace("TO_ADDRESS=", "TO_ADDRESS=rms@broker.in"))
        Try
            oSession = LoginTests.LogIn("ADMIN1", "admin1")
        Finally
            File.WriteAllText(sFile, sShipped)
        End Try
        Using oSession
            Dim sLog As String = "nest_file_uploader_" & Format(Now, "dd-MM-yy") & "_LOG.txt"
            Dim sLogFile As String = Path.Combine(Application.StartupPath, "Log", sLog)
            Dim sValidated As String = "Client Information - Addition, Rows validated : 1, Rows in error : 0"
            Dim iValidated As Integer = File.ReadAllLines(sLogFile).Count(Function(s) s.EndsWith(sValidated))
            Assert.True(oSession.Form.mnumaillog.Enabled)
            oSession.Form.mnumaillog.PerformClick()
            ' the log is closed after the mail: the next line is written to it
            FileUploadTests.Validate(oSession, "Client Information - Addition", FileUploadTests.NewId() & ".txt", FileUploadTests.Client(FileUploadTests.NewId(), "Alpha")).Close()
            Assert.Empty(oSession.Dialogs.Texts)
            WaitFor(Function() File.Exists(sMail))
            Dim sText As String = File.ReadAllText(sMail)
            Assert.Contains("From: uploader@broker.in" & vbLf & "To: rms@broker.in" & vbLf & "Subject: nest_file_uploader log" & vbLf & vbLf &
                            "Pls find attached the Log file" & vbLf & vbLf & "Attached: " & sLog & vbLf, sText)
            ' the day's log as it stood when sent: this login is in it
            Dim asLines As String() = File.ReadAllLines(sLogFile)
            Assert.Contains(asLines.Last(Function(s) s.Contains("Logged in")), sText)
            Assert.Equal(iValidated + 1, asLines.Count(Function(s) s.EndsWith(sValidated)))
        End Using
    End Sub

    ''' <summary>
    ''' What the run's own process starts with: the tests' Licensed.Enable (the run begins behind the licence
    ''' check, as every test does), then the program's entry point, in a program folder of its own.
    ''' </summary>
    Private Const PRI_sLauncher As String =
        "class L { static int Main() { string d = System.AppDomain.CurrentDomain.BaseDirectory;" &
        " System.Reflection.Assembly.LoadFrom(d + ""Uploader.Tests.dll"").GetType(""Uploader.Tests.Licensed"").GetMethod(""Enable"").Invoke(null, null);" &
        " return System.AppDomain.CurrentDomain.ExecuteAssembly(d + ""nestfileuploadernsNestNet.exe""); } }"

    <Fact>
    Public Sub AnUnattendedRunSendsTheDaysGoodRowsWritesAckAndErrorsMovesTheFileAndEnds()
        Dim sDir As String = Path.Combine(Path.GetTempPath(), FileUploadTests.NewId())
        Dim sId As String = FileUploadTests.NewId()
        Dim sName As String = "Nor_CI_Add_" & Format(Now, "ddMMyy") & ".txt"
        Try
            Directory.CreateDirectory(sDir)
            For Each s In Directory.GetFiles(Application.StartupPath)
                File.Copy(s, Path.Combine(sDir, Path.GetFileName(s)))
            Next
            Dim oResults = New Microsoft.CSharp.CSharpCodeProvider().CompileAssemblyFromSource(
                New CodeDom.Compiler.CompilerParameters() With {.GenerateExecutable = True, .OutputAssembly = Path.Combine(sDir, "L.exe")}, PRI_sLauncher)
            Assert.Empty(oResults.Errors)
            ' the settings a user gives the run: App.config's, with its own folders
            Dim oCfg As XDocument = XDocument.Load(Path.Combine(sDir, "nestfileuploadernsNestNet.exe.config"))
            For Each s In {"AUTOLOAD=Y", "USERNAME=ADMIN1", "PWD=admin1", "FILE_PATH=In", "MOVE_FILE_PATH=Moved", "ACK_FILE_PATH=Ack", "ERR_FILE_PATH=Error"}
                Dim a As String() = s.Split("="c)
                If a(0).EndsWith("PATH") Then a(1) = Directory.CreateDirectory(Path.Combine(sDir, "Upload", a(1))).FullName
                oCfg...<add>.First(Function(e) e.@key = a(0)).@value = a(1)
            Next
            oCfg.Save(Path.Combine(sDir, "L.exe.config"))
            File.WriteAllLines(Path.Combine(sDir, "Upload", "In", sName),
                               {FileUploadTests.Client(sId & "A", "Alpha"), FileUploadTests.Client(sId & "B", ""), FileUploadTests.Client(sId & "C", "Gamma")})

            Using oRun = Process.Start(New ProcessStartInfo("mono", Path.Combine(sDir, "L.exe")) With {.UseShellExecute = False, .WorkingDirectory = sDir})
                Dim bEnded As Boolean = oRun.WaitForExit(120000)
                If Not bEnded Then oRun.Kill()
                Assert.True(bEnded, "the run did not end")
            End Using

            Dim asSent = File.ReadAllLines(Path.Combine(PRI_sOut, "DD.log")).Where(Function(s) s.Contains(vbTab & "om_add_account_fu" & vbTab) And s.Contains("54001=" & sId)).ToArray()
            Assert.Equal(2, asSent.Length)
            Assert.Contains(asSent, Function(s) s.Contains("54001=" & sId & "A" & vbTab))
            Assert.Contains(asSent, Function(s) s.Contains("54001=" & sId & "C" & vbTab))
            Dim sDate As String = Mid(sName, 11)
            ' one acknowledgement per row sent, naming it
            Assert.Equal({"0 | Client Successfully Uploaded | " & sId & "A", "0 | Client Successfully Uploaded | " & sId & "C"},
                         File.ReadAllLines(Path.Combine(sDir, "Upload", "Ack", "Nor_CI_Add_Ack" & sDate)))
            Assert.Equal({"AccountName field blank in Row2", FileUploadTests.Client(sId & "B", ""), "------------------------------------------"},
                         File.ReadAllLines(Path.Combine(sDir, "Upload", "Error", "Nor_CI_Add_Error" & sDate)))
            Assert.False(File.Exists(Path.Combine(sDir, "Upload", "In", sName)))
            Assert.True(File.Exists(Path.Combine(sDir, "Upload", "Moved", sName)))
        Finally
            Directory.Delete(sDir, True)
        End Try
    End Sub
End Class
