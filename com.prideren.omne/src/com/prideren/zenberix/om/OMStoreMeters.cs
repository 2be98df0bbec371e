/*
 * Counts stores and fetches, which OMMsgStore raises in putRec and in its read paths; both start
 * at zero, and OMreset zeros them before calling the base reset.
 */
using com.prideren.omne.om;
namespace com.prideren.zenberix.om
{
	
	public class OMStoreMeters : OMMeters
	{
		protected internal long PRO_lStores;
		protected internal long PRO_lFetches;
		
		public OMStoreMeters()
		{
			initOMStoreMeters();
		}
		
		public virtual void OMincStores()
		{
			PRO_lStores++;
		}
		
		public virtual void OMincFetches()
		{
			PRO_lFetches++;
		}
		
		public virtual long OMgetStores()
		{
			return PRO_lStores;
		}
		
		public virtual long OMgetFetches()
		{
			return PRO_lFetches;
		}
		
		public override void OMreset()
		{
			PRO_lStores = 0;
			PRO_lFetches = 0;
			base.OMreset();
		}
		
		protected internal virtual void initOMStoreMeters()
		{
			PRO_lStores = 0;
			PRO_lFetches = 0;
		}
	}
}
