/*
 * Defines the numeric ids that tag fields in messages, together with the bounds that
 * OMField.OMsetFieldId enforces. Every id is a compile-time constant, so code in other assemblies
 * keeps the old value until it is rebuilt. The reserved block 32000 to 32767 sits inside the full
 * 0 to 65535 range. The declared ids fall into groups of nearby numbers, such as device settings
 * near 10000, peer details near 30100 and traffic counters from 60100 up.
 */
namespace com.prideren.omne.om
{
  public class OMFieldIds
  {
    /// <summary>
    /// Inclusive lower bound of a field id; OMField rejects anything smaller with BAD_INPUT_ERROR.
    /// </summary>
    public const int MNM_MIN_FIELD_ID								=	0;
    /// <summary>
    /// Inclusive upper bound, the largest value an unsigned 16-bit number can hold.
    /// </summary>
    public const int MNM_MAX_FIELD_ID								=	65535;
    /// <summary>
    /// Both reserved bounds are inclusive, giving 768 ids from 32000 through 32767.
    /// </summary>
    public const int MNM_RSVD_MNM_MIN								=	32000;
    public const int MNM_RSVD_MNM_MAX								=	32767;

    /// <summary>
    /// Shares the value 0 with MNM_MIN_FIELD_ID, so the request field is the lowest id OMField
    /// accepts.
    /// </summary>
    public const int MNM_REQUEST								=	0;

    /// <summary>
    /// Named as a maximum length rather than a field id, though its value 31207 also falls in the
    /// application range.
    /// </summary>
    public const int MNM_BUFFER_LOGICAL_MAX_LEN						=	31207;



    //
    // Fields 32000-32767 are reserved for infrastructure and operational use.  The
    // following list specifies the current values, but clients should refer to the
    // symbolic definitions in case they change.
    //

    public const int MNM_FINGERPRINT							=	32747;
    /// <summary>
    /// These reserved ids run up to MNM_RESPONSE at 32767, the top of the reserved block; 32748,
    /// 32759 and 32763 are not assigned in this list.
    /// </summary>
    public const int MNM_INFRASTRUCTURE_MSG						=	32749;
    public const int MNM_NODE_PROCESS							=	32750;
    public const int MNM_NEUTRINO							=	32751;
    public const int MNM_TIMESTAMP							=	32752;
    public const int MNM_REQUEST_TIME							=	32753;
    public const int MNM_LINGER								=	32754;
    public const int MNM_SAMPLE_COUNT							=	32755;
    public const int MNM_HOT_SPARE_GROUP						=	32756;
    public const int MNM_HOP_COUNT							=	32757;
    public const int MNM_REQUEST_KEY							=	32758;
    public const int MNM_USER_MSG								=	32760;
    public const int MNM_SYSTEM_MSG							=	32761;
    public const int MNM_FIELD_LIST							=	32762;
    public const int MNM_REQUEST_HANDLER_RESPONSE_CODE				=	32764;
    public const int MNM_RESPONSE_LANG							=	32765;
    public const int MNM_RESPONSE_CODE							=	32766;
    /// <summary>
    /// Equal to MNM_RSVD_MNM_MAX, so no reserved id can be added above it.
    /// </summary>
    public const int MNM_RESPONSE								=	32767;



    //
    // The following list is a subset of the set of used field IDs.  Clients should
    // either require these files, or otherwise create symbolic definitions for their
    // use.  The range 0-31999 is reserved for applications and domain-specific use.
    //

    public const int MNM_ADDRESS							=	10046;
    /// <summary>
    /// Declarations below are not in numeric order (20000 precedes 10000), and C# allows two
    /// constants with one value, so search for a value before adding an id to avoid a silent clash.
    /// </summary>
    public const int MNM_HELP								=	20000;
    public const int MNM_TEXT								=	20008;
    /// <summary>
    /// Ids 10000 to 10006 form an unbroken run of device settings; 10007, 10008, 10010 and 10011
    /// are unassigned.
    /// </summary>
    public const int MNM_DEVICE_NAME							=	10000;
    public const int MNM_DEVICE_TYPE							=	10001;
    public const int MNM_DEVICE_AKA							=	10002;
    public const int MNM_DEVICE_RELATED_NAME						=	10003;
    public const int MNM_DEVICE_RECOVER_FREQUENCY						=	10004;
    public const int MNM_DEVICE_OPEN_ROUTINE_NAME						=	10005;
    public const int MNM_DEVICE_SERVICE_ROUTINE_NAME					=	10006;
    public const int MNM_IO_EXEC_QUANTUM						=	10009;
    public const int MNM_TM_EXEC_FREQUENCY						=	10012;
    public const int MNM_ENC_NAME							=	10013;
    public const int MNM_LEX_REF								=	10016;
    public const int MNM_PAGE_ROUTINE_NAME						=	10017;
    public const int MNM_HELP_FMT								=	10018;
    public const int MNM_PERMISSION_LEVEL						=	10019;
    public const int MNM_TBL_NAME							=	10020;
    /// <summary>
    /// 10025 and 10039 stand alone; 10044 to 10046 close the 10000-range settings before the
    /// category ids at 10122.
    /// </summary>
    public const int MNM_RULE								= 	10025;
    public const int MNM_PHYSICAL_DEVICE_NAME						=	10039;
    public const int MNM_IO_BLOCKING_MODE						=	10044;
    public const int MNM_DOMAIN_NAME							=	10045;
    public const int MNM_DEVICE_CATEGORY							=	10122;
    public const int MNM_PROCESS_CATEGORY						=	10123;
    /// <summary>
    /// The finish-open and start-close routine names sit apart from the open and service routine
    /// names at 10005 and 10006.
    /// </summary>
    public const int MNM_FINISH_OPEN_ROUTINE_NAME					=	10503;
    public const int MNM_START_CLOSE_ROUTINE_NAME						=	10504;
    public const int MNM_GROUP_NAME							=	10609;
    public const int MNM_TIME								=	10616;
    public const int MNM_REPORT_TYPE							=	20001;
    public const int MNM_HOST_ADDRESS							=	20014;
    public const int MNM_OMNECHANNEL_NAME							=	23000;
    public const int MNM_OMNESTREAMENGINE_NAME						=	23001;
    public const int MNM_GENERIC_PARAMETER							=	24000;
    /// <summary>
    /// From 30100 through 30110 each id describes the peer end of a connection, one value per item
    /// with no gaps.
    /// </summary>
    public const int MNM_APPLICATION_NAME							=	30002;
    public const int MNM_UNIQUE_NAME							=	30003;
    public const int MNM_PEER_UNIQUE_NAME						=	30100;
    public const int MNM_PEER_HOST_NAME						=	30101;
    public const int MNM_PEER_HOST_ADDRESS						=	30102;
    public const int MNM_PEER_PROC_NAME						=	30103;
    public const int MNM_PEER_LOCAL_ADDRESS						=	30104;
    public const int MNM_PEER_PEER_ADDRESS						=	30105;
    public const int MNM_PEER_LOCAL_PORT						=	30106;
    public const int MNM_PEER_PEER_PORT						=	30107;
    public const int MNM_PEER_PROCESS_ID						=	30108;
    public const int MNM_PEER_START_TIME						=	30109;
    public const int MNM_PEER_DEVICE_PRIVATE_NAME					=	30110;
    /// <summary>
    /// Process identity ids start at 31001, and the 31200 run adds process counts and start times.
    /// </summary>
    public const int MNM_PROCESS_NAME							=	31001;
    public const int MNM_PROCESS_ID							=	31002;
    public const int MNM_USER								=	31003;
    public const int MNM_HOSTNAME							=	31004;
    public const int MNM_LOG_MSG_GMT							=	31013;
    public const int MNM_ENVIRONMENT_VARIABLE						=	31100;
    public const int MNM_ENVIRONMENT_VALUE						=	31101;
    public const int MNM_PARENT_PROCESS_ID						=	31200;
    public const int MNM_DEVICE_COUNT							=	31201;
    public const int MNM_ENCYCLOPEDIA_COUNT						=	31202;
    public const int MNM_PROCESS_START_DATE						=	31203;
    public const int MNM_PROCESS_START_TIME						=	31204;
    /// <summary>
    /// 31210 to 31213 pair input and output buffer figures: even ids are input, odd ids are output.
    /// </summary>
    public const int MNM_INPUT_BUFFER_BYTES_BEHIND					=	31210;
    public const int MNM_OUTPUT_BUFFER_BYTES_BEHIND					=	31211;
    public const int MNM_INPUT_BUFFER_PHYSICAL_LEN						=	31212;
    public const int MNM_OUTPUT_BUFFER_PHYSICAL_LEN					=	31213;
    /// <summary>
    /// 31220 to 31227 describe connection and reset timing, with 31223 and 31224 splitting a GMT
    /// reset moment into date and time.
    /// </summary>
    public const int MNM_CONNECT_DATE							=	31220;
    public const int MNM_CONNECT_TIME							=	31221;
    public const int MNM_RESET_TIME_SECS_SINCE_BOE					=	31222;
    public const int MNM_RESET_TIME_GMT_DATE					=	31223;
    public const int MNM_RESET_TIME_GMT_TIME					=	31224;
    public const int MNM_READ_TIME							=	31225;
    public const int MNM_WRITE_TIME							=	31226;
    public const int MNM_SECONDS_ELAPSED_SINCE_LAST_RESET				=	31227;
    /// <summary>
    /// 31300 to 31303 hold state values for timers, devices, queues and external objects; 31400 to
    /// 31404 hold the I/O type and the input, output and recovery states.
    /// </summary>
    public const int MNM_TIMER_STATE							=	31300;
    public const int MNM_DEVICE_STATE							=	31301;
    public const int MNM_QUEUE_STATE							=	31302;
    public const int MNM_EXTERNAL_STATE							=	31303;
    public const int MNM_IO_TYPE								=	31400;
    public const int MNM_INPUT_STATE							=	31401;
    public const int MNM_OUTPUT_STATE							=	31402;
    public const int MNM_RECOVERY_INPUT_STATE						=	31403;
    public const int MNM_RECOVERY_OUTPUT_STATE						=	31404;
    public const int MNM_PEER_ADDRESS							=	31405;
    public const int MNM_LOCAL_ADDRESS							=	31406;
    public const int MNM_SAF_INPUT_MANAGER						=	31500;
    public const int MNM_SAF_OUTPUT_MANAGER						=	31501;
    /// <summary>
    /// Meter ids 31600 to 31604 run in one unbroken block, as do the I/O totals 31700 to 31707.
    /// </summary>
    public const int MNM_SERVICE_ROUTINE_METER						=	31600;
    public const int MNM_UNSERVICE_ROUTINE_METER						=	31601;
    public const int MNM_EXEC_QUANTUM_METER						=	31602;
    public const int MNM_NO_DATA_METER							=	31603;
    public const int MNM_TIMER_COUNT_METER						=	31604;
    public const int MNM_FLUSHES								=	31700;
    public const int MNM_BYTES_READ							=	31701;
    public const int MNM_LOGICAL_READS							=	31702;
    public const int MNM_PHYSICAL_READS							=	31703;
    public const int MNM_BYTES_WRITTEN							=	31704;
    public const int MNM_LOGICAL_WRITES						=	31705;
    public const int MNM_PHYSICAL_WRITES						=	31706;
    public const int MNM_SUBMITS								=	31707;
    /// <summary>
    /// 31802 stands alone; no other id in the 31800 range is declared.
    /// </summary>
    public const int MNM_OMNEVERSE_VERSION							=	31802;
    /// <summary>
    /// Ids from 42000 upward lie above the reserved block yet below MNM_MAX_FIELD_ID, so OMField
    /// accepts them.
    /// </summary>
    public const int MNM_CALLBACK								=	42000;
    public const int MNM_PACKAGE								=	42001;
    public const int MNM_IS_FULLY_QUALIFIED							=	42002;
    /// <summary>
    /// 46000 to 46002 split an expiry into year, month and date fields.
    /// </summary>
    public const int MNM_EXPIRY_YEAR							=	46000;
    public const int MNM_EXPIRY_MONTH							=	46001;
    public const int MNM_EXPIRY_DATE							=	46002;
    public const int MNM_CONTINUE_FLAG							=	46003;
    /// <summary>
    /// 50100 and 53005 stand alone, between the 46000 run and the 60100 counters.
    /// </summary>
    public const int MNM_SECONDS_SINCE_BOE							=	50100;
    public const int MNM_INDEX_FIELD							=	53005;

    /// <summary>
    /// Received-traffic counters run from 60100 to 60122, skipping 60116.
    /// </summary>
    public const int MNM_MESSAGES_RECEIVED							=	60100;
    public const int MNM_RESPONSES_RECEIVED						=	60101;
    public const int MNM_GOOD_RESPONSES_RECEIVED						=	60102;
    public const int MNM_BAD_RESPONSES_RECEIVED						=	60103;
    public const int MNM_REQUESTS_RECEIVED						=	60104;
    public const int MNM_GOOD_REQUESTS_RECEIVED						=	60105;
    public const int MNM_BAD_REQUESTS_RECEIVED						=	60106;
    public const int MNM_IMPLICIT_REQUESTS_RECEIVED					=	60107;
    public const int MNM_DATA_MESSAGES_RECEIVED						=	60108;
    public const int MNM_ACKS_RECEIVED							=	60109;
    public const int MNM_RESPONSES_LOCAL							=	60110;
    public const int MNM_QUIET_MODE_RESPONSES						=	60111;
    public const int MNM_QUIET_MODE_MESSAGES						=	60112;
    public const int MNM_BUFFERS_RECEIVED							=	60113;
    public const int MNM_BYTES_RECEIVED							=	60114;
    public const int MNM_DATA_MESSAGES_FORWARDED						=	60115;
    public const int MNM_GOOD_BUFFERS_RECEIVED						=	60117;
    public const int MNM_BAD_BUFFERS_RECEIVED						=	60118;
    public const int MNM_EMPTY_MESSAGES_RECEIVED						=	60119;
    public const int MNM_MESSAGES_CONSUMED						=	60120;
    public const int MNM_BYTES_CONSUMED							=	60121;
    public const int MNM_IMPLICIT_REQUESTS_SENT						=	60122;

    /// <summary>
    /// Per-second rates for received traffic. From 60200 to 60214 each rate id is its counter id
    /// plus 100 (60100 messages received gives 60200). From 60215 that offset no longer holds, as
    /// 60215 pairs with 60117.
    /// </summary>
    public const int MNM_MESSAGES_RECEIVED_PER_SEC					=	60200;
    public const int MNM_RESPONSES_RECEIVED_PER_SEC					=	60201;
    public const int MNM_GOOD_RESPONSES_RECEIVED_PER_SEC					=	60202;
    public const int MNM_BAD_RESPONSES_RECEIVED_PER_SEC					=	60203;
    public const int MNM_REQUESTS_RECEIVED_PER_SEC						=	60204;
    public const int MNM_GOOD_REQUESTS_RECEIVED_PER_SEC					=	60205;
    public const int MNM_BAD_REQUESTS_RECEIVED_PER_SEC					=	60206;
    public const int MNM_IMPLICIT_REQUESTS_RECEIVED_PER_SEC				=	60207;
    public const int MNM_DATA_MESSAGES_RECEIVED_PER_SEC				=	60208;
    public const int MNM_ACKS_RECEIVED_PER_SEC						=	60209;
    public const int MNM_RESPONSES_LOCAL_PER_SEC						=	60210;
    public const int MNM_QUIET_MODE_RESPONSES_PER_SEC					=	60211;
    public const int MNM_QUIET_MODE_MESSAGES_PER_SEC					=	60212;
    public const int MNM_BUFFERS_RECEIVED_PER_SEC						=	60213;
    public const int MNM_BYTES_RECEIVED_PER_SEC						=	60214;
    public const int MNM_GOOD_BUFFERS_RECEIVED_PER_SEC					=	60215;
    public const int MNM_BAD_BUFFERS_RECEIVED_PER_SEC					=	60216;
    public const int MNM_EMPTY_MESSAGES_RECEIVED_PER_SEC					=	60217;

    /// <summary>
    /// Sent-traffic counters and key-message counters share the 60300 block.
    /// </summary>
    public const int MNM_BUFFERS_SENT							=	60300;
    public const int MNM_MESSAGES_SENT							=	60301;
    public const int MNM_KEY_MESSAGES_RECEIVED						=	60302;
    public const int MNM_GOOD_KEY_MESSAGES_RECEIVED					=	60303;
    public const int MNM_BAD_KEY_MESSAGES_RECEIVED						=	60304;
    public const int MNM_MESSAGES_IGNORED							=	60305;
    /// <summary>
    /// 60306 and 60307 are per-buffer ratios and have no per-second rate in the 60400 block.
    /// </summary>
    public const int MNM_MESSAGES_PER_BUFFER						=	60306;
    public const int MNM_MESSAGES_SENT_PER_BUFFER						=	60307;
    public const int MNM_RESPONSES_SENT							=	60308;
    public const int MNM_GOOD_RESPONSES_SENT						=	60309;
    public const int MNM_BAD_RESPONSES_SENT						=	60310;
    public const int MNM_REQUESTS_SENT							=	60311;
    public const int MNM_GOOD_REQUESTS_SENT						=	60312;
    public const int MNM_BAD_REQUESTS_SENT						=	60313;
    public const int MNM_BYTES_SENT							=	60314;
    public const int MNM_EMPTY_MESSAGES_SENT						=	60315;
    public const int MNM_DATA_MESSAGES_SENT						=	60316;

    /// <summary>
    /// Rates 60400 to 60405 are their counters plus 100 (60300 buffers sent gives 60400). From
    /// 60406 the pairing shifts: 60406 responses sent pairs with 60308, and 60415 pairs with 60122.
    /// </summary>
    public const int MNM_BUFFERS_SENT_PER_SEC						=	60400;
    public const int MNM_MESSAGES_SENT_PER_SEC						=	60401;
    public const int MNM_KEY_MESSAGES_RECEIVED_PER_SEC					=	60402;
    public const int MNM_GOOD_KEY_MESSAGES_RECEIVED_PER_SEC				=	60403;
    public const int MNM_BAD_KEY_MESSAGES_RECEIVED_PER_SEC					=	60404;
    public const int MNM_MESSAGES_IGNORED_PER_SEC						=	60405;
    public const int MNM_RESPONSES_SENT_PER_SEC						=	60406;
    public const int MNM_GOOD_RESPONSES_SENT_PER_SEC					=	60407;
    public const int MNM_BAD_RESPONSES_SENT_PER_SEC					=	60408;
    public const int MNM_REQUESTS_SENT_PER_SEC						=	60409;
    public const int MNM_GOOD_REQUESTS_SENT_PER_SEC					=	60410;
    public const int MNM_BAD_REQUESTS_SENT_PER_SEC						=	60411;
    public const int MNM_BYTES_SENT_PER_SEC						=	60412;
    public const int MNM_EMPTY_MESSAGES_SENT_PER_SEC					=	60413;
    public const int MNM_DATA_MESSAGES_SENT_PER_SEC					=	60414;
    /// <summary>
    /// Last and highest declared id, still well inside MNM_MAX_FIELD_ID.
    /// </summary>
    public const int MNM_IMPLICIT_REQUESTS_SENT_PER_SEC					=	60415;
  }
}
