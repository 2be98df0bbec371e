/*
 * Keeps running totals of messages and bytes queued and consumed, on top of the base device
 * meters. Callers raise the counts with the OMinc methods and read them with the matching OMget
 * methods. Message counts and byte totals move independently, so both must be bumped for each
 * message. OMreset zeroes all four totals and then clears the base counters.
 */
namespace com.prideren.omne.om
{
	public class OMQueueMeters : OMDeviceMeters
	{
		// ------------------------------------------------------------------------
		//  PRIVATE METHODS & ATTRIBUTES
		// ------------------------------------------------------------------------

		private long PRI_lQueued;

		private long PRI_lConsumed;

		private long PRI_lBytesConsumed;

		private long PRI_lBytesQueued;

		// ------------------------------------------------------------------------
		//  PUBLIC METHODS
		// ------------------------------------------------------------------------

		public OMQueueMeters() : base()
		{
			PRI_lQueued = 0;
			PRI_lConsumed = 0;
			PRI_lBytesConsumed = 0;
			PRI_lBytesQueued = 0;
		}

		public virtual void OMincQueued()
		{
			PRI_lQueued++;
		}

		public virtual void OMincBytesQueued(long lBytes)
		{
			// Adds lBytes exactly as given, so a negative value lowers the total; for example, 100
			// then -40 leaves 60.
			PRI_lBytesQueued += lBytes;
		}

		public virtual void OMincConsumed()
		{
			PRI_lConsumed++;
		}

		public virtual void OMincBytesConsumed(long lBytes)
		{
			PRI_lBytesConsumed += lBytes;
		}

		public virtual long OMgetQueued()
		{
			return (PRI_lQueued);
		}

		public virtual long OMgetBytesQueued()
		{
			return (PRI_lBytesQueued);
		}

		public virtual long OMgetConsumed()
		{
			return (PRI_lConsumed);
		}

		public virtual long OMgetBytesConsumed()
		{
			return (PRI_lBytesConsumed);
		}

		/// <summary>
		/// Resets the number of messages queued or consumed.
		/// </summary>
		public override void OMreset()
		{
			PRI_lQueued = 0;
			PRI_lConsumed = 0;
			PRI_lBytesQueued = 0;
			PRI_lBytesConsumed = 0;
			// Runs after the local totals are zeroed, so one call clears both levels.
			base.OMreset();
		}
	}
}
