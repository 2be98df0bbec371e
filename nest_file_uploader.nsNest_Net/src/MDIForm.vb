' Main window that connects two stream engines, logs a user in, and then either offers manual
' uploads through menus and a contract-master panel or, when AUTOLOAD is Y, processes today's
' client files and ends the process. Load reads optional files and settings, StartServer calls
' Starter to configure and start both engines, and AutoLogin sends the login and blocks in
' DoEvents loops until shared values such as strLoginStatus, UserIdBroker and boolCategoryName are
' set elsewhere. Most state sits in shared fields, so connect, login and upload must run in that
' order. Each automatic file pass fills FilesTable, sends, waits, writes ack and error files and
' moves the file.
Option Strict Off
Option Explicit On 
Imports Microsoft.Win32
Imports System
Imports System.Threading
Imports System.Windows.Forms
Imports System.Web
Imports System.Configuration
Imports System.ComponentModel
Imports System.IO
Imports System.IO.FileStream
Imports OMNEAPI
Imports com.prideren.omne.ose
Imports com.prideren.omne.om
Imports Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.Object
Imports System.Runtime.InteropServices.Marshal
Imports System.Threading.Thread


''' <summary>
''' Acts as the MDI parent and as the shared root that other code reaches through theMDIform, which
''' both Load and btnUpload_Click point at this instance.
''' </summary>
Public Class MDIForm
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Held so the File Upload form is created only once: mnuFileUpload_Click tests it for Nothing
    ''' before creating it, and Load's automatic run reaches the same path through PerformClick.
    ''' </summary>
    Public ofrmFileUpload As frmFileUpload

    ''' <summary>
    ''' Owner-draw painter for a list whose item text and colour come from the parallel data and
    ''' color arrays at e.Index. A selected item gets a deep-sky-blue fill over the default
    ''' background, and the text is then drawn in a 10-point monospace font. Any exception is
    ''' swallowed by the empty Catch, so painting never raises to the caller.
    ''' </summary>
    Private Sub DrawItemHandler(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawItemEventArgs)

        Try
            ' Draw the background
            e.DrawBackground()
            e.DrawFocusRectangle()
            ' Check for valid index because we normally get a DrawItem
            ' event with no items and Index=-1 (design-time issue).
            If Not e.Index = -1 Then

                ' If the state of this item is selected, defaults to: e.state = DrawItemState.Selected
                If e.State And DrawItemState.Selected Then
                    ' You could have any colors you want here.
                    Dim selectedBackColor As System.Drawing.Color = System.Drawing.Color.DeepSkyBlue
                    Dim selectedForeColor As System.Drawing.Color = System.Drawing.Color.White
                    ' We'll erase the background using FillRectangle, 
                    ' rather than using e.DrawBackground(), 
                    ' because we want to use our own color scheme.
                    Dim myBackgroundBrush As Brush = New SolidBrush(selectedBackColor)
                    e.Graphics.FillRectangle(myBackgroundBrush, e.Bounds)
                End If
            End If
            ' Draw the current ListBox item in the custom color
            e.Graphics.DrawString(data(e.Index), New Font(FontFamily.GenericMonospace, 10, FontStyle.Regular), New SolidBrush(color(e.Index)), e.Bounds)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Fixed 22-pixel row height, the same as lstLogs_MeasureItem; the framework raises MeasureItem
    ''' only for lists in OwnerDrawVariable mode.
    ''' </summary>
    Private Sub MeasureItemHandler(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MeasureItemEventArgs)
        e.ItemHeight = 22
    End Sub

    ''' <summary>
    ''' Sets the engine environment from AppSettings, then builds and starts two OmneStreamEngine
    ''' instances. The OMsetEnv calls come first, so the addresses, domain, log type and user are in
    ''' place before either engine is constructed. Both engines share one ConnectionListenerCB and
    ''' register the same package name before start(). Any failure is rethrown to StartServer, which
    ''' shows the message and leaves the connected flags unset.
    ''' </summary>
    Public Sub Starter()
        Try

            ' added to properly address the LIC SERVER and the BROK SERVER
            Call OMMisc.OMsetEnv("MML_LOC_BROK_ADDR", System.Configuration.ConfigurationSettings.AppSettings.Item("MML_LOC_BROK_ADDR"))
            Call OMMisc.OMsetEnv("MML_LIC_SRVR_ADDR", System.Configuration.ConfigurationSettings.AppSettings.Item("MML_LIC_SRVR_ADDR"))
            Call OMMisc.OMsetEnv("MML_DMN_SRVR_ADDR", System.Configuration.ConfigurationSettings.AppSettings.Item("MML_DMN_SRVR_ADDR"))
            Call OMMisc.OMsetEnv("MML_LOGGER_ADDR", System.Configuration.ConfigurationSettings.AppSettings.Item("MML_LOGGER_ADDR"))
            Call OMMisc.OMsetEnv("MML_DOMAIN_NAME", System.Configuration.ConfigurationSettings.AppSettings.Item("MML_DOMAIN_NAME"))
            Call OMMisc.OMsetEnv("MML_LOG_TYPE", System.Configuration.ConfigurationSettings.AppSettings.Item("MML_LOG_TYPE"))
            ' added to properly send multicast messages
            Call OMMisc.OMsetEnv("USER", System.Configuration.ConfigurationSettings.AppSettings.Item("USER"))

            ' oNestNexusEngine is the engine that subchecker and submaker later add their watches
            ' to; it takes ADMIN_SOCKET and DD, while the second engine takes ADMIN_SOCKET_TPLANTC
            ' and DD2.
            oNestNexusEngine = New OmneStreamEngine(System.Configuration.ConfigurationSettings.AppSettings.Item("ADMIN_SOCKET"), System.Configuration.ConfigurationSettings.AppSettings.Item("DD"))
            Dim oConnectionListener As New ConnectionListenerCB
            oNestNexusEngine.setConnectionListener(oConnectionListener)
            oNestNexusEnc = oNestNexusEngine.getEnc()
            oNestNexusEnc.OMaddPackage("nest_file_uploader")


            oTPlantEngine = New OmneStreamEngine(System.Configuration.ConfigurationSettings.AppSettings.Item("ADMIN_SOCKET_TPLANTC"), System.Configuration.ConfigurationSettings.AppSettings.Item("DD2"))
            oTPlantEngine.setConnectionListener(oConnectionListener)
            oTPlantEnc = oTPlantEngine.getEnc()
            oTPlantEnc.OMaddPackage("nest_file_uploader")

            ' Both start calls come last, after each engine has its listener and package; if the
            ' first start throws, the second engine is never started and the exception goes to the
            ' caller.
            oNestNexusEngine.start()
            oTPlantEngine.start()
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Applies one comma-separated maker/checker notice to makerTable and shows the table in the
    ''' checker window. Fields by position: 0 user id, 1 file name, 2 row count, 3 max count, 4
    ''' action, 5 hash key. All six must be present, since field 5 is read while building the row
    ''' before the action is tested; a shorter string throws and the empty Catch drops it.
    ''' makerTable is built by AutoLogin after a successful login.
    ''' </summary>
    Public Sub fill_grid(ByVal str_comment As String)
        Try
            Dim arrData() As String
            arrData = Split(str_comment, ",")
            Dim drDbTableRow As DataRow = makerTable.NewRow
            drDbTableRow("Userid") = arrData(0)
            drDbTableRow("FileName") = arrData(1)
            drDbTableRow("RowCount") = arrData(2)
            drDbTableRow("MaxCount") = arrData(3)
            drDbTableRow("HashKey") = arrData(5)

            ' The action is compared case-sensitively, and any value other than Cancel appends the
            ' row. Example: "U1,a.txt,10,100,Add,K1" adds a row; "U1,a.txt,0,0,Cancel,K1" removes
            ' every row whose UserId is U1 and FileName is a.txt.
            If arrData(4) = "Cancel" Then
                Dim Iupper As Integer = makerTable.Rows.Count
                Dim i As Integer
                ' Walks from the last row down to the first so that RemoveAt never shifts a row
                ' still to be visited; the incoming fields are trimmed, the stored ones are
                ' compared as they are.
                For i = Iupper - 1 To 0 Step -1
                    If makerTable.Rows(i)("UserId") = Trim(arrData(0)) And makerTable.Rows(i)("FileName") = Trim(arrData(1)) Then
                        makerTable.Rows.RemoveAt(i)
                    End If
                Next
            Else
                makerTable.Rows.Add(drDbTableRow)
            End If
            ' The checker window is recreated only when it was never made or the user has closed
            ' it; otherwise the same window is reused and rebound to the table.
            If thefrmchecker Is Nothing OrElse thefrmchecker.IsDisposed Then
                thefrmchecker = New frmchecker
            End If
            thefrmchecker.DataGridView1.DataSource = makerTable
            thefrmchecker.DataGridView1.ReadOnly = True

            ' boolchecker_form is only read here: Show runs while it is False, and Activate always
            ' brings the window to the front.
            If boolchecker_form = False Then
                thefrmchecker.Show(Me)
            End If
            thefrmchecker.Activate()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Runs before Closed, so this message appears on every close, including the one started by
    ''' mnuExit_Click.
    ''' </summary>
    Private Sub MDIForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        MsgBox("Closing")
    End Sub


    ''' <summary>
    ''' Prepares the window, reads optional files from the application folder, puts the menus in
    ''' their logged-out state and, when AUTOLOAD is Y, runs the whole connect, login and upload
    ''' sequence. After a successful automatic login, AutoFileupload stops the process with End, so
    ''' the code after that call runs only for a manual start or a failed automatic login.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strt_name As String


        'SET the icon

        If System.IO.File.Exists(sAppPath & "icon.ico") Then
            Dim f As New System.Drawing.Icon(sAppPath & "icon.ico")
            Me.Icon = f
        End If


        Dim desktopwts As Integer
        Dim desktopht As Integer
        ' A Disclaimer.txt file gates the session: Start Server stays disabled until btnyes_Click,
        ' and btnno_Click ends the process. The group's top-left corner is put 1000 pixels left of
        ' the working area's right edge and 650 above its bottom; on a 1920 by 1040 working area
        ' it lands at (920, 390).
        If System.IO.File.Exists(sAppPath & "Disclaimer.txt") Then
            desktopwts = Screen.PrimaryScreen.WorkingArea.Width - 1000
            desktopht = Screen.PrimaryScreen.WorkingArea.Height - 650
            grpDisclaimer.Location = New Point(desktopwts, desktopht)

            mnuStartServer.Enabled = False


            Dim objReader As System.IO.StreamReader = System.IO.File.OpenText(sAppPath & "Disclaimer.txt")
            Dim Str_disclaimer As String
            ' Only the first line of the disclaimer is shown; any further lines are ignored.
            Str_disclaimer = objReader.ReadLine
            Me.lblDisclaimer.Text = Str_disclaimer
            objReader.Close()

        Else
            mnuStartServer.Enabled = True
            grpDisclaimer.Visible = False
        End If

        boolUniqueUpload = False
        ' Every line of Unique_Upload_Header.txt is stored upper-cased, blank lines included, and
        ' the list is then sorted; boolUniqueUpload becomes True whenever the file exists, even if
        ' it is empty.
        If System.IO.File.Exists(sAppPath & "Unique_Upload_Header.txt") Then
            Dim objReader As System.IO.StreamReader = System.IO.File.OpenText(sAppPath & "Unique_Upload_Header.txt")
            Dim TextLine As String
            TextLine = objReader.ReadLine()
            Do Until TextLine Is Nothing
                ArrUniqueFileList.Add(UCase(TextLine))
                TextLine = objReader.ReadLine()
            Loop
            objReader.Close()
            ArrUniqueFileList.Sort()
            boolUniqueUpload = True
        End If


        theMDIform = Me
        txt_om_response.Visible = False


        ' Only an exact upper-case Y turns on the automatic run; "y" or "Yes" leave it off.
        If System.Configuration.ConfigurationSettings.AppSettings.Item("AUTOLOAD") = "Y" Then
            strAutoLoad = True
        Else
            strAutoLoad = False
        End If


        GroupBox1.Enabled = False
        ' Turns off the cross-thread check for every control in the process, so code running on
        ' other threads can set control properties here without an InvalidOperationException.
        System.Windows.Forms.Control.CheckForIllegalCrossThreadCalls = False
        Me.Text = "nest_file_uploader 2.5.10.2"
        ' From here on sAppPath always ends with a backslash, and file names are appended to it
        ' directly.
        sAppPath = Application.StartupPath & "\"
        mnuExit.Enabled = True
        mnuLogin.Enabled = False

        ' The upload menus start disabled; AutoLogin enables them only after a successful login.
        mnuFileUpload.Enabled = False
        mnuSLBMPosition.Enabled = False
        mnuCorpActPS03.Enabled = False
        mnuNSDL_CDSL_Holding.Enabled = False
        mnuUploadOptionSetting.Enabled = False
        mnuuploadlimit.Enabled = False
        mnumaillog.Enabled = False
        mnuInteroperability.Enabled = False
        boolStartServer = False
        grpLogin.Visible = False


        btnUpload.Enabled = False

        boolInteroperability = False
        StatusBarPanel1.Text = "DD Not Connected"
        ' Read before the automatic run, whose login and uploads read these settings.
        Call Default_setting()
        If strAutoLoad = True Then


            ' The automatic run needs the row and error tables before any check routine writes to
            ' them; AutoFileupload rebuilds them between file types.
            FilesDS = New DataSet("FileGenerated")
            FilesTable = FilesDS.Tables.Add("FileRow")
            Call RowsGenerated()

            ErrorDS = New DataSet("ErrorGenerated")
            ErrorTable = ErrorDS.Tables.Add("ErrorRow")
            Call ErrorGenerated()

            ' boolAuto is later handed to every check routine in AutoFileupload. StartServer
            ' always returns Nothing and its result is replaced by AutoLogin's on the next line,
            ' so a failed connection shows a message but the login is still attempted.
            boolAuto = True
            strt_name = StartServer()

            strt_name = AutoLogin()

            ' The match is on the exact text that AutoLogin returns on success, spelling included.
            If strt_name = "Login Sucess" Then
                ' The checks and requests of the run write to the File Upload form, opened as its menu does.
                mnuFileUpload.PerformClick()
                AutoFileupload()
            End If
        End If
        ' Cleared so that later manual logins read the user name and password boxes rather than
        ' USERNAME and PWD from AppSettings.
        strAutoLoad = False

        Dim configuration_value_dashboard As String
        configuration_value_dashboard = ""
        ' The variable starts empty; only an exact Y from fetche_config_value builds the security
        ' master table and runs CollateralMultiplier.
        fetche_config_value("COLLATERALMULTIPLIER_AUTOLOAD", configuration_value_dashboard)
        If configuration_value_dashboard = "Y" Then
            If Not custDS Is Nothing Then
                custDS = Nothing
            End If
            custDS = New DataSet("Securitymaster")

            SecurityTable = custDS.Tables.Add("Security")
            Call nnfsecurity()
            CollateralMultiplier()
        End If
        Me.Height = 750
        Me.Top = 0
        Me.Left = 0
        Me.Width = 1288
    End Sub
    ''' <summary>
    ''' Creates and shows the File Upload form on the first click only and publishes it in
    ''' theFileUploadForm for the upload routines; later clicks reuse the same instance and restore
    ''' it from a minimised state.
    ''' </summary>
    Private Sub mnuFileUpload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileUpload.Click

        Try
            If ofrmFileUpload Is Nothing Then
                ofrmFileUpload = New frmFileUpload()
                ' the form the upload routines (modRequest, modGeneral) work on
                theFileUploadForm = ofrmFileUpload
                ofrmFileUpload.Show(Me)
            End If

            ofrmFileUpload.WindowState = FormWindowState.Normal
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Connects by calling Starter, then marks the session connected: boolStartServer, the enabled
    ''' upload panel, the disabled Start Server menu and the visible login group. If Starter throws,
    ''' only the message box runs, so none of those changes happen and the menu stays available for
    ''' another try. strVar is never assigned, so every caller gets Nothing back.
    ''' </summary>
    Private Function StartServer() As String
        Dim strVar As String

        Try
            StatusBarPanel1.Text = "Connecting...."

            Starter()
            boolStartServer = True
            GroupBox1.Enabled = True
            mnuStartServer.Enabled = False
            StatusBarPanel1.Text = "Connected . " & System.Configuration.ConfigurationSettings.AppSettings.Item("HOST_NAME")
            WriteLog("Connected")

            grpLogin.Visible = True

        Catch exp As Exception
            MsgBox(exp.Message.ToString)
        End Try
        Return strVar
    End Function
    Private Sub MDIForm_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed

        ' End stops the process once the form has closed, after FormClosing has shown its message.
        Try
            End
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Logs the logout first; Close then raises FormClosing and Closed, and Closed ends the
    ''' process.
    ''' </summary>
    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
        Try
            WritetoFullLog("Logout")
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub mnuLogin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuLogin.Click
        grpLogin.Visible = True
    End Sub

    Private Sub MDIForm_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated

    End Sub

    ''' <summary>
    ''' Logs in with AppSettings USERNAME and PWD during the automatic run, or with the two text
    ''' boxes otherwise, then loads the session step by step. Each of three requests is followed by
    ''' a DoEvents loop that waits, with no time limit, for a shared value set outside this method:
    ''' strLoginStatus, then UserIdBroker, then boolCategoryName. Only after those does it build the
    ''' maker/checker table, enable menus by role and settings, and load option lists. It returns
    ''' "Login Sucess", an empty string on a refused login, or Nothing when a box is blank.
    ''' </summary>
    Private Function AutoLogin() As String
        Dim strName As String
        Dim strPwd As String

        If strAutoLoad = True Then
            strName = System.Configuration.ConfigurationSettings.AppSettings.Item("USERNAME")
            strPwd = System.Configuration.ConfigurationSettings.AppSettings.Item("PWD")
        Else

            ' Blank or space-only entries stop here before any request is sent. Both values are
            ' trimmed when sent, but SourceUserId keeps the name untrimmed.
            If Trim(txtUserName.Text) = "" Then
                Call MsgBox("Please Enter The UserName")
                Exit Function
            End If
            If Trim(txtPwd.Text) = "" Then
                Call MsgBox("Please Enter The Password")
                Exit Function
            End If

            strName = txtUserName.Text
            strPwd = txtPwd.Text
        End If

        WriteLog("Logging in as " & strName)

        omlogin(Trim(strName), Trim(strPwd))
        SourceUserId = strName
        ' The loop ends as soon as strLoginStatus is non-empty; a refused login resets it to ""
        ' further down, so the next attempt waits for a fresh answer.
        While (strLoginStatus = "")
            Application.DoEvents()
        End While


        If strLoginStatus = "Login Sucess" Then
            AutoLogin = "Login Sucess"

            omGetUserdetail(Trim(SourceUserId))
            ' UserIdBroker is not cleared before the request, so if an earlier login left a value
            ' in it this wait ends at once.
            While (UserIdBroker = "")
                Application.DoEvents()
            End While
            omGetUserPeerdata(Trim(SourceUserId))
            Dim configuration_value_dash As String
            configuration_value_dash = ""
            ' Unlike the waits around it, the peer-data and account-mapping requests are not
            ' waited on; the mapping table is built and requested only when ACCTEXCHACCTMAPPING is
            ' Y in any case.
            fetche_config_value("ACCTEXCHACCTMAPPING", configuration_value_dash)
            If UCase(configuration_value_dash) = "Y" Then
                AcctExchAcctDS = New DataSet("AccExchAcc")
                AcctExchAcctTable = AcctExchAcctDS.Tables.Add("AcctExchAcct")
                Call CreateAcctExchAcctID()
                omGetAcctIdExchAcctId(Trim(SourceUserId))

            End If

            ' The flag is cleared before the request so that the wait below ends only on a new
            ' reply.
            boolCategoryName = False
            omGetCategoryName(Trim(SourceUserId))
            While (boolCategoryName = False)
                Application.DoEvents()
            End While


            ' makerTable is rebuilt on every successful login, so rows from an earlier session are
            ' dropped; fill_grid adds to and removes from this table.
            makerDS = New DataSet("Maker_Checker")
            makerTable = makerDS.Tables.Add("Maker_Checker")
            Call Create_maker_checker_table()

            mnuFileUpload.Enabled = True
            mnuCorpActPS03.Enabled = True
            mnuSLBMPosition.Enabled = True
            mnuNSDL_CDSL_Holding.Enabled = True
            mnuInteroperability.Enabled = True


            ' For SUPER_ADMIN, UploaderRoles may start with a flag and a pipe. Example: "1|ABC"
            ' enables Upload Option Setting and leaves UploaderRoles as "ABC"; "0|ABC" disables it
            ' and also leaves "ABC"; "ABC" with no pipe enables it and keeps the value. Only the
            ' second segment is kept, so "1|A|B" leaves "A".
            If Str_UserType = "SUPER_ADMIN" Then
                Dim arrUpload() As String
                arrUpload = Split(UploaderRoles, "|")
                If UBound(arrUpload) > 0 Then
                    If arrUpload(0) = "1" Then
                        mnuUploadOptionSetting.Enabled = True
                    Else
                        mnuUploadOptionSetting.Enabled = False
                    End If
                    UploaderRoles = arrUpload(1)
                Else
                    mnuUploadOptionSetting.Enabled = True
                End If

                Dim configuration_value_checker As String
                configuration_value_checker = ""
                ' With MAKER_CHECKER set to Y in any case, the super admin gets the upload-limit
                ' menu and subscribes as checker through subchecker; other users subscribe as
                ' maker through submaker instead.
                fetche_config_value("MAKER_CHECKER", configuration_value_checker)
                If UCase(configuration_value_checker) = "Y" Then
                    mnuuploadlimit.Enabled = True
                End If

                If UCase(configuration_value_checker) = "Y" Then

                    subchecker()
                End If

            Else
                ' Other users strip the leading flag the same way but get no change to the Upload
                ' Option Setting menu.
                Dim arrUpload() As String
                arrUpload = Split(UploaderRoles, "|")
                If UBound(arrUpload) > 0 Then
                    UploaderRoles = arrUpload(1)
                End If
                Dim configuration_value_checker As String
                configuration_value_checker = ""
                fetche_config_value("MAKER_CHECKER", configuration_value_checker)
                If UCase(configuration_value_checker) = "Y" Then
                    submaker()
                End If
            End If

            Dim collValue As String
            Dim Start_date As String

            collValue = ""
            fetche_config_value("FROM_ADDRESS", collValue)
            Start_date = collValue
            collValue = ""
            fetche_config_value("TO_ADDRESS", collValue)
            ' The mail-log menu needs both FROM_ADDRESS and TO_ADDRESS to be non-empty; Start_date
            ' only holds the first of the two values.
            If Start_date <> "" And collValue <> "" Then

                mnumaillog.Enabled = True

            End If
            grpLogin.Visible = False
            WritetoFullLog("Login")
            AttributesFile()

            UploadOptionList()

            ' headercountTable pairs each upload option with a row limit by position.
            ' UploaderRolescount needs at least two comma-separated values; option nk then gets
            ' value nk. Example: counts "100,200" with options A, B and C give A=100 and B=200,
            ' while C has no value, raises an index error and is skipped by the per-row Catch.
            headercountDS = New DataSet("Maker_Checker")
            headercountTable = headercountDS.Tables.Add("Maker_Checker")
            Call create_header_count()

            Dim arrUploadlimit() As String
            arrUploadlimit = Split(UploaderRolescount, ",")
            If UBound(arrUploadlimit) > 0 Then
                Dim nk As Integer

                For nk = 0 To UploaderOptionList.Count - 1
                    Try
                        Dim drDbTableRow As DataRow = headercountTable.NewRow
                        drDbTableRow("header") = UploaderOptionList.Item(nk)
                        drDbTableRow("rowcount") = arrUploadlimit(nk)
                        headercountTable.Rows.Add(drDbTableRow)

                    Catch ex As Exception

                    End Try

                Next
            End If

            ' The seven segment names are appended on every successful login, so a second login in
            ' the same process adds them again before NameConvention runs.
            ArrNameConvention.Add("CASH")
            ArrNameConvention.Add("FO")
            ArrNameConvention.Add("COM")
            ArrNameConvention.Add("CUR")
            ArrNameConvention.Add("MF")
            ArrNameConvention.Add("SPOT")
            ArrNameConvention.Add("MTF")
            NameConvention()
        Else
            strLoginStatus = ""
            AutoLogin = ""
        End If
        ' These sorts run on both outcomes; only ProductList is checked for Nothing first.
        Array.Sort(SegmentList)
        If Not ProductList Is Nothing Then Array.Sort(ProductList)
        Array.Sort(UserAccessTypeList)
    End Function
    ''' <summary>
    ''' Subscribes the checker side on the first engine: it registers request info for a one-element
    ''' message id array, then watches the key "uploader pending" for updates with a MakerChecker
    ''' object as the callback. mkrCookie is passed without ever being given a value.
    ''' </summary>
    Public Sub subchecker()

        Dim mkrdata(0) As String
        Dim nestMakerChecker As MakerChecker
        Dim oSourceUserRqInfo As com.prideren.omne.ose.RqInfo
        Dim mkrCookie As Object
        Dim mkrMsgId(0) As Integer

        nestMakerChecker = New MakerChecker()

        mkrMsgId(0) = 54211 'PACKAGE_ID * 1000 + 211

        oSourceUserRqInfo = oNestNexusEngine.addRqInfo(mkrMsgId, "Rq_Maker_Checker")

        mkrdata(0) = "uploader pending"


        oNestNexusEngine.addWatch(oSourceUserRqInfo, mkrdata, OmneStreamEngine.UPDATE_CB, nestMakerChecker, mkrCookie, True, True)
        WriteLog("Subscribed to: Uploader Pending." & vbCrLf)

    End Sub
    ''' <summary>
    ''' Maker-side counterpart of subchecker on the same engine and message id; only the watched
    ''' key, "uploader authenticated", and the callback object, a Checker_authenticate, differ.
    ''' </summary>
    Public Sub submaker()

        Dim mkrdata(0) As String
        Dim nestMakerChecker As Checker_authenticate
        Dim oSourceUserRqInfo As com.prideren.omne.ose.RqInfo
        Dim mkrCookie As Object
        Dim mkrMsgId(0) As Integer

        nestMakerChecker = New Checker_authenticate()

        mkrMsgId(0) = 54211 'PACKAGE_ID * 1000 + 211

        oSourceUserRqInfo = oNestNexusEngine.addRqInfo(mkrMsgId, "Rq_Maker_Checker")

        mkrdata(0) = "uploader authenticated"


        oNestNexusEngine.addWatch(oSourceUserRqInfo, mkrdata, OmneStreamEngine.UPDATE_CB, nestMakerChecker, mkrCookie, True, True)
        WriteLog("Subscribed to: Uploader authenticate." & vbCrLf)

    End Sub


    ''' <summary>
    ''' Processes today's files from FILE_PATH in a fixed order: Nor_CI_Add_, Nor_CI_Mod_, Nor_SI_,
    ''' CI_Add_, CI_Mod_, SI_. For each file found, every line is checked, lines that pass and are
    ''' not blank go into FilesTable, the rows are sent, the method waits for replies, writes ack
    ''' and error files, and moves the file to MOVE_FILE_PATH so it is not read again. FilesTable
    ''' and ErrorTable are rebuilt between types so each type sees only its own rows. It ends the
    ''' process with End.
    ''' </summary>
    Public Function AutoFileupload()

        Dim Folder As String

        Dim uploadfileinfo As String
        Dim strMoveFolder As String
        Dim filelist As Array

        ' controls the file upload process 
        '  and at the end Quit the Application after the file upload process
        '   after those files get processed . 
        ' File update is said to be complected when response from the server returns . 
        ' In this process a File is uploaded and simultaneously uploaded file is moved to different 
        '  ( completed_file Path) path in order to avoid to file re upload 

        ' folder path where file should be read 
        Folder = System.Configuration.ConfigurationSettings.AppSettings.Item("FILE_PATH")

        'folder where read file should be moved 
        strMoveFolder = System.Configuration.ConfigurationSettings.AppSettings.Item("MOVE_FILE_PATH")

        filelist = System.IO.Directory.GetFiles(Folder)
        Dim str_filetype As String
        Dim str_filepath As String

        str_filetype = "Nor_CI_Add_"
        str_filepath = Getfilepath(str_filetype, 17)
        ' When no file for today exists, Getfilepath returns Nothing, File.Exists returns False
        ' for it, and this type is skipped.
        If System.IO.File.Exists(str_filepath) = True Then

            Dim objStreamReader As IO.StreamReader
            objStreamReader = New IO.StreamReader(str_filepath)
            Dim l_length As Integer
            Dim strName As String
            Dim filenumber As Integer
            l_length = 0

            Do While objStreamReader.Peek <> -1

                uploadfileinfo = objStreamReader.ReadLine()

                ' l_length is the 1-based line number, blank lines included, passed to the check
                ' routine with iErrorRow reset to 0; a non-zero iErrorRow after the call keeps the
                ' line out of FilesTable.
                l_length = l_length + 1

                iErrorRow = 0
                CheckAccountAdd(uploadfileinfo, l_length, iErrorRow, boolAuto)
                If iErrorRow = 0 And Trim(uploadfileinfo) <> "" Then
                    Dim drDbTableRow As DataRow = FilesTable.NewRow
                    drDbTableRow("FileRows") = uploadfileinfo
                    FilesTable.Rows.Add(drDbTableRow)

                End If

            Loop
            FileClose(filenumber)
            objStreamReader.Close()
            ' Both counters are zeroed before the send; the wait below ends only once lloopcount
            ' equals ltotloopcount, with no time limit, and only then is the file logged and
            ' moved.
            ltotloopcount = 0
            lloopcount = 0
            AddAutoClientInformation("Add")
            While ltotloopcount <> lloopcount
                Application.DoEvents()
            End While

            ' InStrRev finds the last backslash; 11 is the prefix length, so the slice starts at
            ' the prefix's trailing underscore and keeps up to 16 characters. For
            ' "...\Nor_CI_Add_ddMMyy.txt" it gives "_ddMMyy.txt", from which writetoLogFile builds
            ' "Nor_CI_Add_Ack_ddMMyy.txt" and "Nor_CI_Add_Error_ddMMyy.txt".
            writetoLogFile(str_filetype, Mid(str_filepath, InStrRev(str_filepath, "\") + 11, 16))

            ' The file keeps its own name in MOVE_FILE_PATH; File.Move throws if a file of that
            ' name is already there.
            System.IO.File.Move(str_filepath, strMoveFolder & "\" & Mid(str_filepath, InStrRev(str_filepath, "\") + 1))

        End If

        If Not FilesDS Is Nothing Then
            FilesDS = Nothing
        End If
        ' Fresh datasets for the next type: each table is added first and RowsGenerated or
        ' ErrorGenerated is called after it.
        FilesDS = New DataSet("FileGenerated")
        FilesTable = FilesDS.Tables.Add("FileRow")
        Call RowsGenerated()


        If Not ErrorDS Is Nothing Then
            ErrorDS = Nothing
        End If
        ErrorDS = New DataSet("ErrorGenerated")
        ErrorTable = ErrorDS.Tables.Add("ErrorRow")
        Call ErrorGenerated()


        str_filetype = "Nor_CI_Mod_"
        str_filepath = Getfilepath(str_filetype, 17)
        If System.IO.File.Exists(str_filepath) = True Then

            Dim objStreamReader As IO.StreamReader
            objStreamReader = New IO.StreamReader(str_filepath)
            Dim l_length As Integer
            Dim strName As String
            Dim filenumber As Integer
            l_length = 0

            Do While objStreamReader.Peek <> -1

                uploadfileinfo = objStreamReader.ReadLine()

                l_length = l_length + 1

                iErrorRow = 0
                CheckAccountAdd(uploadfileinfo, l_length, iErrorRow, boolAuto)
                If iErrorRow = 0 And Trim(uploadfileinfo) <> "" Then
                    Dim drDbTableRow As DataRow = FilesTable.NewRow
                    drDbTableRow("FileRows") = uploadfileinfo
                    FilesTable.Rows.Add(drDbTableRow)

                End If

            Loop
            FileClose(filenumber)
            objStreamReader.Close()

            ltotloopcount = 0
            lloopcount = 0
            ' Same flow as the add file, with "Modify" passed to the send routine.
            AddAutoClientInformation("Modify")
            While ltotloopcount <> lloopcount
                Application.DoEvents()
            End While


            writetoLogFile(str_filetype, Mid(str_filepath, InStrRev(str_filepath, "\") + 11, 16))
            System.IO.File.Move(str_filepath, strMoveFolder & "\" & Mid(str_filepath, InStrRev(str_filepath, "\") + 1))
        End If


        If Not FilesDS Is Nothing Then
            FilesDS = Nothing
        End If
        FilesDS = New DataSet("FileGenerated")
        FilesTable = FilesDS.Tables.Add("FileRow")
        Call RowsGenerated()


        If Not ErrorDS Is Nothing Then
            ErrorDS = Nothing
        End If
        ErrorDS = New DataSet("ErrorGenerated")
        ErrorTable = ErrorDS.Tables.Add("ErrorRow")
        Call ErrorGenerated()


        ' to upload the single segment  enable or disable .
        str_filetype = "Nor_SI_"

        ' 13 is the seven-character prefix plus six date characters; the log slice later starts at
        ' +7 for the same reason +11 is used for the longer prefixes.
        str_filepath = Getfilepath(str_filetype, 13)
        If System.IO.File.Exists(str_filepath) = True Then

            Dim objStreamReader As IO.StreamReader
            objStreamReader = New IO.StreamReader(str_filepath)
            Dim l_length As Integer
            Dim strName As String
            Dim filenumber As Integer
            l_length = 0

            Do While objStreamReader.Peek <> -1

                uploadfileinfo = objStreamReader.ReadLine()

                l_length = l_length + 1

                iErrorRow = 0
                CheckClientSegmentEnabled(uploadfileinfo, l_length, iErrorRow, boolAuto)
                If iErrorRow = 0 And Trim(uploadfileinfo) <> "" Then
                    Dim drDbTableRow As DataRow = FilesTable.NewRow
                    drDbTableRow("FileRows") = uploadfileinfo
                    FilesTable.Rows.Add(drDbTableRow)

                End If

            Loop
            FileClose(filenumber)
            objStreamReader.Close()
            ltotloopcount = 0
            lloopcount = 0
            ReqAutoClientSegmentEnabled()
            While ltotloopcount <> lloopcount
                Application.DoEvents()
            End While

            writetoLogFile(str_filetype, Mid(str_filepath, InStrRev(str_filepath, "\") + 7, 15))

            System.IO.File.Move(str_filepath, strMoveFolder & "\" & Mid(str_filepath, InStrRev(str_filepath, "\") + 1))

        End If


        If Not FilesDS Is Nothing Then
            FilesDS = Nothing
        End If
        FilesDS = New DataSet("FileGenerated")
        FilesTable = FilesDS.Tables.Add("FileRow")
        Call RowsGenerated()

        If Not ErrorDS Is Nothing Then
            ErrorDS = Nothing
        End If
        ErrorDS = New DataSet("ErrorGenerated")
        ErrorTable = ErrorDS.Tables.Add("ErrorRow")
        Call ErrorGenerated()



        str_filetype = "CI_Add_"
        str_filepath = Getfilepath(str_filetype, 13)



        If System.IO.File.Exists(str_filepath) = True Then
            Dim objStreamReader As IO.StreamReader
            objStreamReader = New IO.StreamReader(str_filepath)
            Dim l_length As Integer
            Dim strName As String
            Dim filenumber As Integer
            l_length = 0

            Do While objStreamReader.Peek <> -1

                uploadfileinfo = objStreamReader.ReadLine()

                l_length = l_length + 1

                iErrorRow = 0

                CheckInvestorClient(uploadfileinfo, l_length, iErrorRow, boolAuto)

                If iErrorRow = 0 And Trim(uploadfileinfo) <> "" Then
                    Dim drDbTableRow As DataRow = FilesTable.NewRow
                    drDbTableRow("FileRows") = uploadfileinfo
                    FilesTable.Rows.Add(drDbTableRow)

                End If

            Loop
            FileClose(filenumber)
            objStreamReader.Close()

            ltotloopcount = 0
            lloopcount = 0
            iinvestorFlow = 0
            ' First Login work is implmented for bulk 
            Dim iInvestorCount As Long
            iInvestorCount = 0
            Dim drDbTableRow_L() As Data.DataRow
            ' Select with no filter returns every row of FilesTable as an array, in table order.
            drDbTableRow_L = FilesTable.Select
            ltotloopcount = drDbTableRow_L.Length
            ' Unlike the Nor_ files, these rows are sent one at a time. ltotloopcount is set to
            ' the row count but not waited on; iinvestorFlow is zeroed before each request and the
            ' loop waits until it changes. Dealer information is requested first, and only when
            ' iinvestorFlow comes back as 1 is the client request sent; any other non-zero value
            ' skips it. With no valid rows the loop never runs and the file is still logged and
            ' moved.
            While Not iInvestorCount > drDbTableRow_L.Length - 1
                Dim strlogin As String
                ' Each row holds one whole validated line, passed unchanged to both requests.
                strlogin = drDbTableRow_L(iInvestorCount)("FileRows").ToString
                iinvestorFlow = 0
                ReqAutoInvestorDealerInformation("Add", strlogin, "")
                While iinvestorFlow = 0
                    Application.DoEvents()
                End While
                If iinvestorFlow = 1 Then
                    iinvestorFlow = 0
                    ReqAutoAddInvestorClient("Add", strlogin, "")
                    While iinvestorFlow = 0
                        Application.DoEvents()
                    End While
                End If
                iInvestorCount = iInvestorCount + 1
            End While

            ' Login Bulk work ends 

            writetoLogFile(str_filetype, Mid(str_filepath, InStrRev(str_filepath, "\") + 7, 15))
            System.IO.File.Move(str_filepath, strMoveFolder & "\" & Mid(str_filepath, InStrRev(str_filepath, "\") + 1))

        End If
        If Not FilesDS Is Nothing Then
            FilesDS = Nothing
        End If
        FilesDS = New DataSet("FileGenerated")
        FilesTable = FilesDS.Tables.Add("FileRow")
        Call RowsGenerated()


        If Not ErrorDS Is Nothing Then
            ErrorDS = Nothing
        End If
        ErrorDS = New DataSet("ErrorGenerated")
        ErrorTable = ErrorDS.Tables.Add("ErrorRow")
        Call ErrorGenerated()


        str_filetype = "CI_Mod_"
        str_filepath = Getfilepath(str_filetype, 13)

        If System.IO.File.Exists(str_filepath) = True Then
            Dim objStreamReader As IO.StreamReader
            objStreamReader = New IO.StreamReader(str_filepath)
            Dim l_length As Integer
            Dim strName As String
            Dim filenumber As Integer
            l_length = 0

            Do While objStreamReader.Peek <> -1

                uploadfileinfo = objStreamReader.ReadLine()

                l_length = l_length + 1

                iErrorRow = 0
                CheckInvestorClient(uploadfileinfo, l_length, iErrorRow, boolAuto)

                If iErrorRow = 0 And Trim(uploadfileinfo) <> "" Then
                    Dim drDbTableRow As DataRow = FilesTable.NewRow
                    drDbTableRow("FileRows") = uploadfileinfo
                    FilesTable.Rows.Add(drDbTableRow)

                End If

            Loop
            FileClose(filenumber)
            objStreamReader.Close()

            ltotloopcount = 0
            lloopcount = 0
            iinvestorFlow = 0
            ' First Login work is implmented for bulk 
            Dim iInvestorCount As Long
            iInvestorCount = 0
            Dim drDbTableRow_L() As Data.DataRow
            drDbTableRow_L = FilesTable.Select
            ltotloopcount = drDbTableRow_L.Length
            While Not iInvestorCount > drDbTableRow_L.Length - 1
                Dim strlogin As String
                strlogin = drDbTableRow_L(iInvestorCount)("FileRows").ToString
                iinvestorFlow = 0
                ' Same two-step flow as the add file, with "Modify" passed to both requests.
                ReqAutoInvestorDealerInformation("Modify", strlogin, "")
                While iinvestorFlow = 0
                    Application.DoEvents()
                End While
                If iinvestorFlow = 1 Then
                    iinvestorFlow = 0
                    ReqAutoAddInvestorClient("Modify", strlogin, "")
                    While iinvestorFlow = 0
                        Application.DoEvents()
                    End While
                End If
                iInvestorCount = iInvestorCount + 1
            End While

            ' Login Bulk work ends 

            writetoLogFile(str_filetype, Mid(str_filepath, InStrRev(str_filepath, "\") + 7, 15))
            System.IO.File.Move(str_filepath, strMoveFolder & "\" & Mid(str_filepath, InStrRev(str_filepath, "\") + 1))
        End If
        If Not FilesDS Is Nothing Then
            FilesDS = Nothing
        End If
        FilesDS = New DataSet("FileGenerated")
        FilesTable = FilesDS.Tables.Add("FileRow")
        Call RowsGenerated()


        If Not ErrorDS Is Nothing Then
            ErrorDS = Nothing
        End If
        ErrorDS = New DataSet("ErrorGenerated")
        ErrorTable = ErrorDS.Tables.Add("ErrorRow")
        Call ErrorGenerated()


        str_filetype = "SI_"
        ' 9 is the three-character prefix plus six date characters; the log slice for this type
        ' starts at +3.
        str_filepath = Getfilepath(str_filetype, 9)
        If System.IO.File.Exists(str_filepath) = True Then

            Dim objStreamReader As IO.StreamReader
            objStreamReader = New IO.StreamReader(str_filepath)
            Dim l_length As Integer
            Dim strName As String
            Dim filenumber As Integer
            l_length = 0

            Do While objStreamReader.Peek <> -1

                uploadfileinfo = objStreamReader.ReadLine()

                l_length = l_length + 1

                iErrorRow = 0
                CheckInvestorClientSegemnt(uploadfileinfo, l_length, iErrorRow, boolAuto)
                If iErrorRow = 0 And Trim(uploadfileinfo) <> "" Then
                    Dim drDbTableRow As DataRow = FilesTable.NewRow
                    drDbTableRow("FileRows") = uploadfileinfo
                    FilesTable.Rows.Add(drDbTableRow)

                End If

            Loop
            FileClose(filenumber)
            objStreamReader.Close()
            ltotloopcount = 0
            lloopcount = 0

            ' First Login work is implmented for bulk 
            Dim iInvestorCount As Long
            iInvestorCount = 0
            Dim drDbTableRow_L() As Data.DataRow
            drDbTableRow_L = FilesTable.Select
            ltotloopcount = drDbTableRow_L.Length
            While Not iInvestorCount > drDbTableRow_L.Length - 1
                Dim strlogin As String
                strlogin = drDbTableRow_L(iInvestorCount)("FileRows").ToString
                iinvestorFlow = 0
                ' The segment requests take only the raw line, but the same dealer-then-client
                ' order and iinvestorFlow waits apply.
                ReqAutoInvDealerSegment(strlogin)
                While iinvestorFlow = 0
                    Application.DoEvents()
                End While
                If iinvestorFlow = 1 Then
                    iinvestorFlow = 0
                    ReqAutoInvestorClientSegment(strlogin)
                    While iinvestorFlow = 0
                        Application.DoEvents()
                    End While
                End If
                iInvestorCount = iInvestorCount + 1
            End While

            ' Login Bulk work ends 
            writetoLogFile(str_filetype, Mid(str_filepath, InStrRev(str_filepath, "\") + 3, 15))
            System.IO.File.Move(str_filepath, strMoveFolder & "\" & Mid(str_filepath, InStrRev(str_filepath, "\") + 1))

        End If

        If Not FilesDS Is Nothing Then
            FilesDS = Nothing
        End If
        FilesDS = New DataSet("FileGenerated")
        FilesTable = FilesDS.Tables.Add("FileRow")
        Call RowsGenerated()

        If Not ErrorDS Is Nothing Then
            ErrorDS = Nothing
        End If
        ' These last tables are rebuilt empty just before End stops the process.
        ErrorDS = New DataSet("ErrorGenerated")
        ErrorTable = ErrorDS.Tables.Add("ErrorRow")
        Call ErrorGenerated()
        End
    End Function

    ''' <summary>
    ''' Returns FILE_PATH, a backslash and the first listed file name that starts with the prefix
    ''' plus today's date as day, month and two-digit year, or Nothing when none does. With two
    ''' matching files, the one the folder listing returns first is chosen.
    ''' </summary>
    Private Function Getfilepath(ByVal strFileType As String, ByVal iFilelen As Integer) As String
        Dim strFilepath As String
        Dim iupper As Integer
        Dim i As Integer
        ' folder path where file should be read 
        Dim Folder As String
        Folder = System.Configuration.ConfigurationSettings.AppSettings.Item("FILE_PATH")

        Dim filelist As Array
        filelist = System.IO.Directory.GetFiles(Folder)
        Dim strtodaydate As String
        strtodaydate = strFileType & twoDigit(DateAndTime.Day(Now)) & twoDigit(DateAndTime.Month(Now)) & Mid(Year(Now), 3)
        iupper = UBound(filelist, 1)
        For i = 0 To iupper
            ' Compares only the first iFilelen characters of the bare file name with the prefix
            ' plus today's date, and the comparison is case-sensitive. Each caller passes the
            ' prefix length plus six. "Nor_CI_Add_" is 11 characters, so 17 is passed; "SI_" is 3,
            ' so 9 is passed. Mid(Year(Now), 3) keeps the last two digits of the four-digit year.
            ' The first matching name wins and the loop stops. Under Mono the folder lists its
            ' files with "/", so the name is taken with Path.GetFileName and the path handed back
            ' joins it with "\", where the callers cut it.
            If Trim(Mid(IO.Path.GetFileName(filelist(i)), 1, Val(iFilelen))) = Trim(strtodaydate) Then
                strFilepath = Folder & "\" & IO.Path.GetFileName(filelist(i))
                Exit For
            End If
        Next
        Return strFilepath
    End Function

    ''' <summary>
    ''' Writes the outcome of one file type. Every ErrorTable row's ErrorRows text is appended as
    ''' one line to ACK_FILE_PATH, a backslash, the prefix, "Ack" and the date slice; the ack file
    ''' is opened only when there is at least one row. The shared ErrorFilePath is set from
    ''' ERR_FILE_PATH on every call. Append mode means a rerun on the same day adds to the existing
    ''' files instead of replacing them.
    ''' </summary>
    Private Function writetoLogFile(ByVal strFileName As String, ByVal strfileDate As String)

        Dim strFilepath As String
        Dim strackpath As String
        Dim response() As DataRow
        Dim response_info As String
        Dim lcount As Long

        strackpath = System.Configuration.ConfigurationSettings.AppSettings.Item("ACK_FILE_PATH")
        ErrorFilePath = System.Configuration.ConfigurationSettings.AppSettings.Item("ERR_FILE_PATH")

        strackpath = strackpath & "\" & strFileName & "Ack" & strfileDate

        ' Put loop for the files 
        response = ErrorTable.Select()
        Dim lngFile As Integer
        Dim lngErrorFile As Integer
        If response.Length > 0 Then
            lngFile = FreeFile()
            FileOpen(lngFile, strackpath, OpenMode.Append)
        End If

        While Not lcount > response.Length - 1
            response_info = response(lcount)("ErrorRows").ToString()
            PrintLine(lngFile, response_info)
            lcount = lcount + 1
        End While
        FileClose(lngFile)

        ' The rows the checks refused, as listed on the File Upload form, go to ERR_FILE_PATH in a
        ' file named like the ack file ("Nor_CI_Add_Error_ddMMyy.txt"). The list is then cleared,
        ' so the next file type's error file gets only its own rows.
        If theFileUploadForm.lstValidationError.Items.Count > 0 Then
            lngErrorFile = FreeFile()
            FileOpen(lngErrorFile, ErrorFilePath & "\" & strFileName & "Error" & strfileDate, OpenMode.Append)
            For lcount = 0 To theFileUploadForm.lstValidationError.Items.Count - 1
                PrintLine(lngErrorFile, theFileUploadForm.lstValidationError.Items(lcount))
            Next
            FileClose(lngErrorFile)
            theFileUploadForm.lstValidationError.Items.Clear()
        End If
    End Function

    ''' <summary>
    ''' Logs the title text, connects, and puts focus in the user name box of the login group that
    ''' StartServer shows.
    ''' </summary>
    Private Sub mnuStartServer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuStartServer.Click
        writeto_log("nest_file_uploader 2.5.10.2")
        StartServer()
        txtUserName.Focus()
    End Sub

    Private Sub chknnf_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub mnuCorpActPS03_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCorpActPS03.Click
        Dim myfrmCorpAct As New frmCorpAct
        myfrmCorpAct.ShowDialog(Me)

    End Sub

    Private Sub mnuBOInterface_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuBOInterface.Click
        Try
            ' This menu opens the .chm from the application folder; the two help menus below use a
            ' fixed drive path instead.
            System.Windows.Forms.Help.ShowHelp(Me.Label1, sAppPath & "BO-Interface.chm")
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub


    Private Sub mnuHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelp.Click
        Try
            System.Windows.Forms.Help.ShowHelp(Me.Label1, "D:\DotNET\HelpFile\BOInterface\BO-Interface.chm")
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub MenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem1.Click
        Try
            ' CType(1, HelpNavigator) picks a navigator by its numeric value, and "Clinet PCode"
            ' is passed as the parameter for it.
            System.Windows.Forms.Help.ShowHelp(Me.Label1, "D:\DotNET\HelpFile\BOInterface\BO-Interface.chm", CType(1, HelpNavigator), "Clinet PCode")
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    Private Sub MenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem2.Click
        System.Windows.Forms.Help.ShowHelp(Me.Label1, "D:\DotNET\HelpFile\Client Information.htm", CType(1, HelpNavigator), "Clinet PCode")
    End Sub

    Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAbout.Click

        Dim myfrmabout As New AboutBox1
        myfrmabout.ShowDialog(Me)

    End Sub

    Private Sub chkContractMaster_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Checks or clears the 21 exchange boxes together; chkEquity and chknnf are not among them.
    ''' Each box's own CheckedChanged also enables the upload button, and the button is enabled here
    ''' even when everything is cleared.
    ''' </summary>
    Private Sub chkALL_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkALL.CheckedChanged
        btnUpload.Enabled = True
        If chkALL.Checked Then

            chkContractMaster.Checked = True
            chkncdexContract.Checked = True
            chkContractMasterCD.Checked = True
            chkmcxScrips.Checked = True
            chkmcxsxScrips.Checked = True
            chkScripmas.Checked = True
            chkDGCXContractMaster.Checked = True
            chkMF.Checked = True
            chkBSEFOSeries.Checked = True
            chkNSELContractmaster.Checked = True
            chkSLBMcontract.Checked = True
            chkMCXSXEQ.Checked = True
            chkMCXSXFO.Checked = True
            chk_bse_cds.Checked = True
            chkACEContract.Checked = True
            chkNMCE.Checked = True
            chkICEXContract.Checked = True
            chkbinx.Checked = True
            chkCrossCurrency.Checked = True
            chkBSECommodity.Checked = True
            chkNSECommodity.Checked = True
        ElseIf (chkALL.Checked = False) Then
            chkContractMaster.Checked = False
            chkncdexContract.Checked = False
            chkContractMasterCD.Checked = False
            chkmcxScrips.Checked = False
            chkmcxsxScrips.Checked = False
            chkScripmas.Checked = False
            chkDGCXContractMaster.Checked = False
            chkMF.Checked = False
            chkBSEFOSeries.Checked = False
            chkNSELContractmaster.Checked = False
            chkSLBMcontract.Checked = False
            chkMCXSXEQ.Checked = False
            chkMCXSXFO.Checked = False
            chk_bse_cds.Checked = False
            chkACEContract.Checked = False
            chkNMCE.Checked = False
            chkICEXContract.Checked = False
            chkbinx.Checked = False
            chkCrossCurrency.Checked = False
            chkBSECommodity.Checked = False
            chkNSECommodity.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Loads each contract or scrip master whose box is checked, rebuilding its dataset first so no
    ''' rows from a previous run remain. The contract-size, MCXSX equity and MCXFO tables are
    ''' rebuilt on every click whatever is checked, and the two matching flags are set True. The
    ''' button disables itself at the start and only a box change enables it again. Any exception
    ''' stops the remaining loads and shows its message.
    ''' </summary>
    Private Sub btnUpload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpload.Click
        Try
            theMDIform = Me
            btnUpload.Enabled = False
            If Not ContractSizeDS Is Nothing Then
                ContractSizeDS = Nothing
            End If
            ContractSizeDS = New DataSet("contractsize")
            ContractSizeTable = ContractSizeDS.Tables.Add("contractsize")
            Call contract_size()
            If Not custDS_MCXSX_CM Is Nothing Then
                custDS_MCXSX_CM = Nothing
            End If

            custDS_MCXSX_CM = New DataSet("mcxsxeqScripMaster")
            SecurityTable_MCXSX_CM = custDS_MCXSX_CM.Tables.Add("mcxsxeq_ScripMaster")
            Call Create_MCXSX_EQ_Securitytable()

            If Not custDScontractMCXFO Is Nothing Then
                custDScontractMCXFO = Nothing
            End If
            custDScontractMCXFO = New DataSet("ContractmasterMCXFO")
            ContractTableMCXFO = custDScontractMCXFO.Tables.Add("ContractMCXFO")
            Call CreateContracttableMCXFO()

            boolMCXSX_EQScrip = True
            boolContractMCXFO = True
            If chkScripmas.Checked Then
                boolSecurity = False

                boolScripmas = False
                Dim boolScrip As Boolean
                boolScrip = True
                ' Scrip loading needs SCRIP.TXT in the application folder; without it the whole
                ' click ends here, so the boxes handled after this one are not loaded either.
                If System.IO.File.Exists(sAppPath + "SCRIP.TXT") = False Then
                    MsgBox("SCRIP.TXT File does not exists.", MsgBoxStyle.Critical)
                    WriteLog("SCRIP.TXT File does not exists")
                    Exit Sub
                End If
                If Not ISINmasDS1 Is Nothing Then
                    ISINmasDS1 = Nothing
                End If
                ISINmasDS1 = New DataSet("ISINMapping")
                ISINmasTable1 = ISINmasDS1.Tables.Add("ISIN")
                Call CreateISIN_NSE_BSE_table()

                If Not SCRIPmasDS Is Nothing Then
                    SCRIPmasDS = Nothing
                End If
                SCRIPmasDS = New DataSet("ScripMaster")
                SCRIPmasTable = SCRIPmasDS.Tables.Add("Scripmas")
                Call CreateScripmastable()


                If Not ISINmasDS Is Nothing Then
                    ISINmasDS = Nothing
                End If
                ISINmasDS = New DataSet("ISINMaster")
                ISINmasTable = ISINmasDS.Tables.Add("ISINScrip")

                If Not ISINBSEDS Is Nothing Then
                    ISINBSEDS = Nothing
                End If
                ISINBSEDS = New DataSet("ISINBSEMaster")
                ISINBSETable = ISINBSEDS.Tables.Add("ISINBSEScrip")
                Call CreateBSE_ISIN_table()
                Call bse_scrip()
                ' With boolcontract_size on, a SCRIP.TXT that fails the size comparison skips the
                ' ISIN table and the BSE detail request, though the scrip and ISIN mapping tables
                ' above are already built.
                If boolcontract_size Then
                    If Not compare_the_file_size("SCRIP.TXT") Then
                        boolScrip = False
                    End If
                End If

                If boolScrip = True Then
                    Call CreateISINtable()


                    ' The request uses the trimmed user id stored at login.
                    omGetBSEDetail(Trim(SourceUserId))
                End If
            End If
            If chkContractMaster.Checked Then
                If Not custDScontract Is Nothing Then
                    custDScontract = Nothing
                End If
                custDScontract = New DataSet("Contractmaster")
                ContractTable = custDScontract.Tables.Add("Contract")
                Call contractmaster()
            End If


            ' Rebuilds the MCXFO dataset that was already created at the top of this method, then
            ' fills it.
            If chkMCXSXFO.Checked Then
                'start contractmaster of MCX
                If Not custDScontractMCXFO Is Nothing Then
                    custDScontractMCXFO = Nothing
                End If
                custDScontractMCXFO = New DataSet("ContractmasterMCXFO")
                ContractTableMCXFO = custDScontractMCXFO.Tables.Add("ContractMCXFO")
                Call contractmaster_MCXFO()
                'end of MCX contract master
            End If

            If chkBSEFOSeries.Checked Then
                If Not custDSBFOcontract Is Nothing Then
                    custDSBFOcontract = Nothing
                End If
                custDSBFOcontract = New DataSet("BFOContractmaster")
                BFOContractTable = custDSBFOcontract.Tables.Add("BFOContract")
                Call BFOcontractmaster()
            End If

            If chkncdexContract.Checked Then
                If Not custDSncdexcontract Is Nothing Then
                    custDSncdexcontract = Nothing
                End If
                custDSncdexcontract = New DataSet("ncdexContractmaster")
                ncdexContractTable = custDSncdexcontract.Tables.Add("ncdexContract")
                Call ncdexcontractmaster()
            End If
            If chkmcxScrips.Checked Then
                If Not custDSmcxcontract Is Nothing Then
                    custDSmcxcontract = Nothing
                End If
                custDSmcxcontract = New DataSet("mcxContractmaster")
                mcxContractTable = custDSmcxcontract.Tables.Add("mcxContract")
                Call mcxcontractmaster()
            End If

            If chkmcxsxScrips.Checked Then
                If Not custDSmcxsxcontract Is Nothing Then
                    custDSmcxsxcontract = Nothing
                End If
                custDSmcxsxcontract = New DataSet("mcxsxContractmaster")
                mcxsxContractTable = custDSmcxsxcontract.Tables.Add("mcxsxContract")
                Call mcxsxcontractmaster()
            End If

            If chknnf.Checked Then
            End If

            If chkEquity.Checked Then
                'start NSE_BSE_equity list
                If Not custDS Is Nothing Then
                    custEquity = Nothing
                End If
                custEquity = New DataSet("EquityMaster")
                EquityTable = custEquity.Tables.Add("Equity")
                Call EquityMaster()
                'end of NSE_BSE_equity_list
            End If
            If chkMF.Checked Then
                'start contractmaster of MF
                If Not MutualFundDS Is Nothing Then
                    MutualFundDS = Nothing
                End If
                MutualFundDS = New DataSet("MutualFundMaster")
                MutualFundTable = MutualFundDS.Tables.Add("MutualFund")
                Call MutualFundMaster()

                If Not bse_MutualFundDS Is Nothing Then
                    bse_MutualFundDS = Nothing
                End If
                bse_MutualFundDS = New DataSet("MutualFundMasterBSE")
                bse_MutualFundTable = bse_MutualFundDS.Tables.Add("MutualFundBSE")
                Call MutualFundMaster_BSE()

                'end of MF contract master
            End If

            If chkNMCE.Checked Then
                'start contractmaster of NMCE
                If Not NMCEContractDS Is Nothing Then
                    NMCEContractDS = Nothing
                End If
                NMCEContractDS = New DataSet("NMCEContractmaster")
                NMCEContractTable = NMCEContractDS.Tables.Add("NMCEContract")
                Call NMCEcontractmaster()
                'end of NMCE contract master
            End If
            If chkContractMasterCD.Checked Then
                If Not custDSCDcontract Is Nothing Then
                    custDSCDcontract = Nothing
                End If
                custDSCDcontract = New DataSet("CDContractmaster")
                CDContractTable = custDSCDcontract.Tables.Add("CDContract")
                Call cdcontractmaster()

            End If
            If chk_bse_cds.Checked Then
                ' BSE CD contract 
                If Not custDSBSECDcontract Is Nothing Then
                    custDSBSECDcontract = Nothing
                End If
                custDSbse_CDcontract = New DataSet("BSECDContractmaster")
                bse_CDContractTable = custDSbse_CDcontract.Tables.Add("BSECDContract")
                Call bsecd_contractmaster()

            End If
            If chkDGCXContractMaster.Checked Then
                If Not custDGCXcontract Is Nothing Then
                    custDGCXcontract = Nothing
                End If
                custDGCXcontract = New DataSet("DGCXContractmaster")
                DGCXContractTable = custDGCXcontract.Tables.Add("DGCXContract")
                Call DGCXcontractmaster()
            End If
            If chkNSELContractmaster.Checked Then
                If Not custDSNSELcontract Is Nothing Then
                    custDSNSELcontract = Nothing
                End If
                custDSNSELcontract = New DataSet("NSELContractmaster")
                NSELContractTable = custDSNSELcontract.Tables.Add("NSELContract")
                Call NSELcontractmaster()
            End If
            If chkSLBMcontract.Checked Then
                If Not SLBMContractDS Is Nothing Then
                    SLBMContractDS = Nothing
                End If
                SLBMContractDS = New DataSet("SLBMContractmaster")
                SLBMContractTable = SLBMContractDS.Tables.Add("SLBMContract")
                Call SLBMcontractmaster()
            End If
            If chkACEContract.Checked Then
                If Not ACEContractDS Is Nothing Then
                    ACEContractDS = Nothing
                End If
                ACEContractDS = New DataSet("ACEContractmaster")
                ACEContractTable = ACEContractDS.Tables.Add("ACEContract")
                Call ACEcontractmaster()
            End If
            If chkICEXContract.Checked Then
                If Not ICEXContractDS Is Nothing Then
                    ICEXContractDS = Nothing
                End If
                ICEXContractDS = New DataSet("ICEXContractmaster")
                ICEXContractTable = ICEXContractDS.Tables.Add("ICEXContract")
                Call ICEXcontractmaster()
            End If
            If chkbinx.Checked Then
                If Not BINXContractDS Is Nothing Then
                    BINXContractDS = Nothing
                End If
                BINXContractDS = New DataSet("BINXContractmaster")
                BINXContractTable = BINXContractDS.Tables.Add("BINXContract")
                Call BINXcontractmaster()
            End If
            If chkCrossCurrency.Checked Then
                'start contractmaster of cross currency
                If Not CrossCurrencyDS Is Nothing Then
                    CrossCurrencyDS = Nothing
                End If
                CrossCurrencyDS = New DataSet("CrossCurrencySettPrice")
                CrossCurrencyTable = CrossCurrencyDS.Tables.Add("CrossCurrencyPrice")
                Call CrossCurrencymaster()

                'end of cross currency contract master
            End If

            If chkBSECommodity.Checked Then
                'start contractmaster of BCX
                If Not BCX_CO_ContractSet Is Nothing Then
                    BCX_CO_ContractSet = Nothing
                End If
                BCX_CO_ContractSet = New DataSet("BCXCOContractTable")
                BCX_CO_ContractTable = BCX_CO_ContractSet.Tables.Add("BCXCOContractTable")
                Call BCX_CO_ContractMaster()
                'End Commodity
            End If
            If chkNSECommodity.Checked Then
                'start contractmaster of NSE commodity
                If Not NSE_CO_ContractSet Is Nothing Then
                    NSE_CO_ContractSet = Nothing
                End If
                NSE_CO_ContractSet = New DataSet("NSECOContractTable")
                NSE_CO_ContractTable = NSE_CO_ContractSet.Tables.Add("NSECOContractTable")
                Call NSE_CO_ContractMaster()
                'End Commodity
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Paints each log line in its own colour: data and color are read at the same index as
    ''' lstLogs, so both must stay in step with the list's items. A selected line gets a
    ''' deep-sky-blue fill. The font and brush are disposed by the Using block after each item, and
    ''' any exception is swallowed so painting never raises.
    ''' </summary>
    Private Sub lstLogs_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles lstLogs.DrawItem
        Try
            e.DrawBackground()
            e.DrawFocusRectangle()
            ' Check for valid index because we normally get a DrawItem
            ' event with no items and Index=-1 
            ' default to: e.state = DrawItemState.Selected
            If Not e.Index = -1 Then
                If e.State And DrawItemState.Selected Then
                    Dim selectedBackColor As System.Drawing.Color = System.Drawing.Color.DeepSkyBlue
                    Dim selectedForeColor As System.Drawing.Color = System.Drawing.Color.White
                    Dim myBackgroundBrush As Brush = New SolidBrush(selectedBackColor)
                    e.Graphics.FillRectangle(myBackgroundBrush, e.Bounds)
                    myBackgroundBrush.Dispose()
                End If
            End If
            ' Colorize the listbox item
            Using itemFont As New Font(FontFamily.GenericMonospace, 10, FontStyle.Regular), itemBrush As New SolidBrush(color(e.Index))
                e.Graphics.DrawString(data(e.Index), itemFont, itemBrush, e.Bounds)
            End Using
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Applies only when the list is in OwnerDrawVariable mode; every line gets the same 22-pixel
    ''' height.
    ''' </summary>
    Private Sub lstLogs_MeasureItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MeasureItemEventArgs) Handles lstLogs.MeasureItem

        '22 seems to work. You may need
        'to expand to account for new lines
        e.ItemHeight = 22

    End Sub

    ''' <summary>
    ''' A right click offers a save dialog that suggests LogFile.txt. Choosing an existing file
    ''' appends to it, so its earlier contents stay; the items are written in list order, one per
    ''' line.
    ''' </summary>
    Private Sub lstLogs_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstLogs.MouseDown
        'sub to save the data in log box to be saved in a text file
        'logs are saved when there is click on right mouse key
        Dim freefilenumber As Integer
        If e.Button = Windows.Forms.MouseButtons.Right Then
            With SaveFileDialog1
                .FileName = "LogFile.txt"
                .Filter = "Text files (*.txt)|*.txt|All files|*.*"
                If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    freefilenumber = FreeFile()
                    FileOpen(freefilenumber, .FileName, OpenMode.Append)
                    Dim i As Long
                    For i = 0 To lstLogs.Items.Count - 1
                        PrintLine(freefilenumber, lstLogs.Items(i))
                    Next
                End If
            End With
            FileClose(freefilenumber)
        End If
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        'To Display Date Time
        'on timer tick the form title is updated . 
        Me.Text = "nest_file_uploader 2.5.10.2, " & SourceUserId & " " & Format(Now, "dd-MM-yyyy hh:mm:ss tt")
    End Sub

    ''' <summary>
    ''' Rebuilds the scrip and ISIN tables empty and sets both flags True without loading anything
    ''' here.
    ''' </summary>
    Private Sub mnuBSEDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuBSEDetails.Click
        ' shd be used to fetch little version of bse details 
        If Not SCRIPmasDS Is Nothing Then
            SCRIPmasDS = Nothing
        End If
        SCRIPmasDS = New DataSet("ScripMaster")
        SCRIPmasTable = SCRIPmasDS.Tables.Add("Scripmas")
        Call CreateScripmastable()


        If Not ISINmasDS Is Nothing Then
            ISINmasDS = Nothing
        End If
        ISINmasDS = New DataSet("ISINMaster")
        ISINmasTable = ISINmasDS.Tables.Add("ISINScrip")
        boolScripmas = True
        boolISINScrip = True
    End Sub

    Private Sub txtUserName_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUserName.LostFocus

    End Sub

    Private Sub txtPwd_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPwd.KeyPress
        Try
            ' Asc 13 is the Enter key; Handled stops the key from reaching the box, and the login
            ' result is not used.
            If Asc(e.KeyChar) = 13 Then
                Dim Var_String As String

                Var_String = AutoLogin()
                e.Handled = True
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    Private Sub btnLogin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLogin.Click
        Dim Var_String As String
        Var_String = AutoLogin()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        txtUserName.Text = ""
        txtPwd.Text = ""
        txtUserName.Focus()
    End Sub

    Private Sub txtUserName_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtUserName.Validating
        ' User names are upper-cased when the box is validated, before a login reads them.
        txtUserName.Text = UCase(txtUserName.Text)
    End Sub

    Private Sub mnuUploadOptionSetting_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuUploadOptionSetting.Click
        Dim myfrmAppVariables As New frmUploadOption
        myfrmAppVariables.ShowDialog(Me)

    End Sub

    Private Sub mnuSLBMPosition_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSLBMPosition.Click
        Dim myfrmAppVariables As New frmSLBMPosition
        myfrmAppVariables.ShowDialog(Me)
    End Sub

    Private Sub mnuNSDL_CDSL_Holding_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNSDL_CDSL_Holding.Click
        Dim myfrmAppVariables As New frmNSDLCDSL
        myfrmAppVariables.ShowDialog(Me)
    End Sub

    Private Sub mnuuploadlimit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuuploadlimit.Click
        Dim myfrmAppVariables2 As New frmUploadOptionGrid
        myfrmAppVariables2.ShowDialog(Me)
    End Sub

    Private Sub chkContractMaster_CheckedChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkContractMaster.CheckedChanged
        btnUpload.Enabled = True
    End Sub

    Private Sub chkScripmas_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkScripmas.CheckedChanged
        btnUpload.Enabled = True
    End Sub

    Private Sub chkmcxScrips_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkmcxScrips.CheckedChanged
        btnUpload.Enabled = True
    End Sub

    Private Sub chkBSEFOSeries_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkBSEFOSeries.CheckedChanged
        btnUpload.Enabled = True
    End Sub

    Private Sub chkMF_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMF.CheckedChanged
        btnUpload.Enabled = True
    End Sub
    Private Sub chkmcxsxScrips_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkmcxsxScrips.CheckedChanged
        btnUpload.Enabled = True
    End Sub

    Private Sub chk_bse_cds_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_bse_cds.CheckedChanged
        btnUpload.Enabled = True
    End Sub

    Private Sub chkACEContract_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkACEContract.CheckedChanged
        btnUpload.Enabled = True
    End Sub

    Private Sub chkncdexContract_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkncdexContract.CheckedChanged
        btnUpload.Enabled = True
    End Sub

    Private Sub chkDGCXContractMaster_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDGCXContractMaster.CheckedChanged
        btnUpload.Enabled = True
    End Sub

    Private Sub chkContractMasterCD_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkContractMasterCD.CheckedChanged
        btnUpload.Enabled = True
    End Sub

    Private Sub chkNSELContractmaster_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkNSELContractmaster.CheckedChanged
        btnUpload.Enabled = True
    End Sub

    Private Sub chkSLBMcontract_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSLBMcontract.CheckedChanged
        btnUpload.Enabled = True
    End Sub
    Private Sub chkMCXSXEQ_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMCXSXEQ.CheckedChanged
        btnUpload.Enabled = True
    End Sub

    Private Sub chkMCXSXFO_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMCXSXFO.CheckedChanged
        btnUpload.Enabled = True
    End Sub

    Private Sub chkNMCE_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkNMCE.CheckedChanged
        btnUpload.Enabled = True
    End Sub

    Private Sub chkICEXContract_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkICEXContract.CheckedChanged
        btnUpload.Enabled = True
    End Sub

    Private Sub chkbinx_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkbinx.CheckedChanged
        btnUpload.Enabled = True
    End Sub
    Private Sub chkCrossCurrency_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkCrossCurrency.CheckedChanged
        btnUpload.Enabled = True
    End Sub
    Private Sub btnyes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnyes.Click
        ' Accepting the disclaimer unlocks Start Server and hides the group; nothing else changes.
        mnuStartServer.Enabled = True
        grpDisclaimer.Visible = False
    End Sub

    ''' <summary>
    ''' Declining the disclaimer ends the process at once, before any connection is made.
    ''' </summary>
    Private Sub btnno_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnno.Click
        End
    End Sub

    ''' <summary>
    ''' Has the same signature as ResponseCount, so it can wrap it for Control.Invoke.
    ''' </summary>
    Public Delegate Sub ResponsecountDelegate(ByVal str_countresponse As String)
    Public Sub ResponseCount(ByVal str_resp_count As String)
        ' Writes through theMDIform rather than Me; the box is hidden at load, so the text is held
        ' but not shown unless the box is made visible.
        theMDIform.txt_om_response.Text = str_resp_count
    End Sub

    Private Sub chkBSECommodity_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkBSECommodity.CheckedChanged
        btnUpload.Enabled = True
    End Sub

    Private Sub chkNSECommodity_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkNSECommodity.CheckedChanged
        btnUpload.Enabled = True
    End Sub

    Private Sub mnumaillog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnumaillog.Click
        WriteLog("Mail send with Log file attached")
        ' The first argument is passed empty and the application folder as the last one.
        doMail("", "nest_file_uploader log", "Pls find attached the Log file", sAppPath)
    End Sub

    Private Sub MenuItem3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuInteroperability.Click
        Dim myfrmAppVariables As New frmPS03Upload
        myfrmAppVariables.ShowDialog(Me)
    End Sub
    ''' <summary>
    ''' Writes every row of dv_bse_MutualFund to a dated test log in the Log folder, each line
    ''' prefixed with the current time. FileShare.Read lets other programs read the log while it is
    ''' open; the writer is closed only after the loop finishes.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim fs As FileStream = Nothing
        Dim sw As StreamWriter = Nothing
        Dim log_file As String = sAppPath + "\Log\nest_file_uploader_test_" & twoDigit(DateAndTime.Day(Now)) & "-" & twoDigit(DateAndTime.Month(Now)) & "-" & Mid(Year(Now), 3) & "_LOG.txt"
        fs = New FileStream(log_file, FileMode.Append, FileAccess.Write, FileShare.Read)
        sw = New StreamWriter(fs)
        Dim strlogger As String
        For i As Integer = 0 To dv_bse_MutualFund.Count - 1
            strlogger = dv_bse_MutualFund(i)("Token") & "," & dv_bse_MutualFund(i)("Symbol") & "," & dv_bse_MutualFund(i)("ISIN") & "," & dv_bse_MutualFund(i)("RedemptionAllowed") & "," & dv_bse_MutualFund(i)("RedemptionTransactionMode")
            sw.WriteLine(DateAndTime.Now & ": " & strlogger)

        Next
        sw.Close()
        MsgBox("Loaded")
    End Sub
End Class
