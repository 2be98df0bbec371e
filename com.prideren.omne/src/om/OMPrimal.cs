using System;
using System.Collections;

namespace com.prideren.omne.om
{

/// <summary>
/// The primal class of all OMNE classes.<br>
/// OMVerse licensing is checked in the static constructor
/// of this class. If the license server cannot be contacted
/// the class is marked as unlicensed and the constructor
/// of OMPrimal throws an exception.<br>
/// The license timer thread can be started to keep
/// polling the license server for settings.
/// </summary>
public partial class OMPrimal
{
    /// <summary>
    /// Initialization state.<br>
    /// </summary>
    internal const int STATE_INIT = 1;


    /// <summary>
    /// License check in progress state.<br>
    /// </summary>
    internal const int STATE_IN_PROGRESS = 2;


    /// <summary>
    /// Done checking license state.<br>
    /// </summary>
    internal const int STATE_DONE = 3;


    /// <summary>
    /// License expiry and state references.<br>
    /// </summary>
    internal static int PRO_iExpYear = 2001;
    internal static int PRO_iExpMonth = 11;
    internal static int PRO_iExpDate = 31;
    internal static object PRO_oStatsLock;
    internal static DateTime PRO_oCurDate;
    internal static DateTime PRO_oExpDate;
    internal static string PRO_oLicSeparator = "~";

    /// <summary>
    /// Boolean variable that is set to true before this
    /// function returns if the OMRimal class is licensed
    /// and association with a valid license server.<br>
    /// </summary>
    internal static bool PRO_bLicensed;


    /// <summary>
    /// License object (to be consolidated with OMLicense).<br>
    /// </summary>
    internal static License PRO_oLicense;


    /// <summary>
    /// Static constructor; checks the license.<br>
    /// </summary>
    static OMPrimal()
    {
          PRO_oStatsLock = new object ();
          PRO_oCurDate = DateTime.Now;
          PRO_oLicense = new License();
          PRO_bLicensed = true;
          if (contactLicSrvr()==true)
                checkIfExpired();
          else
            PRO_bLicensed = false;
    }


    /// <summary>
    /// -If OMPrimal is not properly licensed <br>
    ///   + Throw exception (OMErrors.CLASS_INVALID)
    /// </summary>
    public OMPrimal()
    {
        if (PRO_bLicensed == false)
        {
              // the object is not built: nothing to finalize, and no ToString of a half-built object
              GC.SuppressFinalize(this);
              throw OMErrors.OMcreate(OMErrors.CLASS_INVALID, GetType().FullName, "OMPrimal");
        }

    }


    /// <summary>
    /// Return the expiry date of license.<br>
    /// </summary>
    public static DateTime OMgetExpDate()
    {
        return PRO_oExpDate;
    }


    /// <summary>
    /// Engage the license timer thread to periodically
    /// poll the license server for settings.<br>
    /// </summary>
    protected internal static void engageTimer (ArrayList oList,
                                         int iCnnctCycles, long lReadTimeOut,
                                         long lCycleDelay)
    {
        LicTimer oLicTimer;

        oLicTimer = new LicTimer (oList, PRO_oLicense,
                                       iCnnctCycles, lReadTimeOut,
                                       lCycleDelay);

        System.Threading.Thread oTimer =
                      new System.Threading.Thread (
                                new System.Threading.ThreadStart (
                                oLicTimer.Run));
        oTimer.Name = "license_monitor";
        System.Threading.Thread t = oTimer;
        t.IsBackground  = true;
        t.Start();
    }


    /// <summary>
    /// Check if the license will expire soon.<br>
    /// -Get day count for current year and expiry day year.<br>
    /// -If difference is zero <br>
    ///   + Print license expires today.<br>
    /// -Otherwise if difference is positive directly indicate
    ///  it as the number of days remaining.<br>
    /// -Otherwise if it is negative <br>
    ///   + Indicate number of days delayed in license renewal.<br>
    /// </summary>
    protected internal static void checkIfExpired()
    {
        int differenceInDays = 0;
        int expDay = 0;
        int expYearDay = 0;
        int curYear = 0;
        expDay = PRO_oCurDate.DayOfYear;
        expYearDay = PRO_oExpDate.DayOfYear;
        curYear = PRO_oCurDate.Year;
        differenceInDays = 365 * (PRO_iExpYear - curYear);
        differenceInDays += expYearDay - expDay;
        if (differenceInDays > 0 && differenceInDays < 30)
        {
            Console.Error.WriteLine ("Your license to use OmneVerse will expire in "
                                    + differenceInDays + " days.");
        }
        else if (differenceInDays == 0)
        {
            Console.Error.WriteLine ("Your license to use OmneVerse " +
                                    "expired today.\n" +
                                    "Please contact appropriate personnel " +
                                    "to renew your license or\n" +
                                    "contact Prideren Technologies Inc., at www.prideren.example.");
        }
        else if (differenceInDays < 0 && differenceInDays >= -30)
        {
            Console.Error.WriteLine ("Your license to use OmneVerse " +
                                    "expired " + (-differenceInDays) +
                                    " days ago." +
                                    "\nPlease contact appropriate personnel " +
                                    "to renew your license or\n" +
                                    "contact Prideren Technologies Inc., at www.prideren.example.");
        }
        else if (differenceInDays < -30)
        {
            Console.Error.WriteLine ("Your license to use OmneVerse " +
                                    "has expired." +
                                    "\nPlease contact appropriate personnel " +
                                    "to renew your license or\n" +
                                    "contact Prideren Technologies Inc., at www.prideren.example.");
            return;
        }
        PRO_bLicensed = true;
    }
}  // OMPrimal
}
