// Title:        OMMeters.cs
//
// Created:      Sept 04, 1997
//
// Description:  This file contains the OMMeters class, from which
//               useful event / time stamps can be obtained.  This
//               generic OMMeters class keeps track of creation time,
//               and reset time, and the number of times the OMMeters
//               timing info has been reset.  For more specialized
//               OMMeters objects, such as OMStreamMeters and OMCallOutMeters,
//               refer to the separate files defined for that purpose.
//
using System;

namespace com.prideren.omne.om
{
public class OMMeters : OMPrimal
{
   protected internal DateTime PRO_oCreationTime;
   protected internal DateTime PRO_oResetTime;
   protected internal long     PRO_lResetCount;


   /// <summary>
   /// Constructor: stamps the creation and reset times with the
   /// current time.
   /// </summary>
   public OMMeters()
   {
      PRO_oCreationTime = DateTime.Now;
      PRO_oResetTime    = DateTime.Now;
      PRO_lResetCount   = 0;
   }


   /// <summary>
   /// Method: get the date / time object representing timing info for
   /// when the meters were created.
   /// </summary>
   public virtual DateTime OMgetCreationTime()
   {
      return PRO_oCreationTime;
   }

   /// <summary>
   /// Method: get the date / time object representing timing info for
   /// when the meters were last reset.
   /// </summary>
   public virtual DateTime OMgetResetTime()
   {
      return PRO_oResetTime;
   }

   /// <summary>
   /// Method: get the formatted creation time and date string.
   /// </summary>
   public virtual string OMgetFmtCreationTime()
   {
      return OMMisc.OMgetFmtTime(PRO_oCreationTime, 3);
   }

   /// <summary>
   /// Method: get the formatted reset time and date string.
   /// </summary>
   public virtual string OMgetFmtResetTime()
   {
      return OMMisc.OMgetFmtTime(PRO_oResetTime, 3);
   }

   /// <summary>
   /// Method: get the formatted creation date (day of month /
   /// month / year) string.
   /// </summary>
   public virtual string OMgetFmtCreationDate()
   {
      return OMMisc.OMgetFmtTime(PRO_oCreationTime, 1);
   }

   /// <summary>
   /// Method: get the formatted reset date (day of month /
   /// month / year) string.
   /// </summary>
   public virtual string OMgetFmtResetDate()
   {
      return OMMisc.OMgetFmtTime(PRO_oResetTime, 1);
   }

   /// <summary>
   /// Method: Resets the state variables and timing information.
   /// </summary>
   public virtual void OMreset()
   {
      PRO_oResetTime = DateTime.Now;
      PRO_lResetCount++;
   }

   /// <summary>
   /// Method: Gets the number of times the meters have been reset.
   /// </summary>
   public long OMgetResetCount()
   {
      return PRO_lResetCount;
   }

   /// <summary>
   /// Method: Gets the elapsed time in seconds since the meters were
   /// last reset.
   /// </summary>
   public double OMelapsedSinceReset()
   {
      TimeSpan span = DateTime.Now.Subtract (PRO_oResetTime);

      return span.TotalMilliseconds / 1000.0;
   }

   /// <summary>
   /// Method: Gets the elapsed time in seconds since the meters were
   /// created.
   /// </summary>
   public double OMelapsedSinceCreation()
   {
      TimeSpan span = DateTime.Now.Subtract (PRO_oCreationTime);

      return span.TotalMilliseconds / 1000.0;
   }
}
}
