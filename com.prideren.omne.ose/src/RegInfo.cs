/*
 * Immutable registration record built from a service name, a page name and a forwarding rule. The
 * constructor rejects a null service or page name with BAD_INPUT_ERROR.
 */
using om = com.prideren.omne.om;

namespace com.prideren.omne.ose 
{
	public class RegInfo 
	{
		private string PRI_sSrvc = null;
		private string PRI_sPage = null;
		private int PRI_iRule = -1;

		public RegInfo(string sSrvc, string sPage, int iRule)
		{
			
			if ((sSrvc == null) || (sPage == null)) 
			{
				throw om.OMErrors.OMcreate(om.OMErrors.BAD_INPUT_ERROR,this,"RegInfo");
			}

			// Only FORWARD_ALL, FORWARD_ROUND_ROBIN and FORWARD_ALL_AND_CASCADE are accepted; any
			// other value throws.
			if ((iRule != OmneStreamEngine.FORWARD_ALL) && 
				(iRule != OmneStreamEngine.FORWARD_ROUND_ROBIN) &&
				(iRule != OmneStreamEngine.FORWARD_ALL_AND_CASCADE))
			{
				throw om.OMErrors.OMcreate(om.OMErrors.BAD_INPUT_ERROR,this,"RegInfo");
			}

			PRI_sSrvc = sSrvc;
			PRI_sPage = sPage;
			PRI_iRule = iRule;
		}

		public string getSrvc()
		{
			return PRI_sSrvc;
		}

		public string getsPage()
		{
			return PRI_sPage;
		}

		public int getRule()
		{
			return PRI_iRule;
		}

	}
}
