using System;
using System.Collections;
using System.Threading;
using System.Text;

using com.prideren.omne.om;

namespace com.prideren.omne.pages
{
	public class list_threads : OMPage
	{
		public list_threads()
		{
		} // end of list_threads constructor

		public override void	OMrunPage(OMNEVerse oVerse, String sDeviceName, 
		OMNM oReadNM, OMMessage oWriteMsg, String sLang)
		{
			// Create context variables
			StringBuilder	sbData = new StringBuilder();
			OMNM		oSndNM = new OMNM();
			ArrayList	arCompleted = new ArrayList();
			IEnumerator	iter = OMMisc.OMgetProcGroup().GetEnumerator();
			int		iIndex = 0;

			// Loop thru the thread list
			while (iter.MoveNext())
			{
				// If the thread is alive, get the name and store to
				// be sent 
				if(((Thread)iter.Current).IsAlive)
				{
					sbData.Append(((Thread)iter.Current).Name + "\n");
				}//if(((Thread)iter.Current).IsAlive)
				// if not treat it as completed and store the 
				// index to that thread
				else
				{
					arCompleted.Add(iIndex);
				}//if not

				iIndex++;
			}//while (iter.MoveNext())

			// Remove from the end so that earlier indexes stay valid
			iIndex = arCompleted.Count - 1;
			for (; iIndex >= 0; iIndex--)
			{
				try
				{
					OMMisc.OMgetProcGroup().RemoveAt
					((int)arCompleted[iIndex]);
				}
				catch(Exception e)
				{
					// Ignore
				}
			}//for (iIndex...

			// Add the data to be sent to the generic client
			oSndNM.OMaddData(DI_MSG, sbData.ToString());

			// Enqueue the output message
			oWriteMsg.OMappendMsg(oSndNM.OMwriteMsg());
		} // end of OMrunPage

	} // end of class list_threads
}
