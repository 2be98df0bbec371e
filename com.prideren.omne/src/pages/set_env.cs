using System;

using com.prideren.omne.om;

namespace com.prideren.omne.pages
{
	public class set_env : OMPage
	{
		public set_env()
		{
			OMsetHelp("MNM_ENVIRONMENT_VARIABLE 1 data MNM_ENVIRONMENT_VALUE 1 data\n");
		}

		public override void	OMrunPage(OMNEVerse oVerse, String sDeviceName, 
		OMNM oReadNM, OMMessage oWriteMsg, String sLang)
		{
			// Declare local variables
			String		sEnv = "";
			String		sValue = "";

			// return if the language is not English
			if (sLang.CompareTo("english") != 0)
			{
				return;
			}//if (sLang.CompareTo("english") != 0)

			// Retrieve the environment variable and value in the incoming message
			sEnv = getParam(oReadNM, DI_ENVIRONMENT_VARIABLE);
			sValue = getParam(oReadNM, DI_ENVIRONMENT_VALUE);
			OMMisc.OMsetEnv(sEnv, sValue);
		} // end of set_env.OMrunPage

	} // end of class set_env
}
