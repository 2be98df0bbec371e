/*
 * Adds a deletion count, raised by OMMsgStore.OMdelRec, to the store and fetch counters; OMreset
 * clears it and then the inherited counters.
 */
using com.prideren.omne.om;
namespace com.prideren.zenberix.om
{
	
	public class OMMsgStoreMeters : OMStoreMeters
	{
		protected internal long PRO_lDeletions;
		
		public OMMsgStoreMeters()
		{
			initMsgStoreMeters();
		}
		
		public virtual void OMincDeletions()
		{
			PRO_lDeletions++;
		}
		
		public virtual long OMgetDeletions()
		{
			return PRO_lDeletions;
		}
		
		public override void OMreset()
		{
			PRO_lDeletions = 0;
			base.OMreset();
		}
		
		protected internal virtual void initMsgStoreMeters()
		{
			PRO_lDeletions = 0;
		}
	}
}
