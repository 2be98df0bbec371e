/*
 * Pairs a record's payload buffer, held by reference and not copied, with its record number for
 * OMMsgStore's iteration methods.
 */
using com.prideren.omne.om;
namespace com.prideren.zenberix.om
{
	
	public class OMMsgStoreEntry : OMPrimal
	{
		private OMByteBuffer PRI_oBuf;
		private System.Int64 PRI_lRec;
		
		protected internal OMMsgStoreEntry(OMByteBuffer oBuf, long lRec)
		{
			PRI_oBuf = oBuf;
			PRI_lRec = lRec;
		}
		
		public OMByteBuffer OMgetBuf()
		{
			return PRI_oBuf;
		}
		
		public long OMgetRecNum()
		{
			return PRI_lRec;
		}
	}
}
