using System;
namespace com.prideren.omne.om
{
   //[
   /// <summary>
   /// OMNEVerseGenerator class- A utility class
   /// to create an <code>OMNEVerse</code> object
   /// </summary>
   //]
   public class OMNEVerseGenerator
   {
      //[
      /// <summary>
      /// OMNEVerseGenerator constructor
      /// @internal
      /// </summary>
      //]
      static OMNEVerseGenerator()
      {
         try
         {
            PRI_sDmnSrvrAddr = OMMisc.OMgetEnv("MML_DMN_SRVR_ADDR");
            PRI_sLocBrokAddr = OMMisc.OMgetEnv("MML_LOC_BROK_ADDR");
            PRI_sLoggerAddr = OMMisc.OMgetEnv("MML_LOGGER_ADDR");
            PRI_sDomainName = OMMisc.OMgetEnv("MML_DOMAIN_NAME");
            PRI_sLogType = OMMisc.OMgetEnv("MML_LOG_TYPE");
            PRI_sLogFile = OMMisc.OMgetEnv("MML_LOG_FILE");
            PRI_sLogDir = OMMisc.OMgetEnv("MML_LOG_FILE_DIR");
         }
         catch (OMException)
         {
         }
      }

      //[
      /// <summary>
      /// Object creation method.  Create and return an new <code>OMNEVerse</code>
      /// object with the supplied administrative name.
      /// <p>
      /// This method uses the current system configuration, as
      /// seen by the exchange.
      /// <p>
      /// This is the principal way a new <code>OMNEVerse</code> object is
      /// created from within OMNE.  To access a new
      /// <code>OMNEVerse</code> object from the outside the <code>OMNEVerse.newVerse()</code>
      /// method should be used.
      /// </summary>
      /// <param name="sAdminName"> Administrative name- must be unique within a given domain
      /// </param>
      /// <returns> the newly created <code>OMNEVerse</code> object.  Some processing, such
      /// as remote connections may still be in process.
      /// </returns>
      //]
      public static OMNEVerse create(string sAdminName)
      {
         return new OMNEVerse(sAdminName, PRI_sDmnSrvrAddr, PRI_sLocBrokAddr, PRI_sLoggerAddr, PRI_sDomainName, PRI_sLogType, PRI_sLogFile, PRI_sLogDir, PRI_oCaller, PRI_bStartReaper, PRI_bOpenCnnctrs, PRI_bUseLexedEnc, PRI_bDeviceLogging);
      }

      //[
      /// <summary>
      /// Set the location of the DNS.  If this value is null, then the local
      /// system is searched for an existing DNS.  If none is found, then the
      /// local system becomes the DNS.
      /// <p>
      /// This value is initialized through the environment variable
      /// <code>MML_DMN_SRVR_ADDR</code>.  This can be overridden through this method.
      /// </summary>
      /// <param name="sDmnSrvrAddr"> "machine_name:port_number"
      /// </param>
      //]
      public static void setDmnSrvrAddr(string sDmnSrvrAddr)
      {
         PRI_sDmnSrvrAddr = sDmnSrvrAddr;
      }

      //[
      /// <summary>
      /// Return the location of the DNS; the location is in the format of
      /// <code>machine_name:port_number</code>
      /// </summary>
      /// <returns> the location of the DNS
      /// </returns>
      //]
      public static string getDmnSrvrAddr()
      {
         return PRI_sDmnSrvrAddr;
      }

      //[
      /// <summary>
      /// Set the location of the LBS. If this value is null, the location is
      /// obtained from the DNS.  If no DNS, the system is searched for an LBS.
      /// If none is found, this LBS becomes the LBS.
      /// <p>
      /// This value is initialized through the environment variable
      /// <code>MML_LOC_BROK_ADDR</code>.  This can be overridden through this method.
      /// </summary>
      /// <param name="sLocBrokAddr"> "machine_name:port_number"
      /// </param>
      //]
      public static void setLocBrokAddr(string sLocBrokAddr)
      {
         PRI_sLocBrokAddr = sLocBrokAddr;
      }

      //[
      /// <summary>
      /// Return the location of the LBS; the location is in the format of
      /// <code>machine_name:port_number</code>
      /// </summary>
      /// <returns> the location of the LBS
      /// </returns>
      //]
      public static string getLocBrokAddr()
      {
         return PRI_sLocBrokAddr;
      }

      //[
      /// <summary>
      /// Set the location of the Logger. If this value is null, the location is
      /// obtained from the DNS.  If no DNS, the default logger location is
      /// null, meaning that the log file is placed in the local subdirectory.
      /// ie.  the default directory where the java  command is executed.
      /// <p>
      /// This value is initialized through the environment variable
      /// <code>MML_LOGGER_ADDR</code>.  This can be overridden through this method.
      /// </summary>
      /// <param name="sLoggerAddr"> "machine_name:port_number"
      /// </param>
      //]
      public static void setLoggerAddr(string sLoggerAddr)
      {
         PRI_sLoggerAddr = sLoggerAddr;
      }

      //[
      /// <summary>
      /// Return the location of the Logger; the location is in the format of
      /// <code>machine_name:port_number</code>
      /// </summary>
      /// <returns> the location of the Logger
      /// </returns>
      //]
      public static string getLoggerAddr()
      {
         return PRI_sLoggerAddr;
      }

      //[
      /// <summary>
      /// Set the type of logging desired.
      /// <p>
      /// This value is initialized through the environment variable
      /// <code>MML_LOG_TYPE</code>.  This can be overridden through this method.
      /// <p>
      /// Value choices may be one of the following:
      /// <ul>
      /// <li><code>LOG_NONE</code> - Do not collect log information</li>
      /// <li><code>LOG_ERROR</code> - Collect ERROR and EXCEPTION event
      ///     information</li>
      /// <li><code>LOG_WARNING</code> - Collect WARNING, ERROR, and EXCEPTION
      ///     event information</li>
      /// <li><code>LOG_INFO</code> -
      ///     Collect INFORMATIONAL, WARNING, ERROR, and EXCEPTION event
      ///     information</li>
      /// <li><code>LOG_VERBOSE</code> -
      ///     Collect VERBOSE, INFORMATIONAL, WARNING, ERROR, and EXCEPTION
      ///     event information</li>
      /// <li><code>LOG_STDOUT</code> - Write everything to stdout</li>
      /// <li><code>LOG_FILE</code> - Log everything to a LogFile {Default}</li>
      /// </ul>
      /// </summary>
      /// <param name="sLogType"> LOG_STDOUT or LOG_FILE
      /// </param>
      //]
      public static void setLogType(string sLogType)
      {
         PRI_sLogType = sLogType;
      }

      //[
      /// <summary>
      /// Return the type of logging mechanism to use.
      /// <p>
      /// Return values may be one of the following:
      /// <ul>
      /// <li><code>LOG_NONE</code> - Do not collect log information</li>
      /// <li><code>LOG_ERROR</code> - Collect ERROR and EXCEPTION event
      ///     information</li>
      /// <li><code>LOG_WARNING</code> - Collect WARNING, ERROR, and EXCEPTION
      ///     event information</li>
      /// <li><code>LOG_INFO</code> -
      ///     Collect INFORMATIONAL, WARNING, ERROR, and EXCEPTION event
      ///     information</li>
      /// <li><code>LOG_VERBOSE</code> -
      ///     Collect VERBOSE, INFORMATIONAL, WARNING, ERROR, and EXCEPTION
      ///     event information</li>
      /// <li><code>LOG_STDOUT</code> - Write everything to stdout</li>
      /// <li><code>LOG_FILE</code> - Log everything to a LogFile {Default}</li>
      /// </ul>
      /// </summary>
      /// <returns> LOG_STDOUT or LOG_FILE
      /// </returns>
      //]
      public static string getLogType()
      {
         return PRI_sLogType;
      }

      //[
      /// <summary>
      /// Set the name of the file to log to.  The default action is to
      /// log to the file <code>omnelog.log</code>.
      /// <p>
      /// This value is initialized through the environment variable
      /// <code>MML_LOG_FILE</code>.  This can be overridden through this method.
      /// </summary>
      /// <param name="sLogFile"> the name of the file to log to
      /// </param>
      //]
      public static void setLogFile(string sLogFile)
      {
         PRI_sLogFile = sLogFile;
      }

      //[
      /// <summary>
      /// Return the name of the file to log to.  If none has been explicity
      /// set, then the default file <code>omnelog.log</code>.
      /// </summary>
      /// <returns> the name of the file to log to
      /// </returns>
      //]
      public static string getLogFile()
      {
         return PRI_sLogFile;
      }

      //[
      /// <summary>
      /// Set the directory to which the logfile is written.  If no directory
      /// is explicity set, then the default directory is the execution directory
      /// of the Java <code>com command</code>.
      /// <p>
      /// This value is initiliazed through the environment variable
      /// <code>MML_LOG_FILE_DIR</code>.  This can be overwritten through this
      /// method.
      /// </summary>
      /// <param name="sLogDir"> the name of the directory where the logfile is to be
      /// written.
      /// </param>
      //]
      public static void setLogDir(string sLogDir)
      {
         PRI_sLogDir = sLogDir;
      }

      //[
      /// <summary>
      /// Return the directory where the logfile is to be written.  If no
      /// directory is explicity set, then the default directory is the execution
      /// directory of the Java <code>com command</code>.
      /// </summary>
      /// <returns> the name of the directory where the logfile is to be written.
      /// </returns>
      //]
      public static string getLogDir()
      {
         return PRI_sLogDir;
      }

      //[
      /// <summary>
      /// This is the object with <code>PutMessage/PutMessages/mainLoop</code> methods.
      /// </summary>
      /// <param name="oCaller">
      /// </param>
      //]
      public static void setCaller(object oCaller)
      {
         PRI_oCaller = oCaller;
      }

      //[
      /// <summary>
      /// This method returns the object with PutMessage methods.
      /// </summary>
      /// <returns> caller object
      /// </returns>
      //]
      public static object getCaller()
      {
         return PRI_oCaller;
      }

      //[
      /// <summary>
      /// This flag controls whether the application with start a periodic
      /// connection management thread.  The thread attempts to ping
      /// all existing "dead" connections and restore them (if possible).
      /// If an adminstrator already has an entry in a local or remote file
      /// that does not need to be refreshed, then the adminstartor may set
      /// this flag to <code>false</code>.
      /// </summary>
      /// <param name="bStartReaper">
      /// </param>
      //]
      public static void startReaper(bool bStartReaper)
      {
         PRI_bStartReaper = bStartReaper;
      }

      //[
      /// <summary>
      /// This method returns the setting indicating whether the application
      /// will start a periodic connection management thread.  The thread
      /// attempts to ping all existing "dead" connections and restore them
      /// (if possible).
      /// </summary>
      /// <returns> starting flag
      /// </returns>
      //]
      public static bool getReaperFlag()
      {
         return PRI_bStartReaper;
      }

      //[
      /// <summary>
      /// This flag controls whether the application will open all known
      /// connectors at startup.  This is economical for applications that
      /// do not servie many connections and applications that live for a long
      /// time.  However, this flag is default false for applications that have a
      /// large number of endpoints or spawn and retire constantly.
      /// </summary>
      /// <param name="bOpenCnnctrs">
      /// </param>
      //]
      public static void openConnectors(bool bOpenCnnctrs)
      {
         PRI_bOpenCnnctrs = bOpenCnnctrs;
      }

      //[
      /// <summary>
      /// This method returns a setting indicating whether the application
      /// will open all known connectors at startup.
      /// </summary>
      /// <returns> opening flag
      /// </returns>
      //]
      public static bool getOpenConnectorsFlag()
      {
         return PRI_bOpenCnnctrs;
      }

      //[
      /// <summary>
      /// This flag controls whether the application instantiates OMEncoders,
      /// OMSymbolicEncotders, or OMLexedEncoders.  The former two support different
      /// methods of encoding definitions and data messages on individually keyed
      /// topics.  The lexed encoder requires that additional fields be populated
      /// with key information.  Certain topology connections, including these field
      /// may be desired to aggregate a stream of encoded OMNM messages.
      /// ie. the default for <code>useLexedEnc</code> flag is false.
      /// </summary>
      /// <param name="bUseLexedEnc">
      /// </param>
      //]
      public static void useLexedEnc(bool bUseLexedEnc)
      {
         PRI_bUseLexedEnc = bUseLexedEnc;
      }

      //[
      /// <summary>
      /// This method returns a setting indicating whether the application
      /// instantiates OMEncoders, OMSymbolicEncotders, or OMLexedEncoders. 
      /// </summary>
      /// <returns> use lexedencoder flag
      /// </returns>
      //]
      public static bool getUseLexedEncFlag()
      {
         return PRI_bUseLexedEnc;
      }

      //[
      /// <summary>
      /// This flag controls whether a connection, connector, or delegator
      /// logs extra communication device information. The extra information
      /// is typically not useful for normal execution.
      /// ie. the default for <code>useLexedEnc</code> flag is false.
      /// </summary>
      /// <param name="bDeviceLogging">
      /// </param>
      //]
      public static void enableDeviceLogging(bool bDeviceLogging)
      {
         PRI_bDeviceLogging = bDeviceLogging;
      }

      //[
      /// <summary>
      /// This method returns a setting indicating whether the application
      /// is enabled to log extra communication device information.
      /// </summary>
      /// <returns> true if device logging level is enabled
      /// </returns>
      //]
      public static bool getDeviceLogging()
      {
         return PRI_bDeviceLogging;
      }
      internal static string PRI_sDmnSrvrAddr;
      internal static string PRI_sLocBrokAddr;
      internal static string PRI_sLoggerAddr;
      internal static string PRI_sDomainName;
      internal static string PRI_sLogType;
      internal static string PRI_sLogFile;
      internal static string PRI_sLogDir;
      internal static object PRI_oCaller = null;
      internal static bool PRI_bStartReaper = true;
      internal static bool PRI_bOpenCnnctrs = true;
      internal static bool PRI_bUseLexedEnc = false;
      internal static bool PRI_bDeviceLogging = false;
   }
}
