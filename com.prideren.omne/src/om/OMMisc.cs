/*
 * Holds process-wide state and helpers for the messaging runtime. A static constructor captures
 * the process id, name, category, user, host entry and a synchronous-response timeout from the
 * command line and environment, and getters and setters expose them. Big-endian converters pack
 * and unpack 2- and 4-byte integers in byte and char arrays, and the authentication helpers build
 * and check requests and replies in that same layout. Other helpers compose administrative NM
 * command messages, format dates and numbers, forward to a shared logger, and emulate unsetting
 * environment variables with a sentinel that the environment getter turns back into null. All
 * state lives in static fields, so every caller in the process sees and changes the same values.
 */
using System;
using System.Diagnostics;
using System.Runtime.InteropServices;
using System.Threading;
using System.Net;
using System.Text;
using System.Collections;
using System.Net.Sockets;
using System.Security;
using System.Globalization;

namespace com.prideren.omne.om
{
    /// <summary> A set of static utilities defined for OmneVerse. </summary>
    
    public class OMMisc
    {
        /// <summary>OMIODevice directions (OMTags INPUT_TAG, OUTPUT_TAG, IN_OUT_TAG).</summary>
        public const int OM_INDEV = OMTags.INPUT_TAG;
        public const int OM_OUTDEV = OMTags.OUTPUT_TAG;
        public const int OM_INOUTDEV = OMTags.IN_OUT_TAG;
        /// <summary>Client open modes (OMTags.IO_BLOCKING_MODE, IO_NON_BLOCKING_MODE).</summary>
        public const int OM_BLOCKING_IO = OMTags.BLOCKING;
        public const int OM_NON_BLOCKING_IO = OMTags.NON_BLOCKING;

        /// <summary>
        /// Starts as an empty list and is replaced whole by OMsetProcGroup, so a caller still
        /// holding the earlier list reference will not see the replacement.
        /// </summary>
        internal static ArrayList PRI_sProcGroup;
        internal static String PRI_sProcName;
        internal static String PRI_sCategory;
        internal static String PRI_sUserName;
        internal static String PRI_sProcId;
        /// <summary>
        /// Sentinel text that OMunsetEnv writes in place of removing a variable; OMgetEnv compares
        /// against this exact value to report the variable as absent, so both must read this one
        /// field.
        /// </summary>
        internal static String PRI_sUnsetEnvVal;
        /// <summary>
        /// Shared logger for OMlog, OMlogNet and OMcloseLog; while it is null those calls do
        /// nothing.
        /// </summary>
        internal static OMLogger PRI_oLogger;
        /// <summary>
        /// Read and written only inside the three statistics methods, each of which locks on the
        /// OMMisc type object.
        /// </summary>
        internal static bool PRI_bKeepStats = false;
        /// <summary>
        /// Kept parallel to PRI_sVersionList: the version of the component at index i sits at index
        /// i of the other list, and OMappendVersion adds or replaces entries in both at the same
        /// position.
        /// </summary>
        internal static ArrayList PRI_sComponentList;
        internal static ArrayList PRI_sVersionList;
        /// <summary>
        /// Milliseconds, although the environment variable that seeds it is given in seconds;
        /// defaults to 30000.
        /// </summary>
        internal static long PRI_lSynchTimeOut;
        /// <summary>
        /// Resolved once during type initialization; the host name and address getters read this
        /// entry and never resolve again.
        /// </summary>
        internal static IPHostEntry PRI_oHostEntry;

        // Environment variable set
        public static bool SetEnvironmentVariable(string sEnvName, string sEnvValue)
        { Environment.SetEnvironmentVariable(sEnvName, sEnvValue); return true; }

        /// <summary>
        /// Runs once, before the first use of any member, and fills every static field from the
        /// process, command line and environment. A non-numeric MML_SYNCH_TIMEOUT makes
        /// Convert.ToSingle throw FormatException, which reaches the first caller wrapped in a
        /// TypeInitializationException, after which the class cannot be used in that process.
        /// </summary>
        static OMMisc()
        {
            // Stored as text so that OMgetProcId and OMsetProcId both deal in strings.
            PRI_sProcId = Process.GetCurrentProcess().Id.ToString();
            PRI_oLogger = null;
            PRI_sProcGroup = new ArrayList();
            PRI_sComponentList = new ArrayList();
            PRI_sVersionList = new ArrayList();

            // GetCommandLineArgs puts the program name at index 0, and that element becomes the
            // default process name set further down.
            String[] args = Environment.GetCommandLineArgs();

            // initialize the unset env value
            PRI_sUnsetEnvVal = "This represents an empty environment variable value.";

            // initialize the synch time out
            String sTimeOut;
            // The variable holds seconds and may be fractional; when it is absent, the else branch
            // below sets the 30-second default instead.
            if ((sTimeOut = Environment.GetEnvironmentVariable("MML_SYNCH_TIMEOUT")) != null)
            {
                // Parsed as a float with the current culture's number format, then scaled to
                // milliseconds and truncated by the cast: "2.5" gives 2500, while "0.0004" gives
                // 0.4, which truncates to 0 and takes the error branch.
                float fTimeOut = Convert.ToSingle(sTimeOut);
                PRI_lSynchTimeOut = (long) (fTimeOut * 1000);

                // Zero, negative results and fractions below one millisecond lead to a message on
                // standard output and a call to Close on the current Process object.
                if (PRI_lSynchTimeOut <= 0)
                {
                    Console.Out.WriteLine("The MML_SYNCH_TIMEOUT property was set to the invalid value "
                            + sTimeOut + ".\nPlease contact appropriate personnel"
                            + " or contact Prideren Technologies Inc., at www.prideren.com.");

                    Process.GetCurrentProcess().Close();
                }
            }
            else
            {
                //30 seconds
                PRI_lSynchTimeOut = 30000;
            }

            // set the proc name
            PRI_sProcName = args[0];

            // Falls back to the fixed default category both when the variable is missing and when
            // it is set to an empty string.
            PRI_sCategory = Environment.GetEnvironmentVariable("MML_PROCESS_CATEGORY");

            if (PRI_sCategory == null || PRI_sCategory.Equals(""))
            {
                PRI_sCategory = "OmneVerse.NET";
            }

            // get user name
            PRI_sUserName = Environment.GetEnvironmentVariable("USER");

            // User name is taken from the USER variable first, then from Environment.UserName,
            // then from OMTags.DEFAULT_USER_NAME, each step used only when the previous one
            // produced null or an empty string.
            if (PRI_sUserName == null || PRI_sUserName.Equals(""))
            {
                PRI_sUserName = Environment.UserName;

                if (PRI_sUserName == null || PRI_sUserName.Equals(""))
                {
                    PRI_sUserName = OMTags.DEFAULT_USER_NAME;
                }
            }

            // The entry holds the host name and its address list; OMgetHostAddress and
            // OMgetIPAddress both read element 0 of that list.
            try
            {
                PRI_oHostEntry = Dns.Resolve(Dns.GetHostName());
            }
            catch (SocketException ex)
            {
                // When resolution throws SocketException a fallback entry is built from the
                // machine name and the loopback address, so the host getters still have a name and
                // one address to return.
                PRI_oHostEntry = new IPHostEntry();
                PRI_oHostEntry.HostName = Environment.MachineName;
                PRI_oHostEntry.AddressList = new IPAddress[] { IPAddress.Loopback };
                Process.GetCurrentProcess().Close();
            }
        }

        // convert util  

        /// <summary> convert an integer to a byte array </summary>
        public static byte[] OMconvertIntToBytes(int iIn)  
        {
            // Big-endian: the most significant byte lands at index 0. For 0x01020304 the result is
            // {0x01, 0x02, 0x03, 0x04}; for -1 it is four 0xFF bytes, because the right shift on
            // an int copies the sign bit and each step keeps only the low 8 bits.
            byte[] ayRack = new byte[4];
            ayRack[3] = (byte)(iIn & 0xFF);
            iIn >>= 8;
            ayRack[2] = (byte)(iIn & 0xFF);
            iIn >>= 8;
            ayRack[1] = (byte)(iIn & 0xFF);
            iIn >>= 8;
            ayRack[0] = (byte)(iIn & 0xFF);
            return ayRack;
        }
        
        /// <summary> convert an unsigned integer to a byte array </summary>
        public static byte[] OMconvertUIntToBytes(long lIn) {
            // Same layout as the int version, but the long parameter lets values up to 4294967295
            // be passed without going negative; bits above the lowest 32 never reach the array.
            // 4294967295 gives four 0xFF bytes.
            byte[] ayRack = new byte[4];
            ayRack[3] = (byte)(lIn & 0xFF);
            lIn >>= 8;
            ayRack[2] = (byte)(lIn & 0xFF);
            lIn >>= 8;
            ayRack[1] = (byte)(lIn & 0xFF);
            lIn >>= 8;
            ayRack[0] = (byte)(lIn & 0xFF);
            return ayRack;
        }
        /// <summary> convert an unsigned integer to a char array </summary>
        public static char[] OMconvertUIntToChars(long lIn) {
            // Each char holds one byte value in the range 0 to 255, in the same big-endian order
            // as the byte version, so casting each char back to byte recovers the packed integer.
            char[] acRack = new char[4];
            acRack[3] = (char)(lIn & 0xFF);
            lIn >>= 8;
            acRack[2] = (char)(lIn & 0xFF);
            lIn >>= 8;
            acRack[1] = (char)(lIn & 0xFF);
            lIn >>= 8;
            acRack[0] = (char)(lIn & 0xFF);
            return acRack;
        }
        
        /// <summary> convert an unsigned integer to a byte array </summary>
        public static void OMconvertUIntToBytes(byte[] ayRack, int iOffSet, long lIn) {
            // Writes four bytes into the caller's array at iOffSet through iOffSet + 3 without
            // allocating; an array too short for that range throws IndexOutOfRangeException before
            // all bytes are written.
            ayRack[iOffSet + 3] = (byte)(lIn & 0xFF);
            lIn >>= 8;
            ayRack[iOffSet + 2] = (byte)(lIn & 0xFF);
            lIn >>= 8;
            ayRack[iOffSet + 1] = (byte)(lIn & 0xFF);
            lIn >>= 8;
            ayRack[iOffSet] = (byte)(lIn & 0xFF);
        }

        /// <summary> convert an unsigned integer to a char array </summary>
        public static void OMconvertUIntToChars(char[] acRack, int iOffSet, long lIn) {
            // Char counterpart of the offset byte writer: same order, same four slots from
            // iOffSet, and each char receives a value from 0 to 255.
            acRack[iOffSet + 3] = (char)(lIn & 0xFF);
            lIn >>= 8;
            acRack[iOffSet + 2] = (char)(lIn & 0xFF);
            lIn >>= 8;
            acRack[iOffSet + 1] = (char)(lIn & 0xFF);
            lIn >>= 8;
            acRack[iOffSet] = (char)(lIn & 0xFF);
        }

        /// <summary> convert a short to a byte array </summary>
        public static byte[] OMconvertShortToBytes(short hIn)  
        {
            // 0x1234 gives {0x12, 0x34}; -2 gives {0xFF, 0xFE}, since only the low byte of each
            // shifted value is kept.
            byte[] ayRack = new byte[2];
            ayRack[1] = (byte) (hIn & 0xFF);
            hIn >>= 8;
            ayRack[0] = (byte) (hIn & 0xFF);
            return ayRack;
        }
        
        /// <summary> convert a short to a byte array with offset</summary>
        public static void OMconvertShortToBytes(byte[] ayRack, int iOffSet, short hIn)  
        {
            // Writes the two bytes at iOffSet and iOffSet + 1 of the caller's array, high byte
            // first.
            ayRack[iOffSet + 1] = (byte) (hIn & 0xFF);
            hIn >>= 8;
            ayRack[iOffSet] = (byte) (hIn & 0xFF);
        }
        
        /// <summary> convert an unsigned short to a byte array </summary>
        public static byte[] OMconvertUShortToBytes(int iIn)  
        {
            // The int parameter carries values from 0 to 65535 and only its low 16 bits reach the
            // output: 300 gives {0x01, 0x2C} and 65535 gives {0xFF, 0xFF}. The cast to short after
            // the shift leaves the low byte that is kept unchanged.
            byte[] ayRack = new byte[2];
            ayRack[1] = (byte) (iIn & 0xFF);
            iIn = (short) (iIn >> 8);
            ayRack[0] = (byte) (iIn & 0xFF);
            return ayRack;
        }
        
        /// <summary> convert an unsigned short to a byte array with offset</summary>
        public static void OMconvertUShortToBytes(byte[] ayRack, int iOffSet, int iIn)  
        {
            // Offset form of the unsigned short writer; OMcreateAuthRequest relies on the
            // allocating form to build its length field in this same order.
            ayRack[iOffSet + 1] = (byte) (iIn & 0xFF);
            iIn = (short) (iIn >> 8);
            ayRack[iOffSet] = (byte) (iIn & 0xFF);
        }
        /// <summary>
        /// Reads the four bytes starting at index 0; OMconvertBytesToUInt and the short readers
        /// follow the same pattern of an index-0 overload calling the offset overload.
        /// </summary>
        public static int OMconvertBytesToInt(byte[] ayIn)  
        {
            return OMconvertBytesToInt(ayIn, 0);
        }
        
        public static long OMconvertBytesToUInt(byte[] ayIn)  
        {
            return OMconvertBytesToUInt(ayIn, 0);
        }
        
        /// <summary>
        /// Reverses OMconvertUIntToBytes and returns a long, so a leading byte of 0x80 or more
        /// stays positive. Because byte is unsigned, (b + 256) % 256 is just the byte value 0 to
        /// 255. Fewer than four bytes from iOffset raises BAD_INPUT_ERROR instead of an index
        /// exception.
        /// </summary>
        public static long OMconvertBytesToUInt(byte[] ayIn, int iOffset)  
        {
            long lConvert = 0;
            
            // do sanity check 
            if (ayIn.Length < 4 + iOffset)
            {
                throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, null, "OMconvertBytesToUInt");
            }
            
            // The cast to long comes before the shift, which keeps 0xFF shifted by 24 positive:
            // {0xFF, 0x00, 0x00, 0x01} gives 4278190081.
            lConvert += (long)((ayIn[iOffset] + 256) % 256) << 24;
            lConvert += (long)((ayIn[1 + iOffset] + 256) % 256) << 16;
            lConvert += (long)((ayIn[2 + iOffset] + 256) % 256) << 8;
            lConvert += ((ayIn[3 + iOffset] + 256) % 256);
            
            return lConvert;
        }
        
        /// <summary>
        /// Same length check and byte order as the unsigned reader, but the sum lives in an int, so
        /// a first byte of 0x80 or more makes the result negative: {0xFF, 0xFF, 0xFF, 0xFE} gives
        /// -2.
        /// </summary>
        public static int OMconvertBytesToInt(byte[] ayIn, int iOffset)  
        {
            int iConvert = 0;
            
            // do sanity check 
            if (ayIn.Length < 4 + iOffset)
            {
                throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, null, 
                "OMconvertBytesToInt");
            }
            
            iConvert += ((ayIn[iOffset] + 256) % 256) << 24;
            iConvert += ((ayIn[1 + iOffset] + 256) % 256) << 16;
            iConvert += ((ayIn[2 + iOffset] + 256) % 256) << 8;
            iConvert += ((ayIn[3 + iOffset] + 256) % 256);
            
            return iConvert;
        }
        
        public static short OMconvertBytesToShort(byte[] ayIn)  
        {
            return OMconvertBytesToShort(ayIn, 0);
        }
        
        public static int OMconvertBytesToUShort(byte[] ayIn)  
        {
            return OMconvertBytesToUShort(ayIn, 0);
        }
        
        /// <summary>
        /// Each step is cast to short, so {0xFF, 0xFE} first adds (short)0xFF00, which is -256, and
        /// then 254, which gives -2, the inverse of OMconvertShortToBytes.
        /// </summary>
        public static short OMconvertBytesToShort(byte[] ayIn, int iOffset)  
        {
            short hConvert = 0;
            
            if (ayIn.Length < 2 + iOffset)
            {
                throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, null, "OMconvertBytesToShort");
            }
            
            hConvert += (short) (((ayIn[iOffset] + 256) % 256) << 8);
            hConvert += (short) ((ayIn[1 + iOffset] + 256) % 256);
            
            return hConvert;
        }
        
        /// <summary>
        /// Unsigned counterpart that returns an int from 0 to 65535: {0xFF, 0xFE} gives 65534.
        /// OMverifyAuthRequest uses it to read the two-byte name length.
        /// </summary>
        public static int OMconvertBytesToUShort(byte[] ayIn, int iOffset)  
        {
            int iConvert = 0;
            
            if (ayIn.Length < 2 + iOffset)
            {
                throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, null, "OMconvertBytesToUShort");
            }
            
            iConvert += ((ayIn[iOffset] + 256) % 256) << 8;
            iConvert += ((ayIn[1 + iOffset] + 256) % 256);
            
            return iConvert;
        }
        
        // some useful utilities
        
        // return true if a field is reserved
        public static bool OMisReservedField(int iField)  
        {
            // Numbers outside the 16-bit unsigned range raise BAD_INPUT_ERROR rather than
            // returning false, so callers must validate the range or catch the error.
            if (iField < 0 || iField > 65535)
            {
                throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, null, "OMisReservedField");
            }
            // Field == 0
            if (iField == 0)
            {
                return true;
            }
                // OM administration tags are reserved for OmneVerse use
            else if (iField >= 32000 && iField <= 32767)
            {
                // The range is inclusive at both ends: 32000 and 32767 are reserved, 32500 is
                // reserved, while 31999 and 32768 return false.
                return true;
            }
            
            return false;
        }

        // set synch time out
        
        /// <summary> Sets how long you want OmneVerse to wait until it errors out when you register for 
        /// a synchronous response.The default value is 30 seconds unless you set the 
        /// environment variable MML_SYNCH_TIMEOUT. If you set the MML_SYNCH_TIMEOUT to an
        /// invalid value, OmneVerse will halt and indicate a problem. The MML_SYNCH_TIMEOUT
        /// needs to be expressed in seconds with up to 1 decimal point resolution. The minimum
        /// acceptable value greater than 0.0. </summary>
        public static void OMsetSynchTimeOut(long lTimeOut)  
        {
            // Only negative values are rejected, so zero is accepted. The argument is in
            // milliseconds, the unit the static constructor stores, not the seconds used by
            // MML_SYNCH_TIMEOUT.
            if (lTimeOut < 0)
            {
                throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, "OMMisc", "OMsetSynchTimeOut");
            }
            
            PRI_lSynchTimeOut = lTimeOut;
        }
        
        // statistics accumulated method should be called only when omne_statistics 
        // statistics reporting device is created
        public static bool OMkeepingStatistics()
        {
            // Locking on the type object makes the getter and both setters agree on the flag
            // across threads.
            lock(typeof(OMMisc))
            {
                return PRI_bKeepStats;
            }
        }
        
        public static void OMsetStatisticsFlag()
        {
            lock(typeof(OMMisc))
            {
                PRI_bKeepStats = true;
            }
        }
        
        public static void OMclearStatisticsFlag() 
        {
            lock(typeof(OMMisc))
            {
                PRI_bKeepStats = false;
            }
        }
        // create a device info request to be sent to the PA
        // This method will create an OM message containing NM commands to
        // update the PA with the correct AKA and the last connection information.
        // The requester device must be autoStreamed device before using this method.
        public static OMMessage OMcreateDeviceInfoRequest(OMNEVerse   oVerse, String sDevice)  
        {
            // Builds one message holding three NM commands in order: set_device_aka,
            // set_device_category, then set_io_device_remote_info. A null verse or a null or empty
            // device name raises NO_HANDLE_ERROR, an unknown device raises BAD_INPUT_ERROR, and a
            // device whose stream meters lack either endpoint raises NO_DATA_ERROR. No command is
            // built until all three checks pass.
            OMNM oNM = null;
            OMMessage oMsg = null;
            String sAKA = null;
            
            if (oVerse == null || sDevice == null || sDevice.Length == 0)
            {
                throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, "OMMisc", 
                "OMcreateDeviceInfoRequest");
            }
            
            // get the device and verify it
            OMIODeviceInfo oDevice = (OMIODeviceInfo)oVerse.OMgetDeviceInState(sDevice,
                                     OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_IO, false);
            
            if (oDevice == null)
            {
                throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, "OMMisc", "OMcreateDeviceInfoRequest");
            }
            
            OMAddress         oLocal,oPeer;
            System.DateTime   epoch, startV;
            int               iStartSeconds;
            
            // The verse start time becomes whole seconds since 1970-01-01 after conversion to UTC:
            // a start of 1970-01-01 00:01:40 UTC gives 100. The subtraction uses only ticks, so
            // the epoch value's unspecified kind does not shift it.
            epoch = new DateTime(1970, 1, 1, 0, 0, 0);
            startV = oVerse.OMgetStartTime();
            // ToUniversalTime leaves a UTC value unchanged and converts a local or unspecified
            // value as if it were local time.
            startV = startV.ToUniversalTime();
            iStartSeconds = (int)(startV.Subtract(epoch).TotalSeconds);
            
            // Both endpoints come from the device's stream meters; their addresses and ports fill
            // four of the fields in the third command.
            oLocal = oDevice.OMgetStreamMeters().OMgetLocalAddress();
            oPeer = oDevice.OMgetStreamMeters().OMgetPeerAddress();

            if (oLocal == null || oPeer == null)
            {
                throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, 
                    "OMMisc", "OMcreateDeviceInfoRequest");
            }
            
            // create NM command
            oNM = new OMNM();
            
            // OMgetEnv returns null for a missing or sentinel-unset MML_DOMAIN_NAME, and string
            // concatenation treats null as empty, so the alias then ends in a bare "@".
            sAKA = oVerse.OMgetAdminName() + "@" + OMgetEnv("MML_DOMAIN_NAME");
            
            // set aka command
            oNM.OMaddData(0, "set_device_aka");
            // Field 0 carries the command name, and each following call adds one numbered field
            // with its value.
            oNM.OMaddData(10002, sAKA);
            // The first command's message becomes the container, and the next two commands are
            // appended to it with OMappendMsg in the order they are built.
            oMsg = oNM.OMwriteMsg();

            // set category command
            oNM = new OMNM();
            oNM.OMaddData(0, "set_device_category");
            // Category comes from the shared field: the environment or default value from the
            // static constructor, or whatever OMsetProcCategory stored later.
            oNM.OMaddData(10122, OMgetProcCategory());
            oMsg.OMappendMsg(oNM.OMwriteMsg());

            // create device_info command
            oNM = new OMNM();
            oNM.OMaddData(0, "set_io_device_remote_info");
            oNM.OMaddData(30100, oVerse.OMgetUniqueName());
            oNM.OMaddData(30103, OMgetProcName());
            oNM.OMaddData(30110, sDevice);
            oNM.OMaddData(30101, OMgetHostName());
            oNM.OMaddData(30102, OMgetHostAddress());
            // The process id is read from the running process here, not from PRI_sProcId, so
            // OMsetProcId has no effect on this field.
            oNM.OMaddData(30108, Process.GetCurrentProcess().Id.ToString());
            // Every value added to this command is a string; the start seconds and both ports are
            // converted to text first.
            oNM.OMaddData(30109, iStartSeconds.ToString());
            oNM.OMaddData(30104, oLocal.OMgetAddress());
            oNM.OMaddData(30105, oPeer.OMgetAddress());
            oNM.OMaddData(30106, oLocal.OMgetPort().ToString());
            oNM.OMaddData(30107, oPeer.OMgetPort().ToString());
            oMsg.OMappendMsg(oNM.OMwriteMsg());
            
            return oMsg;
        }
        
        // create a destroy request which will destory the peer admin device
        public static OMMessage OMcreateDestroyRequest()  
        {
            // A single command with only its name in field 0 and no further fields.
            OMNM om_nm = new OMNM();
            om_nm.OMaddData(0, "destroy_device");
            return om_nm.OMwriteMsg();
        }
        
        // get synch time out
        /// <summary> Returns how long OmneVerse will wait until it errors out when you register for
        /// a synchronous response.The default value is 30 seconds unless you set the
        /// environment variable MML_SYNCH_TIMEOUT. If you set the MML_SYNCH_TIMEOUT to an
        /// invalid value, OmneVerse will halt and indicate a problem. The MML_SYNCH_TIMEOUT
        /// needs to be expressed in seconds with up to 1 decimal point resolution. The minimum
        /// acceptable value greater than 0.0. </summary>
        public static long OMgetSynchTimeOut()  
        {
            // Milliseconds: either the default 30000, the scaled environment value, or the last
            // value passed to OMsetSynchTimeOut.
            return PRI_lSynchTimeOut;
        }

        #region OMMisc Methods
        public static String OMgetProcName()
        {
            return PRI_sProcName;
        }

        public static String OMgetProcCategory()
        {
            return PRI_sCategory;
        }

        public static String OMgetUserName()
        {
            return PRI_sUserName;
        }

        public static String OMgetProcId()
        {
            return PRI_sProcId;
        }

        public static ArrayList OMgetProcGroup()
        {
            // Returns the shared list object itself, so changes made through the returned
            // reference change the process group seen by every other caller.
            return PRI_sProcGroup;
        }

        public static String OMgetVersion()
        {
            // Each line holds the component name right-aligned in 24 columns, " : ", its version
            // and a newline: component "core" with version "1.0" gives 20 spaces then "core :
            // 1.0". Names of 24 characters or more are not padded, and with no components
            // registered the result is an empty string.
            StringBuilder sVersions = new StringBuilder();
            int iWindow = 24;

            String sComponent;
            for (int i=0; i<PRI_sComponentList.Count; i++)
            {
                sComponent = (String)PRI_sComponentList[i];
                if (sComponent.Length < iWindow)
                {
                    for (int j=0; j<(iWindow - sComponent.Length); j++)
                    {
                        sVersions.Append(" ");
                    }
                }
                sVersions.Append(sComponent);
                sVersions.Append(" : ");
                // The version is read at the same index as the component, which depends on
                // OMappendVersion keeping the two lists aligned.
                sVersions.Append((String)PRI_sVersionList[i]);
                sVersions.Append("\n");
            }

            return sVersions.ToString();
        }

        public static void OMappendVersion(String sComponent, String sVersion)
        {
            // A null or empty component or version raises BAD_INPUT_ERROR, so neither list ever
            // holds an empty entry.
            if ((sComponent == null) || (sComponent.Length == 0) 
                || (sVersion == null) || (sVersion.Length == 0))
            {
                throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, null, "OMappendVersion");
            }

            for (int i=0; i<PRI_sComponentList.Count; i++)
            {
                // A component that is already registered keeps its position and only its version
                // is replaced, so the output order of OMgetVersion stays the order of first
                // registration. New components are appended to the ends of both lists.
                if (((String)PRI_sComponentList[i]).CompareTo(sComponent) == 0)
                {
                    PRI_sVersionList.RemoveAt(i);
                    PRI_sVersionList.Insert(i, sVersion);
                    return;
                }
            }

            PRI_sComponentList.Add(sComponent);
            PRI_sVersionList.Add(sVersion);
        }

        /// <summary>
        /// Codes 1 to 9 pick a layout; any other code matches no case and returns an empty string.
        /// Codes 1 to 4 and 8 use the fields of oDate as given, codes 5, 6 and 9 convert to UTC
        /// first, and code 7 gives UTC seconds since 1970. Padding is done by hand, and the year is
        /// appended without padding.
        /// </summary>
        public static String OMgetFmtTime(System.DateTime oDate, int iFmt)
        {
            StringBuilder oSB = new StringBuilder(); 

            switch(iFmt)
            {
                    case 1 :
                    {
                        // 2003-05-10
                        oSB.Append((int)oDate.Year);
                        oSB.Append("-");
                        // For 2003-05-09 08:07:06 this case gives "2003-05-09": month and day
                        // below 10 get a leading zero.
                        int iMonth = (int)oDate.Month;

                        if (iMonth < 10)
                        {
                            oSB.Append("0");
                        }
                        oSB.Append(iMonth);
                        oSB.Append("-");

                        int iDay = (int)oDate.Day;

                        if (iDay < 10)
                        {
                            oSB.Append("0");
                        }
                        oSB.Append(iDay);
                        break;
                    }
                        
                    case 2 : 
                    {
                        // 20030510
                        oSB.Append(oDate.Year);

                        // For 2003-05-09 08:07:06 this case gives "20030509", the same fields as
                        // code 1 without separators.
                        int iMonth = oDate.Month;
                        if (iMonth < 10 )
                        {
                            oSB.Append("0");
                        }
                        oSB.Append(iMonth);

                        int iDay = oDate.Day;
                        if (iDay < 10)
                        {
                            oSB.Append("0");
                        }
                        oSB.Append(iDay);
                        break;
                    }

                    case 3 :
                    {
                        // 15:05:59
                        int iHour = oDate.Hour;
                        // For 2003-05-09 08:07:06 this case gives "08:07:06": hours come from the
                        // 24-hour clock, zero-padded to two digits.
                        if (iHour < 10)
                        {
                            oSB.Append("0");
                        }
                        oSB.Append(iHour);
                        oSB.Append(":");

                        int iMinute = oDate.Minute;
                        if (iMinute < 10)
                        {
                            oSB.Append("0");
                        }
                        oSB.Append(iMinute);
                        oSB.Append(":");

                        int iSecond = oDate.Second;
                        if (iSecond < 10)
                        {
                            oSB.Append("0");
                        }
                        oSB.Append(iSecond);
                        break;
                    }

                    case 4 :
                    {
                        //the COMPACT_TIME would show the time as "155959"
                        int iHour = oDate.Hour;
                        // For 2003-05-09 08:07:06 this case gives "080706", the same fields as
                        // code 3 without separators.
                        if (iHour < 10)
                        {
                            oSB.Append("0");
                        }
                        oSB.Append(iHour);

                        int iMinute = oDate.Minute;
                        if (iMinute < 10)
                        {
                            oSB.Append("0");
                        }
                        oSB.Append(iMinute);

                        int iSecond = oDate.Second;
                        if (iSecond < 10)
                        {
                            oSB.Append("0");
                        }
                        oSB.Append(iSecond);
                        break;
                    }

                    case 5 :                  
                    {
                        // get GMT time
                        System.DateTime oGMT = oDate.ToUniversalTime();

                        // 20030510
                        oSB.Append(oGMT.Year);

                        // Because the date is taken after conversion to UTC it can differ from the
                        // local date: on a machine at UTC-5, local 2003-05-09 22:00 becomes
                        // 2003-05-10 03:00 UTC, which gives "20030510".
                        int iMonth = oGMT.Month; // 1 - 12
                        if (iMonth < 10 )
                        {
                            oSB.Append("0");
                        }
                        oSB.Append(iMonth);

                        int iDay = oGMT.Day; // 1 - 31
                        if (iDay < 10)
                        {
                            oSB.Append("0");
                        }
                        oSB.Append(iDay);
                        break;
                    }

                    case 6 :
                    {
                        // get GMT time
                        System.DateTime oGMT = oDate.ToUniversalTime();

                        // Same UTC conversion as code 5, then time digits as in code 4: the local
                        // 22:00:00 example above gives "030000".
                        int iHour = oGMT.Hour; // 0 - 23
                        if (iHour < 10)
                        {
                            oSB.Append("0");
                        }
                        oSB.Append(iHour);

                        int iMinute = oGMT.Minute;
                        if (iMinute < 10)
                        {
                            oSB.Append("0");
                        }
                        oSB.Append(iMinute);

                        int iSecond = oGMT.Second;
                        if (iSecond < 10)
                        {
                            oSB.Append("0");
                        }
                        oSB.Append(iSecond);
                        break;
                    }

                    case 7 : 
                    {
                        // seconds since 1970-01-01 GMT
                        DateTime oGMT = oDate.ToUniversalTime();
                        // Ticks are 100-nanosecond units, so dividing by 10,000,000 gives seconds;
                        // the integer division drops fractions, turning 1970-01-01 00:01:40.9 UTC
                        // into 100, and times before 1970 give negative numbers.
                        long lGMT = (oGMT.Ticks - (new DateTime(1970, 1, 1).Ticks))/10000000;
                        oSB.Append(Convert.ToString(lGMT));
                        break;
                    }

                    case 8 : 
                    {
                        // Sat Feb 25 15:05:59 2004
                        GregorianCalendar oCalendar       = new GregorianCalendar();
                        // Day and month names come from the fixed tables below, not from culture
                        // settings, so the output is English on any machine.
                        oCalendar.CalendarType            = GregorianCalendarTypes.USEnglish;
                        // GetDayOfWeek returns a DayOfWeek value where Sunday is 0 and Saturday is
                        // 6, which is the numbering the table below expects.
                        int            iDayOfWeek         = (int)oCalendar.GetDayOfWeek(oDate);
                        String         sDayOfWeek         = null;
                        String         sDayOfTheMonth     = null;
                        String         sMonth             = null;
                        String         sHour              = null;
                        String         sMinute            = null;
                        String         sSecond            = null;

                        switch (iDayOfWeek)
                        {
                            case 1 : sDayOfWeek = "Mon"; break;
                            case 2 : sDayOfWeek = "Tue"; break;
                            case 3 : sDayOfWeek = "Wed"; break;
                            case 4 : sDayOfWeek = "Thu"; break;
                            case 5 : sDayOfWeek = "Fri"; break;
                            case 6 : sDayOfWeek = "Sat"; break;
                            case 0 : sDayOfWeek = "Sun"; break;
                        }

                        int iMonth = oCalendar.GetMonth(oDate);

                        switch (iMonth)
                        {
                            case 1 : sMonth = "Jan" ; break;
                            case 2 : sMonth = "Feb" ; break;
                            case 3 : sMonth = "Mar" ; break;
                            case 4 : sMonth = "Apr" ; break;
                            case 5 : sMonth = "May" ; break;
                            case 6 : sMonth = "Jun" ; break;
                            case 7 : sMonth = "Jul" ; break;
                            case 8 : sMonth = "Aug" ; break;
                            case 9 : sMonth = "Sep" ; break;
                            case 10: sMonth = "Oct" ; break;
                            case 11: sMonth = "Nov" ; break;
                            case 12: sMonth = "Dec" ; break;
                        }

                        // Day, hour, minute and second are padded to two digits by checking the
                        // length of their text, while the year stays unpadded: 2004-02-05 09:03:07
                        // ends in "Feb 05 09:03:07 2004".
                        sDayOfTheMonth = Convert.ToString(oCalendar.GetDayOfMonth(oDate)) ;
                        if (sDayOfTheMonth.Length == 1)
                        {
                            sDayOfTheMonth = "0" + sDayOfTheMonth;
                        } 

                        sHour = Convert.ToString(oCalendar.GetHour(oDate)) ;
                        if (sHour.Length == 1)
                        {
                            sHour = "0" + sHour;
                        } 

                        sMinute = Convert.ToString(oCalendar.GetMinute(oDate)) ;
                        if (sMinute.Length == 1)
                        {
                            sMinute = "0" + sMinute;
                        } 

                        sSecond = Convert.ToString(oCalendar.GetSecond(oDate)) ;
                        if (sSecond.Length == 1)
                        {
                            sSecond = "0" + sSecond;
                        } 

                        // Layout is day name, month name, day, time and year separated by single
                        // spaces, for example "Thu Feb 05 09:03:07 2004".
                        oSB.Append(sDayOfWeek + " " + sMonth + " " + sDayOfTheMonth + " " + 
                            sHour + ":" + sMinute + ":" + sSecond + " " + oCalendar.GetYear(oDate));
                        break;
                    }

                    case 9 : 
                    {
                        // Sat Feb 25 15:05:59 2004, in GMT
                        System.DateTime   oGMT              = oDate.ToUniversalTime();
                        // Same steps as code 8, but every calendar call reads the UTC value, so
                        // the day name, date and time all describe the UTC moment.
                        GregorianCalendar oCalendar         = new GregorianCalendar();
                        oCalendar.CalendarType              = GregorianCalendarTypes.USEnglish;
                        int               iDayOfWeek        = (int)oCalendar.GetDayOfWeek(oGMT);
                        String            sDayOfWeek        = null;
                        String            sDayOfTheMonth    = null;
                        String            sMonth            = null;
                        String            sHour             = null;
                        String            sMinute           = null;
                        String            sSecond           = null;

                        switch (iDayOfWeek)
                        {
                            case 1 : sDayOfWeek = "Mon"; break;
                            case 2 : sDayOfWeek = "Tue"; break;
                            case 3 : sDayOfWeek = "Wed"; break;
                            case 4 : sDayOfWeek = "Thu"; break;
                            case 5 : sDayOfWeek = "Fri"; break;
                            case 6 : sDayOfWeek = "Sat"; break;
                            case 0 : sDayOfWeek = "Sun"; break;
                        }

                        int iMonth = oCalendar.GetMonth(oGMT);

                        switch (iMonth)
                        {
                            case 1 : sMonth = "Jan" ; break;
                            case 2 : sMonth = "Feb" ; break;
                            case 3 : sMonth = "Mar" ; break;
                            case 4 : sMonth = "Apr" ; break;
                            case 5 : sMonth = "May" ; break;
                            case 6 : sMonth = "Jun" ; break;
                            case 7 : sMonth = "Jul" ; break;
                            case 8 : sMonth = "Aug" ; break;
                            case 9 : sMonth = "Sep" ; break;
                            case 10: sMonth = "Oct" ; break;
                            case 11: sMonth = "Nov" ; break;
                            case 12: sMonth = "Dec" ; break;
                        }

                        sDayOfTheMonth = Convert.ToString(oCalendar.GetDayOfMonth(oGMT)) ;
                        if (sDayOfTheMonth.Length == 1)
                        {
                            sDayOfTheMonth = "0" + sDayOfTheMonth;
                        } 

                        sHour = Convert.ToString(oCalendar.GetHour(oGMT)) ;
                        if (sHour.Length == 1)
                        {
                            sHour = "0" + sHour;
                        } 

                        sMinute = Convert.ToString(oCalendar.GetMinute(oGMT)) ;
                        if (sMinute.Length == 1)
                        {
                            sMinute = "0" + sMinute;
                        } 

                        sSecond = Convert.ToString(oCalendar.GetSecond(oGMT)) ;
                        if (sSecond.Length == 1)
                        {
                            sSecond = "0" + sSecond;
                        } 

                        oSB.Append(sDayOfWeek + " " + sMonth + " " + sDayOfTheMonth + " " + 
                            sHour + ":" + sMinute + ":" + sSecond + " " + oCalendar.GetYear(oGMT));
                        break;
                    }
            }

            return oSB.ToString();
        }

        /// <summary>
        /// Only null is rejected, with NO_HANDLE_ERROR; an empty name is stored and later sent
        /// as-is by OMcreateDeviceInfoRequest.
        /// </summary>
        public static void OMsetProcName(String sProcName)
        {
            if (sProcName == null)
            {
                throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, "OMMisc", "OMsetProcName");
            }

            PRI_sProcName = sProcName;
        }

        public static void OMsetProcCategory(String sCategory)
        {
            if (sCategory == null)
            {
                throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, "OMMisc", "OMsetProcCategory");
            }

            PRI_sCategory = sCategory;
        }

        public static void OMsetUserName(String sUserName)
        {
            if (sUserName == null)
            {
                throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, "OMMisc", "OMsetUserName");
            }

            PRI_sUserName = sUserName;
        }

        /// <summary>
        /// Null raises NO_DATA_ERROR, unlike the NO_HANDLE_ERROR of the sibling setters; the new id
        /// changes only what OMgetProcId returns.
        /// </summary>
        public static void OMsetProcId(String sProcId)
        {
            if (sProcId == null)
            {
                throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, "OMMisc", "OMsetProcId");
            }

            PRI_sProcId = sProcId;
        }

        public static void OMsetProcGroup(ArrayList sProcGroup)
        {
            if (sProcGroup == null)
            {
                throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, "OMMisc", "OMsetProcGroup");
            }
        
            // Stores the caller's list object itself, so later changes the caller makes to that
            // list show through OMgetProcGroup.
            PRI_sProcGroup = sProcGroup;
        }

        public static void OMsetEnv(String sEnvName, String sEnvValue)
        {
            if (sEnvName == null || sEnvValue == null)
            {
                throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, "OMMisc", "OMsetEnv");
            }

            try
            {
                // Exceptions from the platform call, such as ArgumentException for an empty name
                // or a name containing "=", are caught below and replaced by OS_ERROR without the
                // original attached. An empty value removes the variable, which the platform call
                // does for empty strings.
                if(SetEnvironmentVariable(sEnvName, sEnvValue) == false)
                {
                    throw OMErrors.OMcreate(OMErrors.OS_ERROR, "OMMisc", "OMsetEnv");
                }
            }
            catch(Exception)
            {
                // Catches every exception type, including the OS_ERROR thrown just above, and
                // throws a new OS_ERROR in its place.
                throw OMErrors.OMcreate(OMErrors.OS_ERROR, "OMMisc", "OMsetEnv");
            }
        }

        public static void OMunsetEnv(String sEnvName)
        {
            if (sEnvName == null)
            {
                throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, "OMMisc", "OMunsetEnv");
            }

            // The variable is not removed: the sentinel text is written, and OMgetEnv reports it
            // as null. A missing variable raises NO_DATA_ERROR, but unsetting the same variable
            // twice succeeds, because after the first call it holds the sentinel. Code that reads
            // the environment directly sees the sentinel text.
            if (Environment.GetEnvironmentVariable(sEnvName) != null)
            {
                SetEnvironmentVariable(sEnvName, PRI_sUnsetEnvVal);
            }
            else
            {
                throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, "OMMisc", "OMunsetEnv");
            }
        }

        public static String OMgetEnv(String sEnvName)
        {
            if (sEnvName == null)
            {
                throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, "OMMisc", "OMgetEnv");
            }

            try
            {
                String sEnvValue = Environment.GetEnvironmentVariable(sEnvName);
                // Only a value equal to the sentinel is mapped to null; every other value,
                // including an empty string, is returned unchanged.
                if (sEnvValue != null && sEnvValue.CompareTo(PRI_sUnsetEnvVal) == 0)
                {
                    return null;
                }
                else
                {
                    return sEnvValue;
                }
            }
            catch (SecurityException)
            {
                // A denied environment read is reported as SECURITY_ERROR.
                throw OMErrors.OMcreate(OMErrors.SECURITY_ERROR, "OMMisc", "OMgetEnv");
            }
            catch (ArgumentException)
            {
                // An argument rejected by the platform lookup is reported as NO_HANDLE_ERROR, the
                // same code as a null name.
                throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, "OMMisc", "OMgetEnv");
            }
        }

        public static String OMgetHostName()
        {
            // Either the resolved host name or, when resolution failed in the static constructor,
            // the machine name.
            return PRI_oHostEntry.HostName;
        }

        public static IPAddress OMgetIPAddress()
        {
            // Returns the first address of the entry built once by the static constructor; with
            // the fallback entry that is the loopback address.
            return PRI_oHostEntry.AddressList[0];
        }

        public static String OMgetHostAddress()
        {
            return PRI_oHostEntry.AddressList[0].ToString();
        }

        public static void OMlog(String sLogMessage)
        {
            // With no logger set this is a no-op. OMException from the logger is swallowed, so a
            // logging failure never reaches the caller, while other exception types still
            // propagate.
            if (PRI_oLogger != null)
            {
                try
                {
                    PRI_oLogger.OMlog(sLogMessage);
                }
                catch (OMException)
                {
                }
            }
        }

        public static void OMcloseLog()
        {
            if (PRI_oLogger != null)
            {
                try
                {
                    // OMException from closing is swallowed like logging errors; other exception
                    // types propagate and skip the reset below.
                    PRI_oLogger.OMclose();
                }
                catch (OMException)
                {
                }
            }

            // The reference is cleared after a close that returned or threw OMException, so later
            // OMlog and OMlogNet calls do nothing until OMsetLogger installs a new logger.
            PRI_oLogger = null;
        }

        public static void OMlogNet(OMNM oLogNM)
        {
            if (PRI_oLogger != null)
            {
                try
                {
                    // Same null check and OMException handling as OMlog, but forwards an NM object
                    // instead of text.
                    PRI_oLogger.OMlogNet(oLogNM);
                }
                catch (OMException)
                {
                }
            }
        }

        public static void OMsetLogger(OMLogger oLogger)
        {
            // Replaces the shared logger without closing the previous one; passing null turns
            // logging off.
            PRI_oLogger = oLogger;
        }

        public static OMLogger OMgetLogger()
        {
            return PRI_oLogger;
        }

        public static OMMessage OMcreateAuthRequest(String sAuthName)
        {
            OMAddress oAuth = OMResolver.OMresolveAddrType(sAuthName);

            byte[] ayDataLen;
            // The length sent is the character count of the resolved name, packed in two
            // big-endian bytes by OMconvertUShortToBytes.
            String sAddrName = oAuth.OMgetName();

            // set temp byte to store length for different platform (big or little)
            ayDataLen = OMMisc.OMconvertUShortToBytes(sAddrName.Length);

            int iIndex;

            // create request byte array: 2 tag bytes, 2 length bytes, then the name
            byte[] ayRequest = new byte[4 + sAddrName.Length];

            // Layout is two tag bytes, two length bytes, then the name: "abc" gives tag byte 0,
            // tag byte 1, 0x00, 0x03, 0x61, 0x62, 0x63, which is what OMverifyAuthRequest parses.
            ayRequest[0] = OMTags.AUTH_REQUEST[0];
            ayRequest[1] = OMTags.AUTH_REQUEST[1];
            ayRequest[2] = ayDataLen[0];
            ayRequest[3] = ayDataLen[1];

            for (iIndex = 0; iIndex < sAddrName.Length; iIndex++)
            {
                // Each char keeps only its low 8 bits, so ASCII names arrive unchanged.
                ayRequest[4 + iIndex]
                    = (byte)sAddrName[iIndex];
            }
            
            return new OMMessage(ayRequest);
        }

        public static bool OMverifyAuthResponse(OMMessage oMsg)
        {
            if (oMsg == null)
            {
                throw OMErrors.OMcreate(OMErrors.IO_ERROR, "OMMisc", "OMverifyAuthResponse");
            }

            byte[] ayData = oMsg.OMgetData();

            // Only a payload of exactly two bytes equal to the yes tag counts as accepted; the no
            // reply, a longer or shorter payload all return false.
            if (ayData.Length == 2 && ayData[0] == OMTags.AUTH_REPLY_YES[0] 
                    && ayData[1] == OMTags.AUTH_REPLY_YES[1])
            {
                return true;
            }
            return false;
        }

        public static bool OMverifyAuthRequest(OMMessage oMsg, String[] asAuthNames)
        {
            if (oMsg == null)
            {
                throw OMErrors.OMcreate(OMErrors.IO_ERROR, "OMMisc", "OMverifyAuthRequest");
            }
            
            byte[] ayData = oMsg.OMgetData();

            // Fewer than four bytes cannot hold the tag and the length field, so such a message is
            // rejected without reading them.
            if (ayData == null || ayData.Length < 4)
            {
                return false;
            }

            if (ayData[0] != OMTags.AUTH_REQUEST[0] || ayData[1] != OMTags.AUTH_REQUEST[1])
            {
                return false;
            }
            
            String sName;
                        
            // Reads the big-endian length written at bytes 2 and 3 by OMcreateAuthRequest.
            int iLen = OMMisc.OMconvertBytesToUShort(ayData, 2);

            // The declared length must fit in the bytes after the header, while extra trailing
            // bytes are ignored: a 7-byte message declaring length 3 passes this check, one
            // declaring 4 fails.
            if (iLen > ayData.Length - 4)
            {
                return false;
            }
            
            // A candidate is decoded and compared only when its length equals the declared length,
            // and the first exact match returns true. An empty candidate array returns false, and
            // bytes widen to chars the same way OMcreateAuthRequest narrowed them.
            for (int k = 0; k < asAuthNames.Length; k++)
            {
                if (iLen == asAuthNames[k].Length)
                {
                    sName = OMMisc.OMtoString(ayData, 4, iLen);
                    if (sName.CompareTo(asAuthNames[k]) == 0)
                    {
                        return true;
                    }
                }
            }
            
            return false;
        }

        public static OMMessage OMcreateAuthResponse(bool bVerified)
        {
            // Two-byte payload that OMverifyAuthResponse checks against the yes tag.
            byte[] ayData = new byte[2];
            if (bVerified)
            {
                ayData[0] = OMTags.AUTH_REPLY_YES[0];
                ayData[1] = OMTags.AUTH_REPLY_YES[1];
            }
            else
            {
                ayData[0] = OMTags.AUTH_REPLY_NO[0];
                ayData[1] = OMTags.AUTH_REPLY_NO[1];
            }
    
            return new OMMessage(ayData);
        }

        public static void OMpause(long lMillis)
        {
            try
            {
                // The TimeSpan constructor takes 100-nanosecond ticks, 10,000 per millisecond, so
                // 250 becomes 2,500,000 ticks, which is 250 ms.
                Thread.Sleep(new TimeSpan(10000 * lMillis));
            }
            catch (ThreadInterruptedException oE)
            {
                // An interrupt ends the pause early and is only logged through OMlog, which does
                // nothing without a logger; it is not rethrown.
                OMlog("OMMisc InterruptedException : " + oE);
            }
        }

        public static String OMrightAdjust(String sInput, int iWidth)
        {
            // Input longer than the width is returned whole, not cut; input exactly as long gets
            // no padding, because the loop below runs zero times.
            if (sInput.Length > iWidth)
            {
                return sInput;
            }

            StringBuilder oSB = new StringBuilder();

            // Adds iWidth minus the input length spaces in front: "42" with width 5 gives "   42".
            for (int i = iWidth; i > sInput.Length; i--)
            {
                oSB.Append(" ");
            }
            
            oSB.Append(sInput);

            return oSB.ToString();
        }

        public static String OMfmtDbl(double dFreq, int iRadix)
        {
            // A negative digit count raises BAD_INPUT_ERROR; zero is allowed and yields just the
            // integer part with no decimal point.
            if (iRadix < 0)
            {
                throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, "OMMisc", "OMfmtDbl");
            }

            StringBuilder oSB;
            long lFreq;
            
            // set radix
            int iRadixValue = 1;

            // Builds ten to the power iRadix in an int: 2 gives 100.
            for (int i = 0; i < iRadix; i++)
            {
                iRadixValue = iRadixValue * 10;
            }

            oSB = new StringBuilder();

            // Scaling then casting truncates toward zero with no rounding: 3.149 with two digits
            // becomes 314.9, then 314, and later "3.14".
            lFreq = (long) (dFreq * iRadixValue);
            
            int iFraction;
            int iNumber;
            int iTemp;

            // Splits the scaled value into integer and fraction parts: 314 with a scale of 100
            // gives fraction 14 and integer 3.
            iFraction = (int) (lFreq % iRadixValue);
            iNumber = (int) ((lFreq - iFraction) / iRadixValue);

            oSB.Append(iNumber);

            // Each pass divides the scale by ten and peels off the next decimal digit, so leading
            // zeros in the fraction survive: 4.0625 with three digits scales to 4062, fraction 62,
            // digits 0, 6, 2, giving "4.062".
            for (int i = 0; i < iRadix; i++)
            {
                if (i == 0)
                {
                    oSB.Append(".");
                }
                
                iRadixValue = iRadixValue / 10;
                iTemp = iFraction / iRadixValue;
                iFraction = iFraction - iTemp*iRadixValue;
            
                // For negative input the fraction digits come out negative and are printed without
                // their sign, so only the integer part carries it: -2.5 with one digit gives -25,
                // integer -2, fraction -5, and the text "-2.5".
                if (iTemp < 0)
                {
                    oSB.Append(-iTemp);
                }
                else
                {
                    oSB.Append(iTemp);
                }
            }

            return oSB.ToString();
        }

        public static byte[] OMtoBytes(String sData)
        {
            // One byte per char, keeping its low 8 bits; OMtoString reverses this for chars 0 to
            // 255.
            byte[] ayData = new byte[sData.Length];
            for (int i=0; i<sData.Length; i++)
            {
                ayData[i] = (byte)sData[i];
            }
            return ayData;
        }

        // return String from given byte array (upto max len)
        public static String OMtoString(byte[] ayData, int iOffSet, int iLen)
        {          
            // Each byte widens to a char from 0 to 255, read from iOffSet for iLen bytes: {0x61,
            // 0x62, 0x63} with offset 0 and length 2 gives "ab". A range past the array end throws
            // IndexOutOfRangeException.
            char[] acData = new char[iLen];

            // byte <-> char (unsigned)            
            for (int i = 0; i < iLen; i++)
            {
                acData[i] = (char)ayData[i + iOffSet];
            }

            return new String(acData, 0, iLen);
        }
        #endregion
    }
}
