using System;
using System.Collections;
using System.Text;

using com.prideren.omne.om;

namespace com.prideren.omne.pages
{
	public class list_enc : OMPage
	{
		public list_enc()
		{
		}

		public override void	OMrunPage(OMNEVerse oVerse, String sDeviceName, 
		OMNM oReadNM, OMMessage oWriteMsg, String sLang)
		{
			// Create context variables
			OMEnc		oEnc = null;
			IEnumerator	iter = null;
			StringBuilder	sbData = new StringBuilder();
			OMNM		oSndNM = new OMNM();

			iter = ((IEnumerable)oVerse.OMgetEncList()).GetEnumerator();
			while (iter.MoveNext())
			{
				oEnc = (OMEnc)iter.Current;

				if (oEnc.OMgetType() == OMEnc.TYPE_PAGE)
				{
					sbData.Append(oEnc.OMgetName() + "\n");
				}//if (oEnc.OMgetType()
			}//loop

			// Add the data to be sent to the generic client
			oSndNM.OMaddData(DI_MSG, sbData.ToString());

			// Enqueue the output message
			oWriteMsg.OMappendMsg(oSndNM.OMwriteMsg());

		} // end of method OMrunPage
	} // end of class list_enc
}
