using System;
using System.Text;
using com.prideren.omne;
using com.prideren.omne.om;

namespace com.prideren.omne.pages
{

	//This class is used to handle the following lexicon-based commands:
	//"display expiration date".
	public class display_expiration_date : OMPage
	{
		public display_expiration_date()
		{
		}
		
		public override void  OMrunPage(OMNEVerse oVerse, System.String sDeviceName, OMNM oReadNM, OMMessage oWriteMsg, System.String sLang)
		{
			OMNM resultNM = new OMNM();
			StringBuilder msg = new StringBuilder();
			
			//We're just going to get a formatted date
			System.DateTime expDate = OMPrimal.OMgetExpDate();
			msg.Append("Expiration Date : " + OMMisc.OMgetFmtTime(expDate, OMFMT.expiration_date_display) + "\n");
			
			//Put the data in the nm.
			resultNM.OMaddData(OMFIELD.ALPHA_DATA, msg.ToString());
			oWriteMsg.OMappendMsg(resultNM.OMwriteMsg());
		}
	}
}
