' Defines the shared values the uploader works with: configuration key names, request identifier
' strings, message-type texts, time offsets in seconds, and a long table of integer field
' identifiers with the MNM_ prefix. It also holds a few mutable module fields (CURR_DB_VER,
' iErrorRow, iDataRow, StrData, S_ENC_DEC_KEY), which are one process-wide copy, so whatever
' assigns them has to run before anything that reads them. A Win32 PostMessage declaration with
' WM_QUIT lets code post a quit message to a window's thread. Many MNM_ names share a number, so
' an identifier alone does not always say which field is meant.
Imports nest_file_uploader.nsNest_Net
Namespace Global.nest_file_uploader
''' <summary>
''' Being a Module, every member is implicitly Shared, is reachable without the modConst prefix
''' anywhere in the namespace, and cannot be instantiated. Const values are copied into referencing
''' code at compile time, so another assembly that uses one must be rebuilt before it sees a change.
''' </summary>
Module modConst
    ''' <summary>
    ''' APP_NAME and APP_PACKAGE hold different text, so code that needs the package identifier must
    ''' read APP_PACKAGE rather than APP_NAME.
    ''' </summary>
    Public Const APP_NAME As String = "File_Validation"    ''Application Name''
    Public Const APP_PACKAGE As String = "nest_file_uploader"
    Public Const APP_VER As String = "2.5.10.2"            ''Current Version''

    ''' <summary>
    ''' Has no initializer, so it is Nothing until assigned. Calling a String method on it before
    ''' then throws NullReferenceException, while VB's = operator treats Nothing as equal to "".
    ''' </summary>
    Public CURR_DB_VER As String

    ''' <summary>
    ''' Each value is the constant's own name, so the constant only guards callers against
    ''' misspelling the literal; DD and DD2 differ only by the trailing 2.
    ''' </summary>
    Public Const DD As String = "DD"
    Public Const DD2 As String = "DD2"


    'Threading Events
    Public iErrorRow As Integer                             ''Error Row Count''
    ''' <summary>
    ''' iErrorRow and iDataRow are module fields that start at 0 and have one copy shared by every
    ''' thread. A += on them is a read, an add and a write, so two threads updating at once can lose
    ''' a count unless callers use Interlocked or a lock.
    ''' </summary>
    Public iDataRow As Integer                              ''Data to be written in DB''
    ''' <summary>
    ''' Declared without bounds, so it is Nothing until assigned or ReDim'd, and UBound on it throws
    ''' until then. ReDim without Preserve discards existing elements.
    ''' </summary>
    Public StrData() As String

    ''' <summary>
    ''' 18 is the standard Windows message number for WM_QUIT. When GetMessage retrieves it,
    ''' GetMessage returns zero, and that is the usual condition for a message loop to end.
    ''' </summary>
    Public Const WM_QUIT = 18
    ''' <summary>
    ''' The Ansi Declare binds to PostMessageA in user32. It queues the message for the thread that
    ''' owns hwnd and returns at once without waiting for processing, giving nonzero on success and
    ''' zero on failure. All four arguments are passed as 32-bit Integer values.
    ''' </summary>
    Public Declare Ansi Function PostMessage Lib "user32" Alias "PostMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

    '==== CONFIG FILE ====
    'NEST LOGGER
    Public Const MML_LOC_BROK_ADDR = "MML_LOC_BROK_ADDR"
    ''' <summary>
    ''' The MML_ keys, like USER and HOST_NAME below, each hold their own name as text, so entries
    ''' in the configuration source must use exactly these spellings.
    ''' </summary>
    Public Const MML_LIC_SRVR_ADDR = "MML_LIC_SRVR_ADDR"
    Public Const MML_DMN_SRVR_ADDR = "MML_DMN_SRVR_ADDR"
    Public Const MML_LOGGER_ADDR = "MML_LOGGER_ADDR"
    Public Const MML_DOMAIN_NAME = "MML_DOMAIN_NAME"
    Public Const MML_LOG_TYPE = "MML_LOG_TYPE"

    ''' <summary>
    ''' USER and HOST_NAME follow the same pattern: the key text equals the constant name.
    ''' </summary>
    Public Const USER = "USER"
    Public Const HOST_NAME = "HOST_NAME"

    ''' <summary>
    ''' The RQ_ values use mixed case and do not always mirror the constant name, so build these
    ''' identifiers only through the constants and never from the names.
    ''' </summary>
    Public Const RQ_DLR_MSGS As String = "Rq_Dlr_Msgs"
    Public Const RQ_CLT_MSGS As String = "Rq_Clt_Msgs"
    Public Const RQ_CLT_DLR_ASGN_MSGS As String = "Rq_Clt_Dlr_Asgn_Msgs"
    Public Const RQ_CLT_DLR_APND_MSGS As String = "Rq_Clt_Dlr_Apnd_Msgs"

    ''' <summary>
    ''' These three have no As clause, unlike their neighbours, but each is still initialised from a
    ''' string literal.
    ''' </summary>
    Public Const RQ_RMS_MSGS_CAT = "Rq_Rms_Msgs_Cat"
    Public Const RQ_RMS_MSGS_HIST = "Rq_Rms_Msgs_Hist"
    Public Const RQ_SCRIP_MSGS = "Rq_Scrip_Msgs"
    Public Const RQ_TOM_MSGS As String = "Rq_Tom_Msgs"
    Public Const RQ_BASKET_MSGS As String = "Rq_Basket_Msgs"
    Public Const RQ_BANK_MSGS As String = "Rq_Bank_Msgs"
    Public Const RQ_ROLES As String = "Rq_Roles"

    Public Const RQ_ACCT_PROD_MSGS As String = "Rq_Acct_Prod_Msgs"

    ''' <summary>
    ''' The value keeps "RMS" in capitals ("Rq_RMS_Rej_Msgs"), unlike "Rq_Rms_Msgs_Cat" above, so a
    ''' case-sensitive match must use the exact constant.
    ''' </summary>
    Public Const RQ_RMS_REJ_MSGS As String = "Rq_RMS_Rej_Msgs"

    ''' <summary>
    ''' "Rq_Pos_Conv" is a separate string from POS_CONV ("pos conv") further down, so one cannot
    ''' stand in for the other.
    ''' </summary>
    Public Const RQ_POS_CONV As String = "Rq_Pos_Conv"
    Public Const RQ_USER_IN As String = "Rq_User_In"
    Public Const RQ_USER_OUT As String = "Rq_User_Out"
    ''' <summary>
    ''' The value is "Rq_Maker_Checker" without the "_Msgs" suffix that the constant name carries.
    ''' </summary>
    Public Const RQ_MAKER_CHECKER_MSGS As String = "Rq_Maker_Checker"
    ''Multiple Messages MNM''
    Public Const MNM_MESSAGE_ID As Integer = 54211

    ''' <summary>
    ''' NEST_MSG_BUY is the single letter "B", and NEST_BASKET_MSG is "BK". A test on the first
    ''' character alone would read a basket message as a buy, so compare the whole string.
    ''' </summary>
    Public Const NEST_MSG_BUY As String = "B"
    Public Const NEST_MSG_SELL As String = "S"
    ''' <summary>
    ''' These texts are lowercase with spaces. Under VB's default Option Compare Binary, "Add User"
    ''' does not equal "add user", so input case matters wherever they are compared with =.
    ''' </summary>
    Public Const NEST_MSG_ADD_USERS As String = "add user"
    Public Const NEST_MSG_ADD_ACCOUNT As String = "add account"
    Public Const NEST_MSG_MODIFY_ACCOUNT As String = "modify account"
    ''' <summary>
    ''' The name omits the MSG part the other names carry, but the text follows the same lowercase,
    ''' space-separated form ("acct products").
    ''' </summary>
    Public Const NEST_ACCT_PRODUCTS As String = "acct products"  ''formenrly acct_allocation''
    Public Const NEST_MSG_RMS_LIMITS As String = "rms limits"
    Public Const NEST_MSG_RMS_CATEGORY As String = "rms category"
    Public Const NEST_ADD_ROLES As String = "add roles"

    ''' <summary>
    ''' The assign and append texts differ only in their first word, so a prefix or contains test on
    ''' "clients" cannot tell them apart.
    ''' </summary>
    Public Const NEST_MSG_ASSIGN_CLIENTS As String = "assign clients"
    Public Const NEST_MSG_APPEND_CLIENTS As String = "append clients"

    ''' <summary>
    ''' The logged-in and logged-out texts differ only in the last word, so a match must cover the
    ''' whole string.
    ''' </summary>
    Public Const NEST_USER_LOGGED_IN As String = "user logged in"
    Public Const NEST_USER_LOGGED_OUT As String = "user logged out"
    ''' <summary>
    ''' Unlike its neighbours, this constant's name has no NEST_ prefix, but its text follows the
    ''' same lowercase form.
    ''' </summary>
    Public Const CARRY_FWD_POSITION As String = "carry fwd position"

    Public Const NEST_MSG_SCRIP_UPDATE As String = "scrip update"
    Public Const NEST_BANK_TRANSACTION As String = "bank trans"
    ''' <summary>
    ''' The pending and authenticated texts share the prefix "uploader ", so a prefix check cannot
    ''' tell them apart.
    ''' </summary>
    Public Const NEST_UPLOAD_PENDING As String = "uploader pending"
    Public Const NEST_UPLOAD_AUTHENTICATE As String = "uploader authenticated"

    Public Const NEST_BASKET_MSG As String = "BK"
    ''' <summary>
    ''' This text is capitalised ("Rms Rejection Value"), unlike the lowercase message texts above,
    ''' so a case-sensitive comparison must keep it exactly.
    ''' </summary>
    Public Const RMS_REJ_MSG As String = "Rms Rejection Value"
    Public Const POS_CONV As String = "pos conv"

    ''' <summary>
    ''' These configuration keys, like EXCH_SEGS and EXCH_HEADS below, hold their own names as text.
    ''' </summary>
    Public Const FILE_NOTIFY = "FILE_NOTIFY"
    Public Const FILE_ERRORS = "FILE_ERRORS"
    Public Const FILE_RECOVERY = "FILE_RECOVERY"
    Public Const CNN_STRING = "CNN_STRING"
    Public Const REPORT_TYPE_FILL As String = "fill"
    ''' <summary>
    ''' Unlike the constants around it, this is a plain Public field, so any code can replace its
    ''' value at run time and every later reader sees the replacement.
    ''' </summary>
    Public S_ENC_DEC_KEY As String = "<ENC_DEC_KEY>"

    Public Const EXCH_SEGS = "EXCH_SEGS"
    Public Const EXCH_HEADS = "EXCH_HEADS"

    ''Time Zone''
    Public Const NEST_TEN_YEAR_SECONDS As Long = 315513000
    ''' <summary>
    ''' 5 h 30 min is 5 × 3600 + 30 × 60 = 18000 + 1800 = 19800 seconds; adding it to a seconds
    ''' value for 00:00 gives 19800, which is 05:30.
    ''' </summary>
    Public Const GMT_DIFF As Long = 19800  ''Indian time frame is 5 H 30 M as opposed to GMT''
    ''' <summary>
    ''' 52200 seconds is 14 × 3600 + 30 × 60 = 50400 + 1800, which is 14 h 30 min after midnight.
    ''' </summary>
    Public Const FOURTEEN_AND_HALF As Long = 52200     '' 4 PM in Nest msg converted to Indian TZ''
    ''' <summary>
    ''' 86399 is 86400 − 1, so a day's start plus this value is that day's last whole second
    ''' (23:59:59), not the next midnight. A range such as 0..86399 therefore needs an inclusive
    ''' upper bound.
    ''' </summary>
    Public Const ONE_DAY_SEC As Long = 86399            ''One Day in Seconds start of day to End of Day''

    ''' <summary>
    ''' The MNM_ values from here on are plain Integer identifiers. Several names share one number,
    ''' and in a Select Case over them only the first Case with that number ever matches, while a
    ''' Dictionary keyed by the number throws on the second Add.
    ''' </summary>
    Public Const MNM_SYMBOL_NAME As Integer = 3
    Public Const MNM_HIGH_PRICE As Integer = 12
    Public Const MNM_LOT_SIZE As Integer = 55
    Public Const MNM_PERCENT_CHANGE As Integer = 56
    Public Const MNM_STRIKE_PRICE As Integer = 66
    Public Const MNM_EXPIRATION_DATE As Integer = 67
    Public Const MNM_MATURITY_DATE As Integer = 68
    Public Const MNM_CLOSE_DATE As Integer = 79
    Public Const MNM_ISSUE_DATE As Integer = 107
    Public Const MNM_ISSUE_PRICE As Integer = 181
    Public Const MNM_ISSUE_AMOUNT As Integer = 370

    ''' <summary>
    ''' The listing is grouped loosely, not in numeric order, so finding a free number or checking
    ''' for a clash means searching the whole module, not just nearby lines.
    ''' </summary>
    Public Const MNM_PRODUCT_CODE As Integer = 749
    Public Const MNM_PAGE_ROUTINE_NAME As Integer = 10017
    Public Const MNM_RULE As Integer = 10025
    Public Const MNM_COMPONENT_MULTIPLIER As Integer = 10027
    Public Const MNM_ADDRESS As Integer = 10046
    Public Const MNM_FILLED_SHARES As Integer = 10076
    Public Const MNM_SYMBOL As Integer = 10100
    Public Const MNM_EXCHANGE As Integer = 10101
    Public Const MNM_AGE As Integer = 10102
    Public Const MNM_MAX_LIMIT_QUAN As Integer = 10105
    Public Const MNM_INSTRUMENT_NAME As Integer = 10106
    Public Const MNM_SPECIFIC_PRICE_TYPE As Integer = 10109
    Public Const MNM_INSTRUMENT_TYPE As Integer = 10116
    Public Const MNM_UPDATE_TYPE As Integer = 10121

    Public Const MNM_LINE_ID As Integer = 10201
    Public Const MNM_BASKET_ID As Integer = 10300
    Public Const MNM_WAVE_ID As Integer = 10301
    Public Const MNM_STATUS As Integer = 10303
    Public Const MNM_UNFILLED_SIZE As Integer = 10304
    Public Const MNM_ORDER_ID As Integer = 10305
    Public Const MNM_PRICE_TO_FILL As Integer = 10306
    Public Const MNM_FILL_PRICE As Integer = 10307
    Public Const MNM_FILL_SIZE As Integer = 10308
    Public Const MNM_FILL_TIME As Integer = 10309
    Public Const MNM_FILL_DATE As Integer = 10310
    Public Const MNM_FILL_ID As Integer = 10311
    Public Const MNM_AVG_PRICE As Integer = 10322
    Public Const MNM_CONFIRMED_TIME As Integer = 10326
    Public Const MNM_CONFIRMED_DATE As Integer = 10327
    Public Const MNM_CONFIRMED_SIZE As Integer = 10329
    Public Const MNM_EXECUTING_BROKER As Integer = 10332
    Public Const MNM_BASKET_MESSAGE_LEVEL As Integer = 10356 ''used to populate the filter''
    Public Const MNM_TOTAL_LIMIT_VALUE As Integer = 10430
    Public Const MNM_GROUP_NAME As Integer = 10609             ''Name of Exchange wise Group''
    Public Const MNM_GROUP As Integer = 10610
    Public Const MNM_DATE As Integer = 10615
    Public Const MNM_TIME As Integer = 10616
    Public Const MNM_IPO_PRICE As Integer = 10852

    ''' <summary>
    ''' Sequence, transaction type, quantity, duration and account type sit at 12002 to 12007, with
    ''' price type at 12008.
    ''' </summary>
    Public Const MNM_SEQUENCE_NUMBER As Integer = 12002
    Public Const MNM_TRANSACTION_TYPE As Integer = 12003
    Public Const MNM_QUAN_TO_FILL As Integer = 12004         ''Order Quantity''
    Public Const MNM_ORDER_DURATION As Integer = 12005
    Public Const MNM_ACCOUNT_TYPE As Integer = 12007
    Public Const MNM_PRICE_TYPE As Integer = 12008
    Public Const MNM_SPECIFIC_ACCOUNT_TYPE As Integer = 12014
    Public Const MNM_QUAN_RELEASE_PENDING As Integer = 12027
    Public Const MNM_STATUS_DATE As Integer = 12030
    Public Const MNM_COMMENTS As Integer = 13004
    Public Const MNM_CATEGORY As Integer = 13034
    Public Const MNM_RECORD_DATE As Integer = 13039
    Public Const MNM_FACE_VALUE As Integer = 13041

    Public Const MNM_REPORT_TYPE As Integer = 20001
    Public Const MNM_FIELDS_OF_INTEREST As Integer = 20003
    Public Const MNM_TEXT As Integer = 20008
    Public Const MNM_PROCESS_PATH As Integer = 28000
    Public Const MNM_FIRM_ID As Integer = 28561
    Public Const MNM_FILE_NAME As Integer = 30000
    Public Const MNM_USER_NAME As Integer = 30001
    Public Const MNM_PASSWORD As Integer = 30004
    Public Const MNM_ACCOUNT_NO As Integer = 30010
    Public Const MNM_BANK_REF_NO As Integer = 30011
    Public Const MNM_CHEQUE_NO As Integer = 30012
    ''' <summary>
    ''' MNM_COMP_OFFICER and MNM_COMPLIANCE_OFFICE are both 30013, so a received 30013 cannot show
    ''' which name the sender used.
    ''' </summary>
    Public Const MNM_COMP_OFFICER As Integer = 30013
    Public Const MNM_COMPLIANCE_OFFICE As Integer = 30013
    Public Const MNM_FLOOR_PRICE As Integer = 30014
    Public Const MNM_FNAME As Integer = 30015
    Public Const MNM_LNAME As Integer = 30016
    Public Const MNM_LOGIN_ID As Integer = 30017
    Public Const MNM_MAPIN_NO As Integer = 30018
    Public Const MNM_MER_REF_NO As Integer = 30019
    Public Const MNM_MNAME As Integer = 30020
    ''' <summary>
    ''' MNM_PREMIUM, MNM_LOW_BAND and MNM_HIGH_BAND are all 30021. A message carrying both band
    ''' values under these identifiers would have two entries with the same number.
    ''' </summary>
    Public Const MNM_PREMIUM As Integer = 30021
    Public Const MNM_LOW_BAND As Integer = 30021
    Public Const MNM_HIGH_BAND As Integer = 30021
    Public Const MNM_PRIVILIGE As Integer = 30022
    Public Const MNM_REFUND_TYPE As Integer = 30023
    ''' <summary>
    ''' 30024 is also MNM_OFS_MIN_BID_AMT at the end of the module, so the same number means a
    ''' release amount in one message and a minimum bid in another.
    ''' </summary>
    Public Const MNM_RELEASE_AMT As Integer = 30024
    Public Const MNM_TO_ACCOUNT_ID As Integer = 30025
    Public Const MNM_TO_CUSTOMER_ID As Integer = 30026
    Public Const MNM_TRANSFER_AMT As Integer = 30027
    Public Const MNM_TXN_AMT As Integer = 30028
    Public Const MNM_TXN_DATE As Integer = 30029
    Public Const MNM_FROM_CUSTOMER_ID As Integer = 30030
    Public Const MNM_ORDER_ACCOUNT_ID As Integer = 30031
    Public Const MNM_REPORT_ID As Integer = 30032
    Public Const MNM_REPORT_NAME As Integer = 30033
    ''' <summary>
    ''' Each number from 30034 to 30038 is shared by one second-holder (JH2) field and one amount or
    ''' time field, for example 30034 for both MNM_JH2_FNAME and MNM_MIN_IP_AMT. Only the message
    ''' context tells which field is meant.
    ''' </summary>
    Public Const MNM_JH2_FNAME As Integer = 30034
    Public Const MNM_MIN_IP_AMT As Integer = 30034
    Public Const MNM_JH2_MNAME As Integer = 30035
    Public Const MNM_MIN_ADD_AMT As Integer = 30035
    Public Const MNM_JH2_LNAME As Integer = 30036
    Public Const MNM_MAX_AMT As Integer = 30036
    Public Const MNM_JH2_AGE As Integer = 30037
    Public Const MNM_MIN_RED_AMT As Integer = 30037
    Public Const MNM_JH2_PAN_NO As Integer = 30038
    Public Const MNM_CUTOFF_TIME As Integer = 30038
    Public Const MNM_ENTRY_LOAD As Integer = 30039
    Public Const MNM_EXIT_LOAD As Integer = 30040

    Public Const MNM_USER As Integer = 31003
    Public Const MNM_APP_VERSION As Integer = 31803

    ''Segment List Window''
    Public Const MNM_REQUEST_NODE_INFO As Integer = 32746

    ''' <summary>
    ''' User and system message identifiers are adjacent, 32760 and 32761.
    ''' </summary>
    Public Const MNM_USER_MSG As Integer = 32760
    Public Const MNM_SYSTEM_MSG As Integer = 32761

    ''' <summary>
    ''' 40001 and 40002 are reused below as MNM_OFS_START_APP_NO and MNM_OFS_END_APP_NO.
    ''' </summary>
    Public Const MNM_MIS_START_DATE As Integer = 40001
    Public Const MNM_MIS_END_DATE As Integer = 40002
    Public Const MNM_BOP_POSITION As Integer = 40003
    Public Const MNM_BOP_PRICE As Integer = 40004 ''0 ///Beginning''
    Public Const MNM_EOP_POSITION As Integer = 40005 ''Ending''
    Public Const MNM_EOP_PRICE As Integer = 40006 ''0 ///Ending''
    Public Const MNM_SECTOR As Integer = 40100
    Public Const MNM_SUB_SECTOR As Integer = 40101
    Public Const MNM_SLBM_LIMIT As Integer = 41000
    ''' <summary>
    ''' The eight margin factors run in NRML/MIS pairs for long futures, short futures, long options
    ''' and short options, so 41011 is long futures NRML and 41018 is short options MIS.
    ''' </summary>
    Public Const MNM_LONG_FUT_NRML_MARGIN_FACTOR As Integer = 41011
    Public Const MNM_LONG_FUT_MIS_MARGIN_FACTOR As Integer = 41012
    Public Const MNM_SHORT_FUT_NRML_MARGIN_FACTOR As Integer = 41013
    Public Const MNM_SHORT_FUT_MIS_MARGIN_FACTOR As Integer = 41014
    Public Const MNM_LONG_OPT_NRML_MARGIN_FACTOR As Integer = 41015
    Public Const MNM_LONG_OPT_MIS_MARGIN_FACTOR As Integer = 41016
    Public Const MNM_SHORT_OPT_NRML_MARGIN_FACTOR As Integer = 41017
    Public Const MNM_SHORT_OPT_MIS_MARGIN_FACTOR As Integer = 41018
    Public Const MNM_NRML_PREMIUM_FACTOR As Integer = 41022
    Public Const MNM_MIS_PREMIUM_FACTOR As Integer = 41023
    Public Const MNM_OPT_BUY_BROKERAGE_PERCENATGE As Integer = 41024
    Public Const MNM_COM_ASSIGNED_BASKET_NAME As Integer = 41027
    ''' <summary>
    ''' In this block sell comes before buy for both futures (41028, 41029) and options (41030,
    ''' 41031). That is the reverse of the buy-first order used by most pairs here.
    ''' </summary>
    Public Const MNM_FUT_SELL_EXPOSURE_MARGIN As Integer = 41028
    Public Const MNM_FUT_BUY_EXPOSURE_MARGIN As Integer = 41029
    Public Const MNM_OPT_SELL_EXPOSURE_MARGIN As Integer = 41030
    Public Const MNM_OPT_BUY_EXPOSURE_MARGIN As Integer = 41031
    ''' <summary>
    ''' The currency ad hoc margins 41046 and 41047 do not follow the offset that links the cash,
    ''' F&amp;O and commodity ad hoc margins to their _MULT numbers. Their multipliers are 41258 and
    ''' 41259.
    ''' </summary>
    Public Const MNM_CUR_NRML_ADHOC_MARGIN As Integer = 41046
    Public Const MNM_CUR_MIS_ADHOC_MARGIN As Integer = 41047
    ''' <summary>
    ''' The currency brokerage fields run NRML, MIS, CO (41048–41050), the same order used by the
    ''' cash, F&amp;O and commodity triples at 64405–64413.
    ''' </summary>
    Public Const MNM_CUR_NRML_BROKERAGE_PERCENTAGE As Integer = 41048
    Public Const MNM_CUR_MIS_BROKERAGE_PERCENTAGE As Integer = 41049
    Public Const MNM_CUR_CO_BROKERAGE_PERCENTAGE As Integer = 41050
    ''' <summary>
    ''' 41041 sits after 41050 in the listing, and MNM_OPEN_ORDER_QUANTITY (41057) comes before
    ''' 41051 and 41052, so position in the file does not follow the numbers.
    ''' </summary>
    Public Const MNM_COM_RESTRICTED_BASKET_NAME As Integer = 41041
    Public Const MNM_NRML_SELL_PREMIUM_FACTOR As Integer = 41042
    Public Const MNM_MIS_SELL_PREMIUM_FACTOR As Integer = 41043
    Public Const MNM_NRML_CUR_MARGIN_FACTOR As Integer = 41044
    Public Const MNM_MIS_CUR_MARGIN_FACTOR As Integer = 41045
    Public Const MNM_OPEN_ORDER_QUANTITY As Integer = 41057
    Public Const MNM_CUR_MAX_ORD_QTY As Integer = 41051
    Public Const MNM_CUR_MAX_ORD_VALUE As Integer = 41052
    ''' <summary>
    ''' Cover-order option brokerage pairs long and short per segment: F&amp;O at 41104 and 41105,
    ''' currency at 41122 and 41123.
    ''' </summary>
    Public Const MNM_LONG_FO_OPT_CO_BROKERAGE_PERCENTAGE As Integer = 41104
    Public Const MNM_LONG_CUR_OPT_CO_BROKERAGE_PERCENTAGE As Integer = 41122
    Public Const MNM_SHORT_FO_OPT_CO_BROKERAGE_PERCENTAGE As Integer = 41105
    Public Const MNM_SHORT_CUR_OPT_CO_BROKERAGE_PERCENTAGE As Integer = 41123
    Public Const MNM_SPOT_NRML_BROKERAGE_PERCENTAGE As Integer = 41134
    Public Const MNM_SPOT_MIS_BROKERAGE_PERCENTAGE As Integer = 41135
    Public Const MNM_SPOT_CO_BROKERAGE_PERCENTAGE As Integer = 41136
    Public Const MNM_NRML_SPOT_MARGIN_FACTOR As Integer = 41137
    Public Const MNM_MIS_SPOT_MARGIN_FACTOR As Integer = 41138
    Public Const MNM_PREMIUM_BUY_LIMIT As Integer = 41139
    Public Const MNM_PREMIUM_SELL_LIMIT As Integer = 41140
    Public Const MNM_BUY_TURNOVER_FUT_LIMIT As Integer = 41141
    Public Const MNM_SELL_TURNOVER_FUT_LIMIT As Integer = 41142
    Public Const MNM_BUY_TURNOVER_DERIVATIVE_LIMIT As Integer = 41143
    Public Const MNM_SELL_TURNOVER_DERIVATIVE_LIMIT As Integer = 41144
    ''' <summary>
    ''' The custom factors form consecutive triples per segment. Cash (41151–41153) and spot
    ''' (41154–41156) each have VAR/ELM, scrip basket and gross exposure. F&amp;O, currency and
    ''' commodity (41157–41165) each have SPAN, exposure margin and gross exposure.
    ''' </summary>
    Public Const MNM_CUSTOM_VAR_ELM_CASH_FACTOR As Integer = 41151
    Public Const MNM_CUSTOM_SCRIP_BASKET_CASH_FACTOR As Integer = 41152
    Public Const MNM_CUSTOM_GROSS_EXPOSURE_CASH_MULT As Integer = 41153
    Public Const MNM_CUSTOM_VAR_ELM_SPOT_FACTOR As Integer = 41154
    Public Const MNM_CUSTOM_SCRIP_BASKET_SPOT_FACTOR As Integer = 41155
    Public Const MNM_CUSTOM_GROSS_EXPOSURE_SPOT_MULT As Integer = 41156
    Public Const MNM_CUSTOM_SPAN_FO_FACTOR As Integer = 41157
    Public Const MNM_CUSTOM_EXPOSURE_MARGIN_FO_FACTOR As Integer = 41158
    Public Const MNM_CUSTOM_GROSS_EXPOSURE_FO_MULT As Integer = 41159
    Public Const MNM_CUSTOM_SPAN_CUR_FACTOR As Integer = 41160
    Public Const MNM_CUSTOM_EXPOSURE_MARGIN_CUR_FACTOR As Integer = 41161
    Public Const MNM_CUSTOM_GROSS_EXPOSURE_CUR_MULT As Integer = 41162
    Public Const MNM_CUSTOM_SPAN_COM_FACTOR As Integer = 41163
    Public Const MNM_CUSTOM_EXPOSURE_MARGIN_COM_FACTOR As Integer = 41164
    Public Const MNM_CUSTOM_GROSS_EXPOSURE_COM_MULT As Integer = 41165
    Public Const MNM_PERCENT_CHANGE_SPREAD As Integer = 41297
    ''' <summary>
    ''' The custom brokerage percentages run cash 41298, spot 41300, commodity 41301, currency
    ''' 41302, F&amp;O 41303. The amounts run cash 41406, spot 41407, F&amp;O 41408, currency 41409,
    ''' commodity 41410. The two sets are in different segment orders, so no single offset converts
    ''' one to the other.
    ''' </summary>
    Public Const MNM_CUSTOM_CASH_BROKERAGE_PERCENTAGE As Integer = 41298
    Public Const MNM_CUSTOM_COM_BROKERAGE_PERCENTAGE As Integer = 41301
    Public Const MNM_CUSTOM_CUR_BROKERAGE_PERCENTAGE As Integer = 41302
    Public Const MNM_CUSTOM_FO_BROKERAGE_PERCENTAGE As Integer = 41303
    Public Const MNM_CUSTOM_SPOT_BROKERAGE_PERCENTAGE As Integer = 41300
    ''' <summary>
    ''' Long and short option brokerage pair per segment: F&amp;O at 41400 and 41401, currency at
    ''' 41404 and 41405.
    ''' </summary>
    Public Const MNM_CUSTOM_FO_LONG_OPTION_BROKERAGE_PERCENTAGE As Integer = 41400
    Public Const MNM_CUSTOM_FO_SHORT_OPTION_BROKERAGE_PERCENTAGE As Integer = 41401
    Public Const MNM_CUSTOM_CUR_LONG_OPTION_BROKERAGE_PERCENTAGE As Integer = 41404
    Public Const MNM_CUSTOM_CUR_SHORT_OPTION_BROKERAGE_PERCENTAGE As Integer = 41405
    Public Const MNM_CUSTOM_CASH_BROKERAGE_AMOUNT As Integer = 41406
    Public Const MNM_CUSTOM_FO_BROKERAGE_AMOUNT As Integer = 41408
    Public Const MNM_CUSTOM_SPOT_BROKERAGE_AMOUNT As Integer = 41407
    Public Const MNM_CUSTOM_CUR_BROKERAGE_AMOUNT As Integer = 41409
    Public Const MNM_CUSTOM_COM_BROKERAGE_AMOUNT As Integer = 41410
    Public Const MNM_SPOT_ASSIGNED_BASKET_NAME As Integer = 41228
    Public Const MNM_SPOT_RESTRICTED_BASKET_NAME As Integer = 41233
    Public Const MNM_RMS_GROUP_EMAIL_ID As Integer = 41234
    Public Const MNM_ORDER_VALUE_LIMIT As Integer = 41235
    Public Const MNM_ORDER_QUANTITY_LIMIT As Integer = 41236
    Public Const MNM_COLLATERAL_VALUE_MULT As Integer = 41237
    Public Const MNM_NOTIONAL_CASH_MULT As Integer = 41238
    Public Const MNM_ADHOC_LIMIT_MULT As Integer = 41239
    Public Const MNM_RMS_COLLATERAL_MULT As Integer = 41240
    Public Const MNM_EXPOSURE_LIMIT_MULT As Integer = 41241
    Public Const MNM_EXPOSURE_DERIVATIVE_LIMIT_MULT As Integer = 41242
    ''' <summary>
    ''' The buy and sell exposure multipliers here (41243, 41244) are separate numbers from
    ''' MNM_BUY_EXPO_MULT and MNM_SELL_EXPO_MULT (64175, 64176) further down.
    ''' </summary>
    Public Const MNM_BUY_EXPO_LIMIT_MULT As Integer = 41243
    Public Const MNM_SELL_EXPO_LIMIT_MULT As Integer = 41244
    ''' <summary>
    ''' These four follow the same buy-fut, buy-opt, sell-fut, sell-opt order as 64422–64425, and
    ''' each is that number minus 23177; for example 64424 − 23177 = 41247, which is sell futures.
    ''' </summary>
    Public Const MNM_BUY_EXP_FUT_LIMIT_MULT As Integer = 41245
    Public Const MNM_BUY_EXP_OPT_LIMIT_MULT As Integer = 41246
    Public Const MNM_SELL_EXP_FUT_LIMIT_MULT As Integer = 41247
    Public Const MNM_SELL_EXP_OPT_LIMIT_MULT As Integer = 41248
    Public Const MNM_TURNOVER_LIMIT_MULT As Integer = 41249
    Public Const MNM_DEL_AMOUNT_LIMIT_MULT As Integer = 41250
    ''' <summary>
    ''' The seven ad hoc multipliers 41251–41257 line up with the ad hoc margins 64464–64470 by
    ''' subtracting 23213; for example 64466 − 23213 = 41253, which is cash CNC. The currency pair
    ''' does not follow this offset.
    ''' </summary>
    Public Const MNM_CASH_NRML_ADHOC_MARGIN_MULT As Integer = 41251
    Public Const MNM_CASH_MIS_ADHOC_MARGIN_MULT As Integer = 41252
    Public Const MNM_CASH_CNC_ADHOC_MARGIN_MULT As Integer = 41253
    Public Const MNM_FO_NRML_ADHOC_MARGIN_MULT As Integer = 41254
    Public Const MNM_FO_MIS_ADHOC_MARGIN_MULT As Integer = 41255
    Public Const MNM_COM_NRML_ADHOC_MARGIN_MULT As Integer = 41256
    Public Const MNM_COM_MIS_ADHOC_MARGIN_MULT As Integer = 41257
    Public Const MNM_CUR_NRML_ADHOC_MARGIN_MULT As Integer = 41258
    Public Const MNM_CUR_MIS_ADHOC_MARGIN_MULT As Integer = 41259
    Public Const MNM_PREMIUM_BUY_LIMIT_MULT As Integer = 41260
    Public Const MNM_PREMIUM_SELL_LIMIT_MULT As Integer = 41261
    Public Const MNM_BUY_TURNOVER_FUT_LIMIT_MULT As Integer = 41262
    Public Const MNM_SELL_TURNOVER_FUT_LIMIT_MULT As Integer = 41263
    Public Const MNM_BUY_TURNOVER_DERIVATIVE_LIMIT_MULT As Integer = 41264
    Public Const MNM_SELL_TURNOVER_DERIVATIVE_LIMIT_MULT As Integer = 41265
    Public Const MNM_LOSS_LIMIT_MULT As Integer = 41266
    ''' <summary>
    ''' Each option ad hoc value is its _MULT number minus 4; for example MNM_CUR_OPT_NRML_ADHOC
    ''' 41270 pairs with MNM_CUR_OPT_NRML_ADHOC_MULT 41274.
    ''' </summary>
    Public Const MNM_OPT_NRML_ADHOC As Integer = 41268
    Public Const MNM_OPT_MIS_ADHOC As Integer = 41269
    Public Const MNM_CUR_OPT_NRML_ADHOC As Integer = 41270
    Public Const MNM_CUR_OPT_MIS_ADHOC As Integer = 41271
    Public Const MNM_OPT_NRML_ADHOC_MULT As Integer = 41272
    Public Const MNM_OPT_MIS_ADHOC_MULT As Integer = 41273
    Public Const MNM_CUR_OPT_NRML_ADHOC_MULT As Integer = 41274
    Public Const MNM_CUR_OPT_MIS_ADHOC_MULT As Integer = 41275
    Public Const MNM_DANE_LIMIT As Integer = 41282
    Public Const MNM_OPT_TOTAL_LIMIT_VALUE As Integer = 41288
    Public Const MNM_FUT_TOTAL_LIMIT_VALUE As Integer = 41289
    Public Const MNM_COVER_ORDER_RISK_FACTOR As Integer = 41304
    ''' <summary>
    ''' The warning settings come in value and increment pairs one apart: pending order value at
    ''' 41324 and 41325, turnover at 41328 and 41329.
    ''' </summary>
    Public Const MNM_PENDING_ORDER_VALUE_WARNING_PERC As Integer = 41324
    Public Const MNM_PENDING_ORDER_VALUE_WARNING_INC_PERC As Integer = 41325
    Public Const MNM_TURNOVER_WARNING_PERC As Integer = 41328
    Public Const MNM_TURNOVER_WARNING_INC_PERC As Integer = 41329
    Public Const MNM_BRACKET_ORDER_RISK_FACTOR As Integer = 41337
    Public Const MNM_RMS_LIEN_AMT As Integer = 41363
    Public Const MNM_RMS_BUY_LIMIT As Integer = 41369
    Public Const MNM_RMS_SELL_LIMIT As Integer = 41370
    Public Const MNM_UPDATE_HAIR_CUT As Integer = 41375
    Public Const MNM_BUY_LOWER_TRIGGER_PERCENTAGE As Integer = 41378
    Public Const MNM_SELL_LOWER_TRIGGER_PERCENTAGE As Integer = 41379
    ''' <summary>
    ''' 41399 is listed before 41340 and 41386, which is another place where the listing is not
    ''' numeric.
    ''' </summary>
    Public Const MNM_RMS_SCRIP_GROUP_TURN_OVER_LIMIT As Integer = 41399
    Public Const MNM_BASKET_PERCENTAGE As Integer = 41340
    Public Const MNM_RMS_SCRIP_GROUP_BUY_POSITION_LIMIT As Integer = 41386
    Public Const MNM_RMS_SCRIP_GROUP_SELL_POSITION_LIMIT As Integer = 41387
    ''' <summary>
    ''' The bracket-order brokerage numbers cover cash, spot, F&amp;O, commodity and currency
    ''' (41388–41392), then long F&amp;O, long currency, short currency and short F&amp;O options
    ''' (41393–41396). Short options therefore reverse the long segment order.
    ''' </summary>
    Public Const MNM_CASH_BO_BROKERAGE_PERCENTAGE As Integer = 41388
    Public Const MNM_SPOT_BO_BROKERAGE_PERCENTAGE As Integer = 41389
    Public Const MNM_FO_BO_BROKERAGE_PERCENTAGE As Integer = 41390
    Public Const MNM_COM_BO_BROKERAGE_PERCENTAGE As Integer = 41391
    Public Const MNM_CUR_BO_BROKERAGE_PERCENTAGE As Integer = 41392
    Public Const MNM_LONG_FO_OPT_BO_BROKERAGE_PERCENTAGE As Integer = 41393
    Public Const MNM_LONG_CUR_OPT_BO_BROKERAGE_PERCENTAGE As Integer = 41394
    Public Const MNM_SHORT_CUR_OPT_BO_BROKERAGE_PERCENTAGE As Integer = 41395
    Public Const MNM_SHORT_FO_OPT_BO_BROKERAGE_PERCENTAGE As Integer = 41396
    Public Const MNM_CURRENCY_GROUP As Integer = 41458
    Public Const MNM_WITHHELD_HAIRCUT As Integer = 41483

    Public Const MNM_EVENT_TYPE As Integer = 42001
    Public Const MNM_EVENT_FREQUENCY As Integer = 42002
    Public Const MNM_EVENT_INTIMATION_TYPE As Integer = 42003
    ''' <summary>
    ''' MNM_2FA_PASSWORD (43436) is listed after 43438 and 43439.
    ''' </summary>
    Public Const MNM_USER_2FA_FLAG As Integer = 43438
    Public Const MNM_RESET_ANSWER_FLAG As Integer = 43439
    Public Const MNM_2FA_PASSWORD As Integer = 43436
    Public Const MNM_LOGIN_SEQUENCE As Integer = 43447
    Public Const MNM_LOGIN_TIME As Integer = 44047
    Public Const MNM_ATTRIBUTE_ID As Integer = 44201

    Public Const MNM_NSE_SERIES As Integer = 44509
    ''' <summary>
    ''' MNM_ADDR_STREET1 and MNM_ADDR_STREET2 share 44511 and 44512 with MNM_BUY_QTY2 and
    ''' MNM_BUY_QTY3, while the unnumbered MNM_BUY_QTY is 54260.
    ''' </summary>
    Public Const MNM_ADDR_STREET1 As Integer = 44511
    Public Const MNM_BUY_QTY2 As Integer = 44511
    Public Const MNM_ADDR_STREET2 As Integer = 44512
    Public Const MNM_BUY_QTY3 As Integer = 44512
    Public Const MNM_ADDR_CITY As Integer = 44513
    Public Const MNM_ADDR_STATE As Integer = 44514
    Public Const MNM_ADDR_COUNTRY As Integer = 44515
    Public Const MNM_PHONE_RESIDENCE As Integer = 44516
    Public Const MNM_ADDR_ZIP As Integer = 44519
    Public Const MNM_BOOK_TYPE As Integer = 45048

    ''' <summary>
    ''' Expiry has several distinct numbers across the module: MNM_EXPIRATION_DATE 67, this one
    ''' 46002, MNM_EXCH_EXPIRY_DATE 64018 and MNM_EXPIRY_DATE_LEG_2 64507. Choose by name, since
    ''' they are not interchangeable.
    ''' </summary>
    Public Const MNM_EXPIRY_DATE As Integer = 46002      ''Expiration Date''
    Public Const MNM_CATEGORY_DEFAULT_IMAGE_FILE As Integer = 48154
    Public Const MNM_CODE As Integer = 49023
    Public Const MNM_DAYS_TO_EXPIRATION As Integer = 49030  ''Days to Expiration''
    Public Const MNM_DESC As Integer = 49033
    Public Const MNM_EVT_TYPE As Integer = 49066
    Public Const MNM_EX_DIVIDEND_DATE As Integer = 49068
    Public Const MNM_REC_DATE As Integer = 49148
    Public Const MNM_START_DATE As Integer = 49165
    ''' <summary>
    ''' MNM_STATUS_INDICATOR and MNM_PURPOSE are both 49166.
    ''' </summary>
    Public Const MNM_STATUS_INDICATOR As Integer = 49166
    Public Const MNM_PURPOSE As Integer = 49166
    Public Const MNM_EXCH_ORD_ID As Integer = 49238
    Public Const MNM_ORDER_MINIMUM_QTY As Integer = 49246
    Public Const MNM_TRIGGER_PRICE As Integer = 49247
    Public Const MNM_ORDER_VALIDITY_DATE As Integer = 49248
    Public Const MNM_NOT_MODIFIED_SIZE As Integer = 49254

    'oto/oco
    Public Const MNM_MODIFIED_TIME As Integer = 49268
    ''' <summary>
    ''' The modified time and date are adjacent (49268, 49269), the same time-then-date order as
    ''' MNM_DATE and MNM_TIME in reverse at 10615 and 10616.
    ''' </summary>
    Public Const MNM_MODIFIED_DATE As Integer = 49269
    Public Const MNM_RESIDUAL_VOL As Integer = 49271

    ''' <summary>
    ''' 48201 is listed after 49271, out of numeric order.
    ''' </summary>
    Public Const MNM_CONTENT_DATA As Integer = 48201
    ''Messages from OMnepage''
    Public Const MNM_OMNEPAGE_MESSAGE As Integer = 50000
    ''' <summary>
    ''' Sender and receiver sit right after MNM_OMNEPAGE_MESSAGE (50000) at 50001 and 50002, while
    ''' the subject is at 50006.
    ''' </summary>
    Public Const MNM_OMNEPAGE_SENDER As Integer = 50001
    Public Const MNM_OMNEPAGE_RECEIVER As Integer = 50002
    Public Const MNM_OMNEPAGE_SUBJECT As Integer = 50006

    Public Const MNM_ATTACHMENT_NAME As Integer = 50027
    ''' <summary>
    ''' 55555 does not fall in the ranges around it, and no other name here uses it.
    ''' </summary>
    Public Const MNM_FILE_TYPE As Integer = 55555
    Public Const MNM_SCRIP_REMARKS As Integer = 50037

    ''' <summary>
    ''' Seconds and microseconds come in pairs one apart: 50100 and 50101 here, and
    ''' MNM_EXCHANGE_TIME 54025 with MNM_EXCHANGE_USECS 54026 below.
    ''' </summary>
    Public Const MNM_SECONDS_SINCE_BOE As Integer = 50100
    Public Const MNM_USECS As Integer = 50101

    Public Const MNM_EMAIL_ADDR As Integer = 50110
    ''' <summary>
    ''' MNM_EMAIL_ADDR and MNM_IPO_PRICE2 share 50110, and MNM_CELL_ADDR and MNM_IPO_PRICE3 share
    ''' 50111.
    ''' </summary>
    Public Const MNM_IPO_PRICE2 As Integer = 50110
    Public Const MNM_CELL_ADDR As Integer = 50111
    Public Const MNM_IPO_PRICE3 As Integer = 50111
    Public Const MNM_OM_ORDER_HASH_KEY As Integer = 51803
    Public Const MNM_NEW_USER As Integer = 50207
    Public Const MNM_OFFSET As Integer = 53061
    Public Const MNM_ACCOUNT_ID As Integer = 54001
    Public Const MNM_ACCOUNT_NAME As Integer = 54002
    Public Const MNM_ACCOUNT_STATUS As Integer = 54003
    Public Const MNM_LOSS_LIMIT As Integer = 54019
    Public Const MNM_EXCHANGE_TIME As Integer = 54025 ''LatestTime''
    ''' <summary>
    ''' 54025 is shared by MNM_EXCHANGE_TIME and MNM_LOCKIN_PERIOD.
    ''' </summary>
    Public Const MNM_LOCKIN_PERIOD As Integer = 54025 ''LatestTime''
    Public Const MNM_EXCHANGE_USECS As Integer = 54026
    Public Const MNM_USER_TYPE As Integer = 54036
    ''' <summary>
    ''' The fill quantities and amounts (54041–54044) map to the carry-forward ones (64770–64773) by
    ''' adding 10729, in the same buy-qty, sell-qty, buy-amount, sell-amount order.
    ''' </summary>
    Public Const MNM_FILL_BUY_QTY As Integer = 54041
    Public Const MNM_FILL_SELL_QTY As Integer = 54042
    Public Const MNM_FILL_BUY_AMOUNT As Integer = 54043
    Public Const MNM_FILL_SELL_AMOUNT As Integer = 54044
    Public Const MNM_CONTRA_TRADER As Integer = 54046
    Public Const MNM_CUSTOMER_FIRM As Integer = 54056
    Public Const MNM_ATM_FLAG As Integer = 54060
    ''' <summary>
    ''' These two commodity product codes (61625, 61626) lie outside the 647xx block that holds the
    ''' other _PCODE numbers.
    ''' </summary>
    Public Const MNM_BSE_COM_PCODE As Integer = 61625
    Public Const MNM_NSE_COM_PCODE As Integer = 61626
    Public Const MNM_UPI As Integer = 61648
    Public Const MNM_LDAP_FLAG As Integer = 61649

    Public Const MNM_MARGIN_RATE As Integer = 54103
    Public Const MNM_DIVIDEND_REINVEST As Integer = 54129
    Public Const MNM_TRADER_OR_SURVEILLANCE_USER_ID As Integer = 54147
    Public Const MNM_GUI_ORDER_ID As Integer = 54158
    Public Const MNM_USER_TARGET As Integer = 54220
    Public Const MNM_CUSTOMER_REFERENCE As Integer = 54226
    Public Const MNM_SOURCE_USER_ID As Integer = 54247
    Public Const MNM_APP_PROCESS_ID As Integer = 54255
    Public Const MNM_APP_ERROR_CODE As Integer = 54256
    Public Const MNM_BUY_QTY As Integer = 54260
    Public Const MNM_SELL_QTY As Integer = 54261
    Public Const MNM_REQUEST_TYPE As Integer = 54288
    Public Const MNM_ORDER_DISCLOSED_QTY As Integer = 54289
    Public Const MNM_VALIDATION_STATUS As Integer = 54290
    Public Const MNM_RMS_ORDER_ORIGINAL_QTY As Integer = 54291
    Public Const MNM_RMS_ORDER_ORIGINAL_PRICE As Integer = 54292
    Public Const MNM_NOMINATED_TRADER As Integer = 54294
    Public Const MNM_TRADER_ID As Integer = 54336
    Public Const MNM_USER_SETTINGS As Integer = 54346
    Public Const MNM_SENDER_COMP_ID As Integer = 54368
    Public Const MNM_DISPLAYED_PRICE_DECIMALS As Integer = 54376
    Public Const MNM_CLOSE_PRICE As Integer = 59351
    Public Const MNM_NEWS_HEADLINE As Integer = 59480
    Public Const MNM_ACCOUNT_SHORTCODE_BSE_IPO As Integer = 61108

    Public Const MNM_IMEI_NUMBER As Integer = 61604
    Public Const MNM_EUIN_NO As Integer = 61350
    Public Const MNM_SUB_BROKER_ARN_CODE As Integer = 61351
    ''' <summary>
    ''' The POA fields run consecutively from 61607 (enabled) to 61617 (phone number).
    ''' </summary>
    Public Const MNM_POA_ENABLED As Integer = 61607
    Public Const MNM_POA_NAME As Integer = 61608
    Public Const MNM_POA_RELATION As Integer = 61609
    Public Const MNM_POA_ADDRESS As Integer = 61610
    Public Const MNM_POA_DOB As Integer = 61611
    Public Const MNM_POA_CELL_ADDR As Integer = 61612
    Public Const MNM_POA_EMAIL_ADDR As Integer = 61613
    Public Const MNM_POA_PAN_NO As Integer = 61614
    Public Const MNM_POA_TYPE As Integer = 61615
    Public Const MNM_POA_DATE As Integer = 61616
    Public Const MNM_POA_PHONE_NO As Integer = 61617
    Public Const MNM_PAYMENT_GATEWAY_MODE As Integer = 61622

    Public Const MNM_SCRIP_FLAG As Integer = 61623
    Public Const MNM_OPEN_INTEREST_LIMIT As Integer = 62101

    ''' <summary>
    ''' The constants from here to the algo block have no As clause; each is initialised from an
    ''' integer literal.
    ''' </summary>
    Public Const MNM_EXCH_SEG = 63001
    Public Const MNM_SEGMENT = 63002
    Public Const MNM_SCRIP_REF_KEY = 63003
    Public Const MNM_MIN_LOT_SIZE = 63004
    Public Const MNM_TICK_SIZE = 63005
    Public Const MNM_OPTION_TYPE = 63006
    Public Const MNM_ASSET_TOKEN = 63007

    Public Const MNM_CA_LEVEL = 63009
    Public Const MNM_PERMIT_TO_TRADE = 63010
    Public Const MNM_INTEREST_PAYMENT_DATE = 63012
    Public Const MNM_MARGIN_PERCENTAGE = 63013
    Public Const MNM_ISSUE_CAPITAL = 63014
    Public Const MNM_FREEZE_QTY = 63015
    Public Const MNM_WARNING_QTY = 63016
    ''' <summary>
    ''' MNM_ISSUE_TYPE and MNM_LISTING_DATE are both 63017.
    ''' </summary>
    Public Const MNM_ISSUE_TYPE = 63017
    Public Const MNM_LISTING_DATE = 63017
    Public Const MNM_EXPULSION_DATE = 63018
    Public Const MNM_READMISSION_DATE = 63019
    ''' <summary>
    ''' Each start/end pair is adjacent with start first: no-delivery at 63020 and 63021, closure at
    ''' 63024 and 63025, exercise at 63027 and 63028. The low and high price range sits between them
    ''' at 63022 and 63023.
    ''' </summary>
    Public Const MNM_NO_DEL_START_DATE = 63020
    Public Const MNM_NO_DEL_END_DATE = 63021
    Public Const MNM_LOW_PRICE_RANGE = 63022
    Public Const MNM_HIGH_PRICE_RANGE = 63023
    Public Const MNM_CLOSURE_START_DATE = 63024
    Public Const MNM_CLOSURE_END_DATE = 63025
    Public Const MNM_LOCAL_UPDATE_TIME = 63026
    Public Const MNM_EXERCISE_START_DATE = 63027
    Public Const MNM_EXERCISE_END_DATE = 63028
    Public Const MNM_TICKER_SELECTION = 63029
    Public Const MNM_OLD_SYMBOL = 63030
    Public Const MNM_CREDIT_RATING = 63031
    Public Const MNM_ISSUE_ID = 63032
    Public Const MNM_EGMGAM = 63033
    Public Const MNM_INTEREST_DIVIDENT = 63034
    Public Const MNM_RIGHTS_BONUS = 63035
    Public Const MNM_MF_AON = 63036

    ''' <summary>
    ''' The scrip exercise, position-limit and checksum settings are consecutive from 63038 to
    ''' 63042.
    ''' </summary>
    Public Const MNM_SCRIP_EX_STYLE = 63038
    Public Const MNM_SCRIP_EX_ALLOWED = 63039
    Public Const MNM_SCRIP_EX_REJ_ALLOWED = 63040
    Public Const MNM_SCRIP_PL_ALLOWED = 63041
    Public Const MNM_SCRIP_CHECK_SUM = 63042

    Public Const MNM_CORPORATE_ADJUSTED = 63043
    Public Const MNM_ASSET_SYMBOL = 63044
    Public Const MNM_ASSET_INSTRUMENT = 63045
    Public Const MNM_SCRIP_BASE_PRICE = 63046
    Public Const MNM_SCRIP_DELETE_FLAG = 63047

    ''Messages CF''
    Public Const MNM_BCAST_FLAG = 63052
    ''' <summary>
    ''' The additional volatility margins pair buy at 63053 and sell at 63054.
    ''' </summary>
    Public Const MNM_ADDITIONAL_VOL_BUY_MARGIN = 63053
    Public Const MNM_ADDITIONAL_VOL_SELL_MARGIN = 63054
    Public Const MNM_SCRIP_UPDATE_TIME = 63055
    Public Const MNM_SCRIP_GROUP = 63056
    Public Const MNM_SCRIP_STATUS = 63057
    Public Const MNM_AVM_FLAG = 63058

    ''Messages CF''
    Public Const MNM_ND_FLAG = 63059
    ''' <summary>
    ''' The no-delivery flag here (MNM_ND_FLAG 63059) is a different number from MNM_RMS_ND_FLAG
    ''' (64282).
    ''' </summary>
    Public Const MNM_WAREHOUSE_LOCATION = 63070
    Public Const MNM_ENABLED_FLAG = 63076
    Public Const MNM_TRADING_SYMBOL = 63100
    Public Const MNM_LIC_TYPE = 63151
    Public Const MNM_MARKET_VOLUME = 63179

    ''' <summary>
    ''' Both reset flags are adjacent (63201, 63202), but the transaction password itself is at
    ''' 63211.
    ''' </summary>
    Public Const MNM_PASSWORD_RESET = 63201
    Public Const MNM_TRANS_PASSWORD_RESET = 63202
    Public Const MNM_TRANSACTION_PASSWORD = 63211
    Public Const MNM_USER_ACCESS_TYPE = 63212
    Public Const MNM_USER_STATUS = 63213
    Public Const MNM_USER_IP_ADDRESS = 63215
    Public Const MNM_USER_MAC_ADDRESS = 63216
    Public Const MNM_USER_TAG = 63217
    Public Const MNM_CLIENT_OVERVIEW = 63225
    Public Const MNM_USER_MAX_MW_COUNT = 63226
    Public Const MNM_USER_MAX_MW_SCRIP_COUNT = 63227

    ''' <summary>
    ''' 63261 is listed before 63236, out of numeric order.
    ''' </summary>
    Public Const MNM_PROXY_USER_ID = 63261
    Public Const MNM_USER_PRIVILEGES = 63236
    Public Const MNM_USER_NCFM_DETAILS = 63237
    Public Const MNM_USER_FIRST_NAME = 63240
    Public Const MNM_USER_LAST_NAME = 63241
    Public Const MNM_MAX_PORTFOLIO_COUNT = 63248
    Public Const MNM_MW_SCRIP_LIST = 63253
    Public Const MNM_USER_FU_SETTINGS = 63265
    Public Const MNM_RESEARCH_DESC = 63413
    Public Const MNM_LENDING_PRICE = 63474


    Public Const MNM_FU_MAX_ROW_COUNT = 63279
    ''' <summary>
    ''' The six IFSC numbers are consecutive, so code n is 63282 + n; for example n = 4 gives 63286.
    ''' </summary>
    Public Const MNM_IFSC_CODE_1 = 63283            '' - IFSC Code 1
    Public Const MNM_IFSC_CODE_2 = 63284
    Public Const MNM_IFSC_CODE_3 = 63285
    Public Const MNM_IFSC_CODE_4 = 63286
    Public Const MNM_IFSC_CODE_5 = 63287
    Public Const MNM_IFSC_CODE_6 = 63288

    Public Const MNM_NS_PARAM = 63525
    Public Const MNM_MAX_ORDER_QTY = 63718

    ''' <summary>
    ''' The algo distribution fields run consecutively from 63748 to 63752.
    ''' </summary>
    Public Const MNM_ALGO_DISTRIBUTION_NAME = 63748
    Public Const MNM_ALGO_DISTRIBUTION_DESC = 63749
    Public Const MNM_ALGO_VOLUME_PERCENTAGE = 63750
    Public Const MNM_ALGO_OFFSET_END_TIME = 63751
    Public Const MNM_ALGO_DISTRIBUTION_TYPE = 63752

    'NEST ORDER PROCESSING
    Public Const MNM_NEST_ORDER_NUMBER As Integer = 64001
    ''' <summary>
    ''' The order number and request id are adjacent (64001, 64002), and the original GUI order id
    ''' is at 64005.
    ''' </summary>
    Public Const MNM_NEST_ORDER_REQID As Integer = 64002
    Public Const MNM_GUI_ORIGINAL_ORDER_ID As Integer = 64005
    Public Const MNM_GUI_VALIDATION As Integer = 64006
    Public Const MNM_EXCH_ACCOUNT_ID As Integer = 64009
    Public Const MNM_ORIGINAL_PRICE_TYPE As Integer = 64010
    Public Const MNM_EXCH_USER As Integer = 64013
    Public Const MNM_RMS_PRICE As Integer = 64014
    Public Const MNM_STRATEGY_CODE As Integer = 64016
    Public Const MNM_TARGET_ID As Integer = 64017
    Public Const MNM_EXCH_EXPIRY_DATE As Integer = 64018  ''overlaps with fund etc but so far fine. Also it may overlap with normal DATE though abundantly remove
    Public Const MNM_DAYS_TO_EXPIRY As Integer = 64019
    Public Const MNM_PRODUCTS_ENABLED As Integer = 64020
    Public Const MNM_EXCH_ENABLED As Integer = 64021
    Public Const MNM_LOGOUT_TIME As Integer = 64024
    Public Const MNM_ROUTE_TO_RMS As Integer = 64025
    Public Const MNM_RMS_VALIDATED As Integer = 64026 ''+ Used for REJ MSG also convert to passed or rejected based on no (1 or 0)''
    Public Const MNM_LOCATION_ID As Integer = 64027
    ''' <summary>
    ''' Assigned and restricted basket names come in pairs per segment: general at 64028 and 64029,
    ''' F&amp;O at 64403 and 64416, commodity at 41027 and 41041, spot at 41228 and 41233.
    ''' </summary>
    Public Const MNM_ASSIGNED_BASKET_NAME As Integer = 64028
    Public Const MNM_RESTRICTED_BASKET_NAME As Integer = 64029
    Public Const MNM_PRODUCT As Integer = 64030
    Public Const MNM_COLLATERAL_VALUE As Integer = 64031
    Public Const MNM_EXPOSURE_MULT As Integer = 64032
    Public Const MNM_EXPOSURE_LIMIT As Integer = 64033
    Public Const MNM_TURNOVER_MULT As Integer = 64034
    Public Const MNM_TURNOVER_LIMIT As Integer = 64035
    Public Const MNM_DEL_AMOUNT_LIMIT As Integer = 64036
    Public Const MNM_IS_GROUPWISE_VALIDATION As Integer = 64037
    ''' <summary>
    ''' The MTOM warning percentage (64038) and its increment (64047) are not adjacent, unlike the
    ''' margin warning pair at 64048 and 64049.
    ''' </summary>
    Public Const MNM_MTOM_WARNING_PRCNT As Integer = 64038
    Public Const MNM_ENTITY_LEVEL_MARGIN As Integer = 64041
    Public Const MNM_SCRIP_MARGIN As Integer = 64042
    Public Const MNM_HOLDING_QTY As Integer = 64044

    Public Const MNM_MTOM_WARNING_PRCNT_INC As Integer = 64047
    Public Const MNM_MARGIN_WARNING_PRCNT As Integer = 64048
    Public Const MNM_MARGIN_WARNING_PRCNT_INC As Integer = 64049
    Public Const MNM_ENTITY As Integer = 64050
    Public Const MNM_ACCOUNT_GROUP_ID As Integer = 64052

    ''' <summary>
    ''' The current branch id (64053) and MNM_OLD_BRANCH_ID (64067) are different numbers, so old
    ''' and new values can travel in one message.
    ''' </summary>
    Public Const MNM_BRANCH_ID As Integer = 64053
    Public Const MNM_BRANCH_NAME As Integer = 64054
    Public Const MNM_BROKER As Integer = 64056

    Public Const MNM_ROLE As Integer = 64060
    Public Const MNM_DUPLICATE_BROKER As Integer = 64065
    Public Const MNM_OLD_BRANCH_ID As Integer = 64067
    Public Const MNM_ACCOUNT_GROUP_NAME As Integer = 64080

    Public Const MNM_GROSS_EXPOSURE_PRSNT As Integer = 64106
    Public Const MNM_ADHOC_MARGIN As Integer = 64158
    Public Const MNM_INITIAL_MARGIN_PERCENTAGE As Integer = 64161
    Public Const MNM_INITIAL_MARGIN_PERCENTAGE_WARN As Integer = 64162
    Public Const MNM_INITIAL_MARGIN_PERCENTAGE_SQUARE_OFF As Integer = 64163

    Public Const MNM_FINANCE_LIMIT As Integer = 64164
    Public Const MNM_SECURITY_LIMIT As Integer = 64165
    Public Const MNM_INITIAL_MARGIN_PRSNT_PERCENTAGE As Integer = 64166
    Public Const MNM_IS_COLLATERAL_IND As Integer = 64170
    Public Const MNM_CLPRICE_OR_LTRATE_IND As Integer = 64171
    Public Const MNM_HAIR_CUT As Integer = 64172
    Public Const MNM_MARGIN_FACTOR As Integer = 64173
    Public Const MNM_DAY_SETTING As Integer = 64174
    ''' <summary>
    ''' Multipliers and limits are adjacent buy/sell pairs: multipliers at 64175 and 64176, limits
    ''' at 64177 and 64178.
    ''' </summary>
    Public Const MNM_BUY_EXPO_MULT As Integer = 64175
    Public Const MNM_SELL_EXPO_MULT As Integer = 64176
    Public Const MNM_BUY_EXPO_LIMIT As Integer = 64177
    Public Const MNM_SELL_EXPO_LIMIT As Integer = 64178


    Public Const MNM_MTOM_MULT As Integer = 64181
    Public Const MNM_TARGET_PRODUCT As Integer = 64182

    Public Const MNM_ADHOC_SCRIP_MARGIN As Integer = 64185
    Public Const MNM_P_IN_P_OUT_AMNT As Integer = 64191
    ''' <summary>
    ''' MNM_PRODUCT_OLD (64201) is distinct from MNM_PRODUCT (64030), so both can appear in one
    ''' message.
    ''' </summary>
    Public Const MNM_PRODUCT_OLD = 64201 'This req to use again in Accounts


    Public Const MNM_BTST_HOLDING_QTY As Integer = 64204
    Public Const MNM_NRI_ALLOWED_PERCENTAGE As Integer = 64202

    Public Const MNM_BUY_SECURITY_LIMIT As Integer = 64211
    ''' <summary>
    ''' Sell (64210) is numbered below buy (64211), and 64211 is also MNM_OFS_NON_INST_LIMIT at the
    ''' end of the module.
    ''' </summary>
    Public Const MNM_SELL_SECURITY_LIMIT As Integer = 64210

    Public Const MNM_CLIENT_POSITION_LIMIT As Integer = 64212
    Public Const MNM_BROKER_POSITION_LIMIT As Integer = 64213


    Public Const MNM_BLOCK_TYPE As Integer = 64253
    Public Const MNM_ADHOC_LIMIT As Integer = 64254
    Public Const MNM_BRANCH_ADHOC As Integer = 64255
    Public Const MNM_BRANCH_ADHOC_LIMIT As Integer = 64256
    Public Const MNM_BOARD_LOT_LIMIT As Integer = 64257
    ''' <summary>
    ''' The open-order value limits run buy, sell, then total at 64258 to 64260.
    ''' </summary>
    Public Const MNM_BUY_OPEN_ORDER_VALUE_LIMIT As Integer = 64258
    Public Const MNM_SELL_OPEN_ORDER_VALUE_LIMIT As Integer = 64259
    Public Const MNM_OPEN_ORDER_VALUE_LIMIT As Integer = 64260

    Public Const MNM_MTOM_SQROFF_PRCNT_WARN As Integer = 64264
    Public Const MNM_RMS_ND_FLAG As Integer = 64282
    Public Const MNM_RMS_SCRIP_GROUP As Integer = 64283
    Public Const MNM_RMS_SCRIP_GROUP_EXPO_LIMIT As Integer = 64284
    Public Const MNM_RMS_SCRIP_GROUP_POSITION_LIMIT As Integer = 64285
    Public Const MNM_RMS_COLLATERAL As Integer = 64286
    Public Const MNM_RMS_PAY_IN_AMNT As Integer = 64287

    Public Const MNM_INTRINSIC_PERCENTAGE_LIMIT As Integer = 64291
    Public Const MNM_USER_POSITION_LIMIT As Integer = 64295
    Public Const MNM_COLLATERAL_QTY As Integer = 64297
    Public Const MNM_CNC_BROKERAGE As Integer = 64298
    Public Const MNM_HOLDINGS_UPDATE_QTY As Integer = 64300
    Public Const MNM_COLLATERAL_UPDATE_QTY As Integer = 64301
    Public Const MNM_NOTIONAL_CASH As Integer = 64302

    ''' <summary>
    ''' Margin factors pair NRML then MIS: cash at 64308 and 64309, F&amp;O at 64310 and 64311,
    ''' stock at 64367 and 64368, index at 64369 and 64370, commodity at 64445 and 64446.
    ''' </summary>
    Public Const MNM_NRML_CASH_MARGIN_FACTOR As Integer = 64308
    Public Const MNM_MIS_CASH_MARGIN_FACTOR As Integer = 64309

    Public Const MNM_NRML_FO_MARGIN_FACTOR As Integer = 64310
    Public Const MNM_MIS_FO_MARGIN_FACTOR As Integer = 64311

    Public Const MNM_REMARKS_TEXT As Integer = 64312
    Public Const MNM_REMARKS_AMOUNT As Integer = 64313
    Public Const MNM_CNC_MARGIN_FACTOR As Integer = 64316
    Public Const MNM_COLLATERAL_CAP As Integer = 64324
    Public Const MNM_INDEX_PERCENTAGE_LIMIT As Integer = 64325
    Public Const MNM_EXPOSURE_DERIVATIVE_LIMIT As Integer = 64326
    Public Const MNM_RMS_CASH_COLLATERAL_RATIO As Integer = 64327
    Public Const MNM_MAX_BRANCH_ADHOC_TO_CLIENT As Integer = 64328
    Public Const MNM_MARGIN_SQROFF_PRCNT_WARN As Integer = 64329
    Public Const MNM_MIN_ORDER_VALUE_LIMIT As Integer = 64330
    Public Const MNM_CNC_SELL_CREDIT_PERCENTAGE As Integer = 64335
    Public Const MNM_MARGIN_MAINTENANCE_WARNING_PRCNT As Integer = 64336
    Public Const MNM_MARGIN_MAINTENANCE_WARNING_PRCNT_INC As Integer = 64337
    Public Const MNM_MIN_QUANTITY_LIMIT As Integer = 64338

    Public Const MNM_COVER_ORDER_CASH_FACTOR As Integer = 64350

    ''' <summary>
    ''' The maximum order limits pair quantity then value per segment: cash at 64361 and 64362,
    ''' F&amp;O at 64363 and 64364, commodity at 64365 and 64366. Currency uses 41051 and 41052.
    ''' </summary>
    Public Const MNM_CASH_MAX_ORD_QTY As Integer = 64361
    Public Const MNM_CASH_MAX_ORD_VALUE As Integer = 64362
    Public Const MNM_FO_MAX_ORD_QTY As Integer = 64363
    Public Const MNM_FO_MAX_ORD_VALUE As Integer = 64364
    Public Const MNM_COM_MAX_ORD_QTY As Integer = 64365
    Public Const MNM_COM_MAX_ORD_VALUE As Integer = 64366

    Public Const MNM_NRML_STOCK_MARGIN_FACTOR As Integer = 64367
    Public Const MNM_MIS_STOCK_MARGIN_FACTOR As Integer = 64368
    Public Const MNM_NRML_INDEX_MARGIN_FACTOR As Integer = 64369
    Public Const MNM_MIS_INDEX_MARGIN_FACTOR As Integer = 64370

    Public Const MNM_CNC_BUY_FACTOR As Integer = 64371
    Public Const MNM_FO_ASSIGNED_BASKET_NAME As Integer = 64403

    Public Const MNM_PREMIUM_MARGIN_FACTOR As Integer = 64404

    ''' <summary>
    ''' The brokerage triples run NRML, MIS, CO: cash at 64405–64407, F&amp;O at 64408–64410,
    ''' commodity at 64411–64413.
    ''' </summary>
    Public Const MNM_CASH_NRML_BROKERAGE_PERCENTAGE As Integer = 64405
    Public Const MNM_CASH_MIS_BROKERAGE_PERCENTAGE As Integer = 64406
    Public Const MNM_CASH_CO_BROKERAGE_PERCENTAGE As Integer = 64407

    Public Const MNM_FO_NRML_BROKERAGE_PERCENTAGE As Integer = 64408
    Public Const MNM_FO_MIS_BROKERAGE_PERCENTAGE As Integer = 64409
    Public Const MNM_FO_CO_BROKERAGE_PERCENTAGE As Integer = 64410

    Public Const MNM_COM_NRML_BROKERAGE_PERCENTAGE As Integer = 64411
    Public Const MNM_COM_MIS_BROKERAGE_PERCENTAGE As Integer = 64412
    Public Const MNM_COM_CO_BROKERAGE_PERCENTAGE As Integer = 64413

    Public Const MNM_FO_RESTRICTED_BASKET_NAME As Integer = 64416

    ''' <summary>
    ''' The limits run buy-fut, buy-opt, sell-fut, sell-opt, while the multipliers at 64431–64434
    ''' run buy-fut, sell-fut, buy-opt, sell-opt. Mapping a limit to its multiplier therefore needs
    ''' a per-name match, not an offset.
    ''' </summary>
    Public Const MNM_BUY_EXP_FUT_LIMIT As Integer = 64422
    Public Const MNM_BUY_EXP_OPT_LIMIT As Integer = 64423
    Public Const MNM_SELL_EXP_FUT_LIMIT As Integer = 64424
    Public Const MNM_SELL_EXP_OPT_LIMIT As Integer = 64425

    Public Const MNM_BUY_EXPO_FUT_MULT As Integer = 64431
    Public Const MNM_SELL_EXPO_FUT_MULT As Integer = 64432
    Public Const MNM_BUY_EXPO_OPT_MULT As Integer = 64433
    Public Const MNM_SELL_EXPO_OPT_MULT As Integer = 64434

    ''' <summary>
    ''' The BTST fields sit together at 64435–64439, but their non-BTST counterparts (64297, 64172,
    ''' 64170, 64171, 59351) are spread out, so no offset links the two sets.
    ''' </summary>
    Public Const MNM_BTST_COLLATERAL_QTY As Integer = 64435
    Public Const MNM_BTST_HAIR_CUT As Integer = 64436

    Public Const MNM_BTST_IS_COLLATERAL_IND As Integer = 64437
    Public Const MNM_BTST_CLPRICE_OR_LTRATE_IND As Integer = 64438
    Public Const MNM_BTST_CLOSE_PRICE As Integer = 64439

    Public Const MNM_MAX_COLLATERAL_VALUE As Integer = 64444
    Public Const MNM_NRML_COM_MARGIN_FACTOR As Integer = 64445
    Public Const MNM_MIS_COM_MARGIN_FACTOR As Integer = 64446
    Public Const MNM_BRANCH_ADHOC_FACTOR As Integer = 64459
    ''' <summary>
    ''' The withheld quantities are adjacent (64461, 64462), while MNM_WITHHELD_HAIRCUT is 41483.
    ''' </summary>
    Public Const MNM_WITHHELD_HOLDING_QTY As Integer = 64461
    Public Const MNM_WITHHELD_COLLATERAL_QTY As Integer = 64462

    ''' <summary>
    ''' The order here is cash NRML, cash MIS, cash CNC, F&amp;O NRML, F&amp;O MIS, commodity NRML,
    ''' commodity MIS. This is the same order as the _MULT numbers 41251–41257.
    ''' </summary>
    Public Const MNM_CASH_NRML_ADHOC_MARGIN As Integer = 64464
    Public Const MNM_CASH_MIS_ADHOC_MARGIN As Integer = 64465
    Public Const MNM_CASH_CNC_ADHOC_MARGIN As Integer = 64466
    Public Const MNM_FO_NRML_ADHOC_MARGIN As Integer = 64467
    Public Const MNM_FO_MIS_ADHOC_MARGIN As Integer = 64468
    Public Const MNM_COM_NRML_ADHOC_MARGIN As Integer = 64469
    Public Const MNM_COM_MIS_ADHOC_MARGIN As Integer = 64470

    ''' <summary>
    ''' Leg-2 instrument fields use 64503 and 64506–64510, and the leg-3 group is at 64546.
    ''' </summary>
    Public Const MNM_TRADING_SYMBOL_LEG_2 As Integer = 64503
    Public Const MNM_INSTRUMENT_NAME_LEG_2 As Integer = 64506
    Public Const MNM_EXPIRY_DATE_LEG_2 As Integer = 64507

    Public Const MNM_SYMBOL_NAME_LEG_2 As Integer = 64508
    Public Const MNM_STRIKE_PRICE_LEG_2 As Integer = 64509
    Public Const MNM_OPTION_TYPE_LEG_2 As Integer = 64510

    Public Const MNM_GROUP_LEG_3 As Integer = 64546
    Public Const MNM_RISK_STRATEGY_CODE As Integer = 64621
    ''' <summary>
    ''' Pending modify quantity and price are adjacent (64625, 64626).
    ''' </summary>
    Public Const MNM_MODIFY_PENDING_QTY As Integer = 64625
    Public Const MNM_MODIFY_PENDING_PRICE As Integer = 64626


    Public Const MNM_LOWER_TRIGGER_PERCENTAGE As Integer = 64629
    Public Const MNM_TRIGGER_PERCENTAGE As Integer = 64630

    Public Const MNM_ACCOUNT_TYPE_SHORTCODE As Integer = 64636
    Public Const MNM_FILL_LEG As Integer = 64650
    Public Const MNM_FIX_PRICE_TYPE As Integer = 64651
    Public Const MNM_UNIQUE_FILL_ID As Integer = 64653
    Public Const MNM_ORDER_STATUS As Integer = 64655


    ''' <summary>
    ''' The exchange product codes are consecutive from 64700 to 64707.
    ''' </summary>
    Public Const MNM_NSE_PCODE As Integer = 64700
    Public Const MNM_NFO_PCODE As Integer = 64701
    Public Const MNM_NCDEX_PCODE As Integer = 64702
    Public Const MNM_BSE_PCODE As Integer = 64703
    Public Const MNM_MCX_PCODE As Integer = 64704
    Public Const MNM_BFO_PCODE As Integer = 64705
    Public Const MNM_CDS_PCODE As Integer = 64706
    Public Const MNM_ICEX_PCODE As Integer = 64707

    Public Const MNM_FIRM_ORDERS_ENABLED As Integer = 64710
    Public Const MNM_DEFAULT_MW As Integer = 64715
    Public Const MNM_CMEMX_PCODE As Integer = 64729

    'Price Codes''
    Public Const MNM_SLBM_PCODE As Integer = 64731
    Public Const MNM_NSEIPO_PCODE As Integer = 64732
    Public Const MNM_MCXSX_PCODE As Integer = 64733
    Public Const MNM_MCX_CM_PCODE As Integer = 64734
    Public Const MNM_MCX_CMFO_PCODE As Integer = 64735

    Public Const MNM_BCD_PCODE As Integer = 64737
    Public Const MNM_BSEIPO_PCODE As Integer = 64739
    Public Const MNM_EXCH_ORDER_UPDATE_TIME As Integer = 64750

    Public Const MNM_ORDER_SOURCE As Integer = 64756
    Public Const MNM_USERS_EXECUTING_BROKER As Integer = 64765

    ''' <summary>
    ''' See the fill fields at 54041: each carry-forward number is the fill number plus 10729.
    ''' </summary>
    Public Const MNM_CF_BUY_QTY As Integer = 64770
    Public Const MNM_CF_SELL_QTY As Integer = 64771
    Public Const MNM_CF_BUY_AMOUNT As Integer = 64772
    Public Const MNM_CF_SELL_AMOUNT As Integer = 64773

    Public Const MNM_SOR_ENABLED As Integer = 64807
    Public Const MNM_NEST_ACTION As Integer = 64815

    Public Const MNM_FOLIO_NUMBER As Integer = 64826
    Public Const MNM_KYC As Integer = 64827

    ''' <summary>
    ''' The NEFT code is at 64832 and the RTGS code at 64839, with the account and payment settings
    ''' between them.
    ''' </summary>
    Public Const MNM_NEFT_CODE As Integer = 64832
    Public Const MNM_TAX_STATUS As Integer = 64833
    Public Const MNM_ACCOUNT_OPERATING_MODE As Integer = 64834
    Public Const MNM_ACCOUNT_STATEMENT As Integer = 64835
    Public Const MNM_PAYMENT_MODE As Integer = 64836
    Public Const MNM_RTGS_CODE As Integer = 64839

    ''' <summary>
    ''' The exchange-account order (NSE, BSE, NFO, NCDEX, MCX, BFO, CDS) differs from the
    ''' product-code order at 64700 (NSE, NFO, NCDEX, BSE, ...). A fixed offset of 140 matches only
    ''' some exchanges; for example NSE 64700 + 140 = 64840 holds, but BSE 64703 + 140 is 64843, the
    ''' NCDEX account.
    ''' </summary>
    Public Const MNM_NSE_EXCH_ACCOUNT As Integer = 64840
    Public Const MNM_BSE_EXCH_ACCOUNT As Integer = 64841
    Public Const MNM_NFO_EXCH_ACCOUNT As Integer = 64842
    Public Const MNM_NCDEX_EXCH_ACCOUNT As Integer = 64843
    Public Const MNM_MCX_EXCH_ACCOUNT As Integer = 64844
    Public Const MNM_BFO_EXCH_ACCOUNT As Integer = 64845
    Public Const MNM_CDS_EXCH_ACCOUNT As Integer = 64846

    Public Const MNM_MCX_SX_EXCH_ACCOUNT As Integer = 64852

    ''' <summary>
    ''' The numbered account names are the matching numbered ids plus 3; for example 64861 + 3 =
    ''' 64864, which is MNM_ACCOUNT_NAME_2. These are separate from MNM_ACCOUNT_ID 54001 and
    ''' MNM_ACCOUNT_NAME 54002.
    ''' </summary>
    Public Const MNM_ACCOUNT_ID_1 As Integer = 64860
    Public Const MNM_ACCOUNT_ID_2 As Integer = 64861
    Public Const MNM_ACCOUNT_ID_3 As Integer = 64862

    Public Const MNM_ACCOUNT_NAME_1 As Integer = 64863
    Public Const MNM_ACCOUNT_NAME_2 As Integer = 64864
    Public Const MNM_ACCOUNT_NAME_3 As Integer = 64865

    ''' <summary>
    ''' The numbered PAN fields (64867, 64868) do not follow the unnumbered MNM_PAN_NO (64916), so
    ''' they cannot be computed from it.
    ''' </summary>
    Public Const MNM_PAN_NO_2 As Integer = 64867
    Public Const MNM_PAN_NO_3 As Integer = 64868

    Public Const MNM_FATHERS_NAME As Integer = 64901
    Public Const MNM_GENDER As Integer = 64902
    Public Const MNM_DOB As Integer = 64903

    ''' <summary>
    ''' 64910 is shared by MNM_BANK_ID and MNM_SERVICE_ID, and 64911 by MNM_BANK_NAME and
    ''' MNM_SERVICE_NAME.
    ''' </summary>
    Public Const MNM_BANK_ID As Integer = 64910
    Public Const MNM_SERVICE_ID As Integer = 64910

    Public Const MNM_BANK_NAME As Integer = 64911
    Public Const MNM_SERVICE_NAME As Integer = 64911

    Public Const MNM_BRANCH_TYPE As Integer = 64912
    Public Const MNM_BANK_CUSTOMER_ID As Integer = 64913
    Public Const MNM_BANK_ACCOUNT_TYPE As Integer = 64914
    Public Const MNM_ACCOUNT_CUST_ID As Integer = 64915
    Public Const MNM_PAN_NO As Integer = 64916
    Public Const MNM_OCCUPATION As Integer = 64919

    Public Const MNM_DP_ID As Integer = 64921
    Public Const MNM_DP_NAME As Integer = 64922
    Public Const MNM_GUARDIAN_NAME As Integer = 64923
    Public Const MNM_COMPANY_ID As Integer = 64926
    Public Const MNM_COMPANY_NAME As Integer = 64927
    Public Const MNM_CHEQUE_PAYABLE As Integer = 64928
    Public Const MNM_CHEQUE_BRANCH As Integer = 64929

    Public Const MNM_IP_DETAILS As Integer = 64931
    Public Const MNM_DOB_ACCOUNT As Integer = 64935
    Public Const MNM_GUARDIAN_PAN_NO As Integer = 64949
    Public Const MNM_OFFICE_ADDRESS As Integer = 64950
    Public Const MNM_RESIDENCE_PHONE As Integer = 64951
    Public Const MNM_OFFICE_PHONE As Integer = 64952

    ''' <summary>
    ''' For the numbered banks, name, branch name, account number and address are consecutive: bank
    ''' 2 at 64956–64959 and bank 3 at 64961–64964. The branch names for banks 2 and 3 are declared
    ''' further down.
    ''' </summary>
    Public Const MNM_BANK_ACCOUNT_NO As Integer = 64953
    Public Const MNM_BANK_ADDRESS As Integer = 64954
    Public Const MNM_MICR_NO As Integer = 64955
    Public Const MNM_BANK_NAME_2 As Integer = 64956
    Public Const MNM_BANK_ACCOUNT_NO_2 As Integer = 64958
    Public Const MNM_BANK_ADDRESS_2 As Integer = 64959
    Public Const MNM_BANK_NAME_3 As Integer = 64961
    Public Const MNM_BANK_ACCOUNT_NO_3 As Integer = 64963
    Public Const MNM_BANK_ADDRESS_3 As Integer = 64964

    ''' <summary>
    ''' The numbered DP account fields are not evenly spaced (64966, then 64973, 64974,
    ''' 64976–64978), so the number for index n cannot be computed.
    ''' </summary>
    Public Const MNM_DP_ACCOUNT_NUMBER As Integer = 64966
    Public Const MNM_DP_ACCOUNT_NUMBER_2 As Integer = 64973
    Public Const MNM_DP_ACCOUNT_NUMBER_3 As Integer = 64974
    Public Const MNM_DP_ACCOUNT_NUMBER_4 As Integer = 64976
    Public Const MNM_DP_ACCOUNT_NUMBER_5 As Integer = 64977
    Public Const MNM_DP_ACCOUNT_NUMBER_6 As Integer = 64978

    Public Const MNM_DEPOSITORY As Integer = 64967
    Public Const MNM_DP_TYPE As Integer = 64968
    Public Const MNM_BANK_BRANCH_NAME As Integer = 64969
    Public Const MNM_FROM_ACCOUNT_ID As Integer = 64970

    ''' <summary>
    ''' Banks 4, 5 and 6 keep the name, branch, account, address order at 64979–64982, 64990–64993
    ''' and 64995–64998.
    ''' </summary>
    Public Const MNM_BANK_NAME_4 As Integer = 64979
    Public Const MNM_BANK_BRANCH_NAME_4 As Integer = 64980
    Public Const MNM_BANK_ACCOUNT_NO_4 As Integer = 64981
    Public Const MNM_BANK_ADDRESS_4 As Integer = 64982

    Public Const MNM_BANK_NAME_5 As Integer = 64990
    Public Const MNM_BANK_BRANCH_NAME_5 As Integer = 64991
    Public Const MNM_BANK_ACCOUNT_NO_5 As Integer = 64992
    Public Const MNM_BANK_ADDRESS_5 As Integer = 64993

    Public Const MNM_BANK_NAME_6 As Integer = 64995
    Public Const MNM_BANK_BRANCH_NAME_6 As Integer = 64996
    Public Const MNM_BANK_ACCOUNT_NO_6 As Integer = 64997
    Public Const MNM_BANK_ADDRESS_6 As Integer = 64998

    ''' <summary>
    ''' These fill 64957 and 64962, completing the four-field runs for banks 2 and 3.
    ''' </summary>
    Public Const MNM_BANK_BRANCH_NAME_2 As Integer = 64957
    Public Const MNM_BANK_BRANCH_NAME_3 As Integer = 64962


    ''' <summary>
    ''' Each count is followed by its seconds value one higher: X at 11221 and 11222, Y at 11223 and
    ''' 11224, Z at 11225 and 11226.
    ''' </summary>
    Public Const MNM_X_COUNT As Integer = 11221
    Public Const MNM_X_SECONDS As Integer = 11222

    Public Const MNM_Y_COUNT As Integer = 11223
    Public Const MNM_Y_SECONDS As Integer = 11224

    Public Const MNM_Z_COUNT As Integer = 11225
    Public Const MNM_Z_SECONDS As Integer = 11226

    ' OFS constants
    Public Const MNM_OFS_DATE As Integer = 107
    ''' <summary>
    ''' The OFS names reuse numbers from the general list. 107 is also MNM_ISSUE_DATE, 55 is
    ''' MNM_LOT_SIZE, 10027 is MNM_COMPONENT_MULTIPLIER, 10303 is MNM_STATUS, 13004 is MNM_COMMENTS
    ''' and 10046 is MNM_ADDRESS. What the number means therefore depends on the message it arrives
    ''' in.
    ''' </summary>
    Public Const MNM_OFS_ISSUE_SIZE As Integer = 55
    Public Const MNM_OFS_MIN_BID_AMT As Integer = 30024
    Public Const MNM_OFS_MULT_QTY As Integer = 10027
    Public Const MNM_OFS_IS_ENAM_CERT As Integer = 10303
    Public Const MNM_OFS_ISSUE_NOTES As Integer = 13004
    Public Const MNM_OFS_PROSPECTUS_URL As Integer = 10046
    ''' <summary>
    ''' The start and end application numbers share 40001 and 40002 with MNM_MIS_START_DATE and
    ''' MNM_MIS_END_DATE.
    ''' </summary>
    Public Const MNM_OFS_START_APP_NO As Integer = 40001
    Public Const MNM_OFS_END_APP_NO As Integer = 40002
    ''' <summary>
    ''' 67 is also MNM_EXPIRATION_DATE, and 66 below is also MNM_STRIKE_PRICE.
    ''' </summary>
    Public Const MNM_OFS_CLOSE_TYPE As Integer = 67
    ''' <summary>
    ''' 54009 does not coincide with any other name in this module, and neither do 12019, 12020,
    ''' 55460 or 55461 below.
    ''' </summary>
    Public Const MNM_OFS_RETAIL_LIMIT As Integer = 54009
    Public Const MNM_OFS_NON_INST_LIMIT As Integer = 64211
    Public Const MNM_OFS_IPO_PARTIAL_PRICE As Integer = 66
    Public Const MNM_OFS_IPO_DISC_PERC As Integer = 12019
    ''' <summary>
    ''' The cheque number range bounds are adjacent, start at 55460 and end at 55461.
    ''' </summary>
    Public Const MNM_OFS_CHQ_NO_RANGE_START As Integer = 55460
    Public Const MNM_OFS_CHQ_NO_RANGE_END As Integer = 55461
    Public Const MNM_OFS_DISC_VP As Integer = 12020


End Module
End Namespace
