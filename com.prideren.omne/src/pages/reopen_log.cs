using System;

using com.prideren.omne.om;

namespace com.prideren.omne.pages
{
	public class  reopen_log : OMPage
	{

		public reopen_log()
		{
		} // end of reopen_log constructor

		public override void	OMrunPage(OMNEVerse oVerse, String sDeviceName,
		OMNM oReadNM, OMMessage oWriteMsg, String sLang)
		{
			//instantiate new logger
			OMLogger oLogger = new OMLogger();

			//close off old log and reopen new one
			OMMisc.OMcloseLog(); OMMisc.OMsetLogger(oLogger);

			if (sLang.CompareTo("english") == 0)
			{
				// Create output nm object
				OMNM oSndNM = new OMNM();

				// Add log reopened message to it
				oSndNM.OMaddData(DI_MSG, "The log has been reopened.\n");
				oWriteMsg.OMappendMsg(oSndNM.OMwriteMsg());
			}//if (sLang.CompareTo("english") == 0)
		}//OMrunPage
	} // end of class reopen_log
}
