using System;
using System.Text;
using com.prideren.omne;
using com.prideren.omne.om;

namespace com.prideren.omne.pages
{

	//This class is used to handle the following lexicon-based commands:
	//"display env".
	public class display_env : OMPage
	{
		public display_env()
		{
			OMsetHelp("[MNM_ENVIRONMENT_VARIABLE 1 data]\n");
		}
		
		public override void  OMrunPage(OMNEVerse oVerse, System.String sDeviceName, OMNM oReadNM, OMMessage oWriteMsg, System.String sLang)
		{
			StringBuilder msg = new StringBuilder(8192);
			OMNM resultNM = new OMNM();
			System.String envVar = "";
			System.String envVal = "";
			
			//If the language is not english, ignore requests.
			if (sLang.CompareTo("english") != 0)
				return ;
			
			//Get the value from the name / value pair.
			if (oReadNM.OMgetFieldCount(OMFIELD.ENV_VAR) > 0)
			{
				envVar = getParam(oReadNM, OMFIELD.ENV_VAR);
				
				//Dump the requested environment variable.
				if ((envVal = OMMisc.OMgetEnv(envVar)) == null)
				{
					throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "display_env");
				}
				msg.Append(envVar + " " + envVal + "\n");
				
			}
			
			//Otherwise we dump them all.
			else
			{
				//Get the keys from the environment variable list.
				System.Collections.ICollection keys = Environment.GetEnvironmentVariables().Keys;
				
				System.String[] keyArray = new System.String[keys.Count];
				keys.CopyTo(keyArray, 0);
				for (int i = 0; i < keyArray.Length; i++)
				{
					envVar = keyArray[i];
					msg.Append(envVar + "=" + OMMisc.OMgetEnv(envVar) + "\n");
				}
			}
			
			//Put the data in the nm.
			resultNM.OMaddData(OMFIELD.ALPHA_DATA, msg.ToString());
			oWriteMsg.OMappendMsg(resultNM.OMwriteMsg());
		}
	}
}
