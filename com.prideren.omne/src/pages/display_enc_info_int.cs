using System;
using System.Text;
using com.prideren.omne;
using com.prideren.omne.om;

namespace com.prideren.omne.pages
{

	//This class is used to handle the following lexicon-based commands:
	//"display enc info int".
	public class display_enc_info_int : OMPage
	{
		public display_enc_info_int()
		{
		}
		
		public override void  OMrunPage(OMNEVerse oVerse, System.String sDeviceName, OMNM oReadNM, OMMessage oWriteMsg, System.String sLang)
		{
			StringBuilder msg = new StringBuilder(8192);
			OMNM resultNM = new OMNM();
			System.String val = "";
			OMEnc enc = null;
			System.Collections.IEnumerator events = null;
			bool bFound = false;
			
			//If the language is not english, ignore requests.
			if (sLang.CompareTo("english") != 0)
				return ;
			
			//Are they looking for an encyclopaedia name?
			if (oReadNM.OMgetFieldCount(OMFIELD.ENC_NAME) > 0)
			{
				val = getParam(oReadNM, OMFIELD.ENC_NAME);
				
				//Get the encyclopaedia by name.
				if ((enc = oVerse.OMgetEnc(val)) == null)
				{
					throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "display_enc_info_int");
				}
				
				bFound = true;
			}
			
			//Found one on this pass?  Dump it.
			if (bFound)
			{
				//We need to display this info.
				dumpSpecifiedEncInfo(enc, msg);
			}
			else
			{
				//Go through the list of encyclopaedias.
				events = oVerse.OMgetEncList().GetEnumerator();
				while (events.MoveNext())
				{
					//We need to display info about this encyclopaedia.
					enc = (OMEnc) events.Current;
					dumpSpecifiedEncInfo(enc, msg);
					msg.Append("\n");
				}
			}
			
			//Put the data in the nm.
			resultNM.OMaddData(OMFIELD.ALPHA_DATA, msg.ToString());
			oWriteMsg.OMappendMsg(resultNM.OMwriteMsg());
		}
		
		protected internal virtual void  dumpSpecifiedEncInfo(OMEnc oEnc, StringBuilder oData)
		{
			
			//First write out the header line.
			oData.Append("Encyclopaedia : " + oEnc.OMgetName() + "\n");
			oData.Append("  Subscribers : " + oEnc.OMgetRefCount() + "\n");
			if (oEnc.OMgetType() == OMENC.page_enc)
			{
				oData.Append("Type          : " + "page" + "\n");
			}
			else if (oEnc.OMgetType() == OMENC.callback_enc)
			{
				oData.Append("Type          : " + "callback" + "\n");
			}
			oData.Append("Cacheable     : " + oEnc.OMgetCacheable() + "\n");
			oData.Append("Cache size    : " + oEnc.OMgetCacheSize() + "\n\n");
			System.Collections.IEnumerator events = oEnc.OMgetPackageList().GetEnumerator();
			while (events.MoveNext())
			{
				//We need to display this package name.
				System.String pkgName = (System.String) events.Current;
				oData.Append(pkgName + "\n");
			}
		}
	}
}
