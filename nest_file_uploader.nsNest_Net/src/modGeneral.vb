' Holds the uploader's process-wide state and a few shared helpers. Public fields hold
' stream-engine and encoder objects, open form instances, many Boolean switches, counters, user
' and broker strings and ArrayLists, and any form or module can read and change them for the life
' of the process. Fixed reference lists of segment codes, state names and access types are kept
' both as string arrays and as slash-joined strings. A daily append-only log is opened by
' SetupLogFile, written one line at a time by WriteLog11 and released by CloseLogFile, so
' SetupLogFile has to run before the other two. DeclareArr fills fixed-size integer tag arrays
' chosen by a file-type name, and for one file type it also fills a parallel array of default
' values.
Imports System.Configuration
Imports System.IO
Imports com.prideren.omne.ose
Imports nest_file_uploader.nsNest_Net.clsNest_NetAppPkg.clsValidation
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports Expander
Imports System.Data.OleDb
Imports System.Drawing

Partial Module modGeneral

    ''' <summary>
    ''' Engine and encoder pair, Public in a Module, so there is exactly one copy per process and
    ''' every caller shares the same objects. They are declared without New, so both stay Nothing
    ''' until some caller assigns them.
    ''' </summary>
    Public oNestNexusEngine As OmneStreamEngine
    Public oNestNexusEnc As OseEnc

    ''' <summary>
    ''' A second engine and encoder pair, held in separate fields so that both pairs can be kept at
    ''' once. Like the first pair they are Nothing until assigned.
    ''' </summary>
    Public oTPlantEngine As OmneStreamEngine
    Public oTPlantEnc As OseEnc
    Public LogBool As Boolean
    ''' <summary>
    ''' Form references declared without New; each is Nothing until a caller stores a form instance
    ''' in it, so code that reads them must allow for Nothing.
    ''' </summary>
    Public thefrmCorpActForm As frmCorpAct
    Public theFileUploadForm As frmFileUpload
    Public thefrmNSDLCDSL As frmNSDLCDSL
    Public theMDIform As MDIForm
    Public thefrmchecker As frmchecker
    Public thefrmmaker As frmmaker
    Public thePS03Upload As frmPS03Upload
    Public boolClnt As Boolean

    ''' <summary>
    ''' Shared switch flags: each starts False and keeps its last value until reassigned. A flag set
    ''' during one operation is therefore still set for the next one unless a caller clears it.
    ''' </summary>
    Public boolStartServer As Boolean
    Public boolContract As Boolean
    Public boolContractMCXFO As Boolean
    Public boolBFOContract As Boolean
    Public boolBCXCOContract As Boolean
    Public boolNSECOContract As Boolean
    Public boolncdexContract As Boolean
    Public boolmcxContract As Boolean
    Public boolmcxsxContract As Boolean
    Public boolNSELContract As Boolean
    Public boolICEXContract As Boolean
    Public boolBINXContract As Boolean
    Public boolContractCD As Boolean
    Public boolCrossCurrencyt As Boolean
    Public boolContractBSECD As Boolean
    Public boolContractDGCX As Boolean
    Public boolSecurity As Boolean
    Public boolMCXSX_EQScrip As Boolean
    Public boolMF As Boolean
    Public boolMF_bse As Boolean
    Public boolACEContract As Boolean
    Public boolSLBMContract As Boolean
    Public boolNMCEContract As Boolean
    Public boolEquity As Boolean
    Public boolScripmas As Boolean
    Public boolISINScrip As Boolean

    Public boolUploaderRoles As Boolean
    Public boolUniqueUpload As Boolean

    Public boolUniqueUploadResponse As Boolean

    ''' <summary>
    ''' A String field with no initialiser starts as Nothing rather than "". The same holds for
    ''' every other String field here without one, so calling a member such as Length on it before
    ''' assignment throws.
    ''' </summary>
    Public UploaderRolescount As String

    Public sErrMsg As String

    Public strLoginStatus As String
    ''' <summary>
    ''' Explicitly starts as Nothing, so readers must check for Nothing before touching its tables.
    ''' </summary>
    Public SettingsDataSet As DataSet = Nothing
    ''' <summary>
    ''' These ArrayLists are created with New when the module loads, so they start empty and never
    ''' Nothing. Being untyped, they accept any object, and entries must be cast when read back.
    ''' </summary>
    Public data As New ArrayList
    Public color As New ArrayList
    Public ArrOMResponseCount As New ArrayList
    Public ArrClntList As New ArrayList
    Public boolAuto As Boolean
    Public boolSkipAttribute As Boolean
    Public boolclearhold As Boolean
    Public boolInteroperability As Boolean
    Public ErrorFilePath As String
    Public SourceUserId As String
    Public UserIdBroker As String
    Public UserFirmID As String
    Public BrokerCode As String
    Public UploaderRoles As String
    Public UploaderRoles1 As String
    Public ChkAcctId As String
    ''' <summary>
    ''' Long counter starting at 0. It is shared by all callers, so it accumulates across operations
    ''' until someone resets it.
    ''' </summary>
    Public lValidateErrorCount As Long
    Public boolDPID_ClientID As Boolean = False
    Public ArrCategory As New ArrayList
    Public ArrFUUser As New ArrayList
    Public ArrUniqueFileList As New ArrayList
    Public ArrNameConvention As New ArrayList
    ''' <summary>
    ''' Declared As Boolean despite its prefix, so it holds True or False, not text.
    ''' </summary>
    Public strAutoLoad As Boolean
    ''' <summary>
    ''' These are String fields that start as "", unlike the uninitialised Strings above that start
    ''' as Nothing. The VB = operator treats Nothing and "" as equal, so a comparison with "" gives
    ''' the same answer for both.
    ''' </summary>
    Public boolmaker_checker As String = ""
    Public boolmaker As String = ""
    Public boolchecker_form As Boolean = False
    Public boolcontract_size As Boolean = False
    Public ltotloopcount As Long
    Public lloopcount As Long
    Public iinvestorFlow As Integer
    Public strRemarks As String
    Public Str_UserType As String
    Public iPrevRow As Integer
    Public boolCategoryName As Boolean
    Public booluserid_clientid As Boolean
    Public str_userid_clientid As String
    Public str_filename_remarks As String

    Public boolAllUsers As Boolean
    Public boolAllUsersDetail As Boolean

    Public HostName As String
    ''' <summary>
    ''' Response and count totals as Long, starting at 0 and shared across the process, so they keep
    ''' growing until a caller zeroes them.
    ''' </summary>
    Public resp_count As Long
    Public om_count_hold As Long
    Public resp_count_hold As Long
    Public resp_count_delete As Long
    Public om_count As Long
    Public delete_lien_count As Long
    Public delete_lien_failure_count As Long

    Public boolDone As Boolean
    Public boolDone_hold As Boolean
    ''' <summary>
    ''' Integer counters. Under VB's default checked arithmetic, going past 2,147,483,647 raises
    ''' OverflowException instead of wrapping.
    ''' </summary>
    Public lstUpdationFailure_hold As Integer
    Public lstUpdationSucess_hold As Integer
    Public iposition_count As Integer


    Public ArrValidationFine As New ArrayList
    ''' <summary>
    ''' 26 segment codes. strSegmentList below carries the same 26 codes in the same order as one
    ''' slash-joined string, so adding or removing a segment means editing both.
    ''' </summary>
    Public SegmentList As String() = {"NSE", "BSE", "NSEFO", "NCDEX", "MCX", "BFO", "N-SPOT", "IPO", "CDS", "DGCX", "MFSS", "MCXSX", "USE", "NSEL", "SLBM", "ICEX", "MCXSX-CM", "MCXSX-FO", "ACE", "BCD", "BSE-IPO", "BSEMF", "NMCE", "BSE-COM", "NSE-COM", "BINX"}
    ''' <summary>
    ''' Seven segment-group codes, mirrored in the same order by strSegment_List.
    ''' </summary>
    Public Segment_List As String() = {"FO", "COM", "CASH", "MF", "CUR", "SPOT", "SLBM"}
    Public UserAccessTypeList As String() = {"TWS", "WEB", "WEBS", "WEBE", "MOB", "COMAPI", "AMB", "XMLAPI", "JAPI", "COMAPIA"}

    ''' <summary>
    ''' No initialiser, so ProductList is Nothing, not an empty array, until assigned; check it
    ''' before looping over it.
    ''' </summary>
    Public ProductList As String()
    Public strProductList As String

    ''' <summary>
    ''' 33 state names, matched as written; every entry is in alphabetical order except the last,
    ''' HIMACHAL PRADESH. strState below holds the same names in the same order.
    ''' </summary>
    Public StateList As String() = {"ANDAMAN & NICOBAR", "ANDHRA PRADESH", "ARUNACHAL PRADESH", "ASSAM", "BIHAR", "CHANDIGARH", "CHATTISGARH", "DELHI", "GOA", "GUJARAT", "HARIYANA", "JAMMU & KASMIR", "JHARKHAND", "KARNATAKA", "KERALA", "MADHYA PRADESH", "MAHARASHTRA", "MANIPUR", "MEGHALAYA", "MIZORAM", "NAGALAND", "NEW DELHI", "ORISSA", "PONDICHERY", "PUNJAB", "RAJASTHAN", "SIKKIM", "TAMIL NADU", "TRIPURA", "UTTAR PRADESH", "UTTARANCHAL", "WEST BENGAL", "HIMACHAL PRADESH"}

    ''' <summary>
    ''' Built once by string concatenation when the module initialises. Splitting it on "/" gives
    ''' back the 26 SegmentList entries in order, because none of the codes contains a slash.
    ''' </summary>
    Public strSegmentList As String = "NSE" & "/" & "BSE" & "/" & "NSEFO" & "/" & "NCDEX" & "/" & "MCX" & "/" & "BFO" & "/" & "N-SPOT" & "/" & "IPO" & "/" & "CDS" & "/" & "DGCX" & "/" & "MFSS" & "/" & "MCXSX" & "/" & "USE" & "/" & "NSEL" & "/" & "SLBM" & "/" & "ICEX" & "/" & "MCXSX-CM" & "/" & "MCXSX-FO" & "/" & "ACE" & "/" & "BCD" & "/" & "BSE-IPO" & "/" & "BSEMF" & "/" & "NMCE" & "/" & "BSE-COM" & "/" & "NSE-COM" & "/" & "BINX"
    Public strSegment_List As String = "FO" & "/" & "COM" & "/" & "CASH" & "/" & "MF" & "/" & "CUR" & "/" & "SPOT" & "/" & "SLBM"
    Public strUserAccessType As String = "TWS" & "/" & "WEB" & "/" & "WEBS" & "/" & "WEBE" & "/" & "MOB" & "/" & "COMAPI" & "/" & "AMB,XMLAPI" & "/" & "JAPI" & "/" & "COMAPIA"

    ''' <summary>
    ''' Splitting on "/" yields the 33 StateList names. The "&amp;" inside names such as "ANDAMAN
    ''' &amp; NICOBAR" is part of the text, not a separator.
    ''' </summary>
    Public strState As String = "ANDAMAN & NICOBAR" & "/" & "ANDHRA PRADESH" & "/" & "ARUNACHAL PRADESH" & "/" & "ASSAM" & "/" & "BIHAR" & "/" & "CHANDIGARH" & "/" & "CHATTISGARH" & "/" & "DELHI" & "/" & "GOA" & "/" & "GUJARAT" & "/" & "HARIYANA" & "/" & "JAMMU & KASMIR" & "/" & "JHARKHAND" & "/" & "KARNATAKA" & "/" & "KERALA" & "/" & "MADHYA PRADESH" & "/" & "MAHARASHTRA" & "/" & "MANIPUR" & "/" & "MEGHALAYA" & "/" & "MIZORAM" & "/" & "NAGALAND" & "/" & "NEW DELHI" & "/" & "ORISSA" & "/" & "PONDICHERY" & "/" & "PUNJAB" & "/" & "RAJASTHAN" & "/" & "SIKKIM" & "/" & "TAMIL NADU" & "/" & "TRIPURA" & "/" & "UTTAR PRADESH" & "/" & "UTTARANCHAL" & "/" & "WEST BENGAL" & "/" & "HIMACHAL PRADESH"
    Public strAttributes As New ArrayList
    ''' <summary>
    ''' Typed lists accept only strings, unlike the untyped ArrayLists beside them, so reads need no
    ''' cast.
    ''' </summary>
    Public strNestAttributesAction As New List(Of String)
    Public strActiveClient As New List(Of String)
    Public strNestAttributes As New ArrayList

    Public ClientSegmentList As New ArrayList
    Public DistributionList As New ArrayList
    Public UploaderOptionList As New ArrayList

    ''' <summary>
    ''' Opens or creates today's log file and keeps its streams in fsLog and swLog for WriteLog11
    ''' and CloseLogFile. The folder comes from the FILE_PATH app setting with "\" appended; when
    ''' that setting is empty, sAppPath keeps the value it already had.
    ''' </summary>
    Public Sub SetupLogFile()
        Try
            Dim sBasePath As String = AppDomain.CurrentDomain.BaseDirectory & "Files\"
            ' AppSettings returns Nothing for a missing key, and Nothing = "" is True in VB, so a
            ' missing key and an empty value both take this branch.
            If ConfigurationSettings.AppSettings("FILE_PATH") = "" Then
                sAppPath = sAppPath
            Else
                sAppPath = ConfigurationSettings.AppSettings("FILE_PATH") & "\"
            End If

            ' Directory.CreateDirectory also builds missing parent folders and does nothing if the
            ' folder already exists. The Exists test only avoids making that call.
            If Directory.Exists(sAppPath & "Log") Then
            Else
                Directory.CreateDirectory(sAppPath & "Log")
            End If
            ' One file per calendar day: day and month go through twoDigit, and Mid(Year(Now), 3)
            ' keeps the characters from the third onward, so a four-digit year becomes its last
            ' two digits. Every run on the same day writes into the same file.
            Dim sFilePath As String = sAppPath & "\Log\nest_file_uploader_" & twoDigit(DateAndTime.Day(Now)) & "-" & twoDigit(Month(Now)) & "-" & Mid(Year(Now), 3) & "_LOG.txt"

            ' FileMode.Append creates the file if it is absent and starts writing at its end, so
            ' earlier lines from the same day are kept; Append is only allowed with
            ' FileAccess.Write. FileShare.Read lets other processes read the log while it is open.
            ' A second process trying to open the same day's file for writing is refused with an
            ' IOException, which surfaces through the Catch below.
            fsLog = New FileStream(sFilePath, FileMode.Append, FileAccess.Write, FileShare.Read)
            ' The writer wraps fsLog, so text written to swLog is buffered there until it is
            ' flushed into the file stream.
            swLog = New StreamWriter(fsLog)
        Catch oEx As Exception
            ' Only the message survives, prefixed with the method name. The caught exception is
            ' not attached as InnerException, so its stack trace is lost to the caller.
            Throw New Exception("[SetupLogFile]: " & oEx.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Private, so only this module touches the log streams. Both are Nothing until SetupLogFile
    ''' runs, and WriteLog11 and CloseLogFile depend on them.
    ''' </summary>
    Private fsLog As FileStream = Nothing
    Private swLog As StreamWriter = Nothing


    ''' <summary>
    ''' Releases the log opened by SetupLogFile. There is no Try here, so calling it before
    ''' SetupLogFile has set the streams throws NullReferenceException.
    ''' </summary>
    Public Function CloseLogFile()
        ' The writer is closed first so its buffered text is flushed into the file stream while
        ' that stream is still open. Closing the stream first would discard anything not yet
        ' flushed.
        swLog.Close()
        fsLog.Close()
    End Function

    ''' <summary>
    ''' Appends one line stamped with Now, which is formatted in the current culture's default
    ''' date-time format. Each call needs the streams from SetupLogFile to be open.
    ''' </summary>
    Public Sub WriteLog11(ByVal sMsg As String, Optional ByVal srOpt As String = "")

        Try
            ' The empty Catch below swallows every failure, including swLog being Nothing or
            ' already closed. In those cases the line is silently dropped and logging never
            ' interrupts the caller.
            swLog.WriteLine(Now & ": " & sMsg)
            ' Flushing both the writer and the file stream after every line pushes the text to the
            ' operating system at once. Readers sharing the file then see each line as it is
            ' written, and a crash loses at most the line being written.
            swLog.Flush()
            fsLog.Flush()
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' New Integer(74) {} sets the upper bound, not the length, so this array has 75 slots indexed
    ''' 0 to 74. Every slot starts at 0 until DeclareArr fills it.
    ''' </summary>
    Public ArrMNMClientInformation As Integer() = New Integer(74) {}
    ''' <summary>
    ''' Upper bound 39 gives 40 slots, indexed 0 to 39, all starting at 0.
    ''' </summary>
    Public ArrMNMDealerInformation As Integer() = New Integer(39) {}
    ''' <summary>
    ''' 106 slots indexed 0 to 105. ArrMNMCategoryDetailsValues on the next line has the same bound,
    ''' so tag i and value i form a pair.
    ''' </summary>
    Public ArrMNMCategoryDetails As Integer() = New Integer(105) {}
    ''' <summary>
    ''' String array entries start as Nothing until DeclareArr's CategoryDetails branch assigns
    ''' them.
    ''' </summary>
    Public ArrMNMCategoryDetailsValues As String() = New String(105) {}
    Public dict As New Dictionary(Of String, String)

    ''' <summary>
    ''' Writes fixed tag numbers into the shared arrays selected by strFileType. Because the arrays
    ''' are module-level, the results are visible to every caller and remain until the next call
    ''' overwrites them. A name that matches no Case leaves every array untouched, and the function
    ''' returns no value.
    ''' </summary>
    Public Function DeclareArr(ByVal strFileType As String)
        Select Case strFileType
            ' Fills all 75 slots of ArrMNMClientInformation. Values are not unique (indexes 34 and
            ' 35 both get 20008), so code reading the array must not treat a tag as identifying a
            ' single slot.
            Case "ClientInformation"
                ArrMNMClientInformation(0) = 54001
                ArrMNMClientInformation(1) = 54002
                ArrMNMClientInformation(2) = 64053
                ArrMNMClientInformation(3) = 30004
                ArrMNMClientInformation(4) = 63211
                ArrMNMClientInformation(5) = 50110
                ArrMNMClientInformation(6) = 10046
                ArrMNMClientInformation(7) = 64950
                ArrMNMClientInformation(8) = 64952
                ArrMNMClientInformation(9) = 50111
                ArrMNMClientInformation(10) = 64052
                ArrMNMClientInformation(11) = 64966
                ArrMNMClientInformation(12) = 64973
                ArrMNMClientInformation(13) = 64974
                ArrMNMClientInformation(14) = 54376
                ArrMNMClientInformation(15) = 64916
                ArrMNMClientInformation(16) = 12007
                ArrMNMClientInformation(17) = 64953
                ArrMNMClientInformation(18) = 64955
                ArrMNMClientInformation(19) = 64911
                ArrMNMClientInformation(20) = 64954
                ArrMNMClientInformation(21) = 54003
                ArrMNMClientInformation(22) = 13034
                ArrMNMClientInformation(23) = 31003
                ArrMNMClientInformation(24) = 12014
                ArrMNMClientInformation(25) = 64968
                ArrMNMClientInformation(26) = 64967
                ArrMNMClientInformation(27) = 64958
                ArrMNMClientInformation(28) = 64956
                ArrMNMClientInformation(29) = 64959
                ArrMNMClientInformation(30) = 64963
                ArrMNMClientInformation(31) = 64961
                ArrMNMClientInformation(32) = 64964
                ArrMNMClientInformation(33) = 64056
                ArrMNMClientInformation(34) = 20008
                ArrMNMClientInformation(35) = 20008
                ArrMNMClientInformation(36) = 64915
                ArrMNMClientInformation(37) = 64935
                ArrMNMClientInformation(38) = 64009
                ArrMNMClientInformation(39) = 64807
                ArrMNMClientInformation(40) = 42001
                ArrMNMClientInformation(41) = 42002
                ArrMNMClientInformation(42) = 42003
                ArrMNMClientInformation(43) = 64981
                ArrMNMClientInformation(44) = 64979
                ArrMNMClientInformation(45) = 64982
                ArrMNMClientInformation(46) = 64992
                ArrMNMClientInformation(47) = 64990
                ArrMNMClientInformation(48) = 64993
                ArrMNMClientInformation(49) = 64997
                ArrMNMClientInformation(50) = 64995
                ArrMNMClientInformation(51) = 64998
                ArrMNMClientInformation(52) = 64836
                ArrMNMClientInformation(53) = 64033
                ArrMNMClientInformation(54) = 64035
                ArrMNMClientInformation(55) = 64326
                ArrMNMClientInformation(56) = 64636
                ArrMNMClientInformation(57) = 64969
                ArrMNMClientInformation(58) = 64957
                ArrMNMClientInformation(59) = 64962
                ArrMNMClientInformation(60) = 64980
                ArrMNMClientInformation(61) = 64991
                ArrMNMClientInformation(62) = 64996
                ArrMNMClientInformation(63) = 64913
                ArrMNMClientInformation(64) = 49023
                ArrMNMClientInformation(65) = 63283
                ArrMNMClientInformation(66) = 63284
                ArrMNMClientInformation(67) = 63285
                ArrMNMClientInformation(68) = 63286
                ArrMNMClientInformation(69) = 63287
                ArrMNMClientInformation(70) = 63288
                ArrMNMClientInformation(71) = 61622
                ArrMNMClientInformation(72) = 61648
                ArrMNMClientInformation(73) = 61108
                ArrMNMClientInformation(74) = 64833
            ' Fills ArrMNMDealerInformation at indexes 0 to 19 and 22 to 39. Indexes 20 and 21 are
            ' not assigned in this branch, so they keep whatever they held before, which is 0 if
            ' nothing ever set them. Some values repeat, for example 61350 at 34 and 35.
            Case "DealerInformation"
                ArrMNMDealerInformation(0) = 31003
                ArrMNMDealerInformation(1) = 30001
                ArrMNMDealerInformation(2) = 64053
                ArrMNMDealerInformation(3) = 30004
                ArrMNMDealerInformation(4) = 63211
                ArrMNMDealerInformation(5) = 50110
                ArrMNMDealerInformation(6) = 64710
                ArrMNMDealerInformation(7) = 64060
                ArrMNMDealerInformation(8) = 54036
                ArrMNMDealerInformation(9) = 63217
                ArrMNMDealerInformation(10) = 63236
                ArrMNMDealerInformation(11) = 63215
                ArrMNMDealerInformation(12) = 10046
                ArrMNMDealerInformation(13) = 63248
                ArrMNMDealerInformation(14) = 63227
                ArrMNMDealerInformation(15) = 63212
                ArrMNMDealerInformation(16) = 64056
                ArrMNMDealerInformation(17) = 64030
                ArrMNMDealerInformation(18) = 63225
                ArrMNMDealerInformation(19) = 63213
                ArrMNMDealerInformation(22) = 64765
                ArrMNMDealerInformation(23) = 43438
                ArrMNMDealerInformation(24) = 43439
                ArrMNMDealerInformation(25) = 63216
                ArrMNMDealerInformation(26) = 64903
                ArrMNMDealerInformation(27) = 64916
                ArrMNMDealerInformation(28) = 43447
                ArrMNMDealerInformation(29) = 63240
                ArrMNMDealerInformation(30) = 63241
                ArrMNMDealerInformation(31) = 13034
                ArrMNMDealerInformation(32) = 64035
                ArrMNMDealerInformation(33) = 54376
                ArrMNMDealerInformation(34) = 61350
                ArrMNMDealerInformation(35) = 61350
                ArrMNMDealerInformation(36) = 61351
                ArrMNMDealerInformation(37) = 61351
                ArrMNMDealerInformation(38) = 61604
                ArrMNMDealerInformation(39) = 61649
            ' Shares ArrMNMClientInformation with the ClientInformation branch but writes only
            ' indexes 0 to 11, so indexes 12 to 74 keep their earlier contents. For example,
            ' calling DeclareArr("ClientInformation") and then
            ' DeclareArr("QUALATIA_ClientInformation") leaves index 12 at 64973; with no earlier
            ' call, those slots are 0.
            Case "QUALATIA_ClientInformation"
                ArrMNMClientInformation(0) = 54001
                ArrMNMClientInformation(1) = 54002
                ArrMNMClientInformation(2) = 54002
                ArrMNMClientInformation(3) = 64080
                ArrMNMClientInformation(4) = 54002
                ArrMNMClientInformation(5) = 64840
                ArrMNMClientInformation(6) = 64841
                ArrMNMClientInformation(7) = 64842
                ArrMNMClientInformation(8) = 64700
                ArrMNMClientInformation(10) = 64701
                ArrMNMClientInformation(9) = 64703
                ArrMNMClientInformation(10) = 64701
                ArrMNMClientInformation(11) = 64052

            ' The only branch that fills both the tag array and the values array, covering all 106
            ' indexes in each. The two must stay index-aligned, so inserting a tag means inserting
            ' its value at the same index.
            Case "CategoryDetails"

                ArrMNMCategoryDetails(0) = 13034
                ArrMNMCategoryDetails(1) = 10025
                ArrMNMCategoryDetails(2) = 64038
                ArrMNMCategoryDetails(3) = 64047
                ArrMNMCategoryDetails(4) = 64048
                ArrMNMCategoryDetails(5) = 64049
                ArrMNMCategoryDetails(6) = 64329
                ArrMNMCategoryDetails(7) = 64161
                ArrMNMCategoryDetails(8) = 64162
                ArrMNMCategoryDetails(9) = 64163
                ArrMNMCategoryDetails(10) = 64264
                ArrMNMCategoryDetails(11) = 64325
                ArrMNMCategoryDetails(12) = 64308
                ArrMNMCategoryDetails(13) = 64310
                ArrMNMCategoryDetails(14) = 64309
                ArrMNMCategoryDetails(15) = 64311
                ArrMNMCategoryDetails(16) = 64445
                ArrMNMCategoryDetails(17) = 64446
                ArrMNMCategoryDetails(18) = 64032
                ArrMNMCategoryDetails(19) = 64034
                ArrMNMCategoryDetails(20) = 64175
                ArrMNMCategoryDetails(21) = 64176
                ArrMNMCategoryDetails(22) = 64181
                ArrMNMCategoryDetails(23) = 64367
                ArrMNMCategoryDetails(24) = 64369
                ArrMNMCategoryDetails(25) = 64368
                ArrMNMCategoryDetails(26) = 64370
                ArrMNMCategoryDetails(27) = 64173
                ArrMNMCategoryDetails(28) = 64298
                ArrMNMCategoryDetails(29) = 64316
                ArrMNMCategoryDetails(30) = 10105
                ArrMNMCategoryDetails(31) = 64257
                ArrMNMCategoryDetails(32) = 64330
                ArrMNMCategoryDetails(33) = 64335
                ArrMNMCategoryDetails(34) = 10430
                ArrMNMCategoryDetails(35) = 64260
                ArrMNMCategoryDetails(36) = 64258
                ArrMNMCategoryDetails(37) = 64259
                ArrMNMCategoryDetails(38) = 64291
                ArrMNMCategoryDetails(39) = 64327
                ArrMNMCategoryDetails(40) = 64350
                ArrMNMCategoryDetails(41) = 64361
                ArrMNMCategoryDetails(42) = 64362
                ArrMNMCategoryDetails(43) = 64363
                ArrMNMCategoryDetails(44) = 64364
                ArrMNMCategoryDetails(45) = 64365
                ArrMNMCategoryDetails(46) = 64366
                ArrMNMCategoryDetails(47) = 64404
                ArrMNMCategoryDetails(48) = 64338
                ArrMNMCategoryDetails(49) = 64336
                ArrMNMCategoryDetails(50) = 64337
                ' Index 51 is paired with value "0" at index 51 of the values array; the pairing
                ' is purely by position, whatever the numbers hold.
                ArrMNMCategoryDetails(51) = 56
                ArrMNMCategoryDetails(52) = 64371
                ArrMNMCategoryDetails(53) = 64405
                ArrMNMCategoryDetails(54) = 64407
                ArrMNMCategoryDetails(55) = 64406
                ArrMNMCategoryDetails(56) = 64408
                ArrMNMCategoryDetails(57) = 64410
                ArrMNMCategoryDetails(58) = 64409
                ArrMNMCategoryDetails(59) = 64411
                ArrMNMCategoryDetails(60) = 64413
                ArrMNMCategoryDetails(61) = 64412
                ArrMNMCategoryDetails(62) = 64431
                ArrMNMCategoryDetails(63) = 64432
                ArrMNMCategoryDetails(64) = 64433
                ArrMNMCategoryDetails(65) = 64434
                ArrMNMCategoryDetails(66) = 41011
                ArrMNMCategoryDetails(67) = 41012
                ArrMNMCategoryDetails(68) = 41013
                ArrMNMCategoryDetails(69) = 41014
                ArrMNMCategoryDetails(70) = 41015
                ArrMNMCategoryDetails(71) = 41016
                ArrMNMCategoryDetails(72) = 41017
                ArrMNMCategoryDetails(73) = 41018
                ArrMNMCategoryDetails(74) = 64459
                ArrMNMCategoryDetails(75) = 41022
                ArrMNMCategoryDetails(76) = 41023
                ArrMNMCategoryDetails(77) = 41042
                ArrMNMCategoryDetails(78) = 41043
                ArrMNMCategoryDetails(79) = 41044
                ArrMNMCategoryDetails(80) = 41045
                ArrMNMCategoryDetails(81) = 41137
                ArrMNMCategoryDetails(82) = 41138
                ArrMNMCategoryDetails(83) = 41048
                ArrMNMCategoryDetails(84) = 41049
                ArrMNMCategoryDetails(85) = 41050
                ArrMNMCategoryDetails(86) = 41024
                ArrMNMCategoryDetails(87) = 41134
                ArrMNMCategoryDetails(88) = 41135
                ArrMNMCategoryDetails(89) = 41136
                ArrMNMCategoryDetails(90) = 41051
                ArrMNMCategoryDetails(91) = 41052
                ArrMNMCategoryDetails(92) = 41388
                ArrMNMCategoryDetails(93) = 41389
                ArrMNMCategoryDetails(94) = 41390
                ArrMNMCategoryDetails(95) = 41391
                ArrMNMCategoryDetails(96) = 41392
                ArrMNMCategoryDetails(97) = 41393
                ArrMNMCategoryDetails(98) = 41394
                ArrMNMCategoryDetails(99) = 41395
                ArrMNMCategoryDetails(100) = 41396
                ArrMNMCategoryDetails(101) = 41104
                ArrMNMCategoryDetails(102) = 41122
                ArrMNMCategoryDetails(103) = 41105
                ArrMNMCategoryDetails(104) = 41123
                ArrMNMCategoryDetails(105) = 41297

                ' Values are kept as strings and matched to tags by index. For example, index 33
                ' pairs tag 64335 with "100", and index 12 pairs tag 64308 with "1".
                ArrMNMCategoryDetailsValues(0) = ""
                ArrMNMCategoryDetailsValues(1) = ""
                ArrMNMCategoryDetailsValues(2) = "0"
                ArrMNMCategoryDetailsValues(3) = "0"
                ArrMNMCategoryDetailsValues(4) = "0"
                ArrMNMCategoryDetailsValues(5) = "0"
                ArrMNMCategoryDetailsValues(6) = "0"
                ArrMNMCategoryDetailsValues(7) = "0"
                ArrMNMCategoryDetailsValues(8) = "0"
                ArrMNMCategoryDetailsValues(9) = "0"
                ArrMNMCategoryDetailsValues(10) = "0"
                ArrMNMCategoryDetailsValues(11) = "0"
                ArrMNMCategoryDetailsValues(12) = "1"
                ArrMNMCategoryDetailsValues(13) = "1"
                ArrMNMCategoryDetailsValues(14) = "1"
                ArrMNMCategoryDetailsValues(15) = "1"
                ArrMNMCategoryDetailsValues(16) = "1"
                ArrMNMCategoryDetailsValues(17) = "1"
                ArrMNMCategoryDetailsValues(18) = "1"
                ArrMNMCategoryDetailsValues(19) = "1"
                ArrMNMCategoryDetailsValues(20) = "1"
                ArrMNMCategoryDetailsValues(21) = "1"
                ArrMNMCategoryDetailsValues(22) = "1"
                ArrMNMCategoryDetailsValues(23) = "1"
                ArrMNMCategoryDetailsValues(24) = "1"
                ArrMNMCategoryDetailsValues(25) = "1"
                ArrMNMCategoryDetailsValues(26) = "1"
                ArrMNMCategoryDetailsValues(27) = "1"
                ArrMNMCategoryDetailsValues(28) = "0"
                ArrMNMCategoryDetailsValues(29) = "1"
                ArrMNMCategoryDetailsValues(30) = "0"
                ArrMNMCategoryDetailsValues(31) = "0"
                ArrMNMCategoryDetailsValues(32) = "0"
                ArrMNMCategoryDetailsValues(33) = "100"
                ArrMNMCategoryDetailsValues(34) = "0"
                ArrMNMCategoryDetailsValues(35) = "0"
                ArrMNMCategoryDetailsValues(36) = "0"
                ArrMNMCategoryDetailsValues(37) = "0"
                ArrMNMCategoryDetailsValues(38) = "0"
                ArrMNMCategoryDetailsValues(39) = "0"
                ArrMNMCategoryDetailsValues(40) = "1"
                ArrMNMCategoryDetailsValues(41) = "0"
                ArrMNMCategoryDetailsValues(42) = "0"
                ArrMNMCategoryDetailsValues(43) = "0"
                ArrMNMCategoryDetailsValues(44) = "0"
                ArrMNMCategoryDetailsValues(45) = "0"
                ArrMNMCategoryDetailsValues(46) = "0"
                ArrMNMCategoryDetailsValues(47) = "1"
                ArrMNMCategoryDetailsValues(48) = "0"
                ArrMNMCategoryDetailsValues(49) = "0"
                ArrMNMCategoryDetailsValues(50) = "0"
                ArrMNMCategoryDetailsValues(51) = "0"
                ArrMNMCategoryDetailsValues(52) = "1"
                ArrMNMCategoryDetailsValues(53) = "0"
                ArrMNMCategoryDetailsValues(54) = "0"
                ArrMNMCategoryDetailsValues(55) = "0"
                ArrMNMCategoryDetailsValues(56) = "0"
                ArrMNMCategoryDetailsValues(57) = "0"
                ArrMNMCategoryDetailsValues(58) = "0"
                ArrMNMCategoryDetailsValues(59) = "0"
                ArrMNMCategoryDetailsValues(60) = "0"
                ArrMNMCategoryDetailsValues(61) = "0"
                ArrMNMCategoryDetailsValues(62) = "1"
                ArrMNMCategoryDetailsValues(63) = "1"
                ArrMNMCategoryDetailsValues(64) = "1"
                ArrMNMCategoryDetailsValues(65) = "1"
                ArrMNMCategoryDetailsValues(66) = "1"
                ArrMNMCategoryDetailsValues(67) = "1"
                ArrMNMCategoryDetailsValues(68) = "1"
                ArrMNMCategoryDetailsValues(69) = "1"
                ArrMNMCategoryDetailsValues(70) = "0"
                ArrMNMCategoryDetailsValues(71) = "0"
                ArrMNMCategoryDetailsValues(72) = "1"
                ArrMNMCategoryDetailsValues(73) = "1"
                ArrMNMCategoryDetailsValues(74) = "1"
                ArrMNMCategoryDetailsValues(75) = "1"
                ArrMNMCategoryDetailsValues(76) = "1"
                ArrMNMCategoryDetailsValues(77) = "1"
                ArrMNMCategoryDetailsValues(78) = "1"
                ArrMNMCategoryDetailsValues(79) = "1"
                ArrMNMCategoryDetailsValues(80) = "1"
                ArrMNMCategoryDetailsValues(81) = "1"
                ArrMNMCategoryDetailsValues(82) = "1"
                ArrMNMCategoryDetailsValues(83) = "0"
                ArrMNMCategoryDetailsValues(84) = "0"
                ArrMNMCategoryDetailsValues(85) = "0"
                ArrMNMCategoryDetailsValues(86) = "0"
                ArrMNMCategoryDetailsValues(87) = "0"
                ArrMNMCategoryDetailsValues(88) = "0"
                ArrMNMCategoryDetailsValues(89) = "0"
                ArrMNMCategoryDetailsValues(90) = "0"
                ArrMNMCategoryDetailsValues(91) = "0"
                ArrMNMCategoryDetailsValues(92) = "0"
                ArrMNMCategoryDetailsValues(93) = "0"
                ArrMNMCategoryDetailsValues(94) = "0"
                ArrMNMCategoryDetailsValues(95) = "0"
                ArrMNMCategoryDetailsValues(96) = "0"
                ArrMNMCategoryDetailsValues(97) = "0"
                ArrMNMCategoryDetailsValues(98) = "0"
                ArrMNMCategoryDetailsValues(99) = "0"
                ArrMNMCategoryDetailsValues(100) = "0"
                ArrMNMCategoryDetailsValues(101) = "0"
                ArrMNMCategoryDetailsValues(102) = "0"
                ArrMNMCategoryDetailsValues(103) = "0"
                ArrMNMCategoryDetailsValues(104) = "0"
                ' The last pair, index 105, links tag 41297 with "0". Writing to index 106 or
                ' beyond would throw IndexOutOfRangeException unless both array bounds at their
                ' declarations are raised together.
                ArrMNMCategoryDetailsValues(105) = "0"

        End Select

    End Function

End Module
