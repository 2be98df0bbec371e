using System;
using System.Text;
using com.prideren.omne;
using com.prideren.omne.om;

namespace com.prideren.omne.pages
{

	//This class is used to handle the following lexicon-based commands:
	//"display enc page info".
	public class display_enc_page_info : OMPage
	{
		public display_enc_page_info()
		{
			OMsetHelp("[MNM_ENC_NAME 1 data]\n");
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
					throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "display_enc_page_info");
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
			//If it's not a page encyclopaedia, there is nothing to dump.
			if (oEnc.OMgetType() != OMENC.page_enc)
			{
				return ;
			}
			
			OMPageEnc pageEnc = (OMPageEnc) oEnc;
			
			//First write out the header line.
			oData.Append(" Encyclopaedia Name : " + pageEnc.OMgetName() + "\n");
			oData.Append("\n");
			
			//List the pages.
			System.Collections.IEnumerator events;
			if ((events = pageEnc.OMgetPageList()) == null)
			{
				oData.Append(" No help specified for this encyclopaedia.\n");
				return ;
			}
			while (events.MoveNext())
			{
				//Write out page information for this one.
				System.String pageKey = (System.String) events.Current;
				OMLexRefEntry page;
				try
				{
					page = pageEnc.OMgetPageRef(pageKey);
				}
				catch (OMException)
				{
					continue;
				}
				oData.Append("                   Page : " + page.OMgetLexRef() + "\n");
				oData.Append("       Permission Level : " + page.OMgetPermissionLevel() + "\n");
				oData.Append("           Page Routine : " + page.OMgetPage() + "\n");
				oData.Append("          Page Help Fmt : " + page.OMgetHelp() + "\n");
				oData.Append("\n");
			}
		}
	}
}
