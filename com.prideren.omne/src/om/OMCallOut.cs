// Title:        OMCallOut.cs
//
// Created:      April 09, 1998
//
// Description:  This class is the OmneVerse CallOut class which lets
//               applications place callouts / callbacks on objects
//               after a given delay (in milliseconds).
//
using System;
using System.Text;
using System.Threading;
using System.Collections;

namespace com.prideren.omne.om
{
internal class Scheduler
{
   internal static long FOREVER              = -1;
   internal const long  BLINK                = 1;

   private OMCallOut    PRI_oCallOut;
   private long         PRI_lWakeTime;

   internal Scheduler(
      OMCallOut   oCallOut)
   {
      PRI_oCallOut = oCallOut;
      PRI_lWakeTime  = FOREVER;
   }

   protected internal virtual void process()
   {
      PRI_oCallOut.generate();

      if (PRI_oCallOut.WakeTime != FOREVER)
      {
         PRI_lWakeTime =
            PRI_oCallOut.WakeTime - (DateTime.Now.Ticks - 621355968000000000L)/10000;

         if (PRI_lWakeTime <= 0)
         {
            PRI_lWakeTime = BLINK;
         }
      }
      else
      {
         PRI_lWakeTime = FOREVER;
      }
   }

   public void Run()
   {
      while (true)
      {
         try
         {
            Thread.Sleep(new TimeSpan(10000*PRI_lWakeTime));
         }
         catch (ThreadInterruptedException)
         {
            // Interruptions to the Scheduler cause a re-evaluation
            // of who the Scheduler should be waking up, and when.
            if (!PRI_oCallOut.OMisRunning())
            {
               break;   // NoMoreScheduling - must get out!
            }
         }
         catch (System.SystemException re)
         {
            OMMisc.OMlog
            (
               this + "(" + Thread.CurrentThread +
               ") RuntimeException : " + re
            );
            break;
         }
         catch (System.ApplicationException e)
         {
            OMMisc.OMlog
            (
               this + "(" + Thread.CurrentThread +
               ") Error : " + e
            );
            break;
         }

         try
         {
            process();
         }
         catch (OMException)
         {
         }
         catch (ThreadInterruptedException)
         {
            // Interrupted while waiting in process: re-evaluate shortly.
            if (!PRI_oCallOut.OMisRunning())
            {
               break;   // NoMoreScheduling - must get out!
            }
            PRI_lWakeTime = BLINK;
         }
      }
   }
}


internal class EventHandler
{
   private OMCallOut    PRI_oCallOut;
   private CallOutEntry PRI_oEntry;

   internal EventHandler(
      OMCallOut      oCallOut,
      CallOutEntry   oEntry
   )
   {
      PRI_oCallOut = oCallOut;
      PRI_oEntry   = oEntry;
   }

   public void Run()
   {
      PRI_oCallOut.handle(PRI_oEntry.Object, PRI_oEntry.Context);
   }
}


public class OMCallOut : OMPrimal
{
   private static int          PRI_iInstance = 0;
   private static int          PRI_iAsyncHandler = 0;

   private OMCallOutMeters     PRI_oMeters;
   private long                PRI_lWakeTime;
   private long                PRI_lShift;
   private IList               PRI_oEntryList;
   private IDictionary         PRI_oEntryMap;
   private OMList              PRI_oEntryHash;
   private Thread              PRI_oScheduler;
   private bool                PRI_bAllowDups;
   private bool                PRI_bRunning;


   protected internal virtual long WakeTime
   {
      get
      {
         return PRI_lWakeTime;
      }
   }


   /// <summary>
   /// Constructor: the default constructor
   /// Without parameters the callout will not allow duplicate
   /// objects to be inserted. 
   /// </summary>
   public OMCallOut()
   {
      initCallOut(false);
   }

   /// <summary>
   /// Constructor: with parameter specifying weather the callout should
   /// allow duplicates.
   /// </summary>
   public OMCallOut(bool bAllowDups)
   {
      initCallOut(bAllowDups);
   }

   /// <summary>
   /// Method: Used to put an entry into the callout. If no handling thread
   /// is associated with the OMCallOut object's lifetime then any call to
   /// OMinsert will result in an exception being thrown.
   /// </summary>
   public virtual void OMinsert
   (
      object   oObj,
      object   oContext,
      bool     bHandleAsync,
      long     lDelta
   )
   {
      CallOutEntry   oEntry;
      CallOutEntry   oTemp;
      long           lAbsWakeTime;
      long           lLocalWakeTime;
      int            i, iSize;

      lock(this)
      {
         if (!PRI_bRunning)
         {
            throw OMErrors.OMcreate(
               11, this, "OMinsert"
            );
         }

         if (oObj == null)
         {
            throw OMErrors.OMcreate(      // NullObjectMsg
               OMTags.m_NullObjectMsg, this, "OMinsert"
            );
         }

         if (lDelta < 0)
         {
            throw OMErrors.OMcreate(      // BadParamsMsg
               OMTags.m_BadParamsMsg, this, "OMinsert"
            );
         }

         lLocalWakeTime = (DateTime.Now.Ticks - 621355968000000000L)/10000;
         lAbsWakeTime   = lLocalWakeTime + lDelta;
         iSize          = PRI_oEntryList.Count;

         // Linear search within the Entry List : okay as long
         // as the list of Entries is less than 30 or so.

         for (i = 0; i < iSize; i++)
         {
            oTemp = (CallOutEntry)PRI_oEntryList[i];

            if (oTemp.WakeTime > lAbsWakeTime)
            {
               break;
            }
         }

         oEntry = new CallOutEntry(lAbsWakeTime,
                                   oObj,
                                   oContext,
                                   bHandleAsync);

         // Add oEntry to PRI_oEntryHash or PRI_oEntryMap, as
         // appropriate.

         if (PRI_bAllowDups)
         {
            PRI_oEntryHash.OMadd(oObj, i);
         }
         else
         {
            if (PRI_oEntryMap.Contains(oObj))
            {
               throw OMErrors.OMcreate(   // DuplicateObjectMsg
                  OMTags.m_DuplicateObjectMsg, this, "OMinsert"
               );
            }

            PRI_oEntryMap[oObj] = i;
         }

         // Insert oEntry at Sorted Location in the EventList
         PRI_oEntryList.Insert(i, oEntry);

         PRI_oMeters.OMincInsertions();

         PRI_lShift++;

         if (lAbsWakeTime < PRI_lWakeTime || PRI_lWakeTime == Scheduler.FOREVER)
         {
            PRI_lWakeTime  = lAbsWakeTime;
            PRI_oScheduler.Interrupt();
         }
      }
   }


   /// <summary>
   /// Method: Removes an Object from the CallOut so that it does not
   /// receive the callout.
   /// </summary>
   public virtual void OMdelete(
      object   oObj
   )
   {
      int            iOldIndex;
      int            iIndex;
      int            iSize;
      object         oIter;
      CallOutEntry   oEntry;
      int            i;

      lock(this)
      {
         if (!PRI_bRunning)
         {
            throw OMErrors.OMcreate(
               11, this, "OMdelete"
            );
         }

         if (oObj == null)
         {
            throw OMErrors.OMcreate(      // NullObjectMsg
               OMTags.m_NullObjectMsg, this, "OMdelete"
            );
         }

         // Remove oObj from PRI_oEntryHash or PRI_oEntryMap, as
         // appropriate.

         if (PRI_bAllowDups)
         {
            oIter = PRI_oEntryHash.OMremove(oObj, 0);
         }
         else
         {
            oIter = PRI_oEntryMap[oObj];
            PRI_oEntryMap.Remove(oObj);
         }

         // Check to see if entry for oObj was found

         if (oIter == null)
         {
            throw OMErrors.OMcreate(
               7, this, "OMdelete"
            );
         }

         iOldIndex = (int)oIter;
         iIndex = iOldIndex + (int)PRI_lShift;
         iSize  = PRI_oEntryList.Count;
   
         if (iIndex > iSize - 1)
         {
            iIndex = iSize - 1;
         }

         // Search carefully around where the Entry are...
         for (i = iIndex; i >= 0; i--)
         {
            oEntry = (CallOutEntry)PRI_oEntryList[i];

            if (oEntry.Object == oObj)
            {
               PRI_oEntryList.RemoveAt(i);

               PRI_oMeters.OMincDeletions();

              return;
            }
         }

         throw OMErrors.OMcreate(
                1010, this, "OMdelete"
             );
      }
   }


   public bool OMisRunning()
   {
      return PRI_bRunning;
   }


   public void OMclose()
   {
      PRI_bRunning = false;

      lock(this)
      {
         PRI_oScheduler.Interrupt();
      }
   }


   /// <summary>
   /// Method: This method dumps the state of the OMCallOut object to
   /// the standard output stream.
   /// </summary>
   public virtual void OMdump()
   {
      StringBuilder oBuf = new StringBuilder();
      OMdump(oBuf);
      Console.Out.WriteLine(oBuf.ToString ());
   }

   /// <summary>
   /// Method: Resets the state variables and timing information.
   /// </summary>
   /// <returns>void</returns>
   public virtual void OMresetMeters()
   {
      PRI_oMeters.OMreset();
   }

   /// <summary>
   /// Method: This method dumps the OMCallOut object into a StringBuilder.
   /// </summary>
   public virtual void OMdump
   (
      StringBuilder      oBuf
   ) 
   {
      long           lLocalTime;
      float          uDelta;
      CallOutEntry   oEntry;

      lock(this)
      {
         lLocalTime = (DateTime.Now.Ticks - 621355968000000000L)/10000;
         oBuf.Append("<OMCallout> (" + GetHashCode() + ")\n");
         oBuf.Append(" Insertions : " + PRI_oMeters.OMgetInsertions() + "\n");
         oBuf.Append("  Deletions : " + PRI_oMeters.OMgetDeletions() + "\n");
         oBuf.Append("Activations : " + PRI_oMeters.OMgetActivations() + "\n");

         if (PRI_bAllowDups)
         {
            oBuf.Append(" Duplicates : allowed.\n\n");
         }
         else
         {
            oBuf.Append(" Duplicates : not allowed.\n\n");
         }

         for (int i = 0; i < PRI_oEntryList.Count; i++)
         {
            oEntry = (CallOutEntry)PRI_oEntryList[i];
            uDelta = (float)(oEntry.WakeTime - lLocalTime)/1000.0f; 
            oBuf.Append("  Event # : " + i + "\n");
            oBuf.Append("   Object : " + oEntry.Object + "\n");
            oBuf.Append("Time left : " + uDelta + " seconds\n");

            if (oEntry.handleAsync())
            {
               oBuf.Append("  Handled : asynchronously.\n");
            }
            else
            {
               oBuf.Append("  Handled : synchronously.\n");
            }
            oBuf.Append("\n");
         }
      }
   }

   protected internal virtual void generate()
   {
      CallOutEntry   oEntry;
      long           lLocalTime;
      int            i, iSize;
   
      lock(this)
      {
         lLocalTime = (DateTime.Now.Ticks - 621355968000000000L)/10000;
         iSize      = PRI_oEntryList.Count;

         //
         // dispatch all scheduled entries whose wake time has expired
         //

         for (i = 0; i < iSize; i++)
         {
            oEntry = (CallOutEntry)PRI_oEntryList[i];

            if (oEntry.WakeTime <= lLocalTime)
            {
               PRI_oEntryList.RemoveAt(i);

               if (PRI_bAllowDups)
               {
                  PRI_oEntryHash.OMremove(oEntry.Object, 0);
               }
               else
               {
                  PRI_oEntryMap.Remove(oEntry.Object);
               }

               PRI_oMeters.OMincActivations();
               PRI_lShift--;
               i--;  // do not miss anybody

               dispatch(oEntry);  // okay if may remove

               iSize = PRI_oEntryList.Count;  // re-compute
            }
         }

         //
         // get wake-up time
         //

         if (PRI_oEntryList.Count == 0)
         {
            PRI_lWakeTime = Scheduler.FOREVER;
         }
         else
         {
            oEntry = (CallOutEntry)PRI_oEntryList[0];
            PRI_lWakeTime = oEntry.WakeTime;
         }
      }
   }

   // Call this from within synchronized(this) block
   protected internal virtual void dispatch(CallOutEntry oEntry)
   {
      if (oEntry.handleAsync() == true)
      {
         Thread oHandler = new Thread(new EventHandler(this, oEntry).Run);

         string   sThreadName = "event_handler:"+(PRI_iAsyncHandler++);
         oHandler.Name = sThreadName;
         OMMisc.OMgetProcGroup().Add(oHandler);
         oHandler.Priority = OMTags.DEFAULT_PRIORITY;
         oHandler.IsBackground = true;
         oHandler.Start();
      }
      else
      {
         try
         {
            handle(oEntry.Object, oEntry.Context);
         }
         catch (Exception)
         {
         }
      }
   }

   protected internal virtual void handle(
      object   oObj,
      object   oContext
   )
   {
      try
      {
         ((Observable)oObj).notifyObservers(oContext);
      }
      catch (System.InvalidCastException ce)
      {
         OMMisc.OMlog("Casting error : " + ce);
      }
   }

   // Call this from within a constructor
   protected internal virtual void initCallOut(bool bAllowDups)
   {
      PRI_oMeters = new OMCallOutMeters();

      PRI_lShift = 0;
      PRI_lWakeTime = Scheduler.FOREVER;

      PRI_oEntryList = new ArrayList();

      PRI_bAllowDups = bAllowDups;

      if (PRI_bAllowDups)
      {
         PRI_oEntryHash = new OMList();
      }
      else
      {
         PRI_oEntryMap = new Hashtable();
      }

      // start threads here
      PRI_oScheduler = new Thread(new Scheduler(this).Run);
      string   sThreadName = "event_table:"+(PRI_iInstance++);
      PRI_oScheduler.Name = sThreadName;
      OMMisc.OMgetProcGroup().Add(PRI_oScheduler);
      PRI_oScheduler.Priority = OMTags.CALLOUT_PRIORITY;
      PRI_oScheduler.Start();

      PRI_bRunning = true;
   }
}
}
