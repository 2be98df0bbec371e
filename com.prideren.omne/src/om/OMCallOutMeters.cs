// Title:        OMCallOutMeters.cs
//
// Created:      March 29, 1998
//
// Description:  This class is the OmneVerse CallOut Meter class which
//               gives information relative to insertions, deletions,
//               and activations on the CallOut.
//

namespace com.prideren.omne.om
{
public class OMCallOutMeters : OMMeters
{
   private long PRI_lInsertions;
   private long PRI_lDeletions;
   private long PRI_lActivations;


   public OMCallOutMeters()
   {
      PRI_lInsertions  = 0;
      PRI_lDeletions   = 0;
      PRI_lActivations = 0;
   }

   /// <summary>
   /// CallOut Insertion Statistics
   /// </summary>
   public virtual void OMincInsertions()
   {
      PRI_lInsertions++;
   }

   /// <summary>
   /// CallOut Deletion Statistics
   /// </summary>
   public virtual void OMincDeletions()
   {
      PRI_lDeletions++;
   }

   /// <summary>
   /// CallOut Activation Statistics
   /// </summary>
   public virtual void OMincActivations()
   {
      PRI_lActivations++;
   }

   /// <summary>
   /// CallOut Insertion Statistics
   /// </summary>
   public virtual long OMgetInsertions()
   {
      return PRI_lInsertions;
   }

   /// <summary>
   /// CallOut Deletion Statistics
   /// </summary>
   public virtual long OMgetDeletions()
   {
      return PRI_lDeletions;
   }

   /// <summary>
   /// CallOut Activation Statistics
   /// </summary>
   public virtual long OMgetActivations()
   {
      return PRI_lActivations;
   }


   /// <summary>
   /// resets the whole business
   /// </summary>
   public override void OMreset()
   {
      PRI_lInsertions  = 0;
      PRI_lDeletions   = 0;
      PRI_lActivations = 0;
      base.OMreset();
   }
}
}
